Partial Class ConnectionDialog
    Inherits System.Windows.Forms.Form

#Region "Dispose"

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As PinkieControls.ButtonXP
    Friend WithEvents btnOK As PinkieControls.ButtonXP
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents XpLine1 As CodeLib.GradientLine
    Friend WithEvents XpLine2 As CodeLib.GradientLine
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents rbWindows As System.Windows.Forms.RadioButton
    Friend WithEvents rbSQL As System.Windows.Forms.RadioButton
    Friend WithEvents txtServer As UtilityLibrary.WinControls.TextComboBox
    Friend WithEvents txtLogin As UtilityLibrary.WinControls.TextBoxEx
    Friend WithEvents txtPassword As UtilityLibrary.WinControls.TextBoxEx
    Friend WithEvents XpLine3 As CodeLib.GradientLine
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnTest As PinkieControls.ButtonXP
    Friend WithEvents txtProfile As UtilityLibrary.WinControls.TextBoxEx

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ConnectionDialog))
        Me.btnCancel = New PinkieControls.ButtonXP
        Me.btnOK = New PinkieControls.ButtonXP
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.XpLine1 = New CodeLib.GradientLine
        Me.XpLine2 = New CodeLib.GradientLine
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.rbWindows = New System.Windows.Forms.RadioButton
        Me.rbSQL = New System.Windows.Forms.RadioButton
        Me.txtServer = New UtilityLibrary.WinControls.TextComboBox
        Me.txtLogin = New UtilityLibrary.WinControls.TextBoxEx
        Me.txtPassword = New UtilityLibrary.WinControls.TextBoxEx
        Me.XpLine3 = New CodeLib.GradientLine
        Me.txtProfile = New UtilityLibrary.WinControls.TextBoxEx
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.btnTest = New PinkieControls.ButtonXP
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(236, Byte), CType(233, Byte), CType(216, Byte))
        Me.btnCancel.DefaultScheme = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Hint = ""
        Me.btnCancel.Location = New System.Drawing.Point(268, 232)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnCancel.Size = New System.Drawing.Size(64, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(236, Byte), CType(233, Byte), CType(216, Byte))
        Me.btnOK.DefaultScheme = False
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Enabled = False
        Me.btnOK.Hint = ""
        Me.btnOK.Location = New System.Drawing.Point(196, 232)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnOK.Size = New System.Drawing.Size(64, 24)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "OK"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 56)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'XpLine1
        '
        Me.XpLine1._LineDirection = CodeLib.GradientLine.LineDirection.Horizontal
        Me.XpLine1.EndColor = System.Drawing.SystemColors.ControlLight
        Me.XpLine1.LineWidth = 1
        Me.XpLine1.Location = New System.Drawing.Point(2, 88)
        Me.XpLine1.Name = "XpLine1"
        Me.XpLine1.Size = New System.Drawing.Size(340, 8)
        Me.XpLine1.StartColor = System.Drawing.SystemColors.ControlDarkDark
        Me.XpLine1.TabIndex = 12
        Me.XpLine1.UseGradientInterpolation = True
        '
        'XpLine2
        '
        Me.XpLine2._LineDirection = CodeLib.GradientLine.LineDirection.Horizontal
        Me.XpLine2.EndColor = System.Drawing.SystemColors.ControlLight
        Me.XpLine2.LineWidth = 1
        Me.XpLine2.Location = New System.Drawing.Point(2, 216)
        Me.XpLine2.Name = "XpLine2"
        Me.XpLine2.Size = New System.Drawing.Size(340, 8)
        Me.XpLine2.StartColor = System.Drawing.SystemColors.ControlDarkDark
        Me.XpLine2.TabIndex = 13
        Me.XpLine2.UseGradientInterpolation = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 14
        Me.Label1.Text = "Connect using:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(72, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(66, 16)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "SQL Server:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(56, 170)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(67, 16)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Login name:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(56, 194)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 16)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Password:"
        '
        'rbWindows
        '
        Me.rbWindows.Checked = True
        Me.rbWindows.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbWindows.Location = New System.Drawing.Point(24, 120)
        Me.rbWindows.Name = "rbWindows"
        Me.rbWindows.Size = New System.Drawing.Size(144, 24)
        Me.rbWindows.TabIndex = 18
        Me.rbWindows.TabStop = True
        Me.rbWindows.Text = "Windows authentication"
        '
        'rbSQL
        '
        Me.rbSQL.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.rbSQL.Location = New System.Drawing.Point(24, 140)
        Me.rbSQL.Name = "rbSQL"
        Me.rbSQL.Size = New System.Drawing.Size(152, 24)
        Me.rbSQL.TabIndex = 19
        Me.rbSQL.Text = "SQL Server authentication"
        '
        'txtServer
        '
        Me.txtServer.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.txtServer.Location = New System.Drawing.Point(152, 64)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(176, 21)
        Me.txtServer.TabIndex = 20
        Me.txtServer.ToolBarUse = False
        '
        'txtLogin
        '
        Me.txtLogin.Location = New System.Drawing.Point(152, 168)
        Me.txtLogin.Name = "txtLogin"
        Me.txtLogin.Size = New System.Drawing.Size(176, 20)
        Me.txtLogin.TabIndex = 21
        Me.txtLogin.Text = ""
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(152, 192)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(176, 20)
        Me.txtPassword.TabIndex = 22
        Me.txtPassword.Text = ""
        '
        'XpLine3
        '
        Me.XpLine3._LineDirection = CodeLib.GradientLine.LineDirection.Horizontal
        Me.XpLine3.EndColor = System.Drawing.SystemColors.ControlLight
        Me.XpLine3.LineWidth = 1
        Me.XpLine3.Location = New System.Drawing.Point(2, 48)
        Me.XpLine3.Name = "XpLine3"
        Me.XpLine3.Size = New System.Drawing.Size(340, 8)
        Me.XpLine3.StartColor = System.Drawing.SystemColors.ControlDarkDark
        Me.XpLine3.TabIndex = 23
        Me.XpLine3.UseGradientInterpolation = True
        '
        'txtProfile
        '
        Me.txtProfile.Location = New System.Drawing.Point(152, 8)
        Me.txtProfile.Name = "txtProfile"
        Me.txtProfile.Size = New System.Drawing.Size(176, 20)
        Me.txtProfile.TabIndex = 24
        Me.txtProfile.Text = ""
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(64, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(71, 16)
        Me.Label5.TabIndex = 25
        Me.Label5.Text = "Profile name:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 8.0!)
        Me.Label6.ForeColor = System.Drawing.Color.RoyalBlue
        Me.Label6.Location = New System.Drawing.Point(112, 32)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(218, 16)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Enter any suitable name for this connection."
        '
        'btnTest
        '
        Me.btnTest.BackColor = System.Drawing.Color.FromArgb(CType(0, Byte), CType(236, Byte), CType(233, Byte), CType(216, Byte))
        Me.btnTest.DefaultScheme = False
        Me.btnTest.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnTest.Enabled = False
        Me.btnTest.Hint = ""
        Me.btnTest.Location = New System.Drawing.Point(12, 232)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnTest.Size = New System.Drawing.Size(64, 24)
        Me.btnTest.TabIndex = 27
        Me.btnTest.Text = "Test"
        '
        'frmConn
        '
        Me.AcceptButton = Me.btnOK
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 264)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtProfile)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtLogin)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.XpLine3)
        Me.Controls.Add(Me.rbSQL)
        Me.Controls.Add(Me.rbWindows)
        Me.Controls.Add(Me.XpLine2)
        Me.Controls.Add(Me.XpLine1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConn"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connect to SQL Server"
        Me.ResumeLayout(False)

    End Sub

End Class
