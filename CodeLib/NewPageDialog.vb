Imports System.Text

''' <summary>
''' New blank web page: its title and character set. cbCharSet.SelectedValue is the charset's
''' web name (e.g. "utf-8"), the name Encoding.GetEncoding takes when the page is saved.
''' </summary>
Partial Public Class NewPageDialog

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub NewPageDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim charsets As New ArrayList(Encoding.GetEncodings())
        charsets.Sort(New EncodingInfoComparer)
        cbCharSet.DisplayMember = "Name"
        cbCharSet.ValueMember = "Name"
        cbCharSet.DataSource = charsets
        cbCharSet.SelectedValue = Encoding.UTF8.WebName
    End Sub

    Private Class EncodingInfoComparer
        Implements IComparer
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Return String.Compare(CType(x, EncodingInfo).Name, CType(y, EncodingInfo).Name)
        End Function
    End Class

End Class
