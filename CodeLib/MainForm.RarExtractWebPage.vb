' Handles two jobs for the main form: reading RAR archives through the Unrar wrapper, and managing
' the web-page tab's toolbar, navigation, export, delete and print. ExtractArchive opens an
' archive, walks its headers one at a time, and then does one of three things: it lists entries
' into FileList with AddProgressRow, tests them, or extracts one named entry and moves it into a
' destination folder. Entry timestamps are turned into dates by DosToDateTime. Native error codes
' are shown as message boxes through ReportOpenError, ReportVolumeError and ShowError. The
' web-page handlers share _currentUrl, _filePath and the enabled state of _webToolBar items, which
' SetToolBarState switches as a group.
Imports System.Data.SqlClient
Imports System.IO
Imports Crownwood.Magic.Menus

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region " Extractor "

    ''' <summary>
    ''' Unpacks a packed DOS date/time into bit fields: seconds/2 in bits 0-4, minute 5-10, hour
    ''' 11-15, day 16-20, month 21-24, and years since 1980 in 25-31. For example, 674190282 decodes
    ''' to 2000-01-15 10:30:20. A zero day or month field makes the Date constructor throw.
    ''' </summary>
    Private Function DosToDateTime(ByVal a As Integer) As Date
        Dim dat_day As Integer = 0
        Dim dat_month As Integer = 0
        Dim dat_year As Integer = 0
        Dim tim_hour As Integer = 0
        Dim tim_minute As Integer = 0
        Dim tim_second As Integer = 0

        ' The field holds only 5 bits, so seconds are stored halved and doubled back here, which
        ' gives even values 0-62.
        tim_second = 2 * (a And 31)
        tim_minute = (a >> 5) And 63
        tim_hour = (a >> 11) And 31
        dat_day = (a >> 16) And 31
        dat_month = (a >> 21) And 15
        ' The mask of 127 keeps the result in 1980-2107, even though the shift on a negative
        ' Integer fills the top bits with ones.
        dat_year = ((a >> 25) And 127) + 1980

        Return New Date(dat_year, dat_month, dat_day, tim_hour, tim_minute, tim_second)
    End Function

    ''' <summary>
    ''' Returns Nothing if the archive fails to open. In Extract mode it returns the archive-folder
    ''' path of the last entry it visited; in Test and OpenList modes that variable is never set.
    ''' </summary>
    Private Function ExtractArchive(ByRef aRarOperation As Unrar.RarOperations, _
                                  ByRef FileName As String, _
                                  Optional ByRef Password As String = "", _
                                  Optional ByVal ExtractSpecificFile As String = "", _
                                  Optional ByVal UseSavedPath As Boolean = False, _
                                  Optional ByVal DestinationFolder As String = "") As String

        Dim extractedFilePath As String
        Dim targetPath As String
        Dim result As Integer
        Dim headerData As Unrar.RARHeaderData
        Dim archiveData As Unrar.RAROpenArchiveData

        With archiveData
            .ArcName = FileName
            ' Gives the native call a 16384-character buffer to write the archive comment into,
            ' and the matching size on the next line.
            .CmtBuf = Space(16384)
            .CmtBufSize = Convert.ToUInt32(16384)
            If aRarOperation = Unrar.RarOperations.OpenList Then
                ' Opens the archive in mode 0 (list only) for OpenList; Test and Extract both need
                ' mode 1 (extract).
                .OpenMode = Convert.ToUInt32(0)
            Else
                .OpenMode = Convert.ToUInt32(1)
            End If
        End With

        Dim hArcData As IntPtr = Unrar.RAROpenArchive(archiveData)

        ' A nonzero OpenResult means no usable handle, so the method reports and returns before it
        ' reads any header or touches FileList.
        If Convert.ToInt32(archiveData.OpenResult) <> 0 Then
            ReportOpenError(Convert.ToInt32(archiveData.OpenResult), FileName)
            Return Nothing
        End If

        ' The password is set before the first header read, so encrypted entries can be processed
        ' from the start.
        If Password <> "" Then
            Unrar.RARSetPassword(hArcData, Password)
        End If

        Dim readResult As Integer = Unrar.RARReadHeader(hArcData, headerData)

        ' BeginUpdate batches the rows that OpenList adds. The Finally block below pairs it with
        ' EndUpdate and closes the handle, even if the loop throws.
        FileList.BeginUpdate()
        Try

        ' Each pass must call RARProcessFile on the current entry before RARReadHeader can move to
        ' the next one. Any nonzero read result ends the loop.
        While readResult = 0

            Select Case aRarOperation
                Case Unrar.RarOperations.Extract

                    ' This is where the entry is expected after extraction: the archive's folder
                    ' plus the entry's stored relative name. File.Move below reads from this path.
                    extractedFilePath = Path.GetDirectoryName(FileName) & Path.DirectorySeparatorChar & headerData.FileName

                    If ExtractSpecificFile <> "" And Not UseSavedPath Then
                        ' The entry is extracted only if its name matches and it resolves inside
                        ' both the archive's folder and DestinationFolder. Any other entry is
                        ' skipped with operation 0.
                        If headerData.FileName = ExtractSpecificFile AndAlso _
                           IsPathInside(Path.GetDirectoryName(FileName), headerData.FileName) AndAlso _
                           IsPathInside(DestinationFolder, headerData.FileName) Then
                            result = Unrar.RARProcessFile(hArcData, 2, "", headerData.FileName)

                            Try
                                Dim sFolder As String = DestinationFolder
                                Dim sTree As String = ""

                                ' sTree is always empty, so the move happens only when
                                ' DestinationFolder is not empty.
                                If sFolder <> sTree Then
                                    ' Creates any subfolders in the entry's stored path under the
                                    ' destination before the move. File.Move does not create
                                    ' missing folders.
                                    If Not Directory.Exists(Path.GetDirectoryName(DestinationFolder & Path.DirectorySeparatorChar & headerData.FileName)) Then
                                        Directory.CreateDirectory(Path.GetDirectoryName(DestinationFolder & Path.DirectorySeparatorChar & headerData.FileName))
                                    End If
                                    targetPath = DestinationFolder & Path.DirectorySeparatorChar & headerData.FileName

                                    ' File.Move fails if the target already exists, so an older
                                    ' copy is deleted first.
                                    If File.Exists(targetPath) Then
                                        File.Delete(targetPath)
                                    End If

                                    File.Move(extractedFilePath, targetPath)
                                End If
                            Catch ex As Exception
                                MessageBox.Show(ex.Message.ToString, "Error", _
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try

                            ' Only the one requested entry is wanted, so the loop stops right
                            ' after handling it, and the remaining headers are never read.
                            Exit While
                        Else
                            result = Unrar.RARProcessFile(hArcData, 0, "", headerData.FileName)
                        End If
                    End If

                Case Unrar.RarOperations.Test

                    result = Unrar.RARProcessFile(hArcData, 1, "", headerData.FileName)

                Case Unrar.RarOperations.OpenList

                    ' Only entries with a nonzero unpacked size become rows. Sizes are converted
                    ' through Int32 before they are widened to Long.
                    If Convert.ToInt32(headerData.UnpSize) > 0 Then
                        Dim folderName As String = Path.GetDirectoryName(headerData.FileName)
                        Dim entryName As String = Path.GetFileName(headerData.FileName)
                        Dim nUnpackSize As Long = Convert.ToInt32(headerData.UnpSize)
                        Dim nPackedSize As Long = Convert.ToInt32(headerData.PackSize)

                        AddProgressRow(entryName, nUnpackSize, nPackedSize, DosToDateTime(Convert.ToInt32(headerData.FileTime)).ToString, folderName)
                    End If

                    ' Operation 0 skips the entry's data so the next header can be read.
                    result = Unrar.RARProcessFile(hArcData, 0, "", "")

            End Select

            ' A nonzero code from the last process call is reported after each entry, but the loop
            ' goes on.
            If result <> 0 Then
                ReportVolumeError(result)
            End If

            readResult = Unrar.RARReadHeader(hArcData, headerData)
        End While

        Finally
            FileList.EndUpdate()
            Unrar.RARCloseArchive(hArcData)
        End Try

        ' Only code 12 from the final header read gets a message; any other code that ends the
        ' loop is silent.
        If readResult = 12 Then
            ShowError("File header broken")
        End If

        Return extractedFilePath
    End Function

    ''' <summary>
    ''' Resolves entryName against baseFolder, with an empty base meaning the current folder. It is
    ''' True only if the full path still starts with the base followed by a separator. For example,
    ''' base C:\data accepts sub\a.txt but rejects ..\data2\a.txt, because C:\data2\a.txt does not
    ''' start with C:\data\. Paths that cannot be resolved count as outside.
    ''' </summary>
    Private Function IsPathInside(ByVal baseFolder As String, ByVal entryName As String) As Boolean
        Try
            Dim root As String = Path.GetFullPath(If(baseFolder = "", ".", baseFolder))
            If Not root.EndsWith(Path.DirectorySeparatorChar.ToString) Then
                ' The trailing separator stops a sibling folder that shares the prefix from
                ' matching.
                root &= Path.DirectorySeparatorChar
            End If
            Dim fullPath As String = Path.GetFullPath(Path.Combine(root, entryName))
            ' The comparison ignores case, to match Windows file-system paths.
            Return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Codes not listed here show no message.
    ''' </summary>
    Private Sub ReportOpenError(ByRef nErr As Integer, ByRef archiveName As String)
        Select Case nErr
            Case 11
                ShowError("Not enough memory")
            Case 13
                ShowError(archiveName & " is not RAR archive")
            Case 12
                ShowError(archiveName & ": archive header broken")
            Case 15
                ShowError("Cannot open " & archiveName)
        End Select
    End Sub

    ''' <summary>
    ''' Maps RARProcessFile codes to messages. Codes not listed, including 0, show nothing.
    ''' </summary>
    Private Sub ReportVolumeError(ByRef nErr As Integer)
        Select Case nErr
            Case 13
                ShowError("Bad volume")
            Case 15
                ShowError("Volume open error")
            Case 17
                ShowError("File close error")
            Case 18
                ShowError("Read error")
            Case 19
                ShowError("Write error")
            Case 14
                ShowError("Unknown archive format")
            Case 16
                ShowError("File create error")
            Case 12
                ShowError("CRC error")
        End Select
    End Sub

    Private Sub ShowError(ByRef message As String)
        MessageBox.Show(message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

#End Region

    ''' <summary>
    ''' Switches _webToolBar items by position, so reordering the toolbar changes which buttons this
    ''' affects. Item 1 is disabled in both states; OpenAddressClick is what enables it.
    ''' </summary>
    Private Sub SetToolBarState(ByVal hasContent As Boolean)
        With Me._webToolBar
            If hasContent Then
                .Items.Item(1).Enabled = False
                .Items.Item(2).Enabled = LibraryConfig.IsEnabled
                .Items.Item(3).Enabled = True
                .Items.Item(7).Enabled = True
                .Items.Item(8).Enabled = True
                .Items.Item(0).Enabled = False

                If LibraryConfig.IsEnabled Then
                    With .Items.Item(10)
                        ' Item 10 needs both LibraryConfig.IsEnabled and an OS major version above
                        ' 4.
                        .Enabled = Environment.OSVersion.Version.Major > 4
                    End With
                Else
                    .Items.Item(10).Enabled = False
                End If

                .Items.Item(4).Enabled = True
            Else
                .Items.Item(1).Enabled = False
                .Items.Item(2).Enabled = False
                .Items.Item(3).Enabled = False
                .Items.Item(7).Enabled = False
                .Items.Item(8).Enabled = False
                .Items.Item(0).Enabled = True
                .Items.Item(10).Enabled = False
                .Items.Item(4).Enabled = False
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets the enabled state of a fixed set of toolbar positions from 11 to 36. Positions 12, 15,
    ''' 19 and 26 are left alone.
    ''' </summary>
    Private Sub SetExtraItemsEnabled(ByVal bl_enable As Boolean)
        With _webToolBar
            .Items(11).Enabled = bl_enable
            .Items(13).Enabled = bl_enable
            .Items(14).Enabled = bl_enable
            .Items(16).Enabled = bl_enable
            .Items(17).Enabled = bl_enable
            .Items(18).Enabled = bl_enable
            .Items(20).Enabled = bl_enable
            .Items(21).Enabled = bl_enable
            .Items(22).Enabled = bl_enable
            .Items(23).Enabled = bl_enable
            .Items(24).Enabled = bl_enable
            .Items(25).Enabled = bl_enable
            .Items(28).Enabled = bl_enable
            .Items(27).Enabled = bl_enable
            .Items(29).Enabled = bl_enable
            .Items(31).Enabled = bl_enable
            .Items(30).Enabled = bl_enable
            .Items(32).Enabled = bl_enable
            .Items(33).Enabled = bl_enable
            .Items(34).Enabled = bl_enable
            .Items(35).Enabled = bl_enable
            .Items(36).Enabled = bl_enable
        End With
    End Sub

    Private Sub WebSaveModeClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The clicked menu command's Tag holds the mode number, which ApplySaveMode then applies.
        _webSaveMode = CInt(CType(sender, MenuCommand).Tag)
        ApplySaveMode(Me, Nothing)
    End Sub

    Private Sub ExportPage(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The last-used export folder is kept with GetSetting/SaveSetting under
        ' LibraryConfig.Passphrase. The application's startup folder is the default the first
        ' time.
        FolderBrowserDialog1.SelectedPath = GetSetting(LibraryConfig.Passphrase, _
                                    "Settings", "LastExtractPath", _
                                    Application.StartupPath)
        If FolderBrowserDialog1.ShowDialog() = DialogResult.OK Then
            SaveSetting(LibraryConfig.Passphrase, _
                            "Settings", "LastExtractPath", FolderBrowserDialog1.SelectedPath)

            ' Does nothing if the current page file is missing, even though the chosen folder has
            ' already been saved.
            If File.Exists(_filePath) Then
                Dim newFile As String = FolderBrowserDialog1.SelectedPath & Path.DirectorySeparatorChar & Path.GetFileName(_filePath)
                If File.Exists(newFile) Then
                    ' The Yes/No prompt defaults to No, so pressing Enter keeps the existing file
                    ' and ends the export.
                    Select Case MessageBox.Show(newFile & " already exists." & _
                                                ControlChars.CrLf & "Do you want to replace it?", _
                                                "Export", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                        Case DialogResult.Yes
                            File.Delete(newFile)
                        Case Else
                            Exit Sub
                    End Select
                End If
                File.Copy(_filePath, newFile)
            End If
        End If
    End Sub

    Private Sub NavigateToAddress(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If _currentUrl.Trim <> "" Then NavigateTo(_currentUrl.Trim)
    End Sub

    Private Sub OpenAddressClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New OpenWebForm
        If dlg.ShowDialog = DialogResult.OK Then
            Me._currentUrl = dlg.txtAddress.Text

            NavigateToAddress(Me, Nothing)

            ' Item 1 is enabled only for a trimmed address longer than seven characters that is
            ' not about:blank, and only while item 0 is enabled.
            If Me._currentUrl.Trim.Length > 7 AndAlso Me._currentUrl.Trim <> "about:blank" AndAlso Me._webToolBar.Items.Item(0).Enabled Then
                Me._webToolBar.Items.Item(1).Enabled = True
            Else
                Me._webToolBar.Items.Item(1).Enabled = False
            End If
        End If
        dlg.Dispose()
    End Sub

    Private Sub NewPageClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim dlg As New NewPageDialog
        If dlg.ShowDialog = DialogResult.OK Then
            ' Stores the new page as a pipe-separated string: about:blank, the title, then the
            ' selected character set, e.g. "about:blank|Notes|utf-8".
            Me._currentUrl = "about:blank" & "|" & _
                    dlg.txtTitle.Text & _
                    "|" & _
                    dlg.cbCharSet.SelectedValue.ToString

            Me.AxWebBrowser1.webBrowser.Clear()
            Me._webToolBar.Items.Item(10).Enabled = True

            SavePage(Me, Nothing)
        End If
        dlg.Dispose()
    End Sub

    Private Sub NavigateTo(ByVal address As String)
        Me.AxWebBrowser1.webBrowser.Stop()
        Me.AxWebBrowser1.NavigateTo(address)

        ' Blocks until the browser reports READYSTATE_COMPLETE, pumping messages with DoEvents so
        ' the control can load. Both branches pump; the second also puts back the wait cursor,
        ' which other handlers could reset while the pump runs.
        While Me.AxWebBrowser1.webBrowser.ReadyState <> CodeLib.Html.tagREADYSTATE.READYSTATE_COMPLETE
            If Not Me.Cursor.Equals(Cursors.WaitCursor) Then
                Application.DoEvents()
            Else
                Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor
            End If
        End While

        ' Focus moves to the browser only when tab index 3 is selected and a real page was loaded;
        ' focus errors are ignored.
        If Me.tbContent.SelectedIndex = 3 Then
            If address <> "about:blank" Then
                Try
                    Me.AxWebBrowser1.webBrowser.Focus()
                Catch ex As Exception
                End Try
            End If
        End If
    End Sub

    Private Sub DeletePage()
        ' The table name is "Web" plus ConnectionPrefix; the row is matched on the CodeID stored
        ' in the current node's Tag.
        LibraryConfig.Command = New SqlCommand("DELETE FROM [Web" & _
                    LibraryConfig.ConnectionPrefix & _
                    "] WHERE CodeID=@CodeID", LibraryConfig.Connection)
        LibraryConfig.Command.Parameters.AddWithValue("@CodeID", CInt(Me._currentNode.Tag))
        LibraryConfig.Command.ExecuteNonQuery()
        If Not (LibraryConfig.Command Is Nothing) Then
            LibraryConfig.Command.Dispose()
        End If

        ' Removes the page file and then a same-named .htm next to it. Each delete has its own
        ' Try, so a missing first file does not stop the second.
        Try
            File.Delete(_filePath)
        Catch ex As Exception
        End Try
        Try
            Dim folder As String = Path.GetDirectoryName(_filePath) & Path.DirectorySeparatorChar
            File.Delete(folder & _
                        Path.GetFileNameWithoutExtension(_filePath) & _
                        ".htm")
        Catch ex As Exception
        End Try

        ' Afterwards the browser is blank, _currentUrl is empty, the toolbar is in its no-content
        ' state and the web tab is disabled. ConfirmDeletePage and RefreshPage use the empty URL
        ' to do nothing.
        NavigateTo("about:blank")
        Me._currentUrl = ""
        SetToolBarState(False)
        Me.tpWeb.Disabled = True
    End Sub

    Private Sub ConfirmDeletePage(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me._currentUrl = "" Then Exit Sub
        Select Case MessageBox.Show("Are you sure you want to delete " & ControlChars.CrLf & _
                       Me.lblDescription.Text & " Web Page?", "Confirm File Delete", _
                       MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            ' The default button is No, so only an explicit Yes deletes.
            Case DialogResult.Yes
                DeletePage()
        End Select
    End Sub

    Private Sub RefreshPage(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me._currentUrl <> "" Then
            Me.AxWebBrowser1.webBrowser.Refresh2()
        End If
    End Sub

    Private Sub PrintPage(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The print popup opens just below the bottom-left corner of toolbar item 8.
        Dim itemRect As Rectangle = Me._webToolBar.Items.Item(8).ItemRectangle
        Dim pt As New Point(itemRect.X, itemRect.Y + itemRect.Height)
        ' Reset to -1 before the popup, so if it closes with no choice, no case matches and
        ' nothing runs.
        PrintMode = -1
        Me.PrintPopupMenu.TrackPopup(Me._webToolBar.PointToScreen(pt))
        Try
            Select Case PrintMode
                Case 0
                    ' Mode 0 prints without a dialog. Modes 1 and 2 open print preview and page
                    ' setup with prompts.
                    Me.AxWebBrowser1.webBrowser.ExecWB(CodeLib.Html.OLECMDID.OLECMDID_PRINT, CodeLib.Html.OLECMDEXECOPT.OLECMDEXECOPT_DONTPROMPTUSER, Nothing, Nothing)
                Case 1
                    Me.AxWebBrowser1.webBrowser.ExecWB(CodeLib.Html.OLECMDID.OLECMDID_PRINTPREVIEW, CodeLib.Html.OLECMDEXECOPT.OLECMDEXECOPT_PROMPTUSER, Nothing, Nothing)
                Case 2
                    Me.AxWebBrowser1.webBrowser.ExecWB(CodeLib.Html.OLECMDID.OLECMDID_PAGESETUP, CodeLib.Html.OLECMDEXECOPT.OLECMDEXECOPT_PROMPTUSER, Nothing, Nothing)
            End Select
        Catch ex As Exception
            MessageBox.Show("Error printing document - " & ex.Message, "Error!", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
