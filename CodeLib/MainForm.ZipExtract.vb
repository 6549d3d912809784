' Holds part of the main form's logic: pulling one file out of a zip or tar.gz archive stored in
' the database, plus toolbar popups, note coloring, syntax selection, search launch and layout
' saving. ExtractSelected is the entry point for extraction. It asks for a target folder, builds
' each selected entry's path inside the archive and passes it to ExtractArchive. ExtractArchive
' reads the archive bytes for _pendingItem from the Files table into memory, scans the entries for
' an exact name match and writes only that entry to disk. The database methods share
' LibraryConfig.Command and LibraryConfig.Reader with other code, so each one disposes or closes
' them when done.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Tar

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Define Variables "

    ' === Main Docking Window ===

#End Region


    Private Function ExtractArchive(ByVal strFileName As String, ByVal strFolder As String, ByVal bolOverwrite As Boolean, ByVal bolSaveAbsolute As Boolean, ByVal ZipType As String) As String
        Dim results As System.Windows.Forms.DialogResult
        Dim ReturnFileName As String
        Dim iCol As Integer
        Dim byteFile() As Byte
        Dim iStat As Boolean
        Dim ArchiveFileName As String
        Dim entryName As String
        Dim tf As String
        Dim zout As ZipInputStream
        Dim zEntry As ZipEntry
        Dim s As FileStream
        Dim gzip As TarInputStream
        Dim im As TarEntry
        Dim directoryname As String
        Dim FileName As String
        Dim tfile As System.IO.FileStream

        Cursor.Current = Cursors.WaitCursor
        ' An empty folder falls back to the process's current directory, so strFolder is never
        ' empty when the paths below are built.
        If strFolder = "" Then strFolder = System.IO.Directory.GetCurrentDirectory()   'Current Directory

        ' Paths are joined by plain concatenation, so the folder must end in a separator: "C:\Out"
        ' becomes "C:\Out\".
        If Not strFolder.EndsWith("\") Then strFolder += System.IO.Path.DirectorySeparatorChar

        iCol = 0
        ' Only the first column, [FILE], is selected, which is why iCol stays 0 for both GetBytes
        ' calls.
        LibraryConfig.Command = New SqlClient.SqlCommand("SELECT [FILE] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & CStr(CInt(_pendingItem.Tag)) & "", LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        Try

        If LibraryConfig.Reader.Read() Then
            ' GetBytes with a Nothing buffer returns the field's total length; for a 5000-byte
            ' archive this gives ReDim byteFile(4999), which is exactly 5000 elements.
            ReDim byteFile(CInt(LibraryConfig.Reader.GetBytes(iCol, 0, Nothing, 0, Integer.MaxValue)) - 1)
            LibraryConfig.Reader.GetBytes(iCol, 0, byteFile, 0, byteFile.Length)
            iStat = False

            If ZipType <> "TarGz" Then
                zout = New ZipInputStream(New System.IO.MemoryStream(byteFile))
                zEntry = zout.GetNextEntry()
                While Not zEntry Is Nothing
                    entryName = zEntry.Name
                    ' Archive entries use "/" separators. Entry names are converted only when the
                    ' requested name contains a backslash, so "src/a.vb" in the archive matches a
                    ' request for "src\a.vb". The comparison below needs an exact match.
                    If strFileName.IndexOf("\") <> -1 Then
                        entryName = entryName.Replace("/", "\")
                    End If
                    If entryName = strFileName Then
                        iStat = True
                        Exit While
                    End If
                    zEntry = zout.GetNextEntry()
                End While

                If iStat Then
                    ArchiveFileName = ""

                    ' With bolSaveAbsolute the entry's folder is kept under the target. For a
                    ' top-level entry, GetDirectoryName returns "", so this yields "\" and the
                    ' path gets a doubled backslash, which the Replace when building
                    ' ReturnFileName collapses.
                    If bolSaveAbsolute Then ArchiveFileName = System.IO.Path.GetDirectoryName(zEntry.Name) & System.IO.Path.DirectorySeparatorChar

                    tf = System.IO.Path.GetFileName(zEntry.Name)

                    ' When the combined path fails the IsInsideFolder check against strFolder, the
                    ' entry is skipped with a warning and ReturnFileName stays Nothing.
                    If Not IsInsideFolder(strFolder, strFolder & ArchiveFileName & tf) Then
                        Cursor.Current = Cursors.Default
                        MessageBox.Show(Me, "Entry Path Outside Target Folder: " & vbCr & vbCr & zEntry.Name & vbCr & vbCr & "Ignoring File. . .", "Extraction Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Cursor.Current = Cursors.WaitCursor
                    ElseIf System.IO.File.Exists(strFolder & ArchiveFileName & tf) And bolOverwrite Or Not System.IO.File.Exists(strFolder & ArchiveFileName & tf) Then
                        ' Creates any missing nested folders for a kept entry path, and does
                        ' nothing if they already exist.
                        System.IO.Directory.CreateDirectory(strFolder & ArchiveFileName)
                        s = System.IO.File.Create(strFolder & ArchiveFileName & tf)
                        Try

                        Dim bytesRead As Integer = 2048
                        Dim data(2048) As Byte
                        While True
                            ' The loop left zout positioned on the matched entry, so Read returns
                            ' only that entry's data and returns 0 at its end, which ends the
                            ' copy.
                            bytesRead = zout.Read(data, 0, data.Length())
                            If bytesRead > 0 Then
                                s.Write(data, 0, bytesRead)
                            Else
                                Exit While
                            End If
                        End While

                        Finally
                            ' Closing in Finally releases the output file even when reading the
                            ' entry throws partway through.
                            s.Close()
                        End Try
                        s = Nothing
                        ReturnFileName = (strFolder & ArchiveFileName & tf).Replace("\\", "\")
                    Else
                        Cursor.Current = Cursors.Default
                        results = MessageBox.Show(Me, "File Already Exists: " & vbCr & vbCr & strFolder & ArchiveFileName & tf & vbCr & vbCr & "Ignoring File. . .", "Existing File Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Cursor.Current = Cursors.WaitCursor
                    End If
                End If
                ' Runs whether or not a match was found, so the archive stream is released on
                ' every path through the zip branch.
                zout.Close()
                zout = Nothing
                zEntry = Nothing
            Else
                ' The in-memory bytes are gunzipped first, and the tar reader walks the
                ' decompressed stream, so entries come out in archive order just as in the zip
                ' branch.
                gzip = New TarInputStream(New ICSharpCode.SharpZipLib.GZip.GZipInputStream(New System.IO.MemoryStream(byteFile)))
                im = gzip.GetNextEntry()

                While Not im Is Nothing
                    directoryname = im.Name
                    ' Same separator conversion as the zip branch, so tar entry names written with
                    ' "/" can match a backslash request.
                    If strFileName.IndexOf("\") <> -1 Then directoryname = directoryname.Replace("/", "\")
                    If directoryname = strFileName Then
                        iStat = True
                        Exit While
                    End If
                    im = gzip.GetNextEntry()
                End While

                If iStat Then
                    FileName = ""

                    ' Here FileName holds the kept folder and ArchiveFileName the bare name, the
                    ' reverse of the variables' roles in the zip branch.
                    If bolSaveAbsolute Then FileName = System.IO.Path.GetDirectoryName(im.Name) & System.IO.Path.DirectorySeparatorChar

                    ArchiveFileName = System.IO.Path.GetFileName(im.Name)

                    If Not IsInsideFolder(strFolder, strFolder & FileName & ArchiveFileName) Then
                        Cursor.Current = Cursors.Default
                        MessageBox.Show(Me, "Entry Path Outside Target Folder: " & vbCr & vbCr & im.Name & vbCr & vbCr & "Ignoring File. . .", "Extraction Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Cursor.Current = Cursors.WaitCursor
                    ElseIf System.IO.File.Exists(strFolder & FileName & ArchiveFileName) And bolOverwrite Or Not System.IO.File.Exists(strFolder & FileName & ArchiveFileName) Then
                        System.IO.Directory.CreateDirectory(strFolder & FileName)
                        tfile = System.IO.File.Create(strFolder & FileName & ArchiveFileName)
                        Try

                        Dim bytesRead As Integer = 2048
                        Dim data(2048) As Byte
                        While True
                            ' TarInputStream.Read stops at the end of the current entry, so only
                            ' the matched file's bytes are copied.
                            bytesRead = gzip.Read(data, 0, data.Length())
                            If bytesRead > 0 Then
                                tfile.Write(data, 0, bytesRead)
                            Else
                                Exit While
                            End If
                        End While
                        Finally
                            tfile.Close()
                        End Try
                        tfile = Nothing
                        ReturnFileName = (strFolder & FileName & ArchiveFileName).Replace("\\", "\")
                    Else
                        Cursor.Current = Cursors.Default
                        MessageBox.Show(Me, "File Already Exists: " & vbCr & vbCr & strFolder & FileName & ArchiveFileName & vbCr & vbCr & "Ignoring File. . .", "Existing File Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Cursor.Current = Cursors.WaitCursor
                    End If
                End If
                gzip.Close()
                gzip = Nothing
                im = Nothing
            End If
            ' byteFile holds the whole archive, so dropping the reference lets that buffer be
            ' reclaimed before GC.Collect runs.
            byteFile = Nothing
        Else
            Cursor.Current = Cursors.Default
            MessageBox.Show("It is not exist!", "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Cursor.Current = Cursors.WaitCursor
        End If

        Finally
        ' Reader and Command are shared fields; the reader must be closed before another command
        ' can run on the same connection, and Finally does this even if extraction throws.
        If Not LibraryConfig.Reader Is Nothing Then LibraryConfig.Reader.Close()
        If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
        End Try
        GC.Collect()
        Cursor.Current = Cursors.Default
        ' Returns the written file's full path, or Nothing when the row is missing, no entry
        ' matched, the path was refused or an existing file was kept.
        Return ReturnFileName
    End Function



#Region " Explorer Related "


    Private Sub ExtractSelected(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Runs only when FileList has focus, so the handler does nothing if it is triggered while
        ' another control is active.
        If Not FileList.Focused Then Exit Sub
        ' This collection is a view over FileList's current selection, and the loop below walks
        ' every selected item.
        Dim si As New System.Windows.Forms.ListView.SelectedListViewItemCollection(FileList)
        Dim objResult As DialogResult
        Dim objItem As System.Windows.Forms.ListViewItem
        Dim strCurrFilename As String
        Dim strCurrid As String

        ' The last extract folder is remembered through GetSetting/SaveSetting under
        ' LibraryConfig.Passphrase, defaulting to the application's startup folder.
        FolderBrowserDialog1.SelectedPath = GetSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", Application.StartupPath)
        objResult = FolderBrowserDialog1.ShowDialog

        If objResult <> Windows.Forms.DialogResult.OK Then Exit Sub

        SaveSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", FolderBrowserDialog1.SelectedPath)
        Cursor = Cursors.AppStarting

        For Each objItem In si
            ' SubItems(5) holds the entry's folder inside the archive. A separator is added only
            ' when it is non-empty and lacks one, so "src" + "a.vb" gives "src\a.vb" and "" +
            ' "a.vb" gives "a.vb".
            If Not objItem.SubItems(5).Text.EndsWith("\") AndAlso objItem.SubItems(5).Text.Length > 0 Then
                strCurrid = objItem.SubItems(5).Text & System.IO.Path.DirectorySeparatorChar
            Else
                strCurrid = objItem.SubItems(5).Text
            End If

            strCurrFilename = strCurrid & objItem.SubItems(0).Text

            ' The archive type is taken from the extension of the first item selected in lvFile.
            ' ".rar" goes to a separate ExtractArchive overload, and ".tar.gz" and everything else
            ' go to the tar or zip path.
            If Me.lvFile.SelectedItems(0).Text.ToLower.EndsWith(".rar") Then
                ExtractArchive(Unrar.RarOperations.OP_EXTRACT, _currentFolder, "", strCurrFilename, False, FolderBrowserDialog1.SelectedPath)
            Else
                If Me.lvFile.SelectedItems(0).Text.ToLower.EndsWith(".tar.gz") Then
                    ' Passes False for bolOverwrite and True for bolSaveAbsolute, so existing
                    ' files are never replaced and the archive's folder structure is recreated
                    ' under the chosen folder.
                    ExtractArchive(strCurrFilename, FolderBrowserDialog1.SelectedPath, False, True, "TarGz")
                Else
                    ExtractArchive(strCurrFilename, FolderBrowserDialog1.SelectedPath, False, True, "Zip")
                End If
            End If
        Next 'Next File Selected
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub ClearListView(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.FileList.Items.Clear()
        ' Invalidate forces the now-empty list to repaint at once.
        Me.FileList.Invalidate()
    End Sub

    Private Sub ShowToolBarMenu(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btnClick As UtilityLibrary.CommandBars.ToolBarItem
        Dim locationToolBar As System.Drawing.Rectangle
        Dim pntLoc As System.Drawing.Point
        Dim sKey As String

        If TypeOf sender Is UtilityLibrary.CommandBars.ToolBarItem Then
            btnClick = CType(sender, UtilityLibrary.CommandBars.ToolBarItem)
            locationToolBar = btnClick.ItemRectangle
            ' The popup is anchored at the button's bottom-left corner, so the menu opens directly
            ' beneath the clicked button.
            pntLoc = New System.Drawing.Point(locationToolBar.X, locationToolBar.Y + locationToolBar.Height)
            sKey = CType(btnClick.Tag, String)

            ' The button's Tag string picks the menu. Each point is converted to screen
            ' coordinates through the toolbar that owns that button, and unknown tags show
            ' nothing.
            Select Case sKey
                Case "tbbOpen"
                    DataLoader.ShowPopupMenu(_openMenu, _mainToolBar.PointToScreen(pntLoc))
                Case "tbbPicMode"
                    _pictureSizeMenu.TrackPopup(Me.PictureToolBar.PointToScreen(pntLoc))
                Case "tbbWebOpenMode"
                    _webOpenModeMenu.TrackPopup(Me._webToolBar.PointToScreen(pntLoc))
                Case "tbbWebSaveMode"
                    _webSaveModeMenu.TrackPopup(_webToolBar.PointToScreen(pntLoc))
            End Select
        End If
    End Sub

    Private Sub ReadToolBarItemTag(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is UtilityLibrary.CommandBars.ToolBarItem Then
            Dim btnClick As UtilityLibrary.CommandBars.ToolBarItem = CType(sender, UtilityLibrary.CommandBars.ToolBarItem)
            Dim sKey As String = CType(btnClick.Tag, String)
        End If
    End Sub

#End Region 'End Explorer Related

#Region " RichTextBox Methods "

    ''' <summary>
    ''' Colors the current note selection one character at a time, then restores the original
    ''' selection and focus. An empty selection skips the loop and changes nothing.
    ''' </summary>
    Private Sub ApplySelectionColor(ByVal new_color As Color)

        ' Layout is suspended so the per-character selection changes are not laid out one by one.
        rtbNotes.SuspendLayout()

        ' Get the start and end of the selection.
        Dim selection_start As Integer = rtbNotes.SelectionStart
        Dim selection_length As Integer = rtbNotes.SelectionLength

        ' Process the characters one by one.
        For i As Integer = 0 To selection_length - 1
            rtbNotes.Select(selection_start + i, 1)
            rtbNotes.SelectionColor = new_color
        Next

        ' Reset the selection.
        rtbNotes.SelectionStart = selection_start
        rtbNotes.SelectionLength = selection_length

        ' Reset the focus.
        Me.rtbNotes.ResumeLayout()
        rtbNotes.Select()

    End Sub

#End Region 'End RichTextBox Methods

#Region " Menus "

    Private Sub ApplyCodeSyntax(ByVal sender As Object, ByVal e As System.EventArgs)
        With tacCode.Document
            ' LibraryConfig.Names is indexed by the combo's SelectedIndex, so its order must match
            ' the combo's items for the right highlighter to be loaded.
            .HighlightingStrategy = ICSharpCode.TextEditor.Document.HighlightingStrategyFactory.CreateHighlightingStrategy(LibraryConfig.Names(tcbCodeType.SelectedIndex))
        End With
        tacCode.Refresh()

        ' The chosen index is stored as the item's Syntax column only when a tree node is
        ' selected; its Tag must convert to an integer ID.
        If Not tvCodeItems.SelectedNode Is Nothing Then
            _sqlText = "UPDATE [Items" & LibraryConfig.ConnectionPrefix & "] SET Syntax=" & CType(tcbCodeType.SelectedIndex, String) & " WHERE ID=" & CStr(CInt(tvCodeItems.SelectedNode.Tag))
            LibraryConfig.Command = New SqlClient.SqlCommand(_sqlText, LibraryConfig.Connection)
            With LibraryConfig.Command
                .ExecuteNonQuery()
            End With
            If Not LibraryConfig.Command Is Nothing Then LibraryConfig.Command.Dispose()
        End If
    End Sub

    Private Sub InitializeSearch(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Toolbar item 18 shows as checked while the search dialog is open and is unchecked after
        ' it closes.
        _mainToolBar.Items(18).Checked = True
        Dim si As New SearchForm()
        Dim entry As CodeDocument
        Dim arrSearchDB As New ArrayList
        Dim hashSearchFields As New Hashtable

        ' The search list is built from the title of each CodeDocument in NodeRegistry, while the
        ' field table is passed in empty.
        For Each entry In NodeRegistry
            arrSearchDB.Add(entry.Title)
        Next entry

        si._arrSearchDB = arrSearchDB
        si._hashSearchFields = hashSearchFields
        si._cbSearch = tcbSearch
        ' ShowSearchDialog blocks until the dialog closes; its result and the same title list then
        ' go to RunSearch before the form is disposed.
        RunSearch(si.ShowSearchDialog(), si._arrSearchDB, hashSearchFields)
        si.Dispose()
        _mainToolBar.Items(18).Checked = False
    End Sub

    Private Sub ReportBugClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frm As New BugReportForm()
        ' Shown modally and disposed afterwards, so each click creates a fresh form.
        frm.ShowDialog()
        frm.Dispose()
    End Sub

#End Region '' End Menus

#Region " Layout Setup "

    Private Sub SaveWindowLayout(Optional ByVal force As Boolean = False)
        ' Layout is saved only when the stored SaveLayout setting is true or the caller passes
        ' force; the setting defaults to "False".
        If CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "SaveLayout", "False")) OrElse force Then
            SaveSetting(LibraryConfig.Passphrase, "Settings", "PointX", Me.Location.X.ToString)
            SaveSetting(LibraryConfig.Passphrase, "Settings", "PointY", Me.Location.Y.ToString)
            SaveSetting(LibraryConfig.Passphrase, "Settings", "SizeW", Me.Size.Width.ToString)
            SaveSetting(LibraryConfig.Passphrase, "Settings", "SizeH", Me.Size.Height.ToString)

            SaveSetting(LibraryConfig.Passphrase, "Settings", "panelPicHeight", Me.panelPic.Height.ToString)
            SaveSetting(LibraryConfig.Passphrase, "Settings", "panelPicListHeight", Me.panelPicList.Height.ToString)
            SaveSetting(LibraryConfig.Passphrase, "Settings", "lvFileHeight", Me.lvFile.Height.ToString)

            ' The docking layout goes to a separate XML file in the startup folder, while
            ' position, size and panel heights are kept with the other settings.
            DockManager.SaveConfigToFile(Application.StartupPath & "\CodeLib_layout.xml")
        End If

    End Sub

#End Region 'End Layout Setup

End Class
