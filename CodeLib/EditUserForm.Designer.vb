Partial Class EditUserForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnOK As PinkieControls.ButtonXP
    Friend WithEvents btnCancel As PinkieControls.ButtonXP
    Friend WithEvents txtLogin As UtilityLibrary.WinControls.TextBoxEx
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPassword As UtilityLibrary.WinControls.TextBoxEx
    Friend WithEvents cbReadOnly As System.Windows.Forms.CheckBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents cbChange As System.Windows.Forms.CheckBox
    Friend WithEvents cbDisabled As System.Windows.Forms.CheckBox
    Friend WithEvents cbAdmin As System.Windows.Forms.CheckBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtLogin = New UtilityLibrary.WinControls.TextBoxEx
        Me.btnOK = New PinkieControls.ButtonXP
        Me.btnCancel = New PinkieControls.ButtonXP
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPassword = New UtilityLibrary.WinControls.TextBoxEx
        Me.lblPassword = New System.Windows.Forms.Label
        Me.cbReadOnly = New System.Windows.Forms.CheckBox
        Me.cbChange = New System.Windows.Forms.CheckBox
        Me.cbDisabled = New System.Windows.Forms.CheckBox
        Me.cbAdmin = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'txtLogin
        '
        Me.txtLogin.AcceptsReturn = True
        Me.txtLogin.Location = New System.Drawing.Point(74, 11)
        Me.txtLogin.MaxLength = 30
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(182, 20)
        Me.txtLogin.TabIndex = 0
        Me.txtLogin.Text = ""
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnOK.DefaultScheme = True
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnOK.Enabled = False
        Me.btnOK.Hint = ""
        Me.btnOK.Location = New System.Drawing.Point(272, 8)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnOK.Size = New System.Drawing.Size(64, 26)
        Me.btnOK.TabIndex = 2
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
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "&User name:"
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.Location = New System.Drawing.Point(74, 43)
        Me.txtPassword.MaxLength = 30
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(182, 20)
        Me.txtPassword.TabIndex = 5
        Me.txtPassword.Text = ""
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(8, 45)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(57, 16)
        Me.lblPassword.TabIndex = 6
        Me.lblPassword.Text = "&Password:"
        '
        'cbReadOnly
        '
        Me.cbReadOnly.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbReadOnly.Location = New System.Drawing.Point(74, 72)
        Me.cbReadOnly.Name = "cbReadOnly"
        Me.cbReadOnly.Size = New System.Drawing.Size(94, 24)
        Me.cbReadOnly.TabIndex = 7
        Me.cbReadOnly.Text = "&Read Only"
        '
        'cbChange
        '
        Me.cbChange.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbChange.Location = New System.Drawing.Point(74, 96)
        Me.cbChange.Name = "cbChange"
        Me.cbChange.Size = New System.Drawing.Size(190, 24)
        Me.cbChange.TabIndex = 8
        Me.cbChange.Text = "User &cannot change password"
        '
        'cbDisabled
        '
        Me.cbDisabled.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbDisabled.Location = New System.Drawing.Point(74, 120)
        Me.cbDisabled.Name = "cbDisabled"
        Me.cbDisabled.Size = New System.Drawing.Size(166, 24)
        Me.cbDisabled.TabIndex = 9
        Me.cbDisabled.Text = "Account is disa&bled"
        '
        'cbAdmin
        '
        Me.cbAdmin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbAdmin.Location = New System.Drawing.Point(74, 144)
        Me.cbAdmin.Name = "cbAdmin"
        Me.cbAdmin.Size = New System.Drawing.Size(166, 24)
        Me.cbAdmin.TabIndex = 10
        Me.cbAdmin.Text = "Administrator"
        '
        'EditUserForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 176)
        Me.Controls.Add(Me.cbAdmin)
        Me.Controls.Add(Me.cbDisabled)
        Me.Controls.Add(Me.cbChange)
        Me.Controls.Add(Me.cbReadOnly)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtLogin)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEditUser"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Add User"
        Me.ResumeLayout(False)

    End Sub

End Class
