Imports System.Data.SqlClient

' The notes editor (rtbNotes) and the code editor (tacCode) of the main window, built
' by InitializeMainView, reached through their toolbars, popups and keys; saves go to a library
' made by NewTableForm on the SQL Server stand-in.
Public Class JobsEditorsTests
    Implements IDisposable

    ''' <summary>
    ''' One MainForm per test; xUnit builds a new instance of this class for each test.
    ''' </summary>
    Private ReadOnly form As New MainForm()

    Public Sub New()
        ' Builds the editors and toolbars without opening any library; tests that save to the
        ' database call NewItem first.
        GetType(MainForm).GetMethod("InitializeMainView", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
        Dim handle As IntPtr = form.Handle
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Closes every other open form, such as find windows and owned dialogs, before the main
        ' form is disposed; ToList copies the collection because closing changes it.
        For Each f As Form In Application.OpenForms.OfType(Of Form)().Where(Function(o) Not o Is form).ToList()
            f.Close()
        Next
        form.Dispose()
    End Sub

    Private Function Field(ByVal name As String) As Object
        Return GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    ''' <summary>
    ''' Calls a non-public instance method of MainForm by name and discards its result.
    ''' </summary>
    Private Sub Call_(ByVal name As String, ByVal ParamArray args() As Object)
        GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, args)
    End Sub

    Private Function Code() As ICSharpCode.TextEditor.TextEditorControl
        Return form.tacCode
    End Function

    Private Function Bar(ByVal name As String) As UtilityLibrary.CommandBars.ToolBarEx
        Return CType(Field(name), UtilityLibrary.CommandBars.ToolBarEx)
    End Function

    ' A new library with one item, made the current node; returns the item's ID.
    Private Function NewItem() As Integer
        OpenCodeLib()
        CreateLibrary("E" & Guid.NewGuid().ToString("N").Substring(0, 8))
        LibraryConfig.IsEnabled = True
        Dim id As Integer
        Using command As New SqlCommand("INSERT INTO [Items" & LibraryConfig.ConnectionPrefix & "] (Description, Code, bChild, iSort, ParentID, Notes, NotesText, Syntax) VALUES ('Hello', '', 1, 1, 0, '', '', 2);SELECT CAST(SCOPE_IDENTITY() AS int)", LibraryConfig.Connection)
            id = CInt(command.ExecuteScalar())
        End Using
        ' A detached node with the integer ID as Tag becomes the current node. The save tests find
        ' their writes under this ID, so the handlers take the item from it.
        GetType(MainForm).GetField("_currentNode", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, New TreeNode("Hello") With {.Tag = id})
        Return id
    End Function

    Private Function Column(ByVal id As Integer, ByVal name As String) As Object
        ' Returns the single value of one column for the given item ID.
        Using command As New SqlCommand("SELECT " & name & " FROM [Items" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & id, LibraryConfig.Connection)
            Return command.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub CtrlSInTheNotesSavesRtfAndTextAndLoadNotesReadsTheText()
        Dim id As Integer = NewItem()
        form.rtbNotes.Text = "Prints hello world."
        ' Marked changed, so the Ctrl+S handler has something to store; it clears the flag
        ' afterwards.
        form.rtbNotes.Modified = True
        Call_("OnNotesKeyDown", form.rtbNotes, New KeyEventArgs(Keys.Control Or Keys.S))
        ' Notes keeps the RTF markup, while NotesText keeps the plain text that search and
        ' LoadNotes use.
        Assert.StartsWith("{\rtf", Column(id, "Notes").ToString())
        Assert.Equal("Prints hello world.", Column(id, "NotesText").ToString())
        Assert.False(form.rtbNotes.Modified)
        ' LoadNotes fills rtbNotesText, not rtbNotes, from the stored NotesText.
        form.LoadNotes(id)
        Assert.Equal("Prints hello world.", form.rtbNotesText.Text)
    End Sub

    <Fact>
    Public Sub TypedCodeIsMarkedEditedAndTheSaveButtonWritesItOnce()
        Dim id As Integer = NewItem()
        ' Setting the text area's text counts as an edit and sets _codeModified.
        Code().ActiveTextAreaControl.TextArea.Text = "Console.WriteLine(1)"
        Assert.True(CBool(Field("_codeModified")))
        MainViewTests.ClickToolBarItem(form, "tbbSaveCode")
        Assert.Equal("Console.WriteLine(1)", Column(id, "Code").ToString())
        Assert.False(CBool(Field("_codeModified")))
        ' After the save the first CodeToolBar button is disabled, so the same code cannot be
        ' written again.
        Assert.False(Bar("CodeToolBar").Items(0).Enabled)
    End Sub

    <Fact>
    Public Sub ChosenSyntaxIsStoredAsTheItemsIndex()
        Dim id As Integer = NewItem()
        Dim node As New TreeNode("Hello") With {.Tag = id}
        form.tvCodeItems.Nodes.Add(node)
        form.tvCodeItems.SelectedNode = node
        ' Index 3 differs from the Syntax 2 that NewItem stored, so the write is visible.
        form.tcbCodeType.SelectedIndex = 3
        Call_("ApplyCodeSyntax", form.tcbCodeType, EventArgs.Empty)
        Assert.Equal(3, CInt(Column(id, "Syntax")))
    End Sub

    <Fact>
    Public Sub FindReplaceStartsDisabledAndReplacesInTheNotes()
        form.rtbNotes.Text = "one two one"
        form.rtbNotes.Select(0, 0)
        ' The find window works on rtbNotes and is placed using the main form's bounds.
        Dim finder As New FindReplaceForm(form.rtbNotes, form.Bounds) With {._documentType = "Notes"}
        form.AddOwnedForm(finder)
        finder.Show()
        ' An empty search text leaves Find, Replace and Replace All disabled.
        Assert.False(finder.btnFind.Enabled)
        finder.txtFind.Text = "one"
        Assert.True(finder.btnReplaceAll.Enabled)
        finder.txtReplace.Text = "1"
        ' Every "one" is replaced: "one two one" becomes "1 two 1".
        finder.btnReplaceAll.PerformClick()
        Assert.Equal("1 two 1", form.rtbNotes.Text)
    End Sub

    <Fact>
    Public Sub CtrlFInTheCodeFindsAndReplacesTheNextMatch()
        Code().Text = "Hello world; hello again"
        ' Point is (column, line): the caret sits after the "H" of "Hello". The search starts
        ' there, so the next match is "hello" at offset 13, and only that one is replaced.
        Code().ActiveTextAreaControl.Caret.Position = New Point(1, 0)
        Call_("HandleShortcutKeys", Code(), New KeyEventArgs(Keys.Control Or Keys.F))
        Dim finder As FindReplaceForm = CType(Field("_findWindow"), FindReplaceForm)
        finder.txtFind.Text = "hello"
        finder.txtReplace.Text = "Bye"
        finder.btnReplace.PerformClick()
        Assert.Equal("Hello world; Bye again", Code().Text)
    End Sub

    <Fact>
    Public Sub ReplaceAfterFindTakesTheHighlightedMatchAndReplaceAllFollowsTheOptions()
        Code().Text = "cat catalog Cat cat"
        Code().ActiveTextAreaControl.Caret.Position = New Point(0, 0)
        Call_("HandleShortcutKeys", Code(), New KeyEventArgs(Keys.Control Or Keys.F))
        Dim finder As FindReplaceForm = CType(Field("_findWindow"), FindReplaceForm)
        finder.txtFind.Text = "cat"
        ' Find from offset 0 highlights the first "cat"; Replace then takes that highlighted
        ' match, not the next one.
        finder.btnFind.PerformClick()
        finder.txtReplace.Text = "dog"
        finder.btnReplace.PerformClick()
        Assert.Equal("dog catalog Cat cat", Code().Text)
        ' Whole word, any case: "catalog" stays, "Cat" goes.
        finder.chkMatchWord.Checked = True
        finder.chkMatchCase.Checked = False
        finder.btnReplaceAll.PerformClick()
        Assert.Equal("dog catalog dog dog", Code().Text)
    End Sub

    <Fact>
    Public Sub RightClickInTheCodeOpensItsPopupWhoseDeleteRemovesALinesSpanningSelection()
        Dim main As MainForm = StartProgram()
        Try
            OpenLibraryWithItem(main)
            Dim area = main.tacCode.ActiveTextAreaControl.TextArea
            ' Offsets: "one" is 0 to 2, CRLF 3 to 4, "two" 5 to 7, CRLF 8 to 9, "three" 10 to 14.
            ' Select(1, 11) covers "ne", CRLF, "two", CRLF, "th", so deleting it leaves "o" and
            ' "ree".
            main.tacCode.Text = "one" & vbCrLf & "two" & vbCrLf & "three"
            area.Select(1, 11)
            ' As the mouse or keys that select do: the popup's Delete follows the selection.
            Invoke(main, "UpdateCodeMenuState")
            ' Mono's TextBox menu (kept out of ContextMenu) would open first and wait for a pick: it is
            ' noted, and emptied to close at once.
            Dim ownMenu As Boolean = False
            ' Reads the private context_menu field of Control through reflection; it may be
            ' Nothing, and then no handler is added.
            Dim boxMenu = CType(GetType(Control).GetField("context_menu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(area), ContextMenu)
            If boxMenu IsNot Nothing Then AddHandler boxMenu.Popup, Sub()
                                                                        ownMenu = True
                                                                        boxMenu.MenuItems.Clear()
                                                                    End Sub
            ' Mono's own right button messages: the box takes the mouse on the press, and the release
            ' raises MouseUp, whose handler opens the popup; the popup must have the mouse for its first click.
            Dim captured As Boolean = True
            Using MainViewTests.WhenPopupOpens(Sub(strip)
                                                   ' Records whether the text area still holds the
                                                   ' mouse at the moment the popup appears.
                                                   captured = area.Capture
                                                   strip.Items.Cast(Of ToolStripItem)().First(Function(i) i.Text = "Delete").PerformClick()
                                                   strip.Close()
                                               End Sub)
                ' &H204 and &H205 are the Windows right-button down and up messages. wParam 2
                ' marks the right button held on the press, and lParam packs x = 5 in the low word
                ' and y = 5 in the high word.
                For Each msg As Integer In {&H204, &H205}
                    Invoke(area, "WndProc", Message.Create(area.Handle, msg, New IntPtr(If(msg = &H204, 2, 0)), New IntPtr(5 Or (5 << 16))))
                Next
            End Using
            Assert.False(ownMenu)
            Assert.False(captured)
            Assert.Equal("oree", main.tacCode.Text)
        Finally
            ' Finally closes the program even when an assertion fails.
            CloseProgram(main)
        End Try
    End Sub

    <Fact>
    Public Sub BoldFromTheToolbarFormatsTheSelectionAndChecksTheButton()
        Dim id As Integer = NewItem()
        form.rtbNotes.Text = "Sorts an array"
        form.rtbNotes.Modified = False
        ' Offset 9 with length 5 selects "array" in "Sorts an array".
        form.rtbNotes.Select(9, 5)
        MainViewTests.ClickToolBarItem(form, "tbbBold")
        form.rtbNotes.Select(9, 5)
        Assert.True(form.rtbNotes.SelectionFont.Bold)
        ' Button 14 of the notes toolbar shows Bold for the selection, and button 20 shows Center.
        Assert.True(Bar("NotesToolBar").Items(14).Checked)
        MainViewTests.ClickToolBarItem(form, "tbbCenter")
        Assert.Equal(HorizontalAlignment.Center, form.rtbNotes.SelectionAlignment)
        Assert.True(Bar("NotesToolBar").Items(14).Checked)
        Assert.True(Bar("NotesToolBar").Items(20).Checked)
        ' Formatting alone is a change: Save stores it, and loading the notes brings it back.
        MainViewTests.ClickToolBarItem(form, "tbbSaveNotes")
        ' Reloads the stored RTF into the editor, so the next edit and save start from what was
        ' stored.
        form.rtbNotes.Rtf = Column(id, "Notes").ToString()
        form.rtbNotes.Select(0, 5)
        Call_("ApplySelectionColor", Color.Red)
        MainViewTests.ClickToolBarItem(form, "tbbSaveNotes")
        form.rtbNotes.Rtf = Column(id, "Notes").ToString()
        form.rtbNotes.Select(0, 5)
        ' Colors are compared by ARGB value, since Color equality also looks at the name.
        Assert.Equal(Color.Red.ToArgb(), form.rtbNotes.SelectionColor.ToArgb())
        form.rtbNotes.Select(9, 5)
        Assert.True(form.rtbNotes.SelectionFont.Bold)
    End Sub

    <Fact>
    Public Sub CtrlIUndoesInTheNotes()
        form.rtbNotes.Text = ""
        ' Inserting through SelectedText leaves a step that undo can remove.
        form.rtbNotes.SelectedText = "typed"
        Call_("OnNotesKeyDown", form.rtbNotes, New KeyEventArgs(Keys.Control Or Keys.I))
        Assert.Equal("", form.rtbNotes.Text)
    End Sub

    <Fact>
    Public Sub EditorOptionsAreWrittenToTheRegistryAndApplied()
        ' The current TabIndent setting, default "4", is saved so Finally can write it back.
        ' SaveSetting stores values beyond this test, under LibraryConfig.Passphrase as the
        ' application name.
        Dim before As String = GetSetting(LibraryConfig.Passphrase, "Settings", "TabIndent", "4")
        Try
            Using dialog As New FontConverter()
                Dim options As EditorOptions = CType(GetType(FontConverter).GetField("options", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog), EditorOptions)
                options.TabIndent = 7
                ' Running the dialog's OK handler writes its options, including TabIndent 7, to
                ' the settings.
                GetType(FontConverter).GetMethod("btnOK_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dialog, New Object() {dialog, EventArgs.Empty})
            End Using
            Assert.Equal("7", GetSetting(LibraryConfig.Passphrase, "Settings", "TabIndent", ""))
            ' Reads the stored settings back and applies them to the code editor.
            MainForm.ApplyEditorSettings(Code())
            Assert.Equal(7, Code().TextEditorProperties.TabIndent)
        Finally
            SaveSetting(LibraryConfig.Passphrase, "Settings", "TabIndent", before)
        End Try
    End Sub

End Class
