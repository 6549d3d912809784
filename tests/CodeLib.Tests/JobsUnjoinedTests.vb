' Issue 17: the classes nothing opened, joined where the program has a place for them:
' DateTimeForm behind the notes toolbar's Insert Date/Time (InsertDateTime), WebEditorForm behind
' the web tab's edit button (EditPageSource, toolbar item 10). No database is needed for these paths.
Public Class JobsUnjoinedTests
    Implements IDisposable

    Private ReadOnly form As New MainForm()

    Public Sub New()
        GetType(MainForm).GetMethod("InitializeMainView", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
        Dim handle As IntPtr = form.Handle
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.OfType(Of WaitForm)().ToList()
            f.Close()
        Next
        form.Dispose()
    End Sub

    ' Works the dialog of type T that a modal ShowDialog shows while it waits: act gets it once.
    Private Shared Function WhenDialogOpens(Of T As Form)(ByVal act As Action(Of T)) As Timer
        Dim timer As New DialogAnswerer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                   If dialog Is Nothing OrElse Not dialog.Visible Then Return
                                   timer.Stop()
                                   act(dialog)
                               End Sub
        timer.Start()
        Return timer
    End Function

    <Fact>
    Public Sub InsertDateTimeInsertsTheFormatPickedInDateTimeForm()
        form.rtbNotes.Text = "Stamp: "
        form.rtbNotes.SelectionStart = form.rtbNotes.TextLength
        Using WhenDialogOpens(Of DateTimeForm)(Sub(picker)
                                                   picker.ListBox1.SelectedIndex = 8 ' "s", the sortable pattern
                                                   picker.btnOK.PerformClick()
                                               End Sub)
            MainViewTests.ClickToolBarItem(form, "tbbDate")
        End Using
        Assert.Matches("^Stamp: \d{4}-\d\d-\d\dT\d\d:\d\d:\d\d\s*$", form.rtbNotes.Text)
    End Sub

    <Fact>
    Public Sub InsertDateTimeCancelledInsertsNothing()
        form.rtbNotes.Text = "Stamp: "
        form.rtbNotes.SelectionStart = form.rtbNotes.TextLength
        Using WhenDialogOpens(Of DateTimeForm)(Sub(picker) picker.btnCancel.PerformClick())
            MainViewTests.ClickToolBarItem(form, "tbbDate")
        End Using
        Assert.Equal("Stamp:", form.rtbNotes.Text.Trim())
    End Sub

    <Fact>
    Public Sub EditButtonOpensThePageHtmlInWebEditorFormAndShowsTheEdit()
        ' No item is selected, so SavePage stores nothing; the edited HTML becomes the page shown.
        form.AxWebBrowser1.webBrowser.Html = "<html><body><p>Before</p></body></html>"
        Dim editButton As UtilityLibrary.CommandBars.ToolBarItem = MainViewTests.ControlsOf(form).OfType(Of UtilityLibrary.CommandBars.ToolBarEx)() _
            .SelectMany(Function(bar) bar.Items.Cast(Of UtilityLibrary.CommandBars.ToolBarItem)()).First(Function(item) CStr(item.Tag) = "tbbWebEdit")
        Dim shown As String = Nothing
        Dim checkedWhileEditing As Boolean
        Using WhenDialogOpens(Of WebEditorForm)(Sub(editor)
                                                    shown = editor.tacCode.Text
                                                    checkedWhileEditing = editButton.Checked
                                                    editor.tacCode.Text = "<html><body><p>After</p></body></html>"
                                                    MainViewTests.ClickToolBarItem(editor, "tbbOK")
                                                End Sub)
            editButton.Enabled = True ' SetToolBarState enables it once a page is loaded by a user with write rights
            MainViewTests.ClickToolBarItem(form, "tbbWebEdit")
        End Using
        Assert.Equal("<html><body><p>Before</p></body></html>", shown)
        Assert.True(checkedWhileEditing)
        Assert.False(editButton.Checked)
        Assert.Equal("<html><body><p>After</p></body></html>", form.AxWebBrowser1.webBrowser.Html)
    End Sub

End Class
