Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private _components As System.ComponentModel.IContainer
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents notesPrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents picPrintDocument As System.Drawing.Printing.PrintDocument
    Friend WithEvents PageSetupDialog1 As System.Windows.Forms.PageSetupDialog
    Friend WithEvents PrintPreviewDialog1 As System.Windows.Forms.PrintPreviewDialog
    Friend WithEvents imageList2 As System.Windows.Forms.ImageList
    Friend WithEvents panelRight As System.Windows.Forms.Panel
    Friend WithEvents rtbNotesText As NotesTextBox
    Friend WithEvents SplitterPicList As CollapsibleSplitter
    Friend WithEvents panelPicList As System.Windows.Forms.Panel
    Friend WithEvents SplitterPic As CollapsibleSplitter
    Friend WithEvents panelPic As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As PictureBoxEx
    Friend WithEvents PictureList As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents lvBookmarks As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents lvChildParent As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents rtbNotes As NotesTextBox
    Friend WithEvents tpCode As Crownwood.Magic.Controls.TabPage
    Friend WithEvents tpFiles As Crownwood.Magic.Controls.TabPage
    Friend WithEvents tpDependencies As Crownwood.Magic.Controls.TabPage
    Friend WithEvents tvCodeItems As System.Windows.Forms.TreeView
    Friend WithEvents panelCenter As System.Windows.Forms.Panel
    Friend WithEvents tbContent As Crownwood.Magic.Controls.TabControl
    Friend WithEvents tpNotes As Crownwood.Magic.Controls.TabPage
    Friend WithEvents sbpWeb As OwnerDrawPanel
    Friend WithEvents sbWeb As ThemedStatusBar
    Friend WithEvents tpChildParent As Crownwood.Magic.Controls.TabPage
    Friend WithEvents sbpTreeNode As OwnerDrawPanel
    Friend WithEvents sbpElapsed As OwnerDrawPanel
    Friend WithEvents sbpRowAndCol As OwnerDrawPanel
    Friend WithEvents InsPanel As OwnerDrawPanel
    Friend WithEvents sbMain As ThemedStatusBar
    Friend WithEvents sbpWebTitle As OwnerDrawPanel
    Friend WithEvents tbRoot As Crownwood.Magic.Controls.TabControl
    Friend WithEvents lblDescription As GradientLabel
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents panelMain As System.Windows.Forms.Panel
    Friend WithEvents CustomChart1 As ChartControl
    Friend WithEvents pbMain As PictureBoxEx
    Friend WithEvents niSysTray As UtilityLibrary.WinControls.NotifyIconEx
    Friend WithEvents cmSysTray As UtilityLibrary.Menus.ContextMenuEx
    Friend WithEvents miSysShow As UtilityLibrary.Menus.MenuItemEx
    Friend WithEvents miSysAbout As UtilityLibrary.Menus.MenuItemEx
    Friend WithEvents miSeparate2 As UtilityLibrary.Menus.MenuItemEx
    Friend WithEvents miSysExit As UtilityLibrary.Menus.MenuItemEx
    Friend WithEvents FileList As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents lvSearch As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents lvFile As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents lvDependencies As UtilityLibrary.WinControls.ListViewEx
    Friend WithEvents SplitterFile As System.Windows.Forms.Splitter
    Friend WithEvents tpWeb As Crownwood.Magic.Controls.TabPage
    Friend WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me._components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(MainForm))
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.notesPrintDocument = New System.Drawing.Printing.PrintDocument
        Me.picPrintDocument = New System.Drawing.Printing.PrintDocument
        Me.PageSetupDialog1 = New System.Windows.Forms.PageSetupDialog
        Me.PrintPreviewDialog1 = New System.Windows.Forms.PrintPreviewDialog
        Me.imageList2 = New System.Windows.Forms.ImageList(Me._components)
        Me.panelRight = New System.Windows.Forms.Panel
        Me.rtbNotesText = New NotesTextBox
        Me.SplitterPicList = New CollapsibleSplitter
        Me.panelPicList = New System.Windows.Forms.Panel
        Me.SplitterPic = New CollapsibleSplitter
        Me.panelPic = New System.Windows.Forms.Panel
        Me.PictureBox1 = New PictureBoxEx
        Me.SplitterFile = New System.Windows.Forms.Splitter
        Me.PictureList = New UtilityLibrary.WinControls.ListViewEx
        Me.lvSearch = New UtilityLibrary.WinControls.ListViewEx
        Me.lvBookmarks = New UtilityLibrary.WinControls.ListViewEx
        Me.lvChildParent = New UtilityLibrary.WinControls.ListViewEx
        Me.tvCodeItems = New System.Windows.Forms.TreeView
        Me.panelCenter = New System.Windows.Forms.Panel
        Me.tbContent = New Crownwood.Magic.Controls.TabControl
        Me.tpNotes = New Crownwood.Magic.Controls.TabPage
        Me.rtbNotes = New NotesTextBox
        Me.tpCode = New Crownwood.Magic.Controls.TabPage
        Me.tpFiles = New Crownwood.Magic.Controls.TabPage
        Me.tpDependencies = New Crownwood.Magic.Controls.TabPage
        Me.FileList = New UtilityLibrary.WinControls.ListViewEx
        Me.lvFile = New UtilityLibrary.WinControls.ListViewEx
        Me.lvDependencies = New UtilityLibrary.WinControls.ListViewEx
        Me.tpWeb = New Crownwood.Magic.Controls.TabPage
        Me.tpChildParent = New Crownwood.Magic.Controls.TabPage
        Me.tbRoot = New Crownwood.Magic.Controls.TabControl
        Me.panelMain = New System.Windows.Forms.Panel
        Me.CustomChart1 = New ChartControl
        Me.pbMain = New PictureBoxEx
        Me.lblDescription = New GradientLabel
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog
        Me.niSysTray = New UtilityLibrary.WinControls.NotifyIconEx(Me._components)
        Me.cmSysTray = New UtilityLibrary.Menus.ContextMenuEx
        Me.miSysShow = New UtilityLibrary.Menus.MenuItemEx
        Me.miSysAbout = New UtilityLibrary.Menus.MenuItemEx
        Me.miSeparate2 = New UtilityLibrary.Menus.MenuItemEx
        Me.miSysExit = New UtilityLibrary.Menus.MenuItemEx
        Me.sbMain = New ThemedStatusBar
        Me.sbpTreeNode = New OwnerDrawPanel
        Me.sbpRowAndCol = New OwnerDrawPanel
        Me.InsPanel = New OwnerDrawPanel
        Me.sbpElapsed = New OwnerDrawPanel
        Me.sbWeb = New ThemedStatusBar
        Me.sbpWebTitle = New OwnerDrawPanel
        Me.sbpWeb = New OwnerDrawPanel
        Me.pbLogo = New System.Windows.Forms.PictureBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me._components)
        Me.panelRight.SuspendLayout()
        Me.panelPic.SuspendLayout()
        Me.panelCenter.SuspendLayout()
        Me.tbContent.SuspendLayout()
        Me.tpNotes.SuspendLayout()
        Me.tpFiles.SuspendLayout()
        Me.tpDependencies.SuspendLayout()
        Me.tpWeb.SuspendLayout()
        Me.tpChildParent.SuspendLayout()
        Me.panelMain.SuspendLayout()
        CType(Me.sbpTreeNode, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpRowAndCol, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InsPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpElapsed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpWebTitle, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpWeb, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'FolderBrowserDialog1
        '
        Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.Desktop
        Me.FolderBrowserDialog1.Description = "Destination path (will be created if does not exist)"
        Me.FolderBrowserDialog1.ShowNewFolderButton = True
        '
        'PageSetupDialog1
        '
        Me.PageSetupDialog1.Document = Me.notesPrintDocument
        '
        'PrintPreviewDialog1
        '
        Me.PrintPreviewDialog1.AutoScrollMargin = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.AutoScrollMinSize = New System.Drawing.Size(0, 0)
        Me.PrintPreviewDialog1.ClientSize = New System.Drawing.Size(400, 300)
        Me.PrintPreviewDialog1.Document = Me.notesPrintDocument
        Me.PrintPreviewDialog1.Enabled = True
        Me.PrintPreviewDialog1.Icon = CType(resources.GetObject("PrintPreviewDialog1.Icon"), System.Drawing.Icon)
        Me.PrintPreviewDialog1.Location = New System.Drawing.Point(155, 17)
        Me.PrintPreviewDialog1.MinimumSize = New System.Drawing.Size(375, 250)
        Me.PrintPreviewDialog1.Name = "PrintPreviewDialog1"
        Me.PrintPreviewDialog1.TransparencyKey = System.Drawing.Color.Empty
        Me.PrintPreviewDialog1.Visible = False
        '
        'imageList2
        '
        Me.imageList2.ColorDepth = System.Windows.Forms.ColorDepth.Depth16Bit
        Me.imageList2.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageList2.ImageStream = CType(resources.GetObject("imageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList2.TransparentColor = System.Drawing.Color.Transparent
        '
        'panelRight
        '
        Me.panelRight.BackColor = System.Drawing.SystemColors.Control
        Me.panelRight.Controls.Add(Me.rtbNotesText)
        Me.panelRight.Controls.Add(Me.SplitterPicList)
        Me.panelRight.Controls.Add(Me.panelPicList)
        Me.panelRight.Controls.Add(Me.SplitterPic)
        Me.panelRight.Controls.Add(Me.panelPic)
        Me.panelRight.Location = New System.Drawing.Point(598, 25)
        Me.panelRight.Name = "panelRight"
        Me.panelRight.Size = New System.Drawing.Size(200, 384)
        Me.panelRight.TabIndex = 7
        '
        'rtbNotesText
        '
        Me.rtbNotesText.BackColor = System.Drawing.SystemColors.Control
        Me.rtbNotesText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.rtbNotesText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotesText.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbNotesText.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.rtbNotesText.Location = New System.Drawing.Point(0, 0)
        Me.rtbNotesText.Name = "rtbNotesText"
        Me.rtbNotesText.ReadOnly = True
        Me.rtbNotesText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.rtbNotesText.Size = New System.Drawing.Size(100, 100)
        Me.rtbNotesText.TabIndex = 1
        Me.rtbNotesText.Text = ""
        '
        'SplitterPicList
        '
        Me.SplitterPicList.ControlToHide = Me.panelPicList
        Me.SplitterPicList.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.SplitterPicList.ExpandParentForm = False
        Me.SplitterPicList.Location = New System.Drawing.Point(0, 0)
        Me.SplitterPicList.Name = "SplitterPicList"
        Me.SplitterPicList.ParentForm = Nothing
        Me.SplitterPicList.Size = New System.Drawing.Size(200, 8)
        Me.SplitterPicList.TabIndex = 2
        Me.SplitterPicList.TabStop = False
        Me.SplitterPicList.VisualStyle = CollapsibleSplitter.SplitterStyle.Standard
        '
        'panelPicList
        '
        Me.panelPicList.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panelPicList.Location = New System.Drawing.Point(0, 134)
        Me.panelPicList.Name = "panelPicList"
        Me.panelPicList.Size = New System.Drawing.Size(200, 90)
        Me.panelPicList.TabIndex = 0
        '
        'SplitterPic
        '
        Me.SplitterPic.ControlToHide = Me.panelPic
        Me.SplitterPic.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterPic.ExpandParentForm = False
        Me.SplitterPic.Location = New System.Drawing.Point(0, 0)
        Me.SplitterPic.Name = "SplitterPic"
        Me.SplitterPic.ParentForm = Nothing
        Me.SplitterPic.Size = New System.Drawing.Size(200, 8)
        Me.SplitterPic.TabIndex = 0
        Me.SplitterPic.TabStop = False
        Me.SplitterPic.VisualStyle = CollapsibleSplitter.SplitterStyle.Standard
        '
        'panelPic
        '
        Me.panelPic.BackColor = System.Drawing.SystemColors.Control
        Me.panelPic.Controls.Add(Me.PictureBox1)
        Me.panelPic.Dock = System.Windows.Forms.DockStyle.Top
        Me.panelPic.Location = New System.Drawing.Point(0, 0)
        Me.panelPic.Name = "panelPic"
        Me.panelPic.Size = New System.Drawing.Size(200, 200)
        Me.panelPic.TabIndex = 13
        '
        'PictureBox1
        '
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Location = New System.Drawing.Point(75, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(100, 100)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'SplitterFile
        '
        Me.SplitterFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.SplitterFile.Location = New System.Drawing.Point(0, 188)
        Me.SplitterFile.Name = "SplitterFile"
        Me.SplitterFile.Size = New System.Drawing.Size(844, 4)
        Me.SplitterFile.TabIndex = 2
        Me.SplitterFile.TabStop = False
        '
        'PictureList
        '
        Me.PictureList.AllowDrop = True
        Me.PictureList.CheckBookEvenRowBackColor = System.Drawing.Color.WhiteSmoke
        Me.PictureList.CheckBookEvenRowForeColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Me.PictureList.CheckBookLookEnabled = False
        Me.PictureList.CheckBookOddRowBackColor = System.Drawing.Color.White
        Me.PictureList.CheckBookOddRowForeColor = System.Drawing.Color.FromArgb(64, 64, 64)
        Me.PictureList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureList.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PictureList.FullRowSelect = True
        Me.PictureList.HeaderColor = System.Drawing.Color.Empty
        Me.PictureList.HeaderImageList = Nothing
        Me.PictureList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.PictureList.HideSelection = False
        Me.PictureList.Location = New System.Drawing.Point(0, 26)
        Me.PictureList.Name = "lvPic"
        Me.PictureList.PaintSortedColumnBackground = False
        Me.PictureList.Size = New System.Drawing.Size(200, 64)
        Me.PictureList.SortingEnabled = True
        Me.PictureList.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.PictureList.TabIndex = 1
        Me.PictureList.View = System.Windows.Forms.View.Details
        Me.PictureList.StateImageList = Me.imageList2
        Me.PictureList.fileTypeIcon = True
        '
        'lvSearch
        '
        Me.lvSearch.CheckBookEvenRowBackColor = System.Drawing.Color.Empty
        Me.lvSearch.CheckBookEvenRowForeColor = System.Drawing.Color.Empty
        Me.lvSearch.CheckBookLookEnabled = False
        Me.lvSearch.CheckBookOddRowBackColor = System.Drawing.Color.Empty
        Me.lvSearch.CheckBookOddRowForeColor = System.Drawing.Color.Empty
        Me.lvSearch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvSearch.FullRowSelect = True
        Me.lvSearch.GridLines = True
        Me.lvSearch.HeaderColor = System.Drawing.Color.Empty
        Me.lvSearch.HeaderImageList = Nothing
        Me.lvSearch.HideSelection = False
        Me.lvSearch.Location = New System.Drawing.Point(0, 0)
        Me.lvSearch.MultiSelect = False
        Me.lvSearch.Name = "lvSearch"
        Me.lvSearch.PaintSortedColumnBackground = True
        Me.lvSearch.Size = New System.Drawing.Size(842, 121)
        Me.lvSearch.SmallImageList = Me.imageList2
        Me.lvSearch.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvSearch.SortingEnabled = True
        Me.lvSearch.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.lvSearch.TabIndex = 0
        Me.lvSearch.Tag = "lvSearch"
        Me.lvSearch.View = System.Windows.Forms.View.Details
        '
        'lvBookmarks
        '
        Me.lvBookmarks.CheckBookEvenRowBackColor = System.Drawing.Color.Empty
        Me.lvBookmarks.CheckBookEvenRowForeColor = System.Drawing.Color.Empty
        Me.lvBookmarks.CheckBookLookEnabled = False
        Me.lvBookmarks.CheckBookOddRowBackColor = System.Drawing.Color.Empty
        Me.lvBookmarks.CheckBookOddRowForeColor = System.Drawing.Color.Empty
        Me.lvBookmarks.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvBookmarks.FullRowSelect = True
        Me.lvBookmarks.GridLines = True
        Me.lvBookmarks.HeaderColor = System.Drawing.Color.Empty
        Me.lvBookmarks.HeaderImageList = Nothing
        Me.lvBookmarks.HideSelection = False
        Me.lvBookmarks.Location = New System.Drawing.Point(0, 0)
        Me.lvBookmarks.Name = "lvBookmarks"
        Me.lvBookmarks.PaintSortedColumnBackground = True
        Me.lvBookmarks.Size = New System.Drawing.Size(842, 121)
        Me.lvBookmarks.SmallImageList = Me.imageList2
        Me.lvBookmarks.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.lvBookmarks.SortingEnabled = True
        Me.lvBookmarks.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.lvBookmarks.TabIndex = 0
        Me.lvBookmarks.Tag = "lvBookmarks"
        Me.lvBookmarks.View = System.Windows.Forms.View.Details
        '
        'lvChildParent
        '
        Me.lvChildParent.CheckBookEvenRowBackColor = System.Drawing.SystemColors.Window
        Me.lvChildParent.CheckBookEvenRowForeColor = System.Drawing.SystemColors.WindowText
        Me.lvChildParent.CheckBookLookEnabled = False
        Me.lvChildParent.CheckBookOddRowBackColor = System.Drawing.Color.WhiteSmoke
        Me.lvChildParent.CheckBookOddRowForeColor = System.Drawing.SystemColors.WindowText
        Me.lvChildParent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvChildParent.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvChildParent.FullRowSelect = True
        Me.lvChildParent.GridLines = True
        Me.lvChildParent.HeaderColor = System.Drawing.Color.Empty
        Me.lvChildParent.HeaderImageList = Nothing
        Me.lvChildParent.HideSelection = False
        Me.lvChildParent.Location = New System.Drawing.Point(0, 0)
        Me.lvChildParent.MultiSelect = False
        Me.lvChildParent.Name = "lvChildParent"
        Me.lvChildParent.PaintSortedColumnBackground = True
        Me.lvChildParent.Size = New System.Drawing.Size(844, 436)
        Me.lvChildParent.SmallImageList = Me.imageList2
        Me.lvChildParent.SortingEnabled = False
        Me.lvChildParent.SortOrder = System.Windows.Forms.SortOrder.None
        Me.lvChildParent.TabIndex = 1
        Me.lvChildParent.View = System.Windows.Forms.View.Details
        '
        'tvCodeItems
        '
        Me.tvCodeItems.AllowDrop = True
        Me.tvCodeItems.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvCodeItems.ForeColor = System.Drawing.SystemColors.WindowText
        Me.tvCodeItems.HideSelection = False
        Me.tvCodeItems.HotTracking = True
        Me.tvCodeItems.ImageIndex = 2
        Me.tvCodeItems.ImageList = Me.imageList2
        Me.tvCodeItems.ItemHeight = 18
        Me.tvCodeItems.Location = New System.Drawing.Point(0, 0)
        Me.tvCodeItems.Name = "tvCodeItems"
        Me.tvCodeItems.SelectedImageIndex = 2
        Me.tvCodeItems.ShowRootLines = False
        Me.tvCodeItems.Size = New System.Drawing.Size(230, 359)
        Me.tvCodeItems.Sorted = True
        Me.tvCodeItems.TabIndex = 1
        '
        'panelCenter
        '
        Me.panelCenter.Controls.Add(Me.tbContent)
        Me.panelCenter.Controls.Add(Me.tbRoot)
        Me.panelCenter.Controls.Add(Me.panelMain)
        Me.panelCenter.Controls.Add(Me.lblDescription)
        Me.panelCenter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelCenter.Location = New System.Drawing.Point(2, 0)
        Me.panelCenter.Name = "panelCenter"
        Me.panelCenter.Size = New System.Drawing.Size(844, 484)
        Me.panelCenter.TabIndex = 15
        '
        'tbContent
        '
        Me.tbContent.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbContent.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbContent.HotTrack = True
        Me.tbContent.IDEPixelArea = False
        Me.tbContent.ImageList = Me.imageList2
        Me.tbContent.Location = New System.Drawing.Point(0, 23)
        Me.tbContent.Name = "tbContent"
        Me.tbContent.PositionTop = True
        Me.tbContent.SelectedIndex = 0
        Me.tbContent.SelectedTab = Me.tpNotes
        Me.tbContent.Size = New System.Drawing.Size(844, 461)
        Me.tbContent.TabIndex = 0
        Me.tbContent.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {Me.tpNotes, Me.tpCode, Me.tpFiles, Me.tpWeb, Me.tpDependencies, Me.tpChildParent})
        '
        'tpNotes
        '
        Me.tpNotes.Controls.Add(Me.rtbNotes)
        Me.tpNotes.ImageIndex = 15
        Me.tpNotes.Location = New System.Drawing.Point(0, 25)
        Me.tpNotes.Name = "tpNotes"
        Me.tpNotes.Size = New System.Drawing.Size(844, 436)
        Me.tpNotes.TabIndex = 0
        Me.tpNotes.Title = "Notes"
        '
        'rtbNotes
        '
        Me.rtbNotes.AcceptsTab = True
        Me.rtbNotes.AllowDrop = True
        Me.rtbNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.rtbNotes.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rtbNotes.Location = New System.Drawing.Point(0, 0)
        Me.rtbNotes.Name = "rtbNotes"
        Me.rtbNotes.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedVertical
        Me.rtbNotes.Size = New System.Drawing.Size(844, 436)
        Me.rtbNotes.TabIndex = 1
        Me.rtbNotes.Text = ""
        Me.rtbNotes.HideSelection = False
        '
        'tpCode
        '
        Me.tpCode.ImageIndex = 10
        Me.tpCode.Location = New System.Drawing.Point(0, 25)
        Me.tpCode.Name = "tpCode"
        Me.tpCode.Selected = False
        Me.tpCode.Size = New System.Drawing.Size(844, 436)
        Me.tpCode.TabIndex = 1
        Me.tpCode.Title = "Code"
        '
        'tpDependencies
        '
        Me.tpDependencies.BackColor = System.Drawing.SystemColors.Control
        Me.tpDependencies.Controls.Add(Me.lvDependencies)
        Me.tpDependencies.ImageIndex = 16
        Me.tpDependencies.Location = New System.Drawing.Point(0, 25)
        Me.tpDependencies.Name = "tpDependencies"
        Me.tpDependencies.Selected = False
        Me.tpDependencies.Size = New System.Drawing.Size(844, 436)
        Me.tpDependencies.TabIndex = 3
        Me.tpDependencies.Title = "Dependencies"
        '
        'tpFiles
        '
        Me.tpFiles.BackColor = System.Drawing.SystemColors.Control
        Me.tpFiles.Controls.Add(Me.FileList)
        Me.tpFiles.Controls.Add(Me.SplitterFile)
        Me.tpFiles.Controls.Add(Me.lvFile)
        Me.tpFiles.ImageIndex = 11
        Me.tpFiles.Location = New System.Drawing.Point(0, 25)
        Me.tpFiles.Name = "tpFiles"
        Me.tpFiles.Selected = False
        Me.tpFiles.Size = New System.Drawing.Size(844, 436)
        Me.tpFiles.TabIndex = 2
        Me.tpFiles.Title = "Files"
        '
        'FileList
        '
        Me.FileList.AllowDrop = True
        Me.FileList.CheckBookEvenRowBackColor = System.Drawing.SystemColors.Window
        Me.FileList.CheckBookEvenRowForeColor = System.Drawing.SystemColors.WindowText
        Me.FileList.CheckBookLookEnabled = False
        Me.FileList.CheckBookOddRowBackColor = System.Drawing.Color.WhiteSmoke
        Me.FileList.CheckBookOddRowForeColor = System.Drawing.SystemColors.WindowText
        Me.FileList.Dock = System.Windows.Forms.DockStyle.Fill
        Me.FileList.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FileList.FullRowSelect = True
        Me.FileList.HeaderColor = System.Drawing.Color.Empty
        Me.FileList.HeaderImageList = Nothing
        Me.FileList.HideSelection = False
        Me.FileList.Location = New System.Drawing.Point(0, 192)
        Me.FileList.Name = "lvView"
        Me.FileList.PaintSortedColumnBackground = True
        Me.FileList.Size = New System.Drawing.Size(844, 244)
        Me.FileList.SortingEnabled = True
        Me.FileList.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.FileList.TabIndex = 1
        Me.FileList.View = System.Windows.Forms.View.Details
        Me.FileList.StateImageList = Me.imageList2
        Me.FileList.fileTypeIcon = True
        '
        'lvFile
        '
        Me.lvFile.AllowDrop = True
        Me.lvFile.CheckBookEvenRowBackColor = System.Drawing.SystemColors.Window
        Me.lvFile.CheckBookEvenRowForeColor = System.Drawing.SystemColors.WindowText
        Me.lvFile.CheckBookLookEnabled = True
        Me.lvFile.CheckBookOddRowBackColor = System.Drawing.Color.WhiteSmoke
        Me.lvFile.CheckBookOddRowForeColor = System.Drawing.SystemColors.WindowText
        Me.lvFile.Dock = System.Windows.Forms.DockStyle.Top
        Me.lvFile.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvFile.FullRowSelect = True
        Me.lvFile.HeaderColor = System.Drawing.Color.Empty
        Me.lvFile.HeaderImageList = Nothing
        Me.lvFile.Location = New System.Drawing.Point(0, 0)
        Me.lvFile.Name = "lvFile"
        Me.lvFile.PaintSortedColumnBackground = False
        Me.lvFile.Size = New System.Drawing.Size(844, 188)
        Me.lvFile.SortingEnabled = True
        Me.lvFile.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.lvFile.TabIndex = 0
        Me.lvFile.View = System.Windows.Forms.View.Details
        Me.lvFile.SmallImageList = Me.imageList2
        Me.lvFile.fileTypeIcon = True
        '
        'lvDependencies
        '
        Me.lvDependencies.AllowDrop = True
        Me.lvDependencies.CheckBookEvenRowBackColor = System.Drawing.SystemColors.Window
        Me.lvDependencies.CheckBookEvenRowForeColor = System.Drawing.SystemColors.WindowText
        Me.lvDependencies.CheckBookLookEnabled = True
        Me.lvDependencies.CheckBookOddRowBackColor = System.Drawing.Color.WhiteSmoke
        Me.lvDependencies.CheckBookOddRowForeColor = System.Drawing.SystemColors.WindowText
        Me.lvDependencies.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lvDependencies.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvDependencies.FullRowSelect = True
        Me.lvDependencies.HeaderColor = System.Drawing.Color.Empty
        Me.lvDependencies.HeaderImageList = Nothing
        Me.lvDependencies.Location = New System.Drawing.Point(0, 0)
        Me.lvDependencies.Name = "lvDependencies"
        Me.lvDependencies.PaintSortedColumnBackground = False
        Me.lvDependencies.Size = New System.Drawing.Size(844, 188)
        Me.lvDependencies.SortingEnabled = True
        Me.lvDependencies.SortOrder = System.Windows.Forms.SortOrder.Ascending
        Me.lvDependencies.TabIndex = 0
        Me.lvDependencies.View = System.Windows.Forms.View.Details
        Me.lvDependencies.StateImageList = Me.imageList2
        '
        'tpWeb
        '
        Me.tpWeb.ImageIndex = 13
        Me.tpWeb.Location = New System.Drawing.Point(0, 25)
        Me.tpWeb.Name = "tpWeb"
        Me.tpWeb.Selected = False
        Me.tpWeb.Size = New System.Drawing.Size(844, 436)
        Me.tpWeb.TabIndex = 3
        Me.tpWeb.Title = "Web"
        '
        'tpChildParent
        '
        Me.tpChildParent.Controls.Add(Me.lvChildParent)
        Me.tpChildParent.ImageIndex = 7
        Me.tpChildParent.Location = New System.Drawing.Point(0, 25)
        Me.tpChildParent.Name = "tpChildParent"
        Me.tpChildParent.Selected = False
        Me.tpChildParent.Size = New System.Drawing.Size(844, 436)
        Me.tpChildParent.TabIndex = 3
        Me.tpChildParent.Title = "Child Nodes"
        '
        'tbRoot
        '
        Me.tbRoot.Appearance = Crownwood.Magic.Controls.TabControl.VisualAppearance.MultiDocument
        Me.tbRoot.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbRoot.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbRoot.IDEPixelArea = False
        Me.tbRoot.IDEPixelBorder = False
        Me.tbRoot.Location = New System.Drawing.Point(0, 23)
        Me.tbRoot.Name = "tbRoot"
        Me.tbRoot.Size = New System.Drawing.Size(844, 461)
        Me.tbRoot.TabIndex = 0
        '
        'panelMain
        '
        Me.panelMain.BackColor = System.Drawing.SystemColors.Window
        Me.panelMain.Controls.Add(Me.CustomChart1)
        Me.panelMain.Controls.Add(Me.pbMain)
        Me.panelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panelMain.Location = New System.Drawing.Point(0, 23)
        Me.panelMain.Name = "panelMain"
        Me.panelMain.Size = New System.Drawing.Size(844, 461)
        Me.panelMain.TabIndex = 20
        '
        'CustomChart1
        '
        Me.CustomChart1.Location = New System.Drawing.Point(130, 123)
        Me.CustomChart1.Name = "CustomChart1"
        Me.CustomChart1.Size = New System.Drawing.Size(400, 400)
        Me.CustomChart1.TabIndex = 0
        '
        'pbMain
        '
        Me.pbMain.Location = New System.Drawing.Point(130, 123)
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(100, 93)
        Me.pbMain.TabIndex = 1
        Me.pbMain.TabStop = False
        '
        'lblDescription
        '
        Me.lblDescription.BackColor = System.Drawing.SystemColors.Control
        Me.lblDescription.CaptionBorder = True
        Me.lblDescription.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblDescription.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDescription.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDescription.ImageList = Me.imageList2
        Me.lblDescription.LeftColor = System.Drawing.SystemColors.ControlLightLight
        Me.lblDescription.Location = New System.Drawing.Point(0, 0)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.RightColor = System.Drawing.SystemColors.Control
        Me.lblDescription.Size = New System.Drawing.Size(844, 23)
        Me.lblDescription.TabIndex = 0
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.FileName = "doc1"
        '
        'niSysTray
        '
        Me.niSysTray.ContextMenu = Me.cmSysTray
        Me.niSysTray.Icon = CType(resources.GetObject("niSysTray.Icon"), System.Drawing.Icon)
        Me.niSysTray.Text = "CodeLib"
        '
        'cmSysTray
        '
        Me.cmSysTray.ImagesList = Nothing
        Me.cmSysTray.MenuItems.AddRange(New UtilityLibrary.Menus.MenuItemEx() {Me.miSysShow, Me.miSysAbout, Me.miSeparate2, Me.miSysExit})
        '
        'miSysShow
        '
        Me.miSysShow.Index = 0
        Me.miSysShow.OwnerDraw = True
        Me.miSysShow.Text = "Open"
        '
        'miSysAbout
        '
        Me.miSysAbout.Index = 1
        Me.miSysAbout.OwnerDraw = True
        Me.miSysAbout.Text = "About"
        '
        'miSeparate2
        '
        Me.miSeparate2.Index = 2
        Me.miSeparate2.OwnerDraw = True
        Me.miSeparate2.Text = "-"
        '
        'miSysExit
        '
        Me.miSysExit.Index = 3
        Me.miSysExit.OwnerDraw = True
        Me.miSysExit.Text = "Exit"
        '
        'sbMain
        '
        Me.sbMain.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbMain.Location = New System.Drawing.Point(2, 484)
        Me.sbMain.Name = "sbMain"
        Me.sbMain.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpTreeNode, Me.sbpRowAndCol, Me.InsPanel, Me.sbpElapsed})
        Me.sbMain.ShowPanels = True
        Me.sbMain.Size = New System.Drawing.Size(844, 22)
        Me.sbMain.SizingGrip = False
        Me.sbMain.TabIndex = 17
        '
        'sbpTreeNode
        '
        Me.sbpTreeNode.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpTreeNode.Width = 539
        '
        'sbpRowAndCol
        '
        Me.sbpRowAndCol.Width = 200
        '
        'InsPanel
        '
        Me.InsPanel.Width = 35
        '
        'sbpElapsed
        '
        Me.sbpElapsed.ToolTipText = "ElapsedTime"
        Me.sbpElapsed.Width = 70
        '
        'sbWeb
        '
        Me.sbWeb.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.sbWeb.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.sbWeb.Location = New System.Drawing.Point(0, 525)
        Me.sbWeb.Name = "sbWeb"
        Me.sbWeb.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpWebTitle, Me.sbpWeb})
        Me.sbWeb.ShowPanels = True
        Me.sbWeb.Size = New System.Drawing.Size(848, 20)
        Me.sbWeb.SizingGrip = False
        Me.sbWeb.TabIndex = 17
        '
        'sbpWebTitle
        '
        Me.sbpWebTitle.ToolTipText = "Title"
        Me.sbpWebTitle.Width = 300
        '
        'sbpWeb
        '
        Me.sbpWeb.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpWeb.Width = 548
        '
        'pbLogo
        '
        Me.pbLogo.Image = CType(resources.GetObject("pbLogo.Image"), System.Drawing.Image)
        Me.pbLogo.Location = New System.Drawing.Point(822, 0)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(24, 24)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLogo.TabIndex = 19
        Me.pbLogo.TabStop = False
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(848, 506)
        Me.Controls.Add(Me.pbLogo)
        Me.Controls.Add(Me.panelCenter)
        Me.Controls.Add(Me.sbMain)
        Me.DockPadding.Left = 2
        Me.DockPadding.Right = 2
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.panelRight.ResumeLayout(False)
        Me.panelPic.ResumeLayout(False)
        Me.panelCenter.ResumeLayout(False)
        Me.tbContent.ResumeLayout(False)
        Me.tpNotes.ResumeLayout(False)
        Me.tpFiles.ResumeLayout(False)
        Me.tpDependencies.ResumeLayout(False)
        Me.tpWeb.ResumeLayout(False)
        Me.tpChildParent.ResumeLayout(False)
        Me.panelMain.ResumeLayout(False)
        CType(Me.sbpTreeNode, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpRowAndCol, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InsPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpElapsed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpWebTitle, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpWeb, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
End Class
