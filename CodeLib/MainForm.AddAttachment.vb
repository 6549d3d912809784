' Stores attachments for the tree node held in _currentNode, keyed by a CodeID taken from the
' node's Tag, in a Files table whose name is completed with LibraryConfig.ConnectionPrefix.
' Dropped files, dropped bitmap images and dragged URL text all end up as rows in that table, and
' each successful insert is mirrored in the form's list through AddFileItem. FilesDragEnter sets
' the drop effect, and FilesDragDrop uses that effect to choose between downloading a URL and
' passing file paths or a saved image to SaveFile. All database work shares LibraryConfig.Command
' and LibraryConfig.Reader on one connection, so the reader is closed before the next command
' runs.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when a row was inserted. With UpdateDB set, only the full path is recorded
    ''' as Description, with no file content; otherwise the file's bytes are uploaded under its bare
    ''' name.
    ''' </summary>
    Private Function SaveFile(ByVal fileString As String, Optional ByVal UpdateDB As Boolean = False) As Boolean
        Dim newId As Integer
        Dim param As SqlParameter
        Dim ex As Exception
        Dim dr As FileDescriptionDialog
        Dim id As Integer
        Dim di As DirectoryInfo
        Dim dirId As Integer
        Dim dirParam As SqlParameter
        Dim dirEx As Exception
        Dim fi As New FileInfo(fileString)
        ' A zero-length file fails this test just as a missing one does, so both reach the
        ' DirectoryInfo check below.
        If fi.Exists AndAlso fi.Length > 0 Then
            If UpdateDB Then
                ' Duplicate check on the full path for this node; ExecuteScalar gives Nothing when
                ' no row matches.
                _sqlText = "SELECT [ID] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE Description='" & fileString.Replace("'", "''") & "' AND CodeID=" & CInt(_currentNode.Tag) & ""
                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                ' Inserts when no row matches, or whenever _pendingItem is Nothing, in which case
                ' a second row with the same Description is added without asking.
                If LibraryConfig.Command.ExecuteScalar Is Nothing OrElse _pendingItem Is Nothing Then
                    If Not LibraryConfig.Command Is Nothing Then
                        LibraryConfig.Command.Dispose()
                    End If
                    ' Only metadata is written, no [FILE] content. The date uses a fixed format
                    ' with the invariant culture, so the text does not depend on the current
                    ' locale, and SCOPE_IDENTITY returns the new ID through the @Identity output
                    ' parameter.
                    _sqlText = "INSERT INTO [Files" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, OrigDateTime, [Size]) VALUES (" & CInt(_currentNode.Tag) & ", '" & fileString.Replace("'", "''") & "', '" & fi.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', " & fi.Length & ");SELECT @Identity = SCOPE_IDENTITY();"
                    Try
                        LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                        param = LibraryConfig.Command.Parameters.Add("@Identity", SqlDbType.Int)
                        param.Direction = ParameterDirection.Output
                        Dim rows As Integer = LibraryConfig.Command.ExecuteNonQuery
                        LibraryConfig.Command.Dispose()
                        ' Any exception in this block leaves newId at -1, so no list item is added
                        ' and the function returns False.
                        newId = CInt(param.Value)
                    Catch ex
                        newId = -1
                        MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                    If newId > -1 Then
                        AddFileItem(fileString, newId, fi.LastWriteTime.ToString, Now.ToString, CInt(fi.Length))
                        SaveFile = True
                    Else
                        SaveFile = False
                    End If
                Else
                    MessageBox.Show(fileString & " is exist", "File Exist!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    SaveFile = False
                End If
                If Not LibraryConfig.Command Is Nothing Then
                    LibraryConfig.Command.Dispose()
                End If
            Else
                ' The lookup here uses the file name only, not the full path, because the upload
                ' below stores fi.Name as Description.
                _sqlText = "SELECT [ID], [OrigDateTime], [Size] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE Description='" & fi.Name.Replace("'", "''") & "' AND CodeID=" & CInt(_currentNode.Tag) & ""
                LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader
                ' A matching row leads to the replace dialog only when _pendingItem is set;
                ' otherwise the reader is closed below and a second row with the same name is
                ' inserted.
                If LibraryConfig.Reader.Read AndAlso Not _pendingItem Is Nothing Then
                    dr = New FileDescriptionDialog
                    dr.FileName = fi.Name
                    ' The new file's size and date are shown beside the stored ones so the user
                    ' can choose whether to replace.
                    dr.lblFileDesc.Text = FormatFileSize(fi.Length) & vbCrLf & "modified: " & fi.LastWriteTime.ToString
                    dr.lblFileSrc.Text = FormatFileSize(CLng(LibraryConfig.Reader("Size"))) & vbCrLf & "modified: " & LibraryConfig.Reader("OrigDateTime").ToString
                    ' The ID is read before the reader closes, because RemoveFileItem needs it
                    ' after the delete.
                    id = CInt(LibraryConfig.Reader("ID"))
                    If Not LibraryConfig.Reader Is Nothing Then
                        LibraryConfig.Reader.Close()
                    End If
                    ' Yes deletes every row with this name under the node, drops its list entry
                    ' and falls through to the insert; any other answer abandons the save.
                    If dr.ShowDialog = System.Windows.Forms.DialogResult.Yes Then
                        LibraryConfig.Command = New SqlCommand("DELETE FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE Description='" & fi.Name.Replace("'", "''") & "' AND CodeID=" & CInt(_currentNode.Tag) & "", LibraryConfig.Connection)
                        LibraryConfig.Command.ExecuteNonQuery()
                        If Not LibraryConfig.Command Is Nothing Then
                            LibraryConfig.Command.Dispose()
                        End If
                        RemoveFileItem(fi.Name, id)
                        dr.Dispose()
                    Else
                        dr.Dispose()
                        SaveFile = False
                        Exit Function
                    End If
                End If
                ' Closes the reader when no dialog was shown, before the insert reuses the same
                ' connection.
                If Not LibraryConfig.Reader Is Nothing Then
                    LibraryConfig.Reader.Close()
                End If
                ' The row is created with a one-byte 0x0 placeholder in [FILE]. The batch also
                ' returns the new ID and a TEXTPTR to that column as @Identity and @Pointer for
                ' UploadFileChunks.
                _sqlText = "INSERT INTO [Files" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, [FILE], OrigDateTime, [Size]) VALUES (" & CInt(_currentNode.Tag) & ", '" & fi.Name.ToString.Replace("'", "''") & "', 0x0, '" & fi.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', " & fi.Length & ");SELECT @Identity = SCOPE_IDENTITY();SELECT @Pointer = TEXTPTR([FILE]) FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE [ID] = @Identity"
                ' Its result is used as the new row ID, and a value below 0 is taken as failure.
                newId = UploadFileChunks(_sqlText, fileString, LibraryConfig.Connection)
                If newId > -1 Then
                    AddFileItem(fi.Name.ToString, newId, fi.LastWriteTime.ToString, Now.ToString, CInt(fi.Length))
                    SaveFile = True
                Else
                    SaveFile = False
                End If
            End If
        Else
            ' Reached for directories, zero-length files and paths that do not exist.
            di = New DirectoryInfo(fileString)
            If di.Exists Then
                ' Directories are recorded only when UpdateDB is set, as a metadata row with size
                ' 0. Without it nothing happens and the function returns its default False.
                If UpdateDB Then
                    _sqlText = "SELECT [ID] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE Description='" & fileString.Replace("'", "''") & "' AND CodeID=" & CInt(_currentNode.Tag) & ""
                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    If LibraryConfig.Command.ExecuteScalar Is Nothing OrElse _pendingItem Is Nothing Then
                        If Not LibraryConfig.Command Is Nothing Then
                            LibraryConfig.Command.Dispose()
                        End If
                        _sqlText = "INSERT INTO [Files" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, OrigDateTime, [Size]) VALUES (" & CInt(_currentNode.Tag) & ", '" & fileString.Replace("'", "''") & "', '" & di.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', 0);SELECT @Identity = SCOPE_IDENTITY();"
                        Try
                            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                            dirParam = LibraryConfig.Command.Parameters.Add("@Identity", SqlDbType.Int)
                            dirParam.Direction = ParameterDirection.Output
                            LibraryConfig.Command.ExecuteNonQuery()
                            LibraryConfig.Command.Dispose()
                            dirId = CInt(dirParam.Value)
                        Catch dirEx
                            dirId = -1
                            MessageBox.Show(dirEx.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                        If dirId > -1 Then
                            AddFileItem(fileString, dirId, di.LastWriteTime.ToString, Now.ToString, 0)
                            SaveFile = True
                        Else
                            SaveFile = False
                        End If
                    Else
                        MessageBox.Show(fileString & " is exist", "Directory Exist!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        SaveFile = False
                    End If
                    If Not LibraryConfig.Command Is Nothing Then
                        LibraryConfig.Command.Dispose()
                    End If
                End If
            Else
                ' Any path that is neither a non-empty file nor a directory ends here, including a
                ' missing file, so this size message covers both cases.
                MessageBox.Show(fi.Name & " length must over 0", "Error Size!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                SaveFile = False
            End If
        End If
    End Function

    Private Sub FilesDragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' When IsEnabled is False the effect is left untouched. The checks run in order, so a drop
        ' that carries both file paths and text is treated as files.
        If LibraryConfig.IsEnabled Then
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.Copy
            ElseIf e.Data.GetDataPresent(DataFormats.Dib) Then
                e.Effect = DragDropEffects.Copy
            ElseIf e.Data.GetDataPresent("System.String", True) AndAlso _urlMatcher.IsMatch(e.Data.GetData("System.String", True).ToString) Then
                e.Effect = DragDropEffects.Link
            Else
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub FilesDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' A Link effect, set in FilesDragEnter only for matching URL text, selects the
        ' download path. Other drops are handled by their data format.
        Select Case e.Effect
            Case DragDropEffects.Link
                Dim uriWebClient As System.Net.WebClient
                Dim filenameString As String
                Dim TempCint As Integer
                _statusReporter.ShowWait("Downloading...")
                uriWebClient = New System.Net.WebClient
                uriWebClient.BaseAddress = e.Data.GetData("System.String", True).ToString
                Dim currentUri As String = uriWebClient.BaseAddress
                Dim uriDirectory As New Regex("(\.php|\.asp|\.jsp|\.pl|\.cfm|\?)")
                ' The name is the text after the last slash, lowercased. For example,
                ' .../files/Lib.ZIP gives lib.zip, while .../page.php?id=1 gives page.php?id=1,
                ' which the pattern rejects. A URL ending in a slash gives an empty name, which
                ' the pattern does not reject.
                filenameString = currentUri.Substring(currentUri.LastIndexOf("/") + 1).ToLower
                If uriDirectory.IsMatch(filenameString) Then
                    MessageBox.Show(currentUri & " This URL is can't download file!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Else
                    Dim bytSource As Byte()
                    ' The whole file is held in memory before it is inserted. A link that fails
                    ' is reported, and nothing is stored.
                    Try
                        bytSource = uriWebClient.DownloadData(currentUri)
                    Catch ex As System.Net.WebException
                        _statusReporter.Closer(Me)
                        MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    ' The bytes go in through the @FILE parameter rather than the SQL text. The
                    ' stored date is the time of the drop.
                    _sqlText = "INSERT INTO [Files" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, [FILE], OrigDateTime, [Size]) VALUES (" & _
                                         CInt(_currentNode.Tag) & ", '" & _
                                         filenameString.Replace("'", "''") & "', @FILE, '" & _
                                         Now.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', " & _
                                         bytSource.Length & ")"
                    TempCint = -1
                    LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
                    Dim param As SqlParameterCollection = LibraryConfig.Command.Parameters
                    With param
                        .Add("@FILE", SqlDbType.Image, bytSource.Length).Value = bytSource
                    End With
                    Dim AddRows As Integer = LibraryConfig.Command.ExecuteNonQuery
                    LibraryConfig.Command.Dispose()
                    ' The new ID comes from a separate SELECT @@IDENTITY on the same connection,
                    ' which returns the last identity produced in the session, so it has to run
                    ' straight after the insert.
                    LibraryConfig.Command = New SqlCommand("SELECT @@IDENTITY", LibraryConfig.Connection)
                    TempCint = CInt(LibraryConfig.Command.ExecuteScalar)
                    If Not LibraryConfig.Command Is Nothing Then
                        LibraryConfig.Command.Dispose()
                    End If
                    If TempCint > -1 Then
                        AddFileItem(filenameString.Replace("'", "''"), TempCint, Now.ToString, Now.ToString, bytSource.Length)
                    End If
                End If
                _statusReporter.Closer(Me)
            Case Else
                ' Each path is saved with UpdateDB False, so file contents are uploaded. A dropped
                ' directory reaches the directory branch of SaveFile, which does nothing in that
                ' mode, and the return values are ignored.
                If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                    Dim dropFiles As Array = CType(e.Data.GetData(DataFormats.FileDrop), Array)
                    For i As Integer = 0 To dropFiles.Length - 1
                        SaveFile(dropFiles.GetValue(i).ToString, False)
                    Next
                ElseIf e.Data.GetDataPresent(DataFormats.Dib) Then
                    Dim bm As Object = e.Data.GetData(DataFormats.Dib)
                    Dim iStream As IO.MemoryStream = CType(bm, IO.MemoryStream)
                    If Not iStream Is Nothing Then
                        ' The DIB bytes are copied to unmanaged memory because
                        ' DibToImage.WithStream takes a pointer. itemp holds a boxed Byte, so
                        ' Marshal.SizeOf gives 1 and the block matches the array length, for
                        ' example 40,000 bytes for a 40,000-byte DIB.
                        Dim bytDIBData() As Byte = iStream.ToArray()
                        Dim itemp As Object = bytDIBData(0)
                        Dim handle As IntPtr
                        Dim byteSize As Integer = Marshal.SizeOf(itemp)
                        Dim byt() As Byte = bytDIBData
                        handle = Marshal.AllocCoTaskMem(byteSize * byt.Length)
                        Marshal.Copy(bytDIBData, 0, handle, bytDIBData.Length)
                        Try
                            Dim BmpImage As New PictureBox
                            BmpImage.Image = DibToImage.WithStream(handle)
                            ' The image is written as JPEG into the ZipTemp folder and named from
                            ' today's date in yyyyMMdd form, so a second image dropped on the same
                            ' day is saved to the same path.
                            Dim pngFile As String = PrepareTempDirectory("ZipTemp") & System.IO.Path.DirectorySeparatorChar & Now.ToString("yyyyMMdd") & ".jpg"
                            BmpImage.Image.Save(pngFile, Imaging.ImageFormat.Jpeg)
                            BmpImage.Dispose()
                            ' The upload uses that date-based name, so a same-day image already
                            ' stored for the node meets the replace dialog when _pendingItem is
                            ' set.
                            SaveFile(pngFile, False)
                        Finally
                            ' This is in Finally so the unmanaged block is released even if
                            ' decoding, saving or the upload throws.
                            Marshal.FreeCoTaskMem(handle)
                        End Try
                    End If
                    iStream.Close()
                    bm = Nothing
                End If
        End Select
    End Sub

End Class
