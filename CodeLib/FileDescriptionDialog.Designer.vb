Partial Public Class FileDescriptionDialog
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
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblFileSrc As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblFileDesc As System.Windows.Forms.Label
    Friend WithEvents btnYes As System.Windows.Forms.Button
    Friend WithEvents btnNo As System.Windows.Forms.Button

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblMessage = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblFileSrc = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblFileDesc = New System.Windows.Forms.Label
        Me.btnYes = New System.Windows.Forms.Button
        Me.btnNo = New System.Windows.Forms.Button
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
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(56, 12)
        Me.lblMessage.Size = New System.Drawing.Size(300, 32)
        Me.lblMessage.Name = "lblMessage"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(56, 52)
        Me.Label1.Size = New System.Drawing.Size(300, 16)
        Me.Label1.Text = "Replace the stored file"
        Me.Label1.Name = "Label1"
        '
        'lblFileSrc
        '
        Me.lblFileSrc.Location = New System.Drawing.Point(72, 70)
        Me.lblFileSrc.Size = New System.Drawing.Size(284, 32)
        Me.lblFileSrc.Name = "lblFileSrc"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(56, 108)
        Me.Label2.Size = New System.Drawing.Size(300, 16)
        Me.Label2.Text = "with this one?"
        Me.Label2.Name = "Label2"
        '
        'lblFileDesc
        '
        Me.lblFileDesc.Location = New System.Drawing.Point(72, 126)
        Me.lblFileDesc.Size = New System.Drawing.Size(284, 32)
        Me.lblFileDesc.Name = "lblFileDesc"
        '
        'btnYes
        '
        Me.btnYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btnYes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnYes.Location = New System.Drawing.Point(196, 168)
        Me.btnYes.TabIndex = 0
        Me.btnYes.Text = "&Yes"
        Me.btnYes.Name = "btnYes"
        '
        'btnNo
        '
        Me.btnNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btnNo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNo.Location = New System.Drawing.Point(277, 168)
        Me.btnNo.TabIndex = 1
        Me.btnNo.Text = "&No"
        Me.btnNo.Name = "btnNo"
        '
        'FileDescriptionDialog
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.AcceptButton = Me.btnYes
        Me.CancelButton = Me.btnNo
        Me.ClientSize = New System.Drawing.Size(364, 200)
        Me.Text = "Confirm File Replace"
        Me.Controls.Add(Me.btnNo)
        Me.Controls.Add(Me.btnYes)
        Me.Controls.Add(Me.lblFileDesc)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblFileSrc)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FileDescriptionDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

End Class
