Imports System.Text.RegularExpressions

' MainForm.26.vb: SavePageAsMhtml packs a local page and the picture it shows into an .mht.
Public Class MhtmlTests

    <Fact>
    Public Sub PageAndPictureReadBackFromMht()
        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), UniqueName("page"))).FullName
        Dim picture = Path.Combine(folder, "dot.png")
        Using bmp As New System.Drawing.Bitmap(2, 2)
            bmp.Save(picture, System.Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim page = Path.Combine(folder, "page.htm")
        File.WriteAllText(page, "<html><body><p>Hello page</p><img src=""dot.png""></body></html>")

        Dim form As New MainForm()
        Dim mht = Path.Combine(folder, "saved.mht")
        SetField(form, "_filePath", mht)
        Dim text = CStr(Invoke(form, "SavePageAsMhtml", "file://" & page))
        form.Dispose()

        Assert.Contains("Hello page", text)
        Dim mime = File.ReadAllText(mht)
        Dim boundary = Regex.Match(mime, "boundary=""([^""]+)""").Groups(1).Value
        Dim bodies = mime.Split({"--" & boundary}, StringSplitOptions.None).Skip(1).
            Where(Function(p) p.Contains("Content-Location")).
            Select(Function(p) Convert.FromBase64String(p.Substring(p.IndexOf(vbCrLf & vbCrLf)).Trim())).ToArray()
        Assert.Equal(2, bodies.Length)
        Assert.Contains("<img src=""dot.png"">", System.Text.Encoding.UTF8.GetString(bodies(0)))
        Assert.Equal(File.ReadAllBytes(picture), bodies(1))
    End Sub

End Class
