Partial Class BugReportForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New PinkieControls.ButtonXP
        Me.lblReporter = New System.Windows.Forms.Label
        Me.txtReporter = New System.Windows.Forms.TextBox
        Me.btnSend = New PinkieControls.ButtonXP
        Me.rtbError = New System.Windows.Forms.TextBox
        Me.rtbBug = New System.Windows.Forms.TextBox
        Me.lblBug = New System.Windows.Forms.Label
        Me.lblError = New System.Windows.Forms.Label
        Me.txtOS = New System.Windows.Forms.TextBox
        Me.lblOS = New System.Windows.Forms.Label
        Me.lblList = New System.Windows.Forms.Label
        Me.rtbComList = New System.Windows.Forms.TextBox
        Me.txtVersion = New System.Windows.Forms.TextBox
        Me.lblVersion = New System.Windows.Forms.Label
        Me.txtAppName = New System.Windows.Forms.TextBox
        Me.lblAppliction = New System.Windows.Forms.Label
        Me.lblFramework = New System.Windows.Forms.Label
        Me.tbAttachment = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnAttach = New PinkieControls.ButtonXP
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnCancel.DefaultScheme = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Hint = ""
        Me.btnCancel.Location = New System.Drawing.Point(362, 380)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'lblReporter
        '
        Me.lblReporter.AutoSize = True
        Me.lblReporter.Location = New System.Drawing.Point(9, 8)
        Me.lblReporter.Name = "lblReporter"
        Me.lblReporter.Size = New System.Drawing.Size(55, 16)
        Me.lblReporter.TabIndex = 5
        Me.lblReporter.Text = "Reporter: "
        '
        'txtReporter
        '
        Me.txtReporter.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtReporter.Location = New System.Drawing.Point(9, 24)
        Me.txtReporter.Name = "txtReporter"
        Me.txtReporter.Size = New System.Drawing.Size(229, 20)
        Me.txtReporter.TabIndex = 8
        Me.txtReporter.Text = ""
        '
        'btnSend
        '
        Me.btnSend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSend.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnSend.DefaultScheme = False
        Me.btnSend.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSend.Enabled = False
        Me.btnSend.Hint = ""
        Me.btnSend.Location = New System.Drawing.Point(282, 380)
        Me.btnSend.Name = "btnSend"
        Me.btnSend.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnSend.Size = New System.Drawing.Size(72, 24)
        Me.btnSend.TabIndex = 6
        Me.btnSend.Text = "Send"
        '
        'rtbError
        '
        Me.rtbError.Location = New System.Drawing.Point(9, 264)
        Me.rtbError.Multiline = True
        Me.rtbError.Name = "rtbError"
        Me.rtbError.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.rtbError.Size = New System.Drawing.Size(426, 50)
        Me.rtbError.TabIndex = 2
        Me.rtbError.Text = ""
        '
        'rtbBug
        '
        Me.rtbBug.Location = New System.Drawing.Point(9, 188)
        Me.rtbBug.Multiline = True
        Me.rtbBug.Name = "rtbBug"
        Me.rtbBug.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.rtbBug.Size = New System.Drawing.Size(426, 50)
        Me.rtbBug.TabIndex = 1
        Me.rtbBug.Text = ""
        '
        'lblBug
        '
        Me.lblBug.AutoSize = True
        Me.lblBug.Location = New System.Drawing.Point(9, 172)
        Me.lblBug.Name = "lblBug"
        Me.lblBug.Size = New System.Drawing.Size(142, 16)
        Me.lblBug.TabIndex = 9
        Me.lblBug.Text = "How does this bug appear?"
        '
        'lblError
        '
        Me.lblError.AutoSize = True
        Me.lblError.Location = New System.Drawing.Point(9, 248)
        Me.lblError.Name = "lblError"
        Me.lblError.Size = New System.Drawing.Size(90, 16)
        Me.lblError.TabIndex = 10
        Me.lblError.Text = "Error messages: "
        '
        'txtOS
        '
        Me.txtOS.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtOS.Location = New System.Drawing.Point(258, 24)
        Me.txtOS.Name = "txtOS"
        Me.txtOS.ReadOnly = True
        Me.txtOS.Size = New System.Drawing.Size(177, 20)
        Me.txtOS.TabIndex = 11
        Me.txtOS.Text = ""
        '
        'lblOS
        '
        Me.lblOS.AutoSize = True
        Me.lblOS.Location = New System.Drawing.Point(258, 8)
        Me.lblOS.Name = "lblOS"
        Me.lblOS.Size = New System.Drawing.Size(101, 16)
        Me.lblOS.TabIndex = 12
        Me.lblOS.Text = "Operating System: "
        '
        'lblList
        '
        Me.lblList.AutoSize = True
        Me.lblList.Location = New System.Drawing.Point(9, 96)
        Me.lblList.Name = "lblList"
        Me.lblList.Size = New System.Drawing.Size(87, 16)
        Me.lblList.TabIndex = 19
        Me.lblList.Text = "Component List:"
        '
        'rtbComList
        '
        Me.rtbComList.Location = New System.Drawing.Point(9, 112)
        Me.rtbComList.Multiline = True
        Me.rtbComList.Name = "rtbComList"
        Me.rtbComList.ReadOnly = True
        Me.rtbComList.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.rtbComList.Size = New System.Drawing.Size(426, 50)
        Me.rtbComList.TabIndex = 18
        Me.rtbComList.Text = ""
        '
        'txtVersion
        '
        Me.txtVersion.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVersion.Location = New System.Drawing.Point(258, 68)
        Me.txtVersion.Name = "txtVersion"
        Me.txtVersion.ReadOnly = True
        Me.txtVersion.Size = New System.Drawing.Size(177, 20)
        Me.txtVersion.TabIndex = 22
        Me.txtVersion.Text = ""
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.Location = New System.Drawing.Point(258, 52)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(49, 16)
        Me.lblVersion.TabIndex = 23
        Me.lblVersion.Text = "Version: "
        '
        'txtAppName
        '
        Me.txtAppName.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAppName.Location = New System.Drawing.Point(9, 68)
        Me.txtAppName.Name = "txtAppName"
        Me.txtAppName.ReadOnly = True
        Me.txtAppName.Size = New System.Drawing.Size(229, 20)
        Me.txtAppName.TabIndex = 20
        Me.txtAppName.Text = ""
        '
        'lblAppliction
        '
        Me.lblAppliction.AutoSize = True
        Me.lblAppliction.Location = New System.Drawing.Point(9, 52)
        Me.lblAppliction.Name = "lblAppliction"
        Me.lblAppliction.Size = New System.Drawing.Size(99, 16)
        Me.lblAppliction.TabIndex = 21
        Me.lblAppliction.Text = "Application Name: "
        '
        'lblFramework
        '
        Me.lblFramework.AutoSize = True
        Me.lblFramework.Location = New System.Drawing.Point(10, 384)
        Me.lblFramework.Name = "lblFramework"
        Me.lblFramework.Size = New System.Drawing.Size(90, 16)
        Me.lblFramework.TabIndex = 24
        Me.lblFramework.Text = ".NET Framework"
        '
        'tbAttachment
        '
        Me.tbAttachment.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbAttachment.Location = New System.Drawing.Point(9, 344)
        Me.tbAttachment.Name = "tbAttachment"
        Me.tbAttachment.Size = New System.Drawing.Size(395, 20)
        Me.tbAttachment.TabIndex = 25
        Me.tbAttachment.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 326)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(121, 16)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Attachment (Optional): "
        '
        'btnAttach
        '
        Me.btnAttach.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAttach.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnAttach.DefaultScheme = False
        Me.btnAttach.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnAttach.Hint = ""
        Me.btnAttach.Location = New System.Drawing.Point(408, 342)
        Me.btnAttach.Name = "btnAttach"
        Me.btnAttach.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnAttach.Size = New System.Drawing.Size(26, 24)
        Me.btnAttach.TabIndex = 27
        Me.btnAttach.Text = "..."
        '
        'BugReportForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(444, 412)
        Me.Controls.Add(Me.btnAttach)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tbAttachment)
        Me.Controls.Add(Me.lblFramework)
        Me.Controls.Add(Me.txtVersion)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.txtAppName)
        Me.Controls.Add(Me.lblAppliction)
        Me.Controls.Add(Me.lblList)
        Me.Controls.Add(Me.rtbComList)
        Me.Controls.Add(Me.txtOS)
        Me.Controls.Add(Me.lblOS)
        Me.Controls.Add(Me.lblError)
        Me.Controls.Add(Me.lblBug)
        Me.Controls.Add(Me.rtbBug)
        Me.Controls.Add(Me.rtbError)
        Me.Controls.Add(Me.btnSend)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.txtReporter)
        Me.Controls.Add(Me.lblReporter)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "frmBugReport"
        Me.ShowInTaskbar = False
        Me.Text = "Bug Report"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblReporter As System.Windows.Forms.Label
    Friend WithEvents txtReporter As System.Windows.Forms.TextBox
    Friend WithEvents txtOS As System.Windows.Forms.TextBox
    Friend WithEvents rtbError As System.Windows.Forms.TextBox
    Friend WithEvents rtbBug As System.Windows.Forms.TextBox
    Friend WithEvents rtbComList As System.Windows.Forms.TextBox
    Friend WithEvents txtVersion As System.Windows.Forms.TextBox
    Friend WithEvents txtAppName As System.Windows.Forms.TextBox
    Friend WithEvents lblFramework As System.Windows.Forms.Label
    Friend WithEvents btnCancel As PinkieControls.ButtonXP
    Friend WithEvents btnSend As PinkieControls.ButtonXP
    Friend WithEvents lblBug As System.Windows.Forms.Label
    Friend WithEvents lblError As System.Windows.Forms.Label
    Friend WithEvents lblList As System.Windows.Forms.Label
    Friend WithEvents lblOS As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblAppliction As System.Windows.Forms.Label
    Friend WithEvents tbAttachment As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnAttach As PinkieControls.ButtonXP
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
End Class
