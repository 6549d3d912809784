' Issue 17: the classes nothing opened, joined where the program has a place for them:
' DateTimeForm behind the notes toolbar's Insert Date/Time (InsertDateTime); WebEditorForm's test
' is JobsWebTests' edit-page test. No database is needed for these paths.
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
        Dim timer As New Timer With {.Interval = 50}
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

End Class
