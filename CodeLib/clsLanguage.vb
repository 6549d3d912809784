' Loads the interface text for one language from an XML file and applies it to the main form.
' Setting fileName checks that the file exists and then parses it, copying the attributes of a
' "content" element into a keyed Collection that replaces the previous one. initTranslateForm
' copies entries from that collection onto menu commands, tab pages, check boxes and list view
' columns by fixed position. getContentString lets other code look up a single entry by key.
' fileName has to be set to a readable file first, or both lookup methods meet a missing or partly
' filled collection.
Imports System.Xml
Imports Crownwood.Magic.Menus
''' <summary>
''' An instance holds one language at a time; cColContentStrings is the state that the property,
''' initTranslateForm and getContentString share.
''' </summary>
Public Class clsLanguage
    Implements IDisposable

#Region " Declarations "
    ''<var name="cColContentStrings" type="Microsoft.VisualBasic.Collection">Collection with string data; the xlm file identifies the string and xml gives it a value</var>
    ''<var name="cFliFileInfo" type="System.IO.FileInfo">Contains information about the current language xml file; initialized upon application startup</var>
    Private cColContentStrings As Collection, cFliFileInfo As System.IO.FileInfo
#End Region

#Region " Dispose "
    ''' <summary>
    ''' Does no cleanup; the XML reader is already closed inside parseXMLFile, and the collection is
    ''' simply left to the garbage collector.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
#End Region

#Region " Properties "
    ''<property name="filename" type="String">filename for the xml language file</property>
    Public Property fileName() As String
        Get
            ' Throws NullReferenceException if read before the setter has ever run, because
            ' cFliFileInfo starts as Nothing.
            Return cFliFileInfo.FullName
        End Get
        Set(ByVal sFilenameFullPath As String)
            ' The FileInfo is replaced even when the file is missing, so the getter then reports
            ' the new path while the old strings stay loaded.
            cFliFileInfo = New System.IO.FileInfo(sFilenameFullPath)

            ' A missing file leaves cColContentStrings untouched: it keeps the previous language,
            ' or stays Nothing if no file was loaded before.
            If cFliFileInfo.Exists Then
                ' The Boolean result is not looked at, so a malformed file can leave the
                ' collection empty or only partly filled with no signal to the caller.
                parseXMLFile()
            End If
        End Set
    End Property
#End Region

#Region " parseXMLFile "

    ''<function name="parseXMLFile">Parses xml language file and sets values in cColContentStrings collection</function>
    ''<returns name="True or False" type="bool">Identifies whether the parse was successful or not</returns>
    Private Function parseXMLFile() As Boolean
        Dim xtxtReader As XmlTextReader = Nothing

        ' A fresh collection is created before parsing starts, so if parsing fails, the strings
        ' already loaded are lost even though False is returned.
        cColContentStrings = New Collection()

        Try
            With cFliFileInfo
                xtxtReader = New XmlTextReader(.FullName)
                ' With no resolver, external DTDs and entities referenced by the language file are
                ' not fetched while reading.
                xtxtReader.XmlResolver = Nothing
                ' Whitespace-only text nodes are skipped, so the loop visits fewer nodes; only
                ' Element nodes matter below anyway.
                xtxtReader.WhitespaceHandling = WhitespaceHandling.None

                ' Read moves forward one node at a time and returns False at end of document. That
                ' ends the loop normally, so True is returned.
                While xtxtReader.Read()
                    Dim txtType As XmlNodeType = xtxtReader.NodeType

                    Select Case txtType
                        Case XmlNodeType.Element
                            ' Only an element named exactly "content" is used; the name check is
                            ' case-sensitive, and every other element, including the root, is
                            ' passed over.
                            Select Case xtxtReader.Name
                                Case "content"
                                    ' Each Add stores the attribute of the same name under that
                                    ' key. A missing attribute comes back from the reader as
                                    ' Nothing and is stored as such. A second "content" element
                                    ' would repeat a key, so the Add raises an error and parsing
                                    ' ends in the Catch.
                                    With cColContentStrings
                                        ' Keys in a VB Collection are compared without regard to
                                        ' case, so a later lookup of "About" finds this entry too.
                                        .Add(xtxtReader("about"), "about")
                                        .Add(xtxtReader("add"), "add")
                                        .Add(xtxtReader("backupDB"), "backupDB")
                                        .Add(xtxtReader("backupAll"), "backupAll")
                                        .Add(xtxtReader("check"), "check")
                                        .Add(xtxtReader("class"), "class")
                                        .Add(xtxtReader("closeDB"), "closeDB")
                                        .Add(xtxtReader("closeAll"), "closeAll")
                                        .Add(xtxtReader("code"), "code")
                                        .Add(xtxtReader("collapse"), "collapse")
                                        .Add(xtxtReader("compressDB"), "compressDB")
                                        .Add(xtxtReader("compressAll"), "compressAll")
                                        .Add(xtxtReader("compressed"), "compressed")
                                        .Add(xtxtReader("contents"), "contents")
                                        .Add(xtxtReader("copy"), "copy")
                                        .Add(xtxtReader("cut"), "cut")
                                        .Add(xtxtReader("dateAdd"), "dateAdd")
                                        .Add(xtxtReader("delete"), "delete")
                                        .Add(xtxtReader("description"), "description")
                                        .Add(xtxtReader("edit"), "edit")
                                        .Add(xtxtReader("exit"), "exit")
                                        .Add(xtxtReader("expand"), "expand")
                                        .Add(xtxtReader("export"), "export")
                                        .Add(xtxtReader("file"), "file")
                                        ' "file" and "file2" are separate keys: initTranslateForm
                                        ' uses "file" for the top menu and "file2" for the tpFiles
                                        ' tab page.
                                        .Add(xtxtReader("file2"), "file2")
                                        .Add(xtxtReader("filename"), "filename")
                                        .Add(xtxtReader("help"), "help")
                                        .Add(xtxtReader("import"), "import")
                                        .Add(xtxtReader("index"), "index")
                                        .Add(xtxtReader("modified"), "modified")
                                        .Add(xtxtReader("newDB"), "newDB")
                                        .Add(xtxtReader("node"), "node")
                                        .Add(xtxtReader("notes"), "notes")
                                        .Add(xtxtReader("openDB"), "openDB")
                                        .Add(xtxtReader("options"), "options")
                                        .Add(xtxtReader("paste"), "paste")
                                        .Add(xtxtReader("picture"), "picture")
                                        .Add(xtxtReader("recentDB"), "recentDB")
                                        .Add(xtxtReader("redo"), "redo")
                                        .Add(xtxtReader("reload"), "reload")
                                        .Add(xtxtReader("rename"), "rename")
                                        .Add(xtxtReader("search"), "search")
                                        .Add(xtxtReader("searchCode"), "searchCode")
                                        .Add(xtxtReader("searchDesc"), "searchDesc")
                                        .Add(xtxtReader("searchNotes"), "searchNotes")
                                        .Add(xtxtReader("selectall"), "selectall")
                                        .Add(xtxtReader("size"), "size")
                                        .Add(xtxtReader("systray"), "systray")
                                        .Add(xtxtReader("tools"), "tools")
                                        .Add(xtxtReader("undo"), "undo")
                                        .Add(xtxtReader("view"), "view")
                                        .Add(xtxtReader("web"), "web")
                                    End With
                            End Select
                    End Select

                End While

                ' Reached only after the whole document has been read; the Finally block still
                ' runs and closes the reader before the value is returned.
                Return True
            End With
        Catch ex As Exception
            If Not xtxtReader Is Nothing Then xtxtReader.Close()
            ' Any read or XML format error ends up here, as does a duplicate key. Entries added
            ' before the error stay in the collection.
            Return False
        Finally
            If Not xtxtReader Is Nothing Then xtxtReader.Close()
        End Try
    End Function

#End Region

#Region " initTranslateForm "

    ''<function name="initTranslateForm">Initializes various controls on the main form and assigns correct language text</function>
    ''<param name="frmMain" type="MainForm">main form</param>
    ''<returns name="" type="" />
    Public Sub initTranslateForm(ByRef frmMain As MainForm)
        ' Every lookup below can fail. The collection may be Nothing, a key may be missing, or a
        ' menu index may not exist. Any of these jumps straight to the Catch, so controls set
        ' before the failure keep their new text and the rest keep their old text.
        Try
            With frmMain
                'topMenu
                ._topMenu.MenuCommands.Item(0).Text = cColContentStrings.Item("file")
                ' Items are addressed by position within each MenuCommands list. If a menu item is
                ' inserted or reordered in the form, these indices must be changed with it, or the
                ' wrong item gets the text. Positions that are skipped here, such as 3, 7 and 9,
                ' are left untouched.
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(0).Text = cColContentStrings.Item("openDB")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(1).Text = cColContentStrings.Item("closeDB")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(2).Text = cColContentStrings.Item("newDB")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(4).Text = cColContentStrings.Item("closeAll")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(5).Text = cColContentStrings.Item("compressAll")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(6).Text = cColContentStrings.Item("backupAll")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(8).Text = cColContentStrings.Item("recentDB")
                ._topMenu.MenuCommands.Item(0).MenuCommands.Item(10).Text = cColContentStrings.Item("exit")
                ._topMenu.MenuCommands.Item(1).Text = cColContentStrings.Item("edit")
                ._topMenu.MenuCommands.Item(2).Text = cColContentStrings.Item("view")
                ._topMenu.MenuCommands.Item(2).MenuCommands.Item(0).Text = cColContentStrings.Item("contents")
                ._topMenu.MenuCommands.Item(2).MenuCommands.Item(1).Text = cColContentStrings.Item("picture")
                ._topMenu.MenuCommands.Item(2).MenuCommands.Item(2).Text = cColContentStrings.Item("search")
                ._topMenu.MenuCommands.Item(3).Text = cColContentStrings.Item("tools")
                ._topMenu.MenuCommands.Item(3).MenuCommands.Item(0).Text = cColContentStrings.Item("options")
                ._topMenu.MenuCommands.Item(3).MenuCommands.Item(1).Text = cColContentStrings.Item("systray")
                ._topMenu.MenuCommands.Item(4).Text = cColContentStrings.Item("help")
                ._topMenu.MenuCommands.Item(4).MenuCommands.Item(0).Text = cColContentStrings.Item("check")
                ._topMenu.MenuCommands.Item(4).MenuCommands.Item(4).Text = cColContentStrings.Item("about")

                'lvFilePopup
                ._lvFilePopup.MenuCommands.Item(0).Text = cColContentStrings.Item("add")
                ' One key can label several controls; "delete" is reused in five different menus,
                ' so changing its value in the XML file changes all of them.
                ._lvFilePopup.MenuCommands.Item(1).Text = cColContentStrings.Item("delete")
                ._lvFilePopup.MenuCommands.Item(2).Text = cColContentStrings.Item("rename")
                ._lvFilePopup.MenuCommands.Item(4).Text = cColContentStrings.Item("export")
                ._lvFilePopup.MenuCommands.Item(5).Text = cColContentStrings.Item("view")

                'lvViewPopup
                ._lvViewPopup.MenuCommands.Item(0).Text = cColContentStrings.Item("view")
                ' This popup uses its own order: "view" is at position 0, where lvFilePopup has
                ' "add".
                ._lvViewPopup.MenuCommands.Item(1).Text = cColContentStrings.Item("delete")
                ._lvViewPopup.MenuCommands.Item(2).Text = cColContentStrings.Item("export")

                'lvPicPopup
                ._lvPicPopup.MenuCommands.Item(0).Text = cColContentStrings.Item("add")
                ._lvPicPopup.MenuCommands.Item(1).Text = cColContentStrings.Item("delete")
                ._lvPicPopup.MenuCommands.Item(2).Text = cColContentStrings.Item("rename")
                ._lvPicPopup.MenuCommands.Item(4).Text = cColContentStrings.Item("export")
                ._lvPicPopup.MenuCommands.Item(5).Text = cColContentStrings.Item("view")

                'tab pages
                .tpCode.Text = cColContentStrings.Item("code")
                ' Text and Title are both set from the same key, so the tab caption and the page
                ' title always match.
                .tpCode.Title = cColContentStrings.Item("code")
                .tpFiles.Text = cColContentStrings.Item("file2")
                .tpFiles.Title = cColContentStrings.Item("file2")
                .tpNotes.Text = cColContentStrings.Item("notes")
                .tpNotes.Title = cColContentStrings.Item("notes")
                .tpWeb.Text = cColContentStrings.Item("web")
                .tpWeb.Title = cColContentStrings.Item("web")

                'rtbNotesPopup
                ._rtbNotesPopup.MenuCommands.Item(0).Text = cColContentStrings.Item("undo")
                ' rtbNotesPopup and tacCodePopup below use the same layout. Positions 0, 1, 3 to 6
                ' and 8 are set, so both menus must keep that layout together.
                ._rtbNotesPopup.MenuCommands.Item(1).Text = cColContentStrings.Item("redo")
                ._rtbNotesPopup.MenuCommands.Item(3).Text = cColContentStrings.Item("cut")
                ._rtbNotesPopup.MenuCommands.Item(4).Text = cColContentStrings.Item("copy")
                ._rtbNotesPopup.MenuCommands.Item(5).Text = cColContentStrings.Item("paste")
                ._rtbNotesPopup.MenuCommands.Item(6).Text = cColContentStrings.Item("delete")
                ._rtbNotesPopup.MenuCommands.Item(8).Text = cColContentStrings.Item("selectall")

                'tacCodePopup
                ._tacCodePopup.MenuCommands.Item(0).Text = cColContentStrings.Item("undo")
                ._tacCodePopup.MenuCommands.Item(1).Text = cColContentStrings.Item("redo")
                ._tacCodePopup.MenuCommands.Item(3).Text = cColContentStrings.Item("cut")
                ._tacCodePopup.MenuCommands.Item(4).Text = cColContentStrings.Item("copy")
                ._tacCodePopup.MenuCommands.Item(5).Text = cColContentStrings.Item("paste")
                ._tacCodePopup.MenuCommands.Item(6).Text = cColContentStrings.Item("delete")
                ._tacCodePopup.MenuCommands.Item(8).Text = cColContentStrings.Item("selectall")

                'tvCodeRoot Popup menuitems
                ._tvCodeItemsRootPopup.MenuCommands.Item(0).Text = cColContentStrings.Item("openDB")
                ' This popup repeats the database entries of the top File menu but at different
                ' positions. For example, newDB is at 1 here but at 2 in the File menu.
                ._tvCodeItemsRootPopup.MenuCommands.Item(1).Text = cColContentStrings.Item("newDB")
                ._tvCodeItemsRootPopup.MenuCommands.Item(3).Text = cColContentStrings.Item("closeAll")
                ._tvCodeItemsRootPopup.MenuCommands.Item(4).Text = cColContentStrings.Item("compressAll")
                ._tvCodeItemsRootPopup.MenuCommands.Item(5).Text = cColContentStrings.Item("backupAll")

                'tvCode root node popup menu items
                ._tvCodeItemsRootNodePopup.MenuCommands.Item(0).Text = cColContentStrings.Item("add")
                ._tvCodeItemsRootNodePopup.MenuCommands.Item(1).Text = cColContentStrings.Item("delete")
                ._tvCodeItemsRootNodePopup.MenuCommands.Item(3).Text = cColContentStrings.Item("closeDB")
                ._tvCodeItemsRootNodePopup.MenuCommands.Item(4).Text = cColContentStrings.Item("compressDB")
                ._tvCodeItemsRootNodePopup.MenuCommands.Item(5).Text = cColContentStrings.Item("backupDB")

                'tvCode popup menu items
                With ._tvCodeItemsPopup.MenuCommands
                    .Item(0).Text = cColContentStrings.Item("add")
                    .Item(1).Text = cColContentStrings.Item("delete")
                    .Item(2).Text = cColContentStrings.Item("rename")
                    .Item(4).Text = cColContentStrings.Item("export")
                    .Item(5).Text = cColContentStrings.Item("import")
                End With

                'search options
                .cbCode.Text = cColContentStrings.Item("searchCode")
                ' These check boxes label which fields a search looks in. The keys searchCode,
                ' searchDesc and searchNotes are used only here.
                .cbDescription.Text = cColContentStrings.Item("searchDesc")
                .cbNotes.Text = cColContentStrings.Item("searchNotes")

                'lvSearch
                .lvSearch.Columns.Item(0).Text = cColContentStrings.Item("node")
                ' Column indices follow the order in which columns were added to the list view.
                ' Assigning to a column that does not exist ends the method in the Catch.
                .lvSearch.Columns.Item(1).Text = cColContentStrings.Item("description")

                'lvFile
                .lvFile.Columns.Item(0).Text = cColContentStrings.Item("filename")
                ' lvFile has four columns and lvView has a different fourth column: "dateAdd" is
                ' at position 2 here, where lvView shows "size". The same key therefore cannot be
                ' assumed to sit at the same index in both.
                .lvFile.Columns.Item(1).Text = cColContentStrings.Item("modified")
                .lvFile.Columns.Item(2).Text = cColContentStrings.Item("dateAdd")
                .lvFile.Columns.Item(3).Text = cColContentStrings.Item("size")

                'lvView
                .lvView.Columns.Item(0).Text = cColContentStrings.Item("filename")
                ' Shares "filename", "modified" and "size" with lvFile. Its last column uses
                ' "compressed" instead of "dateAdd".
                .lvView.Columns.Item(1).Text = cColContentStrings.Item("modified")
                .lvView.Columns.Item(2).Text = cColContentStrings.Item("size")
                .lvView.Columns.Item(3).Text = cColContentStrings.Item("compressed")

                'lvPic
                .lvPic.Columns.Item(0).Text = cColContentStrings.Item("filename")
            End With

        Catch
            'Problem with the language file
            SaveSetting(AppState.AppName, "Settings", "Language", "english.xml")
        End Try
    End Sub

#End Region

    'returns content string
    Public Function getContentString(ByVal sKey As String) As String
        ' Throws if no language has been loaded (collection is Nothing) or if sKey was never
        ' added. An attribute that was missing in the file was stored as Nothing, and CStr
        ' converts it before it is returned.
        Return CStr(cColContentStrings.Item(sKey))
    End Function

End Class
