' Connects to the SQL Server library database, creating it and its `CodeTable` catalogue if
' needed, then loads the listed tables. It also exports a tree node to an XML file, imports XML
' files as child nodes, closes all open documents and resets the window to its empty state. The
' methods share several pieces of state: `LibraryConfig.Connection`, `Command` and `Reader` are
' reused across steps, `_currentItem` and `_currentNode` say where imports land, and
' `OpenItemsList` with `CurrentIndex` hold the open-item history. Each long step is wrapped in a
' `_statusReporter.ShowWait` / `Closer` pair so the wait display opens and closes around the work.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Web.HttpUtility
Imports Microsoft.Win32
Imports System.Drawing.Drawing2D
Imports System.ComponentModel
Imports Crownwood.Magic.Controls
Imports UtilityLibrary.WinControls
Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Document
Imports UtilityLibrary
Imports UtilityLibrary.Win32.CommonControls
Imports UtilityLibrary.MathFunctions
Imports UtilityLibrary.CommandBarSVR
Imports UtilityLibrary.CommandBars

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

    Private Sub SaveNodeAsXml(ByVal dialog As ExportDialog, ByVal node As TreeNode)
        Dim str As String

        ' The file name is the chosen folder, the prefix with invalid characters replaced by "_",
        ' the node's ID tag and the node text cleaned the same way. For example, folder "C:\out",
        ' prefix "Lib", tag 12 and text "Sort" give "C:\out\Lib-12-Sort.xml" when nothing matches
        ' the pattern.
        str = dialog.txtPath.Text & System.IO.Path.DirectorySeparatorChar & InvalidCharPattern.Replace(LibraryConfig.ConnectionPrefix, "_") & "-" & node.Tag.ToString & "-" _
          & InvalidCharPattern.Replace(node.Text, "_") & ".xml"

        ' Answering No leaves before the wait display is shown, so there is nothing to close.
        If File.Exists(str) Then
            Dim dr As DialogResult = MessageBox.Show(str & " already exists." & vbCrLf & " Do you want to replace it?", "Message!", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If dr = DialogResult.No Then
                Exit Sub
            End If
        End If
        ' `Closer` runs after the `Try` on both the success path and the error path, so the wait
        ' display never stays open.
        _statusReporter.ShowWait("Export - " & node.Text)
        Try
            Dim bm As XmlExporter = New XmlExporter
            ' The node's `Tag` must hold a numeric code ID; a failed conversion lands in the
            ' `Catch` and is shown as an error.
            bm.CodeID = CInt(node.Tag)
            bm._exportForm = dialog
            bm.Export(str)
            bm = Nothing
            GC.Collect()
        Catch ex As Exception
            _statusReporter.Closer()
            MessageBox.Show(Me, ex.Message.ToString, "Error")
        End Try
        _statusReporter.Closer()
    End Sub

    ''' <summary>
    ''' Each selected file becomes a new child of `_currentNode`. Redraw of the tree and list is
    ''' suspended for the whole loop. A failing file shows its error and the loop moves on to the
    ''' next file.
    ''' </summary>
    Private Sub ImportFiles(ByVal sender As Object, ByVal e As System.EventArgs)
        With OpenFileDialog1
            .Filter = "XML files (*.xml)|*.xml"
        End With
        OpenFileDialog1.Multiselect = True
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog = DialogResult.OK Then
            tvCodeItems.BeginUpdate()
            _currentItem.lvRoot.BeginUpdate()

            Dim index As Integer
            Dim newNode As TreeNode
            For index = 0 To OpenFileDialog1.FileNames.Length - 1
                _statusReporter.ShowWait("Import - " & OpenFileDialog1.FileNames(index))
                Try
                    Dim br As ItemRecord = New ItemRecord
                    ' Taking `ParentID` from the current node attaches the imported record under
                    ' the node the user is on.
                    br.ParentID = CInt(_currentNode.Tag)
                    br.Import(OpenFileDialog1.FileNames(index))
                    lblDescription.Text = br.Description
                    SelectedNode = _currentNode.Nodes.Add(br.Description)
                    newNode = SelectedNode
                    newNode.Tag = br.CodeID
                    ' Images 5 and 6 mark a leaf. The parent switches to image 2 unless the
                    ' imported record's ID is 0.
                    newNode.ImageIndex = 5
                    newNode.SelectedImageIndex = 6
                    If Not (SelectedNode.Parent Is Nothing) AndAlso CInt(SelectedNode.Tag) <> 0 Then
                        newNode.Parent.ImageIndex = 2
                        newNode.Parent.SelectedImageIndex = 2
                    End If
                    newNode = Nothing
                    ' Keys are the code ID as text; restoring the saved state looks nodes up in
                    ' `collNodeKeys` by this same key.
                    _currentItem.collNodeKeys.Add(Me.SelectedNode, CStr(br.CodeID))
                    Me.PopulateListFromNode(_currentItem, SelectedNode, True, Now.ToString())
                    br = Nothing
                    GC.Collect()
                Catch ex As Exception
                    _statusReporter.Closer()
                    Dim dr As DialogResult = MessageBox.Show(Me, ex.Message.ToString, "Error")
                End Try
            Next
            _statusReporter.Closer()
            _currentItem.lvRoot.EndUpdate()
            tvCodeItems.EndUpdate()
            ' Selects whichever node `SelectedNode` last pointed to, normally the last
            ' successfully imported one.
            tvCodeItems.SelectedNode = SelectedNode
        End If
    End Sub

    ''' <summary>
    ''' These three handlers only record the user's choice in `Mode`: 0 for move, 1 for copy, 2 for
    ''' cancel.
    ''' </summary>
    Private Sub MoveHereClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Mode = 0
    End Sub

    Private Sub CopyHereClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Mode = 1
    End Sub

    Private Sub CancelMoveCopyClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Mode = 2
    End Sub

    Private Sub CloseAllDocuments(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The bound of a `For` is evaluated once, so `CloseDocument` runs once per registry entry
        ' counted at the start, even if closing shrinks the registry.
        For i As Integer = 0 To NodeRegistry.Count - 1
            _statusReporter.ShowWait(LibraryConfig.ConnectionPrefix & " Closing...")
            CloseDocument(True, LibraryConfig.ConnectionPrefix, False)
        Next
        _statusReporter.Closer()
    End Sub

    ''' <summary>
    ''' First tries the configured connection. If that fails, it connects to master, creates
    ''' `CodeLib` when absent and switches to it. If that also fails, it reports the error, reopens
    ''' the connect dialog and stops.
    ''' </summary>
    Private Sub LoadCodeTables()
        Dim previousItem As CodeDocument = Nothing
        Dim previousTitle As String = Nothing
        Dim tableList As ArrayList
        Dim login As LoginForm
        Dim connectEx, readEx, createEx As Exception
        Dim tableName, itemName, stateDb As String
        Dim stateId As String

        _statusReporter.ShowWait("Connecting...")
        _mainToolBar.Enabled = False
        Try
            LibraryConfig.Connection = New SqlConnection(LibraryConfig.ServerName)
            LibraryConfig.Connection.Open()
        Catch
            If Not LibraryConfig.Connection Is Nothing Then
                LibraryConfig.Connection.Close()
            End If
            Try
                ' `Replace` is case-sensitive, so the switch to master happens only when the
                ' connection string contains exactly "initial catalog=CodeLib;". Otherwise the
                ' same string is retried.
                LibraryConfig.Connection = New SqlConnection(LibraryConfig.ServerName.Replace("initial catalog=CodeLib;", "initial catalog=master;"))
                LibraryConfig.Connection.Open()
                LibraryConfig.Command = New SqlCommand("SELECT * FROM master.dbo.sysdatabases WHERE name = 'CodeLib'", LibraryConfig.Connection)
                ' `ExecuteScalar` returns `Nothing` when no row matches, which means the database
                ' does not exist yet.
                If LibraryConfig.Command.ExecuteScalar() Is Nothing Then
                    LibraryConfig.Command = New SqlCommand("CREATE DATABASE CodeLib", LibraryConfig.Connection)
                    LibraryConfig.Command.ExecuteNonQuery()
                    LibraryConfig.Command.Dispose()
                End If
                LibraryConfig.Command = New SqlCommand("USE CodeLib", LibraryConfig.Connection)
                LibraryConfig.Command.ExecuteNonQuery()
            Catch connectEx
                If Not LibraryConfig.Connection Is Nothing Then
                    LibraryConfig.Connection.Close()
                End If
                Me._statusReporter.Closer()
                MessageBox.Show(Me, connectEx.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ConnectClick(Me, Nothing)
                Exit Sub
            Finally
                If Not LibraryConfig.Command Is Nothing Then
                    LibraryConfig.Command.Dispose()
                End If
            End Try
        End Try
        _statusReporter.Closer()
        login = New LoginForm
        Me.AddOwnedForm(login)
        login.Icon = Me.Icon
        login.ShowDialog()
        login.Dispose()
        ' `Counter` is read as bit flags after the login dialog closes. Bit 1 enables editing;
        ' bits 8 and 4 enable items 3 and 4 of menu 3. For example, `Counter` = 5 turns editing
        ' on, item 3 off and item 4 on.
        LibraryConfig.IsEnabled = IIf((LibraryConfig.Counter And 1) > 0, True, False)
        _menuControl.MenuCommands(3).MenuCommands(3).Enabled = IIf((LibraryConfig.Counter And 8) > 0, True, False)
        _menuControl.MenuCommands(3).MenuCommands(4).Enabled = IIf((LibraryConfig.Counter And 4) > 0, True, False)
        PictureToolBar.Items(0).Enabled = LibraryConfig.IsEnabled
        PictureToolBar.Items(1).Enabled = LibraryConfig.IsEnabled
        PictureToolBar.Items(3).Enabled = LibraryConfig.IsEnabled
        CodeToolBar.Enabled = LibraryConfig.IsEnabled
        NotesToolBar.Enabled = LibraryConfig.IsEnabled
        _webToolBar.Enabled = LibraryConfig.IsEnabled
        rtbNotes.ReadOnly = Not LibraryConfig.IsEnabled
        tacCode.Document.ReadOnly = Not LibraryConfig.IsEnabled
        FileContextMenu.MenuCommands(0).Enabled = LibraryConfig.IsEnabled
        FileContextMenu.MenuCommands(7).Enabled = LibraryConfig.IsEnabled
        PictureContextMenu.MenuCommands(0).Enabled = LibraryConfig.IsEnabled

        _statusReporter.ShowWait("Loading...")
        ' If reading the catalogue fails, the code assumes `CodeTable` is missing, creates it and
        ' queries again. If creation also fails, it re-enables the toolbar and stops.
        Dim sql As String = "SELECT TableName, bCheck FROM [CodeTable]"
        LibraryConfig.Command = New SqlCommand(sql, LibraryConfig.Connection)
        Try
            LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.Default)
        Catch readEx
            _sqlText = "CREATE TABLE [CodeTable] ([TableName] [nvarchar] (50) COLLATE Chinese_Taiwan_Stroke_CI_AS NOT NULL PRIMARY KEY ,[bCheck] [bit] NOT NULL DEFAULT 1 ,[CreateTime] [datetime] NOT NULL DEFAULT (GETDATE()) ,[LastOpenTime] [datetime] NOT NULL DEFAULT (GETDATE())) ON [PRIMARY]"
            LibraryConfig.Command = New SqlCommand(_sqlText, LibraryConfig.Connection)
            Try
                LibraryConfig.Command.ExecuteNonQuery()
                LibraryConfig.Command.Dispose()
                LibraryConfig.Command = New SqlCommand("SELECT TableName FROM [CodeTable] WHERE bCheck = 1", LibraryConfig.Connection)
                LibraryConfig.Reader = LibraryConfig.Command.ExecuteReader(CommandBehavior.Default)
            Catch createEx
                LibraryConfig.Command.Dispose()
                _mainToolBar.Enabled = True
                _statusReporter.Closer()
                MessageBox.Show(Me, createEx.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
        End Try
        tableList = New ArrayList
        ' Every listed table is registered with `DataLoader`, but only rows whose `bCheck` is true
        ' are queued for checking below.
        While LibraryConfig.Reader.Read()
            tableName = LibraryConfig.Reader("TableName").ToString()
            If CBool(LibraryConfig.Reader("bCheck")) Then
                tableList.Add(tableName)
            End If
            DataLoader.AddTable(tableName)
        End While
        LibraryConfig.Reader.Close()
        LibraryConfig.Command.Dispose()
        ' Checked rows with a blank name are deleted from the catalogue. The others are checked,
        ' and also backed up when the registry setting `BackupDB` is true.
        For Each itemName In tableList
            If itemName.Trim() = "" Then
                LibraryConfig.Command = New SqlCommand("DELETE FROM [CodeTable] WHERE TableName = @TableName", LibraryConfig.Connection)
                LibraryConfig.Command.Parameters.Add("@TableName", SqlDbType.NVarChar, 50).Value = itemName
                LibraryConfig.Command.ExecuteNonQuery()
                LibraryConfig.Command.Dispose()
            Else
                CheckTable(itemName, False)
                If CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "BackupDB", "False")) Then
                    BackupTable(itemName, False)
                End If
            End If
        Next
        tableList = Nothing

        ' With `SaveState` on, the last document and node are reselected from the registry values.
        ' The defaults "0" and "" mean nothing was saved, so only the root is expanded.
        If CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "SaveState", "False")) Then
            stateId = GetSetting(LibraryConfig.Passphrase, "Settings", "StateID_SQL", "0").ToString()
            stateDb = GetSetting(LibraryConfig.Passphrase, "Settings", "StateDB_SQL", "").ToString()
            If stateId = "0" AndAlso stateDb = "" Then
                tvCodeItems.Nodes(0).Expand()
            Else
                Try
                    previousItem = _currentItem
                    previousTitle = LibraryConfig.ConnectionPrefix
                    _currentItem = CType(NodeRegistry(stateDb), CodeDocument)
                    LibraryConfig.ConnectionPrefix = _currentItem.Title
                    tvCodeItems.SelectedNode = CType(_currentItem.collNodeKeys(stateId), TreeNode)
                Catch ex As Exception
                    _currentItem = previousItem
                    LibraryConfig.ConnectionPrefix = previousTitle
                    tvCodeItems.Nodes(0).Expand()
                End Try
            End If
            previousItem = Nothing
        Else
            tvCodeItems.Nodes(0).Expand()
            If Not _currentItem Is Nothing Then
                OpenItemsList.Add(_currentItem.Title & "|" & _currentNode.Tag.ToString())
            End If
            CurrentIndex += 1
            IsDirty = False
        End If
        _mainToolBar.Enabled = True
        _statusReporter.Closer()
        If Not _currentItem Is Nothing Then
            Me._currentItem.lvRoot.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Setting `CurrentIndex` to -1 makes the next increment point at index 0, the first history
    ''' entry.
    ''' </summary>
    Private Sub ClearOpenItems()

        If OpenItemsList.Count > 0 Then
            OpenItemsList.Clear()
            OpenItemsList.TrimToSize()
        End If

        CurrentIndex = -1

    End Sub

    ''' <summary>
    ''' Leaves one root node with image 14 and empties the lists and picture. Menu and toolbar
    ''' entries are disabled by position, so these indices must follow the item order.
    ''' </summary>
    Private Sub ResetUI()
        With tvCodeItems.Nodes
            .Clear()

            .AddRange(New TreeNode() {New TreeNode("Code Library (" & LibraryConfig.DefaultSetting & ")", 14, 14) _
                                 })

        End With
        ClearOpenItems()
        If Not _currentItem Is Nothing AndAlso Not _currentItem.lvRoot Is Nothing Then
            _currentItem.lvRoot.Items.Clear()
            _currentItem.lvRoot.Invalidate()
        End If
        lvSearch.Items.Clear()
        lvSearch.Invalidate()
        lvBookmarks.Items.Clear()
        lvBookmarks.Invalidate()
        PictureList.Items.Clear()
        PictureList.Invalidate()
        With PictureBox1
            .Image = Nothing
        End With
        With _menuControl.MenuCommands(0)
            .MenuCommands(1).Enabled = False
            .MenuCommands(4).Enabled = False
            .MenuCommands(5).Enabled = False
        End With

        With _mainToolBar
            .Items(1).Enabled = False
            .Items(2).Enabled = False
            .Items(5).Enabled = False
            .Items(6).Enabled = False
            .Items(13).Enabled = False
            .Items(12).Enabled = False
            .Items(18).Enabled = False
        End With

        tcbSearch.Enabled = False
        tbContent.Enabled = False
        panelRight.Enabled = False
        ' Clearing the prefix marks that no library document is active before the view refreshes.
        LibraryConfig.ConnectionPrefix = ""
        RefreshView()
    End Sub
End Class
