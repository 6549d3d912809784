' MainForm.FileBlobs.vb: a file bigger than one 1 MB chunk goes up in chunks (SaveFile ->
' UploadFileChunks) and comes back down in chunks (ExtractSelectedFiles -> DownloadFileBlob).
Public Class FileBlobTests

    <Fact>
    Public Sub ChunkedUploadAndDownloadRoundTrip()
        Dim form = StartProgram()
        OpenLibraryWithItem(form)
        Dim data(2500122) As Byte
        Call New Random(7).NextBytes(data)
        Dim source = Path.Combine(Path.GetTempPath(), UniqueName("big") & ".bin")
        File.WriteAllBytes(source, data)
        StoreFile(form, source)

        Dim folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), UniqueName("down"))).FullName
        Dim files = CType(Invoke(form, "ExtractSelectedFiles", folder, form.lvFile, ""), ArrayList)
        Assert.Equal(data, File.ReadAllBytes(CStr(files(0))))
        CloseProgram(form)
    End Sub

End Class
