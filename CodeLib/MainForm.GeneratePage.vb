' Exports the selected code item as a standalone HTML page, with a folder named after the page
' that holds its copied images, web archive and attachments. The options in the export dialog
' choose which sections are written: images, notes, code, file names, web page and dependencies.
' Images come from the picture list and are shown with an embedded fade slideshow and a zoom-box
' script. Each dependency listed in lvDependencies is read back from the database through the
' shared LibraryConfig command and reader, and its sections are appended as extra table rows.
' Because every query reuses that one reader, each reader is closed before the next query runs.
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Generate page"
    ''' <summary>
    ''' Writes an HTML page for the selected code item.
    ''' </summary>
    Private Sub GeneratePage(ByVal dlg As ExportDialog)
        ' Declared outside the dependency loop so they persist across dependencies; webData and
        ' webPath are reset at the start of each dependency's web step, while webDescription is
        ' only read when webPath was set in that same step.
        Dim webData() As Byte = Nothing
        Dim webPath As String = Nothing
        Dim webDescription As String = Nothing

        ' The file name is the connection prefix, the node tag and the node text joined by
        ' hyphens, with each character the pattern matches turned into an underscore; for example,
        ' folder "C:\out", prefix "Lib", tag 42 and text "Sort" give "C:\out\Lib-42-Sort.htm".
        Dim pagePath As String = dlg.txtPath.Text & Path.DirectorySeparatorChar & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & SelectedNode.Tag.ToString() & "-" & InvalidCharPattern.Replace(SelectedNode.Text, "_") & ".htm"

        ' Answering No leaves without writing the page or creating the files folder.
        If File.Exists(pagePath) Then
            Dim result As DialogResult = MessageBox.Show(pagePath & " already exists." & vbCrLf & " Do you want to replace it?", "Message!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.No Then
                Return
            End If
        End If

        ' The companion folder sits next to the page, so "C:\out\Lib-42-Sort.htm" gets
        ' "C:\out\Lib-42-Sort_files"; every copied image, web file and blob below goes here.
        Dim filesDir As String = Path.GetDirectoryName(pagePath) & Path.DirectorySeparatorChar & Path.GetFileNameWithoutExtension(pagePath) & "_files"
        If Not Directory.Exists(filesDir) Then
            Directory.CreateDirectory(filesDir)
        End If

        ' Append is False, so an existing page is overwritten from the start, using the system's
        ' default encoding.
        Dim writer As StreamWriter = New StreamWriter(pagePath, False, Encoding.Default)
        Try
        With writer
            .WriteLine("<html>")
            .WriteLine("<head>")
            .WriteLine("<title>" & tvCodeItems.SelectedNode.Text & "</title>")
            .WriteLine("<style>")
            .WriteLine("body {background-repeat : repeat-y;background-attachment : fixed;}")
            .WriteLine("body, td, legend, fieldset, pre {FONT-FAMILY: Verdana, Helvetica;font: 9pt;}")
            .WriteLine(".s1 {font: bold 24pt Tahoma;letter-spacing:1px;vertical-align: middle;font-variant: small-caps;}")
            .WriteLine("</style>")
            .WriteLine("<script>")
            ' Globals shared by zoomBox and doZoom: the start point, the target point, the maximum
            ' size, the box element and the step counter that drives the animation between timer
            ' calls.
            .WriteLine("var maxW,maxH,fromX,fromY,toX,toY,adjX,adjY,zBox,zStep=0,zLink,zNew;")
            .WriteLine("function zoomBox(evt,zlink,maxw,maxh,center,tox,toy) {")
            ' The image links call zoomBox with five arguments, so zNew is set and the final step
            ' opens a new window instead of navigating the current page.
            .WriteLine("if (arguments.length > 2) zNew=1;")
            .WriteLine("scrollH=(window.pageYOffset!=null)?window.pageYOffset:document.body.scrollTop;")
            .WriteLine("maxW=maxw?maxw:window.innerWidth?innerWidth:document.body.clientWidth;")
            .WriteLine("maxH=maxh?maxh:window.innerHeight?innerHeight:document.body.clientHeight;")
            .WriteLine("toX=tox?tox:0;")
            .WriteLine("toY=(toy?toy:0)+scrollH;")
            .WriteLine("fromX=evt.pageX?evt.pageX:evt.clientX;")
            .WriteLine("fromY=(evt.pageY?evt.pageY:evt.clientY)+(document.all?scrollH:0);")
            .WriteLine("adjX=toX+evt.screenX-fromX;")
            .WriteLine("adjY=toY+evt.screenY-fromY;")
            ' With center set, the popup position is replaced by one that centres a maxW by maxH
            ' window on the screen.
            .WriteLine("  if ((parseInt (navigator.appVersion) >= 4 ) && (center)) {")
            .WriteLine("    adjX = (screen.width  - maxW) / 2;")
            .WriteLine("    adjY = (screen.height - maxH) / 2;")
            .WriteLine("  }")
            ' The zoom box is created only once, on the first call, through whichever DOM API the
            ' browser offers; later calls reuse the stored zBox.
            .WriteLine("if (document.createElement && document.body.appendChild && !zBox) {")
            .WriteLine(vbTab & "zBox=document.createElement(""div"");")
            .WriteLine(vbTab & "zBox.style.position=""absolute"";")
            .WriteLine(vbTab & "document.body.appendChild(zBox);")
            .WriteLine("} else if (document.all && !zBox) {")
            .WriteLine(vbTab & "document.all[document.all.length-1].outerHTML+='<div id=""zBoxDiv"" style=""position:absolute""></div>';")
            .WriteLine(vbTab & "zBox=document.all.zBoxDiv;")
            .WriteLine("} else if (document.layers && !zBox) {")
            .WriteLine(vbTab & "zBox=new Layer(maxW);")
            .WriteLine(vbTab & "zBox.style=zBox;")
            .WriteLine(vbTab & "}")
            .WriteLine("zLink=zlink;")
            .WriteLine("doZoom();")
            .WriteLine("}")
            ' Each step moves the box from the click point toward the target and grows it: at
            ' zStep 1, zPct is 0.9, so the box lies 90% of the way back at the click point and is
            ' 10% of full size; at zStep 10, zPct is 0 and it reaches the target at full size.
            .WriteLine("function doZoom() {")
            .WriteLine("zStep+=1;")
            .WriteLine("        zPct = (10 - zStep) / 10")
            .WriteLine("if (document.layers) {")
            .WriteLine(vbTab & "zBox.moveTo(toX+zPct*(fromX-toX),toY+zPct*(fromY-toY));")
            .WriteLine(vbTab & "zBox.document.open();")
            .WriteLine(vbTab & "zBox.document.write(""<table width='""+maxW*(1-zPct)+""' height=""+maxH*(1-zPct)+"" border=2 cellspacing=0><tr><td></td></tr></table>"");")
            .WriteLine(vbTab & "zBox.document.close();")
            .WriteLine(vbTab & "} else {")
            .WriteLine(vbTab & "zBox.style.border=""2px solid #999999"";")
            .WriteLine(vbTab & "zBox.style.left=toX+zPct*(fromX-toX);")
            .WriteLine(vbTab & "zBox.style.top=toY+zPct*(fromY-toY);")
            .WriteLine(vbTab & "zBox.style.width=maxW*(1-zPct);")
            .WriteLine(vbTab & "zBox.style.height=maxH*(1-zPct);")
            .WriteLine(vbTab & "}")
            .WriteLine("zBox.style.visibility=""visible"";")
            ' The timer repeats every 30 ms until ten steps have run, then the box is hidden,
            ' zStep is reset for the next click and the linked page is opened.
            .WriteLine("if (zStep < 10) setTimeout(""doZoom(""+fromX+"",""+fromY+"",""+toX+"",""+toY+"")"",30);")
            .WriteLine("else {")
            .WriteLine(vbTab & "zBox.style.visibility='hidden';")
            .WriteLine(vbTab & "zStep=0;")
            .WriteLine(vbTab & "if (zLink && !zNew) location.href=zLink.href;")
            .WriteLine(vbTab & "else if (zLink && zNew) {")
            .WriteLine(vbTab & vbTab & "var w=window.open(zLink.href,'','width='+maxW+',height='+maxH+',left='+adjX+',top='+adjY+',scrollbars,resizable,location=no,directories=no,status=no,menubar=no,toolbar=no');")
            .WriteLine(vbTab & vbTab & "zNew=null;")
            .WriteLine(vbTab & vbTab & "}")
            .WriteLine(vbTab & "}")
            .WriteLine("}")
            .WriteLine("</script>")
            .WriteLine("</head>")
            .WriteLine("<body>")
            .WriteLine("<table width='100%' cellpadding=5 cellspacing=1 border=0 bgcolor=aaaaaa>")
            .WriteLine("<tr><td align=center colspan=2 bgcolor=f0f0f0 class=s1>")
            .WriteLine("<DIV style=""FILTER: progid:DXImageTransform.Microsoft.Gradient(endColorstr='#f0f0f0', startColorstr='#aaaaaa', gradientType='1'); WIDTH: 100%; HEIGHT: 100%"">")
            .WriteLine(tvCodeItems.SelectedNode.Text)
            .WriteLine("</DIV>")
            .WriteLine("</td></tr>")

            ' The row tags follow the checkboxes alone, so a row is opened whenever images or
            ' notes were requested, even if neither section turns out to have content.
            If dlg.cbPic.Checked OrElse dlg.cbNotes.Checked Then
                .WriteLine("<tr>")
            End If

            'Images
            If dlg.cbPic.Checked AndAlso PictureList.Items.Count > 0 Then
                .WriteLine("<td bgcolor=fafafa valign=top nowrap>")
                .WriteLine("<fieldset>")
                .WriteLine("<legend>Images</legend>")
                ' This cell's id is what showimage and hideimage target when they rewrite its
                ' innerHTML for each frame.
                .WriteLine("<table><tr><td id='testimage' style='visibility:visible;'>")
                .WriteLine("<script>")
                .WriteLine("function showimage() {")
                ' In document.all browsers, the opacity rises by 10 every 50 ms from 1 until it
                ' passes 110 (twelve frames, ending at 111); after 1500 ms hideimage fades it back
                ' down.
                .WriteLine(vbTab & "if(document.all) {")
                .WriteLine(vbTab & vbTab & "if (i_strngth <=110) {")
                .WriteLine(vbTab & vbTab & vbTab & "testimage.innerHTML=""<a href=""+imageurl[i_image]+"" target=zoom onClick='zoomBox(event, this, 800, 600, true);return false'><img style='filter:alpha(opacity=""+i_strngth+"")' src=""+imageurl[i_image]+"" width=200 height=200 border=0></a>"";")
                .WriteLine(vbTab & vbTab & vbTab & "i_strngth=i_strngth+10")
                .WriteLine(vbTab & vbTab & vbTab & "var timer=setTimeout(""showimage()"",50)")
                .WriteLine(vbTab & vbTab & "}")
                .WriteLine(vbTab & vbTab & "else {")
                .WriteLine(vbTab & vbTab & vbTab & "clearTimeout(timer)")
                .WriteLine(vbTab & vbTab & vbTab & "var timer=setTimeout(""hideimage()"",1500)")
                .WriteLine(vbTab & vbTab & "}")
                .WriteLine(vbTab & "}")
                ' document.layers browsers get no fade; the next image is written directly every
                ' 2000 ms, wrapping to index 0 after the last one.
                .WriteLine(vbTab & "if(document.layers) {")
                .WriteLine(vbTab & vbTab & vbTab & "clearTimeout(timer)")
                .WriteLine(vbTab & vbTab & vbTab & "document.testimage.document.write(""<a href=""+imageurl[i_image]+"" target=zoom onClick='zoomBox(event, this, 800, 600, true);return false'><img src=""+imageurl[i_image]+"" width=200 height=200 border=0></a>"")")
                .WriteLine(vbTab & vbTab & vbTab & "document.close()")
                .WriteLine(vbTab & vbTab & vbTab & "i_image++")
                .WriteLine(vbTab & vbTab & vbTab & "if (i_image >= imageurl.length) {i_image=0}")
                .WriteLine(vbTab & vbTab & vbTab & "var timer=setTimeout(""showimage()"",2000)")
                .WriteLine(vbTab & "}")
                .WriteLine("}")
                .WriteLine("function hideimage() {")
                ' The fade-out lowers the opacity by 10 every 150 ms from 111 down to -9, then
                ' moves to the next image, wraps at the array end and resets the opacity to 1
                ' before calling showimage again.
                .WriteLine(vbTab & "if (i_strngth >=-10) {")
                .WriteLine(vbTab & vbTab & "testimage.innerHTML=""<a href=""+imageurl[i_image]+"" target=zoom onClick='zoomBox(event, this, 800, 600, true);return false'><img style='filter:alpha(opacity=""+i_strngth+"")' src=""+imageurl[i_image]+"" width=200 height=200 border=0></a>"";")
                .WriteLine(vbTab & vbTab & "i_strngth=i_strngth-10")
                .WriteLine(vbTab & vbTab & "var timer=setTimeout(""hideimage()"",150)")
                .WriteLine(vbTab & "}")
                .WriteLine(vbTab & "else {")
                .WriteLine(vbTab & vbTab & "clearTimeout(timer)")
                .WriteLine(vbTab & vbTab & "i_image++")
                .WriteLine(vbTab & vbTab & "if (i_image >= imageurl.length) {i_image=0}")
                .WriteLine(vbTab & vbTab & "i_strngth=1")
                .WriteLine(vbTab & vbTab & "var timer=setTimeout(""showimage()"",150)")
                .WriteLine(vbTab & "}")
                .WriteLine("}")
                .WriteLine("var i_strngth=1")
                .WriteLine("var i_image=0")
                .WriteLine("var imageurl = new Array()")

                ' BeginUpdate holds off repainting of the list while its selection is toggled for
                ' each picture.
                PictureList.BeginUpdate()
                PictureList.SelectedItems.Clear()
                ' Only one item is selected at a time, because the selection is cleared first and
                ' each item is deselected after use; the extraction call is therefore made while
                ' only the current picture is selected.
                For picIndex As Integer = 0 To PictureList.Items.Count - 1
                    PictureList.Items(picIndex).Selected = True
                    Dim picName As String = PictureList.Items(picIndex).Text
                    Me.ExtractSelectedFiles(Path.GetDirectoryName(pagePath), Me.PictureList, "Pics" & LibraryConfig.ConnectionPrefix & "")
                    ' The extracted file is expected in the page's own folder under its list text;
                    ' it is then moved into the files folder with its Tag put in front of the
                    ' name, so two pictures with the same name but different tags do not collide.
                    Dim sourcePath As String = Path.GetDirectoryName(pagePath) & Path.DirectorySeparatorChar & picName
                    Dim targetPath As String = filesDir & Path.DirectorySeparatorChar & CStr(PictureList.Items(picIndex).Tag) & picName
                    ' File.Move fails if the target exists, so a file left by an earlier export is
                    ' deleted first.
                    If File.Exists(targetPath) Then
                        File.Delete(targetPath)
                    End If
                    File.Move(sourcePath, targetPath)
                    PictureList.Items(picIndex).Selected = False
                    ' The preload Image objects make the browser fetch every picture when the page
                    ' loads, and imageurl gives the slideshow its index order, which matches the
                    ' list order.
                    .WriteLine("preload" & picIndex & " = new Image();")
                    ' Backslashes are turned into forward slashes so that the Windows path does
                    ' not create escape sequences inside the JavaScript string.
                    .WriteLine("preload" & picIndex & ".src = " & """" & targetPath.Replace("\", "/") & """" & ";")
                    .WriteLine("imageurl[" & picIndex & "] =" & """" & targetPath.Replace("\", "/") & """" & "")
                Next
                PictureList.EndUpdate()

                .WriteLine("</script>")
                .WriteLine("</td></tr></table>")
                .WriteLine("</fieldset>")
                .WriteLine("</td>")
                .WriteLine("<script>")
                ' The slideshow starts only after the page has loaded, since showimage needs the
                ' testimage cell and the imageurl array to exist.
                .WriteLine("window.onload = showimage;")
                .WriteLine("</script>")
            End If

            'Notes
            If dlg.cbNotes.Checked AndAlso rtbNotes.Text.Length > 0 Then
                .Write("<td")
                ' The notes cell spans both columns exactly when no image cell was written in this
                ' row, which is the reverse of the image section's condition.
                If Not dlg.cbPic.Checked OrElse PictureList.Items.Count = 0 Then
                    .Write(" colspan=2")
                End If
                .Write(" bgcolor=ffffff valign=top width='95%'>")
                .WriteLine("<fieldset>")
                .WriteLine("<legend>Notes</legend>")
                ' The HTML from the notes box is written as it is, while dependency notes further
                ' down are escaped as plain text.
                .WriteLine(rtbNotes.GetHtml())
                .WriteLine("</fieldset>")
                .WriteLine("</td>")
            End If

            If dlg.cbPic.Checked OrElse dlg.cbNotes.Checked Then
                .WriteLine("</tr>")
            End If

            'Code
            If dlg.cbCode.Checked AndAlso tacCode.Document.TextContent <> "" Then
                .WriteLine("<tr><td bgcolor=ffffff colspan=2>")
                .WriteLine("<fieldset>")
                .WriteLine("<legend>Code</legend>")
                ' The code section is written as whatever GetCodeHtml returns, and only when the
                ' editor document has text.
                .WriteLine(GetCodeHtml())
                .WriteLine("</fieldset>")
                .WriteLine("</td></tr>")
            End If

            'Files
            If dlg.cbFile.Checked AndAlso lvFile.Items.Count > 0 Then
                .WriteLine("<tr><td bgcolor=ffffff colspan=2>")
                .WriteLine("<fieldset>")
                .WriteLine("<legend>Files</legend>")
                .WriteLine("<ol>")
                For fileIndex As Integer = 0 To lvFile.Items.Count - 1
                    .WriteLine("<li>" & lvFile.Items(fileIndex).Text & "</li>")
                Next
                .WriteLine("</fieldset>")
                .WriteLine("</ol>")
                .WriteLine("</td></tr>")
            End If

            'Web
            If dlg.cbWeb.Checked AndAlso File.Exists(_filePath) Then
                .WriteLine("<tr><td bgcolor=f0f0f0 colspan=2>")
                .WriteLine("<fieldset>")
                .WriteLine("<legend>Web</legend>")
                .WriteLine("<ul>")
                ' The web file is copied into the files folder, replacing any earlier copy, and
                ' the link points at that copy's full local path.
                Dim webCopyPath As String = filesDir & Path.DirectorySeparatorChar & Path.GetFileName(_filePath)
                File.Copy(_filePath, webCopyPath, True)
                .WriteLine("<li><a href='" & webCopyPath & "' target=_blank>" & Path.GetFileName(_filePath) & "</a></li>")
                .WriteLine("</fieldset>")
                .WriteLine("</ul>")
                .WriteLine("</td></tr>")
            End If

            'Dependencies
            If dlg.cbDependencies.Checked AndAlso lvDependencies.Items.Count > 0 Then
                lvDependencies.BeginUpdate()
                For depIndex As Integer = 0 To lvDependencies.Items.Count - 1
                    ' CInt turns the dependency's Tag into an integer before it is joined into the
                    ' query; each dependency costs one query for its description, code and notes.
                    _sqlText = "SELECT Description, Code, NotesText FROM [Items" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & CInt(lvDependencies.Items(depIndex).Tag) & ""
                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)

                    ' When no item row exists for the ID, the header, images, notes and code for
                    ' this dependency are skipped, but its files and web parts are still queried.
                    If LibraryConfig.Reader.Read() Then
                        Dim notesText As String = LibraryConfig.Reader("NotesText").ToString().Trim()
                        Dim codeText As String = LibraryConfig.Reader("Code").ToString().Trim()

                        .WriteLine("<tr><td align=center colspan=2 bgcolor=f0f0f0 class=s1>")
                        .WriteLine("<DIV style=""FILTER: progid:DXImageTransform.Microsoft.Gradient(endColorstr='#fffafa', startColorstr='#ccbbbb', gradientType='1'); WIDTH: 100%; HEIGHT: 100%"">")
                        .WriteLine("<span style='color:999999'>Dependencies:</span> " & LibraryConfig.Reader("Description").ToString())
                        .WriteLine("</DIV>")
                        .WriteLine("</td></tr>")

                        ' The item reader is closed here, before the picture query, because both
                        ' use the single shared connection and LibraryConfig.Reader is about to be
                        ' replaced.
                        If LibraryConfig.Reader IsNot Nothing Then
                            LibraryConfig.Reader.Close()
                        End If

                        If dlg.cbPic.Checked OrElse dlg.cbNotes.Checked Then
                            .WriteLine("<tr>")
                        End If

                        Dim hasImages As Boolean = False
                        'dependency images
                        If dlg.cbPic.Checked Then
                            _sqlText = "SELECT ID, Description FROM [Pics" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CInt(lvDependencies.Items(depIndex).Tag) & ""
                            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)
                            ' Image IDs and target paths are collected while the reader is open,
                            ' and the blobs are downloaded only after it has been closed.
                            Dim picTable As New Hashtable
                            While LibraryConfig.Reader.Read()
                                ' The Images cell and fieldset are opened on the first picture row
                                ' only, so a dependency with no pictures writes no image cell at
                                ' all.
                                If Not hasImages Then
                                    .WriteLine("<td bgcolor=fafafa valign=top nowrap>")
                                    .WriteLine("<fieldset>")
                                    .WriteLine("<legend>Images</legend>")
                                    hasImages = True
                                End If
                                Dim imageName As String = LibraryConfig.Reader("Description").ToString()
                                Dim imageId As Integer = CInt(LibraryConfig.Reader("ID"))
                                ' The target name is the picture ID followed by its description,
                                ' so ID 5 with "a.png" becomes "5a.png" inside the files folder.
                                Dim imagePath As String = filesDir & Path.DirectorySeparatorChar & imageId & imageName
                                If Not Directory.Exists(Path.GetDirectoryName(imagePath)) Then
                                    Directory.CreateDirectory(Path.GetDirectoryName(imagePath))
                                End If
                                ' Any file left from an earlier export is removed so that the
                                ' download below writes it fresh.
                                If File.Exists(imagePath) Then
                                    File.Delete(imagePath)
                                End If
                                .WriteLine("<a href='" & imagePath & "' target=zoom onClick='zoomBox(event, this, 800, 600, true);return false'>")
                                .WriteLine("<img src='" & imagePath & "' width=200 height=200 border=0>")
                                .WriteLine("</a><br>")
                                ' Hashtable.Add throws if the same ID is added twice.
                                picTable.Add(imageId, imagePath)
                            End While
                            If LibraryConfig.Reader IsNot Nothing Then
                                LibraryConfig.Reader.Close()
                            End If

                            ' Each collected picture is downloaded to its path from the Pics table
                            ' of this connection prefix; the enumeration order of a Hashtable is
                            ' not defined.
                            Dim picEnum As IDictionaryEnumerator = picTable.GetEnumerator()
                            While picEnum.MoveNext()
                                Me.DownloadFileBlob(picEnum.Value.ToString(), CInt(picEnum.Key), "Pics" & LibraryConfig.ConnectionPrefix & "")
                            End While

                            ' The fieldset and cell are closed only if the first picture opened
                            ' them.
                            If hasImages Then
                                .WriteLine("</fieldset></td>")
                            End If
                        End If

                        'dependency notes
                        If dlg.cbNotes.Checked AndAlso notesText.Length > 0 Then
                            .Write("<td")
                            ' Without an image cell in this dependency's row, the notes cell spans
                            ' both columns.
                            If Not hasImages Then
                                .Write(" colspan=2")
                            End If
                            .Write(" bgcolor=ffffff valign=top width='95%'>")
                            .WriteLine("<fieldset>")
                            .WriteLine("<legend>Notes</legend>")
                            ' Ampersands are escaped first so that the entities added by the later
                            ' replacements are not escaped a second time; line feeds become <br>
                            ' tags.
                            .WriteLine(notesText.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbLf, "<br>"))
                            .WriteLine("</fieldset>")
                            .WriteLine("</td>")
                        End If

                        If dlg.cbPic.Checked OrElse dlg.cbNotes.Checked Then
                            .WriteLine("</tr>")
                        End If

                        'dependency code
                        If dlg.cbCode.Checked AndAlso codeText.Length > 0 Then
                            .WriteLine("<tr><td bgcolor=ffffff colspan=2>")
                            .WriteLine("<fieldset>")
                            .WriteLine("<legend>Code</legend>")
                            .WriteLine(codeText.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace(vbLf, "<br>"))
                            .WriteLine("</fieldset>")
                            .WriteLine("</td></tr>")
                        End If
                    End If

                    ' When the item row was not found, the first query's reader is still open here
                    ' and must be closed before the files query runs.
                    If LibraryConfig.Reader IsNot Nothing Then
                        LibraryConfig.Reader.Close()
                    End If

                    'dependency files
                    If dlg.cbFile.Checked Then
                        _sqlText = "SELECT Description FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CInt(lvDependencies.Items(depIndex).Tag) & ""
                        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)
                        Dim hasFiles As Boolean = False
                        ' The Files fieldset and list open on the first row only, so a dependency
                        ' with no attached files adds nothing.
                        While LibraryConfig.Reader.Read()
                            If Not hasFiles Then
                                .WriteLine("<tr><td bgcolor=ffffff colspan=2>")
                                .WriteLine("<fieldset>")
                                .WriteLine("<legend>Files</legend>")
                                .WriteLine("<ol>")
                                hasFiles = True
                            End If
                            .WriteLine("<li>" & LibraryConfig.Reader("Description").ToString() & "</li>")
                        End While
                        If hasFiles Then
                            .WriteLine("</fieldset>")
                            .WriteLine("</ol>")
                            .WriteLine("</td></tr>")
                        End If
                        If LibraryConfig.Reader IsNot Nothing Then
                            LibraryConfig.Reader.Close()
                        End If
                    End If

                    'dependency web
                    If dlg.cbWeb.Checked Then
                        ' Both values are cleared for each dependency, so a dependency without a
                        ' web row neither rewrites nor links the previous dependency's file.
                        webData = Nothing
                        webPath = Nothing
                        Dim webSql As String = "SELECT [Description], [FILE] FROM [Web" & LibraryConfig.ConnectionPrefix & "] WHERE CodeID = " & CInt(lvDependencies.Items(depIndex).Tag) & ""
                        LibraryConfig.Command = New SqlCommand(webSql, LibraryConfig.Connection)
                        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.SingleResult)
                        ' Only the first web row is used; its bytes are saved as an .mht named
                        ' from the dependency tag and the page name, such as tag 7 with page
                        ' "Lib-42-Sort.htm" giving "7Lib-42-Sort.mht".
                        If LibraryConfig.Reader.Read() Then
                            webPath = filesDir & Path.DirectorySeparatorChar & CStr(lvDependencies.Items(depIndex).Tag) & Path.GetFileNameWithoutExtension(pagePath) & ".mht"
                            webDescription = LibraryConfig.Reader("Description").ToString()
                            webData = CType(LibraryConfig.Reader("FILE"), Byte())
                        End If
                        If webData IsNot Nothing Then
                            ' FileMode.Create overwrites any earlier file at the same path.
                            Dim webStream As New FileStream(webPath, FileMode.Create, FileAccess.Write)
                            webStream.Write(webData, 0, webData.Length)
                            webStream.Close()
                        End If
                        ' When webPath is still Nothing, File.Exists returns False, so no Web row
                        ' is written.
                        If File.Exists(webPath) Then
                            .WriteLine("<tr><td bgcolor=f0f0f0 colspan=2>")
                            .WriteLine("<fieldset>")
                            .WriteLine("<legend>Web</legend>")
                            .WriteLine("<ul>")
                            .WriteLine("<li><a href='" & webPath & "' target=_blank>" & Path.GetFileName(webPath) & " - " & webDescription & "</a></li>")
                            .WriteLine("</fieldset>")
                            .WriteLine("</ul>")
                            .WriteLine("</td></tr>")
                        End If
                        If LibraryConfig.Reader IsNot Nothing Then
                            LibraryConfig.Reader.Close()
                        End If
                    End If
                Next
                ' The dependency selection is cleared and repainting resumes once every dependency
                ' has been written.
                lvDependencies.SelectedItems.Clear()
                lvDependencies.EndUpdate()
            End If

            .WriteLine("</table>")
            .WriteLine("<P>")
            .WriteLine("This page was automatically generated by ")
            .WriteLine("<A TARGET='_blank' HREF='http://codelib.example/'>CodeLib</A>.")
            ' The generation time is stamped in the page as year/month/day with a 24-hour clock.
            .WriteLine(" - " & DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss"))
            .WriteLine("</P>")
            .WriteLine("</body>")
            .WriteLine("</html>")
            .Close()
        End With
        Finally
            ' The writer is closed even if a query or a file operation fails partway through, and
            ' a reader left open by such a failure is closed too, so the shared reader is not left
            ' open on the connection.
            writer.Close()
            If LibraryConfig.Reader IsNot Nothing AndAlso Not LibraryConfig.Reader.IsClosed Then
                LibraryConfig.Reader.Close()
            End If
        End Try
    End Sub
#End Region

End Class
