Imports System.IO
Imports System.Text

''' <summary>
''' Writes a message as a mail file (RFC 822/MIME, marked unsent) that the user's mail program
''' opens to send it. MailFolder is where the bug report puts that file.
''' </summary>
Public Class Mailer

    ''' <summary>
    ''' The temporary folder, ending with a separator so a file name can be appended.
    ''' </summary>
    Public Shared ReadOnly Property MailFolder() As String
        Get
            Return Path.GetTempPath()
        End Get
    End Property

    ''' <summary>
    ''' Writes the message to mailFile: To, Cc, Subject, the text body and each existing file in
    ''' attachments as a base64 part. Returns False when the file cannot be written.
    ''' </summary>
    Public Shared Function SendMail(ByVal mailFile As String, ByVal cc As String, ByVal mailTo As String, ByVal subject As String, ByVal body As String, ByVal attachments As ArrayList) As Boolean
        Dim boundary As String = "----=_CodeLib_" & Guid.NewGuid().ToString("N")
        Dim sb As New StringBuilder
        sb.Append("X-Unsent: 1" & vbCrLf)
        sb.Append("To: " & mailTo & vbCrLf)
        If cc <> "" Then sb.Append("Cc: " & cc & vbCrLf)
        sb.Append("Subject: " & EncodeHeader(subject) & vbCrLf)
        sb.Append("Date: " & DateTime.Now.ToString("ddd, dd MMM yyyy HH:mm:ss ", Globalization.CultureInfo.InvariantCulture) & DateTime.Now.ToString("zzz").Replace(":", "") & vbCrLf)
        sb.Append("MIME-Version: 1.0" & vbCrLf)
        sb.Append("Content-Type: multipart/mixed; boundary=""" & boundary & """" & vbCrLf & vbCrLf)
        sb.Append("--" & boundary & vbCrLf)
        sb.Append("Content-Type: text/plain; charset=utf-8" & vbCrLf)
        sb.Append("Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf)
        sb.Append(Base64Lines(Encoding.UTF8.GetBytes(body)))
        Try
            If attachments IsNot Nothing Then
                For Each item As Object In attachments
                    Dim fileName As String = CStr(item).Trim()
                    If fileName = "" OrElse Not File.Exists(fileName) Then Continue For
                    sb.Append("--" & boundary & vbCrLf)
                    sb.Append("Content-Type: application/octet-stream; name=""" & Path.GetFileName(fileName) & """" & vbCrLf)
                    sb.Append("Content-Transfer-Encoding: base64" & vbCrLf)
                    sb.Append("Content-Disposition: attachment; filename=""" & Path.GetFileName(fileName) & """" & vbCrLf & vbCrLf)
                    sb.Append(Base64Lines(File.ReadAllBytes(fileName)))
                Next
            End If
            sb.Append("--" & boundary & "--" & vbCrLf)
            File.WriteAllText(mailFile, sb.ToString(), Encoding.ASCII)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    Private Shared Function EncodeHeader(ByVal text As String) As String
        For Each ch As Char In text
            If AscW(ch) > 126 OrElse AscW(ch) < 32 Then
                Return "=?utf-8?B?" & Convert.ToBase64String(Encoding.UTF8.GetBytes(text)) & "?="
            End If
        Next
        Return text
    End Function

    Private Shared Function Base64Lines(ByVal data() As Byte) As String
        Return Convert.ToBase64String(data, Base64FormattingOptions.InsertLineBreaks) & vbCrLf & vbCrLf
    End Function

End Class
