Imports Microsoft.Win32

''' <summary>
''' Name and service pack of the operating system, for the bug report and the About box. Read
''' from the Windows NT version key; where that key is absent (not Windows) the runtime's own
''' description of the system is used.
''' </summary>
Public Class SystemInfo

    Private Const VersionKey As String = "SOFTWARE\Microsoft\Windows NT\CurrentVersion"

    Private Shared Function ReadVersionValue(ByVal name As String) As String
        Try
            Dim key As RegistryKey = Registry.LocalMachine.OpenSubKey(VersionKey, False)
            If key IsNot Nothing Then
                Dim value As Object = key.GetValue(name)
                key.Close()
                If value IsNot Nothing Then Return value.ToString()
            End If
        Catch ex As Exception
        End Try
        Return Nothing
    End Function

    Public Shared Function GetOSFromRegistry() As String
        Dim name As String = ReadVersionValue("ProductName")
        If name Is Nothing Then name = Environment.OSVersion.VersionString
        Return name
    End Function

    Public Shared Function GetSPNumberFromRegistry() As String
        Dim sp As String = ReadVersionValue("CSDVersion")
        If sp Is Nothing Then sp = Environment.OSVersion.ServicePack
        If sp = "" Then sp = "No service pack"
        Return sp
    End Function

End Class
