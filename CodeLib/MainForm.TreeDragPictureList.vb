' Gives drag-over feedback and keyboard shortcuts for the code tree, and runs the picture list's
' context menu, import, preview, delete, extract, rename and size-mode commands. During a tree
' drag, _currentNode is the dragged node, _dragItemNode and _highlightedNodeId track the
' highlighted target, and _hoverStartTicks times a hover before a collapsed node auto-expands;
' ResetDragHighlight clears the colours afterwards. Picture commands read and write a Pics table
' whose name ends with LibraryConfig.ConnectionPrefix, through the shared LibraryConfig.Command,
' Connection and Reader. After importing or deleting, the list is rebuilt with LoadPictures(0),
' and the menu's delete command goes through the Delete-key path of PictureListKeyUp.
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

    Private Sub TreeDragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        If TypeOf sender Is System.Windows.Forms.TreeView Then
            ' When the dragged node is tagged 0 or 99999999, every position reports None, so such
            ' nodes can never be dropped anywhere.
            If CInt(_currentNode.Tag) = 0 OrElse CInt(_currentNode.Tag) = 99999999 Then
                e.Effect = DragDropEffects.None
            Else
                Dim treeView As System.Windows.Forms.TreeView
                Dim pt As System.Drawing.Point
                Dim targetNode As System.Windows.Forms.TreeNode
                Dim distance As Integer
                Dim nodeId As Integer
                Dim elapsed As Long

                _imageDrag.DragDrop()
                treeView = CType(sender, System.Windows.Forms.TreeView)
                ' e.X and e.Y are screen coordinates, so they must be converted to client
                ' coordinates before GetNodeAt can hit-test them.
                pt = treeView.PointToClient(New System.Drawing.Point(e.X, e.Y))
                targetNode = treeView.GetNodeAt(pt.X, pt.Y)
                If targetNode Is Nothing Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If

                ' Compares the second FullPath segment. A node without one (the top node) counts
                ' as another branch. Equal segments mean source and target share a top-level
                ' branch.
                If UBound(Split(_currentNode.FullPath, "\")) >= 1 AndAlso UBound(Split(targetNode.FullPath, "\")) >= 1 AndAlso Split(_currentNode.FullPath, "\")(1) = Split(targetNode.FullPath, "\")(1) Then
                    ' Auto-expand in the same branch only happens on the node that is already
                    ' highlighted, because _dragItemNode is updated only at the end of this
                    ' handler. On the first event over a new node the timer is reset, and it
                    ' starts on the next event. If the pointer then stays for more than 1.5 s, for
                    ' example 1.6 s, the node expands and the timer is reset.
                    If CInt(targetNode.Tag) = CInt(_dragItemNode.Tag) AndAlso Not targetNode.LastNode Is Nothing AndAlso Not targetNode.IsExpanded Then
                        ' _hoverStartTicks holds the hover start time in ticks here, and 0 means no timer
                        ' is running. Ticks are 100 ns, so 15000000 is 1.5 seconds.
                        If _hoverStartTicks = 0 Then
                            _hoverStartTicks = DateTime.Now.Ticks
                        Else
                            elapsed = DateTime.Now.Ticks - _hoverStartTicks
                            If elapsed > 15000000.0 Then
                                targetNode.Expand()
                                _hoverStartTicks = 0
                            End If
                        End If
                    Else
                        _hoverStartTicks = 0
                    End If
                    ' Inside the same branch, dropping onto the dragged node itself, onto a
                    ' negative tag or onto a tag of 99999999 or more is refused, and any other
                    ' target allows Move.
                    If CInt(targetNode.Tag) = CInt(_currentNode.Tag) OrElse CInt(targetNode.Tag) < 0 OrElse CInt(targetNode.Tag) >= 99999999 Then
                        e.Effect = DragDropEffects.None
                    Else
                        e.Effect = DragDropEffects.Move
                    End If
                Else
                    ' Across branches only the tag range is checked, so the dragged node's own tag
                    ' is not excluded here.
                    If CInt(targetNode.Tag) < 0 OrElse CInt(targetNode.Tag) >= 99999999 Then
                        e.Effect = DragDropEffects.None
                    Else
                        e.Effect = DragDropEffects.Move
                    End If
                    ' Here the timer does not require the target to be the highlighted node. It
                    ' resets only over a node with no children or an expanded one, so moving
                    ' between collapsed parents keeps the running time.
                    If Not targetNode.LastNode Is Nothing AndAlso Not targetNode.IsExpanded Then
                        If _hoverStartTicks = 0 Then
                            _hoverStartTicks = DateTime.Now.Ticks
                        Else
                            elapsed = DateTime.Now.Ticks - _hoverStartTicks
                            If elapsed > 15000000.0 Then
                                targetNode.Expand()
                                _hoverStartTicks = 0
                            End If
                        End If
                    Else
                        _hoverStartTicks = 0
                    End If
                End If

                ' distance is measured from the pointer up from the tree's bottom edge, and it
                ' picks the scroll direction. With Height 200, pt.Y 150 gives distance 50, which
                ' is under 100, so the next visible node is revealed and the tree scrolls down.
                ' pt.Y 20 gives 180, so the previous node is revealed and the tree scrolls up. At
                ' exactly half the height neither branch runs.
                distance = treeView.Height - pt.Y
                If (distance < treeView.Height / 2 And distance > 0) AndAlso Not targetNode.NextVisibleNode Is Nothing Then
                    targetNode.NextVisibleNode.EnsureVisible()
                End If
                If distance > treeView.Height / 2 And distance < treeView.Height Then
                    If Not targetNode.PrevVisibleNode Is Nothing Then
                        targetNode.PrevVisibleNode.EnsureVisible()
                    End If
                End If

                ' Restores the tree colours on the neighbours the pointer most likely just left:
                ' the previous and next siblings, the parent and the first child. Longer jumps are
                ' cleared by the _highlightedNodeId check below.
                If Not targetNode.PrevNode Is Nothing Then
                    targetNode.PrevNode.BackColor = tvCodeItems.BackColor
                    targetNode.PrevNode.ForeColor = tvCodeItems.ForeColor
                End If
                If Not targetNode.NextNode Is Nothing Then
                    targetNode.NextNode.BackColor = tvCodeItems.BackColor
                    targetNode.NextNode.ForeColor = tvCodeItems.ForeColor
                End If
                If Not targetNode.Parent Is Nothing Then
                    targetNode.Parent.BackColor = tvCodeItems.BackColor
                    targetNode.Parent.ForeColor = tvCodeItems.ForeColor
                End If
                If Not targetNode.FirstNode Is Nothing Then
                    targetNode.FirstNode.BackColor = tvCodeItems.BackColor
                    targetNode.FirstNode.ForeColor = tvCodeItems.ForeColor
                End If

                ' _highlightedNodeId holds the tag of the highlighted node. When it changes, the old node
                ' is unhighlighted before _dragItemNode is replaced.
                nodeId = CInt(targetNode.Tag)
                If nodeId <> _highlightedNodeId Then
                    _dragItemNode.BackColor = tvCodeItems.BackColor
                    _dragItemNode.ForeColor = tvCodeItems.ForeColor
                    _highlightedNodeId = nodeId
                    _dragItemNode = targetNode
                End If
                ' The highlight is set again on every event, even when the target has not changed.
                targetNode.BackColor = System.Drawing.SystemColors.Highlight
                targetNode.ForeColor = System.Drawing.Color.White
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears both highlights that TreeDragOver can leave, on the last target and on the source
    ''' node, and hides the drag image.
    ''' </summary>
    Private Sub ResetDragHighlight(ByVal sender As Object, ByVal e As System.EventArgs)
        _dragItemNode.BackColor = tvCodeItems.BackColor
        _dragItemNode.ForeColor = tvCodeItems.ForeColor
        _currentNode.BackColor = tvCodeItems.BackColor
        _currentNode.ForeColor = tvCodeItems.ForeColor
        _imageDrag.HideDragImage(True)
    End Sub

    Private Sub TreeKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' F2 and Delete act only when the matching menu command or toolbar item, found by its
        ' fixed index, is enabled, so the keys follow the same enabled state as the visible
        ' controls.
        If e.KeyCode = Keys.F2 AndAlso _menuControl.MenuCommands(1).MenuCommands(2).Enabled Then
            BeginNodeLabelEdit(Me, Nothing)
        ElseIf e.KeyCode = Keys.Delete Then
            If _mainToolBar.Items(6).Enabled Then
                DeleteSelectedNode(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub HandleNavigationKeys(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' While LibraryConfig.IsLoaded is set, marking these navigation keys as handled stops the
        ' control's default movement.
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown OrElse e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End Then
            If LibraryConfig.IsLoaded Then
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub ShowPictureContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Commands 1 and 2 follow LibraryConfig.IsEnabled, and 4 and 5 need an item under the
        ' cursor. On empty space all four are disabled. Commands 0 and 3 are never changed here.
        If e.Button = MouseButtons.Right AndAlso PictureToolBar.Enabled Then
            Dim listView As System.Windows.Forms.ListView = CType(sender, System.Windows.Forms.ListView)
            Dim item As System.Windows.Forms.ListViewItem = PictureList.GetItemAt(e.X, e.Y)
            If Not item Is Nothing Then
                PictureContextMenu.MenuCommands(1).Enabled = LibraryConfig.IsEnabled
                PictureContextMenu.MenuCommands(2).Enabled = LibraryConfig.IsEnabled
                PictureContextMenu.MenuCommands(4).Enabled = True
                PictureContextMenu.MenuCommands(5).Enabled = True
            Else
                PictureContextMenu.MenuCommands(1).Enabled = False
                PictureContextMenu.MenuCommands(2).Enabled = False
                PictureContextMenu.MenuCommands(4).Enabled = False
                PictureContextMenu.MenuCommands(5).Enabled = False
            End If
            ' TrackPopup takes screen coordinates, so the list-relative mouse point is converted
            ' first.
            PictureContextMenu.TrackPopup(listView.PointToScreen(New System.Drawing.Point(e.X, e.Y)))
        End If
    End Sub

    Private Sub AddPictureFiles(ByVal sender As Object, ByVal e As System.EventArgs)
        ' One filter entry covers every listed extension, so all supported types show together.
        OpenFileDialog1.Filter = "All Supported Formats|*.jpg;*.jpeg;*.gif;*.bmp;*.tif;*.tiff;*.png;*.ico;*.emf;*.wmf"
        OpenFileDialog1.Multiselect = True
        If OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Dim i As Integer
            For i = 0 To OpenFileDialog1.FileNames.Length - 1
                ImportPicture(OpenFileDialog1.FileNames(i))
            Next
        End If
        ' The list is reloaded even when the dialog is cancelled.
        LoadPictures(0)
    End Sub

    Private Sub DeleteSelectedClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Sends a synthetic Delete key so the menu command shares the confirmation and delete loop
        ' below.
        PictureListKeyUp(Me, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
    End Sub

    Private Sub PictureListKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' On navigation keys, after the selection has moved, the selected item's Tag is used as
        ' the row ID to load its description and bytes into PictureBox1 with KeepRatio. The
        ' Finally block closes the reader and disposes the command even if Read or
        ' SetImageFromBytes throws.
        If e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown OrElse e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End Then
            If PictureList.SelectedItems.Count > 0 Then
                _sqlText = "SELECT [Description], [FILE] FROM [Pics" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & CStr(CInt(PictureList.SelectedItems(0).Tag)) & ""
                LibraryConfig.Command = New System.Data.SqlClient.SqlCommand(_sqlText, LibraryConfig.Connection)
                LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.Default)
                Try
                    If LibraryConfig.Reader.Read() Then
                        SetImageFromBytes(PictureBox1, CType(LibraryConfig.Reader("FILE"), Byte()), LibraryConfig.Reader("Description").ToString(), PictureBoxEx.SizeModeEx.KeepRatio)
                    End If
                Finally
                    If Not LibraryConfig.Reader Is Nothing Then
                        LibraryConfig.Reader.Close()
                    End If
                    If Not LibraryConfig.Command Is Nothing Then
                        LibraryConfig.Command.Dispose()
                    End If
                End Try
            End If
        End If

        If e.KeyCode = Keys.Delete AndAlso PictureList.SelectedItems.Count > 0 Then
            ' Button2, No, is the default, so pressing Enter cancels the delete.
            Dim result As DialogResult = MessageBox.Show("Are you sure you want to delete?", "Confirm Picture File Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If result = DialogResult.Yes Then
                ' count is taken before the loop because each pass deletes and removes
                ' SelectedItems(0), which moves the next selected item to index 0. With 3
                ' selected, there are three passes, each working on the first remaining item.
                Dim count As Integer = PictureList.SelectedItems.Count
                Dim i As Integer
                For i = 0 To count - 1
                    Dim sql As String = "DELETE FROM [Pics" & LibraryConfig.ConnectionPrefix & "] WHERE ID=" & CStr(CInt(PictureList.SelectedItems(0).Tag)) & ""
                    LibraryConfig.Command = New System.Data.SqlClient.SqlCommand(sql, LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()
                    PictureList.SelectedItems(0).Remove()
                Next
                LoadPictures(0)
            End If
        End If
    End Sub

    Private Sub ListEnterKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If PictureList.SelectedItems.Count > 0 Then
                ViewPictureClick(sender, Nothing)
            End If
        End If
    End Sub

    Private Sub ChoosePictureExtractFolder(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The last extract folder is stored with GetSetting and SaveSetting under
        ' LibraryConfig.Passphrase as the application name, and the startup path is used when none
        ' is saved yet.
        FolderBrowserDialog1.SelectedPath = GetSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", Application.StartupPath)
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            SaveSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", FolderBrowserDialog1.SelectedPath)
            ExtractSelectedFiles(FolderBrowserDialog1.SelectedPath, PictureList, "Pics" & LibraryConfig.ConnectionPrefix & "")
        End If
    End Sub

    Private Sub ViewPictureClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ShowSelectedPicture(False)
    End Sub

    Private Sub EditPictureProperties(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only the picture fields stay visible. The size and pixel format are read from
        ' PictureBox1.Image, so an item must be selected and its picture must already be shown.
        Dim frm As New FilePropertiesForm
        frm.PanelDB.Visible = False
        frm.PanelParent.Visible = False
        frm.PanelChild.Visible = False
        frm.PanelFile.Visible = False
        frm.Type = FilePropertiesForm.FileType.Picture
        frm.customIcon = False
        frm.txtName.Text = PictureList.SelectedItems(0).Text
        frm.lblPicSize.Text = PictureBox1.Image.Size.ToString()
        frm.lblPicFormat.Text = PictureBox1.Image.PixelFormat.ToString()
        If frm.ShowDialog() = DialogResult.OK Then
            Try
                ' The description is sent as a parameter, and the trimmed text reaches the list
                ' item only after ExecuteNonQuery succeeds. A failure is shown in a message box,
                ' and the command is disposed either way.
                Dim sql As String = "UPDATE [Pics" & LibraryConfig.ConnectionPrefix & "] SET Description = @Description WHERE ID=" & CStr(CInt(PictureList.SelectedItems(0).Tag)) & ""
                LibraryConfig.Command = New System.Data.SqlClient.SqlCommand(sql, LibraryConfig.Connection)
                LibraryConfig.Command.Parameters.AddWithValue("@Description", frm.txtName.Text.Trim())
                LibraryConfig.Command.ExecuteNonQuery()
                PictureList.SelectedItems(0).Text = frm.txtName.Text.Trim()
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Picture Properties", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                LibraryConfig.Command.Dispose()
            End Try
        End If
        frm.Dispose()
    End Sub

    Private Sub PictureSizeModeClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Only MenuCommand senders are handled. Every size command is unchecked, then the sender
        ' is checked, and the mode is applied to PictureBox1.
        If GetType(Crownwood.Magic.Menus.MenuCommand).IsInstanceOfType(sender) Then
            Dim i As Integer
            For i = 0 To _pictureSizeMenu.MenuCommands.Count - 1
                _pictureSizeMenu.MenuCommands(i).Checked = False
            Next
            ' Each command's Tag holds its own index in _pictureSizeMenu, which gives radio-style
            ' checking.
            _pictureSizeMenu.MenuCommands(CInt(CType(sender, Crownwood.Magic.Menus.MenuCommand).Tag)).Checked = True
            ApplySizeMode(PictureBox1, False)
        End If
    End Sub

End Class
