Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Libraries "

    ''' <summary>
    ''' Opens a library: its items become a branch under the tree root (the library node has Tag 0
    ''' and key "0"), its list goes into a tab of tbRoot and its bookmarks into lvBookmarks. A
    ''' library that is already open is closed and loaded again.
    ''' </summary>
    Friend Sub OpenDatabase(ByVal title As String, ByVal selectIt As Boolean)
        If NodeRegistry.Contains(title) Then CloseDocument(False, title, False)
        Dim doc As New CodeDocument(title)
        doc.syntax = DefaultSyntax(title)
        doc.lvRoot.SmallImageList = imageList2
        AddColumns(doc.lvRoot, "Node", "Class", "Date Added")
        doc.lvRoot.Dock = DockStyle.Fill
        doc.Page.Title = title
        doc.Page.Controls.Add(doc.lvRoot)
        tbRoot.TabPages.AddRange(New Crownwood.Magic.Controls.TabPage() {doc.Page})

        tvCodeItems.BeginUpdate()
        Dim root As TreeNode = tvCodeItems.Nodes(0).Nodes.Add(title)
        root.Tag = 0
        root.ImageIndex = 1
        root.SelectedImageIndex = 1
        doc.collNodeKeys.Add(root, "0")
        NodeRegistry.Add(doc, title)

        ' Parents come before their children in iSort order; rows whose parent is not in the tree
        ' yet (copies keep iSort 99999998) wait for a later pass.
        Dim rows As New ArrayList
        LibraryConfig.Command = New SqlCommand("SELECT ID, Description, bChild, ParentID, DateAdded FROM [Items" & title & "] ORDER BY iSort, ID", LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        While LibraryConfig.Reader.Read()
            rows.Add(New Object() {LibraryConfig.Reader("ID"), LibraryConfig.Reader("Description").ToString(), CBool(LibraryConfig.Reader("bChild")), LibraryConfig.Reader("ParentID"), LibraryConfig.Reader("DateAdded").ToString()})
        End While
        LibraryConfig.Reader.Close()
        LibraryConfig.Command.Dispose()
        Dim added As Boolean = True
        While rows.Count > 0 AndAlso added
            added = False
            Dim i As Integer = 0
            While i < rows.Count
                Dim row() As Object = CType(rows(i), Object())
                If doc.collNodeKeys.Contains(CStr(row(3))) Then
                    Dim node As TreeNode = CType(doc.collNodeKeys(CStr(row(3))), TreeNode).Nodes.Add(CStr(row(1)))
                    node.Tag = CStr(row(0))
                    If CBool(row(2)) Then
                        node.ImageIndex = 5
                        node.SelectedImageIndex = 6
                    Else
                        node.ImageIndex = 2
                        node.SelectedImageIndex = 2
                    End If
                    doc.collNodeKeys.Add(node, CStr(row(0)))
                    PopulateListFromNode(doc, node, CBool(row(2)), CStr(row(4)))
                    rows.RemoveAt(i)
                    added = True
                Else
                    i += 1
                End If
            End While
        End While
        tvCodeItems.EndUpdate()

        LibraryConfig.Command = New SqlCommand("SELECT ID, Description, bChild, DateAdded FROM [Items" & title & "] WHERE Bookmark = @Bookmark ORDER BY iSort, ID", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.Add("@Bookmark", SqlDbType.Bit).Value = True
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        While LibraryConfig.Reader.Read()
            AddListItem(lvBookmarks, LibraryConfig.Reader("Description").ToString(), title, LibraryConfig.Reader("DateAdded").ToString(), CInt(LibraryConfig.Reader("ID")), CBool(LibraryConfig.Reader("bChild")))
        End While
        LibraryConfig.Reader.Close()
        LibraryConfig.Command.Dispose()
        _menuControl.MenuCommands(1).MenuCommands(9).Enabled = lvBookmarks.Items.Count > 0

        SetLibraryChecked(title, True)
        DataLoader.AddTable(title)
        ClearDatabaseMenu(_menuControl.MenuCommands(4))
        PopulateDatabaseMenu(_menuControl.MenuCommands(4))
        With _menuControl.MenuCommands(0)
            .MenuCommands(1).Enabled = True
            .MenuCommands(4).Enabled = True
            .MenuCommands(5).Enabled = True
        End With
        tcbSearch.Enabled = True
        _mainToolBar.Items(18).Enabled = True
        tvCodeItems.Nodes(0).Expand()
        If selectIt Then
            _currentItem = doc
            LibraryConfig.ConnectionPrefix = title
            ' Set here too: the tree raises AfterSelect only once it has a window.
            _currentNode = root
            tvCodeItems.SelectedNode = root
            root.Expand()
        End If
    End Sub

    ''' <summary>
    ''' Closes one open library; an empty title means the current one. saveChanges saves pending
    ''' notes and code first, and rememberClosed clears its bCheck so it stays closed at the next
    ''' start.
    ''' </summary>
    Private Sub CloseDocument(ByVal saveChanges As Boolean, ByVal title As String, ByVal rememberClosed As Boolean)
        If title = "" Then title = LibraryConfig.ConnectionPrefix
        ' With none current (after the start), Close All begins with the first open library.
        If title = "" AndAlso NodeRegistry.Count > 0 Then title = CType(NodeRegistry(1), CodeDocument).Title
        If title = "" OrElse Not NodeRegistry.Contains(title) Then Return
        Dim doc As CodeDocument = CType(NodeRegistry(title), CodeDocument)
        If Not saveChanges Then
            rtbNotes.Modified = False
            _codeModified = False
        End If
        ' Selecting the root first lets the view save and leave the item that was shown.
        If Not tvCodeItems.SelectedNode Is Nothing AndAlso Not tvCodeItems.SelectedNode Is tvCodeItems.Nodes(0) Then
            tvCodeItems.SelectedNode = tvCodeItems.Nodes(0)
        End If
        CType(doc.collNodeKeys("0"), TreeNode).Remove()
        tbRoot.TabPages.Remove(doc.Page)
        NodeRegistry.Remove(title)
        For Each list As ListView In New ListView() {lvSearch, lvBookmarks}
            For i As Integer = list.Items.Count - 1 To 0 Step -1
                If list.Items(i).SubItems(1).Text = title Then list.Items(i).Remove()
            Next
        Next
        For i As Integer = OpenItemsList.Count - 1 To 0 Step -1
            If OpenItemsList(i).ToString().StartsWith(title & "|") Then OpenItemsList.RemoveAt(i)
        Next
        CurrentIndex = OpenItemsList.Count - 1
        If rememberClosed Then SetLibraryChecked(title, False)
        ClearDatabaseMenu(_menuControl.MenuCommands(4))
        PopulateDatabaseMenu(_menuControl.MenuCommands(4))
        If doc Is _currentItem Then
            _currentItem = Nothing
            LibraryConfig.ConnectionPrefix = ""
            If NodeRegistry.Count > 0 Then
                _currentItem = CType(NodeRegistry(1), CodeDocument)
                LibraryConfig.ConnectionPrefix = _currentItem.Title
            End If
        End If
        If NodeRegistry.Count = 0 Then
            With _menuControl.MenuCommands(0)
                .MenuCommands(1).Enabled = False
                .MenuCommands(4).Enabled = False
                .MenuCommands(5).Enabled = False
            End With
            tcbSearch.Enabled = False
            _mainToolBar.Items(18).Enabled = False
            ClearContentViews()
        End If
    End Sub

    ''' <summary>
    ''' True when the library is registered in CodeTable.
    ''' </summary>
    Private Function ValidateDatabase(ByVal title As String, ByVal showMessage As Boolean) As Boolean
        LibraryConfig.Command = New SqlCommand("SELECT bCheck FROM [CodeTable] WHERE TableName = @TableName", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.Add("@TableName", SqlDbType.NVarChar, 50).Value = title
        Dim found As Boolean = Not LibraryConfig.Command.ExecuteScalar() Is Nothing
        LibraryConfig.Command.Dispose()
        If Not found AndAlso showMessage Then
            MessageBox.Show("The library " & title & " does not exist.", "Open Library", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        Return found
    End Function

    ''' <summary>
    ''' Opens a library marked in CodeTable at start; a library whose tables cannot be read is
    ''' reported and left closed.
    ''' </summary>
    Private Sub CheckTable(ByVal title As String, ByVal selectIt As Boolean)
        Try
            OpenDatabase(title, selectIt)
        Catch ex As Exception
            If NodeRegistry.Contains(title) Then CloseDocument(False, title, False)
            MessageBox.Show(Me, title & ": " & ex.Message, "Open Library", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub SaveDoc(ByVal title As String, ByVal showMessage As Boolean)
        If rtbNotes.Modified Then SaveNotes(rtbNotes, Nothing)
        If _codeModified Then SaveCodeToDatabase(tacCode, Nothing)
        BackupTable(title, showMessage)
    End Sub

    ''' <summary>
    ''' Writes the five tables of a library, with their schema, to Backup\&lt;library&gt;.xml beside
    ''' the program.
    ''' </summary>
    Private Sub BackupTable(ByVal title As String, ByVal showMessage As Boolean)
        ' The backup folder is the BackupPath option; without one, Backup beside the program.
        Dim folder As String = GetSetting(LibraryConfig.Passphrase, "Settings", "BackupPath", "")
        If folder.Trim() = "" Then folder = Path.Combine(Application.StartupPath, "Backup")
        Dim fileName As String = Path.Combine(folder, InvalidCharPattern.Replace(title, "_") & ".xml")
        Try
            Directory.CreateDirectory(folder)
            Dim data As New DataSet(title)
            For Each table As String In New String() {"Items", "Files", "Pics", "Web", "Depend"}
                Dim adapter As New SqlDataAdapter("SELECT * FROM [" & table & title & "]", LibraryConfig.Connection)
                adapter.Fill(data, table)
                adapter.Dispose()
            Next
            data.WriteXml(fileName, XmlWriteMode.WriteSchema)
            If showMessage Then
                MessageBox.Show(Me, title & " was saved to " & fileName, "Backup", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, title & ": " & ex.Message, "Backup", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Called at the end of ResetUI: the content views are emptied and every library that is
    ''' still registered is loaded again into the rebuilt tree.
    ''' </summary>
    Private Sub RefreshView()
        ClearContentViews()
        Dim titles As New ArrayList
        For Each doc As CodeDocument In NodeRegistry
            titles.Add(doc.Title)
        Next
        _currentItem = Nothing
        For Each title As String In titles
            CheckTable(title, False)
        Next
        If NodeRegistry.Count > 0 Then _currentItem = CType(NodeRegistry(1), CodeDocument)
    End Sub

    Private Sub ClearContentViews()
        _currentNode = Nothing
        tacCode.Text = ""
        _codeModified = False
        rtbNotes.Clear()
        rtbNotes.Modified = False
        rtbNotesText.Clear()
        lvFile.Items.Clear()
        FileList.Items.Clear()
        lvDependencies.Items.Clear()
        lvChildParent.Items.Clear()
        lblDescription.Text = ""
        sbpTreeNode.Text = ""
        Me.Text = LibraryConfig.Title
        ApplyPanelVisibility("panelMain")
    End Sub

    Private Sub SetLibraryChecked(ByVal title As String, ByVal isOpen As Boolean)
        LibraryConfig.Command = New SqlCommand("UPDATE [CodeTable] SET bCheck = @bCheck" & IIf(isOpen, ", LastOpenTime = GETDATE()", "").ToString() & " WHERE TableName = @TableName", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.Add("@bCheck", SqlDbType.Bit).Value = isOpen
        LibraryConfig.Command.Parameters.Add("@TableName", SqlDbType.NVarChar, 50).Value = title
        LibraryConfig.Command.ExecuteNonQuery()
        LibraryConfig.Command.Dispose()
    End Sub

    ''' <summary>
    ''' The library's syntax from /CodeLib/DB[@name]/Syntax in the configuration, else the
    ''' column default (index 2).
    ''' </summary>
    Private Function DefaultSyntax(ByVal title As String) As String
        Dim node As System.Xml.XmlNode = Nothing
        Try
            node = LibraryConfig.ConfigDocument.SelectSingleNode("/CodeLib/DB[@name=" & LibraryConfig.XPathLiteral(title) & "]/Syntax")
        Catch ex As Exception
        End Try
        If Not node Is Nothing Then Return node.InnerText
        If LibraryConfig.Names.Length > 2 Then Return CStr(LibraryConfig.Names(2))
        Return ""
    End Function

    ''' <summary>
    ''' The open library a node belongs to, found through its library node; Nothing for the tree
    ''' root.
    ''' </summary>
    Private Function LibraryOf(ByVal node As TreeNode) As CodeDocument
        If node Is Nothing OrElse node.Tag Is Nothing Then Return Nothing
        While Not node.Parent Is Nothing AndAlso Not node.Parent.Tag Is Nothing
            node = node.Parent
        End While
        For Each doc As CodeDocument In NodeRegistry
            If doc.collNodeKeys("0") Is node Then Return doc
        Next
        Return Nothing
    End Function

#End Region

#Region " Selected node "

    ''' <summary>
    ''' Shows the selected node: the root shows the main panel, a library node its item list in
    ''' tbRoot, an item its code, notes, pictures, files, web page, dependencies and child items
    ''' in tbContent. Pending edits of the item being left are saved first, and the selection
    ''' goes into the back/forward history.
    ''' </summary>
    Private Sub ToggleExpandCollapseView()
        Dim node As TreeNode = tvCodeItems.SelectedNode
        If node Is Nothing Then Return
        Dim isNewSelection As Boolean = Not node Is _currentNode
        Dim previous As CodeDocument = LibraryOf(_currentNode)
        If isNewSelection AndAlso Not previous Is Nothing AndAlso CInt(_currentNode.Tag) > 0 Then
            Dim prefix As String = LibraryConfig.ConnectionPrefix
            LibraryConfig.ConnectionPrefix = previous.Title
            If rtbNotes.Modified Then SaveNotes(rtbNotes, Nothing)
            If _codeModified Then SaveCodeToDatabase(tacCode, Nothing)
            LibraryConfig.ConnectionPrefix = prefix
        End If
        _currentNode = node
        SelectedNode = node
        lblDescription.Text = node.Text
        sbpTreeNode.Text = node.FullPath
        Me.Text = LibraryConfig.Title & " - " & node.FullPath
        Dim doc As CodeDocument = LibraryOf(node)
        If Not doc Is Nothing Then
            _currentItem = doc
            LibraryConfig.ConnectionPrefix = doc.Title
            If IsDirty Then
                IsDirty = False
            ElseIf isNewSelection Then
                If CurrentIndex < OpenItemsList.Count - 1 Then OpenItemsList.RemoveRange(CurrentIndex + 1, OpenItemsList.Count - CurrentIndex - 1)
                OpenItemsList.Add(doc.Title & "|" & node.Tag.ToString())
                If OpenItemsList.Count > _historyLimit Then OpenItemsList.RemoveAt(0)
                CurrentIndex = OpenItemsList.Count - 1
            End If
        End If

        Dim isItem As Boolean = Not doc Is Nothing AndAlso CInt(node.Tag) > 0
        If doc Is Nothing Then
            ApplyPanelVisibility("panelMain")
        ElseIf Not isItem Then
            tbRoot.SelectedTab = doc.Page
            ApplyPanelVisibility("tbRoot")
        Else
            Dim code As String = ""
            Dim notes As String = ""
            Dim syntax As Integer = -1
            LibraryConfig.Command = New SqlCommand("SELECT Code, Notes, Syntax FROM [Items" & doc.Title & "] WHERE ID = @ID", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@ID", SqlDbType.Int).Value = CInt(node.Tag)
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
            If LibraryConfig.Reader.Read() Then
                code = LibraryConfig.Reader("Code").ToString()
                notes = LibraryConfig.Reader("Notes").ToString()
                syntax = CInt(LibraryConfig.Reader("Syntax"))
            End If
            LibraryConfig.Reader.Close()
            LibraryConfig.Command.Dispose()

            If syntax >= 0 AndAlso syntax < tcbCodeType.Items.Count Then
                tcbCodeType.SelectedIndex = syntax
                tacCode.Document.HighlightingStrategy = ICSharpCode.TextEditor.Document.HighlightingStrategyFactory.CreateHighlightingStrategy(LibraryConfig.Names(syntax))
            End If
            tacCode.Text = code
            tacCode.Document.UndoStack.ClearAll()
            _codeModified = False
            tpCode.Disabled = code.Length = 0
            If notes.StartsWith("{\rtf") Then
                rtbNotes.Rtf = notes
            Else
                rtbNotes.Text = notes
            End If
            rtbNotes.Modified = False
            rtbNotes.ClearUndo()
            tpNotes.Disabled = rtbNotes.Text.Trim().Length = 0

            LoadPictures(0)
            LoadNotes(0)
            FileList.Items.Clear()
            LoadFileList("File")
            LoadDependencyList("")
            ReloadCodeItems()
            tpWeb.Disabled = Not ExportPage()
            ApplyPanelVisibility("tbContent")
            UpdateCodeMenuState()
            UpdateToolBarState()
        End If

        tbContent.Enabled = isItem
        panelRight.Enabled = isItem
        With _mainToolBar
            .Items(1).Enabled = Not doc Is Nothing
            .Items(2).Enabled = Not doc Is Nothing
            .Items(5).Enabled = Not doc Is Nothing AndAlso LibraryConfig.IsEnabled
            .Items(6).Enabled = Not doc Is Nothing AndAlso LibraryConfig.IsEnabled
            .Items(12).Enabled = isItem
            .Items(13).Enabled = isItem AndAlso LibraryConfig.IsEnabled
            .Items(8).Enabled = Not node.PrevVisibleNode Is Nothing
            .Items(9).Enabled = Not node.NextVisibleNode Is Nothing
            .Items(10).Enabled = CurrentIndex > 0
            .Items(11).Enabled = CurrentIndex < OpenItemsList.Count - 1
        End With
        _menuControl.MenuCommands(1).MenuCommands(2).Enabled = isItem AndAlso LibraryConfig.IsEnabled
    End Sub

    ''' <summary>
    ''' Refreshes the child item list (tpChildParent) of the selected node.
    ''' </summary>
    Private Sub ReloadCodeItems()
        lvChildParent.Items.Clear()
        If _currentItem Is Nothing OrElse tvCodeItems.SelectedNode Is Nothing OrElse tvCodeItems.SelectedNode.Tag Is Nothing Then Return
        LibraryConfig.Command = New SqlCommand("SELECT ID, Description, bChild, DateAdded FROM [Items" & _currentItem.Title & "] WHERE ParentID = @ParentID ORDER BY iSort, ID", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.Add("@ParentID", SqlDbType.Int).Value = CInt(tvCodeItems.SelectedNode.Tag)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        lvChildParent.BeginUpdate()
        While LibraryConfig.Reader.Read()
            Dim item As ListViewItem = lvChildParent.Items.Add(LibraryConfig.Reader("Description").ToString())
            item.Tag = CInt(LibraryConfig.Reader("ID"))
            item.ImageIndex = IIf(CBool(LibraryConfig.Reader("bChild")), 5, 2)
            item.SubItems.Add(LibraryConfig.Reader("DateAdded").ToString())
        End While
        lvChildParent.EndUpdate()
        LibraryConfig.Reader.Close()
        LibraryConfig.Command.Dispose()
    End Sub

    ''' <summary>
    ''' Repaints the tree after the item's page was deleted; the item is not shown again, so the
    ''' page fetched anew stays in the browser.
    ''' </summary>
    Private Sub RefreshCodeTree(ByVal sender As Object, ByVal e As System.EventArgs)
        tvCodeItems.Refresh()
    End Sub

    ''' <summary>
    ''' Reloads the Files tab list of the current item from Files&lt;library&gt;.
    ''' </summary>
    Private Sub LoadFileList(ByVal tableKind As String)
        lvFile.Items.Clear()
        If _currentNode Is Nothing OrElse _currentNode.Tag Is Nothing OrElse CInt(_currentNode.Tag) <= 0 Then Return
        LibraryConfig.Command = New SqlCommand("SELECT ID, Description, OrigDateTime, DateAdded, [Size] FROM [" & tableKind & "s" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = @CodeID ORDER BY ID", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.Add("@CodeID", SqlDbType.Int).Value = CInt(_currentNode.Tag)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        lvFile.BeginUpdate()
        While LibraryConfig.Reader.Read()
            Dim size As Integer = 0
            If Not LibraryConfig.Reader("Size") Is DBNull.Value Then size = CInt(LibraryConfig.Reader("Size"))
            AddFileItem(LibraryConfig.Reader("Description").ToString(), CInt(LibraryConfig.Reader("ID")), LibraryConfig.Reader("OrigDateTime").ToString(), LibraryConfig.Reader("DateAdded").ToString(), size)
        End While
        lvFile.EndUpdate()
        LibraryConfig.Reader.Close()
        LibraryConfig.Command.Dispose()
    End Sub

    ''' <summary>
    ''' Reloads the dependency list of an item (the current item when the ID is empty).
    ''' </summary>
    Private Sub LoadDependencyList(ByVal codeId As String)
        lvDependencies.Items.Clear()
        If codeId = "" Then
            If _currentNode Is Nothing OrElse _currentNode.Tag Is Nothing Then Return
            codeId = _currentNode.Tag.ToString()
        End If
        LibraryConfig.Command = New SqlCommand("SELECT d.DepCodeID, i.Description FROM [Depend" & LibraryConfig.ConnectionPrefix & "] d INNER JOIN [Items" & LibraryConfig.ConnectionPrefix & "] i ON i.ID = d.DepCodeID WHERE d.CodeID = @CodeID ORDER BY i.iSort, i.ID", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.Add("@CodeID", SqlDbType.Int).Value = CInt(codeId)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        lvDependencies.BeginUpdate()
        While LibraryConfig.Reader.Read()
            AddDependencyItem(LibraryConfig.Reader("Description").ToString(), CInt(LibraryConfig.Reader("DepCodeID")))
        End While
        lvDependencies.EndUpdate()
        LibraryConfig.Reader.Close()
        LibraryConfig.Command.Dispose()
    End Sub

#End Region

#Region " Copy and move nodes "

    ''' <summary>
    ''' Drops or pastes a node with its subtree under the target node after asking whether to move
    ''' or copy it. Within one library a move keeps the IDs (MoveNodes, then RefreshTree saves the
    ''' order); copies and moves between libraries go through SaveNodes.
    ''' </summary>
    Private Sub CopyNodes(ByVal source As TreeNode, ByVal target As TreeNode)
        If source Is Nothing OrElse target Is Nothing OrElse source.Tag Is Nothing OrElse target.Tag Is Nothing Then Return
        If CInt(source.Tag) <= 0 OrElse Not IsOutsideBranch(source, target) OrElse source.Parent Is target Then Return
        Dim sourceDoc As CodeDocument = LibraryOf(source)
        Dim targetDoc As CodeDocument = LibraryOf(target)
        If sourceDoc Is Nothing OrElse targetDoc Is Nothing Then Return
        Mode = 2
        _moveCopyMenu.TrackPopup(Cursor.Position)
        If Mode = 2 Then Return

        _currentItem = targetDoc
        LibraryConfig.ConnectionPrefix = targetDoc.Title
        tvCodeItems.BeginUpdate()
        Try
            If Mode = 0 AndAlso sourceDoc Is targetDoc Then
                Dim newTag As String = MoveNodes(source, target, True)
                If source.Nodes.Count > 0 Then MoveNodes(source.Nodes(0), CType(targetDoc.collNodeKeys(newTag), TreeNode), False)
                source.Remove()
                RefreshTree()
            Else
                ' The source library is read through a second connection while the copy is
                ' written through the shared one.
                Dim conn As New SqlConnection(LibraryConfig.ServerName)
                conn.Open()
                Dim newTag As String = SaveNodes(source, target, conn, sourceDoc.Title, True)
                If source.Nodes.Count > 0 Then SaveNodes(source.Nodes(0), CType(targetDoc.collNodeKeys(newTag), TreeNode), conn, sourceDoc.Title, False)
                conn.Close()
                If Mode = 0 Then source.Remove()
                RefreshTree()
            End If
            If CInt(target.Tag) > 0 Then
                target.ImageIndex = 2
                target.SelectedImageIndex = 2
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Copy", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            tvCodeItems.EndUpdate()
            _statusReporter.Closer(Me)
        End Try
        target.Expand()
    End Sub

#End Region

#Region " Pictures and files "

    ''' <summary>
    ''' Shows the selected picture large in a ViewerForm, which pages through PictureList.
    ''' </summary>
    Private Sub ShowSelectedPicture(ByVal fitViewPort As Boolean)
        If PictureList.SelectedItems.Count = 0 Then Return
        Dim viewer As New ViewerForm(Path.GetExtension(PictureList.SelectedItems(0).Text).ToLower())
        viewer.lvPic = PictureList
        viewer.ShowDialog()
        viewer.Dispose()
    End Sub

    ''' <summary>
    ''' Shows the clicked picture in the picture pane in the chosen size mode.
    ''' </summary>
    Private Sub PreviewSelectedPicture(ByVal sender As Object, ByVal e As EventArgs)
        If PictureList.SelectedItems.Count = 0 Then Return
        LoadPicture(CInt(PictureList.SelectedItems(0).Tag))
        ApplySizeMode(PictureBox1, False)
    End Sub

    ''' <summary>
    ''' Opens the selected picture in the program registered for its type and, with saveBack set,
    ''' stores the edited file again once that program has closed.
    ''' </summary>
    Private Sub EditAsText(ByVal saveBack As Boolean)
        If PictureList.SelectedItems.Count = 0 Then Return
        Dim picId As Integer = CInt(PictureList.SelectedItems(0).Tag)
        Dim fileName As String = PrepareTempDirectory() & Path.DirectorySeparatorChar & InvalidCharPattern.Replace(PictureList.SelectedItems(0).Text, "_")
        If DownloadFileBlob(fileName, picId, "Pics" & LibraryConfig.ConnectionPrefix) = "" Then Return
        StartProcess(fileName)
        If saveBack AndAlso LibraryConfig.IsEnabled Then
            LibraryConfig.Command = New SqlCommand("UPDATE [Pics" & LibraryConfig.ConnectionPrefix & "] SET [FILE] = @FILE WHERE ID = @ID", LibraryConfig.Connection)
            Dim data() As Byte = File.ReadAllBytes(fileName)
            LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image, data.Length).Value = data
            LibraryConfig.Command.Parameters.Add("@ID", SqlDbType.Int).Value = picId
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
            LoadPictures(0)
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected attachment: a linked disk path with its program, a stored file through
    ''' PreviewItem (archives are listed in FileList).
    ''' </summary>
    Private Sub lvFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If lvFile.SelectedItems.Count = 0 Then Return
        _pendingItem = lvFile.SelectedItems(0)
        If _pendingItem.Text.LastIndexOf(Path.VolumeSeparatorChar) > 0 Then
            Try
                Process.Start(_pendingItem.Text)
            Catch ex As Exception
                MessageBox.Show(ex.Message, _pendingItem.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            PreviewItem(_pendingItem)
        End If
    End Sub

    ''' <summary>
    ''' Delete removes the selected entries from the zip archive stored for _pendingItem and
    ''' writes the archive back.
    ''' </summary>
    Private Sub OnArchiveListKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode <> Keys.Delete OrElse FileList.SelectedItems.Count = 0 OrElse _pendingItem Is Nothing Then Return
        If Not _pendingItem.Text.ToLower().EndsWith(".zip") OrElse Not LibraryConfig.IsEnabled Then Return
        If MessageBox.Show("Are you sure you want to delete " & FileList.SelectedItems.Count & " file(s) from " & _pendingItem.Text & "?", "Confirm Archive Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then Return
        Try
            LibraryConfig.Command = New SqlCommand("SELECT [FILE] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE ID = @ID", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@ID", SqlDbType.Int).Value = CInt(_pendingItem.Tag)
            Dim archive As New MemoryStream()
            Dim data() As Byte = CType(LibraryConfig.Command.ExecuteScalar(), Byte())
            LibraryConfig.Command.Dispose()
            archive.Write(data, 0, data.Length)
            Dim zip As New ZipFile(archive)
            zip.IsStreamOwner = False
            zip.BeginUpdate()
            For Each item As ListViewItem In FileList.SelectedItems
                Dim entryName As String = (item.SubItems(5).Text.TrimEnd("\"c, "/"c) & "/" & item.Text).TrimStart("/"c).Replace("\"c, "/"c)
                Dim entry As ZipEntry = zip.GetEntry(entryName)
                If Not entry Is Nothing Then zip.Delete(entry)
            Next
            zip.CommitUpdate()
            zip.Close()
            data = archive.ToArray()
            LibraryConfig.Command = New SqlCommand("UPDATE [Files" & LibraryConfig.ConnectionPrefix & "] SET [FILE] = @FILE, [Size] = @Size WHERE ID = @ID", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image, data.Length).Value = data
            LibraryConfig.Command.Parameters.Add("@Size", SqlDbType.Int).Value = data.Length
            LibraryConfig.Command.Parameters.Add("@ID", SqlDbType.Int).Value = CInt(_pendingItem.Tag)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
            _pendingItem.SubItems(3).Text = FormatNumber(data.Length, 0).ToString()
            PreviewItem(_pendingItem)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region " Web page "

    ''' <summary>
    ''' Saves the page chosen in the save-mode popup; _webSaveMode (set by WebSaveModeClick) tells
    ''' ProcessDocumentLinks whether to fetch the page's resources.
    ''' </summary>
    Private Sub ApplySaveMode(ByVal sender As System.Object, ByVal e As System.EventArgs)
        For Each command As Crownwood.Magic.Menus.MenuCommand In New Crownwood.Magic.Menus.MenuCommand() {_webSaveModeMenu.MenuCommands(0), _webSaveModeMenu.MenuCommands(1)}
            command.Checked = CInt(command.Tag) = _webSaveMode
        Next
        SavePage(sender, e)
    End Sub

    ''' <summary>
    ''' Stores the page shown in the browser as the current item's web page: the page is written
    ''' as .htm (PrepareDocumentForSave), packed into the item's .mht (SavePageAsMhtml) and saved
    ''' in Web&lt;library&gt; with its source address and text.
    ''' </summary>
    Private Sub SavePage(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _currentNode Is Nothing OrElse _currentNode.Tag Is Nothing OrElse CInt(_currentNode.Tag) <= 0 OrElse Not LibraryConfig.IsEnabled Then Return
        If _currentUrl Is Nothing OrElse _currentUrl.Trim() = "" Then Return
        Me.Cursor = Cursors.WaitCursor
        Dim source As String = _currentUrl
        _filePath = BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & _currentNode.Tag.ToString() _
                    & "-" & InvalidCharPattern.Replace(lblDescription.Text, "_") & ".mht"
        If source = _filePath Then
            ' A stored page (shown from its .mht) keeps the address it was saved from.
            LibraryConfig.Command = New SqlCommand("SELECT [Description] FROM [Web" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = @CodeID", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@CodeID", SqlDbType.Int).Value = CInt(_currentNode.Tag)
            source = Convert.ToString(LibraryConfig.Command.ExecuteScalar())
            LibraryConfig.Command.Dispose()
        End If
        Dim htmlFile As String
        If source.StartsWith("about:blank|") Then
            ' A new page: "about:blank|title|charset".
            Dim parts() As String = source.Split("|"c)
            htmlFile = Path.ChangeExtension(_filePath, ".htm")
            _attachments = New ArrayList
            File.WriteAllText(htmlFile, "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=" & parts(2) & """><title>" & System.Web.HttpUtility.HtmlEncode(parts(1)) & "</title></head><body></body></html>", Encoding.GetEncoding(parts(2)))
            source = "about:blank"
        Else
            htmlFile = PrepareDocumentForSave()
        End If
        Dim textBody As String = ""
        If htmlFile <> "" Then textBody = SavePageAsMhtml("file://" & Path.GetFullPath(htmlFile))
        If textBody Is Nothing Then textBody = ""
        If File.Exists(_filePath) Then
            LibraryConfig.Command = New SqlCommand("DELETE FROM [Web" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = @CodeID", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@CodeID", SqlDbType.Int).Value = CInt(_currentNode.Tag)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
            LibraryConfig.Command = New SqlCommand("INSERT INTO [Web" & LibraryConfig.ConnectionPrefix & "] (CodeID, [FILE], TextBody) VALUES (@CodeID, @FILE, @TextBody)", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@CodeID", SqlDbType.Int).Value = CInt(_currentNode.Tag)
            LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image).Value = File.ReadAllBytes(_filePath)
            LibraryConfig.Command.Parameters.Add("@TextBody", SqlDbType.NText).Value = IIf(textBody = "", DBNull.Value, textBody)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
            LibraryConfig.Command = New SqlCommand("UPDATE [Web" & LibraryConfig.ConnectionPrefix & "] SET [Description] = @Description WHERE CodeID = @CodeID", LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.Add("@Description", SqlDbType.NVarChar, 255).Value = source
            LibraryConfig.Command.Parameters.Add("@CodeID", SqlDbType.Int).Value = CInt(_currentNode.Tag)
            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()
            tpWeb.Disabled = False
            _currentUrl = _filePath
            SetToolBarState(True)
        End If
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The web tab's edit mode (toolbar item 10, checked while editing): the page's HTML opens in
    ''' WebEditorForm, and OK shows the edited HTML and saves it as the item's page.
    ''' </summary>
    Private Sub EditPageSource(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim editor As New WebEditorForm
        editor.tacCode.Text = AxWebBrowser1.webBrowser.Html
        _webToolBar.Items(10).Checked = True
        If editor.ShowDialog(Me) = DialogResult.OK Then
            AxWebBrowser1.webBrowser.Html = editor.tacCode.Text
            SavePage(Me, Nothing)
        End If
        _webToolBar.Items(10).Checked = False
        editor.Dispose()
    End Sub

    ''' <summary>
    ''' Points the resources a page refers to (src, href of style sheets, background) at local
    ''' copies through LocalizeResource and collects them as attachments for the .mht. With
    ''' _webSaveMode 0 (HTML only) the links are left as they are.
    ''' </summary>
    Private Function ProcessDocumentLinks(ByVal document As CodeLib.Html.IHTMLDocument2, ByVal html As StringBuilder, ByVal isTopLevel As Boolean) As String
        If _webSaveMode <> 0 Then
            Dim links As New ArrayList
            Dim pattern As New Regex("(?:src|background|<link[^>]*href)\s*=\s*[""']?([^""'\s>]+)", RegexOptions.IgnoreCase)
            For Each found As Match In pattern.Matches(html.ToString())
                Dim url As String = System.Web.HttpUtility.HtmlDecode(found.Groups(1).Value)
                If Not links.Contains(url) AndAlso Not url.StartsWith("javascript:") AndAlso Not url.StartsWith("data:") Then links.Add(url)
            Next
            For Each url As String In links
                ' A saved frame is already a local file; it goes into the .mht as it is.
                Dim localPath As String = url
                If Not (Path.IsPathRooted(url) AndAlso File.Exists(url)) Then localPath = LocalizeResource(url, html, document.url)
                If Not localPath Is Nothing AndAlso File.Exists(localPath) AndAlso Not _attachments.Contains(localPath) Then _attachments.Add(localPath)
            Next
        End If
        Return html.ToString()
    End Function

    ''' <summary>
    ''' The code of the current item as HTML for the page export.
    ''' </summary>
    Private Function GetCodeHtml() As String
        Return "<pre>" & System.Web.HttpUtility.HtmlEncode(tacCode.Document.TextContent) & "</pre>"
    End Function

#End Region

End Class
