Imports System.Windows.Forms
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Zip

' A stored archive's entries listed in FileList by the program (PreviewItem).
Public Class ArchiveListTests

    ''' <summary>
    ''' Builds zip, tar.gz and rar archives in the temp folder and checks that the program lists
    ''' their entries in FileList. Each check starts the program, opens a library with an item,
    ''' stores the archive as a row and invokes PreviewItem on that row. Listed joins the sixth cell
    ''' with the item text, so an entry "src/b.vb" written with a forward slash reads back as
    ''' "src\b.vb". CloseProgram runs in Finally, so a failing step still shuts the program down
    ''' before the next test.
    ''' </summary>
    Private Shared Function Listed(ByVal archive As String) As String()
        Dim form = StartProgram()
        Try
            OpenLibraryWithItem(form)
            Dim row = StoreFile(form, archive)
            Invoke(form, "PreviewItem", row)
            Return form.FileList.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(5).Text & i.Text).ToArray()
        Finally
            CloseProgram(form)
        End Try
    End Function

    ''' <summary>
    ''' ext is appended after the unique stem, so ".tar.gz" gives a double extension and each call
    ''' names a new file.
    ''' </summary>
    Private Shared Function TempFile(ByVal ext As String) As String
        Return Path.Combine(Path.GetTempPath(), UniqueName("arc") & ext)
    End Function

    <Fact>
    Public Sub ZipEntriesAreListed()
        Dim file = TempFile(".zip")
        Using zip As New ZipOutputStream(System.IO.File.Create(file))
            For Each name In {"a.txt", "src/b.vb"}
                zip.PutNextEntry(New ZipEntry(name))
                Dim bytes = System.Text.Encoding.ASCII.GetBytes("text of " & name)
                zip.Write(bytes, 0, bytes.Length)
            Next
        End Using
        ' Entries come back in the order they were written, and the folder of the second entry
        ' uses a backslash.
        Assert.Equal({"a.txt", "src\b.vb"}, Listed(file))
    End Sub

    Private Shared Function TarGzFile() As String
        Dim file = TempFile(".tar.gz")
        Using tar As New TarOutputStream(New GZipOutputStream(System.IO.File.Create(file)), System.Text.Encoding.ASCII)
            For Each name In {"a.txt", "src/b.vb"}
                Dim bytes = System.Text.Encoding.ASCII.GetBytes("text of " & name)
                Dim entry = TarEntry.CreateTarEntry(name)
                ' Size has to be set before PutNextEntry, because a tar header states the entry's
                ' length ahead of its data.
                entry.Size = bytes.Length
                tar.PutNextEntry(entry)
                tar.Write(bytes, 0, bytes.Length)
                tar.CloseEntry()
            Next
        End Using
        Return file
    End Function

    <Fact>
    Public Sub TarGzEntriesAreListed()
        Assert.Equal({"a.txt", "src\b.vb"}, Listed(TarGzFile()))
    End Sub

    ' A tar entry has no compressed size: its percent cell shows "?" like its size cell.
    <Fact>
    Public Sub TarGzEntriesShowNoSavedPercent()
        Dim form = StartProgram()
        Try
            OpenLibraryWithItem(form)
            Invoke(form, "PreviewItem", StoreFile(form, TarGzFile()))
            Assert.Equal({"??", "??"}, form.FileList.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(3).Text & i.SubItems(4).Text).ToArray())
        Finally
            CloseProgram(form)
        End Try
    End Sub

    <Fact>
    Public Sub RarEntriesAreListed()
        Dim file = TempFile(".rar")
        ' Climbs four folders from the build output to the test data folder. EndsWith is used
        ' because the folder part of names inside the rar is not fixed here.
        System.IO.File.Copy(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "data", "sample.rar"), file)
        Dim names = Listed(file)
        Assert.Contains(names, Function(n) n.EndsWith("hello.txt"))
        Assert.Contains(names, Function(n) n.EndsWith("readme.txt"))
    End Sub

End Class
