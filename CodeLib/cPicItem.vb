''' <summary>
''' Carries one picture's description and raw bytes; the empty constructor serves XmlSerializer.
''' </summary>
Public Class cPicItem
#Region "Constructor"
    Public Sub New()

    End Sub

    Public Sub New(ByVal _Description As String, _
                        ByVal _File() As Byte)

        P_Description = _Description
        P_File = _File
    End Sub


#End Region

    Public P_Description As String
    Public P_File() As Byte
End Class
