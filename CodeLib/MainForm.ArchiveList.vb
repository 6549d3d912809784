' Handles the main form's archive file list: the right-click menu, opening or extracting the
' selected entries of an archive, and unpacking a zip held as a database blob into a folder. The
' Enter key and the menu commands both lead to ExtractArchive calls, which are passed a path built
' from each selected row. ExtractZipEntries pulls the blob for the row in _pendingItem and writes
' its entries to disk. It works together with PrepareTempDirectory, which empties a temp folder
' and makes it the current directory, and with IsInsideFolder, which keeps every written file
' inside the target folder. The lvFile selection, _currentFolder, _pendingItem and the shared
' LibraryConfig command and reader are read across these methods.
Imports Crownwood.Magic.Docking
Imports Crownwood.Magic.Menus
Imports System.IO
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "global variables"
#End Region
    ''' <summary>
    ''' The last chosen folder is kept as a setting under LibraryConfig.Passphrase in section
    ''' "Settings", with the startup path as the default the first time; it is saved and used only
    ''' when the dialog returns OK.
    ''' </summary>
    Private Sub ChooseExtractFolder(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.FolderBrowserDialog1.SelectedPath = GetSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", Application.StartupPath)
        If Me.FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveSetting(LibraryConfig.Passphrase, "Settings", "LastExtractPath", Me.FolderBrowserDialog1.SelectedPath)
            Me.ExtractSelectedFiles(Me.FolderBrowserDialog1.SelectedPath, Me.lvFile, "")
        End If
    End Sub
    ''' <summary>
    ''' Only the right button does anything, and a click on empty space shows no menu; menu item 1
    ''' is shown only when _pendingItem's name ends in ".zip", compared in lower case.
    ''' </summary>
    Private Sub OnListMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim sourceList As ListView = CType(sender, ListView)
            Dim itemAtPoint As ListViewItem = Me.FileList.GetItemAt(e.X, e.Y)
            If itemAtPoint Is Nothing Then Exit Sub
            ContextMenu.MenuCommands.Item(0).Enabled = True
            If _pendingItem.SubItems(0).Text.ToLower.EndsWith(".zip") Then
                ContextMenu.MenuCommands.Item(1).Visible = True
            Else
                ContextMenu.MenuCommands.Item(1).Visible = False
            End If
            ContextMenu.MenuCommands.Item(2).Enabled = True

            'User command is to display a context popup menu, so display it
            ContextMenu.TrackPopup(sourceList.PointToScreen(New Point(e.X, e.Y)))

        End If
    End Sub
    ''' <summary>
    ''' Runs only while FileList has focus and has a focused item, then opens every selected row in
    ''' turn; a failure on one row shows its message and the loop goes on to the next row.
    ''' </summary>
    Private Sub ExtractSelectedItems(ByVal sender As Object, ByVal e As System.EventArgs)
        If (Me.FileList.Focused = True) Then
            Dim itemSelected As ListViewItem = Me.FileList.FocusedItem
            If itemSelected Is Nothing Then Exit Sub
            Dim curSelection As New System.Windows.Forms.ListView.SelectedListViewItemCollection(Me.FileList)
            Dim itemText As String
            Dim itemPath As String
            Dim extractedPath As String
            For Each li As ListViewItem In curSelection
                ' Sub-item 5 holds a path prefix and sub-item 0 the name; prefix "docs" or "docs\"
                ' with name "a.txt" both give "docs\a.txt", and an empty prefix gives "a.txt".
                If li.SubItems(5).Text.EndsWith("\") Then
                    itemPath = li.SubItems(5).Text
                ElseIf li.SubItems(5).Text.Length > 0 Then
                    itemPath = li.SubItems(5).Text & Path.DirectorySeparatorChar
                Else
                    itemPath = ""
                End If
                itemText = itemPath & li.SubItems.Item(0).Text
                Try
                    ' The archive type comes from the first selected item in lvFile, not from the
                    ' row itself: ".rar", then ".tar.gz", and anything else is treated as zip.
                    If Me.lvFile.SelectedItems.Item(0).Text.ToLower.EndsWith(".rar") Then
                        extractedPath = ExtractArchive(Nothing, _currentFolder, "", itemText, False, "")
                    ElseIf Me.lvFile.SelectedItems.Item(0).Text.ToLower.EndsWith(".tar.gz") Then
                        extractedPath = ExtractArchive(itemText, PrepareTempDirectory(), False, True, "TarGz")
                    Else
                        extractedPath = ExtractArchive(itemText, PrepareTempDirectory(), False, True, "Zip")
                    End If
                    ' Process.Start opens the file with its associated program; if that throws,
                    ' the file is opened in Notepad instead.
                    Try
                        Process.Start(extractedPath)
                    Catch ex As Exception
                        Process.Start("notepad.exe", extractedPath)
                    End Try
                Catch ex As Exception
                    MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Next
        End If
    End Sub
    ''' <summary>
    ''' Archive names are opened entry by entry as in ExtractSelectedItems; any other item goes to
    ''' PreviewItem.
    ''' </summary>
    Private Sub OpenSelectedItem(ByVal sender As Object, ByVal e As System.EventArgs)
        If (Me.FileList.Focused = True) Then
            Dim itemSelected As ListViewItem = Me.FileList.FocusedItem
            If itemSelected Is Nothing Then Exit Sub
            ' The MouseUp handler is detached while items open and reattached at the end, so
            ' OnListMouseUp does not run during this work.
            RemoveHandler Me.FileList.MouseUp, AddressOf OnListMouseUp
            If itemSelected.SubItems(0).Text.ToLower.EndsWith(".zip") OrElse itemSelected.SubItems(0).Text.ToLower.EndsWith(".rar") OrElse itemSelected.SubItems(0).Text.ToLower.EndsWith(".tar.gz") Then
                ' This starting value is replaced on every pass of the loop below.
                Dim itemPath As String = itemSelected.SubItems(0).Text
                Dim curSelection As New System.Windows.Forms.ListView.SelectedListViewItemCollection(Me.FileList)
                Dim itemText As String
                For Each li As ListViewItem In curSelection
                    If li.SubItems(5).Text.EndsWith("\") Then
                        itemPath = li.SubItems(5).Text
                    ElseIf li.SubItems(5).Text.Length > 0 Then
                        itemPath = li.SubItems(5).Text & Path.DirectorySeparatorChar
                    Else
                        itemPath = ""
                    End If
                    itemText = itemPath & li.SubItems.Item(0).Text
                    Try
                        If Me.lvFile.SelectedItems.Item(0).Text.ToLower.EndsWith(".rar") Then
                            Process.Start(ExtractArchive(Nothing, _currentFolder, "", itemText, False, ""))
                        ElseIf Me.lvFile.SelectedItems.Item(0).Text.ToLower.EndsWith(".tar.gz") Then
                            Process.Start(ExtractArchive(itemText, PrepareTempDirectory(), False, True, "TarGz"))
                        Else
                            Process.Start(ExtractArchive(itemText, PrepareTempDirectory(), False, True, "Zip"))
                        End If
                    Catch ex As Exception
                        MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try
                Next
            Else
                PreviewItem(itemSelected)
            End If
            AddHandler Me.FileList.MouseUp, AddressOf OnListMouseUp
        End If
    End Sub
    ''' <summary>
    ''' Each call deletes any existing folder of that name and recreates it, so the caller gets an
    ''' empty folder; with a temp path of "C:\Temp\" the result is "C:\Temp\ZipTemp". GetTempPath
    ''' ends in a separator, which is why plain concatenation works.
    ''' </summary>
    Public Shared Function PrepareTempDirectory(Optional ByVal dirName As String = "ZipTemp") As String
        Dim systemPath As String = Path.GetTempPath
        Dim pathString As String = systemPath & dirName
        Try
            If Directory.Exists(pathString) Then
                Directory.Delete(pathString, True)
            End If
            Directory.CreateDirectory(pathString)
        Catch ex As Exception
        Finally
            If Directory.Exists(pathString) Then
                ' Making the folder the current directory lets ExtractZipEntries, when given "",
                ' write into it.
                Directory.SetCurrentDirectory(pathString)
            End If
        End Try
        Return pathString
    End Function
    ''' <summary>
    ''' Extracts only into ZipDirPath, keeping subfolders only when recur is set. Existing files are
    ''' replaced only when overWrite is set; otherwise the user is warned and the file is skipped.
    ''' </summary>
    Private Sub ExtractZipEntries(ByVal ZipDirPath As String, ByVal overWrite As Boolean, ByVal recur As Boolean)

        Cursor.Current = Cursors.WaitCursor
        Select Case ZipDirPath
            Case ""
                ZipDirPath = System.IO.Directory.GetCurrentDirectory()
        End Select
        Dim fout As FileStream
        Dim I As Integer
        Dim zipData() As Byte
        Dim strmZipInputStream As ICSharpCode.SharpZipLib.Zip.ZipInputStream
        Dim objZipEntry As ICSharpCode.SharpZipLib.Zip.ZipEntry
        Dim strCurrZipDir As String = ""
        Dim currFilePath As String = ""
        Dim currFileName As String = ""
        ' A trailing separator lets the entry folder and file name be appended directly.
        If Not ZipDirPath.EndsWith("\") Then
            ZipDirPath &= Path.DirectorySeparatorChar
        End If
        I = 0
        ' CInt forces the Tag value to an integer before it goes into the query text; a Tag that
        ' is not numeric throws here, before the Try.
        Dim sql As String = "SELECT [FILE] FROM [Files" & LibraryConfig.ConnectionPrefix & "] WHERE ID = " & CStr(CInt(_pendingItem.Tag)) & ""
        LibraryConfig.Command = New System.Data.SqlClient.SqlCommand(sql, LibraryConfig.Connection)
        LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader()
        Try
        If LibraryConfig.Reader.Read() Then
            Dim fileLength As Long = LibraryConfig.Reader.GetBytes(I, 0, Nothing, 0, Integer.MaxValue)
            ReDim zipData(CInt(fileLength) - 1)
            LibraryConfig.Reader.GetBytes(I, 0, zipData, 0, zipData.Length)
            strmZipInputStream = New ICSharpCode.SharpZipLib.Zip.ZipInputStream(New MemoryStream(zipData))
            objZipEntry = strmZipInputStream.GetNextEntry
            Do Until objZipEntry Is Nothing
                strCurrZipDir = ""
                currFilePath = ""
                currFilePath = objZipEntry.Name
                ' For the entry "docs/a.txt" with recur set, the folder is "docs\" and the target
                ' is ZipDirPath & "docs\a.txt"; without recur every file lands directly in
                ' ZipDirPath. A folder entry such as "docs/" yields an empty file name and is not
                ' written.
                If recur And currFilePath <> "" Then
                    strCurrZipDir = Path.GetDirectoryName(currFilePath) & Path.DirectorySeparatorChar
                End If
                currFileName = Path.GetFileName(currFilePath)
                ' An entry whose folder resolves outside ZipDirPath, as with "..\x", gets a blank
                ' name, so nothing is created or written for it.
                If Not IsInsideFolder(ZipDirPath, ZipDirPath & strCurrZipDir) Then
                    currFileName = ""
                Else
                    Directory.CreateDirectory(ZipDirPath & strCurrZipDir)
                End If
                If currFileName <> "" Then
                    ' And binds tighter than Or, so this reads (exists And overWrite) Or Not
                    ' exists.
                    If File.Exists(ZipDirPath & strCurrZipDir & currFileName) And overWrite Or Not File.Exists(ZipDirPath & strCurrZipDir & currFileName) Then
                        fout = File.Create(ZipDirPath & strCurrZipDir & currFileName)
                        Try
                        Dim iLen As Int32 = 2048
                        ' VB array bounds are inclusive, so this buffer holds 2049 bytes; Read
                        ' returns 0 at the end of the current entry, which ends the copy loop.
                        Dim data(iLen) As Byte
                        Do While iLen > 0
                            iLen = strmZipInputStream.Read(data, 0, data.Length)
                            If iLen > 0 Then
                                fout.Write(data, 0, iLen)
                            End If
                        Loop
                        Finally
                        fout.Close()
                        End Try
                    Else
                        Cursor.Current = Cursors.Default
                        MessageBox.Show(Me, "File Already Exists: " & vbCr & vbCr & ZipDirPath & strCurrZipDir & currFileName & vbCr & vbCr & "Ignoring File. . .", "Existing File Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Cursor.Current = Cursors.WaitCursor
                    End If
                End If
                ' A corrupt entry header shows the library's message and stops the loop, so later
                ' entries are not extracted.
                Try
                    objZipEntry = strmZipInputStream.GetNextEntry
                Catch ex As ICSharpCode.SharpZipLib.Zip.ZipException
                    Cursor.Current = Cursors.Default
                    Dim result As DialogResult = MessageBox.Show(ex.Message.ToString)
                    Cursor.Current = Cursors.WaitCursor
                    Exit Do
                End Try
            Loop
            strmZipInputStream.Close()
        Else
            Dim result As DialogResult = MessageBox.Show("It is not exist!")
        End If
        Finally

        ' The reader and command live on LibraryConfig and share its connection, so they are
        ' released here even when extraction throws.
        If Not LibraryConfig.Reader Is Nothing Then
            LibraryConfig.Reader.Close()
        End If
        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If
        End Try
        System.GC.Collect()
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Both paths get a trailing separator before comparing, so "C:\T\Zip" does not count as
    ''' containing "C:\T\ZipOther\". The case-insensitive match suits Windows paths. A path that
    ''' cannot be resolved counts as outside.
    ''' </summary>
    Private Shared Function IsInsideFolder(ByVal baseFolder As String, ByVal candidate As String) As Boolean
        Try
        Dim basePath As String = Path.GetFullPath(baseFolder)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            basePath &= Path.DirectorySeparatorChar
        End If
        ' GetFullPath resolves ".." segments, so "C:\T\Zip\..\x" becomes "C:\T\x\" and fails the
        ' prefix check.
        Dim fullPath As String = Path.GetFullPath(candidate)
        If Not fullPath.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            fullPath &= Path.DirectorySeparatorChar
        End If
        Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Sub OnListKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Enter
                If Me.FileList.Focused = True Then
                    ' Enter works like the extract command; the event arguments are not used, so
                    ' Nothing is passed.
                    ExtractSelectedItems(sender, Nothing)
                End If
        End Select
    End Sub

    Private Sub OnDeleteClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Delete from the menu is routed through the key handler by sending it a synthetic Delete
        ' key press.
        OnArchiveListKeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.Delete))
    End Sub
End Class
