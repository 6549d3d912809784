' Issue 8: the bug report's mail file (Mailer.vb).
Public Class MailerTests

    <Fact>
    Public Sub MailFileHoldsHeadersBodyAndOnePartPerAttachment()
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim first As String = Path.Combine(folder, "log.txt")
        Dim second As String = Path.Combine(folder, "shot.png")
        File.WriteAllText(first, "trace")
        File.WriteAllBytes(second, New Byte() {1, 2, 3})
        Dim mailFile As String = Path.Combine(folder, "report.eml")

        Assert.True(Mailer.SendMail(mailFile, "", "bugs@example.org", "Crash", "It broke.", New ArrayList From {first, second}))

        Dim text As String = File.ReadAllText(mailFile)
        Assert.Contains("To: bugs@example.org" & vbCrLf, text)
        Assert.Contains("Subject: Crash" & vbCrLf, text)
        Assert.Contains(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("It broke.")), text)
        Assert.Contains("filename=""log.txt""", text)
        Assert.Contains("filename=""shot.png""", text)
        Assert.Equal(2, System.Text.RegularExpressions.Regex.Matches(text, "Content-Disposition: attachment").Count)
    End Sub

End Class
