' Stores image files as records in a per-library picture table and lists them in PictureList, and
' also drives screen capture, drag-and-drop, picture printing, bookmark removal, list-to-tree
' navigation and search from the keyboard. Every import path ends in ImportPicture, which checks
' the file, inserts it through SaveFileRecord and adds a list item tagged with the returned id.
' The capture and drop handlers then reload the list through LoadPictures(0). Table names are
' built from LibraryConfig.ConnectionPrefix, or from a list item's library column, so the active
' library decides which tables are read or changed.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Runtime.InteropServices
Imports UtilityLibrary.WinControls

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Picture Methods "

    ''' <summary>
    ''' Only files that exist and are not empty are considered, and the extension is compared in
    ''' lower case, so "Shot.PNG" passes while "notes.txt" gets the format error.
    ''' </summary>
    Friend Sub ImportPicture(ByVal sFile As String)
        Dim MyFile As New FileInfo(sFile)

        If MyFile.Exists AndAlso MyFile.Length > 0 Then
            If MyFile.Extension.ToLower = ".ico" OrElse _
               MyFile.Extension.ToLower = ".jpg" OrElse _
               MyFile.Extension.ToLower = ".jpeg" OrElse _
               MyFile.Extension.ToLower = ".emf" OrElse _
               MyFile.Extension.ToLower = ".wmf" OrElse _
               MyFile.Extension.ToLower = ".gif" OrElse _
               MyFile.Extension.ToLower = ".tif" OrElse _
               MyFile.Extension.ToLower = ".bmp" OrElse _
               MyFile.Extension.ToLower = ".png" Then

                ' The table is "Pics" plus the current prefix, and CodeID is the current tree
                ' node's Tag converted with CInt. Quotes in the file name are doubled, so
                ' Bob's.png is written as 'Bob''s.png'. The bytes go in through the @FILE
                ' parameter.
                Me._sqlText = "INSERT INTO [Pics" & LibraryConfig.ConnectionPrefix & "] (CodeID, Description, [FILE]) VALUES (" & CInt(Me._currentNode.Tag) & ", '" & MyFile.Name.ToString.Replace("'", "''") & "', @FILE)"

                Dim li As Integer
                li = Me.SaveFileRecord(Me._sqlText, sFile, LibraryConfig.Connection, "")
                ' A result below zero means nothing is listed. Any other value becomes the item's
                ' Tag, which links the list entry to its stored record.
                If li > -1 Then
                    Dim lvi As ListViewItem
                    lvi = Me.PictureList.Items.Add(MyFile.Name.ToString)
                    lvi.Tag = li
                End If
            Else
                Dim Result As DialogResult
                Result = MessageBox.Show("Invalid file format", _
                                         "Image Error!", _
                                         MessageBoxButtons.OK, _
                                         MessageBoxIcon.Error)
            End If
        Else
            MessageBox.Show("The file not exist or length must over 0", _
                            "Error!", _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
        End If
    End Sub

#End Region

#Region " Toolbar Handlers"

    Private Sub CaptureScreen(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The form is hidden while CaptureForm runs and shown again only after the sound plays and
        ' the list reloads.
        Me.Visible = False
        With New CaptureForm(Me)
            .CaptureMode = CaptureForm.CaptureKind.FULL
            .ShowDialog()
            .Dispose()
        End With
        Me.PlaySoundFile(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System).ToString & "\ding.wav")
        ' Reloads the picture list so that it reflects the database after the capture dialog
        ' closes.
        LoadPictures(0)
        Me.Visible = True
    End Sub

    Private Sub CaptureRegion(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Visible = False
        With New CaptureForm(Me)
            .CaptureMode = CaptureForm.CaptureKind.Region
            .ShowDialog()
            .Dispose()
        End With

        Me.PlaySoundFile(System.Environment.GetFolderPath(System.Environment.SpecialFolder.System).ToString & "\ding.wav")
        LoadPictures(0)
        Me.Visible = True
    End Sub

    Private Sub EditPictureClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Toolbar item 3 is checked only for the length of the EditAsText(True) call and is
        ' cleared afterwards, so it behaves like a momentary press.
        With Me.PictureToolBar.Items.Item(3)
            .Checked = True
            Me.EditAsText(True)
        End With
        With Me.PictureToolBar.Items.Item(3)
            .Checked = False
        End With
    End Sub

    Private Sub NextPictureSizeModeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        ' Moves the check to the next size mode and wraps at the end: with four commands and index
        ' 3 checked, index 0 becomes checked. If no command is checked, nothing changes before
        ' ApplySizeMode runs.
        For i = 0 To Me._pictureSizeMenu.MenuCommands.Count - 1
            If Me._pictureSizeMenu.MenuCommands.Item(i).Checked = True Then
                Me._pictureSizeMenu.MenuCommands.Item(i).Checked = False
                If i + 1 <= Me._pictureSizeMenu.MenuCommands.Count - 1 Then
                    Me._pictureSizeMenu.MenuCommands.Item(i + 1).Checked = True
                Else
                    Me._pictureSizeMenu.MenuCommands(0).Checked = True
                End If
                Exit For
            End If
        Next
        Me.ApplySizeMode(Me.PictureBox1, False)
    End Sub

    Private Sub NextPictureClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Reuses the list's key handler with a synthetic Down key so that toolbar navigation and
        ' keyboard navigation act the same way.
        Me.PictureListKeyUp(Me, New KeyEventArgs(Keys.Down))
    End Sub

    Private Sub PictureDragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs)
        ' Each dropped path is passed through ImportPicture's checks in turn, so a rejected file
        ' shows its own message and the rest are still imported.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            With e
                Dim FileArr As Array = CType(.Data.GetData(DataFormats.FileDrop), Array)
                Dim i As Integer
                For i = 0 To FileArr.Length - 1
                    Me.ImportPicture(FileArr.GetValue(i).ToString)
                Next
            End With
        ElseIf (e.Data.GetDataPresent(DataFormats.Dib)) Then
            ' A dropped device-independent bitmap is copied into unmanaged memory for DibToImage.
            ' The Finally block frees that memory even if the conversion or the save throws.
            Dim data As Object = e.Data.GetData(DataFormats.Dib)
            Dim ms As MemoryStream = CType(data, MemoryStream)
            If Not (ms Is Nothing) Then
                Dim tmpBuffer() As Byte = ms.ToArray()
                ' Marshal.SizeOf on a Byte is 1, so the allocation equals the buffer length.
                Dim size As Integer = Marshal.SizeOf(tmpBuffer(0))
                Dim ptr As IntPtr = Marshal.AllocCoTaskMem(size * tmpBuffer.Length)
                Marshal.Copy(tmpBuffer, 0, ptr, tmpBuffer.Length)
                Dim filename As String
                Try
                    Me.PictureBox1.Image = DibToImage.WithStream(ptr)
                    ' The JPEG name contains only the day, in eight digits, so a second drop on
                    ' the same day reuses the same path in the temp folder before it is imported.
                    filename = Me.PrepareTempDirectory("ZipTemp") & Path.DirectorySeparatorChar & Now.ToString("yyyyMMdd") & ".jpg"
                    Me.PictureBox1.Image.Save(filename, System.Drawing.Imaging.ImageFormat.Jpeg)
                    Me.ImportPicture(filename)
                Finally
                    Marshal.FreeCoTaskMem(ptr)
                End Try
            End If
            ms.Close()
            data = Nothing
        End If
        ' Runs after either branch, and after drops that matched neither format.
        Me.LoadPictures(0)
    End Sub

    Private Sub OnPicturePrintPage(ByVal sender As Object, ByVal ea As System.Drawing.Printing.PrintPageEventArgs)

        Dim newImage As Image = Me.PictureBox1.Image
        ' The image is drawn at its pixel size from the page origin, without scaling to the
        ' margins. HasMorePages is False, so output is always a single page.
        Dim ea_Rect As Rectangle = New Rectangle(0, 0, Me.PictureBox1.Image.Width, Me.PictureBox1.Image.Height)

        'print the rectangle to e.Graphics
        ea.Graphics.DrawImage(newImage, ea_Rect)
        ea.HasMorePages = False
    End Sub

    Private Sub ShowPicturePrintMenu(ByVal sender As System.Object, ByVal e As System.EventArgs)
        With Me.PictureToolBar
            ' The popup opens just below the bottom-left corner of toolbar item 6.
            Dim rect As Rectangle = .Items(6).ItemRectangle
            Dim pt As New Point(rect.X, rect.Y + rect.Height)
            ' -1 marks that no choice was made. A menu handler must set PrintMode during
            ' TrackPopup: 0 prints, 1 shows a preview and prints on OK, 2 opens page setup, and
            ' any other value does nothing.
            PrintMode = -1
            Me.PrintPopupMenu.TrackPopup(.PointToScreen(pt))

            Select Case PrintMode
                Case 0
                    Try
                        Me.picPrintDocument.Print()
                    Catch ex As Exception
                        Dim result As DialogResult = MessageBox.Show("Error printing document - " & ex.Message.ToString, _
                        "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Case 1
                    Try

                        Me.PrintPreviewDialog1.Document = Me.picPrintDocument

                        If Me.PrintPreviewDialog1.ShowDialog() = DialogResult.OK Then
                            Me.picPrintDocument.Print()
                        End If
                    Catch ex As Exception
                        MessageBox.Show("Error printing document - " & ex.Message.ToString, _
                        "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Case 2
                    Try
                        Me.PageSetupDialog1.Document = Me.picPrintDocument
                        Me.PageSetupDialog1.ShowDialog()
                    Catch ex As Exception
                        MessageBox.Show("Error printing document - " & ex.Message.ToString, _
                        "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

            End Select

        End With


    End Sub

    Private Sub SelectTreeNode(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Column 1 of the first selected item names the item's library. If it differs from the
        ' active prefix, the matching CodeDocument is taken from NodeRegistry and becomes both the
        ' current item and the new prefix, before its node is looked up.
        If Not CType(sender, ListViewEx).SelectedItems Is Nothing Then

            If Not CType(sender, ListViewEx).SelectedItems.Item(0).SubItems.Item(1).Text = LibraryConfig.ConnectionPrefix Then
                Me._currentItem = CType(NodeRegistry(CType(sender, ListViewEx).SelectedItems.Item(0).SubItems.Item(1).Text), CodeDocument)
                LibraryConfig.ConnectionPrefix = Me._currentItem.Title
            End If
            Try

                ' The item's Tag is the key into the current document's collNodeKeys. A missing
                ' key or other failure is shown in a message box instead of being propagated.
                Me.tvCodeItems.SelectedNode = _
                CType(Me._currentItem.collNodeKeys.Item(CType(sender, ListViewEx).SelectedItems.Item(0).Tag.ToString), TreeNode)
                CType(sender, ListViewEx).Select()

            Catch ex As Exception
                MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If

    End Sub

    Private Sub DeleteBookmarks(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then
            ' Acts only on the Delete key with at least one selected bookmark. The confirmation
            ' defaults to No (Button2).
            Dim Y As Integer = Me.lvBookmarks.SelectedItems.Count
            If Y > 0 Then
                Dim X As Integer = Me.lvBookmarks.SelectedItems.Count
                Dim D As Integer

                Dim result As DialogResult = MessageBox.Show( _
                    "Are you sure you want to delete these " & _
                    X & " items?", _
                    "Confirm Bookmarks Delete", _
                    MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button2)

                If result = DialogResult.Yes Then
                    ' X is fixed before the loop, and each pass uses SelectedItems(0) because
                    ' Remove shifts the next selected bookmark into index 0. Its Database column
                    ' names the library it belongs to, which need not be the current one.
                    For D = 0 To X - 1

                        ' The update sets Bookmark to 0 for the row whose ID is the item's Tag.
                        ' The item row itself is kept, and only its bookmark flag is cleared.
                        Dim cmd As New SqlCommand("UPDATE [Items" & _
                            Me.lvBookmarks.SelectedItems(0).SubItems(1).Text & "] SET" & _
                                " Bookmark = 0" & _
                            " WHERE ID=" & CInt(Me.lvBookmarks.SelectedItems(0).Tag) & "", LibraryConfig.Connection)
                        LibraryConfig.Command = cmd
                        LibraryConfig.Command.ExecuteNonQuery()
                        LibraryConfig.Command.Dispose()

                        ' The list item is removed only after its update has run, so if
                        ' ExecuteNonQuery throws, the remaining bookmarks stay listed.
                        Me.lvBookmarks.SelectedItems(0).Remove()
                    Next
                End If
            End If
        End If
    End Sub

    Private Sub OnListEnterKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Enter navigates only when the list itself has focus and something is selected. The
        ' EventArgs argument is passed as Nothing because SelectTreeNode does not read it.
        If e.KeyCode = Keys.Return AndAlso CType(sender, ListViewEx).Focused Then
            If CType(sender, ListViewEx).SelectedItems.Count > 0 Then
                Me.SelectTreeNode(sender, Nothing)
            End If
        End If
    End Sub

#End Region


#Region " Search Handlers "

    Private Sub NormalizeSearchText(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LibraryConfig.AutoCompleteText(Me.tcbSearch)
    End Sub

    Private Sub OnSearchKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case e.KeyCode
            Case Keys.Return
                ' IsLoaded works as a reentrancy guard. While a search is running, further Enter
                ' presses are marked handled and ignored, and the flag is cleared after RunSearch
                ' returns.
                If LibraryConfig.IsLoaded = True Then
                    e.Handled = True
                    Exit Sub
                End If

                LibraryConfig.IsLoaded = True
                Dim arrlst As New ArrayList
                Dim oItem As CodeDocument
                ' The titles of all registered libraries are collected so that RunSearch covers
                ' every loaded library, not just the active one.
                For Each oItem In NodeRegistry
                    arrlst.Add(oItem.Title)

                Next
                Me.tcbSearch.Text = Me.tcbSearch.Text.Trim
                Me.RunSearch(Me.tcbSearch.Text, arrlst, Nothing)
                LibraryConfig.IsLoaded = False

        End Select
    End Sub

    Private Function EscapeLikePattern(ByVal sText As String) As String
        ' Escapes text for a SQL LIKE pattern: "50%_off's" becomes "50[%][_]off''s". Brackets are
        ' escaped before the other replacements so that the brackets they add are not escaped a
        ' second time.
        Return sText.Replace("'", "''").Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
    End Function

#End Region

End Class
