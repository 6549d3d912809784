' Loads one stored file's bytes from the database and either lists an archive's entries in
' FileList or shows the file, or one entry inside an archive, in a modal ViewerForm. PreviewItem
' looks up the FILE column by the ID in _pendingItem's Tag, then branches on the lower-cased name
' in the item's first column. Names ending in .zip, .rar or .tar.gz fill FileList with one row per
' entry through AddProgressRow. Other names build a viewer whose ViewMode picks a picture, text or
' byte display. Zip and tar.gz data are read from the blob in memory with SharpZipLib streams,
' while rar work goes through ExtractSelectedFiles and ExtractArchive on a temporary folder. The
' reader and command live in the shared LibraryConfig, and the Finally block closes them and
' restores the cursor on every path that reaches the Try.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

    ''' <summary>
    ''' A non-Nothing item.Tag means the row is a stored file whose blob is its raw content. A
    ''' Nothing Tag means the row is an entry inside the archive selected in lvFile, and SubItems(5)
    ''' holds its folder. Errors are gathered in errorMessage and reported once at the end, either
    ''' instead of the viewer or after the listing.
    ''' </summary>
    Private Sub PreviewItem(ByVal item As ListViewItem)
        Dim fileStream As FileStream = Nothing
        Me.Cursor = Cursors.WaitCursor

        Dim errorMessage As String
        Dim columnIndex As Integer
        Dim viewer As ViewerForm

        ' An empty errorMessage means success, and any other value suppresses the viewer.
        ' columnIndex 0 is the only column the query selects.
        errorMessage = ""
        columnIndex = 0

        ' The table name gets ConnectionPrefix appended, and the row ID comes from _pendingItem's
        ' Tag, not from the item parameter.
        LibraryConfig.Command = New SqlCommand("SELECT [FILE] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & CStr(CInt(_pendingItem.Tag)) & "", LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        Try
        ' At most one row is read. With no row, only the "not exist" message is shown.
        If LibraryConfig.Reader.Read() Then
            _statusReporter.ShowWait("Please Wait...")

            ' The lower-cased name makes the extension test case-insensitive. The archive case
            ' replaces the whole FileList, and BeginUpdate here is paired with EndUpdate after the
            ' branch.
            If item.SubItems(0).Text.ToLower().EndsWith(".zip") OrElse item.SubItems(0).Text.ToLower().EndsWith(".rar") OrElse item.SubItems(0).Text.ToLower().EndsWith(".tar.gz") Then
                Me.FileList.BeginUpdate()
                Me.FileList.Items.Clear()
                Me.FileList.Invalidate()

                If item.SubItems(0).Text.ToLower().EndsWith(".rar") Then
                    Dim extractedFiles As ArrayList
                    ' Rar data is not read from the blob. ExtractSelectedFiles writes lvFile's
                    ' selection into the ZipTemp folder and returns the paths, and the first path
                    ' is kept in _currentFolder as the archive that the list operation runs on.
                    extractedFiles = Me.ExtractSelectedFiles(PrepareTempDirectory("ZipTemp"), lvFile, "")
                    _currentFolder = extractedFiles(0).ToString()
                    Me.ExtractArchive(Unrar.RarOperations.OP_LIST, _currentFolder, "", "", False, "")

                ElseIf item.SubItems(0).Text.ToLower().EndsWith(".tar.gz") Then
                    Dim tarData() As Byte
                    Dim tarStream As TarInputStream
                    Dim tarEntry As TarEntry
                    Dim entryFolder As String
                    Dim entryFile As String

                    tarEntry = Nothing
                    ' When GetBytes is given a Nothing buffer it returns the field's length, so
                    ' the array is sized exactly before the second call fills it. A zero-length
                    ' field gives an empty array, and a length above Integer.MaxValue makes CInt
                    ' throw.
                    tarData = New Byte(CInt(LibraryConfig.Reader.GetBytes(columnIndex, 0, Nothing, 0, Integer.MaxValue)) - 1) {}
                    LibraryConfig.Reader.GetBytes(columnIndex, 0, tarData, 0, tarData.Length)
                    ' The gzip layer decompresses the blob and the tar layer splits it into
                    ' entries, all from memory.
                    tarStream = New TarInputStream(New GZipInputStream(New MemoryStream(tarData)))
                    ' If the first entry can't be read, the message is kept and tarEntry stays
                    ' Nothing, so no rows are added.
                    Try
                        tarEntry = tarStream.GetNextEntry()
                    Catch ex As Exception
                        errorMessage = ex.Message.ToString()
                    End Try

                    Do While Not tarEntry Is Nothing
                        ' For example, "src/lib/a.vb" gives the folder "src\lib\" and the file
                        ' "a.vb", while a top-level "a.vb" gives an empty folder with no trailing
                        ' backslash.
                        entryFolder = Path.GetDirectoryName(tarEntry.Name)
                        entryFile = Path.GetFileName(tarEntry.Name)
                        entryFolder = entryFolder.Replace("/", "\")
                        If Not entryFolder.EndsWith("\") And entryFolder <> "" Then
                            entryFolder &= "\"
                        End If
                        ' Entries with no file-name part, such as the directory entry "src/", add
                        ' no row.
                        If entryFile <> "" Then
                            ' -1 is passed for the compressed size, because only the zip branch
                            ' supplies a per-entry value.
                            Me.AddProgressRow(entryFile, tarEntry.Size, -1, tarEntry.ModTime.ToString(), entryFolder)
                        End If
                        ' A read failure partway through stops the loop but keeps the rows already
                        ' added.
                        Try
                            tarEntry = tarStream.GetNextEntry()
                        Catch ex As Exception
                            errorMessage = ex.Message.ToString()
                            Exit Do
                        End Try
                    Loop

                    If Not tarStream Is Nothing Then
                        tarStream.Close()
                        tarStream = Nothing
                    End If
                    tarData = Nothing
                    tarEntry = Nothing

                Else
                    Dim zipData() As Byte
                    Dim zipStream As ZipInputStream
                    Dim zipEntry As ZipEntry
                    Dim zipFolder As String
                    Dim zipFile As String

                    zipEntry = Nothing
                    ' The same exact-size read of the blob is used as in the tar.gz branch.
                    zipData = New Byte(CInt(LibraryConfig.Reader.GetBytes(columnIndex, 0, Nothing, 0, Integer.MaxValue)) - 1) {}
                    LibraryConfig.Reader.GetBytes(columnIndex, 0, zipData, 0, zipData.Length)
                    zipStream = New ZipInputStream(New MemoryStream(zipData))
                    Try
                        ' Only ZipException is caught here and in the loop below. Other exceptions
                        ' leave the method through the Finally block.
                        zipEntry = zipStream.GetNextEntry()
                    Catch ex As ZipException
                        errorMessage = ex.Message.ToString()
                    End Try

                    Do While Not zipEntry Is Nothing
                        zipFolder = Path.GetDirectoryName(zipEntry.Name)
                        zipFile = Path.GetFileName(zipEntry.Name)
                        zipFolder = zipFolder.Replace("/", "\")
                        If Not zipFolder.EndsWith("\") And zipFolder <> "" Then
                            zipFolder = zipFolder & "\"
                        End If
                        If zipFile <> "" Then
                            ' The zip rows carry both the entry's Size and its CompressedSize,
                            ' together with its DateTime text.
                            Me.AddProgressRow(zipFile, zipEntry.Size, zipEntry.CompressedSize, zipEntry.DateTime.ToString(), zipFolder)
                        End If
                        Try
                            zipEntry = zipStream.GetNextEntry()
                        Catch ex As ZipException
                            errorMessage = ex.Message.ToString()
                            Exit Do
                        End Try
                    Loop

                    If Not zipStream Is Nothing Then
                        zipStream.Close()
                        zipStream = Nothing
                    End If
                    zipData = Nothing
                    zipEntry = Nothing
                End If

                ' EndUpdate runs before any error box, so the rows already listed are drawn.
                Me.FileList.EndUpdate()
                If errorMessage <> "" Then
                    MessageBox.Show(errorMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                ' Closes the wait display that was opened once a row was found.
                _statusReporter.Closer()

            Else
                ' The extension, including its dot, selects ViewMode. A name with no dot gives
                ' an empty extension.
                viewer = New ViewerForm(Path.GetExtension(item.SubItems(0).Text).ToLower())
                viewer.Text = "View: " & item.SubItems(0).Text

                ' The blob is the file itself, so its bytes go straight to the viewer.
                If Not item.Tag Is Nothing Then
                    Dim fileData() As Byte
                    fileData = New Byte(CInt(LibraryConfig.Reader.GetBytes(columnIndex, 0, Nothing, 0, Integer.MaxValue)) - 1) {}
                    LibraryConfig.Reader.GetBytes(columnIndex, 0, fileData, 0, fileData.Length)
                    ' ViewMode 0 loads a picture at Normal size, 1 decodes text with
                    ' Encoding.Default, and any other value shows raw bytes. Select gives the
                    ' chosen control focus.
                    Select Case viewer.ViewMode
                        Case 0
                            SetImageFromBytes(viewer.pbViewer, fileData, item.SubItems(0).Text, PictureBoxEx.SizeModeEx.Normal)
                        Case 1
                            viewer.tacCode.Text = Encoding.Default.GetString(fileData)
                            viewer.tacCode.Select()
                        Case Else
                            viewer.bvViewer.SetBytes(fileData)
                            viewer.bvViewer.Select()
                    End Select
                    fileData = Nothing

                ElseIf lvFile.SelectedItems(0).Text.ToLower().EndsWith(".rar") Then
                    ' The archive type is checked on lvFile's first selected item, not on item, so
                    ' this needs a selection in lvFile.
                    Dim extractedList As ArrayList
                    Dim folderPath As String
                    Dim extractedPath As String

                    extractedList = Me.ExtractSelectedFiles(PrepareTempDirectory("ZipTemp"), lvFile, "")
                    _currentFolder = extractedList(0).ToString()
                    ' The folder and the name are joined with one separator. For example, "src"
                    ' and "a.vb" give "src\a.vb", while an empty folder gives just "a.vb".
                    If Not item.SubItems(5).Text.EndsWith("\") AndAlso item.SubItems(5).Text.Length > 0 Then
                        folderPath = item.SubItems(5).Text & Path.DirectorySeparatorChar
                    Else
                        folderPath = item.SubItems(5).Text
                    End If
                    ' Extracts just that entry from the archive in _currentFolder and returns the
                    ' path it was written to. An empty path makes the FileStream constructor
                    ' throw, which is recorded so the error box replaces the viewer.
                    extractedPath = Me.ExtractArchive(Unrar.RarOperations.OP_EXTRACT, _currentFolder, "", folderPath & item.SubItems(0).Text, False, "")
                    Try
                        fileStream = New FileStream(extractedPath, FileMode.Open, FileAccess.Read)
                    Catch ex As Exception
                        errorMessage = ex.Message.ToString()
                    End Try

                    If extractedPath <> "" Then
                        If Not fileStream Is Nothing Then
                            Dim bytesRead As Integer = 2048
                            ' Declaring (2048) gives 2049 elements. CopyTo always copies the
                            ' whole readBuffer, so fileBytes is first grown to length
                            ' totalBytes+2049 and then trimmed to totalBytes. For example,
                            ' reads of 2049 and then 100 bytes grow it to 2049, then to 4098,
                            ' and finally trim it to 2149. A zero-length file leaves
                            ' fileBytes empty.
                            Dim readBuffer(2048) As Byte
                            Dim fileBytes(-1) As Byte
                            Dim totalBytes As Integer = 0

                            ' The loop reads until Read returns 0, accumulating the whole
                            ' extracted file.
                            Do
                                bytesRead = fileStream.Read(readBuffer, 0, readBuffer.Length)
                                If bytesRead <= 0 Then Exit Do
                                ReDim Preserve fileBytes(totalBytes + 2048)
                                readBuffer.CopyTo(fileBytes, totalBytes)
                                totalBytes = totalBytes + bytesRead
                                ReDim Preserve fileBytes(totalBytes - 1)
                            Loop

                            Select Case viewer.ViewMode
                                Case 0
                                    SetImageFromBytes(viewer.pbViewer, fileBytes, item.SubItems(0).Text, PictureBoxEx.SizeModeEx.Normal)
                                Case 1
                                    viewer.tacCode.Text = Encoding.Default.GetString(fileBytes)
                                    viewer.tacCode.Select()
                                Case Else
                                    viewer.bvViewer.SetBytes(fileBytes)
                                    viewer.bvViewer.Select()
                            End Select
                        End If
                    End If

                    ' The stream is closed whether or not it was read.
                    If Not fileStream Is Nothing Then
                        fileStream.Close()
                        fileStream = Nothing
                    End If

                ElseIf lvFile.SelectedItems(0).Text.ToLower().EndsWith(".tar.gz") Then
                    Dim tarExtractData() As Byte
                    Dim found As Boolean
                    Dim tarExtractStream As TarInputStream
                    Dim tarExtractEntry As TarEntry
                    Dim basePath As String
                    Dim targetPath As String
                    Dim entryName As String

                    tarExtractEntry = Nothing
                    ' The blob is read again here, because this branch searches for one entry
                    ' rather than listing all of them.
                    tarExtractData = New Byte(CInt(LibraryConfig.Reader.GetBytes(columnIndex, 0, Nothing, 0, Integer.MaxValue)) - 1) {}
                    LibraryConfig.Reader.GetBytes(columnIndex, 0, tarExtractData, 0, tarExtractData.Length)
                    tarExtractStream = New TarInputStream(New GZipInputStream(New MemoryStream(tarExtractData)))
                    found = False
                    ' A failure on the first entry is not recorded. found then stays False, and
                    ' the viewer opens with nothing loaded.
                    Try
                        tarExtractEntry = tarExtractStream.GetNextEntry()
                    Catch ex As Exception
                    End Try

                    Do While Not tarExtractEntry Is Nothing
                        entryName = tarExtractEntry.Name
                        If Not item.SubItems(5).Text.EndsWith("\") AndAlso item.SubItems(5).Text.Length > 0 Then
                            basePath = item.SubItems(5).Text & Path.DirectorySeparatorChar
                        Else
                            basePath = item.SubItems(5).Text
                        End If
                        ' targetPath depends only on item, so it is the same for every entry.
                        targetPath = basePath & item.SubItems(0).Text
                        ' Slashes are converted only when the target has a backslash. For example,
                        ' the target "src\a.vb" matches the entry "src/a.vb" once it is converted,
                        ' and the target "a.vb" is compared with the entry name as stored.
                        If targetPath.IndexOf("\") <> -1 Then
                            entryName = entryName.Replace("/", "\")
                        End If
                        ' Exit Do leaves the stream positioned at the matched entry, which is what
                        ' the read below relies on.
                        If entryName = targetPath Then
                            found = True
                            Exit Do
                        End If
                        Try
                            tarExtractEntry = tarExtractStream.GetNextEntry()
                        Catch ex As Exception
                            errorMessage = ex.Message.ToString()
                            Exit Do
                        End Try
                    Loop

                    ' If no entry matched, nothing is loaded. The viewer still opens unless an
                    ' error was recorded.
                    If found Then
                        Dim tarRead As Integer
                        Dim tarBuffer() As Byte
                        Dim tarBytes() As Byte
                        Dim tarTotal As Integer

                        tarRead = 2048
                        ' The same 2049-element buffer arithmetic is used as in the rar branch
                        ' above, so an empty entry leaves tarBytes empty.
                        tarBuffer = New Byte(2048) {}
                        tarBytes = New Byte(-1) {}
                        tarTotal = 0
                        Do
                            ' After GetNextEntry, Read returns only the current entry's data and
                            ' reports 0 at its end.
                            tarRead = tarExtractStream.Read(tarBuffer, 0, tarBuffer.Length)
                            If tarRead <= 0 Then Exit Do
                            ReDim Preserve tarBytes(tarTotal + 2048)
                            tarBuffer.CopyTo(tarBytes, tarTotal)
                            tarTotal = tarTotal + tarRead
                            ReDim Preserve tarBytes(tarTotal - 1)
                        Loop

                        Select Case viewer.ViewMode
                            Case 0
                                SetImageFromBytes(viewer.pbViewer, tarBytes, item.SubItems(0).Text, PictureBoxEx.SizeModeEx.Normal)
                            Case 1
                                viewer.tacCode.Text = Encoding.Default.GetString(tarBytes)
                                viewer.tacCode.Select()
                            Case Else
                                viewer.bvViewer.SetBytes(tarBytes)
                                viewer.bvViewer.Select()
                        End Select
                    End If

                    ' Closing happens whether or not an entry was found.
                    If Not tarExtractStream Is Nothing Then
                        tarExtractStream.Close()
                        tarExtractStream = Nothing
                    End If
                    tarExtractData = Nothing
                    tarExtractEntry = Nothing

                Else
                    Dim zipExtractData() As Byte
                    Dim zipFound As Boolean
                    Dim zipExtractStream As ZipInputStream
                    Dim zipExtractEntry As ZipEntry
                    Dim zipBasePath As String
                    Dim zipTargetPath As String
                    Dim zipEntryName As String

                    zipExtractEntry = Nothing
                    ' The zip entry search mirrors the tar.gz search above, with a ZipInputStream
                    ' over the blob in memory.
                    zipExtractData = New Byte(CInt(LibraryConfig.Reader.GetBytes(columnIndex, 0, Nothing, 0, Integer.MaxValue)) - 1) {}
                    LibraryConfig.Reader.GetBytes(columnIndex, 0, zipExtractData, 0, zipExtractData.Length)
                    zipExtractStream = New ZipInputStream(New MemoryStream(zipExtractData))
                    zipFound = False
                    ' As in the tar.gz search, a first-entry failure is swallowed and zipFound
                    ' stays False.
                    Try
                        zipExtractEntry = zipExtractStream.GetNextEntry()
                    Catch ex As ZipException
                    End Try

                    Do While Not zipExtractEntry Is Nothing
                        zipEntryName = zipExtractEntry.Name
                        If Not item.SubItems(5).Text.EndsWith("\") AndAlso item.SubItems(5).Text.Length > 0 Then
                            zipBasePath = item.SubItems(5).Text & Path.DirectorySeparatorChar
                        Else
                            zipBasePath = item.SubItems(5).Text
                        End If
                        zipTargetPath = zipBasePath & item.SubItems(0).Text
                        If zipTargetPath.IndexOf("\") <> -1 Then
                            zipEntryName = zipEntryName.Replace("/", "\")
                        End If
                        ' A match leaves zipExtractStream at that entry so its data can be read
                        ' next.
                        If zipEntryName = zipTargetPath Then
                            zipFound = True
                            Exit Do
                        End If
                        Try
                            zipExtractEntry = zipExtractStream.GetNextEntry()
                        Catch ex As ZipException
                            errorMessage = ex.Message.ToString()
                            Exit Do
                        End Try
                    Loop

                    If zipFound Then
                        Dim zipRead As Integer
                        Dim zipBuffer() As Byte
                        Dim zipBytes() As Byte
                        Dim zipTotal As Integer

                        zipRead = 2048
                        ' This uses the 2049-element buffer with the same grow-then-trim
                        ' arithmetic as the rar branch.
                        zipBuffer = New Byte(2048) {}
                        zipBytes = New Byte(-1) {}
                        zipTotal = 0
                        Do
                            ' ZipInputStream.Read returns the current entry's decompressed bytes
                            ' and 0 at its end.
                            zipRead = zipExtractStream.Read(zipBuffer, 0, zipBuffer.Length)
                            If zipRead <= 0 Then Exit Do
                            ReDim Preserve zipBytes(zipTotal + 2048)
                            zipBuffer.CopyTo(zipBytes, zipTotal)
                            zipTotal = zipTotal + zipRead
                            ReDim Preserve zipBytes(zipTotal - 1)
                        Loop

                        Select Case viewer.ViewMode
                            Case 0
                                SetImageFromBytes(viewer.pbViewer, zipBytes, item.SubItems(0).Text, PictureBoxEx.SizeModeEx.Normal)
                            Case 1
                                viewer.tacCode.Text = Encoding.Default.GetString(zipBytes)
                                viewer.tacCode.Select()
                            Case Else
                                viewer.bvViewer.SetBytes(zipBytes)
                                viewer.bvViewer.Select()
                        End Select
                    End If

                    If Not zipExtractStream Is Nothing Then
                        zipExtractStream.Close()
                        zipExtractStream = Nothing
                    End If
                    zipExtractData = Nothing
                    zipExtractEntry = Nothing
                End If

                ' The wait display is closed before the modal viewer or the error box appears.
                _statusReporter.Closer()
                ' The viewer is shown only when every step before it recorded no error.
                If errorMessage = "" Then
                    viewer.ShowDialog()
                Else
                    MessageBox.Show(errorMessage, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                ' The viewer is closed and disposed after the dialog returns or after the error
                ' box, so it is released on both paths.
                viewer.Close()
                viewer.Dispose()
            End If
        Else
            ' No row exists for the requested ID.
            MessageBox.Show("It is not exist!")
        End If

        Finally
        ' Closing the shared reader frees LibraryConfig.Connection for the next command, since one
        ' connection can hold only one open reader unless multiple active result sets are enabled.
        If Not LibraryConfig.Reader Is Nothing Then
            LibraryConfig.Reader.Close()
        End If
        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If
        Me.Cursor = Cursors.Default
        End Try
        ' Runs after the byte arrays and streams have been set to Nothing, so the blob-sized
        ' buffers can be reclaimed. It is skipped if an exception leaves the Try.
        GC.Collect()
    End Sub
End Class
