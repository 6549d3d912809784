' Runs keyword searches across one or more item tables and manages the bookmark list on the main
' form. RunSearch builds one SELECT per table suffix from the option flags, binds the criteria as
' a single parameter, and streams each matching row into lvSearch through AddListItem. The
' bookmark handlers read and set the Bookmark column of the item behind the selected tree node,
' mirror it in lvBookmarks, and enable menu commands from the selection and list counts. All
' database work shares LibraryConfig.Command, Reader and Connection, so each step closes the
' reader before the next command runs and disposes the command afterwards.
Imports System.Data.SqlClient
Imports Crownwood.Magic.Docking
Imports Crownwood.Magic.Menus
Imports UtilityLibrary.WinControls

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Windows Form Designer generated code "

#End Region


    '***********************************************************************************************************************************
#Region " Search Form Code "

    ''' <summary>
    ''' Each entry in al is a table suffix appended to "Items", and to "Files" or "Web" for joins.
    ''' When ht is Nothing, only Description and NotesText are searched by substring; otherwise ht
    ''' supplies the flags File, Web, Whole, Notes, Code and Create, plus the two picker dates. An
    ''' empty criteria only brings the search panel forward.
    ''' </summary>
    Private Sub RunSearch(ByVal sCriteria As String, ByVal al As ArrayList, Optional ByVal ht As Hashtable = Nothing)

        Dim ii As Integer
        Dim sTable As String
        _searchContent.BringToFront()

        If sCriteria <> "" Then
            ' Returning here, before ShowWait, means no wait status is left open that would need a
            ' Closer call.
            If al.Count < 1 Then Return
            _statusReporter.ShowWait("Searching...")
            Dim comboBoxItems As System.Windows.Forms.ComboBox.ObjectCollection = tcbSearch.Items
            ' The criteria goes to the top of the combo history only when it is not already
            ' listed, so repeated searches add no duplicates.
            Dim index As Integer = comboBoxItems.IndexOf(sCriteria)
            If index = -1 Then
                comboBoxItems.Insert(0, sCriteria)
            End If
            comboBoxItems = Nothing
            ' ii counts rows across every table and feeds the "found" total in the title.
            ii = 0
            lvSearch.Items.Clear()
            lvSearch.Invalidate()
            lvSearch.BeginUpdate()
            For Each o As Object In al
                sTable = CStr(o)
                _statusReporter.ShowWait(sTable & " Searching...")
                _sqlText = "SELECT DISTINCT a.ID, a.Description, a.bChild, a.DateAdded FROM "
                If ht Is Nothing Then
                    _sqlText &= "[Items" & sTable & "] a"
                    _sqlText &= " WHERE a.Description LIKE '%' + @Criteria + '%'"
                    _sqlText &= " OR a.NotesText LIKE '%' + @Criteria + '%'"
                Else
                    ' Parentheses wrap the joins. With File and Web both set this gives "([ItemsX]
                    ' a LEFT OUTER JOIN [FilesX] b ON a.ID = b.CodeID) LEFT OUTER JOIN [WebX] c ON
                    ' a.ID = c.CodeID". With Web alone the closing parenthesis comes after the Web
                    ' join instead.
                    If Not CBool(ht("File")) AndAlso Not CBool(ht("Web")) Then
                        _sqlText &= "[Items" & sTable & "] a"
                    Else
                        _sqlText &= "([Items" & sTable & "] a"
                        If CBool(ht("File")) Then
                            _sqlText &= " LEFT OUTER JOIN [Files" & sTable & "] b ON a.ID = b.CodeID)"
                        End If
                        If CBool(ht("Web")) Then
                            _sqlText &= " LEFT OUTER JOIN [Web" & sTable & "] c ON a.ID = c.CodeID"
                            If Not CBool(ht("File")) Then
                                _sqlText &= ")"
                            End If
                        End If
                    End If
                    ' This opening parenthesis is closed after the OR group, so the optional date
                    ' condition applies to the whole group and not just its last term.
                    _sqlText &= " WHERE ("
                    If CBool(ht("Whole")) Then
                        ' Whole-word mode uses four patterns per column: the word in the middle,
                        ' at the start, at the end, or as the entire value, each bounded by a
                        ' non-letter. For "loop", the values "a loop here", "loop end", "for loop"
                        ' and "loop" all match, but "loops" does not.
                        _sqlText &= "a.Description LIKE '%[^a-z]' + @Criteria + '[^a-z]%'"
                        _sqlText &= " OR a.Description LIKE @Criteria + '[^a-z]%'"
                        _sqlText &= " OR a.Description LIKE '%[^a-z]' + @Criteria"
                        _sqlText &= " OR a.Description LIKE @Criteria"
                        If CBool(ht("Notes")) Then
                            _sqlText &= " OR a.NotesText LIKE '%[^a-z]' + @Criteria + '[^a-z]%'"
                            _sqlText &= " OR a.NotesText LIKE @Criteria + '[^a-z]%'"
                            _sqlText &= " OR a.NotesText LIKE '%[^a-z]' + @Criteria"
                            _sqlText &= " OR a.NotesText LIKE @Criteria"
                        End If
                        If CBool(ht("Code")) Then
                            _sqlText &= " OR a.Code LIKE '%[^a-z]' + @Criteria + '[^a-z]%'"
                            _sqlText &= " OR a.Code LIKE @Criteria + '[^a-z]%'"
                            _sqlText &= " OR a.Code LIKE '%[^a-z]' + @Criteria"
                            _sqlText &= " OR a.Code LIKE @Criteria"
                        End If
                        If CBool(ht("File")) Then
                            _sqlText &= " OR b.Description LIKE '%[^a-z]' + @Criteria + '[^a-z]%'"
                            _sqlText &= " OR b.Description LIKE @Criteria + '[^a-z]%'"
                            _sqlText &= " OR b.Description LIKE '%[^a-z]' + @Criteria"
                            _sqlText &= " OR b.Description LIKE @Criteria"
                        End If
                        If CBool(ht("Web")) Then
                            _sqlText &= " OR c.Description LIKE '%[^a-z]' + @Criteria + '[^a-z]%'"
                            _sqlText &= " OR c.Description LIKE @Criteria + '[^a-z]%'"
                            _sqlText &= " OR c.Description LIKE '%[^a-z]' + @Criteria"
                            _sqlText &= " OR c.Description LIKE @Criteria"
                            _sqlText &= " OR c.TextBody LIKE '%[^a-z]' + @Criteria + '[^a-z]%'"
                            _sqlText &= " OR c.TextBody LIKE @Criteria + '[^a-z]%'"
                            _sqlText &= " OR c.TextBody LIKE '%[^a-z]' + @Criteria"
                            _sqlText &= " OR c.TextBody LIKE @Criteria"
                        End If
                    Else
                        ' Substring mode puts the criteria between wildcards, so "loop" also
                        ' matches "loops" and "whileloop".
                        _sqlText &= "a.Description LIKE '%' + @Criteria + '%'"
                        If CBool(ht("Notes")) Then
                            _sqlText &= " OR a.NotesText LIKE '%' + @Criteria + '%'"
                        End If
                        If CBool(ht("Code")) Then
                            _sqlText &= " OR a.Code LIKE '%' + @Criteria + '%'"
                        End If
                        If CBool(ht("File")) Then
                            _sqlText &= " OR b.Description LIKE '%' + @Criteria + '%'"
                        End If
                        If CBool(ht("Web")) Then
                            _sqlText &= " OR c.Description LIKE '%' + @Criteria + '%'"
                            _sqlText &= " OR c.TextBody LIKE '%' + @Criteria + '%'"
                        End If
                    End If
                    _sqlText &= ")" 'close parenthesis
                    ' The range runs from midnight on the first picker's date to 23:59:59 on the
                    ' second picker's date. BETWEEN makes both ends inclusive, so equal dates
                    ' cover that single day.
                    If CBool(ht("Create")) Then
                        _sqlText &= " AND (a.DateAdded BETWEEN '" & CDate(ht("DateTimePicker1")).Date & " 00:00:00' AND '" & CDate(ht("DateTimePicker2")).Date & " 23:59:59')"
                    End If
                End If

                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                ' One parameter serves every @Criteria occurrence in the text. The value bound is
                ' the output of EscapeLikePattern, not the raw criteria.
                LibraryConfig.Command.Parameters.Add(New SqlParameter("@Criteria", EscapeLikePattern(sCriteria)))
                ' A failing table shows a message box, and the loop then goes on to the next
                ' table.
                Try
                    LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader
                    While LibraryConfig.Reader.Read
                        ' The table suffix is passed as the item's second value, so results from
                        ' different tables can be told apart.
                        AddListItem(lvSearch, LibraryConfig.Reader("Description").ToString, sTable, LibraryConfig.Reader("DateAdded").ToString, _
                            CInt(LibraryConfig.Reader("ID")), CBool(LibraryConfig.Reader("bChild")))
                        ii += 1
                    End While
                Catch rc As Exception
                    MessageBox.Show(rc.Message, "[" & rc.Source & "] Error! :-(" _
                                    , MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                ' The reader is closed and the command disposed for each table, even after an
                ' error, so the next table's ExecuteReader can run on the same connection.
                If LibraryConfig.Reader IsNot Nothing Then LibraryConfig.Reader.Close()
                If LibraryConfig.Command IsNot Nothing Then LibraryConfig.Command.Dispose()
            Next
            ' For example, three hits for "loop" give a title of "<search text> : loop - 3 found".
            _searchContent.FullTitle = LibraryConfig.Store.GetText("search") & " : " & sCriteria & " - " & ii & " found"
            ' This ends the BeginUpdate batch started before the loop.
            lvSearch.EndUpdate()
            Me._statusReporter.Closer(Me)
            tcbSearch.Focus()
        End If
    End Sub

    '************************************************************************************************************************************
    ' Bookmarks Code Here
    '************************************************************************************************************************************

    Protected Sub UpdateBookmarkMenuState(ByVal sender As Object, ByVal e As EventArgs)

        ' This handler enables the sending menu command only while at least one bookmark is
        ' selected.
        Dim menuItem As MenuCommand = DirectCast(sender, MenuCommand)
        'we should change their enabled/disabled status as apprpriate...
        Dim Enabled As Integer = lvBookmarks.SelectedItems.Count
        Select Case Enabled
            Case Is > 0 : menuItem.Enabled = True
            Case Else : menuItem.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' The menu opens only on a right click. Command 0 needs the click to land on an item, and
    ''' command 1 needs a non-empty list. Both also require LibraryConfig.IsEnabled.
    ''' </summary>
    Private Sub ShowBookmarkContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim item As ListView = CType(sender, ListView)
            If lvBookmarks.GetItemAt(e.X, e.Y) IsNot Nothing Then
                _bookmarkPopupMenu.MenuCommands.Item(0).Enabled = LibraryConfig.IsEnabled
            Else
                _bookmarkPopupMenu.MenuCommands.Item(0).Enabled = False
            End If
            If lvBookmarks.Items.Count <> 0 Then _bookmarkPopupMenu.MenuCommands(1).Enabled = LibraryConfig.IsEnabled Else _bookmarkPopupMenu.MenuCommands(1).Enabled = False

            ' The click point is in ListView client coordinates, so it is converted to screen
            ' coordinates for TrackPopup.
            _bookmarkPopupMenu.TrackPopup(item.PointToScreen(New Point(e.X, e.Y)))
        End If
    End Sub

    ''' <summary>
    ''' This needs a selected node whose Tag holds the item ID. If the item is not already flagged,
    ''' it sets Bookmark = 1 and adds a list entry only when exactly one row was updated. An already
    ''' flagged item only produces a warning.
    ''' </summary>
    Private Sub AddBookmark(ByVal sender As Object, ByVal e As EventArgs)
        Dim bExisting As Boolean, t As String
        If tvCodeItems.SelectedNode Is Nothing Then Return
        If tvCodeItems.SelectedNode.Tag Is Nothing Then Return
        _bookmarksPanel.BringToFront()
        ' The table name follows the same "Items" plus suffix convention as the search, here using
        ' LibraryConfig.ConnectionPrefix.
        LibraryConfig.Command = New SqlCommand("SELECT Bookmark, DateAdded FROM [Items" & LibraryConfig.ConnectionPrefix & "] WHERE ID =" & CInt(tvCodeItems.SelectedNode.Tag), LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.Default)
        If LibraryConfig.Reader.Read() Then
            bExisting = CBool(LibraryConfig.Reader("Bookmark"))
            t = CStr(LibraryConfig.Reader("DateAdded"))
        End If
        ' The reader must be closed before the UPDATE runs on the shared connection.
        If LibraryConfig.Reader IsNot Nothing Then LibraryConfig.Reader.Close()
        If bExisting = False Then
            LibraryConfig.Command = New SqlCommand("UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET Bookmark = 1 WHERE ID =" _
                & CInt(tvCodeItems.SelectedNode.Tag), LibraryConfig.Connection)
            Try
                If LibraryConfig.Command.ExecuteNonQuery() = 1 Then
                    ' The last argument is True when the node has no child nodes. The list's
                    ' second value comes from _currentItem.Title.
                    AddListItem(lvBookmarks, tvCodeItems.SelectedNode.Text, _currentItem.Title, _
                        t, CInt(tvCodeItems.SelectedNode.Tag), CType(tvCodeItems.SelectedNode.LastNode Is Nothing, Boolean))
                    ' This menu command is enabled once a bookmark exists. DeleteAllBookmarksClick
                    ' disables it again when the list becomes empty.
                    _menuControl.MenuCommands(1).MenuCommands(9).Enabled = True
                End If
            Catch rc As Exception
                MessageBox.Show(rc.Message.ToString(), "New Bookmark...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Else
            MessageBox.Show("[" & tvCodeItems.SelectedNode.Text & "]" & vbCrLf & "A bookmark to this item is already present!" _
                , "New Bookmark...", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        If LibraryConfig.Command IsNot Nothing Then LibraryConfig.Command.Dispose()
    End Sub

    Private Sub DeleteBookmarkClick(ByVal sender As Object, ByVal e As EventArgs)
        ' This reuses the Delete-key handler by passing it a synthesized Keys.Delete event, so it
        ' acts on the current selection.
        DeleteBookmarks(lvBookmarks, New KeyEventArgs(Windows.Forms.Keys.Delete))
    End Sub

    'our context menu click events
    Private Sub DeleteAllBookmarksClick(ByVal sender As Object, ByVal e As EventArgs) 'delete all bookmarks
        _bookmarksPanel.BringToFront()
        lvBookmarks.BeginUpdate()
        ' Every item is selected so that the Delete-key path in DeleteBookmarks covers the whole
        ' list.
        For i As Integer = 0 To lvBookmarks.Items.Count - 1
            lvBookmarks.Items(i).Selected = True
        Next
        lvBookmarks.EndUpdate()
        DeleteBookmarks(lvBookmarks, New KeyEventArgs(Windows.Forms.Keys.Delete))
        ' If no items remain, the bookmark menu command is disabled. If some items survive the
        ' delete, their selection is cleared instead.
        Select Case lvBookmarks.Items.Count
            Case 0 : _menuControl.MenuCommands(1).MenuCommands(9).Enabled = False
            Case Else
                lvBookmarks.BeginUpdate()
                lvBookmarks.SelectedItems.Clear()
                lvBookmarks.EndUpdate()
        End Select
    End Sub


#End Region

End Class
