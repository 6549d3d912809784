' Adds the page-editing, full-screen and save-to-disk behaviour of the main form's embedded web
' browser. EditPageDetails reads and updates the page's stored URL in the database, or deletes the
' page and fetches it again. Saving runs PrepareDocumentForSave, then BuildPageHtml, then
' CollectFrameHtml, then ExpandNestedFrames, one level per frame depth, and SaveHtmlFile writes
' each level next to _filePath. The levels share _frameCounter, _baseUrlPath and _attachments, and
' BuildPageHtml is the only one that resets the counter and attachments.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Web

Partial Public Class MainForm 'main form class
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Windows Form Designer generated code "

#End Region

    Private Sub EditPageDetails(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim description As String
        Dim result As DialogResult
        Dim dialog As New PageEditDialog
        Dim pageFile As FileInfo
        Dim sql(4) As String

        sql(0) = "SELECT [Description] FROM [Web"
        sql(1) = LibraryConfig.ConnectionPrefix
        sql(2) = "] WHERE CodeID = "
        ' The tag is converted to Integer before it goes into the query text, so a non-numeric tag
        ' throws here.
        sql(3) = CStr(CInt(tvCodeItems.SelectedNode.Tag))
        sql(4) = ""
        LibraryConfig.Command = New SqlCommand(String.Concat(sql), LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)
        ' If no row matches, description stays Nothing, and VB string comparison treats that as
        ' empty, so leaving the field blank causes no update.
        If LibraryConfig.Reader.Read() Then
            description = LibraryConfig.Reader("Description").ToString()
        End If
        ' The reader is closed before the dialog opens because later commands share
        ' LibraryConfig.Connection, and an open reader would block them on that connection.
        If Not LibraryConfig.Reader Is Nothing Then
            LibraryConfig.Reader.Close()
        End If

        dialog.txtURL.Text = description

        _htmlDocument = AxWebBrowser1.webBrowser.Document
        dialog.txtTitle.Text = _htmlDocument.title

        pageFile = New FileInfo(_filePath)
        dialog.lblSize.Text = FormatFileSize(pageFile.Length)
        dialog.lblEncoding.Text = _htmlDocument.charset

        result = dialog.ShowDialog()

        ' OK saves an edited URL, while Yes deletes the page and downloads it again from the URL
        ' in the dialog. Both do nothing unless LibraryConfig.IsEnabled.
        If result = DialogResult.OK AndAlso LibraryConfig.IsEnabled Then

            If dialog.txtURL.Text.Trim() <> description Then
                sql = New String(4) {}
                sql(0) = "UPDATE [Web"
                sql(1) = LibraryConfig.ConnectionPrefix
                sql(2) = "] SET [Description] = @Description WHERE CodeID = "
                sql(3) = CStr(CInt(tvCodeItems.SelectedNode.Tag))
                sql(4) = ""
                LibraryConfig.Command = New SqlCommand(String.Concat(sql), LibraryConfig.Connection)
                LibraryConfig.Command.Parameters.AddWithValue("@Description", dialog.txtURL.Text.Trim())
                LibraryConfig.Command.ExecuteNonQuery()
                If Not LibraryConfig.Command Is Nothing Then
                    LibraryConfig.Command.Dispose()
                End If
            End If

        ElseIf result = DialogResult.Yes AndAlso LibraryConfig.IsEnabled Then

            Me.Cursor = Cursors.WaitCursor
            DeletePage()
            ' The trimmed dialog URL must be stored in _currentUrl before NavigateToAddress, which
            ' reads it to load the replacement page.
            _currentUrl = dialog.txtURL.Text.Trim()
            NavigateToAddress(Me, Nothing)
            Me.RefreshCodeTree(Me, Nothing)
            Me.Cursor = Cursors.Default

        End If
        dialog.Dispose()

    End Sub

    Private Sub ToggleFullScreen(ByVal sender As Object, ByVal e As System.EventArgs)

        SetRedraw(True)

        ' A Static local keeps its value between calls, and its initializer runs once while the
        ' variable is still False, so the first call starts at True and enters full screen. Each
        ' branch then flips the value for the next call.
        Static _isInitialized As Boolean = Not _isInitialized

        ' The toolbar check shows the state being entered, so it is checked while in full screen.
        _webToolBar.Items(6).Checked = _isInitialized

        If _isInitialized Then
            SaveWindowLayout(True)
            DockManager.HideContent(_codeItemsContent)
            DockManager.HideContent(_pictureContent)
            DockManager.HideContent(_searchContent)
            DockManager.HideContent(_bookmarksPanel)
            _menuControl.Visible = False
            _reBar.Visible = False
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            ' A form that is already maximized is set to Normal first, so that maximizing again is
            ' applied with the border removed.
            If Me.WindowState = FormWindowState.Maximized Then
                Me.WindowState = FormWindowState.Normal
            End If
            Me.WindowState = FormWindowState.Maximized
            Me.TopMost = True
            _isInitialized = False
        Else
            _menuControl.Visible = True
            _reBar.Visible = True
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
            LoadLayout(True)
            Me.TopMost = False
            _isInitialized = True
        End If

        SetRedraw(False)

    End Sub

    Private Function SaveHtmlFile(ByVal content As String, ByVal document As Html.IHTMLDocument2, ByVal fileName As String) As String

        Dim folder As String
        Dim fullPath As String
        Dim writer As StreamWriter

        ' Every file is written into the folder of _filePath, and an existing file with the same
        ' name is overwritten.
        folder = Path.GetDirectoryName(_filePath) & Path.DirectorySeparatorChar
        fullPath = folder & fileName

        ' Encoding.GetEncoding throws for a charset name it does not recognise, and in that case
        ' the file is written as UTF-8 instead.
        Try
            writer = New StreamWriter(fullPath, False, Encoding.GetEncoding(document.charset))
        Catch ex As Exception
            writer = New StreamWriter(fullPath, False, Encoding.UTF8)
        End Try

        writer.Write(content.ToString())
        writer.Flush()
        writer.Close()

        Return fullPath

    End Function

    Private Function PrepareDocumentForSave() As String

        Dim result As String

        _htmlDocument = AxWebBrowser1.webBrowser.Document

        ' A document with no body, such as a frameset, saves nothing and returns an empty path.
        ' Design mode is switched off and toolbar item 10 unchecked either way.
        If _htmlDocument.body Is Nothing Then
            result = ""
        Else
            result = SaveHtmlFile(BuildPageHtml(_htmlDocument), _htmlDocument, Path.GetFileNameWithoutExtension(_filePath) & ".htm")
        End If

        _htmlDocument.designMode = "Off"
        _webToolBar.Items(10).Checked = False

        Return result

    End Function

    Private Function AppendOuterHtml(ByRef html As StringBuilder, ByVal element As Html.IHTMLElement) As String

        ' Each level replaces the builder with its own element's outerHTML, so the caller ends up
        ' holding the outerHTML of the topmost ancestor reached through parentElement.
        html = New StringBuilder(element.outerHTML)

        If Not element.parentElement Is Nothing Then
            AppendOuterHtml(html, element.parentElement)
        End If

    End Function

    Private Function BuildPageHtml(ByVal document As Html.IHTMLDocument2) As String

        Dim html As StringBuilder
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim frames As Html.IHTMLElementCollection
        Dim result As String

        startIndex = document.url.IndexOf("/"c, 8) + 1
        endIndex = document.url.LastIndexOf("/"c) + 1
        _baseUrlPath = document.url.Substring(startIndex, endIndex - startIndex)

        _attachments = New ArrayList

        AppendOuterHtml(html, document.body.parentElement)

        frames = CType(document.all.tags("FRAME"), Html.IHTMLElementCollection)

        ' The counter is reset only here, so frame files get unique names across every nesting
        ' level.
        _frameCounter = 0

        For Each frame As Html.HTMLIFrame In frames

            Dim source As String = CType(frame, Html.DispHTMLIFrame).src

            If source <> "" Then
                Dim frameDocument As Html.IHTMLDocument2 = CType(frame, Html.DispHTMLIFrame).contentWindow.document

                If Not frameDocument.body Is Nothing Then
                    ' VB evaluates arguments left to right, so CollectFrameHtml numbers nested
                    ' frames before this frame's name is read. A frame holding two subframes saves
                    ' them as 0.htm and 1.htm, and itself as 2.htm.
                    html.Replace(HttpUtility.HtmlEncode(source), SaveHtmlFile(CollectFrameHtml(frameDocument), frameDocument, CStr(_frameCounter) & ".htm"))
                    _frameCounter = _frameCounter + 1
                End If
            End If

        Next

        ' True is passed only for the top-level page. Frame documents pass False.
        result = ProcessDocumentLinks(document, html, True)
        _webSaveMode = 1

        Return result

    End Function

    Private Function CollectFrameHtml(ByVal document As Html.IHTMLDocument2) As String

        Dim html As StringBuilder
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim frames As Html.IHTMLElementCollection

        startIndex = document.url.IndexOf("/"c, 8) + 1
        endIndex = document.url.LastIndexOf("/"c) + 1
        _baseUrlPath = document.url.Substring(startIndex, endIndex - startIndex)

        AppendOuterHtml(html, document.body.parentElement)

        frames = CType(document.all.tags("FRAME"), Html.IHTMLElementCollection)

        For Each frame As Html.HTMLIFrame In frames

            Dim source As String = CType(frame, Html.DispHTMLIFrame).src

            If source <> "" Then
                Dim frameDocument As Html.IHTMLDocument2 = CType(frame, Html.DispHTMLIFrame).contentWindow.document

                If Not frameDocument.body Is Nothing Then
                    ' The second frame level defers to ExpandNestedFrames, which handles the third
                    ' level.
                    html.Replace(HttpUtility.HtmlEncode(source), SaveHtmlFile(ExpandNestedFrames(frameDocument), frameDocument, CStr(_frameCounter) & ".htm"))
                    _frameCounter = _frameCounter + 1
                End If
            End If

        Next

        Return ProcessDocumentLinks(document, html, False)

    End Function

    Private Function ExpandNestedFrames(ByVal document As Html.IHTMLDocument2) As String

        Dim html As StringBuilder
        Dim frameHtml As StringBuilder
        Dim startIndex As Integer
        Dim endIndex As Integer
        Dim frames As Html.IHTMLElementCollection

        startIndex = document.url.IndexOf("/"c, 8) + 1
        endIndex = document.url.LastIndexOf("/"c) + 1
        _baseUrlPath = document.url.Substring(startIndex, endIndex - startIndex)

        AppendOuterHtml(html, document.body.parentElement)

        frames = CType(document.all.tags("FRAME"), Html.IHTMLElementCollection)

        For Each frame As Html.HTMLIFrame In frames

            Dim source As String = CType(frame, Html.DispHTMLIFrame).src

            If source <> "" Then
                Dim frameDocument As Html.IHTMLDocument2 = CType(frame, Html.DispHTMLIFrame).contentWindow.document

                If Not frameDocument.body Is Nothing Then
                    ' At the deepest level, child frames are saved as their raw outer HTML,
                    ' without going through ProcessDocumentLinks or looking at further nested
                    ' frames.
                    AppendOuterHtml(frameHtml, frameDocument.body.parentElement)
                    html.Replace(HttpUtility.HtmlEncode(source), SaveHtmlFile(frameHtml.ToString(), frameDocument, CStr(_frameCounter) & ".htm"))
                    _frameCounter = _frameCounter + 1
                End If
            End If

        Next

        Return ProcessDocumentLinks(document, html, False)

    End Function

End Class
