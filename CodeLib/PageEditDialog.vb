''' <summary>
''' Properties of the stored web page: its address (txtURL, editable), title, size and encoding.
''' OK saves the address; Delete (DialogResult.Yes) deletes the stored page so that it is
''' fetched again from the address.
''' </summary>
Partial Public Class PageEditDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If MessageBox.Show("Delete the stored page and load it again from " & txtURL.Text.Trim() & "?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
            Me.DialogResult = DialogResult.None
        End If
    End Sub

End Class
