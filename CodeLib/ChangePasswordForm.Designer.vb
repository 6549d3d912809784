Imports PinkieControls, UtilityLibrary.WinControls

Partial Class ChangePasswordForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents btnOK As ButtonXP
    Friend WithEvents btnCancel As ButtonXP
    Friend WithEvents txtNew As TextBoxEx
    Friend WithEvents txtVerify As TextBoxEx
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents txtOld As TextBoxEx
    Friend WithEvents lblVerify As System.Windows.Forms.Label
    Friend WithEvents lblNew As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblOld As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnOK = New PinkieControls.ButtonXP
        Me.btnCancel = New PinkieControls.ButtonXP
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtNew = New UtilityLibrary.WinControls.TextBoxEx
        Me.lblNew = New System.Windows.Forms.Label
        Me.lblVerify = New System.Windows.Forms.Label
        Me.txtVerify = New UtilityLibrary.WinControls.TextBoxEx
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblOld = New System.Windows.Forms.Label
        Me.txtOld = New UtilityLibrary.WinControls.TextBoxEx
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnOK.DefaultScheme = True
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnOK.Hint = ""
        Me.btnOK.Location = New System.Drawing.Point(272, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnOK.Size = New System.Drawing.Size(64, 26)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnCancel.DefaultScheme = True
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Hint = ""
        Me.btnCancel.Location = New System.Drawing.Point(272, 40)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnCancel.Size = New System.Drawing.Size(64, 26)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 16)
        Me.Label1.TabIndex = 8
        Me.Label1.Text = "User name:"
        '
        'txtNew
        '
        Me.txtNew.AcceptsReturn = True
        Me.txtNew.Location = New System.Drawing.Point(96, 71)
        Me.txtNew.MaxLength = 30
        Me.txtNew.Name = "txtNew"
        Me.txtNew.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtNew.Size = New System.Drawing.Size(160, 20)
        Me.txtNew.TabIndex = 3
        Me.txtNew.Text = ""
        '
        'lblNew
        '
        Me.lblNew.AutoSize = True
        Me.lblNew.Location = New System.Drawing.Point(8, 73)
        Me.lblNew.Name = "lblNew"
        Me.lblNew.Size = New System.Drawing.Size(82, 16)
        Me.lblNew.TabIndex = 2
        Me.lblNew.Text = "New &password:"
        '
        'lblVerify
        '
        Me.lblVerify.AutoSize = True
        Me.lblVerify.Location = New System.Drawing.Point(8, 104)
        Me.lblVerify.Name = "lblVerify"
        Me.lblVerify.Size = New System.Drawing.Size(36, 16)
        Me.lblVerify.TabIndex = 4
        Me.lblVerify.Text = "&Verify:"
        '
        'txtVerify
        '
        Me.txtVerify.AcceptsReturn = True
        Me.txtVerify.Location = New System.Drawing.Point(96, 102)
        Me.txtVerify.MaxLength = 30
        Me.txtVerify.Name = "txtVerify"
        Me.txtVerify.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtVerify.Size = New System.Drawing.Size(160, 20)
        Me.txtVerify.TabIndex = 5
        Me.txtVerify.Text = ""
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(96, 13)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(34, 16)
        Me.lblUser.TabIndex = 9
        Me.lblUser.Text = "Guest"
        '
        'lblOld
        '
        Me.lblOld.AutoSize = True
        Me.lblOld.Location = New System.Drawing.Point(8, 42)
        Me.lblOld.Name = "lblOld"
        Me.lblOld.Size = New System.Drawing.Size(77, 16)
        Me.lblOld.TabIndex = 0
        Me.lblOld.Text = "&Old password:"
        '
        'txtOld
        '
        Me.txtOld.AcceptsReturn = True
        Me.txtOld.Location = New System.Drawing.Point(96, 40)
        Me.txtOld.MaxLength = 30
        Me.txtOld.Name = "txtOld"
        Me.txtOld.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtOld.Size = New System.Drawing.Size(160, 20)
        Me.txtOld.TabIndex = 1
        Me.txtOld.Text = ""
        '
        'ChangePasswordForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 136)
        Me.Controls.Add(Me.lblOld)
        Me.Controls.Add(Me.txtOld)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.lblVerify)
        Me.Controls.Add(Me.txtVerify)
        Me.Controls.Add(Me.lblNew)
        Me.Controls.Add(Me.txtNew)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChangePW"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Change Password"
        Me.ResumeLayout(False)

    End Sub

End Class
