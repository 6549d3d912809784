' Runs the notes rich-text editor on the main form. It saves the notes as RTF and as plain text to
' the Items table, and it handles drag-and-drop, Ctrl+click links, keyboard shortcuts and paged
' printing. Key, mouse and drop handlers all end in UpdateMenuState or UpdateToolBarState, which
' copy the caret and selection state onto fixed-index toolbar items and context menu commands.
' _suppressKeys, set by SetSuppressKeys, is cleared by the next key handler that runs. For
' printing, OnBeginPrint must reset _printOffset before OnNotesPrintPage advances it page by page.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports UtilityLibrary.CommandBars

Partial Public Class MainForm
  Inherits System.Windows.Forms.Form
  Implements ICodeLibraryView

#Region " Notes "

  Private Sub SaveNotes(ByVal sender As Object, ByVal e As System.EventArgs)
    Cursor.Current = Cursors.WaitCursor
    ' Nothing is written unless the editor reports changes since the last save, but the cursor
    ' reset and state refresh below still run.
    If rtbNotes.Modified Then
      If LibraryConfig.IsEnabled Then
        Dim sNotes As String
        Dim sNotesText As String
        ' The row is chosen by the current tree node's Tag converted with CInt, so a node whose
        ' Tag is not numeric throws here.
        Me._sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET Notes = @Notes, NotesText = @NotesText WHERE ID = " & CInt(Me._currentNode.Tag) & ";"
        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
        ' Notes keeps the formatted RTF and NotesText a plain copy, which is also mirrored into
        ' rtbNotesText; both are trimmed first.
        sNotes = rtbNotes.Rtf.Trim
        sNotesText = rtbNotes.Text.Trim
        rtbNotesText.Text = sNotesText
        LibraryConfig.Command.Parameters.Add("@Notes", SqlDbType.NText, sNotes.Length).Value = sNotes
        LibraryConfig.Command.Parameters.Add("@NotesText", SqlDbType.NText, sNotesText.Length).Value = sNotesText
        LibraryConfig.Command.ExecuteNonQuery()
        ' Only the command is disposed; the connection belongs to LibraryConfig and stays open for
        ' later queries.
        If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
        ' Clearing Modified turns off the save button (item 0) on the next UpdateToolBarState, and
        ' ClearUndo stops undo from stepping back past the saved text.
        rtbNotes.Modified = False
        rtbNotes.ClearUndo()
        ' A note that is empty or only whitespace trims to an empty string, so the notes tab is
        ' disabled.
        Me.tpNotes.Disabled = sNotesText.Length = 0
      End If
    End If
    Cursor.Current = Cursors.Default
    UpdateMenuState()
    UpdateToolBarState()
  End Sub

  Private Sub OnNotesDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
    ' The order of checks matters: data that carries HTML or a DIB gets Copy even if it also
    ' carries a string, and a plain string alone gets Link.
    If _
    e.Data.GetDataPresent(DataFormats.Html) OrElse _
    e.Data.GetDataPresent(DataFormats.Dib) _
    Then
      e.Effect = DragDropEffects.Copy
    ElseIf e.Data.GetDataPresent(DataFormats.StringFormat) Then
      e.Effect = DragDropEffects.Link
    ElseIf _
    e.Data.GetDataPresent(DataFormats.FileDrop) OrElse _
    e.Data.GetDataPresent(DataFormats.Bitmap) OrElse _
    e.Data.GetDataPresent(DataFormats.CommaSeparatedValue) OrElse _
    e.Data.GetDataPresent(DataFormats.Dif) OrElse _
    e.Data.GetDataPresent(DataFormats.EnhancedMetafile) OrElse _
    e.Data.GetDataPresent(DataFormats.Locale) OrElse _
    e.Data.GetDataPresent(DataFormats.MetafilePict) OrElse _
    e.Data.GetDataPresent(DataFormats.OemText) OrElse _
    e.Data.GetDataPresent(DataFormats.Palette) OrElse _
    e.Data.GetDataPresent(DataFormats.PenData) OrElse _
    e.Data.GetDataPresent(DataFormats.Riff) OrElse _
    e.Data.GetDataPresent(DataFormats.Rtf) OrElse _
    e.Data.GetDataPresent(DataFormats.Serializable) OrElse _
    e.Data.GetDataPresent(DataFormats.SymbolicLink) OrElse _
    e.Data.GetDataPresent(DataFormats.Text) OrElse _
    e.Data.GetDataPresent(DataFormats.Tiff) OrElse _
    e.Data.GetDataPresent(DataFormats.UnicodeText) OrElse _
    e.Data.GetDataPresent(DataFormats.WaveAudio) _
    Then
      e.Effect = DragDropEffects.Copy
    Else
      e.Effect = DragDropEffects.None
    End If
  End Sub

  Private Sub OnNotesDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
    ' String data only gets its effect set here; file drops go through the clipboard (kept after
    ' exit because of True) so Paste inserts them at the caret.
    If e.Data.GetDataPresent(DataFormats.StringFormat) Then
      e.Effect = DragDropEffects.Copy
    ElseIf e.Data.GetDataPresent(DataFormats.FileDrop) Then
      Clipboard.SetDataObject(e.Data, True)
      rtbNotes.Paste()
    Else
      Try
        ' Other formats go to the control's own drop handling; only ArgumentOutOfRangeException is
        ' caught and shown, and other exceptions propagate.
        rtbNotes.HandleDrop(e)
      Catch ex As ArgumentOutOfRangeException
        MessageBox.Show(ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Information)
      End Try
    End If
    UpdateToolBarState()
    UpdateMenuState()
  End Sub

  Private Sub OnLinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs)
    ' Links open only when Control is the only modifier held, because Ctrl+Shift does not equal
    ' Keys.Control; a launch failure is shown with the link as its caption.
    If Control.ModifierKeys = Keys.Control Then
      Try
        Process.Start(e.LinkText)
      Catch ex As Exception
        MessageBox.Show(ex.Message.ToString, e.LinkText)
      End Try
    End If
  End Sub

  Private Sub SetSuppressKeys(ByVal sender As Object, ByVal e As System.EventArgs)
    _suppressKeys = True
  End Sub

  Private Sub OnNotesKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    If Not _suppressKeys Then
      If e.Control AndAlso e.KeyCode = Keys.F Then
        ShowNotesFindWindow(Me, Nothing)
      ElseIf e.Control AndAlso e.KeyCode = Keys.I Then
        rtbNotes.Undo()
      ElseIf e.Control AndAlso e.KeyCode = Keys.S Then
        SaveNotes(Me, Nothing)
      End If
    End If
    ' The flag is cleared on every key down, so suppression lasts one handler call and the
    ' matching key up is processed normally.
    _suppressKeys = False
  End Sub

