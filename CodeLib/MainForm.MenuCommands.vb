' Menu and toolbar handlers for the main form: connecting to a server, opening and closing
' libraries and items, property dialogs, backups, docked panels, full-screen mode, external
' programs and a back-navigation history. Most of them share form state: NodeRegistry holds the
' loaded CodeDocument objects, _currentItem and LibraryConfig.ConnectionPrefix mark the active
' one, and LibraryConfig's shared Command and Reader carry database queries. The per-library menu
' entries are rebuilt by clearing and then repopulating them, and each entry routes back to
' SelectDatabaseFromMenu to switch the active library. The panel handlers and the menu check
' handlers read the same docking contents, and the full-screen toggle and its check handler both
' go through the FullScreen property.
Imports System.Data.SqlClient
Imports ICSharpCode.TextEditor
Imports Crownwood.Magic.Docking
Imports Crownwood.Magic.Menus
Imports UtilityLibrary.CommandBars
Imports UtilityLibrary.WinControls

Partial Public Class MainForm
    Inherits Form

    Private Sub ConnectClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Runs on OK only. CloseDocument is called once for each document registered when the
        ' dialog closed, and a failing close is swallowed so the remaining closes still run. Only
        ' then are the server name, UI and code tables switched over.
        Dim dlgNewProj As ConnectionProfilesForm
        Dim intCount, I As Integer
        dlgNewProj = New ConnectionProfilesForm()
        If dlgNewProj.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The bound is read once, so the loop runs the original count of times whatever
            ' CloseDocument does to the registry while it runs.
            intCount = NodeRegistry.Count
            For I = 0 To intCount - 1
                ' Load Application Options
                Try
                    CloseDocument(False, "", True)
                Catch ex As Exception
                End Try
            Next
            UpdateUserAccess()
            LibraryConfig.ServerName = dlgNewProj.connString
            ResetUI()
            LoadCodeTables()
        End If
        ' Disposed whichever button closed the dialog.
        dlgNewProj.Dispose()
    End Sub

    ''' <summary>
    ''' The dialog's result is not checked; whatever RetVal holds is opened. An empty RetVal opens
    ''' nothing, and a RetMode other than the two handled modes opens nothing either.
    ''' </summary>
    Private Sub PickAndOpenItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlgOpenProj As ItemPickerDialog
        dlgOpenProj = New ItemPickerDialog()
        dlgOpenProj.ListView1.SmallImageList = imageList2
        dlgOpenProj.Icon = Me.Icon
        dlgOpenProj.ShowDialog()
        For I As Integer = 0 To dlgOpenProj.RetVal.Count - 1
            If dlgOpenProj.RetMode = ItemPickerDialog.PickerResult.OpenItem Then
                OpenMRUFile(dlgOpenProj.RetVal(I).ToString)
            ElseIf dlgOpenProj.RetMode = ItemPickerDialog.PickerResult.OpenDatabase Then
                OpenDatabase(dlgOpenProj.RetVal(I).ToString, True)
            End If
        Next I
        dlgOpenProj.Dispose()
    End Sub

    ''' <summary>
    ''' Also raised by the tbRoot close button. It passes True as the first argument, where
    ''' ConnectClick passes False.
    ''' </summary>
    Private Sub CloseLibraryClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRoot.ClosePressed
        CloseDocument(True, "", True)
    End Sub

    Private Sub ReloadLibraryClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reopens the active library by handing its connection prefix to OpenDatabase as the name.
        OpenDatabase(LibraryConfig.ConnectionPrefix, True)
    End Sub

    ''' <summary>
    ''' When the selected node has no image of its own (ImageIndex -1), the tree view's default
    ''' ImageIndex picks the picture instead.
    ''' </summary>
    Private Sub ShowDatabasePropertiesClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim lngDBSize As Long
        Dim I As Integer
        Dim dlgProperties As DatabasePropertiesDialog
        dlgProperties = New DatabasePropertiesDialog()
        With (dlgProperties)
            ' Show selected item properties
            If SelectedNode.ImageIndex = -1 Then
                .PictureBox2.Image = Me.imageList2.Images(tvCodeItems.ImageIndex)
            Else
                .PictureBox2.Image = imageList2.Images(SelectedNode.ImageIndex)
            End If
            ' Show application properties
            .Text = LibraryConfig.ConnectionPrefix & " Properties"
            .txtName.ReadOnly = True
            .txtName.Text = tvCodeItems.SelectedNode.Text
            ' Get project item count and value
            For Each obj As CodeDocument In NodeRegistry
                ' Each document contributes collNodeKeys.Count - 1 items to both its row and the
                ' total. For example, documents with 5 and 3 keys show 4 and 2 and a total of 6.
                Dim lvwItem As New ListViewItem(obj.Title)
                ' Update project item count
                I += obj.collNodeKeys.Count - 1
                lvwItem.SubItems.Add((obj.collNodeKeys.Count - 1).ToString)
                .ListView1.Items.Add(lvwItem)
            Next
            .lblTotalCount.Text = I
            ' lngDBSize is never assigned, so this first shows "0 bytes". The db_size value
            ' replaces it when sp_helpdb returns a row.
            .lblSize.Text = FormatNumber(lngDBSize, 0).ToString & " bytes (" & FormatFileSize(lngDBSize) & ")"
            ' Get database size
            LibraryConfig.Command = New SqlCommand("sp_helpdb", LibraryConfig.Connection)
            LibraryConfig.Command.CommandType = CommandType.StoredProcedure
            ' Create and return a parameter object
            LibraryConfig.Command.Parameters.Add(New SqlParameter("@dbname", SqlDbType.VarChar))
            LibraryConfig.Command.Parameters("@dbname").Value = "CodeLib"
            Try
                LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleRow)
            Catch ex As Exception
                ' Clearing Reader on failure lets the checks below skip reading and closing, and
                ' the dialog still opens with the placeholder values.
                LibraryConfig.Reader = Nothing
                MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            If LibraryConfig.Reader IsNot Nothing AndAlso LibraryConfig.Reader.Read Then
                .lblSize.Text = LibraryConfig.Reader("db_size").ToString.Trim
                .lblOwner.Text = LibraryConfig.Reader("owner").ToString.Trim
                .lblDate.Text = LibraryConfig.Reader("created").ToString.Trim
            End If
            If LibraryConfig.Reader IsNot Nothing Then
                ' The reader is closed before the modal dialog opens, so the shared connection is
                ' not left with an open reader while the dialog is up.
                LibraryConfig.Reader.Close()
            End If
            .ShowDialog()
            .Dispose()
        End With
    End Sub

    Private Sub EditItemPropertiesClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlgRename As FilePropertiesForm
        Dim tvne As NodeLabelEditEventArgs
        Dim lngPictureBoxImage As Integer
        dlgRename = New FilePropertiesForm()
        ' The node's Tag, converted to an integer, picks the dialog type. 0 is a category with a
        ' read-only name. Any other value gives ItemFolder when the node has no child nodes and
        ' Item when it has some.
        lngPictureBoxImage = CInt(_currentNode.Tag)
        With (dlgRename)
            Select Case lngPictureBoxImage
                Case 0
                    .Type = FilePropertiesForm.FileType.Category
                    ' A library's name is its tables' suffix: shown, not renamed here.
                    .txtName.ReadOnly = True
                Case Else
                    If _currentNode.LastNode Is Nothing Then
                        .Type = FilePropertiesForm.FileType.ItemFolder
                    Else
                        .Type = FilePropertiesForm.FileType.Item
                    End If
            End Select
            .customIcon = True
            .Text = LibraryConfig.ConnectionPrefix & " Properties"
            .txtName.Text = tvCodeItems.SelectedNode.Text
            .tnNew = tvCodeItems.SelectedNode
            If SelectedNode.ImageIndex = -1 Then
                .PictureBox2.Image = Me.imageList2.Images(tvCodeItems.ImageIndex)
            Else
                .PictureBox2.Image = (Me.imageList2.Images(SelectedNode.ImageIndex))
            End If
        End With
        Select Case dlgRename.ShowDialog()
            Case Windows.Forms.DialogResult.OK
                ' The rename runs only on OK and only when the trimmed name differs. A synthetic
                ' NodeLabelEditEventArgs lets ApplyNodeLabel act as if the label had been edited
                ' in place.
                If dlgRename.txtName.Text.Trim <> SelectedNode.Text Then
                    tvne = New NodeLabelEditEventArgs(SelectedNode)
                    ApplyNodeLabel(False, dlgRename.txtName.Text.Trim, tvne)
                End If

        End Select
        dlgRename.Dispose()
    End Sub

    Private Sub NewLibraryClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Toolbar button 3 stays checked while the dialog is open and is unchecked afterwards. An
        ' empty dbName, as when nothing was created, opens nothing.
        Dim tbbSelect As ToolBarItem = _mainToolBar.Items(3)
        tbbSelect.Checked = True
        Dim dlgSelect As New NewTableForm()
        dlgSelect.ShowDialog()
        If dlgSelect.dbName <> "" Then
            OpenDatabase(dlgSelect.dbName, True)
        End If
        dlgSelect.Dispose()
        _mainToolBar.Items(3).Checked = False
    End Sub

    ''' <summary>
    ''' Blocks the calling thread until the started process exits. Any failure, including a missing
    ''' file, shows one generic message naming the file.
    ''' </summary>
    Public Sub StartProcess(ByVal fileName As String)
        Try
            Dim proc As New System.Diagnostics.Process()
            proc.StartInfo.FileName = fileName
            proc.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            proc.Start()
            proc.WaitForExit()
            proc.Close()
        Catch ex As Exception
            MessageBox.Show("Could not start process " & fileName, "Error")
        End Try
    End Sub

    Private Sub BackupAllClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A wait indicator is shown while every registered document is saved, then closed.
        _statusReporter.ShowWait("Backup...")
        ' Every registered document is saved with False as the second argument, while
        ' BackupLibraryClick saves only the current one with True.
        For Each objNE As CodeDocument In NodeRegistry
            SaveDoc(objNE.Title, False)
        Next objNE
        _statusReporter.Closer()
    End Sub

    Private Sub BackupLibraryClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SaveDoc(_currentItem.Title, True)
    End Sub

    Private Sub ExitClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Close()
    End Sub

