' Deletes tree nodes from a code library and exports subtrees. A section node (tag 0) takes its
' page files, its per-section tables, its CodeTable row and its config entry with it. An item node
' takes its own Items row and page file, plus those of every descendant. CollectCheckedNodes
' flattens a subtree parent-first into an array, which both item deletion and XML export walk.
' SaveNodeOrder walks the tree in the same order to renumber iSort. The methods share
' _currentNode, _currentItem, _sqlText and LibraryConfig.Command, which is replaced for each
' statement, so these calls must run one at a time.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports ICSharpCode.TextEditor

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The confirmation is asked before the tag is checked. A No answer still runs BeginUpdate and
    ''' EndUpdate and sets _currentNode, but deletes nothing.
    ''' </summary>
    Private Sub DeleteSelectedNode(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim aErr As DialogResult

        aErr = MessageBox.Show("Are you sure you want to delete?", "Confirm Node Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

        tvCodeItems.BeginUpdate()

        _currentNode = tvCodeItems.SelectedNode

        ' Tag 0 marks the section node. Every other tag is an item ID in the section's Items
        ' table.
        If CInt(_currentNode.Tag) = 0 Then

            If aErr = DialogResult.Yes Then

                Dim sSectionList As String

                ' The prefix is read before CloseDocument runs. It is the suffix of each
                ' per-section table name and the key used in CodeTable and the config file.
                sSectionList = LibraryConfig.ConnectionPrefix

                CloseDocument(True, "", True)

                Thread.Sleep(500)

                Dim sObjects() As String

                ' CloseDocument has moved the current prefix off this section, so the kept name is
                ' used. Page files are named with the cleaned prefix, "-", the item ID and "-", so
                ' those of a section whose name starts with this one's and a hyphen are kept.
                sObjects = Directory.GetFiles(BasePath, InvalidCharPattern.Replace(sSectionList, "_") & "-*.mht")

                For Each sObject As String In sObjects

                    Try
                        ' The regex requires digits and a hyphen right after the prefix. For a
                        ' section "A", the file "A-3-x.mht" is deleted, while "A-B-3-x.mht" does
                        ' not match and stays. Delete failures are swallowed, so a locked file
                        ' does not stop the section from being dropped.
                        If Regex.IsMatch(Path.GetFileName(sObject), "^" & Regex.Escape(InvalidCharPattern.Replace(sSectionList, "_")) & "-\d+-") Then File.Delete(sObject)
                    Catch ex As Exception

                    End Try

                Next

                ' The steps run in order: five tables with Items last, then the CodeTable row, the
                ' in-memory section list and the config file. If any step throws, the message box
                ' shows and every later step is skipped.
                Try

                    LibraryConfig.Command = New SqlCommand("DROP TABLE [Depend" & sSectionList & "]", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    LibraryConfig.Command = New SqlCommand("DROP TABLE [Files" & sSectionList & "]", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    LibraryConfig.Command = New SqlCommand("DROP TABLE [Pics" & sSectionList & "]", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    LibraryConfig.Command = New SqlCommand("DROP TABLE [Web" & sSectionList & "]", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    LibraryConfig.Command = New SqlCommand("DROP TABLE [Items" & sSectionList & "]", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    ' The name is sent as a string literal with apostrophes doubled, whereas in
                    ' the DROP statements it sits inside brackets.
                    LibraryConfig.Command = New SqlCommand("DELETE FROM [CodeTable] WHERE TableName = '" & sSectionList.Replace("'", "''") & "'", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    DataLoader.RemoveSectionItem(sSectionList)

                    ' The config is reloaded from disk before it is edited, and Save then writes
                    ' the whole document back.
                    LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
                    LibraryConfig.ConfigNode = LibraryConfig.ConfigDocument.DocumentElement

                    Dim i As Integer

                    With LibraryConfig.ConfigNode

                        ' XPathLiteral quotes the name for the predicate. Every DB element
                        ' carrying that name attribute is matched, so duplicate entries are
                        ' removed too.
                        LibraryConfig.ConfigNodes = .SelectNodes("/CodeLib/DB[@name=" & LibraryConfig.XPathLiteral(sSectionList) & "]")

                        For i = 0 To LibraryConfig.ConfigNodes.Count - 1
                            LibraryConfig.ConfigNodes.Item(i).ParentNode.RemoveChild(LibraryConfig.ConfigNodes(i))
                        Next

                    End With

                    LibraryConfig.ConfigDocument.Save(LibraryConfig.ConfigPath)

                Catch ex As Exception
                    MessageBox.Show(ex.Message.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

            End If

        ElseIf aErr = DialogResult.Yes Then

            ' Item branch: the selected node and all of its descendants are deleted row by row.
            _statusReporter.ShowWait("Please Wait...")

            ClearOpenItems()

            Try

                Dim sLines() As String
                Dim tnNodes() As TreeNode
                Dim iNode As Integer

                ' LastNode is set only when the node has children, so this branch handles a
                ' subtree.
                If Not _currentNode.LastNode Is Nothing Then

                    ' GetNodeCount(True) counts all descendants, and ReDim gives one more slot for
                    ' the node itself. For a node with two children, one of which has a child, the
                    ' count is 3 and the slots run from 0 to 3.
                    ReDim tnNodes(_currentNode.GetNodeCount(True))

                    tnNodes(0) = _currentNode
                    iNode = 0

                    ' Starting at the first child is enough, because CollectCheckedNodes follows
                    ' NextNode across the siblings and descends into each one. With bChecked False
                    ' every node is added, so iNode ends at 3 in the example above.
                    CollectCheckedNodes(_currentNode.Nodes(0), tnNodes, iNode, False)

                    ' Trims the array to the filled slots, so the loop visits the parent first and
                    ' then the descendants in pre-order.
                    ReDim Preserve tnNodes(iNode)

                    For Each tnNode As TreeNode In tnNodes

                        Try
                            ' The description is fetched only to rebuild the page file name. If no
                            ' row exists, ToString on the Nothing result throws, and the empty
                            ' Catch lets the row delete below go ahead.
                            ReDim sLines(4)
                            sLines(0) = "SELECT [Description] FROM [Items"
                            sLines(1) = LibraryConfig.ConnectionPrefix
                            sLines(2) = "] WHERE ID = "
                            ' CInt makes the ID in the SQL an integer. A tag that is not numeric
                            ' throws here.
                            sLines(3) = CStr(CInt(tnNode.Tag))
                            sLines(4) = ""
                            _sqlText = String.Concat(sLines)

                            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)

                            Dim sCmd() As String
                            ReDim sCmd(6)
                            sCmd(0) = BasePath
                            sCmd(1) = InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_")
                            sCmd(2) = "-"
                            sCmd(3) = tnNode.Tag.ToString
                            sCmd(4) = "-"
                            sCmd(5) = InvalidCharPattern.Replace(LibraryConfig.Command.ExecuteScalar.ToString, "_")
                            sCmd(6) = ".mht"
                            ' The name is BasePath, cleaned prefix, "-", ID, "-", cleaned
                            ' description and ".mht". For prefix Net, ID 42 and description Sort,
                            ' that gives BasePath & "Net-42-Sort.mht". BasePath is joined without
                            ' a separator, so it must end with one.
                            Dim sCmds As String = String.Concat(sCmd)

                            File.Delete(sCmds)

                        Catch ex As Exception

                        Finally
                            ' Disposes the lookup command even when the lookup or the delete
                            ' failed.
                            LibraryConfig.Command.Dispose()
                        End Try

                        ReDim sLines(4)
                        sLines(0) = "DELETE FROM [Items"
                        sLines(1) = LibraryConfig.ConnectionPrefix
                        sLines(2) = "] WHERE ID = "
                        sLines(3) = CStr(CInt(tnNode.Tag))
                        sLines(4) = ""
                        _sqlText = String.Concat(sLines)

                        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                        LibraryConfig.Command.ExecuteNonQuery()
                        LibraryConfig.Command.Dispose()

                        RemoveNodeItems(_currentItem, tnNode)
                        SyncSearchItems(tnNode, _currentItem.Title)
                        RemoveBookmarkByText(tnNode, _currentItem.Title)

                        ' collNodeKeys is keyed by the tag string. A missing key throws and sends
                        ' control to the outer Catch, which stops the remaining nodes.
                        _currentItem.collNodeKeys.Remove(CStr(tnNode.Tag))

                    Next

                Else

                    Try
                        ReDim sLines(4)
                        sLines(0) = "SELECT [Description] FROM [Items"
                        sLines(1) = LibraryConfig.ConnectionPrefix
                        sLines(2) = "] WHERE ID = "
                        sLines(3) = CStr(CInt(_currentNode.Tag))
                        sLines(4) = ""
                        _sqlText = String.Concat(sLines)

                        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)

                        Dim sCmd() As String
                        ReDim sCmd(6)
                        sCmd(0) = BasePath
                        sCmd(1) = InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_")
                        sCmd(2) = "-"
                        sCmd(3) = _currentNode.Tag.ToString
                        sCmd(4) = "-"
                        sCmd(5) = InvalidCharPattern.Replace(LibraryConfig.Command.ExecuteScalar.ToString, "_")
                        sCmd(6) = ".mht"

                        File.Delete(String.Concat(sCmd))

                    Catch ex As Exception

                    Finally
                        LibraryConfig.Command.Dispose()
                    End Try

                    ReDim sLines(4)
                    sLines(0) = "DELETE FROM [Items"
                    sLines(1) = LibraryConfig.ConnectionPrefix
                    sLines(2) = "] WHERE ID = "
                    sLines(3) = CStr(CInt(_currentNode.Tag))
                    sLines(4) = ""
                    _sqlText = String.Concat(sLines)

                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()

                    _currentItem.collNodeKeys.Remove(CStr(_currentNode.Tag))

                    RemoveNodeItems(_currentItem, _currentNode)
                    SyncSearchItems(_currentNode, _currentItem.Title)
                    RemoveBookmarkByText(_currentNode, _currentItem.Title)

                End If

                ' The parent's child state is checked only when the parent is not the section
                ' node. The deleted rows are already gone, so the query sees only the children
                ' that remain.
                If CInt(_currentNode.Parent.Tag) <> 0 Then

                    ReDim sLines(4)
                    sLines(0) = "SELECT ID FROM [Items"
                    sLines(1) = LibraryConfig.ConnectionPrefix
                    sLines(2) = "] WHERE ParentID = "
                    sLines(3) = CStr(CInt(_currentNode.Parent.Tag))
                    sLines(4) = ""
                    _sqlText = String.Concat(sLines)

                    Dim oCmd As Object = Nothing

                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    oCmd = LibraryConfig.Command.ExecuteScalar

                    ' ExecuteScalar returns Nothing when no row matches. The parent then has no
                    ' children left, so it is marked bChild = 1 and given the leaf icons 5 and 6,
                    ' matching SaveNodeOrder.
                    If oCmd Is Nothing Then
                        LibraryConfig.Command.Dispose()

                        ReDim sLines(4)
                        sLines(0) = "UPDATE [Items"
                        sLines(1) = LibraryConfig.ConnectionPrefix
                        sLines(2) = "] SET bChild = 1 WHERE ID = "
                        sLines(3) = CStr(CInt(_currentNode.Parent.Tag))
                        sLines(4) = ";"
                        _sqlText = String.Concat(sLines)

                        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                        LibraryConfig.Command.ExecuteNonQuery()
                        LibraryConfig.Command.Dispose()

                        _currentNode.Parent.ImageIndex = 5
                        _currentNode.Parent.SelectedImageIndex = 6

                    End If

                End If

                ' Closer is called on both the success path and the error path, so the wait
                ' display never stays open.
                _statusReporter.Closer()

            Catch ex As Exception
                _statusReporter.Closer()
                MessageBox.Show(ex.Message, String.Concat("[", ex.Source, "] Error! :-("), MessageBoxButtons.OK, MessageBoxIcon.Error)

            Finally
                ' The node leaves the tree in Finally. It disappears from view even when a
                ' database step failed and some of its rows remain.
                _currentNode.Remove()

            End Try

            ' Disposes whichever command was assigned last, including the child lookup left open
            ' when the parent still has children.
            If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()

        End If

        ' Runs on every path, including a No answer, pairing the BeginUpdate above.
        tvCodeItems.EndUpdate()

    End Sub

    ''' <summary>
    ''' LabelEdit is switched on for the whole tree first, because TreeNode.BeginEdit throws unless
    ''' the TreeView allows label editing.
    ''' </summary>
    Private Sub BeginNodeLabelEdit(ByVal sender As Object, ByVal e As System.EventArgs)

        tvCodeItems.LabelEdit = True
        SelectedNode = tvCodeItems.SelectedNode
        SelectedNode.BeginEdit()

    End Sub

    ''' <summary>
    ''' Pre-order walk along a sibling chain. iCount holds the last filled index and is incremented
    ''' before each store, so index 0 stays free for the caller. With bChecked True, an unchecked
    ''' node is skipped but its children are still visited. The array must have room for every node
    ''' added.
    ''' </summary>
    Public Shared Sub CollectCheckedNodes(ByVal tnNode As TreeNode, ByRef tnNodes() As TreeNode, ByRef iCount As Integer, ByVal bChecked As Boolean)

        While Not tnNode Is Nothing

            If bChecked AndAlso Not tnNode.Checked Then
                GoTo NextLoop
            End If

            iCount = iCount + 1
            tnNodes(iCount) = tnNode

NextLoop:
            If Not tnNode.Nodes Is Nothing AndAlso tnNode.Nodes.Count > 0 Then
                CollectCheckedNodes(tnNode.Nodes(0), tnNodes, iCount, bChecked)
            End If


            tnNode = tnNode.NextNode

        End While

    End Sub

    ''' <summary>
    ''' Numbers the subtree in pre-order through the ByRef counter, so the order is continuous
    ''' across levels. For a root with children A (which has child A1) and B, A gets 1, A1 gets 2
    ''' and B gets 3. ParentID is written from tnNode's tag. bChild is written as 0 for nodes with
    ''' children and 1 for leaves, and leaves also get icons 5 and 6.
    ''' </summary>
    Private Sub SaveNodeOrder(ByVal tnNode As TreeNode, ByRef iStart As Integer)

        Dim iNoNodes As Integer, iCount As Integer, tnNew As TreeNode
        iNoNodes = tnNode.GetNodeCount(False)

        iCount = 0

        ' iCount is still zero here, so this only checks whether tnNode has any children.
        If iNoNodes > iCount Then
            tnNew = tnNode.Nodes(0)
        Else
            tnNew = Nothing
        End If

        While Not tnNew Is Nothing

            iStart += 1

            If tnNew.GetNodeCount(False) > 0 Then

                _sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET iSort= " & iStart & ", ParentID = " & CInt(tnNode.Tag) & ", bChild = 0 WHERE ID=" & CInt(tnNew.Tag)
                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
                LibraryConfig.Command.Dispose()

                SaveNodeOrder(tnNew, iStart)

            Else

                _sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET iSort= " & iStart & ", ParentID = " & CInt(tnNode.Tag) & ", bChild = 1 WHERE ID=" & CInt(tnNew.Tag)
                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
                LibraryConfig.Command.Dispose()

                tnNew.ImageIndex = 5
                tnNew.SelectedImageIndex = 6

            End If

            tnNew = tnNew.NextNode

        End While

    End Sub

    Private Sub RefreshTree()

        _statusReporter.ShowWait("Please Wait...")
        Dim iStart As Integer, tnNode As TreeNode

        ' The node stored under key "0" is the section root. Its tag 0 becomes the ParentID of the
        ' top-level items.
        tnNode = CType(_currentItem.collNodeKeys("0"), TreeNode)

        iStart = 0

        SaveNodeOrder(tnNode, iStart)

        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If

        _statusReporter.Closer(Me)

    End Sub

    Private Sub ExportTree(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ftmpExportDialog As New ExportDialog

        With ftmpExportDialog

            If .ShowDialog() = DialogResult.OK Then

                Cursor.Current = Cursors.WaitCursor

                ' The current code and notes are saved first, so the export reads the latest edits
                ' from the database.
                SaveCodeToDatabase(Me.tacCode, Nothing)
                SaveNotes(rtbNotes, Nothing)

                .txtPath.Text = .txtPath.Text.Trim()

                Dim bCreated As Boolean = False

                Try

                    ' CreateDirectory does nothing when the folder already exists, so bCreated is
                    ' also True for an existing path. Only a failure shows the error and skips the
                    ' export.
                    Directory.CreateDirectory(.txtPath.Text.Trim())
                    bCreated = True

                Catch aErr As Exception
                    MessageBox.Show(aErr.Message.ToString(), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                End Try

                If bCreated Then
                    ' The XML option exports the selected subtree. Otherwise GeneratePage receives
                    ' the same dialog.
                    If .rbXML.Checked Then
                        ExportNodesToXml(ftmpExportDialog)
                    Else
                        GeneratePage(ftmpExportDialog)
                    End If
                End If

                Cursor.Current = Cursors.Default
            End If

        End With
        ' The dialog is disposed whichever button closed it.
        ftmpExportDialog.Dispose()

    End Sub

    ''' <summary>
    ''' Uses the same subtree collection as deletion: the selected node first, then its descendants
    ''' in pre-order. An exception from any node stops the remaining ones and shows a single
    ''' message.
    ''' </summary>
    Private Sub ExportNodesToXml(ByVal frmExport As ExportDialog)

        Dim tnNodes() As TreeNode
        Dim iNode As Integer

        Try

            If Not _currentNode.LastNode Is Nothing Then

                ReDim tnNodes(_currentNode.GetNodeCount(True))

                tnNodes(0) = _currentNode
                iNode = 0

                CollectCheckedNodes(_currentNode.Nodes(0), tnNodes, iNode, False)

                ReDim Preserve tnNodes(iNode)

                For Each tnNode As TreeNode In tnNodes
                    SaveNodeAsXml(frmExport, tnNode)
                Next

            Else
                SaveNodeAsXml(frmExport, _currentNode)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, String.Concat("[", ex.Source, "] Error! :-("), MessageBoxButtons.OK, MessageBoxIcon.Error)

        End Try

    End Sub

End Class
