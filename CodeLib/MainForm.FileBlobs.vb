' Moves file contents between disk and SQL Server image columns, and keeps the form's list views
' in step with the data. SaveFileRecord sends a whole file as one @FILE parameter, while
' UploadFileChunks runs a statement that returns a row identity and a 16-byte text pointer, then
' appends the file through repeated UPDATETEXT calls. ExtractSelectedFiles walks the selected list
' items, asks before overwriting, copies items that are local paths and passes database items to
' DownloadFileBlob, which reads TEXTPTR and DATALENGTH and then pulls READTEXT chunks. Both upload
' methods build their commands in the shared LibraryConfig.Command on the connection they are
' given. Downloads run on LibraryConfig.Connection. The remaining helpers add or remove rows in
' lvRoot, lvDependencies, lvFile and lvSearch, and match rows through their Tag values.
Imports System.IO
Imports System.Text

Imports System.Drawing.Imaging
Imports System.Data.SqlClient

Imports UtilityLibrary

Imports UtilityLibrary.WinControls

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView


    Public Function SaveFileRecord(ByVal sStatement As String, ByVal sFile As String, ByRef oConn As SqlConnection, Optional ByVal sText As String = "") As Integer

        ' Read the file from the file system.
        Cursor.Current = Cursors.WaitCursor
        Dim fileData As Byte()
        Dim retval As Object
        LibraryConfig.Command = New SqlCommand(sStatement, oConn)
        Try
            ' Stream the file to the server.
            Dim oFileStream As New FileStream(sFile, FileMode.Open, FileAccess.Read)
            Try
                ' The ReDim bound is Length - 1, so the array holds exactly the file length: a
                ' 10-byte file gives indexes 0 to 9. CInt throws for files over Integer.MaxValue
                ' bytes, and the outer Catch turns that into -1.
                ReDim fileData(CInt(oFileStream.Length) - 1)
                oFileStream.Read(fileData, 0, fileData.Length)
            Finally
                oFileStream.Close()
            End Try
            ' The parameter size is set to the exact byte count, so the whole file goes to the
            ' server in a single parameter.
            LibraryConfig.Command.Parameters.Add("@FILE", SqlDbType.Image, fileData.Length).Value = fileData

            ' An empty sText adds no @TextBody parameter at all, so a statement that references
            ' @TextBody would fail in that case.
            Select Case sText
                Case ""
                Case Else
                    LibraryConfig.Command.Parameters.Add("@TextBody", SqlDbType.NText, sText.Length).Value = sText
            End Select

            LibraryConfig.Command.ExecuteNonQuery()
            LibraryConfig.Command.Dispose()

            ' @@IDENTITY runs as a separate batch on the same connection, and it returns the last
            ' identity generated in this session, including one generated by a trigger.
            sStatement = "SELECT @@IDENTITY"
            LibraryConfig.Command = New SqlCommand(sStatement, oConn)
            retval = LibraryConfig.Command.ExecuteScalar()
            ' DBNull comes back when the session has not generated any identity.
            If retval Is DBNull.Value Then
                retval = -1
            End If
        Catch ex As Exception
            ' File errors and SQL errors both end here. The message box is shown on the UI thread,
            ' and the caller receives -1.
            retval = -1
            MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' LibraryConfig.Command holds whichever command was created last, and that command is
        ' disposed here.
        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If
        ' @@IDENTITY returns a numeric value, which CInt narrows to Integer.
        SaveFileRecord = CInt(retval)
        GC.Collect()
        Cursor.Current = Cursors.Default
    End Function

    Public Function UploadFileChunks(ByVal sStatement As String, ByVal sFile As String, ByRef oConn As SqlConnection) As Integer

        Cursor.Current = Cursors.WaitCursor

        Dim BufferSize As Integer
        Dim iPos As Integer
        Dim oFileStream As FileStream
        Dim reader As BinaryReader
        Dim fileByte As Byte()
        Dim iRetVal As Object
        Dim myPtr As Byte()
        Dim oIdentity As SqlParameter
        Dim oPointer As SqlParameter
        Dim oOffset As SqlParameter
        Dim oBytes As SqlParameter

        LibraryConfig.Command = New SqlCommand(sStatement, oConn)

        Try
            With LibraryConfig.Command.Parameters
                'identity of the row containing the text
                oIdentity = .Add("@Identity", SqlDbType.Int)
                oIdentity.Direction = ParameterDirection.Output
            End With
            'binary text pointer
            oPointer = LibraryConfig.Command.Parameters.Add("@Pointer", SqlDbType.Binary, 16)
            oPointer.Direction = ParameterDirection.Output

            ' This first execution only fills the two output parameters. The file data is sent
            ' afterwards.
            LibraryConfig.Command.ExecuteNonQuery()
            ' Output values stay readable after Dispose because oIdentity and oPointer are kept in
            ' local variables.
            LibraryConfig.Command.Dispose()

            'store the value of the @Identity parameter into the retval
            iRetVal = CInt(oIdentity.Value)
            'get the binary pointer back
            myPtr = CType(oPointer.Value, Byte())

            ' Doubling "]" keeps the prefix inside the bracketed table name. A NULL delete
            ' length replaces everything from @Offset on, so the first chunk overwrites the
            ' 0x0 placeholder and later chunks append.
            sStatement = "UPDATETEXT [Files" & Replace(LibraryConfig.ConnectionPrefix, "]", "]]") & "].[File] @Pointer @Offset NULL @Bytes"

            'create the command
            LibraryConfig.Command = New SqlCommand(sStatement, oConn)
            ' The UPDATETEXT command needs its own @Pointer parameter, loaded with the pointer
            ' returned above.
            With LibraryConfig.Command.Parameters
                oPointer = .Add("@Pointer", SqlDbType.Binary, 16)
                oPointer.Value = myPtr
            End With

            ' With a 1,000,000-byte buffer, a 2,500,000-byte file is sent as 1,000,000, 1,000,000
            ' and 500,000 bytes at offsets 0, 1,000,000 and 2,000,000.
            BufferSize = 1000000   '1 MB
            oBytes = LibraryConfig.Command.Parameters.Add("@Bytes", SqlDbType.Image, BufferSize)
            oOffset = LibraryConfig.Command.Parameters.Add("@Offset", SqlDbType.Int)
            With oOffset
                .Value = 0
            End With

            oFileStream = New FileStream(sFile, FileMode.Open, FileAccess.Read)
            reader = New BinaryReader(oFileStream)

            'read the first buffer
            fileByte = reader.ReadBytes(BufferSize)
            iPos = 0

            'transfer the file in 1 MB chunks
            While fileByte.Length > 0 'not done transferring the file
                ' Every pass reuses the same command and parameter objects, and only @Bytes and
                ' @Offset change between passes.
                oBytes.Value = fileByte   'assign the current value

                LibraryConfig.Command.ExecuteNonQuery() 'execute the UPDATETEXT
                LibraryConfig.Command.Dispose()

                ' The offset grows by BufferSize rather than by the bytes read. ReadBytes returns
                ' a short array only at the end of the stream, so the short chunk is always the
                ' last one.
                iPos = iPos + BufferSize    'update the position
                oOffset.Value = iPos
                ' The loop ends when ReadBytes returns an empty array. An empty file never enters
                ' the loop and sends no data.
                fileByte = reader.ReadBytes(BufferSize)
            End While
            reader.Close()
            oFileStream.Close()

            If iRetVal Is DBNull.Value Then
                iRetVal = -1
            End If

        Catch ex As Exception
            iRetVal = -1
            MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The Finally block runs on both paths. On success the reader and stream are already
            ' closed, and closing them again has no further effect.
            If Not reader Is Nothing Then
                reader.Close()
            End If
            If Not oFileStream Is Nothing Then
                oFileStream.Close()
            End If
        End Try

        If Not LibraryConfig.Command Is Nothing Then
            LibraryConfig.Command.Dispose()
        End If
        UploadFileChunks = CInt(iRetVal)
        GC.Collect()
        Cursor.Current = Cursors.Default

    End Function

    ''' <summary>
    ''' Writes each selected lvList item into sFolder. Text with a volume separator after position 0
    ''' (for example "C:\a.txt", where ':' sits at index 1) is treated as a disk path and copied.
    ''' Any other text is a file name whose Tag is a row ID in table sCase, which defaults to
    ''' "Files" plus ConnectionPrefix, and that row is downloaded. The result lists the download
    ''' results only; copied files are not included.
    ''' </summary>
    Private Function ExtractSelectedFiles(ByVal sFolder As String, ByRef lvList As ListViewEx, Optional ByVal sCase As String = "") As ArrayList
        Dim sFileName As String

        If sCase = "" Then
            sCase = "Files" & LibraryConfig.ConnectionPrefix
        End If

        Dim oFiles As ArrayList
        Dim oFile As FileInfo
        Dim fileDfm As DialogResult
        Dim iCount As Integer
        Dim iByteCount As Integer

        oFiles = New ArrayList
        ' VB evaluates a For bound only once, so iCount is tracked by hand and checked at the top
        ' of each pass after deletions lower it.
        iCount = lvList.SelectedItems.Count - 1
        For i As Integer = 0 To iCount
            If i > iCount Then
                Exit For
            End If
            ' The default is Yes, so a target that does not exist yet is written without asking.
            fileDfm = DialogResult.Yes

            If lvList.SelectedItems(i).Text.LastIndexOf(Path.VolumeSeparatorChar) > 0 Then
                oFile = New FileInfo(lvList.SelectedItems(i).Text)
                If Not oFile.Exists Then
                    fileDfm = MessageBox.Show(lvList.SelectedItems(i).Text & " is missing." & vbCrLf & " Do you want to remove it from the file list?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If fileDfm = DialogResult.Yes Then
                        ' i and iCount drop together, so the next pass revisits index i and the
                        ' end of the loop moves down by one.
                        DeleteFileRecord(i)
                        i = i - 1
                        iCount = iCount - 1
                    End If
                    ' This forces No, so a missing source file is never copied, whichever answer
                    ' the user gave.
                    fileDfm = DialogResult.No
                Else
                    ' sFileName is assigned only on this branch, and File.Copy below uses it.
                    sFileName = sFolder & Path.DirectorySeparatorChar & Path.GetFileName(lvList.SelectedItems(i).Text)
                    oFile = New FileInfo(sFileName)
                    If oFile.Exists Then
                        fileDfm = MessageBox.Show(sFileName & " already exists." & vbCrLf & " Do you want to replace it?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    End If
                End If
            Else
                oFile = New FileInfo(sFolder & Path.DirectorySeparatorChar & lvList.SelectedItems(i).Text)
                If oFile.Exists Then
                    fileDfm = MessageBox.Show(lvList.SelectedItems(i).Text & " already exists." & vbCrLf & " Do you want to replace it?", "Question!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                End If
            End If

            If fileDfm = DialogResult.Yes Then
                Cursor.Current = Cursors.WaitCursor
                If lvList.SelectedItems(i).Text.LastIndexOf(Path.VolumeSeparatorChar) > 0 Then
                    Try
                        ' Overwrite is True because the user has already agreed to replace any
                        ' existing file.
                        File.Copy(lvList.SelectedItems(i).Text, sFileName, True)
                    Catch ex As Exception
                        MessageBox.Show(ex.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End Try
                Else
                    iByteCount = 0 'Reset byte count
                    ' The shared LibraryConfig.Reader is closed first because DownloadFileBlob
                    ' runs new commands on LibraryConfig.Connection.
                    If Not LibraryConfig.Reader Is Nothing Then
                        LibraryConfig.Reader.Close()
                    End If

                    ' The item's Tag carries the row ID. Its text becomes the file name inside
                    ' sFolder.
                    oFiles.Add(DownloadFileBlob(sFolder & Path.DirectorySeparatorChar & lvList.SelectedItems(i).Text, CInt(lvList.SelectedItems(i).Tag), sCase))
                End If
                Cursor.Current = Cursors.Default
            End If
        Next

        GC.Collect()
        Return oFiles

    End Function

    'Copy the file from the server to the filesystem
    Private Function DownloadFileBlob(ByVal sFileName As String, ByVal iIden As Integer, ByVal sCase As String) As String
        ' The result is sFileName once the file has been written, or "" when the pointer comes
        ' back NULL. That happens when FILE is NULL or when no row has the ID.
        Dim fileContent() As Byte
        Dim BufferSize As Integer
        Dim fileDb As SqlCommand
        Dim fileStatement As SqlCommand
        Dim fileReader As SqlDataReader
        Dim oStream As FileStream
        Dim oLength As SqlParameter
        Dim iByteCount As Integer
        Dim oOffset As SqlParameter
        Dim iColumn As Integer = 0
        Dim oPointer As SqlParameter
        Dim oReadPointer As SqlParameter
        Dim oSize As SqlParameter

        BufferSize = 1000000        '1 MB

        ' Doubling "]" keeps sCase inside the brackets. A single round trip returns both the text
        ' pointer and the byte length.
        fileDb = New SqlCommand("SELECT @Pointer=TEXTPTR([FILE]), @Length=DataLength([FILE]) FROM [" & Replace(sCase, "]", "]]") & "] WHERE ID=@ID", LibraryConfig.Connection)
        fileDb.Parameters.Add("@ID", SqlDbType.Int).Value = iIden
        With fileDb.Parameters
            ' The 100-byte VarBinary leaves room for the 16-byte text pointer.
            oPointer = .Add("@Pointer", SqlDbType.VarBinary, 100)
            oPointer.Direction = ParameterDirection.Output
        End With
        oLength = fileDb.Parameters.Add("@Length", SqlDbType.Int)
        oLength.Direction = ParameterDirection.Output
        fileDb.ExecuteNonQuery()
        fileDb.Dispose()

        If oPointer.Value Is DBNull.Value Then
            DownloadFileBlob = ""
        Else
            ' READTEXT returns one value with @Size bytes, starting at @Offset, from the column
            ' that @Pointer addresses.
            fileStatement = New SqlCommand("READTEXT [" & Replace(sCase, "]", "]]") & "].[FILE] @Pointer @Offset @Size HOLDLOCK", LibraryConfig.Connection)

            oReadPointer = fileStatement.Parameters.Add("@Pointer", SqlDbType.Binary, 16)
            oOffset = fileStatement.Parameters.Add("@Offset", SqlDbType.Int)
            oSize = fileStatement.Parameters.Add("@Size", SqlDbType.Int)

            oStream = New FileStream(sFileName, FileMode.Create, FileAccess.Write)
            iByteCount = 0
            oOffset.Value = iByteCount
            ' A single 1 MB buffer is reused for every chunk.
            fileContent = New Byte(BufferSize - 1) {}

            Try
            Do
                oReadPointer.Value = oPointer.Value
                ' A chunk is the full buffer unless it would reach the end of the data. A
                ' 2,500,000-byte value is read as 1,000,000, 1,000,000 and 500,000 bytes, and
                ' exactly 1,000,000 bytes takes a single pass.
                If iByteCount + BufferSize < CInt(oLength.Value) Then
                    oSize.Value = BufferSize
                Else
                    oSize.Value = CInt(oLength.Value) - iByteCount
                End If

                fileReader = fileStatement.ExecuteReader(CommandBehavior.SingleResult)
                fileReader.Read()
                ' Each result holds only the current chunk, so the copy starts at field offset 0
                ' every time.
                fileReader.GetBytes(iColumn, 0, fileContent, 0, CInt(oSize.Value))
                fileReader.Close()
                oStream.Write(fileContent, 0, CInt(oSize.Value))

                iByteCount = iByteCount + CInt(oSize.Value)
                ' The next READTEXT starts where this chunk ended. The loop stops once the bytes
                ' read reach the length reported by DataLength.
                oOffset.Value = iByteCount
            Loop While iByteCount < CInt(oLength.Value)
            Finally
                If Not fileReader Is Nothing AndAlso Not fileReader.IsClosed Then
                    fileReader.Close()
                End If
                oStream.Close()
            End Try

            DownloadFileBlob = sFileName
        End If

    End Function

    ''' <summary>
    ''' Hides the cursor, runs pending messages, parks the cursor at (-1,-1) for 300 ms, then puts
    ''' it back and shows it again. Hide and Show are paired, so the display count ends where it
    ''' started. Sleep blocks the UI thread for the whole pause.
    ''' </summary>
    Private Sub NudgeCursor()
        Dim _pointMouse As Point = Cursor.Position
        Dim _pointMove As New Point(-1, -1)

        Cursor.Hide()
        Application.DoEvents()

        Cursor.Position = _pointMove
        System.Threading.Thread.Sleep(300)

        Cursor.Position = _pointMouse
        Cursor.Show()
    End Sub


    ''' <summary>
    ''' Adds a row to oRoot.lvRoot for a tree node. The node's Tag is copied, which lets
    ''' RemoveNodeItems find the row later. When bEdit is False the row is RoyalBlue with image 2,
    ''' and otherwise it uses image 5. oNode.Parent must exist, because its text fills the second
    ''' column.
    ''' </summary>
    Private Sub PopulateListFromNode(ByVal oRoot As CodeDocument, ByVal oNode As System.Windows.Forms.TreeNode, _
                ByVal bEdit As Boolean, ByVal sLevel As String)

        Dim lst As System.Windows.Forms.ListViewItem

        lst = oRoot.lvRoot.Items.Add(oNode.Text)

        With lst
            .Tag = oNode.Tag

            If bEdit = False Then
                .ForeColor = Color.RoyalBlue
                .ImageIndex = 2
            Else
                .ImageIndex = 5
            End If
            .SubItems.Add(oNode.Parent.Text)
            .SubItems.Add(sLevel)

        End With

    End Sub

    Private Sub AddListItem(ByVal lvRoot As ListViewEx, ByVal sText As String, _
    ByVal sFileType As String, ByVal sFilePath As String, ByVal iID As Integer, ByVal bEdit As Boolean)

        ' BeginUpdate and EndUpdate hold off repainting until the row is complete. Tag stores iID.
        lvRoot.BeginUpdate()

        Dim lst As System.Windows.Forms.ListViewItem

        lst = lvRoot.Items.Add(sText)
        With lst
            .Tag = iID

            If bEdit = False Then
                .ForeColor = Color.RoyalBlue
                .ImageIndex = 2
            Else
                .ImageIndex = 5
            End If
            .SubItems.Add(sFileType)
            .SubItems.Add(sFilePath)
        End With


        lvRoot.EndUpdate()


    End Sub

    'This will add a line to the dependency list
    Private Sub AddDependencyItem(ByVal sText As String, ByVal iID As Integer)


        Dim lst As System.Windows.Forms.ListViewItem

        ' The ID goes into Tag so that RemoveDependencyItem can find this row.
        lst = lvDependencies.Items.Add(sText)
        With lst
            .Tag = iID
        End With
    End Sub

    'This will remove the item that corresponds to the ID from the
    'Dependency box
    Private Sub RemoveDependencyItem(ByVal iID As Integer)
        ' iCount always equals i. The loop exits right after a removal, so it never reads the
        ' shifted indexes, and only the first row with a matching ID is removed.
        Dim iCount As Integer = 0
        For i As Integer = 0 To lvDependencies.Items.Count - 1
            If CInt(lvDependencies.Items(iCount).Tag) = iID Then
                lvDependencies.Items(iCount).Remove()
                Exit For
            Else
                iCount += 1
            End If
        Next
    End Sub

    Private Sub AddFileItem(ByVal sText As String, ByVal iID As Integer, ByVal sType As String, ByVal sBackup As String, ByVal iFileSize As Integer)


        ' _pendingItem keeps a reference to the row added most recently.
        _pendingItem = Me.lvFile.Items.Add(sText)

        With Me._pendingItem
            .SubItems.Add(sType)
            .SubItems.Add(sBackup)
            ' The size is formatted with group separators and no decimals, so 1234567 becomes
            ' "1,234,567" under a culture that uses commas. A size of zero or less leaves the
            ' column blank and sets image 17.
            If iFileSize > 0 Then
                .SubItems.Add(FormatNumber(iFileSize, 0).ToString)
            Else
                .SubItems.Add("")
                .ImageIndex = 17
            End If
            .Tag = iID
        End With

    End Sub

    Private Sub RemoveFileItem(ByVal sText As String, ByVal iID As Integer)

        ' A row is removed only when both its text and its Tag match, and only the first such row
        ' is removed.
        Dim iCount As Integer = 0

        For i As Integer = 0 To Me.lvFile.Items.Count - 1

            If Me.lvFile.Items.Item(i).Text = sText Then
                If CInt(Me.lvFile.Items.Item(iCount).Tag) = iID Then
                    Me.lvFile.Items.Item(iCount).Remove()
                    Exit For
                End If
            End If
            iCount += 1
        Next

    End Sub

    'This will remove the list item that belongs to the node
    Private Sub RemoveNodeItems(ByVal oHome As CodeDocument, ByVal oNode As System.Windows.Forms.TreeNode)

        oHome.lvRoot.BeginUpdate()
        Dim i As Integer = 0

        For i = 0 To oHome.lvRoot.Items.Count - 1
            ' Tags are compared as strings, so every row needs a non-Nothing Tag. The first match
            ' is removed and the loop exits.
            If oHome.lvRoot.Items(i).Tag.ToString = oNode.Tag.ToString Then
                oHome.lvRoot.Items(i).Remove()
                Exit For
            End If
        Next
        oHome.lvRoot.EndUpdate()
    End Sub

    'This will remove the search item that has the same item and type as the tree node
    Private Sub SyncSearchItems(ByVal oNode As System.Windows.Forms.TreeNode, ByVal oNodeType As String)
        Dim i As Integer
        ' A row must match the node's Tag and also have oNodeType in its second column. Only the
        ' first such row is removed.
        For i = 0 To lvSearch.Items.Count - 1
            If Me.lvSearch.Items.Item(i).Tag.ToString = oNode.Tag.ToString Then
                If lvSearch.Items.Item(i).SubItems.Item(1).Text = oNodeType Then
                    lvSearch.BeginUpdate()
                    Me.lvSearch.Items.Item(i).Remove()
                    Me.lvSearch.EndUpdate()
                    Exit For
                End If
            End If
        Next

    End Sub
End Class
