' Handles in-place renaming of code-library tree nodes and moving them by drag-and-drop or copy
' and paste. A rename of a placeholder node tagged 99999998 first inserts an Items row and swaps
' the tag for the new identity; ApplyNodeLabel then writes the description, renames the item's
' .mht file and replaces the node with a re-keyed clone. Dragging stores the dragged node in
' _currentNode, and TreeDragDrop hands it to CopyNodes with the node under the mouse. MoveNodes
' rebuilds a sibling chain and its children under a destination and keeps
' _currentItem.collNodeKeys keyed by tag. Every database step reuses the shared _sqlText and
' LibraryConfig.Command.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.IO

Partial Public Class MainForm
Inherits System.Windows.Forms.Form
Implements ICodeLibraryView


	'Tree stuff - Used for moving tree nodes.


	' Inplace Editing
	' ===============
	Private Sub HandleNodeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs)

        ' Becomes True only once a placeholder node has been saved, so the cleanup block at the
        ' end keeps that node.
        Dim isNewNode As Boolean = False
        If Not (e.Label Is Nothing) Then

            ' Get the new text for the label 
            Dim newTitle As String = e.Label.Trim

            ' Test if the new text is really new and not just resubmitting the old text
            If newTitle = e.Node.Text.Trim OrElse newTitle = "" Then
                ' A blank or unchanged label is cancelled; a placeholder node edited this way is
                ' removed by the cleanup block below.
                e.CancelEdit = True

            Else

                ' If new node, add to SQL first
                If CInt(e.Node.Tag) = 99999998 Then

                    ' Add a node to SQL
                    ' ============================
                    _sqlText = "INSERT INTO [dbo].[Items" & LibraryConfig.ConnectionPrefix & "] (Description, iSort , ParentID, Syntax) VALUES ('_New Code item', " & 99999998 & ", " & CInt(e.Node.Parent.Tag) & ", " & System.Array.IndexOf(LibraryConfig.Names, _currentItem.syntax) & ")"
                    ' The row starts with iSort 99999998 and its parent's ID; Syntax is the
                    ' position of the item's syntax in LibraryConfig.Names, or -1 if it is not
                    ' there.
                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    ' Read the id to the current tag
                    ' ==============================
                    LibraryConfig.Command = New SqlCommand("SELECT @@IDENTITY", LibraryConfig.Connection)
                    ' @@IDENTITY is read on the same connection straight after the insert; the ID
                    ' is stored as a string, so later code converts it with CInt.
                    e.Node.Tag = LibraryConfig.Command.ExecuteScalar().ToString()

                    ' Create the sort address for related files
                    _sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET iSort = " & CInt(e.Node.Tag) & " WHERE ID = " & CInt(e.Node.Tag) & ";"
                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    ' Update the parent
                    ' =================
                    If CInt(e.Node.Parent.Tag) <> 0 Then
                        _sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET bChild = 0 WHERE ID = " & CInt(e.Node.Parent.Tag) & ";"
                        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                        LibraryConfig.Command.ExecuteNonQuery()
                        LibraryConfig.Command.Dispose()
                    End If

                    ReloadCodeItems()
                    isNewNode = True
                    RestoreSelectedTab("0")
                End If

                ApplyNodeLabel(isNewNode, newTitle, e)
            End If
        End If

        ' Remove a new node that was not saved
        If e.Node.Tag Is Nothing OrElse CInt(e.Node.Tag) = 99999998 Then
            If Not (isNewNode AndAlso e.CancelEdit) Then
                Dim parent As TreeNode = e.Node.Parent
                e.Node.Remove()
                ' A non-root parent left with no children gets image indexes 5 and 6.
                If CInt(parent.Tag) > 0 AndAlso parent.LastNode Is Nothing Then
                    parent.ImageIndex = 5
                    parent.SelectedImageIndex = 6
                End If
            End If
        End If

	End Sub

	' Update the database to reflect the new node name 	
	Private Sub ApplyNodeLabel(ByVal isNew As Boolean, ByVal newTitle As String, ByRef e As NodeLabelEditEventArgs)
		Dim newPath As String

		' The title goes in as a parameter; the ID comes from the node's tag.
		_sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET Description = @Description WHERE ID = " & CInt(e.Node.Tag) & ";"
		LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
		LibraryConfig.Command.Parameters.AddWithValue("@Description", newTitle)
		LibraryConfig.Command.ExecuteNonQuery()
		If Not LibraryConfig.Command Is Nothing Then
			LibraryConfig.Command.Dispose()
		End If

		' Enable Human readable Item updates
		lblDescription.Text = newTitle

		' ======================================================================================================
		' update MHT file name
		If Not isNew AndAlso File.Exists(_filePath) Then
			newPath = BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & e.Node.Tag.ToString & "-" & InvalidCharPattern.Replace(lblDescription.Text, "_") & ".mht"
			' File.Move throws if the target already exists, so any file at the new name is
			' deleted first.
			If File.Exists(newPath) Then
				File.Delete(newPath)
			End If
			File.Move(_filePath, newPath)
			_currentUrl = BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & e.Node.Tag.ToString & "-" & InvalidCharPattern.Replace(lblDescription.Text, "_") & ".mht"
		End If
		' ======================================================================================================

		Try
			' Cancelling stops the tree from applying e.Label itself, because the text is set
			' explicitly further down.
			e.CancelEdit = True
		Catch ex As NullReferenceException
			' Mono ends the tree's label edit here and fails when none is open (Properties dialog).
		End Try

		' Update the Related files Node
		If Not (isNew OrElse e.Node.LastNode Is Nothing) Then
			_currentItem.lvRoot.BeginUpdate()
			Dim i As Integer
			For i = 0 To _currentItem.lvRoot.Items.Count - 1
				If _currentItem.lvRoot.Items(i).SubItems(1).Text = e.Node.Text Then
					_currentItem.lvRoot.Items(i).SubItems(1).Text = newTitle
				End If
			Next
			_currentItem.lvRoot.EndUpdate()
		End If

		' Update the tree node
		tvCodeItems.BeginUpdate()
		e.Node.Text = newTitle
		sbpTreeNode.Text = e.Node.FullPath
		Me.Text = LibraryConfig.Title & " - " & sbpTreeNode.Text
		' _filePath is rebuilt with the same pattern so it points at the renamed file.
		_filePath = BasePath & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & e.Node.Tag.ToString & "-" & InvalidCharPattern.Replace(lblDescription.Text, "_") & ".mht"

		tvCodeItems.LabelEdit = False
		' The parent is captured before the original node is removed, because Parent is lost after
		' removal.
		Dim newNode As TreeNode = CType(SelectedNode.Clone, TreeNode)
		If Not isNew Then
			_currentNode = tvCodeItems.SelectedNode.Parent
		End If
		' The AfterSelect handler is detached during removal so that removing the node does not
		' run OnCodeItemsSelect.
		RemoveHandler tvCodeItems.AfterSelect, AddressOf OnCodeItemsSelect
		SelectedNode.Remove()
		AddHandler tvCodeItems.AfterSelect, AddressOf OnCodeItemsSelect

		If isNew Then
			tvCodeItems.SelectedNode.Nodes.Add(newNode)
			PopulateListFromNode(_currentItem, newNode, True, Now.ToString)
		Else
			_currentNode.Nodes.Add(newNode)
			' The old key is dropped here and the same tag is added again for the clone at the
			' end.
			_currentItem.collNodeKeys.Remove(CStr(e.Node.Tag))
			UpdateNodeText(e.Node, newTitle)
			UpdateSearchItemText(e.Node, _currentItem.Title, newTitle)
			UpdateBookmarkText(e.Node, _currentItem.Title, newTitle)
		End If
		tvCodeItems.EndUpdate()

		_currentItem.collNodeKeys.Add(newNode, CStr(e.Node.Tag))
		tvCodeItems.SelectedNode = newNode
	End Sub

	Private Sub HandleItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs)

        ' Both fields hold the dragged node; TreeDragDrop later uses _currentNode as the source.
        _currentNode = CType(e.Item, TreeNode)
        _dragItemNode = CType(e.Item, TreeNode)

        ' Set the drag image
        ' ==================
        If Not (_currentNode Is Nothing) Then

            ' Nodes without a tag, or with tag 0 (the root), cannot be dragged.
            If _currentNode.Tag Is Nothing Then
                Return
            End If

            If CInt(_currentNode.Tag) = 0 Then
                Return
            End If

            _imageDrag.Imagelist = imageList2
            ' An ImageIndex of -1 falls back to the tree's default image; the drag image is offset
            ' by -8,-8.
            If _currentNode.ImageIndex = -1 Then
                _imageDrag.StartDrag(Me.tvCodeItems.ImageIndex, -8, -8)
            Else
                _imageDrag.StartDrag(_currentNode.ImageIndex, -8, -8)
            End If
            ' DoDragDrop returns only after the drop or cancel, so CompleteDrag runs after the
            ' drag ends.
            DoDragDrop(e.Item, DragDropEffects.Move)
            _imageDrag.CompleteDrag()
        End If

	End Sub

	Private Sub TreeDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Any drag entering the tree is accepted as a move.
        e.Effect = DragDropEffects.Move

    End Sub


	Private Sub TreeDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        Dim targetPoint As Point
        Dim targetNode As TreeNode

        ' Determine whether the dragged data is a TreeNode instance.
        If (e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True)) Then

            _imageDrag.HideDragImage(True)

            ' Select the node at the mouse position.
            targetPoint = Me.tvCodeItems.PointToClient(New Point(e.X, e.Y))
            ' Drop coordinates are screen-based and converted to client coordinates; GetNodeAt
            ' gives Nothing when no node is under the point.
            targetNode = Me.tvCodeItems.GetNodeAt(targetPoint)

            SelectedNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            ' The node to copy is _currentNode from HandleItemDrag, not the object read from
            ' e.Data.
            CopyNodes(_currentNode, targetNode)
        End If
    End Sub


    Private Sub CopyNodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

		_copiedNode = tvCodeItems.SelectedNode
		' Menu command 5 is the paste command, enabled only while a node is held for copying.
		CodeItemsMenu.MenuCommands(5).Enabled = True

    End Sub

    Private Sub PasteNodeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)

    	' Paste the currently-copied node as a child of the selected node
            If (_copiedNode.TreeView IsNot Nothing) Then
          		Me.SelectedNode = _copiedNode
            	CopyNodes(_copiedNode, Me.tvCodeItems.SelectedNode)
          	Else
     			MessageBox.Show("Cannot copy node: Cannot read from the source node.", "Error Copying Node", MessageBoxButtons.OK, MessageBoxIcon.Error)
       		End If
		' Paste is disabled after every attempt, so each copy allows one paste.
		CodeItemsMenu.MenuCommands(5).Enabled = False

    End Sub

	''' <summary>
	''' Each node from sourceNode through its later siblings is rebuilt under destinationNode with
	''' the same text and tag and re-registered in collNodeKeys. With IsSubordinateFile True, only
	''' the first node is moved and its tag is returned; otherwise the function ends without a
	''' Return and gives Nothing.
	''' </summary>
	Private Function MoveNodes(ByVal sourceNode As TreeNode, ByVal destinationNode As TreeNode, Optional ByVal IsSubordinateFile As Boolean = False) As String
		' Clone the source node and add it as a child of the destination node

		Do While sourceNode IsNot Nothing
            _statusReporter.ShowWait("Move " & sourceNode.Text & "...")

            _currentItem.collNodeKeys.Remove(CStr(sourceNode.Tag))
            Dim newNode As TreeNode = destinationNode.Nodes.Add(sourceNode.Text)
            newNode.Tag = sourceNode.Tag
            _currentItem.collNodeKeys.Add(newNode, CStr(sourceNode.Tag))
            ' ProcessRootNode is called on each rebuilt node as it is created.
            ProcessRootNode(newNode)

            If IsSubordinateFile Then
            	sourceNode = Nothing
			 	Return newNode.Tag.ToString
			End If

			 ' If the current node has children, move and attach them before processing the next element
            If sourceNode.Nodes IsNot Nothing AndAlso sourceNode.Nodes.Count > 0 Then
				' Passing the first child moves the whole child chain, because the recursive call
				' walks NextNode from there.
				Dim subNode As TreeNode = sourceNode.Nodes.Item(0)
				' The lookup by tag returns newNode, which was just registered under that key.
				Dim childNode As TreeNode = CType(_currentItem.collNodeKeys(CStr(newNode.Tag)), TreeNode)
				Dim isSubFile As Boolean = False
				MoveNodes(subNode, childNode, isSubFile)
            End If
            ' The loop ends when the last sibling has been moved.
            sourceNode = sourceNode.NextNode
        Loop
    End Function

End Class
