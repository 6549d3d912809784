Partial Public Class PageEditDialog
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

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblSize As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblEncoding As System.Windows.Forms.Label
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblSize = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblEncoding = New System.Windows.Forms.Label
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(10, 14)
        Me.Label1.Size = New System.Drawing.Size(70, 16)
        Me.Label1.Text = "&Address:"
        Me.Label1.Name = "Label1"
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(84, 12)
        Me.txtURL.Size = New System.Drawing.Size(280, 21)
        Me.txtURL.TabIndex = 0
        Me.txtURL.Name = "txtURL"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 42)
        Me.Label2.Size = New System.Drawing.Size(70, 16)
        Me.Label2.Text = "Title:"
        Me.Label2.Name = "Label2"
        '
        'txtTitle
        '
        Me.txtTitle.ReadOnly = True
        Me.txtTitle.Location = New System.Drawing.Point(84, 40)
        Me.txtTitle.Size = New System.Drawing.Size(280, 21)
        Me.txtTitle.TabIndex = 1
        Me.txtTitle.Name = "txtTitle"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 70)
        Me.Label3.Size = New System.Drawing.Size(70, 16)
        Me.Label3.Text = "Size:"
        Me.Label3.Name = "Label3"
        '
        'lblSize
        '
        Me.lblSize.Location = New System.Drawing.Point(84, 70)
        Me.lblSize.Size = New System.Drawing.Size(280, 16)
        Me.lblSize.Name = "lblSize"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 90)
        Me.Label4.Size = New System.Drawing.Size(70, 16)
        Me.Label4.Text = "Encoding:"
        Me.Label4.Name = "Label4"
        '
        'lblEncoding
        '
        Me.lblEncoding.Location = New System.Drawing.Point(84, 90)
        Me.lblEncoding.Size = New System.Drawing.Size(280, 16)
        Me.lblEncoding.Name = "lblEncoding"
        '
        'btnDelete
        '
        Me.btnDelete.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDelete.Location = New System.Drawing.Point(10, 118)
        Me.btnDelete.TabIndex = 4
        Me.btnDelete.Text = "&Delete"
        Me.btnDelete.Name = "btnDelete"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(208, 118)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(289, 118)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.Name = "btnCancel"
        '
        'PageEditDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(374, 150)
        Me.Text = "Page Properties"
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.lblEncoding)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblSize)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTitle)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtURL)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "PageEditDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class
