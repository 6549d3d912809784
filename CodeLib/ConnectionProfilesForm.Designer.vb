<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConnectionProfilesForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents ListView1 As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents btnCancel As PinkieControls.ButtonXP
    Friend WithEvents btnNew As PinkieControls.ButtonXP
    Friend WithEvents btnOpen As PinkieControls.ButtonXP
    Friend WithEvents btnEdit As PinkieControls.ButtonXP
    Friend WithEvents btnDelete As PinkieControls.ButtonXP
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents imageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ConnectionProfilesForm))
        Me.ListView1 = New UtilityLibrary.WinControls.ListViewEx
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.btnCancel = New PinkieControls.ButtonXP
        Me.btnOpen = New PinkieControls.ButtonXP
        Me.btnNew = New PinkieControls.ButtonXP
        Me.btnEdit = New PinkieControls.ButtonXP
        Me.btnDelete = New PinkieControls.ButtonXP
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnDefault = New PinkieControls.ButtonXP
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ListView1
        '
        Me.ListView1.CheckBookEvenRowBackColor = System.Drawing.Color.Empty
        Me.ListView1.CheckBookEvenRowForeColor = System.Drawing.Color.Empty
        Me.ListView1.CheckBookLookEnabled = False
        Me.ListView1.CheckBookOddRowBackColor = System.Drawing.Color.Empty
        Me.ListView1.CheckBookOddRowForeColor = System.Drawing.Color.Empty
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.fileTypeIcon = False
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderColor = System.Drawing.Color.Empty
        Me.ListView1.HeaderImageList = Nothing
        Me.ListView1.HideSelection = False
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.MultiSelect = False
        Me.ListView1.Name = "ListView1"
        Me.ListView1.PaintSortedColumnBackground = True
        Me.ListView1.Size = New System.Drawing.Size(404, 184)
        Me.ListView1.SortingEnabled = True
        Me.ListView1.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 7
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Profile Name"
        Me.ColumnHeader1.Width = 160
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Server"
        Me.ColumnHeader2.Width = 130
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "User"
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Default"
        Me.ColumnHeader4.Width = 50
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnCancel.DefaultScheme = False
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Hint = ""
        Me.btnCancel.Location = New System.Drawing.Point(342, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnCancel.Size = New System.Drawing.Size(56, 24)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Cancel"
        '
        'btnOpen
        '
        Me.btnOpen.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnOpen.DefaultScheme = False
        Me.btnOpen.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOpen.Enabled = False
        Me.btnOpen.Hint = ""
        Me.btnOpen.Location = New System.Drawing.Point(278, 4)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Scheme = PinkieControls.ButtonXP.Schemes.Blue
        Me.btnOpen.Size = New System.Drawing.Size(56, 24)
        Me.btnOpen.TabIndex = 8
        Me.btnOpen.Text = "Open"
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnNew.DefaultScheme = False
        Me.btnNew.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnNew.Hint = ""
        Me.btnNew.Location = New System.Drawing.Point(8, 4)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Scheme = PinkieControls.ButtonXP.Schemes.OliveGreen
        Me.btnNew.Size = New System.Drawing.Size(48, 24)
        Me.btnNew.TabIndex = 10
        Me.btnNew.Text = "New"
        '
        'btnEdit
        '
        Me.btnEdit.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnEdit.DefaultScheme = False
        Me.btnEdit.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnEdit.Enabled = False
        Me.btnEdit.Hint = ""
        Me.btnEdit.Location = New System.Drawing.Point(60, 4)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Scheme = PinkieControls.ButtonXP.Schemes.OliveGreen
        Me.btnEdit.Size = New System.Drawing.Size(48, 24)
        Me.btnEdit.TabIndex = 11
        Me.btnEdit.Text = "Edit"
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnDelete.DefaultScheme = False
        Me.btnDelete.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDelete.Enabled = False
        Me.btnDelete.Hint = ""
        Me.btnDelete.Location = New System.Drawing.Point(112, 4)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Scheme = PinkieControls.ButtonXP.Schemes.OliveGreen
        Me.btnDelete.Size = New System.Drawing.Size(48, 24)
        Me.btnDelete.TabIndex = 12
        Me.btnDelete.Text = "Delete"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.btnDefault)
        Me.Panel1.Controls.Add(Me.btnDelete)
        Me.Panel1.Controls.Add(Me.btnCancel)
        Me.Panel1.Controls.Add(Me.btnOpen)
        Me.Panel1.Controls.Add(Me.btnNew)
        Me.Panel1.Controls.Add(Me.btnEdit)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 184)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(404, 32)
        Me.Panel1.TabIndex = 14
        '
        'btnDefault
        '
        Me.btnDefault.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(236, Byte), Integer), CType(CType(233, Byte), Integer), CType(CType(216, Byte), Integer))
        Me.btnDefault.DefaultScheme = False
        Me.btnDefault.DialogResult = System.Windows.Forms.DialogResult.None
        Me.btnDefault.Enabled = False
        Me.btnDefault.Hint = "Default Connection (Load on startup)"
        Me.btnDefault.Location = New System.Drawing.Point(164, 4)
        Me.btnDefault.Name = "btnDefault"
        Me.btnDefault.Scheme = PinkieControls.ButtonXP.Schemes.OliveGreen
        Me.btnDefault.Size = New System.Drawing.Size(48, 24)
        Me.btnDefault.TabIndex = 13
        Me.btnDefault.Text = "Default"
        '
        'ConnectionProfilesForm
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(404, 216)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Panel1)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConnMgr"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connection Profiles"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnDefault As PinkieControls.ButtonXP
End Class