#Region "Show Docking Manager"

    ''' <summary>
    ''' The View menu is top-level entry 2, and its sub-entries 0 to 3 map to the tree, picture,
    ''' search and bookmarks panels. A panel is shown only when its entry is unchecked, and it is
    ''' brought to the front either way.
    ''' </summary>
    Private Sub ToggleTreeViewClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menuItem As MenuCommand
        menuItem = _menuControl.MenuCommands(2)
        If menuItem.MenuCommands(0).Checked = False Then
            DockManager.ShowContent(_codeItemsContent)
        End If
        _codeItemsContent.BringToFront()
    End Sub

    Private Sub TogglePictureClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menuItem As MenuCommand
        menuItem = _menuControl.MenuCommands(2).MenuCommands(1)
        If menuItem.Checked = False Then
            DockManager.ShowContent(_pictureContent)
        End If
        _pictureContent.BringToFront()
    End Sub

    Private Sub ToggleSearchClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _menuControl.MenuCommands(2).MenuCommands(2).Checked = False Then
            DockManager.ShowContent(_searchContent)
        End If
        _searchContent.BringToFront()
    End Sub

    Private Sub ToggleBookmarkClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menuItem As MenuCommand
        menuItem = _menuControl.MenuCommands(2).MenuCommands(3)
        If menuItem.Checked = False Then
            DockManager.ShowContent(_bookmarksPanel)
        End If
        _bookmarksPanel.BringToFront()
    End Sub

#End Region

#Region "Mark Menu Items as checked or not"

    ''' <summary>
    ''' The entry's check mark mirrors the panel's Visible state. The sender must be a MenuCommand,
    ''' or DirectCast throws.
    ''' </summary>
    Private Sub UpdateTreeMenuChecked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuCsrCodeItems As MenuCommand = DirectCast(sender, MenuCommand)
        mnuCsrCodeItems.Checked = _codeItemsContent.Visible
    End Sub

    Private Sub UpdatePictureMenuChecked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuCsrPicture As MenuCommand = DirectCast(sender, MenuCommand)
        mnuCsrPicture.Checked = _pictureContent.Visible
    End Sub

    Private Sub UpdateSearchMenuChecked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuCsrSearch As MenuCommand = DirectCast(sender, MenuCommand)
        mnuCsrSearch.Checked = _searchContent.Visible
    End Sub

    Private Sub UpdateBookmarkMenuChecked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuCsrBookmark As MenuCommand = DirectCast(sender, MenuCommand)
        mnuCsrBookmark.Checked = _bookmarksPanel.Visible
    End Sub

    Private Sub UpdateFullScreenMenuChecked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mnuCsrViewFullscreen As MenuCommand = DirectCast(sender, MenuCommand)
        mnuCsrViewFullscreen.Checked = Me.FullScreen
    End Sub

#End Region

    ''' <summary>
    ''' Flips FullScreen, wrapped in the same SetRedraw pair that the property setter also uses.
    ''' </summary>
    Private Sub ToggleFullScreenClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Flicker control
        SetRedraw(True)
        If Me.FullScreen = True Then
            Me.FullScreen = False
        Else
            Me.FullScreen = True
        End If
        ' Flicker control
        SetRedraw(False)
    End Sub

