' Handles the main form's editor commands: saving the code pane's text to the database, keeping
' the code toolbar, context menu and status bar in step with the editor, and the notes pane's
' edit, file, format, find and print commands. Edits to the code document set _codeModified
' through MarkCodeDirty. SaveCodeToDatabase writes only while that flag is set and the library
' config is enabled, then clears the flag and the undo history before UpdateCodeMenuState
' recomputes which items are enabled. Each notes handler performs one action on rtbNotes and then
' calls UpdateToolBarState, and often UpdateMenuState, so the controls match the new text and
' selection. The code and notes editors share one _findWindow, which is closed and rebuilt
' whenever either side opens it.
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports UtilityLibrary.CommandBars
Imports Crownwood.Magic.Menus
Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Document

Partial Public Class MainForm : Inherits Form : Implements ICodeLibraryView

#Region " Toolbars "

#End Region

#Region " Internal Forms "

#End Region

    ''' <summary>
    ''' The wait cursor covers the whole save. When nothing was modified or the library is disabled,
    ''' only the cursor changes.
    ''' </summary>
    Private Sub SaveCodeToDatabase(ByVal sender As Object, ByVal e As EventArgs)

        Dim oCursor As Cursor = Cursors.WaitCursor

        Cursor.Current = oCursor

        If _codeModified AndAlso LibraryConfig.IsEnabled Then

            ' The row ID comes from CInt(_currentNode.Tag), so the current node's tag must convert
            ' to an integer. The code text itself goes in as the @Code parameter. For example, a
            ' tag of 12 with prefix "X" builds UPDATE [ItemsX] SET Code = @Code WHERE ID = 12;.
            Me._sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET Code = @Code WHERE ID = " & CInt(_currentNode.Tag) & ";"

            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)

            ' The stored text is trimmed, so leading and trailing whitespace is not saved. The
            ' trimmed length also sizes the NText parameter.
            Dim sCode As String = tacCode.Text.Trim

            With LibraryConfig.Command.Parameters.Add("@Code", SqlDbType.NText, sCode.Length)
                .Value = sCode
            End With

            ' The command runs on LibraryConfig.Connection as it stands, and it is disposed right
            ' after execution.
            Dim iRowsAffected As Integer = LibraryConfig.Command.ExecuteNonQuery

            If LibraryConfig.Command IsNot Nothing Then LibraryConfig.Command.Dispose()

            _codeModified = False

            ' The undo history is cleared after a successful save, so undo cannot step back
            ' past the saved state. UpdateCodeMenuState must run after this and after the dirty
            ' flag is reset so the Save, Undo and Redo items switch off.
            tacCode.Document.UndoStack.ClearAll()

            UpdateCodeMenuState()

            ' The Code tab page is disabled when the saved code is empty after trimming.
            tpCode.Disabled = sCode.Length = 0

        End If

        ' The cursor is restored whether or not a save took place.
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Runs on document change events, so any edit marks the code unsaved and UpdateCodeMenuState
    ''' then enables index 0 of CodeToolBar.
    ''' </summary>
    Private Sub MarkCodeDirty(ByVal sender As Object, ByVal e As ICSharpCode.TextEditor.Document.DocumentEventArgs)
        _codeModified = True
    End Sub

    Private Sub UpdateCaretStatus(ByVal sender As Object, ByVal e As EventArgs)

        ' Turns the caret's character offset into a zero-based position where Y is the line and X
        ' is the column. The line segment supplies the offset at which that line starts.
        Dim newPos As Point = tacCode.ActiveTextAreaControl.Document.OffsetToPosition(tacCode.ActiveTextAreaControl.Caret.Offset)
        Dim segment As LineSegment = tacCode.Document.GetLineSegment(newPos.Y)

        ' All three values are shown one-based and left-aligned in 12-character fields. Ch counts
        ' from the line's start offset: a caret at offset 25 on a line starting at offset 20 shows
        ' Ch 6.
        sbpRowAndCol.Text = String.Format("Ln {0,-12} Col {1,-12} Ch {2,-12}", newPos.Y + 1, newPos.X + 1, (((tacCode.ActiveTextAreaControl.Caret.Offset - segment.Offset) + 1)))

    End Sub

    Private Sub UpdateInsertModeStatus(ByVal sender As Object, ByVal e As EventArgs)

        ' Shows "INS" in insert mode and "OVR" in any other caret mode.
        InsPanel.Text = IIf(tacCode.ActiveTextAreaControl.Caret.CaretMode = CaretMode.InsertMode, "INS", "OVR")

    End Sub

    ''' <summary>
    ''' Refreshes caret position, insert mode and menu state together. The helpers are passed
    ''' Nothing because they do not read their arguments.
    ''' </summary>
    Private Sub RefreshStatusBar(ByVal sender As Object, ByVal e As EventArgs)

        UpdateCaretStatus(Nothing, Nothing)
        UpdateInsertModeStatus(Nothing, Nothing)
        UpdateCodeMenuState()

    End Sub

    ''' <summary>
    ''' The item indexes are fixed positions in CodeToolBar and _codeContextMenu. Reordering
    ''' either of them means changing these numbers. Any exception stops the remaining updates
    ''' and is swallowed, so later items keep their previous state.
    ''' </summary>
    Private Sub UpdateCodeMenuState()

        ' Index 0 tracks the dirty flag. Indexes 4 and 5 follow the undo stack's CanUndo and
        ' CanRedo. Indexes 7, 8 and 10 need a non-empty selection. Indexes not listed here are
        ' left untouched.
        Try

            ' Toolbar Items

            CodeToolBar.Items(0).Enabled = _codeModified

            CodeToolBar.Items(4).Enabled = tacCode.Document.UndoStack.CanUndo
            CodeToolBar.Items(5).Enabled = tacCode.Document.UndoStack.CanRedo
            CodeToolBar.Items(7).Enabled = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText.Length > 0
            CodeToolBar.Items(8).Enabled = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText.Length > 0
            CodeToolBar.Items(10).Enabled = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText.Length > 0

            ' Context Menu Items

            _codeContextMenu.MenuCommands(0).Enabled = tacCode.Document.UndoStack.CanUndo
            ' The context menu mirrors the toolbar under its own numbering: 0 and 1 follow undo
            ' and redo, while 3, 4 and 6 need a selection.
            _codeContextMenu.MenuCommands(1).Enabled = tacCode.Document.UndoStack.CanRedo
            _codeContextMenu.MenuCommands(3).Enabled = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText.Length > 0
            _codeContextMenu.MenuCommands(4).Enabled = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText.Length > 0
            _codeContextMenu.MenuCommands(6).Enabled = tacCode.ActiveTextAreaControl.SelectionManager.SelectedText.Length > 0

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The menu opens only on a right click, at the click point converted from editor coordinates
    ''' to screen coordinates. The menu state refresh runs for every mouse button.
    ''' </summary>
    Private Sub ShowEditorContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs)

        Select Case e.Button
            Case MouseButtons.Right
                Dim myPoint As New Point(e.X, e.Y)
                _codeContextMenu.TrackPopup(tacCode.PointToScreen(myPoint))
        End Select

        UpdateCodeMenuState()

    End Sub

    ''' <summary>
    ''' Ctrl+F replaces any open find window with one bound to the code editor. There is one
    ''' _findWindow shared by the code and notes editors.
    ''' </summary>
    Private Sub HandleShortcutKeys(ByVal sender As Object, ByVal e As KeyEventArgs)

        If e.Control Then

            Select Case e.KeyCode
                Case Windows.Forms.Keys.F
                    ' An open find window is closed before it is replaced, so at most one exists
                    ' at a time, even if it was last bound to the notes editor.
                    If _findWindow IsNot Nothing Then
                        _findWindow.Close()
                    End If
                    _findWindow = New FindReplaceForm(tacCode, Bounds)
                    _findWindow._documentType = "Code"
                    AddOwnedForm(_findWindow)
                    _findWindow.Show()
                ' Ctrl+S goes through SaveCodeToDatabase, so its dirty flag and enabled checks
                ' still decide whether anything is written.
                Case Windows.Forms.Keys.S
                    SaveCodeToDatabase(Me, Nothing)
            End Select

        End If

        ' Runs after every key, modified or not, so keys that change the selection or undo history
        ' update the enabled items.
        UpdateCodeMenuState()

    End Sub

#Region " POPUP MENUS "

    Protected Sub ShowNotesContextMenu(ByVal sender As Object, ByVal e As MouseEventArgs)

        Select Case e.Button
            Case MouseButtons.Right
                Dim myPoint As New Point(e.X, e.Y)
                _notesContextMenu.TrackPopup(rtbNotes.PointToScreen(myPoint))
        End Select

    End Sub

#End Region

#Region " Notes Editor Methods and Event Handlers "

#Region " Edit Methods and Event Handlers "

    ''' <summary>
    ''' Only ArgumentOutOfRangeException is caught here and shown as a message box, and other
    ''' exceptions propagate. Both refreshes run after the attempt whether or not it failed. The
    ''' cut, copy, paste, delete and select-all handlers below follow the same pattern.
    ''' </summary>
    Private Sub UndoNotes(ByVal sender As Object, ByVal e As EventArgs)

        Try
            rtbNotes.Undo()
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

    Private Sub RedoNotes(ByVal sender As Object, ByVal e As EventArgs)

        Try
            rtbNotes.Redo()
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

    Private Sub CutNotes(ByVal sender As Object, ByVal e As EventArgs)

        Try
            rtbNotes.CutSelection()
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

    Private Sub CopyNotes(ByVal sender As Object, ByVal e As EventArgs)

        Try
            rtbNotes.CopySelection()
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

    Private Sub PasteNotes(ByVal sender As Object, ByVal e As EventArgs)

        Try
            rtbNotes.PasteSelection()
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

    Private Sub DeleteNotesSelection(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' Assigning an empty string to SelectedText removes the selection without going
            ' through the clipboard.
            rtbNotes.SelectedText = ""
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

    Private Sub SelectAllNotes(ByVal sender As Object, ByVal e As EventArgs)

        Try
            rtbNotes.SelectAll()
        Catch eErr As ArgumentOutOfRangeException
            MessageBox.Show(eErr.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

        UpdateToolBarState()
        UpdateMenuState()

    End Sub

#End Region

    Private Sub SaveDocumentAs(ByVal sender As Object, ByVal e As EventArgs)

        SaveFileDialog1.Title = "Save As"
        ' The suggested file name is the selected tree node's text with each InvalidCharPattern
        ' match replaced by an underscore. A node must therefore be selected.
        SaveFileDialog1.FileName = InvalidCharPattern.Replace(tvCodeItems.SelectedNode.Text, "_")
        SaveFileDialog1.Filter = "Rich Text Format (RTF)|*.rtf|Text Document|*.txt|HTML Files (*.htm;*.html)|*.htm;*.html"
        SaveFileDialog1.RestoreDirectory = True

        If SaveFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' SaveNotes runs before the export, and only when the dialog returns OK.
            SaveNotes(Me, Nothing)

            ' Append is False, so an existing file is overwritten. It is written in the system's
            ' default ANSI encoding.
            Dim file As New IO.StreamWriter(SaveFileDialog1.FileName, False, System.Text.Encoding.Default)

            ' FilterIndex is one-based and follows the filter string's order: 1 writes RTF markup,
            ' 2 plain text and 3 the output of GetXhtml. WriteLine adds a trailing line break.
            Select Case SaveFileDialog1.FilterIndex
                Case 1
                    file.WriteLine(rtbNotes.Rtf)
                Case 2
                    file.WriteLine(rtbNotes.Text)
                Case 3
                    file.WriteLine(rtbNotes.GetXhtml())
            End Select

            file.Close()
        End If

    End Sub

    Private Sub OpenDocument(ByVal sender As Object, ByVal e As EventArgs)

        OpenFileDialog1.Filter = "Rich Text Format (RTF)|*.rtf|Text Document|*.txt|HTML Files (*.htm;*.html)|*.htm;*.html|All Files. (*.*)|*.*"

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            Dim file As IO.StreamReader

            ' The notes are cleared only after the user confirms a file.
            rtbNotes.Clear()

            file = New IO.StreamReader(OpenFileDialog1.FileName, System.Text.Encoding.Default)

            ' The fourth filter, All Files, falls to Case Else and is loaded as plain text.
            Select Case OpenFileDialog1.FilterIndex
                Case 1
                    rtbNotes.Rtf = file.ReadToEnd
                Case 2
                    rtbNotes.Text = file.ReadToEnd
                Case 3
                    rtbNotes.Xhtml = file.ReadToEnd
                Case Else
                    rtbNotes.Text = file.ReadToEnd
            End Select

            ' Moves the caret to the start with nothing selected.
            rtbNotes.Select(0, 0)
            rtbNotes.Refresh()
            ' Loading resets Modified; the imported notes are unsaved.
            rtbNotes.Modified = True

            file.Close()

            UpdateToolBarState()
            UpdateMenuState()

        End If


    End Sub

    Private Sub InsertDateTime(ByVal sender As Object, ByVal e As EventArgs)

        ' Replaces any selection with the current time. In this format string, "/" is the
        ' culture's date separator and HH is a 24-hour clock.
        rtbNotes.SelectedText = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss")

        UpdateToolBarState()

    End Sub

    Private Sub PasteImage(ByVal sender As Object, ByVal e As EventArgs)

        OpenFileDialog1.Filter = "Picture Files|*.bmp;*.jpg;*.gif;*.tga|All Files|*.*"

        Dim oClipboard As Image

        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then

            ' The image is placed on the clipboard, replacing its contents. A Ctrl+V keystroke is
            ' then queued to the active control so that it pastes the image.
            oClipboard = Image.FromFile(OpenFileDialog1.FileName)

            Clipboard.SetDataObject(oClipboard)
            System.Windows.Forms.SendKeys.Send("^v")

        End If

        UpdateToolBarState()

    End Sub

    Private Sub ResetNotesFormatting(ByVal sender As Object, ByVal e As EventArgs)

        rtbNotes.ResetFormatting()

        UpdateToolBarState()

    End Sub

#Region " Format Font Combos Methods and Event Handlers "

    Private Sub ApplyNotesFont(ByVal sender As Object, ByVal e As EventArgs)

        If fcbNotesFont.SelectedItem IsNot Nothing Then
            ' The font is applied by the item's text, and focus then returns to the notes box.
            rtbNotes.SetSelectionFont(fcbNotesFont.SelectedItem.ToString)
            UpdateToolBarState()
            rtbNotes.Select()
        End If

    End Sub

    Private Sub ApplyNotesSize(ByVal sender As Object, ByVal e As EventArgs)

        If tcbNotesSize.SelectedItem IsNot Nothing Then
            ' CInt requires the selected size item to convert to an integer.
            rtbNotes.SetSelectionFontSize(CInt(tcbNotesSize.SelectedItem))
            UpdateToolBarState()
            rtbNotes.Select()
        End If

    End Sub

#End Region

    Private Sub ChooseNotesColor(ByVal sender As Object, ByVal e As EventArgs)

        Dim colDialog As New ColorDialog

        If colDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

            ' SelectionFont is Nothing when the selection spans more than one font. In that case
            ' ApplySelectionColor applies the color instead of SelectionColor.
            Dim ofont As Font = rtbNotes.SelectionFont

            If ofont Is Nothing Then

                Me.ApplySelectionColor(colDialog.Color)

            Else

                rtbNotes.SelectionColor = colDialog.Color

                UpdateToolBarState()

            End If

        End If

        rtbNotes.Select()

    End Sub

    Private Sub MakeNotesBold(ByVal sender As Object, ByVal e As EventArgs)

        rtbNotes.Bold()

        UpdateToolBarState()

    End Sub

    Private Sub MakeNotesItalic(ByVal sender As Object, ByVal e As EventArgs)

        rtbNotes.Italic()

        UpdateToolBarState()

    End Sub

    Private Sub MakeNotesUnderline(ByVal sender As Object, ByVal e As EventArgs)

        rtbNotes.Underline()

        UpdateToolBarState()

    End Sub

    Private Sub AlignNotesLeft(ByVal sender As Object, ByVal e As EventArgs)
        rtbNotes.SelectionAlignment = HorizontalAlignment.Left
        rtbNotes.Select()
        UpdateToolBarState()
    End Sub

    Private Sub AlignNotesCenter(ByVal sender As Object, ByVal e As EventArgs)
        rtbNotes.SelectionAlignment = HorizontalAlignment.Center
        rtbNotes.Select()
        UpdateToolBarState()
    End Sub

    Private Sub AlignNotesRight(ByVal sender As Object, ByVal e As EventArgs)
        rtbNotes.SelectionAlignment = HorizontalAlignment.Right
        rtbNotes.Select()
        UpdateToolBarState()
    End Sub

    Private Sub ToggleNotesBullets(ByVal sender As Object, ByVal e As EventArgs)
        ' Inverts the selection's current bullet state.
        rtbNotes.SelectionBullet = Not rtbNotes.SelectionBullet
        rtbNotes.Select()
        UpdateToolBarState()
    End Sub

#End Region

    Private Sub ShowNotesFindWindow(ByVal sender As Object, ByVal e As EventArgs)

        rtbNotes.Focus()

        ' Mirrors the Ctrl+F handling of the code editor but binds to rtbNotes. Both branches end
        ' with a new window tagged "Notes".
        If _findWindow Is Nothing Then
            _findWindow = New FindReplaceForm(rtbNotes, Me.Bounds)
            _findWindow._documentType = "Notes"
            Me.AddOwnedForm(_findWindow)
            _findWindow.Show()
        Else
            _findWindow.Close()
            _findWindow = New FindReplaceForm(rtbNotes, Me.Bounds)
            _findWindow._documentType = "Notes"
            Me.AddOwnedForm(_findWindow)
            _findWindow.Show()
        End If

    End Sub


    Private Sub ShowNotesPrintMenu(ByVal sender As Object, ByVal e As EventArgs)

        ' PrintMode is reset to -1, so if it is unchanged when TrackPopup returns, no case below
        ' runs.
        PrintMode = -1
        ' The popup is anchored at the bottom-left corner of NotesToolBar item 2, converted to
        ' screen coordinates.
        Dim oPoint As Point = New Point(NotesToolBar.Items(2).ItemRectangle.X, NotesToolBar.Items(2).ItemRectangle.Y + NotesToolBar.Items(2).ItemRectangle.Height)
        PrintPopupMenu.TrackPopup(NotesToolBar.PointToScreen(oPoint))
        Select Case PrintMode
            Case 0 'Print
                Try
                    notesPrintDocument.Print()
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Error printing document - " & ex.Message.ToString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Case 1 'Print Preview
                Try
                    PrintPreviewDialog1.Document = notesPrintDocument
                    ' The document is printed after a preview only when the dialog returns OK.
                    If PrintPreviewDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
                        notesPrintDocument.Print()
                    End If
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Error printing document - " & ex.Message.ToString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Case 2 'Page Setup
                Try
                    ' Page setup edits the settings held by notesPrintDocument, which later Print
                    ' calls use.
                    PageSetupDialog1.Document = notesPrintDocument
                    PageSetupDialog1.ShowDialog()
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Error printing document - " & ex.Message.ToString, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
        End Select

    End Sub

End Class
