Imports System.Data.SqlClient

' The web page tab. Each test runs one job through MainForm's own handlers on an item of
' a library made by NewTableForm on the SQL Server stand-in, with pages made in a temp folder.
Public Class JobsWebTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own MainForm,
    ''' item row and page folder.
    ''' </summary>
    Private ReadOnly form As New MainForm()
    ''' <summary>
    ''' Eight hex characters from a new GUID give each test its own folder under the temp path, so
    ''' runs do not share pages; Dispose deletes it with everything in it.
    ''' </summary>
    Private ReadOnly site As String = Path.Combine(Path.GetTempPath(), "web" & Guid.NewGuid().ToString("N").Substring(0, 8))
    Private ReadOnly prefix As String
    Private ReadOnly id As Integer

    Public Sub New()
        OpenCodeLib()
        CreateLibrary("W" & Guid.NewGuid().ToString("N").Substring(0, 8))
        ' The prefix is read after CreateLibrary, and every query below builds its table names
        ' from it, as Items & prefix and Web & prefix.
        prefix = LibraryConfig.ConnectionPrefix
        LibraryConfig.IsEnabled = True
        ' The INSERT returns no result set, so ExecuteScalar gets the SELECT's value. CAST to int
        ' turns SCOPE_IDENTITY's numeric result into a plain integer for CInt. That id is later
        ' the CodeID that StoredPage looks up.
        Using command As New SqlCommand("INSERT INTO [Items" & prefix & "] (Description, Code, bChild, iSort, ParentID, Notes, NotesText, Syntax) VALUES ('Page item', '', 1, 1, 0, '', '', 0);SELECT CAST(SCOPE_IDENTITY() AS int)", LibraryConfig.Connection)
            id = CInt(command.ExecuteScalar())
        End Using

        Directory.CreateDirectory(site)
        ' A real 20x10 PNG gives pic.html a picture, so a complete-page save has an image part for
        ' the Content-Type: image/png checks to find.
        Using picture As New Bitmap(20, 10)
            picture.Save(Path.Combine(site, "pic.png"), Imaging.ImageFormat.Png)
        End Using
        File.WriteAllText(Path.Combine(site, "pic.html"), "<html><head><title>Picture</title></head><body><p>A red picture.</p><img src=""pic.png""></body></html>")
        ' frames.html has no text of its own; its text is only in left.html and right.html, so
        ' seeing both texts shows that the frames came back.
        File.WriteAllText(Path.Combine(site, "frames.html"), "<html><head><title>Frames</title></head><frameset cols=""50%,50%""><frame src=""left.html""><frame src=""right.html""></frameset></html>")
        File.WriteAllText(Path.Combine(site, "left.html"), "<html><body><p>Left frame text</p><img src=""pic.png""></body></html>")
        File.WriteAllText(Path.Combine(site, "right.html"), "<html><body><p>Right frame text</p></body></html>")

        ' The item is the selected node before the view wires the tree's handlers.
        Dim node As TreeNode = form.tvCodeItems.Nodes.Add("Page item")
        ' The node's Tag carries the item id as text, the same id the inserted row got.
        node.Tag = CStr(id)
        form.tvCodeItems.SelectedNode = node
        SetField("_currentNode", node)
        form.lblDescription.Text = "Page item"
        Invoke("InitializeMainView")
        ' Reading Handle creates the window handle, so controls that need one work without the
        ' form being shown.
        Dim handle As IntPtr = form.Handle
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disposed before its folder is deleted, so the folder can be removed with
        ' everything in it.
        form.Dispose()
        Directory.Delete(site, True)
    End Sub

    Private Function Invoke(ByVal name As String, ByVal ParamArray args() As Object) As Object
        ' Parameter types are chosen per argument: an EventArgs becomes EventArgs and anything
        ' else Object. Invoke("NavigateToAddress", form, EventArgs.Empty) therefore looks up
        ' NavigateToAddress(Object, EventArgs), and Invoke("ExportPage") with no arguments looks
        ' up the parameterless ExportPage. If no method matches, GetMethod returns Nothing and the
        ' call throws NullReferenceException.
        Dim types As Type() = args.Select(Function(a) If(TypeOf a Is EventArgs, GetType(EventArgs), GetType(Object))).ToArray()
        Return GetType(MainForm).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, types, Nothing).Invoke(form, args)
    End Function

    Private Function GetField(ByVal name As String) As Object
        Return GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(form)
    End Function

    Private Sub SetField(ByVal name As String, ByVal value As Object)
        GetType(MainForm).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(form, value)
    End Sub

    ' Works the first open form of type T (that fits) while a modal call waits.
    Private Shared Function WhenFormOpens(Of T As Form)(ByVal act As Action(Of T), Optional ByVal fits As Func(Of T, Boolean) = Nothing) As Timer
        ' The timer ticks every 50 ms. A modal ShowDialog keeps pumping messages, so Tick still
        ' fires while the handler under test waits for the dialog.
        Dim timer As New DialogAnswerer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' Only visible forms count, and fits narrows the choice
                                   ' further, as in the export test where it picks the form that
                                   ' holds an OK button.
                                   Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (fits Is Nothing OrElse fits(f)))
                                   If shown Is Nothing Then Return
                                   ' The timer stops before act runs, so a dialog that act leaves
                                   ' open, or one it opens next, is not handled twice. Using
                                   ' disposes the timer once the call returns, even if no form
                                   ' ever opened.
                                   timer.Stop()
                                   act(shown)
                               End Sub
        timer.Start()
        Return timer
    End Function

    Private Sub OpenPage(ByVal fileName As String)
        ' The full local path goes in as the address, so the saved row's Description is that path,
        ' as SavedPageIsStoredWithItsPictureAndShownAgainFromTheDatabase checks.
        SetField("_currentUrl", Path.Combine(site, fileName))
        Invoke("NavigateToAddress", form, EventArgs.Empty)
    End Sub

    ' Picks an entry of the save-mode drop-down: 0 complete page, 1 HTML only.
    Private Sub SaveWith(ByVal entry As Integer)
        ' The chosen menu command is the sender. HtmlOnlySaveLeavesThePictureOut checks that entry
        ' 1 ends up checked.
        Invoke("WebSaveModeClick", form._webSaveModeMenu.MenuCommands(entry), EventArgs.Empty)
    End Sub

    Private Function StoredPage() As Object()
        ' Returns Nothing when the item has no Web row, which the delete test relies on. Otherwise
        ' it returns an array: 0 the address, 1 the stored file decoded as ASCII so its MIME
        ' headers can be searched, 2 the page's text.
        Using command As New SqlCommand("SELECT [Description], [File], TextBody FROM [Web" & prefix & "] WHERE CodeID = @CodeID", LibraryConfig.Connection)
            command.Parameters.AddWithValue("@CodeID", id)
            Using reader As SqlDataReader = command.ExecuteReader()
                If Not reader.Read() Then Return Nothing
                Return New Object() {reader("Description").ToString(), Text.Encoding.ASCII.GetString(CType(reader("File"), Byte())), reader("TextBody").ToString()}
            End Using
        End Using
    End Function

    Private Function ShownText() As String
        ' The page text is read from the browser control's first child control.
        Return form.AxWebBrowser1.webBrowser.Controls(0).Text
    End Function

    ' Removes the item's cached page, saved frames and pictures, so the page can only come from the database.
    Private Sub ClearCache()
        ' For a _filePath of C:\cache\5.mht this deletes 5.mht, 5.htm, 0.htm, 1.htm and the folder
        ' 5_files. File.Delete ignores missing files, but Directory.Delete throws if the _files
        ' folder does not exist, so a save must have made it.
        Dim mht As String = CStr(GetField("_filePath"))
        For Each cached As String In New String() {mht, Path.ChangeExtension(mht, ".htm"), Path.Combine(Path.GetDirectoryName(mht), "0.htm"), Path.Combine(Path.GetDirectoryName(mht), "1.htm")}
            File.Delete(cached)
        Next
        Directory.Delete(Path.ChangeExtension(mht, Nothing) & "_files", True)
    End Sub

    Private Shared Function ButtonOf(ByVal parent As Control, ByVal text As String) As Button
        ' Searches depth-first and returns the first Button with that text, or Nothing if none is
        ' found.
        For Each child As Control In parent.Controls
            If TypeOf child Is Button AndAlso child.Text = text Then Return CType(child, Button)
            Dim found As Button = ButtonOf(child, text)
            If Not found Is Nothing Then Return found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub OpenAddressShowsThePageAndOffersToSaveIt()
        ' The browser host passes the browser's events on.
        Dim told As New List(Of String)
        ' Recording both events in order makes the later assertion show TitleChanged came once,
        ' before Navigated.
        AddHandler form.AxWebBrowser1.TitleChanged, Sub(sender, e) told.Add(e.Title)
        AddHandler form.AxWebBrowser1.Navigated, Sub(sender, e) told.Add(Path.GetFileName(e.Url))
        Using WhenFormOpens(Of OpenWebForm)(Sub(dialog)
                                                ' OK stays off while the address box is empty and
                                                ' turns on once text is typed.
                                                Assert.False(dialog.btnOK.Enabled)
                                                dialog.txtAddress.Text = Path.Combine(site, "pic.html")
                                                Assert.True(dialog.btnOK.Enabled)
                                                dialog.btnOK.PerformClick()
                                            End Sub)
            Invoke("OpenAddressClick", form, EventArgs.Empty)
        End Using
        Assert.Contains("A red picture.", ShownText())
        ' Toolbar item 1 is the save offer that OpenAddressClick enables.
        Assert.True(CType(GetField("_webToolBar"), UtilityLibrary.CommandBars.ToolBarEx).Items(1).Enabled)
        Assert.Equal(New String() {"Picture", "pic.html"}, told.ToArray())
    End Sub

    <Fact>
    Public Sub TooShortAnAddressLeavesSaveOff()
        ' OpenAddressClick offers saving only for an address longer than 7 characters.
        Using WhenFormOpens(Of OpenWebForm)(Sub(dialog)
                                                ' "nopage" has 6 characters, below the length for
                                                ' which saving is offered.
                                                dialog.txtAddress.Text = "nopage"
                                                dialog.btnOK.PerformClick()
                                            End Sub)
            Invoke("OpenAddressClick", form, EventArgs.Empty)
        End Using
        Assert.False(CType(GetField("_webToolBar"), UtilityLibrary.CommandBars.ToolBarEx).Items(1).Enabled)
    End Sub

    <Fact>
    Public Sub SavedPageIsStoredWithItsPictureAndShownAgainFromTheDatabase()
        OpenPage("pic.html")
        SaveWith(0)
        Dim row As Object() = StoredPage()
        Assert.Equal(Path.Combine(site, "pic.html"), row(0))
        ' A complete save keeps the picture as its own PNG part, while row(2) holds only the
        ' page's visible text.
        Assert.Contains("Content-Type: image/png", CStr(row(1)))
        Assert.Equal("A red picture.", row(2))

        ClearCache()
        form.AxWebBrowser1.webBrowser.Clear()
        ' The parameterless ExportPage returns True when it has rebuilt the page from the stored
        ' row, with nothing left in the cache to fall back on.
        Assert.True(CBool(GetType(MainForm).GetMethod("ExportPage", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, Type.EmptyTypes, Nothing).Invoke(form, Nothing)))
        Assert.Contains("A red picture.", ShownText())
    End Sub

    ' A page read over HTTP keeps a picture given under a folder that its address names
    ' ("docs/pic.png" on /app/docs/page.html is fetched from /app/docs/pic.png).
    <Fact>
    Public Sub SavedHttpPageKeepsItsPictureFromTheFolderOfItsAddress()
        Dim bodies As New Dictionary(Of String, Byte()) From {
            {"/app/docs/page.html", Text.Encoding.ASCII.GetBytes("<html><body><p>Served page.</p><img src=""docs/pic.png""></body></html>")},
            {"/app/docs/pic.png", File.ReadAllBytes(Path.Combine(site, "pic.png"))}}
        Dim listener As New System.Net.HttpListener()
        ' Next(800) gives 0 to 799, so the port falls in 18900 to 19699, which lowers the chance
        ' of a clash with another run.
        Dim port As Integer = 18900 + New Random().Next(800)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        ' serve is declared first so the lambda can pass itself to BeginGetContext and accept the
        ' next request.
        Dim serve As AsyncCallback = Nothing
        serve = Sub(ar)
                    Dim context As System.Net.HttpListenerContext
                    Try
                        ' After listener.Close, EndGetContext throws; returning without arming
                        ' again ends the serving loop.
                        context = listener.EndGetContext(ar)
                    Catch ex As Exception
                        Return
                    End Try
                    ' The listener is armed again before this request is answered, so the picture
                    ' request that follows the page can be accepted meanwhile.
                    listener.BeginGetContext(serve, Nothing)
                    Dim body() As Byte = Nothing
                    ' Only the two paths in bodies are served. Any other path, such as
                    ' /app/docs/docs/pic.png, gets 404, so the picture part is stored only if it
                    ' was asked for at /app/docs/pic.png.
                    If bodies.TryGetValue(context.Request.Url.AbsolutePath, body) Then
                        context.Response.OutputStream.Write(body, 0, body.Length)
                    Else
                        context.Response.StatusCode = 404
                    End If
                    context.Response.Close()
                End Sub
        listener.BeginGetContext(serve, Nothing)
        Try
            SetField("_currentUrl", "http://127.0.0.1:" & port & "/app/docs/page.html")
            Invoke("NavigateToAddress", form, EventArgs.Empty)
            SaveWith(0)
        Finally
            ' The Finally block closes the listener even if navigation or saving throws.
            listener.Close()
        End Try

        Assert.Contains("Content-Type: image/png", CStr(StoredPage()(1)))
    End Sub

    <Fact>
    Public Sub HtmlOnlySaveLeavesThePictureOut()
        OpenPage("pic.html")
        SaveWith(1)
        ' An HTML-only save stores no image part, and the chosen mode stays checked.
        Assert.DoesNotContain("image/png", CStr(StoredPage()(1)))
        Assert.True(form._webSaveModeMenu.MenuCommands(1).Checked)
    End Sub

    <Fact>
    Public Sub SavedFramePageComesBackWithItsFrames()
        OpenPage("frames.html")
        SaveWith(0)
        ClearCache()
        form.AxWebBrowser1.webBrowser.Clear()
        ' The return value is not checked here; the two frame texts show that the frameset was
        ' rebuilt from the database.
        GetType(MainForm).GetMethod("ExportPage", BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, Type.EmptyTypes, Nothing).Invoke(form, Nothing)
        Assert.Contains("Left frame text", ShownText())
        Assert.Contains("Right frame text", ShownText())
    End Sub

    ' After a page with a picture was saved, the new page's .mht holds its html alone.
    <Fact>
    Public Sub NewPageIsStoredWithItsTitleInItsCharset()
        OpenPage("pic.html")
        SaveWith(0)
        Using WhenFormOpens(Of NewPageDialog)(Sub(dialog)
                                                  ' The title holds a letter that ASCII lacks, so it
                                                  ' only survives if the page is written in the chosen
                                                  ' windows-1250 charset.
                                                  dialog.txtTitle.Text = "Nočni"
                                                  dialog.cbCharSet.SelectedValue = "windows-1250"
                                                  dialog.btnOK.PerformClick()
                                              End Sub)
            Invoke("NewPageClick", form, EventArgs.Empty)
        End Using
        ' The new page replaces the stored one: its address is about:blank, and the earlier
        ' picture is gone from the row.
        Assert.Equal("about:blank", StoredPage()(0))
        Assert.DoesNotContain("image/png", CStr(StoredPage()(1)))
        Dim page As String = Path.ChangeExtension(CStr(GetField("_filePath")), ".htm")
        ' The .htm beside the .mht is decoded with the same charset, so the title matches only if
        ' it was written in windows-1250.
        Assert.Contains("<title>Nočni</title>", Text.Encoding.GetEncoding("windows-1250").GetString(File.ReadAllBytes(page)))
    End Sub

    <Fact>
    Public Sub PageDetailsOkStoresTheNewAddress()
        OpenPage("pic.html")
        SaveWith(0)
        Using WhenFormOpens(Of PageEditDialog)(Sub(dialog)
                                                   ' The dialog opens with the title taken from
                                                   ' pic.html's title element.
                                                   Assert.Equal("Picture", dialog.txtTitle.Text)
                                                   dialog.txtURL.Text = "http://127.0.0.1/moved.html"
                                                   dialog.btnOK.PerformClick()
                                               End Sub)
            Invoke("EditPageDetails", form, EventArgs.Empty)
        End Using
        Assert.Equal("http://127.0.0.1/moved.html", StoredPage()(0))
    End Sub

    <Fact>
    Public Sub DeletePageRemovesTheRowAndTheFile()
        OpenPage("pic.html")
        SaveWith(0)
        ' The path is read before DeletePage, so the file that existed can be checked afterwards.
        Dim mht As String = CStr(GetField("_filePath"))
        Invoke("DeletePage")
        Assert.Null(StoredPage())
        Assert.False(File.Exists(mht))
        ' Deleting also clears the current address.
        Assert.Equal("", GetField("_currentUrl"))
    End Sub

    <Fact>
    Public Sub ExportCopiesTheMhtIntoTheChosenFolder()
        OpenPage("pic.html")
        SaveWith(0)
        Dim folder As String = Path.Combine(site, "export")
        Directory.CreateDirectory(folder)
        ' The saved LastExtractPath is kept so the Finally block can restore it after the test
        ' points it at the export folder.
        Dim last As String = GetSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", "")
        SaveSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", folder)
        Try
            ' Mono's folder dialog is a form of its own; its OK takes the preset folder.
            Using WhenFormOpens(Of Form)(Sub(dialog) ButtonOf(dialog, "OK").PerformClick(), Function(f) Not ButtonOf(f, "OK") Is Nothing)
                Invoke("ExportPage", form, EventArgs.Empty)
            End Using
        Finally
            SaveSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", last)
        End Try
        ' The export is a byte-for-byte copy of the item's .mht under the same file name.
        Assert.Equal(File.ReadAllBytes(CStr(GetField("_filePath"))), File.ReadAllBytes(Path.Combine(folder, Path.GetFileName(CStr(GetField("_filePath"))))))
    End Sub

    ' Edit Page (toolbar item 10, checked while editing): WebEditorForm gets the page's HTML, and OK
    ' stores the edit with its picture under the page's own address.
    Private Function EditPage(ByVal word As String, ByVal replacement As String) As String
        ' Returns the HTML the editor opened with. It swaps word for replacement and presses OK,
        ' and it checks that item 10 is checked while the editor is open and unchecked after it
        ' closes.
        Dim bar As UtilityLibrary.CommandBars.ToolBarEx = CType(GetField("_webToolBar"), UtilityLibrary.CommandBars.ToolBarEx)
        Dim shown As String = Nothing
        Using WhenFormOpens(Of WebEditorForm)(Sub(editor)
                                                  Assert.True(bar.Items(10).Checked)
                                                  shown = editor.tacCode.Text
                                                  editor.tacCode.Text = shown.Replace(word, replacement)
                                                  MainViewTests.ClickToolBarItem(editor, "tbbOK")
                                              End Sub)
            MainViewTests.ClickToolBarItem(form, "tbbWebEdit")
        End Using
        Assert.False(bar.Items(10).Checked)
        Return shown
    End Function

    <Fact>
    Public Sub EditPageOkStoresTheEditWithItsPictureAndAddress()
        OpenPage("pic.html")
        SaveWith(0)
        ' The editor receives exactly the HTML the browser holds.
        Assert.Equal(form.AxWebBrowser1.webBrowser.Html, EditPage("red", "blue"))
        Assert.Contains("A blue picture.", ShownText())
        ' Again on the page as a later session shows it: from the database, its picture only in the .mht.
        ClearCache()
        ' With the cache cleared, the parameterless ExportPage reloads the page from the database,
        ' with its picture only inside the stored .mht.
        Invoke("ExportPage")
        EditPage("blue", "green")
        Dim row As Object() = StoredPage()
        Assert.Equal(Path.Combine(site, "pic.html"), row(0))
        Assert.Contains("Content-Type: image/png", CStr(row(1)))
        ' The stored text follows the second edit, and the address and picture survive it.
        Assert.Equal("A green picture.", row(2))
    End Sub

    <Fact>
    Public Sub FullScreenHidesTheFrameAndComesBack()
        Dim bar As UtilityLibrary.CommandBars.ToolBarEx = CType(GetField("_webToolBar"), UtilityLibrary.CommandBars.ToolBarEx)
        ' Full screen removes the border and checks toolbar item 6; a second call restores a
        ' sizable border and clears the check.
        Invoke("ToggleFullScreen", form, EventArgs.Empty)
        Assert.Equal(FormBorderStyle.None, form.FormBorderStyle)
        Assert.True(bar.Items(6).Checked)
        Invoke("ToggleFullScreen", form, EventArgs.Empty)
        Assert.Equal(FormBorderStyle.Sizable, form.FormBorderStyle)
        Assert.False(bar.Items(6).Checked)
    End Sub

End Class