#End Region

#Region " Keyboard "

  Private Sub OnNotesKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    If Not _suppressKeys Then
      If e.KeyCode = Keys.Insert Then
        ' Insert flips _isNavigating, which UpdateToolBarState shows as OVR or INS.
        Me._isNavigating = Not Me._isNavigating
      End If
      ' AndAlso binds tighter than OrElse, so Control is required only for A, and Return, arrows,
      ' page keys, Home and End refresh the menu with or without modifiers.
      If e.Control AndAlso e.KeyCode = Keys.A OrElse e.KeyCode = Keys.Return OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down OrElse e.KeyCode = Keys.PageUp OrElse e.KeyCode = Keys.PageDown OrElse e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Home OrElse e.KeyCode = Keys.End Then
        UpdateMenuState()
      End If
      UpdateToolBarState()
    End If
    _suppressKeys = False
  End Sub

#End Region

#Region " Fonts "

  Private Sub OnNotesMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ' The rich text box shows the hand cursor over links, so the hint is turned on once on
    ' entering a link and off once the cursor changes back.
    If Cursor.Current.Equals(Cursors.Hand) Then
      If Not Me.ToolTip1 Is Nothing Then
        If Not Me.ToolTip1.Active Then
          Me.ToolTip1.SetToolTip(CType(sender, NotesTextBox), "CTRL + click to follow link")
          Me.ToolTip1.Active = True
        End If
      End If
    Else
      If Not Me.ToolTip1 Is Nothing Then
        If Me.ToolTip1.Active Then
          Me.ToolTip1.Active = False
        End If
      End If
    End If
  End Sub

  Private Sub OnNotesMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    UpdateMenuState()
  End Sub

  ''' <summary>
  ''' Sets the enabled/disabled states of toolbar/menuitems depending on selected text
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub UpdateMenuState()
    With Me.NotesToolBar
      ' Items 7, 8 and 10 and menu commands 3, 4 and 6 are enabled only while some text is
      ' selected.
      .Items(7).Enabled = rtbNotes.SelectedText.Length > 0
      .Items(8).Enabled = rtbNotes.SelectedText.Length > 0
      .Items(10).Enabled = rtbNotes.SelectedText.Length > 0
    End With
    With Me._notesContextMenu
      .MenuCommands(3).Enabled = rtbNotes.SelectedText.Length > 0
      .MenuCommands(4).Enabled = rtbNotes.SelectedText.Length > 0
      .MenuCommands(6).Enabled = rtbNotes.SelectedText.Length > 0
    End With
  End Sub

  ''' <summary>
  ''' Updates the toolbar buttons to reflect the current cursor position
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub UpdateToolBarState()
    ' Returns without effect until the size combo and the toolbar exist.
    If Not Me.tcbNotesSize Is Nothing Then
      Dim Toolbar As ToolBarEx
      Toolbar = NotesToolBar
      If Not Toolbar Is Nothing Then
        ' SelectionFont is Nothing when the selection spans several fonts, so the size box is
        ' cleared and all style, alignment and bullet buttons are unchecked.
        If rtbNotes.SelectionFont Is Nothing Then
          Me.tcbNotesSize.SelectedIndex = -1
          With NotesToolBar
            .Items(14).Checked = False
            .Items(15).Checked = False
            .Items(16).Checked = False
            .Items(19).Checked = False
            .Items(20).Checked = False
            .Items(21).Checked = False
            .Items(22).Checked = False
          End With
        Else
          ' The size is matched as text, so a 10-point font selects the item "10".
          Me.tcbNotesSize.SelectedItem = rtbNotes.SelectionFont.Size.ToString
          With NotesToolBar
            .Items(14).Checked = ((rtbNotes.SelectionFont.Style And FontStyle.Bold) = FontStyle.Bold)
            .Items(15).Checked = ((rtbNotes.SelectionFont.Style And FontStyle.Italic) = FontStyle.Italic)
            .Items(16).Checked = ((rtbNotes.SelectionFont.Style And FontStyle.Underline) = FontStyle.Underline)
            .Items(19).Checked = (rtbNotes.SelectionAlignment = HorizontalAlignment.Left)
            .Items(20).Checked = (rtbNotes.SelectionAlignment = HorizontalAlignment.Center)
            .Items(21).Checked = (rtbNotes.SelectionAlignment = HorizontalAlignment.Right)
          End With
        End If
        With NotesToolBar
          Dim itm As ToolBarItem
          itm = .Items(22)
          ' The bullet button is set again from SelectionBullet after either branch, overriding
          ' the unchecking above.
          itm.Checked = rtbNotes.SelectionBullet
          .Items(0).Enabled = rtbNotes.Modified
          .Items(4).Enabled = rtbNotes.CanUndo
          .Items(5).Enabled = rtbNotes.CanRedo
        End With
        With Me._notesContextMenu
          .MenuCommands(0).Enabled = rtbNotes.CanUndo
          .MenuCommands(1).Enabled = rtbNotes.CanRedo
        End With
        ' LineNumber and LinePosition count from zero, so a caret at the very start shows as Ln 1
        ' Col 1, each number left-aligned in 15 characters.
        Me.sbpRowAndCol.Text = String.Format("Ln {0,-15} Col {1,-15}", rtbNotes.LineNumber + 1, rtbNotes.LinePosition + 1)
        ' Basically, Overtype should be off, unless selected 
        If _isNavigating Then
          Me.InsPanel.Text = "OVR"
        Else
          Me.InsPanel.Text = "INS"
        End If
      End If
    End If
  End Sub

  Private Sub SyncFontBox(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ' The font name box follows the selection and is blanked when the selection mixes fonts.
    If Not rtbNotes.SelectionFont Is Nothing Then
      With Me.fcbNotesFont
        .SelectedItem = rtbNotes.SelectionFont.Name
      End With
    Else
      Me.fcbNotesFont.SelectedIndex = -1
    End If

    UpdateToolBarState()
  End Sub

#End Region

#Region " Printing "

  Private Sub OnBeginPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
    ' During printing, _printOffset holds the character offset where the next page starts.
    _printOffset = 0
  End Sub

  Private Sub OnEndPrint(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
    ' Called once after the last page so the editor can release the formatting state used by
    ' FormatRange.
    rtbNotes.FormatRangeDone()
  End Sub

  Private Sub OnNotesPrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
    ' Each page formats text from _printOffset to the end and gets back the offset where the next
    ' page starts; with 5000 characters and 2200 fitting on page one, 2200 < 5000 asks for another
    ' page.
    _printOffset = rtbNotes.FormatRange(False, e, _printOffset, rtbNotes.TextLength)
    If _printOffset < rtbNotes.TextLength Then
      e.HasMorePages = True
    Else
      e.HasMorePages = False
    End If
  End Sub

#End Region

End Class
