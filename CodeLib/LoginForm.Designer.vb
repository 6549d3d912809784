Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents XpLine2 As XpLine
    Friend WithEvents txtLogin As System.Windows.Forms.TextBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblUsername As System.Windows.Forms.Label
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents XpLine1 As XpLine
    Friend WithEvents cbProfileName As System.Windows.Forms.ComboBox
    Friend WithEvents btnProfile As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.XpLine2 = New XpLine
        Me.lblUsername = New System.Windows.Forms.Label
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtLogin = New System.Windows.Forms.TextBox
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.XpLine1 = New XpLine
        Me.cbProfileName = New System.Windows.Forms.ComboBox
        Me.btnProfile = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(215, 116)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(139, 116)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(70, 23)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        '
        'XpLine2
        '
        Me.XpLine2._LineDirection = XpLine.eLineDirection.HorizontalLeftToRight
        Me.XpLine2.EndColor = System.Drawing.SystemColors.ControlLight
        Me.XpLine2.LineWidth = 1
        Me.XpLine2.Location = New System.Drawing.Point(7, 104)
        Me.XpLine2.Name = "XpLine2"
        Me.XpLine2.Size = New System.Drawing.Size(280, 8)
        Me.XpLine2.StartColor = System.Drawing.SystemColors.ControlDarkDark
        Me.XpLine2.TabIndex = 13
        Me.XpLine2.UseGradientInterpolation = True
        '
        'lblUsername
        '
        Me.lblUsername.AutoSize = True
        Me.lblUsername.Location = New System.Drawing.Point(15, 52)
        Me.lblUsername.Name = "lblUsername"
        Me.lblUsername.Size = New System.Drawing.Size(58, 17)
        Me.lblUsername.TabIndex = 16
        Me.lblUsername.Text = "Username:"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(15, 78)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(55, 17)
        Me.lblPassword.TabIndex = 17
        Me.lblPassword.Text = "Password:"
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(88, 50)
        Me.txtLogin.MaxLength = 30
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(194, 21)
        Me.txtLogin.TabIndex = 6
        Me.txtLogin.Text = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(88, 76)
        Me.txtPassword.MaxLength = 30
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(194, 21)
        Me.txtPassword.TabIndex = 7
        Me.txtPassword.Text = ""
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(15, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 17)
        Me.Label5.TabIndex = 26
        Me.Label5.Text = "Profile name:"
        '
        'XpLine1
        '
        Me.XpLine1._LineDirection = XpLine.eLineDirection.HorizontalLeftToRight
        Me.XpLine1.EndColor = System.Drawing.SystemColors.ControlLight
        Me.XpLine1.LineWidth = 1
        Me.XpLine1.Location = New System.Drawing.Point(7, 34)
        Me.XpLine1.Name = "XpLine1"
        Me.XpLine1.Size = New System.Drawing.Size(280, 8)
        Me.XpLine1.StartColor = System.Drawing.SystemColors.ControlDarkDark
        Me.XpLine1.TabIndex = 27
        Me.XpLine1.UseGradientInterpolation = True
        '
        'cbProfileName
        '
        Me.cbProfileName.Location = New System.Drawing.Point(88, 6)
        Me.cbProfileName.Name = "cbProfileName"
        Me.cbProfileName.Size = New System.Drawing.Size(164, 21)
        Me.cbProfileName.TabIndex = 28
        '
        'btnProfile
        '
        Me.btnProfile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnProfile.Location = New System.Drawing.Point(258, 5)
        Me.btnProfile.Name = "btnProfile"
        Me.btnProfile.Size = New System.Drawing.Size(24, 23)
        Me.btnProfile.TabIndex = 29
        Me.btnProfile.Text = "..."
        '
        'LoginForm
        '
        Me.AcceptButton = Me.btnOK
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 14)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(294, 146)
        Me.Controls.Add(Me.btnProfile)
        Me.Controls.Add(Me.cbProfileName)
        Me.Controls.Add(Me.XpLine1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtLogin)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUsername)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.XpLine2)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDownLogin"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Code Library Login"
        Me.ResumeLayout(False)

    End Sub

End Class
