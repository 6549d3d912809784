Partial Public Class UpdateHelpForm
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

    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtURL As System.Windows.Forms.TextBox
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents btnDownload As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtURL = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.lblStatus = New System.Windows.Forms.Label
        Me.btnDownload = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(12, 12)
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Name = "PictureBox1"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(56, 12)
        Me.Label1.Size = New System.Drawing.Size(320, 44)
        Me.Label1.Text = "The help file CodeLib.chm was not found in the program folder. It can be downloaded from this address:"
        Me.Label1.Name = "Label1"
        '
        'txtURL
        '
        Me.txtURL.Location = New System.Drawing.Point(56, 60)
        Me.txtURL.Size = New System.Drawing.Size(320, 21)
        Me.txtURL.TabIndex = 0
        Me.txtURL.Name = "txtURL"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(56, 90)
        Me.ProgressBar1.Size = New System.Drawing.Size(320, 16)
        Me.ProgressBar1.Name = "ProgressBar1"
        '
        'lblStatus
        '
        Me.lblStatus.Location = New System.Drawing.Point(56, 110)
        Me.lblStatus.Size = New System.Drawing.Size(320, 16)
        Me.lblStatus.Name = "lblStatus"
        '
        'btnDownload
        '
        Me.btnDownload.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnDownload.Location = New System.Drawing.Point(220, 136)
        Me.btnDownload.TabIndex = 1
        Me.btnDownload.Text = "&Download"
        Me.btnDownload.Name = "btnDownload"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(301, 136)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.Name = "btnCancel"
        '
        'UpdateHelpForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.AcceptButton = Me.btnDownload
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(388, 168)
        Me.Text = "Help"
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnDownload)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.txtURL)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "UpdateHelpForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class
