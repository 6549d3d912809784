Partial Class DependencyForm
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
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tvDependencies As System.Windows.Forms.TreeView
    Friend WithEvents PictureBox1 As PictureBoxEx
    Friend WithEvents rtbNotesText As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As CollapsibleSplitter
    Friend WithEvents StatusBar1 As ThemedStatusBar
    Friend WithEvents StatusBarPanel2 As OwnerDrawPanel
    Friend WithEvents StatusBarPanel1 As OwnerDrawPanel
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tvDependencies = New System.Windows.Forms.TreeView
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.rtbNotesText = New System.Windows.Forms.RichTextBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PictureBox1 = New PictureBoxEx
        Me.Splitter1 = New CollapsibleSplitter
        Me.StatusBar1 = New ThemedStatusBar
        Me.StatusBarPanel1 = New OwnerDrawPanel
        Me.StatusBarPanel2 = New OwnerDrawPanel
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tvDependencies
        '
        Me.tvDependencies.BackColor = System.Drawing.SystemColors.Window
        Me.tvDependencies.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tvDependencies.CheckBoxes = True
        Me.tvDependencies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tvDependencies.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvDependencies.HotTracking = True
        Me.tvDependencies.ImageIndex = -1
        Me.tvDependencies.ItemHeight = 18
        Me.tvDependencies.Location = New System.Drawing.Point(2, 2)
        Me.tvDependencies.Name = "tvDependencies"
        Me.tvDependencies.SelectedImageIndex = -1
        Me.tvDependencies.ShowRootLines = False
        Me.tvDependencies.Size = New System.Drawing.Size(538, 284)
        Me.tvDependencies.Sorted = True
        Me.tvDependencies.TabIndex = 14
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.rtbNotesText)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(2, 294)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(538, 150)
        Me.Panel1.TabIndex = 15
        '
        'rtbNotesText
        '
        Me.rtbNotesText.BackColor = System.Drawing.SystemColors.Control
        Me.rtbNotesText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbNotesText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotesText.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.rtbNotesText.Location = New System.Drawing.Point(150, 0)
        Me.rtbNotesText.Name = "rtbNotesText"
        Me.rtbNotesText.ReadOnly = True
        Me.rtbNotesText.Size = New System.Drawing.Size(388, 150)
        Me.rtbNotesText.TabIndex = 11
        Me.rtbNotesText.Text = ""
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(150, 150)
        Me.Panel2.TabIndex = 16
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBox1.Image = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.SizeMode = PictureBoxEx.SizeModeEx.KeepRatio
        Me.PictureBox1.TabIndex = 10
        Me.PictureBox1.TabStop = False
        '
        'Splitter1
        '
        Me.Splitter1.ControlToHide = Me.Panel1
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.ExpandParentForm = False
        Me.Splitter1.Location = New System.Drawing.Point(2, 286)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.ParentForm = Nothing
        Me.Splitter1.Size = New System.Drawing.Size(538, 8)
        Me.Splitter1.TabIndex = 16
        Me.Splitter1.TabStop = False
        Me.Splitter1.VisualStyle = CollapsibleSplitter.SplitterStyle.Standard
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(2, 444)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(538, 20)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 17
        Me.StatusBar1.Text = "StatusBar1"
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Width = 50
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel2.Width = 488
        '
        'frmDependency
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(542, 466)
        Me.Controls.Add(Me.tvDependencies)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusBar1)
        Me.DockPadding.All = 2
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDependency"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Code Library Dependencies"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
