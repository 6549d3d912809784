Partial Class FindReplaceForm
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnFind As PinkieControls.ButtonXP
    Friend WithEvents btnClose As PinkieControls.ButtonXP
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFind As UtilityLibrary.WinControls.TextBoxEx
    Friend WithEvents txtReplace As UtilityLibrary.WinControls.TextBoxEx
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnReplace As PinkieControls.ButtonXP
    Friend WithEvents chkMatchWord As System.Windows.Forms.CheckBox
    Friend WithEvents chkMatchCase As System.Windows.Forms.CheckBox
    Friend WithEvents btnReplaceAll As PinkieControls.ButtonXP
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer. 
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnFind = New PinkieControls.ButtonXP
        Me.btnClose = New PinkieControls.ButtonXP
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtFind = New UtilityLibrary.WinControls.TextBoxEx
        Me.btnReplace = New PinkieControls.ButtonXP
        Me.txtReplace = New UtilityLibrary.WinControls.TextBoxEx
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkMatchWord = New System.Windows.Forms.CheckBox
        Me.chkMatchCase = New System.Windows.Forms.CheckBox
        Me.btnReplaceAll = New PinkieControls.ButtonXP
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnFind
        '
        Me.btnFind.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnFind.DefaultScheme = False
        Me.btnFind.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnFind.Enabled = False
        Me.btnFind.Hint = ""
        Me.btnFind.Location = New System.Drawing.Point(296, 8)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnFind.Size = New System.Drawing.Size(72, 24)
        Me.btnFind.TabIndex = 2
        Me.btnFind.Text = "&Find Next"
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnClose.DefaultScheme = False
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Hint = ""
        Me.btnClose.Location = New System.Drawing.Point(296, 5)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnClose.Size = New System.Drawing.Size(72, 24)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Fi&nd what : "
        '
        'txtFind
        '
        Me.txtFind.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFind.Location = New System.Drawing.Point(88, 10)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(200, 20)
        Me.txtFind.TabIndex = 1
        Me.txtFind.Text = ""
        '
        'btnReplace
        '
        Me.btnReplace.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnReplace.DefaultScheme = False
        Me.btnReplace.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnReplace.Enabled = False
        Me.btnReplace.Hint = ""
        Me.btnReplace.Location = New System.Drawing.Point(296, 1)
        Me.btnReplace.Name = "btnReplace"
        Me.btnReplace.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnReplace.Size = New System.Drawing.Size(72, 24)
        Me.btnReplace.TabIndex = 6
        Me.btnReplace.Text = "&Replace"
        '
        'txtReplace
        '
        Me.txtReplace.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReplace.Location = New System.Drawing.Point(88, 3)
        Me.txtReplace.Name = "txtReplace"
        Me.txtReplace.Size = New System.Drawing.Size(200, 20)
        Me.txtReplace.TabIndex = 7
        Me.txtReplace.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(78, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Re&place with : "
        '
        'chkMatchWord
        '
        Me.chkMatchWord.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkMatchWord.Location = New System.Drawing.Point(8, 18)
        Me.chkMatchWord.Name = "chkMatchWord"
        Me.chkMatchWord.Size = New System.Drawing.Size(120, 16)
        Me.chkMatchWord.TabIndex = 11
        Me.chkMatchWord.Text = "Match Whole Word"
        '
        'chkMatchCase
        '
        Me.chkMatchCase.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkMatchCase.Location = New System.Drawing.Point(8, 0)
        Me.chkMatchCase.Name = "chkMatchCase"
        Me.chkMatchCase.Size = New System.Drawing.Size(88, 16)
        Me.chkMatchCase.TabIndex = 10
        Me.chkMatchCase.Text = "Match Case"
        '
        'btnReplaceAll
        '
        Me.btnReplaceAll.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnReplaceAll.DefaultScheme = False
        Me.btnReplaceAll.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnReplaceAll.Enabled = False
        Me.btnReplaceAll.Hint = ""
        Me.btnReplaceAll.Location = New System.Drawing.Point(296, 32)
        Me.btnReplaceAll.Name = "btnReplaceAll"
        Me.btnReplaceAll.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnReplaceAll.Size = New System.Drawing.Size(72, 24)
        Me.btnReplaceAll.TabIndex = 12
        Me.btnReplaceAll.Text = "Replace &All"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.txtFind)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.btnFind)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(378, 38)
        Me.Panel1.TabIndex = 13
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.btnClose)
        Me.Panel2.Controls.Add(Me.chkMatchCase)
        Me.Panel2.Controls.Add(Me.chkMatchWord)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 96)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(378, 40)
        Me.Panel2.TabIndex = 14
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.txtReplace)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.btnReplace)
        Me.Panel3.Controls.Add(Me.btnReplaceAll)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel3.Location = New System.Drawing.Point(0, 38)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(378, 58)
        Me.Panel3.TabIndex = 15
        '
        'frmFind
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(378, 136)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmFind"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
