Public Class OpenWebForm

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Fills the address box from a file picker. The filter offers web document types first, with
    ''' an All Files fallback.
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        '-----------------------------------------------------------------------
        'the shown web file type in dialog is mht, mhtml, htm, html
        '-----------------------------------------------------------------------
        Me.OpenFileDialog1.Filter = "HTML Files|*.mht;*.mhtml;*.htm;*.html|All Files(*.*)|*.*"
        ' Only an OK result overwrites the address. Cancelling the picker leaves any typed text
        ' unchanged.
        If Me.OpenFileDialog1.ShowDialog() = DialogResult.OK Then
            Me.txtAddress.Text = Me.OpenFileDialog1.FileName
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The designer gives this button DialogResult.OK, so a ShowDialog caller gets OK when the
        ' form closes.
        Me.Close()
    End Sub

    Private Sub txtAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAddress.TextChanged
        With Me
            If .txtAddress.Text.Trim() = "" Then
                Me.btnOK.Enabled = False
            Else
                Me.btnOK.Enabled = True
            End If
        End With
    End Sub
End Class
