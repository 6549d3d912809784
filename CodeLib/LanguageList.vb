Imports System.ComponentModel

Public Class LanguageList
    Inherits StringConverter

    Dim _Language As New ArrayList

    'If the language list is to be gathered from files in a directory structure, this is how to do it...
    Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection

        ' The list is only cached once it holds something, so an empty or missing folder is
        ' rescanned on every call.
        If _Language.Count = 0 Then
            Dim dir As New System.IO.DirectoryInfo(Application.StartupPath & "\lang")
            Dim Files As System.IO.FileInfo() = Nothing
            Dim extension As String

            ' A missing or unreadable folder leaves Files as Nothing, giving an empty list.
            Try
                Files = dir.GetFiles
            Catch
            End Try

            If Files IsNot Nothing Then
                For Each file As System.IO.FileInfo In Files
                    extension = System.IO.Path.GetExtension(file.Name)
                    ' ToUpper makes the match case-insensitive, so "en.Xml" is accepted too.
                    If extension.ToUpper = ".XML" Then
                        _Language.Add(file.Name)
                    End If
                Next
            End If
        End If

        Return New StandardValuesCollection(_Language)

    End Function

    'Indicates this converter provides a list of standard values
    Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        Return True
    End Function

    'Indicates that the values are exclusive
    Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
        ' The user can only pick a listed file, not type a name.
        Return True
    End Function

End Class
