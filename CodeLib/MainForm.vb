' Main runs this form as the application's main window; the constructor shows a wait form, builds
' the designer controls and then takes the caption from LibraryConfig. Most of the class is shared
' state: the docking contents, toolbars with their rebars, popup menus, editor and browser
' controls, and fields for tree dragging, navigation and web saving. InvalidCharPattern,
' NodeRegistry and PrintMode are Shared, so other code can reach them without an instance. Dispose
' releases the component container before the base form tears down its handle.
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        ' VB runs field initializers after MyBase.New(), so _statusReporter already exists here;
        ' showing it before InitializeComponent keeps a visible wait message up while the controls
        ' are created.
        _statusReporter.ShowWait("Initializing...")

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.Text = LibraryConfig.Title
    End Sub

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' disposing is True only on an explicit Dispose call, so _components is touched only then
        ' and not from the finalizer path.
        If disposing Then
            If Not (_components Is Nothing) Then
                _components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

#End Region

    ''' <summary>
    ''' Matches each run of one or more characters from the set: space, &amp;, ^, `, brackets,
    ''' braces, !, #, both slashes, colon, *, ?, |, angle brackets and double quote. For example "a
    ''' b?c" yields two matches, " " and "?". IgnoreCase changes nothing because the set holds no
    ''' letters.
    ''' </summary>
    Public Shared InvalidCharPattern As New Regex("([\ \&\^\`\[\]\{\}\!\#\\\/\:\*\?\|\>\<\""]+)", RegexOptions.IgnoreCase)
    ''' <summary>
    ''' Resources load from the named "CodeLib.ToolBarImages" set in this assembly the first time an
    ''' entry is requested.
    ''' </summary>
    Private Shared _resources As New System.Resources.ResourceManager("CodeLib.ToolBarImages", System.Reflection.Assembly.GetExecutingAssembly())
    ''' <summary>
    ''' A Microsoft.VisualBasic.Collection is 1-based and accepts optional string keys; being
    ''' Shared, every MainForm sees the same registry.
    ''' </summary>
    Public Shared NodeRegistry As New Microsoft.VisualBasic.Collection()

    ''' <summary>
    ''' Windows Forms and COM-hosted controls such as the web browser, clipboard and drag-and-drop
    ''' need a single-threaded apartment; Application.Run blocks until this form closes.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main()
        Application.Run(New MainForm())
    End Sub

#Region "GUI"
    Friend WithEvents tcbSearch As UtilityLibrary.WinControls.TextComboBox
    Friend WithEvents fcbNotesFont As UtilityLibrary.WinControls.FontComboBox
    Friend WithEvents tcbNotesSize As UtilityLibrary.WinControls.TextComboBox
    Friend WithEvents fcbWebEditFont As UtilityLibrary.WinControls.FontComboBox
    Friend WithEvents tcbWebEditSize As UtilityLibrary.WinControls.TextComboBox
    Friend WithEvents tcbCodeType As UtilityLibrary.WinControls.TextComboBox
    Friend WithEvents tacCode As ICSharpCode.TextEditor.TextEditorControl
    Friend WithEvents AxWebBrowser1 As WebBrowserHost
#End Region

#Region "Variables"

    Private _currentNode As System.Windows.Forms.TreeNode
    Private SelectedNode As System.Windows.Forms.TreeNode
    Private _startupStage As Integer = 1
    ''' <summary>
    ''' The tag of the node highlighted while a node is dragged over the tree; -1 before the first.
    ''' </summary>
    Private _highlightedNodeId As Integer = -1
    Private _currentPath As String = ""
    Private Mode As Integer
    Private OpenItemsList As New ArrayList()
    ''' <summary>
    ''' Starts at -1, which is not a valid ArrayList index, so it points at no entry of
    ''' OpenItemsList until one is set.
    ''' </summary>
    Private CurrentIndex As Integer = -1
    Private IsDirty As Boolean = False
    Private _pendingItem As System.Windows.Forms.ListViewItem
    Private _dependenciesWidth As Integer
    Private _fileListWidth As Integer
    Private _archiveListWidth As Integer
    Private _navigationDepth As Integer
    Private _searchListWidth As Integer
    Private _bookmarksWidth As Integer
    Private _childParentWidth As Integer
    Private _codeModified As Boolean = False
    Private _sqlText As String
    Private _caretOffset As Integer
    Private _defaultFontSize As Integer = 8
    Private _historyLimit As Integer = 26

    Public DockManager As Crownwood.Magic.Docking.DockingManager
    Private _pictureContent As Crownwood.Magic.Docking.Content
    Private _codeItemsContent As Crownwood.Magic.Docking.Content
    Private _searchContent As Crownwood.Magic.Docking.Content
    Private _bookmarksPanel As Crownwood.Magic.Docking.Content
    Private _webWindowContent As Crownwood.Magic.Docking.WindowContent

    Private _urlMatcher As New Regex("(http|ftp|https):\/\/[\w]+(.[\w]+)([\w\-\.,@?^=%&:/~\+#]*[\w\-\@?^=%&/~\+#])?", RegexOptions.IgnoreCase)
    Private _filePath As String

#End Region

#Region " Toolbars and statusbars - declarations"

    Private _mainToolBar As UtilityLibrary.CommandBars.ToolBarEx = Nothing
    Private CodeToolBar As UtilityLibrary.CommandBars.ToolBarEx = Nothing
    Private NotesToolBar As UtilityLibrary.CommandBars.ToolBarEx = Nothing
    Private _webToolBar As UtilityLibrary.CommandBars.ToolBarEx = Nothing
    Private PictureToolBar As UtilityLibrary.CommandBars.ToolBarEx = Nothing
    ''' <summary>
    ''' The rebars are created eagerly with the form, while the toolbar fields above stay Nothing
    ''' until assigned.
    ''' </summary>
    Private _reBar As New UtilityLibrary.CommandBars.ReBar()
    Private _codeReBar As New UtilityLibrary.CommandBars.ReBar()
    Private _notesReBar As New UtilityLibrary.CommandBars.ReBar()
    Private _webReBar As New UtilityLibrary.CommandBars.ReBar()
    Private _pictureReBar As New UtilityLibrary.CommandBars.ReBar()

#End Region ' Declarations

    Private _currentUrl As String
    Public Shared PrintMode As Integer
    Private _statusReporter As New WaitForm()
    Private _pendingCount As Integer
    Private _currentItem As CodeDocument
    Private _findWindow As FindReplaceForm
    ''' <summary>
    ''' Computed during field initialization, before the constructor body runs; the trailing
    ''' separator lets file names be appended directly.
    ''' </summary>
    Private BasePath As String = PrepareTempDirectory("CodeWeb") & Path.DirectorySeparatorChar
    Private _fileStore As New FileStore()
    Private _imageDrag As New vbAccelerator.Components.ImageList.ImageListDrag()

#Region " Menus - declarations"

    Friend _menuControl As Crownwood.Magic.Menus.MenuControl = Nothing
    Friend FileContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _dependencyContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend PictureContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    ''' <summary>
    ''' Shadows hides Form.ContextMenu only when accessed through a MainForm reference; code holding
    ''' a Control or Form reference still sees the base property.
    ''' </summary>
    Friend Shadows ContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _codeContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _notesContextMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _rootNodeMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _libraryNodeMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend CodeItemsMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _moveCopyMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _pictureSizeMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend PrintPopupMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _openMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _bookmarkPopupMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _webOpenModeMenu As Crownwood.Magic.Menus.PopupMenu = Nothing
    Friend _webSaveModeMenu As Crownwood.Magic.Menus.PopupMenu = Nothing

#End Region

#Region " Code Tree - Declarations"

    Private _fullScreenEnabled As Boolean
    Private DataLoader As CatalogManager
    Private _printOffset As Integer
    Private _copiedNode As System.Windows.Forms.TreeNode
    Private _dragItemNode As System.Windows.Forms.TreeNode
    Private _hoverStartTicks As Long
    Private _suppressKeys As Boolean
    Private _isNavigating As Boolean
    Private _currentFolder As String
    ''' <summary>
    ''' Typed against the MSHTML document interface, whose execCommand accepts command names like
    ''' the constants declared below.
    ''' </summary>
    Private _htmlDocument As CodeLib.Html.IHTMLDocument2
    Private _description As String
    Private _webSaveMode As Integer = 1
    Private _attachments As ArrayList
    Private _baseUrlPath As String
    Private _frameCounter As Integer

#End Region ' Code Tree - Declarations

#Region " Edit commands - constants"

    ''' <summary>
    ''' These strings are passed as command identifiers, so their spelling must match what the HTML
    ''' document's command interface expects.
    ''' </summary>
    Private Const UndoCommand As String = "Undo"
    Private Const RedoCommand As String = "Redo"
    Private Const CutCommand As String = "Cut"
    Private Const CopyCommand As String = "Copy"
    Private Const PasteCommand As String = "Paste"
    Private Const BoldCommand As String = "Bold"
    Private Const ItalicCommand As String = "Italic"
    Private Const UnderlineCommand As String = "Underline"
    Private Const FontNameKey As String = "FontName"
    Private Const FontSizeCommand As String = "FontSize"
    Private Const ForeColorCommand As String = "ForeColor"
    Private Const JustifyLeftCommand As String = "JustifyLeft"
    Private Const JustifyCenterCommand As String = "JustifyCenter"
    Private Const JustifyRightCommand As String = "JustifyRight"
    Private Const IndentCommand As String = "Indent"
    Private Const OutdentCommand As String = "Outdent"
    Private Const InsertOrderedListCommand As String = "InsertOrderedList"
    Private Const InsertUnorderedListCommand As String = "InsertUnorderedList"
    Private Const InsertHorizontalRuleCommand As String = "InsertHorizontalRule"
    ''' <summary>
    ''' These three values match the type names that an MSHTML selection reports: a text range, a
    ''' selected control, or nothing selected.
    ''' </summary>
    Private Const TextTypeValue As String = "text"
    Private Const ControlTypeValue As String = "control"
    Private Const NoneTypeValue As String = "none"

#End Region

    ' ----- ProgressBar
    Private _progressBar As System.Windows.Forms.ProgressBar

End Class
