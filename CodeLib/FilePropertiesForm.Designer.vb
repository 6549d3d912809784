Partial Public Class FilePropertiesForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents PanelDB As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PanelParent As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblParentPath As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblParentCount As System.Windows.Forms.Label
    Friend WithEvents PanelChild As System.Windows.Forms.Panel
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblChildPath As System.Windows.Forms.Label
    Friend WithEvents PanelFile As System.Windows.Forms.Panel
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblFileFileSize As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblFileModified As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblFileAdded As System.Windows.Forms.Label
    Friend WithEvents PanelPic As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblPicSize As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblPicFormat As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.PanelDB = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.PanelParent = New System.Windows.Forms.Panel
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblParentPath = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblParentCount = New System.Windows.Forms.Label
        Me.PanelChild = New System.Windows.Forms.Panel
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblChildPath = New System.Windows.Forms.Label
        Me.PanelFile = New System.Windows.Forms.Panel
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblFileFileSize = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblFileModified = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblFileAdded = New System.Windows.Forms.Label
        Me.PanelPic = New System.Windows.Forms.Panel
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblPicSize = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblPicFormat = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'PictureBox2
        '
        Me.PictureBox2.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox2.TabStop = False
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(56, 18)
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(262, 21)
        Me.txtName.TabIndex = 0
        '
        'PanelDB
        '
        Me.PanelDB.Location = New System.Drawing.Point(6, 52)
        Me.PanelDB.Name = "PanelDB"
        Me.PanelDB.Size = New System.Drawing.Size(316, 72)
        Me.PanelDB.Controls.Add(Me.Label1)
        Me.PanelDB.Controls.Add(Me.Label2)
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.Text = "Type:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(96, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(210, 16)
        Me.Label2.Text = "Library"
        '
        'PanelParent
        '
        Me.PanelParent.Location = New System.Drawing.Point(6, 52)
        Me.PanelParent.Name = "PanelParent"
        Me.PanelParent.Size = New System.Drawing.Size(316, 72)
        Me.PanelParent.Controls.Add(Me.Label3)
        Me.PanelParent.Controls.Add(Me.Label4)
        Me.PanelParent.Controls.Add(Me.Label5)
        Me.PanelParent.Controls.Add(Me.lblParentPath)
        Me.PanelParent.Controls.Add(Me.Label6)
        Me.PanelParent.Controls.Add(Me.lblParentCount)
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 16)
        Me.Label3.Text = "Type:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(96, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(210, 16)
        Me.Label4.Text = "Item with sub-items"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 28)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(80, 16)
        Me.Label5.Text = "Location:"
        '
        'lblParentPath
        '
        Me.lblParentPath.Location = New System.Drawing.Point(96, 28)
        Me.lblParentPath.Name = "lblParentPath"
        Me.lblParentPath.Size = New System.Drawing.Size(210, 16)
        Me.lblParentPath.AutoEllipsis = True
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 48)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(80, 16)
        Me.Label6.Text = "Sub-items:"
        '
        'lblParentCount
        '
        Me.lblParentCount.Location = New System.Drawing.Point(96, 48)
        Me.lblParentCount.Name = "lblParentCount"
        Me.lblParentCount.Size = New System.Drawing.Size(210, 16)
        '
        'PanelChild
        '
        Me.PanelChild.Location = New System.Drawing.Point(6, 52)
        Me.PanelChild.Name = "PanelChild"
        Me.PanelChild.Size = New System.Drawing.Size(316, 72)
        Me.PanelChild.Controls.Add(Me.Label7)
        Me.PanelChild.Controls.Add(Me.Label8)
        Me.PanelChild.Controls.Add(Me.Label9)
        Me.PanelChild.Controls.Add(Me.lblChildPath)
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(80, 16)
        Me.Label7.Text = "Type:"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(96, 8)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(210, 16)
        Me.Label8.Text = "Item"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 28)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(80, 16)
        Me.Label9.Text = "Location:"
        '
        'lblChildPath
        '
        Me.lblChildPath.Location = New System.Drawing.Point(96, 28)
        Me.lblChildPath.Name = "lblChildPath"
        Me.lblChildPath.Size = New System.Drawing.Size(210, 16)
        Me.lblChildPath.AutoEllipsis = True
        '
        'PanelFile
        '
        Me.PanelFile.Location = New System.Drawing.Point(6, 52)
        Me.PanelFile.Name = "PanelFile"
        Me.PanelFile.Size = New System.Drawing.Size(316, 72)
        Me.PanelFile.Controls.Add(Me.Label10)
        Me.PanelFile.Controls.Add(Me.lblFileFileSize)
        Me.PanelFile.Controls.Add(Me.Label11)
        Me.PanelFile.Controls.Add(Me.lblFileModified)
        Me.PanelFile.Controls.Add(Me.Label12)
        Me.PanelFile.Controls.Add(Me.lblFileAdded)
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(8, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(80, 16)
        Me.Label10.Text = "Size:"
        '
        'lblFileFileSize
        '
        Me.lblFileFileSize.Location = New System.Drawing.Point(96, 8)
        Me.lblFileFileSize.Name = "lblFileFileSize"
        Me.lblFileFileSize.Size = New System.Drawing.Size(210, 16)
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(8, 28)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(80, 16)
        Me.Label11.Text = "Modified:"
        '
        'lblFileModified
        '
        Me.lblFileModified.Location = New System.Drawing.Point(96, 28)
        Me.lblFileModified.Name = "lblFileModified"
        Me.lblFileModified.Size = New System.Drawing.Size(210, 16)
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(8, 48)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 16)
        Me.Label12.Text = "Added:"
        '
        'lblFileAdded
        '
        Me.lblFileAdded.Location = New System.Drawing.Point(96, 48)
        Me.lblFileAdded.Name = "lblFileAdded"
        Me.lblFileAdded.Size = New System.Drawing.Size(210, 16)
        '
        'PanelPic
        '
        Me.PanelPic.Location = New System.Drawing.Point(6, 52)
        Me.PanelPic.Name = "PanelPic"
        Me.PanelPic.Size = New System.Drawing.Size(316, 72)
        Me.PanelPic.Controls.Add(Me.Label13)
        Me.PanelPic.Controls.Add(Me.lblPicSize)
        Me.PanelPic.Controls.Add(Me.Label14)
        Me.PanelPic.Controls.Add(Me.lblPicFormat)
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(8, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(80, 16)
        Me.Label13.Text = "Size:"
        '
        'lblPicSize
        '
        Me.lblPicSize.Location = New System.Drawing.Point(96, 8)
        Me.lblPicSize.Name = "lblPicSize"
        Me.lblPicSize.Size = New System.Drawing.Size(210, 16)
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(8, 28)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(80, 16)
        Me.Label14.Text = "Format:"
        '
        'lblPicFormat
        '
        Me.lblPicFormat.Location = New System.Drawing.Point(96, 28)
        Me.lblPicFormat.Name = "lblPicFormat"
        Me.lblPicFormat.Size = New System.Drawing.Size(210, 16)
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(162, 134)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(243, 134)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'FilePropertiesForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(330, 166)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.PanelDB)
        Me.Controls.Add(Me.PanelParent)
        Me.Controls.Add(Me.PanelChild)
        Me.Controls.Add(Me.PanelFile)
        Me.Controls.Add(Me.PanelPic)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FilePropertiesForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Properties"
        Me.ResumeLayout(False)

    End Sub

End Class
