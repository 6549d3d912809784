Imports System.Xml
Imports System.ComponentModel
Imports System.Drawing.Design
''' <summary>
''' Shared tool list, read from and written to the TOOL elements of the settings file.
''' </summary>
Public Class ToolRegistry
''' <summary>
''' Holds the ToolEntry objects shared by every caller of this class. It starts empty, so calling
''' SaveTools before a successful LoadTools removes every TOOL element from the file and writes none
''' back. Every item must be a ToolEntry, because SaveTools casts each one when it enumerates the
''' list.
''' </summary>
Private Shared m_Tool As New ArrayList
''' <summary>
''' Returns False instead of throwing when the file cannot be read or an entry cannot be built.
''' Callers must check the result because no error detail is kept.
''' </summary>
Public Shared Function LoadTools() As Boolean
    ' One Try covers loading, querying and building entries. A missing file, malformed XML and a
    ' failing ToolEntry therefore all end in the same False result.
    Try
        ' Loading replaces the contents of the shared document that SaveTools also uses, so any
        ' unsaved edits to it are lost. If this line throws, m_Tool is untouched and callers keep
        ' the previous list.
        LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
        ' After a successful load, the shared LibraryConfig root and node list point at the new
        ' document and stay set after this call returns.
        LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
        ' The absolute path matches only TOOL elements directly under a root named CodeLib. Any
        ' other root name gives an empty list and no error.
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/TOOL")
        ' The list is replaced only after the file has loaded and the query has run. If a
        ' ToolEntry constructor throws later, the list keeps only the entries read before that
        ' one.
        m_Tool = New ArrayList
        ' SelectNodes returns matches in document order, so index i in the list corresponds to the
        ' i-th TOOL element in the file. The cast to XmlElement holds because the path selects
        ' only elements.
        For Each xE As XmlElement In LibraryConfig.ConfigNodes
            m_Tool.Add(New ToolEntry(xE))
        Next
    Catch E As Exception
        ' The exception object is discarded, so neither the message nor the failing element
        ' reaches the caller. A False result may come with a partly filled new list or with the
        ' untouched old list, depending on which step failed.
        Return False
    End Try
    ' True is also returned when the file has no TOOL elements or has a root with another name. In
    ' that case the list is empty.
    Return True
End Function
''' <summary>
''' Writes the current list back as TOOL elements in four steps: reload the file, detach the old
''' TOOL elements, append one new element per entry, then save the whole document. Afterwards the
''' order of TOOL elements on disk follows m_Tool, and the file is rewritten even when nothing
''' changed.
''' </summary>
Public Shared Sub SaveTools()
    ' Reloading the file before editing keeps every non-TOOL setting as it is on disk. Changes to
    ' the shared document made since the last load are dropped.
    LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
    LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement
    ' This is the same absolute query as in LoadTools, so only TOOL elements directly under a
    ' CodeLib root are replaced, and TOOL elements at other depths stay beside the new ones. If
    ' the root has another name, nothing is removed and the new elements are still appended to
    ' that root.
    LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/TOOL")
    ' The upper bound is evaluated once and nodes are removed by index. This relies on the node
    ' list not shrinking as its nodes leave the document.
    For i As Integer = 0 To LibraryConfig.ConfigNodes.Count - 1
        ' Each node is removed through its own parent, which the query path makes the root. With
        ' zero matches the loop body never runs.
        LibraryConfig.ConfigNodes.Item(i).ParentNode.RemoveChild(LibraryConfig.ConfigNodes(i))
    Next
    ' The typed loop variable casts each list item. A non-ToolEntry item throws
    ' InvalidCastException here, after the old elements were removed in memory but before anything
    ' is written, so the file stays as it was.
    For Each Settings As ToolEntry In m_Tool
        ' New TOOL elements go after all other children of the root, in list order. Each element
        ' comes from ToolEntry.Save with this document passed in, so it can be appended here.
        LibraryConfig.ConfigDocument.DocumentElement.AppendChild(Settings.Save(LibraryConfig.ConfigDocument))
    Next
    ' No exception is caught here, unlike LoadTools. A load, XPath or write failure reaches the
    ' caller, and the file stays unchanged if the failure comes before this line.
    LibraryConfig.ConfigDocument.Save(LibraryConfig.ConfigPath)
End Sub
''' <summary>
''' The getter returns the shared list itself, not a copy. Changes callers make to it are what
''' SaveTools writes. The setter replaces the list but saves nothing.
''' </summary>
Public Shared Property Tool() As ArrayList
    Get
        ' A caller that keeps this reference across a LoadTools call keeps the old list, because
        ' LoadTools assigns a new ArrayList rather than clearing this one.
        Return m_Tool
    End Get
    Set(ByVal Value As ArrayList)
        ' Nothing is accepted here, but a later SaveTools then fails when it enumerates the list.
        ' A later successful LoadTools replaces it with a fresh list.
        m_Tool = Value
    End Set
End Property
End Class
''' <summary>
''' Plain settings holder edited through a property grid, with DefaultProperty selecting Language
''' first. Nothing in this class reads or writes the settings file; each property only stores its
''' value. The DefaultValueAttribute entries guide the grid's Reset command and bold display but do
''' not initialize the fields, so a new instance starts with Nothing strings and False booleans.
''' </summary>
<System.ComponentModel.DefaultPropertyAttribute("Language"),  _
 System.ComponentModel.DescriptionAttribute("Language")> _
Public Class AppSettings
    Private m_Language As String
    Private m_SaveLayout As Boolean
    Private m_SaveState As Boolean
    Private m_QuickLaunch As Boolean
    Private m_Desktop As Boolean
    Private m_Quality As String
    Private m_BackupDB As Boolean
    Private m_BackupPath As String
    ''' <summary>
    ''' The grid uses LanguageList as this property's TypeConverter. The setter stores whatever
    ''' string it is given without checking it against any list, and the declared default is
    ''' english.xml.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Form"), _
     System.ComponentModel.DefaultValueAttribute("english.xml"), _
     System.ComponentModel.TypeConverterAttribute(GetType(LanguageList)), _
     System.ComponentModel.DescriptionAttribute("Select Language")> _
    Public Property Language() As String
        Get
            Return m_Language
        End Get
        Set(ByVal Value As String)
            m_Language = Value
        End Set
    End Property
    ''' <summary>
    ''' Browsable(True), DesignOnly(False) and ReadOnly(False) match the framework defaults, so here
    ''' and on the following properties they only make the grid behavior explicit. The Form category
    ''' groups SaveLayout with Language and SaveState.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Form"),  _
     System.ComponentModel.DefaultValueAttribute(False),  _
     System.ComponentModel.DescriptionAttribute("Save Form Layout on exit"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property SaveLayout() As Boolean
        Get
            Return m_SaveLayout
        End Get
        Set(ByVal Value As Boolean)
            m_SaveLayout = Value
        End Set
    End Property
    ''' <summary>
    ''' SaveState declares True as its default while the field starts False, so the grid shows a
    ''' fresh instance's value as changed until it is set to True.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Form"), _
     System.ComponentModel.DefaultValueAttribute(True), _
     System.ComponentModel.DescriptionAttribute("Save code explorer's state on exit"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property SaveState() As Boolean
        Get
            Return m_SaveState
        End Get
        Set(ByVal Value As Boolean)
            m_SaveState = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("ShortCut"),  _
     System.ComponentModel.DefaultValueAttribute(False),  _
     System.ComponentModel.DescriptionAttribute("Show in Quick Launch Area"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property QuickLaunch() As Boolean
        Get
            Return m_QuickLaunch
        End Get
        Set(ByVal Value As Boolean)
            m_QuickLaunch = Value
        End Set
    End Property
    ''' <summary>
    ''' Like SaveState, Desktop declares True as its default while its field starts False.
    ''' QuickLaunch shares the ShortCut category, and the two flags are stored independently.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("ShortCut"),  _
     System.ComponentModel.DefaultValueAttribute(True),  _
     System.ComponentModel.DescriptionAttribute("Put Shortcut on the Desktop"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property Desktop() As Boolean
        Get
            Return m_Desktop
        End Get
        Set(ByVal Value As Boolean)
            m_Desktop = Value
        End Set
    End Property
    ''' <summary>
    ''' Quality is kept as free text, so "75%" and any other string are stored unchanged. Any
    ''' conversion to a numeric quality happens outside this class.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Picture"),  _
     System.ComponentModel.DefaultValueAttribute("75%"),  _
     System.ComponentModel.DescriptionAttribute("You can choose to control the JPEG Quality Factor (Default: 75%)"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property Quality() As String
        Get
            Return m_Quality
        End Get
        Set(ByVal Value As String)
            m_Quality = Value
        End Set
    End Property
    ''' <summary>
    ''' BackupDB only records the choice; the folder it refers to is held separately in BackupPath.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Database"),  _
     System.ComponentModel.DefaultValueAttribute(False),  _
     System.ComponentModel.DescriptionAttribute("Backup Database on startup"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property BackupDB() As Boolean
        Get
            Return m_BackupDB
        End Get
        Set(ByVal Value As Boolean)
            m_BackupDB = Value
        End Set
    End Property
    ''' <summary>
    ''' This property has no DefaultValueAttribute, so the grid has no value to reset BackupPath to.
    ''' EditorAttribute attaches PathEditor, which adds a folder picker to the row.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Database"), _
     System.ComponentModel.DescriptionAttribute("The path to the Backup Database files."), _
     System.ComponentModel.EditorAttribute(GetType(PathEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property BackupPath() As String
        Get
            Return m_BackupPath
        End Get
        Set(ByVal Value As String)
            m_BackupPath = Value
        End Set
    End Property
End Class
''' <summary>
''' Property grid editor that opens a folder picker for a string path.
''' </summary>
Public Class PathEditor
    Inherits UITypeEditor
    ''' <summary>
    ''' The grid calls this when the user presses the button that GetEditStyle asks for. Its return
    ''' value becomes the new property value, and value is the property's current string.
    ''' </summary>
    Public Overloads Overrides Function EditValue(ByVal context As ITypeDescriptorContext, _
        ByVal provider As IServiceProvider, ByVal value As Object) As Object

        ' A new dialog is created for each call. The Finally block disposes it on both return
        ' paths and also when ShowDialog throws.
        Dim form As FolderBrowserDialog = New FolderBrowserDialog
        Try
        ' The description text is fixed to the backup path wording, so any other property using
        ' this editor shows the same text.
        form.Description = "The path to the Backup Database files."
        ' Starts the dialog at the current path so the user sees the folder already chosen.
        form.SelectedPath = CType(value, String)
        ' Any result other than OK, including closing the window, falls through to returning the
        ' old value.
        If form.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            Return form.SelectedPath
        End If
        ' Returning the incoming value on Cancel lets the grid see no change.
        Return value
        Finally
            form.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' The grid asks for this before drawing the property row. The context describes the property,
    ''' and its Instance is the object whose property is being edited.
    ''' </summary>
    Public Overloads Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' Modal makes the grid show a "..." button. Without a context and an instance being
        ' edited, the base style applies and no button appears.
        If (Not (context Is Nothing) AndAlso Not (context.Instance Is Nothing)) Then
            Return UITypeEditorEditStyle.Modal
        End If
        Return MyBase.GetEditStyle(context)
    End Function
End Class
''' <summary>
''' Editor display and behavior options edited through a property grid, grouped under Behavior,
''' General and Markers and Rulers. As with AppSettings, the declared defaults do not set the
''' fields: integers start at 0, booleans at False and the font at Nothing.
''' </summary>
<System.ComponentModel.DescriptionAttribute("Text Font"),  _
 System.ComponentModel.DefaultPropertyAttribute("TextFont")> _
Public Class EditorOptions
    Private m_AllowCaretBeforeEOL As Boolean
    Private m_AutoInsertCurlyBracket As Boolean
    Private m_AntiAlias As Boolean
    Private m_Folding As Boolean
    Private m_ConvertTabsToSpaces As Boolean
    ''' <summary>
    ''' Holds the column at which the ruler is drawn, shown in the grid as "at column". The declared
    ''' default is 80, but the field starts at 0.
    ''' </summary>
    Private m_ColumnRulerRow As Integer
    Private m_HideMouseCursor As Boolean
    Private m_EOL As Boolean
    Private m_HorizontalRuler As Boolean
    Private m_ColumnRuler As Boolean
    Private m_ShowMatchingBracket As Boolean
    Private m_LineNumber As Boolean
    Private m_InvalidLine As Boolean
    Private m_Space As Boolean
    Private m_Tab As Boolean
    ''' <summary>
    ''' Starts as Nothing, so the TextFont getter returns Nothing until the property is first
    ''' assigned.
    ''' </summary>
    Private m_TextFont As Font
    Private m_TabIndent As Integer
    ''' <summary>
    ''' There is no range check, so 0 or a negative tab size is stored as given. A new instance
    ''' holds 0 rather than the declared 4.
    ''' </summary>
    <System.ComponentModel.CategoryAttribute("Behavior"), _
     System.ComponentModel.DefaultValueAttribute(4), _
     System.ComponentModel.BrowsableAttribute(True), _
     System.ComponentModel.DescriptionAttribute("Tab size (Default: 4)"), _
     System.ComponentModel.BindableAttribute(False),  _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property TabIndent() As Integer
        Get
            Return m_TabIndent
        End Get
        Set(ByVal Value As Integer)
            m_TabIndent = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True), _
     System.ComponentModel.CategoryAttribute("Behavior"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Convert Tabs to Spaces"), _
     System.ComponentModel.DesignOnlyAttribute(False), _
     System.ComponentModel.BindableAttribute(False),  _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property ConvertTabsToSpaces() As Boolean
        Get
            Return m_ConvertTabsToSpaces
        End Get
        Set(ByVal Value As Boolean)
            m_ConvertTabsToSpaces = Value
        End Set
    End Property
    ''' <summary>
    ''' The grid lists this under the property name AllowCaretBeyondEOL. The backing field has a
    ''' different name, but only this property uses it.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Behavior"), _
     System.ComponentModel.DefaultValueAttribute(True), _
     System.ComponentModel.DescriptionAttribute("Can move caret behind EOL"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property AllowCaretBeyondEOL() As Boolean
        Get
            Return m_AllowCaretBeforeEOL
        End Get
        Set(ByVal Value As Boolean)
            m_AllowCaretBeforeEOL = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Behavior"),  _
     System.ComponentModel.DefaultValueAttribute(True),  _
     System.ComponentModel.DescriptionAttribute("Auto insert curly braces"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property AutoInsertCurlyBracket() As Boolean
        Get
            Return m_AutoInsertCurlyBracket
        End Get
        Set(ByVal Value As Boolean)
            m_AutoInsertCurlyBracket = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Behavior"), _
     System.ComponentModel.DefaultValueAttribute(True), _
     System.ComponentModel.DescriptionAttribute("Hide mouse cursor while typing"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property HideMouseCursor() As Boolean
        Get
            Return m_HideMouseCursor
        End Get
        Set(ByVal Value As Boolean)
            m_HideMouseCursor = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("General"), _
     System.ComponentModel.DescriptionAttribute("The font used to display text in the code"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property TextFont() As Font
        Get
            Return m_TextFont
        End Get
        Set(ByVal Value As Font)
            ' The font passes through its string form and FontConverter.ConvertFont, so the stored
            ' Font is built from that text. Passing Nothing throws at ToString before any
            ' conversion.
            m_TextFont = FontConverter.ConvertFont(Value.ToString)
        End Set
    End Property
    ''' <summary>
    ''' Folding and AntiAlias only store flags; nothing in this class applies them to an editor.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("General"), _
     System.ComponentModel.DefaultValueAttribute(True), _
     System.ComponentModel.DescriptionAttribute("Enable folding"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property Folding() As Boolean
        Get
            Return m_Folding
        End Get
        Set(ByVal Value As Boolean)
            m_Folding = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("General"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Render font antialiased"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property AntiAlias() As Boolean
        Get
            Return m_AntiAlias
        End Get
        Set(ByVal Value As Boolean)
            m_AntiAlias = Value
        End Set
    End Property
    ''' <summary>
    ''' Within this class the Markers and Rulers flags are independent of each other, and setting
    ''' ColumnRulerRow does not switch ColumnRuler on.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Highligh matching bracket"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property ShowMatchingBracket() As Boolean
        Get
            Return m_ShowMatchingBracket
        End Get
        Set(ByVal Value As Boolean)
            m_ShowMatchingBracket = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Show horizontal ruler"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property HorizontalRuler() As Boolean
        Get
            Return m_HorizontalRuler
        End Get
        Set(ByVal Value As Boolean)
            m_HorizontalRuler = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Show column ruler"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property ColumnRuler() As Boolean
        Get
            Return m_ColumnRuler
        End Get
        Set(ByVal Value As Boolean)
            m_ColumnRuler = Value
        End Set
    End Property
    ''' <summary>
    ''' Any Integer is accepted here, including 0 or negative values.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(80), _
     System.ComponentModel.DescriptionAttribute("at column (Default: 80)"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property ColumnRulerRow() As Integer
        Get
            Return m_ColumnRulerRow
        End Get
        Set(ByVal Value As Integer)
            m_ColumnRulerRow = Value
        End Set
    End Property
    ''' <summary>
    ''' LineNumber declares True as its default, so, like SaveState, a fresh instance shows as
    ''' changed in the grid.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(True), _
     System.ComponentModel.DescriptionAttribute("Show line numbers"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property LineNumber() As Boolean
        Get
            Return m_LineNumber
        End Get
        Set(ByVal Value As Boolean)
            m_LineNumber = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Show invalid lines"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property InvalidLine() As Boolean
        Get
            Return m_InvalidLine
        End Get
        Set(ByVal Value As Boolean)
            m_InvalidLine = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Show spaces"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property Space() As Boolean
        Get
            Return m_Space
        End Get
        Set(ByVal Value As Boolean)
            m_Space = Value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Show tabs"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property Tab() As Boolean
        Get
            Return m_Tab
        End Get
        Set(ByVal Value As Boolean)
            m_Tab = Value
        End Set
    End Property
    ''' <summary>
    ''' EOL, like Space and Tab, is a plain flag whose declared default of False matches the field's
    ''' starting value, so these show as unchanged on a new instance.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(True),  _
     System.ComponentModel.CategoryAttribute("Markers and Rulers"), _
     System.ComponentModel.DefaultValueAttribute(False), _
     System.ComponentModel.DescriptionAttribute("Show EOL markers"), _
     System.ComponentModel.DesignOnlyAttribute(False),  _
     System.ComponentModel.BindableAttribute(False), _
     System.ComponentModel.ReadOnlyAttribute(False)> _
    Public Property EOL() As Boolean
        Get
            Return m_EOL
        End Get
        Set(ByVal Value As Boolean)
            m_EOL = Value
        End Set
    End Property
End Class
