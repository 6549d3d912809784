''' <summary>
''' Export options: the target folder (txtPath), what to include, and XML file or HTML page
''' (rbXML). Code view and dependencies only go into the HTML page.
''' </summary>
Partial Public Class ExportDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub rbXML_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbXML.CheckedChanged
        cbCode.Enabled = Not rbXML.Checked
        cbDependencies.Enabled = Not rbXML.Checked
    End Sub

    Private Sub ExportDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        rbXML_CheckedChanged(Me, e)
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        FolderBrowserDialog1.SelectedPath = txtPath.Text.Trim()
        If FolderBrowserDialog1.ShowDialog(Me) = DialogResult.OK Then
            txtPath.Text = FolderBrowserDialog1.SelectedPath
        End If
    End Sub

    ''' <summary>
    ''' The caller creates the folder if it does not exist.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
