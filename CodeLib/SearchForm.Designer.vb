Partial Class SearchForm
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

    Friend WithEvents tcbSearch As UtilityLibrary.WinControls.TextComboBox
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents btnFind As PinkieControls.ButtonXP
    Friend WithEvents btnClose As PinkieControls.ButtonXP
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents cbDescription As System.Windows.Forms.CheckBox
    Friend WithEvents cbNotes As System.Windows.Forms.CheckBox
    Friend WithEvents cbCode As System.Windows.Forms.CheckBox
    Friend WithEvents cbFile As System.Windows.Forms.CheckBox
    Friend WithEvents cbWeb As System.Windows.Forms.CheckBox
    Friend WithEvents cbWhole As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbCreate As System.Windows.Forms.CheckBox
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateTimePicker2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.btnFind = New PinkieControls.ButtonXP
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox
        Me.btnClose = New PinkieControls.ButtonXP
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.cbWeb = New System.Windows.Forms.CheckBox
        Me.cbFile = New System.Windows.Forms.CheckBox
        Me.cbCode = New System.Windows.Forms.CheckBox
        Me.cbNotes = New System.Windows.Forms.CheckBox
        Me.cbDescription = New System.Windows.Forms.CheckBox
        Me.cbWhole = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.DateTimePicker2 = New System.Windows.Forms.DateTimePicker
        Me.DateTimePicker1 = New System.Windows.Forms.DateTimePicker
        Me.cbCreate = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnFind
        '
        Me.btnFind.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnFind.DefaultScheme = False
        Me.btnFind.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnFind.Hint = ""
        Me.btnFind.Location = New System.Drawing.Point(320, 6)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnFind.Size = New System.Drawing.Size(64, 24)
        Me.btnFind.TabIndex = 2
        Me.btnFind.Text = "&Find"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CheckedListBox1.Location = New System.Drawing.Point(3, 16)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(377, 94)
        Me.CheckedListBox1.TabIndex = 3
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnClose.DefaultScheme = False
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Hint = ""
        Me.btnClose.Location = New System.Drawing.Point(320, 32)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnClose.Size = New System.Drawing.Size(64, 24)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(63, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Fi&nd what : "
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckedListBox1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(5, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(383, 120)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search in Database(s)"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbWeb)
        Me.GroupBox2.Controls.Add(Me.cbFile)
        Me.GroupBox2.Controls.Add(Me.cbCode)
        Me.GroupBox2.Controls.Add(Me.cbNotes)
        Me.GroupBox2.Controls.Add(Me.cbDescription)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(6, 56)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(383, 72)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Search in the following fields"
        '
        'cbWeb
        '
        Me.cbWeb.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbWeb.Location = New System.Drawing.Point(152, 40)
        Me.cbWeb.Name = "cbWeb"
        Me.cbWeb.Size = New System.Drawing.Size(80, 24)
        Me.cbWeb.TabIndex = 4
        Me.cbWeb.Tag = "Web"
        Me.cbWeb.Text = "Web"
        '
        'cbFile
        '
        Me.cbFile.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbFile.Location = New System.Drawing.Point(20, 40)
        Me.cbFile.Name = "cbFile"
        Me.cbFile.Size = New System.Drawing.Size(80, 24)
        Me.cbFile.TabIndex = 3
        Me.cbFile.Tag = "File"
        Me.cbFile.Text = "Files"
        '
        'cbCode
        '
        Me.cbCode.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCode.Location = New System.Drawing.Point(280, 16)
        Me.cbCode.Name = "cbCode"
        Me.cbCode.Size = New System.Drawing.Size(80, 24)
        Me.cbCode.TabIndex = 2
        Me.cbCode.Tag = "Code"
        Me.cbCode.Text = "Code"
        '
        'cbNotes
        '
        Me.cbNotes.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbNotes.Location = New System.Drawing.Point(152, 16)
        Me.cbNotes.Name = "cbNotes"
        Me.cbNotes.Size = New System.Drawing.Size(80, 24)
        Me.cbNotes.TabIndex = 1
        Me.cbNotes.Tag = "Notes"
        Me.cbNotes.Text = "Notes"
        '
        'cbDescription
        '
        Me.cbDescription.Enabled = False
        Me.cbDescription.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbDescription.Location = New System.Drawing.Point(20, 16)
        Me.cbDescription.Name = "cbDescription"
        Me.cbDescription.Size = New System.Drawing.Size(80, 24)
        Me.cbDescription.TabIndex = 0
        Me.cbDescription.Tag = "Description"
        Me.cbDescription.Text = "Node"
        '
        'cbWhole
        '
        Me.cbWhole.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbWhole.Location = New System.Drawing.Point(10, 32)
        Me.cbWhole.Name = "cbWhole"
        Me.cbWhole.TabIndex = 9
        Me.cbWhole.Tag = "Whole"
        Me.cbWhole.Text = "Find whole word"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.DateTimePicker2)
        Me.GroupBox3.Controls.Add(Me.DateTimePicker1)
        Me.GroupBox3.Controls.Add(Me.cbCreate)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(6, 248)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(383, 48)
        Me.GroupBox3.TabIndex = 10
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Additional search filters"
        '
        'DateTimePicker2
        '
        Me.DateTimePicker2.Location = New System.Drawing.Point(264, 18)
        Me.DateTimePicker2.Name = "DateTimePicker2"
        Me.DateTimePicker2.Size = New System.Drawing.Size(112, 20)
        Me.DateTimePicker2.TabIndex = 7
        '
        'DateTimePicker1
        '
        Me.DateTimePicker1.Location = New System.Drawing.Point(120, 18)
        Me.DateTimePicker1.Name = "DateTimePicker1"
        Me.DateTimePicker1.Size = New System.Drawing.Size(112, 20)
        Me.DateTimePicker1.TabIndex = 6
        '
        'cbCreate
        '
        Me.cbCreate.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cbCreate.Location = New System.Drawing.Point(8, 16)
        Me.cbCreate.Name = "cbCreate"
        Me.cbCreate.TabIndex = 5
        Me.cbCreate.Tag = "Create"
        Me.cbCreate.Text = "Created between"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(234, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 16)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "and"
        '
        'frmSearch
        '
        Me.AcceptButton = Me.btnFind
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(394, 302)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.cbWhole)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnFind)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmSearch"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Find in Database(s)"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
