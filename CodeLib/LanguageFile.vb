' Loads user-interface strings from an XML file in the application's startup folder and writes
' them into the main form's menus, context menus, tab pages, list-view column headers and docked
' panels. Assigning fileName builds the path and, if the file exists, loadSettings copies the
' attributes of each "content" element into a Collection keyed by name. ApplyLanguage and GetText
' then read strings from that Collection by key. The Collection is only filled through the
' fileName setter, so that setter must run with an existing file before either lookup method is
' used. A failure while labelling the form stores english.xml as the language setting.
Option Strict On

Imports System.Web.HttpUtility
Imports System.IO
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports System.Windows.Forms
Imports Crownwood.Magic.Menus

''' <summary>
''' Holds the current language table. Disposing it only drops the references to the table and the
''' file.
''' </summary>
Public Class LanguageFile 'Language
    Implements IDisposable

    ''' <summary>
    ''' Maps each key, such as "openDB", to the text read from the matching attribute of the
    ''' language file. It stays Nothing until loadSettings runs, and loadSettings replaces it with a
    ''' fresh Collection on each load.
    ''' </summary>
    Private coLanguage As Collection
    ''' <summary>
    ''' Points at the language file chosen through fileName, resolved against the startup folder.
    ''' </summary>
    Private fiLanguage As FileInfo
    ''' <summary>
    ''' Set once by the first Dispose call so that later calls do nothing.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Loads nothing by itself. Strings become available only after fileName is assigned.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose

        ' Passes True so that the managed references are cleared as well.
        Dispose(True)
        ' Tells the runtime that finalization has no further work to do for this instance.
        GC.SuppressFinalize(Me)

    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

        ' Check to see if Dispose has already been called.
        If Not Me.disposed Then
            ' Clearing the references is all the cleanup there is. Neither field owns an open
            ' handle, because loadSettings closes its reader before it returns.
            If disposing Then
                ' Dispose managed resources.
                If coLanguage IsNot Nothing Then
                    coLanguage = Nothing
                End If
                If fiLanguage IsNot Nothing Then
                    fiLanguage = Nothing
                End If
            End If
            ' Set even when disposing is False, so a second call skips the whole block.
            Me.disposed = True
        End If

    End Sub

    ''' <summary>
    ''' The getter needs the setter to have run first, since fiLanguage is Nothing until then.
    ''' </summary>
    Public Property fileName() As String
        Get
            ' Returns the absolute path built by the setter, not the value that was assigned.
            Return fiLanguage.FullName
        End Get
        Set(ByVal value As String)
            ' The value is taken as relative to the executable's folder: "english.xml" becomes
            ' StartupPath & "\english.xml". Passing a full path would still have the startup
            ' folder put in front of it.
            fiLanguage = New FileInfo(Application.StartupPath & "\" & value)
            ' If the file is missing, nothing is loaded and coLanguage keeps its previous table,
            ' or stays Nothing on a first assignment.
            If fiLanguage.Exists Then
                ' The True/False result is discarded, so a file that fails to parse leaves
                ' whatever entries were added before the error.
                loadSettings()
            End If
        End Set
    End Property


    ''' <summary>
    ''' Reads the XML file from start to end and turns the attributes of every "content" element
    ''' into Collection entries. It returns False if reading or adding throws, and True otherwise.
    ''' </summary>
    Private Function loadSettings() As Boolean
        Dim reader As XmlTextReader = Nothing
        ' Starts with an empty table, so keys from an earlier file do not carry over into this
        ' load.
        coLanguage = New Collection

        Try

            ' Opens the file named by fiLanguage, which the fileName setter has just confirmed
            ' exists.
            reader = New XmlTextReader(fiLanguage.FullName)
            ' Whitespace nodes are skipped, so only markup nodes reach the Select below.
            reader.WhitespaceHandling = WhitespaceHandling.None

            While reader.Read

                Select Case reader.NodeType
                    ' Only start elements are examined. Attributes are read while the reader is
                    ' positioned on the element.
                    Case XmlNodeType.Element

                        Select Case reader.Name
                            ' Every other element name is ignored, so the strings must sit as
                            ' attributes on a "content" element.
                            Case "content"
                                ' Each Add stores the attribute value under a key equal to the
                                ' attribute name. The extra Nothing arguments fill the
                                ' Before/After positions, which leaves the insertion order the
                                ' same as plain Add. If a second "content" element appears, its
                                ' first Add reuses an existing key and throws, which sends control
                                ' to the Catch block.
                                With coLanguage
                                    .Add(reader("about"), "about", Nothing)
                                    .Add(reader("add"), "add")
                                    .Add(reader("backupDB"), "backupDB", Nothing)
                                    .Add(reader("backupAll"), "backupAll", Nothing)
                                    .Add(reader("bookmark"), "bookmark")
                                    .Add(reader("check"), "check")
                                    .Add(reader("childnodes"), "childnodes")
                                    .Add(reader("class"), "class")
                                    .Add(reader("closeDB"), "closeDB")
                                    .Add(reader("closeAll"), "closeAll")
                                    .Add(reader("code"), "code")
                                    .Add(reader("collapse"), "collapse", Nothing, Nothing)
                                    .Add(reader("collapseAll"), "collapseAll", Nothing)
                                    .Add(reader("compressDB"), "compressDB", Nothing, Nothing)
                                    .Add(reader("compressAll"), "compressAll", Nothing)
                                    .Add(reader("compressed"), "compressed")
                                    .Add(reader("contents"), "contents", Nothing)
                                    .Add(reader("copy"), "copy")
                                    .Add(reader("cut"), "cut", Nothing, Nothing)
                                    .Add(reader("database"), "database")
                                    .Add(reader("dateAdd"), "dateAdd", Nothing, Nothing)
                                    .Add(reader("delete"), "delete")
                                    .Add(reader("dependencies"), "dependencies")
                                    .Add(reader("description"), "description")
                                    .Add(reader("edit"), "edit")
                                    .Add(reader("exit"), "exit")
                                    .Add(reader("expand"), "expand")
                                    .Add(reader("expandAll"), "expandAll", Nothing)
                                    .Add(reader("export"), "export", Nothing)
                                    .Add(reader("file"), "file", Nothing, Nothing)
                                    .Add(reader("file2"), "file2")
                                    .Add(reader("filename"), "filename", Nothing, Nothing)
                                    .Add(reader("help"), "help", Nothing, Nothing)
                                    .Add(reader("import"), "import")
                                    .Add(reader("index"), "index")
                                    .Add(reader("modified"), "modified")
                                    .Add(reader("newDB"), "newDB")
                                    .Add(reader("node"), "node")
                                    .Add(reader("notes"), "notes", Nothing)
                                    .Add(reader("openDB"), "openDB")
                                    .Add(reader("options"), "options", Nothing, Nothing)
                                    .Add(reader("paste"), "paste", Nothing)
                                    .Add(reader("picture"), "picture")
                                    .Add(reader("properties"), "properties")
                                    .Add(reader("recentDB"), "recentDB", Nothing)
                                    .Add(reader("redo"), "redo")
                                    .Add(reader("reload"), "reload")
                                    .Add(reader("rename"), "rename")
                                    .Add(reader("search"), "search", Nothing, Nothing)
                                    .Add(reader("selectall"), "selectall")
                                    .Add(reader("size"), "size")
                                    .Add(reader("systray"), "systray")
                                    .Add(reader("tools"), "tools", Nothing)
                                    .Add(reader("undo"), "undo")
                                    .Add(reader("view"), "view")
                                    .Add(reader("web"), "web")
                                    .Add(reader("window"), "window", Nothing, Nothing)
                                End With
                        End Select

                End Select
            End While

        Catch ex As Exception
            ' Closes the reader before returning False. The entries already added remain in
            ' coLanguage.
            If reader IsNot Nothing Then reader.Close()
            Return False
        Finally
            ' Runs on both paths, so the file is released whether or not parsing succeeded.
            If reader IsNot Nothing Then reader.Close()
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Walks the form's fixed menu and control layout and writes translated text into it by
    ''' position. Index gaps are positions this method never touches; for example, File menu items
    ''' 0, 1, 2, 4, 5, 7 and 9 get text while 3, 6 and 8 keep their own. Any missing key, or a form
    ''' with fewer items than expected, throws part-way through. Labels set before that point stay
    ''' translated.
    ''' </summary>
    Public Sub ApplyLanguage(ByVal form As MainForm)
        Dim document As CodeDocument
        Try
            ' Top-level menu 0 is taken to be the File menu. The same position-based assumption
            ' holds for menus 1 to 5 below.
            Dim miLanguage As MenuCommand = form._menuControl.MenuCommands.Item(0)
            With miLanguage
                .Text = coLanguage.Item("file").ToString
                .MenuCommands.Item(0).Text = coLanguage.Item("openDB").ToString
                .MenuCommands.Item(1).Text = coLanguage.Item("closeDB").ToString
                .MenuCommands.Item(2).Text = coLanguage.Item("newDB").ToString
                .MenuCommands.Item(4).Text = coLanguage.Item("closeAll").ToString
                .MenuCommands.Item(5).Text = coLanguage.Item("backupAll").ToString
                .MenuCommands.Item(7).Text = coLanguage.Item("recentDB").ToString
                .MenuCommands.Item(9).Text = coLanguage.Item("exit").ToString
            End With

            ' The Edit menu only gets its title here. Its items are not relabelled.
            form._menuControl.MenuCommands.Item(1).Text = coLanguage.Item("edit").ToString

            With form._menuControl.MenuCommands.Item(2)
                .Text = coLanguage.Item("view").ToString
                .MenuCommands.Item(0).Text = coLanguage.Item("contents").ToString
                .MenuCommands.Item(1).Text = coLanguage.Item("picture").ToString
                .MenuCommands.Item(2).Text = coLanguage.Item("search").ToString
                .MenuCommands.Item(3).Text = coLanguage.Item("bookmark").ToString
            End With

            With form._menuControl.MenuCommands.Item(3)
                .Text = coLanguage.Item("tools").ToString
                .MenuCommands.Item(0).Text = coLanguage.Item("options").ToString
                .MenuCommands.Item(1).Text = coLanguage.Item("systray").ToString
            End With

            ' The Window menu gets a title only.
            form._menuControl.MenuCommands.Item(4).Text = coLanguage.Item("window").ToString

            With form._menuControl.MenuCommands.Item(5)
                .Text = coLanguage.Item("help").ToString
                .MenuCommands.Item(0).Text = coLanguage.Item("check").ToString
                ' Reuses the "contents" and "search" keys from the View menu, so both menus show
                ' the same words.
                .MenuCommands.Item(1).Text = coLanguage.Item("contents").ToString
                .MenuCommands.Item(2).Text = coLanguage.Item("search").ToString
                .MenuCommands.Item(5).Text = coLanguage.Item("about").ToString
            End With

            ' Each context menu below is labelled by fixed item indices. Several of them share
            ' keys such as "add", "delete" and "export".
            With form.FileContextMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("add").ToString
                .Item(1).Text = coLanguage.Item("delete").ToString
                .Item(2).Text = coLanguage.Item("rename").ToString
                .Item(4).Text = coLanguage.Item("export").ToString
                .Item(5).Text = coLanguage.Item("view").ToString
                .Item(8).Text = coLanguage.Item("reload").ToString
            End With

            With form.ContextMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("view").ToString
                .Item(1).Text = coLanguage.Item("delete").ToString
                .Item(2).Text = coLanguage.Item("export").ToString
            End With

            With form.PictureContextMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("add").ToString
                .Item(1).Text = coLanguage.Item("delete").ToString
                .Item(2).Text = coLanguage.Item("rename").ToString
                .Item(4).Text = coLanguage.Item("export").ToString
                .Item(5).Text = coLanguage.Item("view").ToString
            End With

            ' The notes and code editor context menus use the same index-to-key layout, so a
            ' change to one layout must be matched in the other.
            With form._notesContextMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("undo").ToString
                .Item(1).Text = coLanguage.Item("redo").ToString
                .Item(3).Text = coLanguage.Item("cut").ToString
                .Item(4).Text = coLanguage.Item("copy").ToString
                .Item(5).Text = coLanguage.Item("paste").ToString
                .Item(6).Text = coLanguage.Item("delete").ToString
                .Item(8).Text = coLanguage.Item("selectall").ToString
            End With

            With form._codeContextMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("undo").ToString
                .Item(1).Text = coLanguage.Item("redo").ToString
                .Item(3).Text = coLanguage.Item("cut").ToString
                .Item(4).Text = coLanguage.Item("copy").ToString
                .Item(5).Text = coLanguage.Item("paste").ToString
                .Item(6).Text = coLanguage.Item("delete").ToString
                .Item(8).Text = coLanguage.Item("selectall").ToString
            End With

            With form._rootNodeMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("openDB").ToString
                .Item(1).Text = coLanguage.Item("newDB").ToString
                .Item(3).Text = coLanguage.Item("closeAll").ToString
                .Item(4).Text = coLanguage.Item("backupAll").ToString
                .Item(6).Text = coLanguage.Item("expandAll").ToString
                .Item(7).Text = coLanguage.Item("collapseAll").ToString
                .Item(9).Text = coLanguage.Item("properties").ToString
            End With

            With form._libraryNodeMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("expand").ToString
                .Item(2).Text = coLanguage.Item("add").ToString
                .Item(3).Text = coLanguage.Item("delete").ToString
                .Item(5).Text = coLanguage.Item("paste").ToString
                .Item(7).Text = coLanguage.Item("import").ToString
                .Item(9).Text = coLanguage.Item("closeDB").ToString
                .Item(10).Text = coLanguage.Item("backupDB").ToString
                .Item(12).Text = coLanguage.Item("properties").ToString
                .Item(13).Text = coLanguage.Item("reload").ToString
            End With

            With form.CodeItemsMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("add").ToString
                .Item(1).Text = coLanguage.Item("delete").ToString
                .Item(2).Text = coLanguage.Item("rename").ToString
                .Item(4).Text = coLanguage.Item("copy").ToString
                .Item(5).Text = coLanguage.Item("paste").ToString
                .Item(7).Text = coLanguage.Item("export").ToString
                .Item(8).Text = coLanguage.Item("import").ToString
                .Item(12).Text = coLanguage.Item("properties").ToString
            End With

            With form._dependencyContextMenu.MenuCommands
                .Item(0).Text = coLanguage.Item("add").ToString
                .Item(1).Text = coLanguage.Item("delete").ToString
            End With

            With form
                ' Each tab page gets the same string as both its Text and its Title.
                .tpCode.Text = coLanguage.Item("code").ToString
                .tpCode.Title = coLanguage.Item("code").ToString
                .tpFiles.Text = coLanguage.Item("file2").ToString
                .tpFiles.Title = coLanguage.Item("file2").ToString
                .tpNotes.Text = coLanguage.Item("notes").ToString
                .tpNotes.Title = coLanguage.Item("notes").ToString
                .tpWeb.Text = coLanguage.Item("web").ToString
                .tpWeb.Title = coLanguage.Item("web").ToString
                .tpChildParent.Text = coLanguage.Item("childnodes").ToString
                .tpChildParent.Title = coLanguage.Item("childnodes").ToString
                .tpDependencies.Text = coLanguage.Item("dependencies").ToString
                .tpDependencies.Title = coLanguage.Item("dependencies").ToString

                ' Also relabels the root list view of every CodeDocument in the shared
                ' MainForm.NodeRegistry. Only documents registered at the time of this call are
                ' updated.
                For Each document In MainForm.NodeRegistry
                    document.lvRoot.Columns.Item(0).Text = coLanguage.Item("node").ToString
                    document.lvRoot.Columns.Item(1).Text = coLanguage.Item("class").ToString
                    document.lvRoot.Columns.Item(2).Text = coLanguage.Item("dateAdd").ToString
                Next

                .lvDependencies.Columns.Item(0).Text = coLanguage.Item("node").ToString
                .lvChildParent.Columns.Item(0).Text = coLanguage.Item("node").ToString
                .lvChildParent.Columns.Item(1).Text = coLanguage.Item("dateAdd").ToString
                .lvSearch.Columns.Item(0).Text = coLanguage.Item("node").ToString
                .lvSearch.Columns.Item(1).Text = coLanguage.Item("database").ToString
                .lvSearch.Columns.Item(2).Text = coLanguage.Item("dateAdd").ToString
                .lvBookmarks.Columns.Item(0).Text = coLanguage.Item("node").ToString
                .lvBookmarks.Columns.Item(1).Text = coLanguage.Item("database").ToString
                .lvBookmarks.Columns.Item(2).Text = coLanguage.Item("dateAdd").ToString

                ' Dock contents 0 to 3 are expected in the order picture, contents, search,
                ' bookmark. Each gets its FullTitle and its short Title from the same key.
                .DockManager.Contents.Item(0).FullTitle = coLanguage.Item("picture").ToString
                .DockManager.Contents.Item(0).Title = coLanguage.Item("picture").ToString
                .DockManager.Contents.Item(1).FullTitle = coLanguage.Item("contents").ToString
                .DockManager.Contents.Item(1).Title = coLanguage.Item("contents").ToString
                .DockManager.Contents.Item(2).FullTitle = coLanguage.Item("search").ToString
                .DockManager.Contents.Item(2).Title = coLanguage.Item("search").ToString
                .DockManager.Contents.Item(3).FullTitle = coLanguage.Item("bookmark").ToString
                .DockManager.Contents.Item(3).Title = coLanguage.Item("bookmark").ToString

                .lvFile.Columns.Item(0).Text = coLanguage.Item("filename").ToString
                .lvFile.Columns.Item(1).Text = coLanguage.Item("modified").ToString
                .lvFile.Columns.Item(2).Text = coLanguage.Item("dateAdd").ToString
                .lvFile.Columns.Item(3).Text = coLanguage.Item("size").ToString
                ' FileList orders its columns differently from lvFile. Here "size" is column 2 and
                ' "compressed" is column 3.
                .FileList.Columns.Item(0).Text = coLanguage.Item("filename").ToString
                .FileList.Columns.Item(1).Text = coLanguage.Item("modified").ToString
                .FileList.Columns.Item(2).Text = coLanguage.Item("size").ToString
                .FileList.Columns.Item(3).Text = coLanguage.Item("compressed").ToString
                .PictureList.Columns.Item(0).Text = coLanguage.Item("filename").ToString
            End With
        Catch ex As Exception
            ' On any failure, writes "english.xml" as the Language value in the Settings section
            ' under the application name held in LibraryConfig.Passphrase. The next read of that
            ' setting therefore yields the English file. The labels already changed during this
            ' call are not rolled back.
            SaveSetting(LibraryConfig.Passphrase, "Settings", "Language", "english.xml")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the text stored under name, for callers outside the fixed layout that ApplyLanguage
    ''' handles. The lookup throws if no file has been loaded or if the key is not among those added
    ''' by loadSettings. Collection keys match without regard to case.
    ''' </summary>
    Public Function GetText(ByVal name As String) As String
        Return coLanguage.Item(name).ToString
    End Function

End Class
