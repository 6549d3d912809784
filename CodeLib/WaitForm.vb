' Shows a wait indicator and later hides it. ShowWait displays the form, starts the store's pen
' blink and the gradient animation, and sets the wait cursor, while each Closer undoes these. The
' Closer that takes the main form also writes the store's elapsed time into that form's status
' panel.
Partial Public Class WaitForm
    Inherits System.Windows.Forms.Form

    Private store As New FileStore()

    Public Sub ShowWait(Optional ByVal a As String = "Please Wait...")
        MyBase.Show()
        store.PenBlink()
        Me.Label1.Visible = False
        Me.Visible = True
        Me.Label1.Text = a
        ' Lets pending paint messages run before the cursor changes.
        Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor
        pictureBoxGardient1.StartAnimation()
        Me.Label1.Visible = True
        Me.Refresh()
    End Sub
    Public Sub Closer()
        Me.Visible = False
        pictureBoxGardient1.StopAnimation()
        Cursor.Current = Cursors.Default
        store.PenBlinkStop()
    End Sub
    Private Sub frmStatus_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Me.Dispose()
    End Sub
    Public Sub Closer(ByVal vMainForm As MainForm)
        Me.Visible = False
        pictureBoxGardient1.StopAnimation()
        Cursor.Current = Cursors.Default
        store.PenBlinkStop()
        vMainForm.sbpElapsed.Text = store.ElapsedTime
    End Sub
End Class
