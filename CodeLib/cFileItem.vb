''' <summary>
''' Carries one attached file for export: its description, raw bytes, original timestamp and size as
''' text. The parameterless constructor lets XmlSerializer create and fill it.
''' </summary>
Public Class cFileItem
#Region "Constructor"
    Public Sub New()

    End Sub

    Public Sub New(ByVal _Description As String, _
                        ByVal _File() As Byte, _
                        ByVal _OrigDateTime As Date, _
                        ByVal _Size As String)

        F_Description = _Description
        F_File = _File
        F_OrigDateTime = _OrigDateTime
        F_Size = _Size
    End Sub


#End Region

    Public F_Description As String
    Public F_File() As Byte
    Public F_OrigDateTime As Date
    Public F_Size As String
End Class
