' The notes toolbar's Insert Date/Time (InsertDateTime; DateTimeForm stays unjoined).
' WebEditorForm's test is JobsWebTests' edit-page test. No database is needed for this path.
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

    <Fact>
    Public Sub InsertDateTimeInsertsTheDateAtTheCaret()
        form.rtbNotes.Text = "Stamp: "
        form.rtbNotes.SelectionStart = form.rtbNotes.TextLength
        MainViewTests.ClickToolBarItem(form, "tbbDate")
        Assert.Matches("^Stamp: \d{4}/\d\d/\d\d \d\d:\d\d:\d\d\s*$", form.rtbNotes.Text)
    End Sub

End Class
