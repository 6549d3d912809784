Imports System.IO
Imports System.Net
Imports System.Text

' Clients of the three conversion/translation web services that TranslateForm calls. Each posts
' its arguments as an HTML form to "<address>/<method>" (the web-service HTTP POST binding) and
' returns the text of the reply. The address of each service is kept in the registry value of
' the same name as the class (section "Settings" of LibraryConfig.Passphrase); it has no default.

Friend Class WebServiceCall

    Public Shared Function Post(ByVal serviceName As String, ByVal method As String, ByVal timeout As Integer, ByVal ParamArray nameValues() As String) As String
        Dim address As String = GetSetting(LibraryConfig.Passphrase, "Settings", serviceName, "").Trim()
        If address = "" Then
            Throw New InvalidOperationException("No address is set for the " & serviceName & " service (setting """ & serviceName & """).")
        End If

        Dim form As New StringBuilder
        For i As Integer = 0 To nameValues.Length - 2 Step 2
            If form.Length > 0 Then form.Append("&")
            form.Append(Uri.EscapeDataString(nameValues(i)) & "=" & Uri.EscapeDataString(nameValues(i + 1)))
        Next
        Dim body() As Byte = Encoding.UTF8.GetBytes(form.ToString())

        Dim request As HttpWebRequest = CType(WebRequest.Create(address.TrimEnd("/"c) & "/" & method), HttpWebRequest)
        request.Method = "POST"
        request.Timeout = timeout
        request.ContentType = "application/x-www-form-urlencoded"
        request.ContentLength = body.Length
        Dim s As Stream = request.GetRequestStream()
        Try
            s.Write(body, 0, body.Length)
        Finally
            s.Close()
        End Try

        Dim reply As String
        Dim response As WebResponse = request.GetResponse()
        Try
            reply = New StreamReader(response.GetResponseStream(), Encoding.UTF8).ReadToEnd()
        Finally
            response.Close()
        End Try

        ' The binding answers with one XML element holding the string; plain text passes as is.
        Try
            Dim doc As New System.Xml.XmlDocument
            doc.LoadXml(reply)
            Return doc.DocumentElement.InnerText
        Catch ex As System.Xml.XmlException
            Return reply
        End Try
    End Function

End Class

Namespace net.kamalpatel.www
    Public Class KamalPatelService
        ''' <summary>Milliseconds.</summary>
        Public Timeout As Integer = 100000

        Public Function Execute(ByVal source As String) As String
            Return WebServiceCall.Post("KamalPatelService", "Execute", Timeout, "source", source)
        End Function
    End Class
End Namespace

Namespace com.aspalliance.www
    Public Class AspAllianceService
        ''' <summary>Milliseconds.</summary>
        Public Timeout As Integer = 100000

        Public Function TranslateCSharpToVB(ByVal source As String) As String
            Return WebServiceCall.Post("AspAllianceService", "TranslateCSharpToVB", Timeout, "source", source)
        End Function
    End Class
End Namespace

Namespace net.xmlforasp.www
    Public Class XmlForAspService
        ''' <summary>Milliseconds.</summary>
        Public Timeout As Integer = 100000

        Public Function BabelFish(ByVal translationMode As String, ByVal sourceData As String) As String
            Return WebServiceCall.Post("XmlForAspService", "BabelFish", Timeout, "translationmode", translationMode, "sourcedata", sourceData)
        End Function
    End Class
End Namespace
