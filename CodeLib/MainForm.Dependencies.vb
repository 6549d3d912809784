' Manages which other code items the tree's selected item depends on, using rows in a Depend table
' whose name ends in LibraryConfig.ConnectionPrefix. AddDependencies clones the item tree and
' pre-checks the IDs already shown in lvDependencies. It then shows DependencyForm and compares
' the checked nodes with those IDs, inserting rows for new ones and deleting rows for unchecked
' ones. The remaining handlers drive lvDependencies: the context menu, Enter, double-click,
' navigation keys and Delete. The Delete menu command reuses the key handler. Each SQL statement
' is put into the shared LibraryConfig.Command, run on LibraryConfig.Connection, and disposed
' before the next one.
Imports UtilityLibrary.WinControls

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Instance Variables "

#End Region

#Region " Add Dependencies "

    ''' <summary>
    ''' Walks the sibling chain from tn through NextNode and descends depth-first into each node's
    ''' first child. The first node whose Tag equals tag is checked with checkState, and
    ''' checkedCount is incremented. A match at this level returns True, and a match in a subtree
    ''' stops the walk. Every Tag met must convert to Integer, or the CType throws.
    ''' </summary>
    Private Function CheckNodeByTag(ByVal tn As TreeNode, ByVal tag As Integer, ByRef checkedCount As Integer, ByVal checkState As Boolean) As Boolean
        While Not tn Is Nothing
            If CType(tn.Tag, Integer) = tag Then
                tn.Checked = checkState
                checkedCount += 1
                Return True
            End If
            If Not tn.Nodes Is Nothing Then
                If tn.Nodes.Count > 0 Then
                    If CheckNodeByTag(tn.Nodes(0), tag, checkedCount, checkState) Then
                        Exit While
                    End If
                End If
            End If
            tn = tn.NextNode
        End While
    End Function

    Private Sub AddDependencies(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim nodeIndex As Integer
        ' Works on a clone, so the pruning below and the checks applied later never touch the
        ' nodes shown in tvCodeItems.
        Dim itemFromCodeItems As TreeNode = CType(Me.tvCodeItems.Nodes(0).Clone, TreeNode)
        ' Keeps only the top-level children titled like the current item. The bound is fixed from
        ' the original count, and each pass either removes the node at nodeIndex or steps past it.
        ' For example, with children A, B, C and title B: pass 0 removes A, pass 1 keeps B and
        ' moves to index 1, and pass 2 removes C.
        For itemIndex As Integer = 0 To itemFromCodeItems.GetNodeCount(False) - 1
            Dim itemTitle As String = itemFromCodeItems.Nodes.Item(nodeIndex).Text
            If itemTitle <> Me._currentItem.Title.ToString Then
                itemFromCodeItems.Nodes.Item(nodeIndex).Remove()
            Else
                nodeIndex += 1
            End If
        Next

        Dim checkedCount As Integer = 0
        ' After the dialog closes, IDs that are still checked are struck from this list. Whatever
        ' remains names dependencies the user unchecked.
        Dim alreadyAdded As New ArrayList 'IDS OF ITEMS ALREADY IN THE DEPENDENCIES LIST
        For itemIndex As Integer = 0 To Me.lvDependencies.Items.Count - 1
            Dim depCodeID As Integer = CInt(Me.lvDependencies.Items(itemIndex).Tag)
            Me.CheckNodeByTag(itemFromCodeItems.Nodes(0), depCodeID, checkedCount, True)
            alreadyAdded.Add(depCodeID)
        Next

        ' The dialog gets the selected code ID and the pruned clone. _checkedCount is set from the
        ' number of IDs that were actually found and checked in the clone.
        Dim dependencyForm As New DependencyForm(CInt(Me.tvCodeItems.SelectedNode.Tag), itemFromCodeItems)
        dependencyForm.Icon = System.Drawing.Icon.FromHandle(CType(Me.imageList2.Images(16), Bitmap).GetHicon())
        dependencyForm.tvDependencies.ImageList = Me.imageList2
        dependencyForm._checkedCount = checkedCount
        If dependencyForm.ShowDialog() = DialogResult.OK Then
            ' The declaration gives an upper bound equal to the node count, which is one slot more
            ' than the nodes. nodeCount starts at -1 as "nothing filled". The ReDim then trims the
            ' array to upper bound nodeCount, which gives an empty array if it is still -1.
            Dim checkedNodes As TreeNode() = New TreeNode(dependencyForm.tvDependencies.GetNodeCount(True)) {}
            Dim nodeCount As Integer = -1
            Me.CollectCheckedNodes(dependencyForm.tvDependencies.Nodes(0), checkedNodes, nodeCount, True)
            ReDim Preserve checkedNodes(nodeCount)

            ' A set difference worked out with the list. If the list held 3 and 7 and the user
            ' checks 7 and 9, then 7 is struck, 9 is inserted, and 3 is deleted in the loop below.
            For Each tn As TreeNode In checkedNodes
                Dim found As Boolean = False
                For index As Integer = 0 To alreadyAdded.Count - 1
                    If CInt(tn.Tag) = CInt(alreadyAdded(index)) Then
                        alreadyAdded.Remove(alreadyAdded(index))
                        found = True
                        Exit For
                    End If
                Next

                'IF INSERT
                If Not found Then
                    ' Each insert has its own Try, so one failing row does not stop the others.
                    ' The list item is added only after ExecuteNonQuery returns.
                    Try
                        Dim query As String() = New String(6) {}
                        query(0) = "INSERT INTO [Depend"
                        query(1) = LibraryConfig.ConnectionPrefix
                        query(2) = "] ([CodeID], [DepCodeID]) VALUES ("
                        query(3) = CStr(CInt(Me.tvCodeItems.SelectedNode.Tag))
                        query(4) = ", "
                        query(5) = CStr(CInt(tn.Tag))
                        query(6) = ");"
                        LibraryConfig.Command = New SqlClient.SqlCommand(String.Concat(query), LibraryConfig.Connection)
                        LibraryConfig.Command.ExecuteNonQuery()
                        If Not LibraryConfig.Command Is Nothing Then
                            LibraryConfig.Command.Dispose()
                        End If
                        Me.AddDependencyItem(tn.Text, CInt(tn.Tag))
                    Catch ex As Exception
                    End Try
                End If
            Next

            ' alreadyAdded is not changed inside this loop, so the index walks every remaining ID
            ' once. The list row is removed only if the DELETE did not throw.
            Dim removedIndex As Integer = 0
            While removedIndex <= alreadyAdded.Count - 1
                Try
                    Dim query As String() = New String(6) {}
                    query(0) = "DELETE FROM [Depend"
                    query(1) = LibraryConfig.ConnectionPrefix
                    query(2) = "] WHERE [CodeID]="
                    query(3) = CStr(CInt(Me.tvCodeItems.SelectedNode.Tag))
                    query(4) = " AND [DepCodeID]="
                    query(5) = CStr(CInt(alreadyAdded.Item(removedIndex)))
                    query(6) = ";"
                    LibraryConfig.Command = New SqlClient.SqlCommand(String.Concat(query), LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    If Not LibraryConfig.Command Is Nothing Then
                        LibraryConfig.Command.Dispose()
                    End If
                    Me.RemoveDependencyItem(CInt(alreadyAdded.Item(removedIndex)))
                Catch ex As Exception
                End Try
                removedIndex += 1
            End While

            ' Reloads the list from the database after all inserts and deletes, so it shows the
            ' stored state.
            Me.LoadDependencyList("")
        End If
        ' Disposed whatever the dialog result, since ShowDialog does not dispose the form.
        dependencyForm.Dispose()
    End Sub

#End Region

#Region " Delete Dependencies "

    Private Sub OnDeleteDependencyClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Passes Me rather than the list view. The Delete path never casts sender; only the
        ' navigation-key path does.
        Me.HandleDependencyKeyDown(Me, New KeyEventArgs(Keys.Delete))
    End Sub

#End Region

#Region " tbContent "

    Private Sub OnContentTabChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selectedIndex As Integer = Me.tbContent.SelectedIndex
        Select Case selectedIndex
            ' Tabs 4 and 5 leave pictures and notes as they are. Every other tab reloads both with
            ' ID 0.
            Case 4, 5

            Case Else
                Me.LoadPictures(0)
                LoadNotes(0)
        End Select
    End Sub

#End Region

#Region " lvDependencies "

    Private Sub ShowDependencyContextMenu(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            ' Command 1 is enabled only when the right-click lands on an item and
            ' LibraryConfig.IsEnabled is true. Clicking empty space always disables it.
            If Me.lvDependencies.GetItemAt(e.X, e.Y) Is Nothing Then
                Me._dependencyContextMenu.MenuCommands.Item(1).Enabled = False
            Else
                Me._dependencyContextMenu.MenuCommands.Item(1).Enabled = LibraryConfig.IsEnabled
            End If
            ' Mouse coordinates are relative to the list view, so they are converted to screen
            ' coordinates for the popup.
            Me._dependencyContextMenu.TrackPopup(CType(sender, ListView).PointToScreen(New Point(e.X, e.Y)))
        End If
    End Sub

    Private Sub SelectCodeFromDependency(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Looks up the tree node by the item's Tag in string form in _currentItem.collNodeKeys.
        ' Setting SelectedNode moves the tree selection there. This needs at least one selected
        ' item.
        Me.tvCodeItems.SelectedNode = CType(Me._currentItem.collNodeKeys(CStr(CType(sender, ListViewEx).SelectedItems.Item(0).Tag)), TreeNode)
    End Sub

    Private Sub OnDependencyDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim lvi As ListViewItem = CType(sender, ListViewEx).GetItemAt(e.X, e.Y)
        If Not lvi Is Nothing Then
            ' The Tag of a dependency item is the dependent code ID, so pictures and notes load
            ' for that item, not for the tree selection.
            Me.LoadPictures(CType(lvi.Tag, Integer))
            Me.LoadNotes(CType(lvi.Tag, Integer))
        End If
    End Sub

    Private Sub HandleDependencyKeyDown(ByVal sender As System.Object, ByVal e As KeyEventArgs)
        ' Navigation keys refresh pictures and notes from the first selected item, if any, and
        ' skip the delete logic.
        If (e.KeyCode = Keys.Up) OrElse (e.KeyCode = Keys.Down) OrElse (e.KeyCode = Keys.PageUp) OrElse (e.KeyCode = Keys.PageDown) _
            OrElse (e.KeyCode = Keys.Home) OrElse (e.KeyCode = Keys.End) Then
            If CType(sender, ListViewEx).SelectedItems.Count > 0 Then
                Me.LoadPictures(CInt(CType(sender, ListViewEx).SelectedItems.Item(0).Tag))
                Me.LoadNotes(CInt(CType(sender, ListViewEx).SelectedItems.Item(0).Tag))
            End If
            Return
        End If
        If e.KeyCode <> Keys.Delete Then
            Return
        End If
        If (Me.lvDependencies.SelectedItems.Count <= 0) Then
            Return
        End If
        ' The count is captured before deleting, because removing items shrinks SelectedItems.
        Dim itemCount As Integer = Me.lvDependencies.SelectedItems.Count
        ' Button2 (No) is the default, so pressing Enter on the prompt cancels.
        Select Case MessageBox.Show("Are you sure you want to delete these " & itemCount & " items?", "Confirm Dependencies Delete", _
            MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            Case DialogResult.Yes
                Dim sqlItem As Integer = 0
                Dim dependentCodeID As String

                ' Every pass deletes and then removes SelectedItems(0), so the next selected item
                ' moves to index 0. With three items selected there are three passes, each on a
                ' different item.
                While sqlItem <= (itemCount - 1)
                    Dim query As String() = New String(6) {}
                    query(0) = "DELETE FROM [Depend"
                    query(1) = LibraryConfig.ConnectionPrefix
                    query(2) = "] WHERE CodeID="
                    query(3) = CStr(CInt(Me.tvCodeItems.SelectedNode.Tag))
                    query(4) = " AND DepCodeID="
                    dependentCodeID = CStr(CInt(Me.lvDependencies.SelectedItems(0).Tag))
                    query(5) = dependentCodeID
                    query(6) = ""
                    LibraryConfig.Command = New SqlClient.SqlCommand(String.Concat(query), LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    ' Unlike the add path, these statements have no Try, so an exception leaves
                    ' the later selected items undeleted and skips the reload.
                    LibraryConfig.Command.Dispose()
                    Me.lvDependencies.SelectedItems.Item(0).Remove()
                    sqlItem += 1
                End While
                ' Reloads the list so it matches the table after the deletes.
                Me.LoadDependencyList("")
        End Select

    End Sub

#End Region

#Region " Me "

    Private Sub OnDependencyKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Acts on key up, so the Enter press is fully done before the tree selection changes.
        Select Case e.KeyCode
            Case Keys.Enter
                If CType(sender, ListViewEx).Focused AndAlso CType(sender, ListViewEx).SelectedItems.Count > 0 Then
                    ' The event argument is not read by SelectCodeFromDependency, so Nothing is
                    ' passed. With no dependency selected, Enter does nothing.
                    Me.SelectCodeFromDependency(sender, Nothing)
                End If
        End Select
    End Sub

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' Members are numbered consecutively from zero.
    ''' </summary>
    Public Enum DependencyColumn As Integer
        Id = 0
        Language = 1
        CodeId = 2
        DepCodeId = 3
        Title = 4
        Path = 5
        Category = 6
        Created = 7
        Version = 8
        Modified = 9
        Size = 10
        Remarks = 11
        Owner = 12
        Status = 13
        Pictures = 14
        Rating = 15
        ItemType = 16
        Notes = 17
        Links = 18
        Flags = 19
    End Enum

    ''' <summary>
    ''' Members are numbered consecutively from zero.
    ''' </summary>
    Public Enum CodeTableColumn As Integer
        Id = 0
        ParentId = 1
        Code = 2
        CodeType = 3
        Category = 4
        Title = 5
        Summary = 6
        Syntax = 7
        Author = 8
        Created = 9
        Modified = 10
        Version = 11
        Keywords = 12
        Rating = 13
        Views = 14
        Notes = 15
        SortOrder = 16
        ImageIndex = 17
        Description = 18
        Expanded = 19
        Locked = 20
        Hidden = 21
        Favorite = 22
        Url = 23
        Source = 24
        License = 25
        Platform = 26
        Framework = 27
        Checksum = 28
        Size = 29
        Owner = 30
        GroupName = 31
        Revision = 32
        Reference = 33
        Comments = 34
        Status = 35
        Flags = 36
    End Enum

    Public Enum SortMode As Integer
        Unsorted = 0
        Ascending = 1
        Title = 2
        Created = 3
        Modified = 4
        Category = 5
        Author = 6
    End Enum

    Public Enum ViewMode As Integer
        Tree = 0
        List = 1
        Details = 2
        Search = 3
        Dependencies = 4
        FullScreen = 5
    End Enum

    Public Enum ItemState As Integer
        Unchanged = 0
        Title = 1
        NewItem = 2
        Code = 3
        Category = 4
        Description = 5
        Parent = 6
        Deleted = 7
        Pictures = 8
        Language = 9
        Dependencies = 10
        Keywords = 11
        Links = 12
        Rating = 13
        Notes = 14
        All = 15
    End Enum

    Public Enum ResultKind As Integer
        NewItem = 0
        Code = 1
        Folder = 2
        Title = 3
        Category = 4
        Description = 5
        Keywords = 6
        Author = 7
        Deleted = 8
        Comments = 9
        Links = 10
        Pictures = 11
        Failed = 12
    End Enum

#End Region

End Class
