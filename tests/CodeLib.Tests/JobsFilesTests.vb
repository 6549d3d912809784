Imports System.Data.SqlClient
Imports System.Net
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Zip

' The Files tab (attached files, links and URLs), archive contents and pictures, run
' through MainForm's own handlers on a library made by NewTableForm on the SQL Server stand-in.
' Dialogs the handlers open are answered by a timer, as a user would answer them.
Public Class JobsFilesTests
    Implements IDisposable

    Private ReadOnly form As New MainForm()
    Private ReadOnly prefix As String
    Private ReadOnly codeId As Integer
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "j13t" & Guid.NewGuid().ToString("N").Substring(0, 8))

    Public Sub New()
        GetType(MainForm).GetMethod("InitializeMainView", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, Nothing)
        ' The lists keep their selection only once their windows exist.
        For Each list As ListView In New ListView() {form.lvFile, form.FileList, form.PictureList}
            Dim handle As IntPtr = list.Handle
        Next
        OpenCodeLib()
        CreateLibrary("F" & Guid.NewGuid().ToString("N").Substring(0, 8))
        prefix = LibraryConfig.ConnectionPrefix
        LibraryConfig.IsEnabled = True
        Using command As New SqlCommand("INSERT INTO [Items" & prefix & "] (Description, Code, bChild, iSort, ParentID, Notes, NotesText, Syntax) VALUES ('Item', '', 1, 1, 0, '', '', 0);SELECT CAST(SCOPE_IDENTITY() AS int)", LibraryConfig.Connection)
            codeId = CInt(command.ExecuteScalar())
        End Using
        SetField("_currentNode", New TreeNode("Item") With {.Tag = codeId})
        Directory.CreateDirectory(folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.OfType(Of WaitForm)().ToList()
            f.Close()
        Next
        form.Dispose()
        Directory.SetCurrentDirectory(Path.GetTempPath())
        Directory.Delete(folder, True)
    End Sub

    Private Function CallForm(ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' ExtractArchive has two overloads (zip/tar and RAR); the argument types pick one.
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static
        Return GetType(MainForm).GetMethod(name, flags, Nothing, Type.GetTypeArray(args), Nothing).Invoke(form, args)
    End Function

    Private Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

    Private Function Scalar(ByVal sql As String) As Object
        Using command As New SqlCommand(sql, LibraryConfig.Connection)
            Return command.ExecuteScalar()
        End Using
    End Function

    ' Answers every message box or dialog that opens while the handler runs; seen gets each
    ' dialog before it is closed (a ViewerForm is closed without an answer).
    Private Shared Function AnswerDialogs(ByVal answer As DialogResult, Optional ByVal seen As Action(Of Form) = Nothing) As Timer
        Dim t As New DialogAnswerer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                   If Not f.Modal Then Continue For
                                   If seen IsNot Nothing Then seen(f)
                                   If TypeOf f Is ViewerForm Then f.Close() Else f.DialogResult = answer
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    Private Function WriteFile(ByVal name As String, ByVal data() As Byte) As String
        Dim file As String = Path.Combine(folder, name)
        IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    Private Function StoreFile(ByVal name As String, ByVal data() As Byte) As ListViewItem
        Using command As New SqlCommand("INSERT INTO [Files" & prefix & "] (CodeID, Description, [FILE], OrigDateTime, [Size]) VALUES (@CodeID, @Description, @FILE, GETDATE(), @Size);SELECT CAST(SCOPE_IDENTITY() AS int)", LibraryConfig.Connection)
            command.Parameters.AddWithValue("@CodeID", codeId)
            command.Parameters.AddWithValue("@Description", name)
            command.Parameters.Add("@FILE", SqlDbType.Image).Value = data
            command.Parameters.AddWithValue("@Size", data.Length)
            Dim item As ListViewItem = form.lvFile.Items.Add(name)
            item.Tag = CInt(command.ExecuteScalar())
            item.SubItems.AddRange(New String() {"", "", data.Length.ToString()})
            item.Selected = True
            Return item
        End Using
    End Function

    Private Shared Function ZipOf(ByVal ParamArray entries() As String) As Byte()
        Dim buffer As New MemoryStream()
        Using zip As New ZipOutputStream(buffer)
            For Each name As String In entries
                zip.PutNextEntry(New ZipEntry(name))
                Dim data() As Byte = Text.Encoding.ASCII.GetBytes("text of " & name)
                zip.Write(data, 0, data.Length)
            Next
        End Using
        Return buffer.ToArray()
    End Function

    ' Job: drop a URL on the file list; the file is fetched over HTTP and stored in the item.
    ' A link the server refuses is reported and stores nothing; data with no text is not taken.
    <Fact>
    Public Sub DroppedUrlIsDownloadedIntoTheItem()
        Dim body() As Byte = Text.Encoding.ASCII.GetBytes("Sub Downloaded()" & vbCrLf & "End Sub")
        Dim listener As New HttpListener()
        Dim port As Integer = 18100 + New Random().Next(800)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        For i As Integer = 1 To 2
            listener.BeginGetContext(Sub(ar)
                                         Dim context As HttpListenerContext = listener.EndGetContext(ar)
                                         If context.Request.Url.AbsolutePath.EndsWith("Gone.vb") Then
                                             context.Response.StatusCode = 404
                                         Else
                                             context.Response.OutputStream.Write(body, 0, body.Length)
                                         End If
                                         context.Response.Close()
                                     End Sub, Nothing)
        Next
        Dim enter As New DragEventArgs(New DataObject("Custom", 1), 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy)
        CallForm("FilesDragEnter", form.lvFile, enter)
        Assert.Equal(DragDropEffects.None, enter.Effect)
        Dim messages As New List(Of String)
        Try
            Dim drop As New DragEventArgs(New DataObject("System.String", "http://127.0.0.1:" & port & "/lib/Module.VB"), 0, 0, 0, DragDropEffects.All, DragDropEffects.None)
            CallForm("FilesDragEnter", form.lvFile, drop)
            CallForm("FilesDragDrop", form.lvFile, drop)
            drop = New DragEventArgs(New DataObject("System.String", "http://127.0.0.1:" & port & "/lib/Gone.vb"), 0, 0, 0, DragDropEffects.All, DragDropEffects.Link)
            Using AnswerDialogs(DialogResult.OK, Sub(f) messages.Add(f.Text))
                CallForm("FilesDragDrop", form.lvFile, drop)
            End Using
        Finally
            listener.Close()
        End Try

        Assert.Equal("module.vb", form.lvFile.Items(0).Text)
        Assert.Equal(body.Length, CInt(Scalar("SELECT DataLength([FILE]) FROM [Files" & prefix & "] WHERE Description = 'module.vb' AND CodeID = " & codeId)))
        Assert.Equal(New String() {"Error"}, messages.ToArray())
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM [Files" & prefix & "]")))
        Assert.False(Application.OpenForms.OfType(Of WaitForm)().Any(Function(w) w.Visible))
    End Sub

    ' Job: drop files; a second file of a name already attached asks before replacing: No keeps
    ' the stored one, Yes replaces it. The stored body is as long as the file (no placeholder byte left).
    <Fact>
    Public Sub DroppedFileOfAnAttachedNameIsReplacedOnlyWhenConfirmed()
        Dim file As String = WriteFile("notes.txt", Text.Encoding.ASCII.GetBytes("first"))
        Dim drop As New DataObject(DataFormats.FileDrop, New String() {file})
        CallForm("FilesDragDrop", form.lvFile, New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        IO.File.WriteAllBytes(file, Text.Encoding.ASCII.GetBytes("second, longer"))
        Dim asked As New List(Of String)
        Using AnswerDialogs(DialogResult.No, Sub(f) asked.Add(f.GetType().Name))
            CallForm("FilesDragDrop", form.lvFile, New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        End Using

        Assert.Equal(New String() {"FileDescriptionDialog"}, asked.ToArray())
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM [Files" & prefix & "] WHERE Description = 'notes.txt'")))
        Assert.Equal(5, CInt(Scalar("SELECT DataLength([FILE]) FROM [Files" & prefix & "] WHERE Description = 'notes.txt'")))
        Using AnswerDialogs(DialogResult.Yes)
            CallForm("FilesDragDrop", form.lvFile, New DragEventArgs(drop, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        End Using
        Assert.Equal(14, CInt(Scalar("SELECT DataLength([FILE]) FROM [Files" & prefix & "] WHERE Description = 'notes.txt'")))
    End Sub

    ' Job: link a folder (path only); linking it again is refused with a message.
    <Fact>
    Public Sub LinkedFolderIsStoredAsItsPathOnce()
        Assert.True(CBool(CallForm("SaveFile", folder, True)))
        Using AnswerDialogs(DialogResult.OK)
            Assert.False(CBool(CallForm("SaveFile", folder, True)))
        End Using

        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM [Files" & prefix & "] WHERE Description = '" & folder & "' AND [FILE] IS NULL AND [Size] = 0")))
    End Sub

    ' Job: remove entries whose path is gone (a linked path is told by its separator here).
    <Fact>
    Public Sub ReloadRemovesLinkedFilesThatAreGone()
        Dim kept As String = WriteFile("kept.vb", New Byte() {1})
        Dim gone As String = WriteFile("gone.vb", New Byte() {2})
        CallForm("SaveFile", kept, True)
        CallForm("SaveFile", gone, True)
        IO.File.Delete(gone)
        Using AnswerDialogs(DialogResult.Yes)
            CallForm("RemoveMissingFiles", form, EventArgs.Empty)
        End Using

        Assert.Equal(New String() {kept}, form.lvFile.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM [Files" & prefix & "] WHERE Description = '" & gone & "'")))
    End Sub

    ' Job: delete records from the popup, and the linked file on disk when the user says so.
    <Fact>
    Public Sub DeleteRemovesTheRecordAndTheLinkedFileWhenAsked()
        Dim linked As String = WriteFile("linked.cs", New Byte() {1, 2})
        CallForm("SaveFile", linked, True)
        form.lvFile.Items(0).Selected = True
        Using AnswerDialogs(DialogResult.Yes)
            CallForm("DeleteFromMenu", form, EventArgs.Empty)
        End Using

        Assert.False(IO.File.Exists(linked))
        Assert.Equal(0, form.lvFile.Items.Count)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM [Files" & prefix & "] WHERE CodeID = " & codeId)))
    End Sub

    ' Job: view a stored file that is neither picture nor text: the viewer shows its bytes.
    <Fact>
    Public Sub ViewingAStoredBinaryFileShowsItsBytes()
        Dim data() As Byte = {0, 1, 2, 250, 255}
        StoreFile("data.bin", data)
        Dim shown() As Byte = Nothing
        Using AnswerDialogs(DialogResult.OK, Sub(f) If TypeOf f Is ViewerForm Then shown = CType(f, ViewerForm).bvViewer.GetBytes())
            CallForm("lvFile_DoubleClick", form.lvFile, EventArgs.Empty)
        End Using

        Assert.Equal(data, shown)
    End Sub

    ' Job: view a stored file whose name has no dot: the viewer shows its bytes.
    <Fact>
    Public Sub ViewingAStoredFileWithoutExtensionShowsItsBytes()
        Dim data() As Byte = {3, 4, 5}
        StoreFile("Makefile", data)
        Dim shown() As Byte = Nothing
        Using AnswerDialogs(DialogResult.OK, Sub(f) If TypeOf f Is ViewerForm Then shown = CType(f, ViewerForm).bvViewer.GetBytes())
            CallForm("lvFile_DoubleClick", form.lvFile, EventArgs.Empty)
        End Using

        Assert.Equal(data, shown)
    End Sub

    ' Job: delete an entry from a stored .zip, by the popup's Delete and by the Delete key; the
    ' archive is written back without it.
    <Fact>
    Public Sub DeletingAZipEntryRewritesTheStoredArchive()
        Dim item As ListViewItem = StoreFile("code.zip", ZipOf("readme.txt", "src/a.vb", "b.txt"))
        CallForm("lvFile_DoubleClick", form.lvFile, EventArgs.Empty)
        form.FileList.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "a.vb").Selected = True
        Using AnswerDialogs(DialogResult.Yes)
            CallForm("OnDeleteClick", form, EventArgs.Empty)
            form.FileList.Items.Cast(Of ListViewItem)().First(Function(i) i.Text = "b.txt").Selected = True
            TestSupport.Invoke(form.FileList, "OnKeyDown", New KeyEventArgs(Keys.Delete))
        End Using

        Dim stored() As Byte = CType(Scalar("SELECT [FILE] FROM [Files" & prefix & "] WHERE ID = " & CInt(item.Tag)), Byte())
        Using zip As New ZipFile(New MemoryStream(stored))
            Assert.Equal(New String() {"readme.txt"}, zip.Cast(Of ZipEntry)().Select(Function(e) e.Name).ToArray())
        End Using
        Assert.Equal(New String() {"readme.txt"}, form.FileList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
    End Sub

    ' Job: extract a listed archive entry to a folder, keeping its folder inside the archive.
    <Fact>
    Public Sub ExtractingAListedZipEntryKeepsItsFolder()
        StoreFile("code.zip", ZipOf("src/deep/b.vb"))
        CallForm("lvFile_DoubleClick", form.lvFile, EventArgs.Empty)
        Dim entry As ListViewItem = form.FileList.Items(0)
        ' ExtractSelected joins the listed folder and name the same way before extracting.
        Dim written As String = CStr(CallForm("ExtractArchive", entry.SubItems(5).Text & entry.Text, folder, False, True, "Zip"))

        Assert.Equal("text of src/deep/b.vb", IO.File.ReadAllText(Path.Combine(folder, "src", "deep", "b.vb")))
        Assert.Equal(Path.Combine(folder, "src", "deep", "b.vb"), written)
    End Sub

    ' Job: extract a damaged entry of a stored .zip: the error leaves the library usable.
    <Fact>
    Public Sub ExtractingADamagedZipEntryLeavesTheLibraryUsable()
        Dim data() As Byte = ZipOf("a.txt")
        ' The entry's data follows its 30-byte local header and its name.
        data(30 + 5 + 2) = CByte(data(30 + 5 + 2) Xor &HFF)
        StoreFile("code.zip", data)
        form.lvFile.Items(0).Selected = True
        SetField("_pendingItem", form.lvFile.Items(0))
        Assert.ThrowsAny(Of Exception)(Sub() CallForm("ExtractArchive", "a.txt", folder, False, True, "Zip"))

        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM [Files" & prefix & "] WHERE CodeID = " & codeId)))
    End Sub

    ' Job: view an empty file listed in a stored .zip: the viewer shows no bytes.
    <Fact>
    Public Sub ViewingAnEmptyZipEntryShowsNoBytes()
        Dim buffer As New MemoryStream()
        Using zip As New ZipOutputStream(buffer)
            zip.PutNextEntry(New ZipEntry("empty.bin"))
        End Using
        StoreFile("code.zip", buffer.ToArray())
        CallForm("lvFile_DoubleClick", form.lvFile, EventArgs.Empty)
        Dim shown() As Byte = Nothing
        Using AnswerDialogs(DialogResult.OK, Sub(f) If TypeOf f Is ViewerForm Then shown = CType(f, ViewerForm).bvViewer.GetBytes())
            CallForm("PreviewItem", form.FileList.Items(0))
        End Using

        Assert.Empty(shown)
    End Sub

    ' Job: list a stored .tar.gz whose second header is damaged: the entry before it is listed
    ' and the error is shown.
    <Fact>
    Public Sub DamagedTarGzListsTheEntryBeforeTheDamage()
        Dim tarData As New MemoryStream()
        Using tar As New TarOutputStream(tarData, Text.Encoding.ASCII)
            For Each name As String In New String() {"a.txt", "b.txt"}
                Dim data() As Byte = Text.Encoding.ASCII.GetBytes("text of " & name)
                Dim entry As TarEntry = TarEntry.CreateTarEntry(name)
                entry.Size = data.Length
                tar.PutNextEntry(entry)
                tar.Write(data, 0, data.Length)
                tar.CloseEntry()
            Next
        End Using
        Dim raw() As Byte = tarData.ToArray()
        ' The second header starts after the first header and its one data block.
        raw(1024) = CByte(AscW("c"))
        Dim gz As New MemoryStream()
        Using zip As New GZipOutputStream(gz)
            zip.Write(raw, 0, raw.Length)
        End Using
        StoreFile("code.tar.gz", gz.ToArray())
        Dim asked As New List(Of String)
        Using AnswerDialogs(DialogResult.OK, Sub(f) asked.Add(f.Text))
            CallForm("lvFile_DoubleClick", form.lvFile, EventArgs.Empty)
        End Using

        Assert.Equal(New String() {"a.txt"}, form.FileList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Assert.Equal(New String() {"Error"}, asked.ToArray())
    End Sub

    ' Job: add picture files; Delete removes the selected picture after confirmation.
    <Fact>
    Public Sub DeletedPictureLeavesTheItem()
        Using picture As New Bitmap(4, 3)
            picture.Save(Path.Combine(folder, "a.png"), Imaging.ImageFormat.Png)
            picture.Save(Path.Combine(folder, "b.png"), Imaging.ImageFormat.Png)
        End Using
        form.ImportPicture(Path.Combine(folder, "a.png"))
        form.ImportPicture(Path.Combine(folder, "b.png"))
        form.LoadPictures(0)
        Assert.Equal(New String() {"b.png", "a.png"}, form.PictureList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Using AnswerDialogs(DialogResult.Yes)
            CallForm("DeleteSelectedClick", form, EventArgs.Empty)
        End Using

        Assert.Equal(New String() {"a.png"}, form.PictureList.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM [Pics" & prefix & "] WHERE CodeID = " & codeId)))
    End Sub

    ' Job: capture the screen into the item's pictures. A capture that can't be saved imports
    ' nothing; a file already named with today's date stays where it is.
    <Fact>
    Public Sub FailedCaptureLeavesTodaysOlderFile()
        Directory.SetCurrentDirectory(folder)
        Dim older = Path.Combine(folder, Now.ToString("yyyyMMdd") & ".jpg")
        Using picture As New Bitmap(4, 3)
            picture.Save(older, Imaging.ImageFormat.Jpeg)
        End Using
        Dim capture As New CaptureForm(form)
        capture.CaptureMode = CaptureForm.CaptureKind.FULL
        ' A screen image smaller than the full-screen selection: cutting it out fails.
        TestSupport.SetField(capture, "screenImage", New Bitmap(4, 3))
        Using AnswerDialogs(DialogResult.OK)
            Invoke(capture, "CaptureForm_MouseUp", capture, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
        End Using
        capture.Dispose()

        Assert.True(File.Exists(older))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM [Pics" & prefix & "] WHERE CodeID = " & codeId)))
    End Sub

    ' Job: view a picture large: the viewer opens on the selected picture and pages the list.
    <Fact>
    Public Sub ViewLargeShowsTheSelectedPictureOfTheList()
        Using picture As New Bitmap(6, 5)
            picture.Save(Path.Combine(folder, "c.png"), Imaging.ImageFormat.Png)
        End Using
        Using picture As New Bitmap(40, 10)
            picture.Save(Path.Combine(folder, "d.png"), Imaging.ImageFormat.Png)
        End Using
        form.ImportPicture(Path.Combine(folder, "c.png"))
        form.ImportPicture(Path.Combine(folder, "d.png"))
        form.LoadPictures(0)
        form.PictureList.Items(0).Selected = False
        form.PictureList.Items(1).Selected = True
        Dim position As String = Nothing
        Dim size, paged, box As Size
        Using AnswerDialogs(DialogResult.OK, Sub(f)
                                                 Dim viewer As ViewerForm = CType(f, ViewerForm)
                                                 position = viewer.PositionPanel.Text
                                                 size = viewer.pbViewer.Image.Size
                                                 MainViewTests.ClickToolBarItem(viewer, "tbbPrevious")
                                                 paged = viewer.pbViewer.Image.Size
                                                 box = viewer.pbViewer.Controls(0).Size
                                             End Sub)
            CallForm("ViewPictureClick", form, EventArgs.Empty)
        End Using

        Assert.Equal("2/2", position)
        Assert.Equal(New Size(6, 5), size)
        ' "<" shows the previous picture fitted with its own ratio, not in the box of the last one.
        Assert.Equal(New Size(40, 10), paged)
        Assert.InRange(box.Width / box.Height, 3.9, 4.1)
    End Sub

    ' Job: view a picture large whose record cannot be read: the viewer says "1/1" and ">" then
    ' shows the second picture of the list, not the third.
    <Fact>
    Public Sub ViewLargePagesOnFromTheFirstPictureWhenItFailsToLoad()
        For Each name As String In New String() {"e.png", "f.png", "g.png"}
            Using picture As New Bitmap(4, 4)
                picture.Save(Path.Combine(folder, name), Imaging.ImageFormat.Png)
            End Using
            form.ImportPicture(Path.Combine(folder, name))
        Next
        form.LoadPictures(0)
        For Each item As ListViewItem In form.PictureList.Items
            item.Selected = False
        Next
        form.PictureList.Items(0).Selected = True
        Scalar("DELETE FROM [Pics" & prefix & "] WHERE ID = " & CInt(form.PictureList.Items(0).Tag))
        Dim position As String = Nothing
        Dim paged As String = Nothing
        Using AnswerDialogs(DialogResult.OK, Sub(f)
                                                 Dim viewer As ViewerForm = CType(f, ViewerForm)
                                                 position = viewer.PositionPanel.Text
                                                 MainViewTests.ClickToolBarItem(viewer, "tbbNext")
                                                 paged = viewer.Text
                                             End Sub)
            CallForm("ViewPictureClick", form, EventArgs.Empty)
        End Using

        Assert.Equal("1/1", position)
        Assert.Equal(form.PictureList.Items(1).Text, paged)
    End Sub

    ' Job: rename an entry from its properties dialog; a stored file keeps its body.
    <Fact>
    Public Sub RenamedEntryKeepsItsStoredBody()
        Dim item As ListViewItem = StoreFile("old.txt", New Byte() {7, 8})
        Using AnswerDialogs(DialogResult.OK, Sub(f) CType(f, FilePropertiesForm).txtName.Text = "new.txt")
            CallForm("EditFileProperties", form, EventArgs.Empty)
        End Using

        Assert.Equal("new.txt", item.Text)
        Assert.Equal(2, CInt(Scalar("SELECT DataLength([FILE]) FROM [Files" & prefix & "] WHERE Description = 'new.txt' AND ID = " & CInt(item.Tag))))
    End Sub

    ' Job: drop a bitmap (DIB) on the file list; it is stored as a JPEG named by the date.
    <Fact>
    Public Sub DroppedBitmapIsStoredAsAJpeg()
        Dim dib As New MemoryStream()
        Dim writer As New BinaryWriter(dib)
        For Each value As Integer In New Integer() {40, 2, 2}
            writer.Write(value)
        Next
        writer.Write(CShort(1))
        writer.Write(CShort(24))
        For i As Integer = 1 To 6
            writer.Write(0)
        Next
        writer.Write(New Byte() {0, 0, 255, 0, 0, 255, 0, 0, 0, 255, 0, 0, 255, 0, 0, 0})
        Dim data As New DataObject(DataFormats.Dib, dib)
        CallForm("FilesDragDrop", form.lvFile, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))

        Dim stored() As Byte = CType(Scalar("SELECT [FILE] FROM [Files" & prefix & "] WHERE Description = '" & Now.ToString("yyyyMMdd") & ".jpg'"), Byte())
        Using picture As Image = Image.FromStream(New MemoryStream(stored))
            Assert.Equal(New Size(2, 2), picture.Size)
        End Using
    End Sub

    ' Job: rename a picture from its properties dialog.
    <Fact>
    Public Sub RenamedPictureIsSavedUnderTheNewName()
        Using picture As New Bitmap(3, 3)
            picture.Save(Path.Combine(folder, "e.png"), Imaging.ImageFormat.Png)
        End Using
        form.ImportPicture(Path.Combine(folder, "e.png"))
        form.LoadPictures(0)
        Using AnswerDialogs(DialogResult.OK, Sub(f) CType(f, FilePropertiesForm).txtName.Text = "renamed.png")
            CallForm("EditPictureProperties", form, EventArgs.Empty)
        End Using

        Assert.Equal("renamed.png", form.PictureList.Items(0).Text)
        Assert.Equal("renamed.png", CStr(Scalar("SELECT Description FROM [Pics" & prefix & "] WHERE CodeID = " & codeId)))
    End Sub

    ' Job: move through the pictures with the arrow keys; the pane shows the selected one.
    <Fact>
    Public Sub ArrowKeyShowsTheSelectedPictureInThePane()
        Using picture As New Bitmap(8, 2)
            picture.Save(Path.Combine(folder, "wide.png"), Imaging.ImageFormat.Png)
        End Using
        Using picture As New Bitmap(2, 8)
            picture.Save(Path.Combine(folder, "tall.png"), Imaging.ImageFormat.Png)
        End Using
        form.ImportPicture(Path.Combine(folder, "wide.png"))
        form.ImportPicture(Path.Combine(folder, "tall.png"))
        form.LoadPictures(0)
        form.PictureList.Items(0).Selected = False
        form.PictureList.Items(1).Selected = True
        CallForm("PictureListKeyUp", form.PictureList, New KeyEventArgs(Keys.Down))

        Assert.Equal(New Size(8, 2), form.PictureBox1.Image.Size)
    End Sub

End Class
