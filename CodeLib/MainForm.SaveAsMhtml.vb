' Saves a page as a single MHTML archive and copies its resources to local files. SavePageAsMhtml
' builds the archive with a CDO message, adding each entry of _attachments as a related body part,
' and writes it to _filePath. If CDO fails, it drives the browser's Save As dialog with keystrokes
' instead. LocalizeResource maps one resource URL to a path in a "<name>_files" folder beside
' _filePath, points matching references in the HTML buffer at that path, and downloads the
' resource. Some branches read the resource back out of the archive through the mhtml: protocol,
' so the archive must already exist at _filePath.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Web
Imports CodeLib.Win32
Imports CodeLib.Html


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Save As Mhtml"

    ''' <summary>
    ''' Returns the local file path, or Nothing when the path falls outside the files folder or its
    ''' directory cannot be created. The html buffer is edited in place.
    ''' </summary>
    Private Function LocalizeResource(ByVal url As String, ByRef html As StringBuilder, ByVal pageUrl As String) As String
        Dim localPath, relativePath As String
        Dim saveDir As String = Path.GetDirectoryName(_filePath) & Path.DirectorySeparatorChar
        Dim filesFolder As String = Path.GetFileNameWithoutExtension(_filePath) & "_files"

        If url.StartsWith("http://") OrElse url.StartsWith("https://") Then
            relativePath = url.Substring(url.IndexOf("/"c, 8) + 1)
        ElseIf url.IndexOf("id:") > 0 Then
            relativePath = url.Substring(url.LastIndexOf("cid:") + 4)
        ElseIf url.IndexOf("..") >= 0 Then
            Dim urlParts As String() = url.Split("/"c)
            Dim pageParts As String() = pageUrl.Split("/"c)
            Dim pageIndex As Integer
            If pageUrl.EndsWith("/") Then
                pageIndex = pageParts.Length - 1
            Else
                pageIndex = pageParts.Length - 2
            End If
            For i As Integer = urlParts.Length - 1 To 0 Step -1
                If urlParts(i) = ".." Then
                    urlParts(i) = pageParts(pageIndex)
                    pageIndex = pageIndex - 1
                End If
            Next
            relativePath = String.Join("/", urlParts)
        ElseIf url.StartsWith("/") AndAlso url.LastIndexOf(filesFolder) = -1 Then
            relativePath = url.Substring(1)
        ElseIf url.StartsWith("./") Then
            relativePath = url.Substring(2)
        ElseIf url.IndexOf("/"c) > 0 Then
            relativePath = url
        ElseIf url.LastIndexOf(filesFolder) <> -1 Then
            ' The +1 also skips the separator after the folder name, leaving only the path inside
            ' it.
            relativePath = url.Substring(url.LastIndexOf(filesFolder) + filesFolder.Length + 1)
        ElseIf url.LastIndexOf("_files\") <> -1 Then
            relativePath = url.Substring(url.LastIndexOf("_files\") + 7)
        Else
            relativePath = url
        End If

        localPath = saveDir & filesFolder & Path.DirectorySeparatorChar & relativePath.Replace("/"c, Path.DirectorySeparatorChar)
        ' The query string is cut from the file name, so "a.js?v=2" is saved as "a.js".
        If localPath.IndexOf("?"c) > 0 Then
            localPath = localPath.Substring(0, localPath.IndexOf("?"c))
        End If
        ' Paths that escape the files folder through ".." or similar segments are rejected before
        ' any directory is created.
        If Not IsInsideFolder(saveDir & filesFolder, localPath) Then
            Exit Function
        End If
        If Not Directory.Exists(Path.GetDirectoryName(localPath)) Then
            Try
                Directory.CreateDirectory(Path.GetDirectoryName(localPath))
            Catch ex As Exception
                Exit Function
            End Try
        End If

        If url.StartsWith("http://") OrElse url.StartsWith("https://") Then
            ' The same local path replaces the quoted forms "./x", "/x", "x" and the bare file
            ' name. Each form can appear in the markup.
            If _baseUrlPath <> "" AndAlso relativePath.StartsWith(_baseUrlPath) Then
                relativePath = relativePath.Replace(_baseUrlPath, "")
                html.Replace("""./" & relativePath & """", """" & localPath & """")
            End If
            html.Replace("""/" & relativePath & """", """" & localPath & """")
            html.Replace("""" & relativePath & """", """" & localPath & """")
            html.Replace("""" & Path.GetFileName(localPath) & """", """" & localPath & """")
            html.Replace(url, localPath)
        ElseIf url.IndexOf("id:") > 0 Then
            ' A cid reference that already carries "page!cid:..." has only its part after "!"
            ' rewritten. Otherwise the page URL is prefixed so the download reads that part from
            ' the page.
            If url.IndexOf("!"c) > 0 Then
                html.Replace(url.Split("!"c)(1), localPath)
            Else
                html.Replace(url, localPath)
                url = pageUrl & "!" & url
            End If
        Else
            ' These cases already name a file in the files folder. Its content is pulled from the
            ' saved archive at _filePath, not from the network.
            If url.Equals(localPath) Then
                WindowsAPI.URLDownloadToFile(0, "mhtml:file://" & _filePath & "!" & url, localPath, 0, 0)
                Return localPath
            End If
            If url.LastIndexOf("_files\") <> -1 Then
                html.Replace(url, localPath)
                WindowsAPI.URLDownloadToFile(0, "mhtml:file://" & _filePath & "!" & url, localPath, 0, 0)
                Return localPath
            End If
            ' Markup stores "&" in attributes as "&amp;", so both sides are HTML-encoded before
            ' matching.
            html.Replace(HttpUtility.HtmlEncode(url), HttpUtility.HtmlEncode(localPath))
            ' Relative ".." URLs are resolved against the page's folder by prefixing everything up
            ' to its last slash.
            If url.IndexOf("..") >= 0 Then
                url = pageUrl.Substring(0, pageUrl.LastIndexOf("/"c) + 1) & url
            Else
                ' The query string is dropped from the page URL by cutting at the last "/" before
                ' the "?", which leaves the page's folder.
                If pageUrl.LastIndexOf("?") <> -1 Then
                    pageUrl = pageUrl.Substring(0, pageUrl.LastIndexOf("/"c, pageUrl.LastIndexOf("?"c)) + 1)
                End If
                If pageUrl.LastIndexOf("?") <> -1 Then
                    pageUrl = pageUrl.Substring(0, pageUrl.LastIndexOf("/"c, pageUrl.LastIndexOf("?"c)) + 1)
                    If relativePath.IndexOf("/"c) > 0 Then
                        url = "http://" & _htmlDocument.domain & "/" & relativePath
                        Dim segments As String() = relativePath.Split("/"c)
                        For j As Integer = 0 To segments.Length - 1
                            If pageUrl.IndexOf("/" & segments(j)) > 0 Then
                                url = pageUrl.Substring(0, pageUrl.IndexOf("/" & segments(j)))
                                url = url & "/" & relativePath
                                Exit For
                            End If
                        Next
                    Else
                        url = pageUrl & relativePath
                    End If
                Else
                    If relativePath.IndexOf("/"c) > 0 Then
                        url = "http://" & _htmlDocument.domain & "/" & relativePath
                        Dim folders As String() = relativePath.Split("/"c)
                        For index As Integer = 0 To folders.Length - 1
                            If pageUrl.IndexOf("/" & folders(index)) > 0 Then
                                url = pageUrl.Substring(0, pageUrl.IndexOf("/" & folders(index)))
                                url = url & "/" & relativePath
                                Exit For
                            End If
                        Next
                    Else
                        url = pageUrl.Substring(0, pageUrl.LastIndexOf("/"c) + 1) & relativePath
                    End If
                End If
            End If
        End If

        ' The download result is not checked. The local path is returned even if nothing was
        ' fetched.
        WindowsAPI.URLDownloadToFile(0, url, localPath, 0, 0)
        Return localPath
    End Function

    Private Function SavePageAsMhtml(ByVal currenturl As String) As String
        ' The old archive is deleted first, so a failed save leaves no stale file at _filePath.
        If IO.File.Exists(_filePath) Then IO.File.Delete(_filePath)
        Try
            Dim msg As New CDO.Message

            Dim adodbStream As ADODB.Stream

            'set the property on the Message Object
            If Not _attachments Is Nothing Then
                For i As Integer = 0 To _attachments.Count - 1
                    Try
                        ' A failure to add one attachment is ignored, so the other attachments are
                        ' still added.
                        Dim bodyPart As CDO.IBodyPart = msg.AddRelatedBodyPart(_attachments(i).ToString(), _attachments(i).ToString(), CDO.CdoReferenceType.cdoRefTypeLocation, "", "")
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' CreateMHTMLBody fetches the page and its resources and packs them with the body
            ' parts added above.
            msg.CreateMHTMLBody(currenturl, CDO.CdoMHTMLFlags.cdoSuppressNone)

            'save complete message to local file
            adodbStream = msg.GetStream
            adodbStream.SaveToFile(_filePath, ADODB.SaveOptionsEnum.adSaveCreateOverWrite)
            adodbStream.Close()
            adodbStream = Nothing

            ' The return value is the message's plain text body, trimmed.
            SavePageAsMhtml = msg.TextBody.Trim()

            'Clean up...
            msg = Nothing

        Catch ex As Exception
            Try
                currenturl = currenturl.Substring(7)
                Dim File As String = Path.GetDirectoryName(currenturl) & IO.Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(currenturl) & ".mht"
                ' These keystrokes are sent before ExecWB opens the modal Save As prompt. They
                ' target that dialog's name and type fields, then save and confirm.
                SendKeys.Send("%(n)")
                ' Braces are escaped first. Later escapes add braces of their own, and those must
                ' not be escaped again.
                Dim cc = Regex.Replace(File, "[{}]", "{$0}").Replace("(", "{(}").Replace(")", "{)}").Replace("+", "{+}")
                SendKeys.Send(cc.Replace("^", "{^}").Replace("%", "{%}").Replace("~", "{~}").Replace("[", "{[}").Replace("]", "{]}"))
                SendKeys.Send("%(t)")
                SendKeys.Send("{HOME}")
                SendKeys.Send("{DOWN}")
                SendKeys.Send("{DOWN}")
                SendKeys.Send("%(s)")
                SendKeys.Send("%(y)")
                AxWebBrowser1.webBrowser.ExecWB(OLECMDID.OLECMDID_SAVEAS, OLECMDEXECOPT.OLECMDEXECOPT_PROMPTUSER)
                _htmlDocument = AxWebBrowser1.webBrowser.Document
                SavePageAsMhtml = _htmlDocument.body.outerText
                ' The dialog saves beside the source file, so the result is moved to _filePath.
                System.IO.File.Move(File, _filePath)
            Catch ex2 As Exception
                ' If the fallback also fails, its error is shown and the function returns Nothing.
                System.Windows.Forms.MessageBox.Show(Me, ex2.Message)
            End Try
        End Try
    End Function

#End Region
End Class
