' Handles the main form's back/forward history, tree navigation, help and options dialogs, and the
' attached-file list. History entries in OpenItemsList are "title|nodekey" strings, and
' CurrentIndex points at the current one. Each list entry in lvFile maps to a row of a table named
' "Files" plus LibraryConfig.ConnectionPrefix, with the row ID kept in the item's Tag. Every
' change to that table runs on the shared LibraryConfig.Command, then clears FileList, then calls
' LoadFileList("File") to rebuild it. Several handlers do nothing while LibraryConfig.IsLoaded is
' True.
Imports System.IO
Imports System.Data.SqlClient
Imports UtilityLibrary.WinControls
Imports UtilityLibrary.CommandBars

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region "Fields and Properties"

#End Region

    ''' <summary>
    ''' Steps one entry forward in the history. Part 0 of the entry picks the document from
    ''' NodeRegistry and part 1 picks its tree node through collNodeKeys. Example: with 3 entries
    ''' and CurrentIndex 1, it moves to 2; at index 2 the bound check stops it.
    ''' </summary>
    Private Sub GoForwardClick(ByVal sender As Object, ByVal e As EventArgs)
        If LibraryConfig.IsLoaded Then Return
        Dim curIndex As Integer = CurrentIndex
        Dim max As Integer = OpenItemsList.Count
        If curIndex < max - 1 Then
            CurrentIndex += 1
            IsDirty = True
            Try
                LibraryConfig.ConnectionPrefix = Split(OpenItemsList(CurrentIndex).ToString, "|")(0)
                ' The registry lookup is skipped when the entry belongs to the document already
                ' open, so _currentItem is reused.
                If LibraryConfig.ConnectionPrefix <> _currentItem.Title Then
                    _currentItem = CType(NodeRegistry(Split(OpenItemsList(CurrentIndex).ToString, "|")(0)), CodeDocument)
                End If
                tvCodeItems.SelectedNode = CType(_currentItem.collNodeKeys(Split(OpenItemsList(CurrentIndex).ToString, "|")(1)), TreeNode)
            Catch ex As Exception
                ' Any failure here, such as a missing key or a failed cast, restores the prefix to
                ' the open document's title. It then drops the unusable entry and steps the index
                ' back, so the history again points at the entry that was current.
                LibraryConfig.ConnectionPrefix = _currentItem.Title
                OpenItemsList.RemoveAt(CurrentIndex)
                CurrentIndex -= 1
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Walks cNode and every sibling after it, recursing into the first child of any node that has
    ''' children. pNode is assigned only at leaves, so it ends as the last leaf reached in
    ''' depth-first order. Example: siblings A (children A1, A2) and leaf B give A1, then A2, then
    ''' B, so pNode = B. Children are visited whether or not their parent is expanded.
    ''' </summary>
    Public Sub FindNextNode(ByVal cNode As TreeNode, ByRef pNode As TreeNode)
        While Not cNode Is Nothing
            If Not cNode.Nodes Is Nothing AndAlso cNode.Nodes.Count > 0 Then
                FindNextNode(cNode.Nodes(0), pNode)
            Else
                pNode = cNode
            End If
            cNode = cNode.NextNode
        End While
    End Sub
    ''' <summary>
    ''' Moves the selection up one visible node. It requires a selected node that has a Tag and a
    ''' previous visible node.
    ''' </summary>
    Private Sub SelectPreviousNode(ByVal sender As Object, ByVal e As EventArgs)
        Dim lastNode As TreeNode = Nothing
        If LibraryConfig.IsLoaded Then Return
        If Not tvCodeItems.SelectedNode Is Nothing AndAlso Not tvCodeItems.SelectedNode.PrevVisibleNode Is Nothing AndAlso Not tvCodeItems.SelectedNode.Tag Is Nothing Then
            _mainToolBar.Items(8).Enabled = False
            ' A collapsed parent above the selection is expanded first. The node then selected is
            ' the one FindNextNode yields from that parent, whose walk also covers the siblings
            ' that follow it.
            If Not tvCodeItems.SelectedNode.PrevVisibleNode.Nodes Is Nothing AndAlso tvCodeItems.SelectedNode.PrevVisibleNode.Nodes.Count > 0 Then
                If Not tvCodeItems.SelectedNode.PrevVisibleNode.IsExpanded Then
                    Dim pNode As TreeNode = tvCodeItems.SelectedNode.PrevVisibleNode
                    pNode.Expand()
                    FindNextNode(tvCodeItems.SelectedNode.PrevVisibleNode, lastNode)
                    tvCodeItems.SelectedNode = lastNode
                    Return
                End If
            End If
            tvCodeItems.SelectedNode = tvCodeItems.SelectedNode.PrevVisibleNode
        End If
    End Sub
    ''' <summary>
    ''' Moves the selection down one visible node. A collapsed selected node is expanded first, so
    ''' when it has children the next visible node is its first child.
    ''' </summary>
    Private Sub SelectNextNode(ByVal sender As Object, ByVal e As EventArgs)
        If LibraryConfig.IsLoaded Then Return
        If Not tvCodeItems.SelectedNode Is Nothing Then
            With _mainToolBar
                .Items(9).Enabled = False
                If Not tvCodeItems.SelectedNode.Nodes Is Nothing Then
                    If Not tvCodeItems.SelectedNode.IsExpanded Then
                        tvCodeItems.SelectedNode.Expand()
                    End If
                End If
                ' At the last visible node the selection stays where it is.
                If tvCodeItems.SelectedNode.NextVisibleNode Is Nothing Then Return
                tvCodeItems.SelectedNode = tvCodeItems.SelectedNode.NextVisibleNode
            End With
        End If
    End Sub
    ''' <summary>
    ''' Copies the Enabled state of toolbar item 10 onto the menu command that raised the event. The
    ''' cast throws if the sender is any other type.
    ''' </summary>
    Private Sub UpdateBackEnabled(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mi As Crownwood.Magic.Menus.MenuCommand = CType(sender, Crownwood.Magic.Menus.MenuCommand)
        mi.Enabled = _mainToolBar.Items(10).Enabled
    End Sub
    ''' <summary>
    ''' Copies the Enabled state of toolbar item 11 onto the menu command that raised the event.
    ''' </summary>
    Private Sub UpdateForwardEnabled(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim mi As Crownwood.Magic.Menus.MenuCommand = CType(sender, Crownwood.Magic.Menus.MenuCommand)
        mi.Enabled = _mainToolBar.Items(11).Enabled
    End Sub
    Private Sub ShowAboutForm(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim tView As New AboutForm
        With tView
            ' Uses the caption text before the first "-", so "CodeLib - Item" becomes "CodeLib".
            .Text = Me.Text.Split("-"c)(0).Trim()
            .Icon = Me.Icon
        End With
        tView.Show()
    End Sub
    ''' <summary>
    ''' Looks for CodeLib.chm in the startup folder. If the file is missing, it shows UpdateHelpForm
    ''' modally and checks again, and opens help only if the file exists after that.
    ''' </summary>
    Private Sub ShowHelpFile(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim filePath As String = Application.StartupPath & "\CodeLib.chm"
        If File.Exists(filePath) Then
            Help.ShowHelp(Me, filePath)
        Else
            Dim helpForm As New UpdateHelpForm
            With helpForm
                .Text = Me.Text.Split("-"c)(0).Trim()
                .Icon = Me.Icon
            End With
            helpForm.ShowDialog()
            helpForm.Dispose()
            If File.Exists(filePath) Then
                Help.ShowHelp(Me, filePath)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Bound to miSysAbout.Click. It opens OptionsDialog modally and disposes it once the dialog
    ''' closes.
    ''' </summary>
    Private Sub ShowOptionsDialog(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles miSysAbout.Click
        Dim osDialog As New OptionsDialog
        osDialog.ShowDialog()
        osDialog.Dispose()
    End Sub
    ''' <summary>
    ''' On a right click over an item, commands 1 and 2 follow LibraryConfig.IsEnabled, command 4 is
    ''' enabled only for entries that are not existing directories, and command 5 is always enabled.
    ''' Over empty space all four are disabled; commands 0 and 3 are never touched. The item is
    ''' found in lvFile, but the popup point is converted through the sender.
    ''' </summary>
    Private Sub ShowFileContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            With CType(sender, ListView)
                Dim lvItem As ListViewItem
                lvItem = lvFile.GetItemAt(e.X, e.Y)
                If Not lvItem Is Nothing Then
                    FileContextMenu.MenuCommands(1).Enabled = LibraryConfig.IsEnabled
                    FileContextMenu.MenuCommands(2).Enabled = LibraryConfig.IsEnabled
                    FileContextMenu.MenuCommands(4).Enabled = Not Directory.Exists(lvItem.Text)
                    FileContextMenu.MenuCommands(5).Enabled = True
                Else
                    FileContextMenu.MenuCommands(1).Enabled = False
                    FileContextMenu.MenuCommands(2).Enabled = False
                    FileContextMenu.MenuCommands(4).Enabled = False
                    FileContextMenu.MenuCommands(5).Enabled = False
                End If
                FileContextMenu.TrackPopup(.PointToScreen(New Point(e.X, e.Y)))
            End With
        End If
    End Sub
#Region "File List Item *** EVENTS ***"
    ''' <summary>
    ''' Checks each entry that looks like a path (a volume separator after position 0, as in
    ''' "C:\x"). When neither a file nor a directory exists there, it asks whether to remove the
    ''' entry. Answering Yes deletes the row with the ID from Tag, removes the item and reloads the
    ''' list.
    ''' </summary>
    Private Sub RemoveMissingFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fileItems As ListView.ListViewItemCollection = lvFile.Items
        Dim lastCount As Integer = fileItems.Count - 1
        Dim count As Integer
        Dim resultR As DialogResult
        Dim dirInfo As IO.DirectoryInfo
        Dim fileInfo As IO.FileInfo
        For count = 0 To lastCount
            ' For evaluates its upper bound only once. Each removal therefore lowers count and
            ' lastCount so that the shifted next item is visited, and this guard ends the loop at
            ' the reduced bound. Example: 3 items with item 1 removed gives count 0 and lastCount
            ' 1; the loop visits index 1, then count 2 > 1 exits.
            If count > lastCount Then Exit For
            If lvFile.Items(count).Text.LastIndexOf(Path.VolumeSeparatorChar) > 0 Then
                fileInfo = New IO.FileInfo(lvFile.Items(count).Text)
                If Not fileInfo.Exists Then
                    dirInfo = New IO.DirectoryInfo(lvFile.Items(count).Text)
                    If Not dirInfo.Exists Then
                        resultR = MessageBox.Show(lvFile.Items(count).Text & " is missing." & ControlChars.CrLf & " Do you want to remove it from the file list?", _
                            "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                        If resultR = DialogResult.Yes Then
                            Dim commands(4) As String
                            commands(0) = "DELETE FROM [Files"
                            commands(1) = LibraryConfig.ConnectionPrefix
                            commands(2) = "] WHERE ID="
                            ' The Tag must convert to an Integer, otherwise CInt throws before any
                            ' SQL runs.
                            commands(3) = CStr(CInt(lvFile.Items(count).Tag))
                            commands(4) = ""
                            LibraryConfig.Command = New SqlCommand(String.Concat(commands), LibraryConfig.Connection)
                            With LibraryConfig.Command.ExecuteNonQuery
                            End With
                            LibraryConfig.Command.Dispose()
                            lvFile.Items(count).Remove()
                            FileList.Items.Clear()
                            FileList.Invalidate()
                            _pendingItem = Nothing
                            LoadFileList("File")
                            count -= 1
                            lastCount -= 1
                        End If
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Lets the user pick several files and passes each path to SaveFile with True. The file list
    ''' is reloaded once, after all files are processed. addedFiles collects, one per CRLF-separated
    ''' line, the paths for which SaveFile returned True.
    ''' </summary>
    Private Sub AddFiles(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim addedFiles As String = Nothing
        With OpenFileDialog1
            .Filter = "All files (*.*)|*.*|Zip Files (*.zip)|*.zip"
            .Multiselect = True
        End With
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            FileList.Items.Clear()
            FileList.Invalidate()
            For i As Integer = 0 To OpenFileDialog1.FileNames.Length - 1
                If SaveFile(OpenFileDialog1.FileNames(i), True) Then
                    addedFiles = addedFiles & OpenFileDialog1.FileNames(i) & ControlChars.CrLf
                End If
            Next
            LoadFileList("File")
        End If
    End Sub
    ''' <summary>
    ''' Saves the chosen folder path itself as a single entry, then reloads the list.
    ''' </summary>
    Private Sub AddFolder(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With FolderBrowserDialog1
            If .ShowDialog() = DialogResult.OK Then
                FileList.Items.Clear()
                FileList.Invalidate()
                SaveFile(.SelectedPath, True)
                LoadFileList("File")
            End If
        End With
    End Sub
    ''' <summary>
    ''' Handles the Delete key. Each pass works on SelectedItems(0), because every processed entry
    ''' leaves the selection, either removed by DeleteFileRecord or deselected after a failed disk
    ''' delete. The pass count is fixed at the start. Path-like entries also offer deletion from
    ''' disk, and declining that still removes the record. Other entries only lose their record.
    ''' </summary>
    Private Sub DeleteSelectedFiles(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then
            If lvFile.SelectedItems.Count > 0 Then
                Dim dResult As DialogResult = MessageBox.Show("Are you sure you want to remove " & lvFile.SelectedItems.Count & " file(s)?", "(FILE) Confirm file remove", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2)
                If dResult = DialogResult.Yes Then
                    Dim count As Integer
                    Dim fileCount As Integer = lvFile.SelectedItems.Count
                    For count = 0 To fileCount - 1
                        If lvFile.SelectedItems(0).Text.LastIndexOf(Path.VolumeSeparatorChar) > 0 Then
                            If Directory.Exists(lvFile.SelectedItems(0).Text) Then
                                dResult = MessageBox.Show("Are you sure you want to delete " & lvFile.SelectedItems(0).Text & " directory on actual media?", "(DIRECTORY) Confirm directory delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                                If dResult = DialogResult.Yes Then
                                    ' A failed disk delete is reported, and the entry is
                                    ' deselected and its database record kept.
                                    Try
                                        Directory.Delete(lvFile.SelectedItems(0).Text, True)
                                    Catch ex As Exception
                                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        lvFile.SelectedItems(0).Selected = False
                                        Continue For
                                    End Try
                                End If
                            Else
                                dResult = MessageBox.Show("Are you sure you want to delete " & lvFile.SelectedItems(0).Text & " file on actual media?", "(FILE) Confirm file delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                                If dResult = DialogResult.Yes Then
                                    Try
                                        File.Delete(lvFile.SelectedItems(0).Text)
                                    Catch ex As Exception
                                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                        lvFile.SelectedItems(0).Selected = False
                                        Continue For
                                    End Try
                                End If
                            End If
                        End If
                        ' Runs for every selected entry unless its confirmed disk delete
                        ' failed.
                        DeleteFileRecord(0)
                    Next
                    If Not LibraryConfig.Command Is Nothing Then
                        LibraryConfig.Command.Dispose()
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Enter opens the selection through the double-click handler, which receives Nothing as its
    ''' event args.
    ''' </summary>
    Private Sub OpenSelectedFile(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If lvFile.SelectedItems.Count > 0 Then
                lvFile_DoubleClick(sender, Nothing)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Deletes the table row whose ID is in the Tag of SelectedItems(index), then removes that
    ''' item, which shrinks the selection by one. It then reloads the file list. index must be valid
    ''' in SelectedItems.
    ''' </summary>
    Private Sub DeleteFileRecord(Optional ByVal index As Integer = 0)
        FileList.Items.Clear()
        FileList.Invalidate()
        _pendingItem = Nothing
        Dim commands(4) As String
        commands(0) = "DELETE FROM [Files"
        commands(1) = LibraryConfig.ConnectionPrefix
        commands(2) = "] WHERE ID="
        commands(3) = CStr(CInt(lvFile.SelectedItems(index).Tag))
        commands(4) = ""
        LibraryConfig.Command = New SqlCommand(String.Concat(commands), LibraryConfig.Connection)
        LibraryConfig.Command.ExecuteNonQuery()
        LibraryConfig.Command.Dispose()
        lvFile.SelectedItems(index).Remove()
        LoadFileList("File")
    End Sub
    ''' <summary>
    ''' Reuses the key handler with a synthetic Delete key, so the menu gets the same confirmations.
    ''' </summary>
    Private Sub DeleteFromMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        DeleteSelectedFiles(Me, New KeyEventArgs(Keys.Delete))
    End Sub
#End Region
    ''' <summary>
    ''' Prefills the properties dialog from the first selected item: sub-item 3 is size, 1 is
    ''' modified and 2 is added. It throws if nothing is selected.
    ''' </summary>
    Private Sub EditFileProperties(ByVal sender As Object, ByVal e As EventArgs)
        Dim scriptProperties As New FilePropertiesForm()
        With scriptProperties
            .Type = FilePropertiesForm.FileType._Script
            .customIcon = False
        End With
        scriptProperties.txtName.Text = lvFile.SelectedItems(0).Text
        scriptProperties.lblFileFileSize.Text = lvFile.SelectedItems(0).SubItems(3).Text
        scriptProperties.lblFileModified.Text = lvFile.SelectedItems(0).SubItems(1).Text
        scriptProperties.lblFileAdded.Text = lvFile.SelectedItems(0).SubItems(2).Text
        If scriptProperties.ShowDialog = DialogResult.OK Then
            Dim strNewName As String
            Try
                strNewName = lvFile.SelectedItems(0).Text
                ' Acts only when the trimmed name differs. For path-like entries the file or
                ' directory is renamed on disk first. If the rename throws, the catch reports it
                ' and neither the Description nor the item text changes.
                If strNewName <> scriptProperties.txtName.Text.Trim Then
                    If lvFile.SelectedItems(0).Text.LastIndexOf(Path.VolumeSeparatorChar) > 0 Then
                        If Directory.Exists(lvFile.SelectedItems(0).Text) Then
                            Directory.Move(lvFile.SelectedItems(0).Text, scriptProperties.txtName.Text.Trim)
                        Else
                            File.Move(lvFile.SelectedItems(0).Text, scriptProperties.txtName.Text.Trim)
                        End If
                    End If
                    Dim commands(4) As String
                    commands(0) = "UPDATE [Files"
                    commands(1) = LibraryConfig.ConnectionPrefix
                    commands(2) = "] SET Description = @Description WHERE ID="
                    commands(3) = CStr(CInt(lvFile.SelectedItems(0).Tag))
                    commands(4) = ""
                    LibraryConfig.Command = New SqlCommand(String.Concat(commands), LibraryConfig.Connection)
                    ' The new name goes in as an NVarChar parameter; only the ID is concatenated
                    ' into the SQL text.
                    LibraryConfig.Command.Parameters.Add("@Description", SqlDbType.NVarChar).Value = scriptProperties.txtName.Text.Trim
                    LibraryConfig.Command.ExecuteNonQuery()
                    lvFile.SelectedItems(0).Text = scriptProperties.txtName.Text.Trim
                End If
            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Finally
                LibraryConfig.Command.Dispose()
            End Try
        End If
        scriptProperties.Dispose()
    End Sub
End Class