#Region "Show Fullscreen"

    ''' <summary>
    ''' Backed by _fullScreenEnabled, which the getter returns as it stands.
    ''' </summary>
    Public Property FullScreen() As Boolean
        Get
            Return _fullScreenEnabled
        End Get
        Set(ByVal Value As Boolean)
            ' Flicker control
            SetRedraw(True)
            _fullScreenEnabled = Value
            If _fullScreenEnabled Then
                ' Hide ReBar control
                _reBar.Visible = False
                Me.FormBorderStyle = (System.Windows.Forms.FormBorderStyle.None)
                ' A window that is already maximized is set to Normal first. Setting Maximized
                ' again would be no change, so this forces the borderless window to maximize
                ' afresh.
                If Me.WindowState = FormWindowState.Maximized Then
                    Me.WindowState = FormWindowState.Normal
                End If
                Me.WindowState = FormWindowState.Maximized
                Me.TopMost = True
            Else
                ' Show ReBar
                _reBar.Visible = True
                Me.FormBorderStyle = (System.Windows.Forms.FormBorderStyle.Sizable)
                ' Leaving full screen calls LoadLayout(False) rather than setting WindowState
                ' here, and TopMost is cleared.
                Me.LoadLayout(False)
                TopMost = False
            End If
            ' Flicker control
            SetRedraw(False)
        End Set
    End Property

#End Region

    Private Sub EditorSettingsClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim settingsForm As FontConverter
        ' Toolbar button 15 stays checked while the dialog is open, and its bitmap supplies the
        ' dialog icon through an HICON.
        Dim tbbSettings As ToolBarItem = Me._mainToolBar.Items(15)
        tbbSettings.Checked = True
        settingsForm = New FontConverter()
        With (settingsForm)
            .Icon = System.Drawing.Icon.FromHandle(CType(_mainToolBar.Items(15).Image, Bitmap).GetHicon())
            .Mode = FontConverter.IconPickerMode.Alphabetical
            .Sender = Me
            .ShowDialog()
            .Dispose()
        End With
        ' Editor settings are applied to tacCode however the dialog was closed.
        ApplyEditorSettings(tacCode)
        _mainToolBar.Items(15).Checked = False
    End Sub

    Private Sub ShowUsersClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim general As UserManagerForm = New UserManagerForm()
        general.ShowDialog()
        general.Dispose()
    End Sub

    Private Sub ChangePasswordClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim user As ChangePasswordForm = New ChangePasswordForm()
        ' The label is filled from LibraryConfig.LastError.
        user.lblUser.Text = LibraryConfig.LastError
        user.ShowDialog()
        user.Dispose()
    End Sub

    Private Sub ToggleSysTrayClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' When the tray icon is hidden, the form is hidden and the icon shown. Otherwise only the
        ' icon is hidden; the form is not shown again here. Either way, SaveWindowLayout(False)
        ' follows.
        If Not niSysTray.Visible Then
            Me.Hide()
            niSysTray.Visible = True
        Else
            niSysTray.Visible = False
        End If
        SaveWindowLayout(False)
    End Sub

    ''' <summary>
    ''' Shared handler for user tool entries. The Tag must read "file|arguments|workdir". For
    ''' example, "tool.exe|-v|C:\work" starts tool.exe with -v in C:\work, without waiting. A Tag
    ''' with fewer than three parts throws IndexOutOfRangeException, which is shown as an error.
    ''' </summary>
    Public Shared Sub RunMenuCommandClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim proc As System.Diagnostics.Process
        Dim arrCmdLine() As String
        Try
            Dim item As MenuCommand = DirectCast(sender, MenuCommand)
            arrCmdLine = CType(item.Tag, String).Split(New Char() {"|"c})
            proc = New System.Diagnostics.Process()
            proc.StartInfo.FileName = arrCmdLine(0)
            proc.StartInfo.Arguments = arrCmdLine(1)
            proc.StartInfo.WorkingDirectory = arrCmdLine(2)
            proc.Start()
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' With no documents loaded, nothing is added, not even the separator. The entry whose title
    ''' matches the active prefix is checked.
    ''' </summary>
    Protected Sub PopulateDatabaseMenu(ByVal menuItem As MenuCommand)
        ' Add one menu entry per loaded item
        If NodeRegistry.Count > 0 Then
            Dim numberedMenu As MenuCommand
            menuItem.MenuCommands.Add(New MenuCommand("-"))
            For Each objNewProject As CodeDocument In NodeRegistry
                numberedMenu = New MenuCommand(objNewProject.Title)
                If objNewProject.Title = LibraryConfig.ConnectionPrefix Then
                    numberedMenu.Checked = True
                End If
                AddHandler numberedMenu.Click, New System.EventHandler(AddressOf SelectDatabaseFromMenu)
                menuItem.MenuCommands.Add(numberedMenu)
            Next
        End If
    End Sub

    Protected Sub ClearDatabaseMenu(ByVal menuItem As MenuCommand)
        Dim count As Integer = menuItem.MenuCommands.Count
        If count > 2 Then
            For I As Integer = 3 To count
                menuItem.MenuCommands.RemoveAt(2)
            Next
        End If
    End Sub

    Protected Sub SelectDatabaseFromMenu(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim item As MenuCommand = DirectCast(sender, MenuCommand)
        Dim menuTitle As String = item.Text
        ' Set currently active item
        Try
            ' The menu text is used as the registry key. The root node is stored under key "0".
            ' Any failure is silently ignored, so a failure after this line leaves _currentItem
            ' changed but the prefix or selection not.
            _currentItem = DirectCast(NodeRegistry(menuTitle), CodeDocument)
            LibraryConfig.ConnectionPrefix = _currentItem.Title
            tvCodeItems.SelectedNode = _currentItem.collNodeKeys(CStr(0))
        Catch ex As Exception
        End Try

    End Sub

    Private Sub GoBackClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Navigation is skipped entirely while LibraryConfig.IsLoaded is true.
        If LibraryConfig.IsLoaded Then
            Return
        End If
        If CurrentIndex > 0 Then
            CurrentIndex -= 1
            IsDirty = True
            Try
                ' History entries read "title|nodeKey". For example, "Snippets|42" makes Snippets
                ' active and selects its node with key "42". The -1 limit on the Split below means
                ' no limit.
                LibraryConfig.ConnectionPrefix = Split(OpenItemsList(CurrentIndex).ToString, "|")(0)
                If LibraryConfig.ConnectionPrefix <> _currentItem.Title Then
                    _currentItem = DirectCast(NodeRegistry(Split(OpenItemsList(CurrentIndex).ToString, "|")(0)), CodeDocument)
                End If
                tvCodeItems.SelectedNode = _currentItem.collNodeKeys(Split(OpenItemsList(CurrentIndex).ToString, "|", -1)(1))
            Catch ex As Exception
                ' On failure the prefix goes back to the active document, the bad entry is removed
                ' and the index is stepped forward again. For example, going from 3 to 2 and
                ' failing removes entry 2 and sets CurrentIndex back to 3.
                LibraryConfig.ConnectionPrefix = _currentItem.Title
                OpenItemsList.RemoveAt(CurrentIndex)
                CurrentIndex += 1
            End Try
        End If
    End Sub

End Class
