' Runs the main form's startup and shutdown. On Load it reads the XML configuration and builds a
' SQL Server connection string from the first selected connection profile, or asks for one in a
' dialog. It then prepares the view, language, tab, window layout and code tables. On closing it
' saves layout, tab and selection state and any pending notes or code, stamps the user's access
' row in CodeUsers, and empties temporary folders. Settings go through GetSetting/SaveSetting
' under LibraryConfig.Passphrase, "Settings". Shared helpers format byte sizes, fetch resources,
' configure toolbar items and editors, and lock window redraw through Win32.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Document
Imports CodeLib.Win32

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements ICodeLibraryView

#Region "Controls"
#End Region

#Region "initialisation"
    ''' <summary>
    ''' Restores geometry, splitter states, panel heights and the dock layout only when the
    ''' SaveLayout setting is true or force is passed; otherwise the window is just maximized.
    ''' </summary>
    Private Sub LoadLayout(Optional ByVal force As Boolean = False)
        Dim saveLayout As Boolean = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "SaveLayout", "False"))
        If saveLayout Or force Then
            ' The window is put back to Normal first so that the saved Location and Size apply to
            ' a restored window.
            WindowState = FormWindowState.Normal
            Dim pointX As Integer = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "PointX", "0"))
            Dim pointY As Integer = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "PointY", "0"))
            ' Saved coordinates are clamped to -4 so the window cannot start far off the left or
            ' top edge; for example, a stored PointX of -300 becomes -4.
            If pointX < -4 Then pointX = -4
            If pointY < -4 Then pointY = -4
            Location = New Point(pointX, pointY)
            Size = New Size(CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "SizeW", "800")), CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "SizeH", "600")))

            ' A stored collapsed flag of True hides the splitter's target control; with no stored
            ' value it stays visible.
            SplitterPic.ControlToHide.Visible = Not CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "SplitterPic_IsCollapsed", "False"))
            SplitterPicList.ControlToHide.Visible = Not CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "SplitterPicList_IsCollapsed", "False"))

            ' Each default is the control's current height, so a missing key leaves that panel as
            ' it is.
            panelPic.Height = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "panelPicHeight", panelPic.Height.ToString))
            panelPicList.Height = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "panelPicListHeight", panelPicList.Height.ToString))
            lvFile.Height = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "lvFileHeight", lvFile.Height.ToString))

            ' The docking layout file is optional, and any load error is swallowed so the default
            ' docking arrangement remains.
            If File.Exists(Application.StartupPath & "\CodeLib_layout.xml") Then
                Try
                    DockManager.LoadConfigFromFile(Application.StartupPath & "\CodeLib_layout.xml")
                Catch ex As Exception
                End Try
            End If
        Else
            WindowState = FormWindowState.Maximized
        End If
        Refresh()
    End Sub

    Private Sub Startup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LibraryConfig.ConfigDocument.Load(LibraryConfig.ConfigPath)
        Dim configDoc As XmlDocument = LibraryConfig.ConfigDocument
        LibraryConfig.ConfigNode = configDoc.DocumentElement
        ' Only profiles marked selected='1' are taken, and every later step reads just the first
        ' match.
        LibraryConfig.ConfigNodes = LibraryConfig.ConfigNode.SelectNodes("/CodeLib/ConnectionProfileList/item[@selected='1']")

        ' With no selected profile the profiles dialog must supply the connection string; Cancel
        ' removes the tray icon and ends the process before anything else is loaded.
        If LibraryConfig.ConfigNodes.Count <= 0 Then
            _statusReporter.Closer()
            Dim frmProfiles As New ConnectionProfilesForm
            If frmProfiles.ShowDialog() = DialogResult.Cancel Then
                niSysTray.Dispose()
                Application.Exit()
                End
            Else
                LibraryConfig.ServerName = frmProfiles.connString
            End If
            frmProfiles.Dispose()
        ElseIf LibraryConfig.ConfigNodes.Count > 0 Then
            ' Builds the string piece by piece, e.g. ServerName "srv" with UseTrusted "True" gives
            ' "initial catalog=CodeLib;Connect Timeout=20;data source=srv;integrated
            ' security=SSPI;persist security info=False;". Otherwise it gets user id and the
            ' password decrypted with AppLabel.
            LibraryConfig.ServerName = "initial catalog=CodeLib;Connect Timeout=20;"
            LibraryConfig.ServerName = LibraryConfig.ServerName & "data source=" & LibraryConfig.ConfigNodes(0)("ServerName").InnerText & ";"
            If CBool(LibraryConfig.ConfigNodes(0)("UseTrusted").InnerText) Then
                LibraryConfig.ServerName &= "integrated security=SSPI;persist security info=False;"
            Else
                LibraryConfig.ServerName = LibraryConfig.ServerName & "user id=" & LibraryConfig.ConfigNodes(0)("UserName").InnerText & ";"
                LibraryConfig.ServerName = LibraryConfig.ServerName & "password=" & LibraryConfig.DecryptString(LibraryConfig.ConfigNodes(0)("Password").InnerText, LibraryConfig.AppLabel) & ";"
            End If

            Dim myNodeList As XmlNodeList = LibraryConfig.ConfigNodes
            Dim cG As Integer = 0
            ' The profile's name attribute becomes DefaultSetting.
            LibraryConfig.DefaultSetting = myNodeList(cG).Attributes("name").InnerText
        End If

        _statusReporter.ShowWait("Loading...")
        InitializeMainView()
        ' The language file is looked up under "lang\" and defaults to english.xml, and it must be
        ' set before ApplyLanguage reads it.
        LibraryConfig.Store.fileName = "lang\" & GetSetting(LibraryConfig.Passphrase, "Settings", "Language", "english.xml")
        LibraryConfig.Store.ApplyLanguage(Me)
        RestoreSelectedTab("")
        ResetUI()
        ' Desktop redraw is locked only while LoadLayout moves and resizes the window, and the
        ' following SetRedraw(False) must always follow or the screen stays frozen.
        SetRedraw(True)
        LoadLayout(False)
        SetRedraw(False)
        LoadCodeTables()
        RemoveClientEdge(tvCodeItems)
    End Sub

    ''' <summary>
    ''' Writes the current time in invariant "yyyy/MM/dd HH:mm:ss" form and Logged = 0 to the
    ''' CodeUsers row whose Username equals LibraryConfig.LastError. Errors are ignored, the command
    ''' is always disposed, and the shared connection is closed afterwards. Any database work must
    ''' therefore come before this call.
    ''' </summary>
    Private Sub UpdateUserAccess()
        Try
            Dim sql As String = "UPDATE [CodeUsers] SET [Accessed] = @Accessed, [Logged] = 0 WHERE [Username] = @Username"
            LibraryConfig.Command = New SqlCommand(sql, LibraryConfig.Connection)
            LibraryConfig.Command.Parameters.AddWithValue("@Accessed", Now.ToString("yyyy/MM/dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture))
            LibraryConfig.Command.Parameters.AddWithValue("@Username", LibraryConfig.LastError)
            LibraryConfig.Command.ExecuteNonQuery()
        Catch ex As Exception
        Finally
            If LibraryConfig.Command IsNot Nothing Then
                LibraryConfig.Command.Dispose()
            End If
        End Try
        If LibraryConfig.Connection IsNot Nothing Then
            LibraryConfig.Connection.Close()
        End If
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        AxWebBrowser1.webBrowser.Stop()
        SaveWindowLayout(False)
        WindowState = FormWindowState.Minimized
        _statusReporter.ShowWait("Logging off...")

        ' The selected tab is remembered only for indexes 0 to 4.
        If tbContent.SelectedIndex < 5 Then
            SaveSetting(LibraryConfig.Passphrase, "Settings", "TabPage", tbContent.SelectedIndex.ToString())
        End If

        ' When SaveState is on, the selected node's Tag and the second segment of its path are
        ' stored. For example, FullPath "Root\Sales\Item" stores "Sales". With no selection or no
        ' Tag, "0" and an empty value are stored.
        If CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "SaveState", "False")) Then
            If tvCodeItems.SelectedNode Is Nothing OrElse tvCodeItems.SelectedNode.Tag Is Nothing Then
                SaveSetting(LibraryConfig.Passphrase, "Settings", "StateID_SQL", "0")
                SaveSetting(LibraryConfig.Passphrase, "Settings", "StateDB_SQL", "")
            Else
                SaveSetting(LibraryConfig.Passphrase, "Settings", "StateID_SQL", tvCodeItems.SelectedNode.Tag.ToString())
                SaveSetting(LibraryConfig.Passphrase, "Settings", "StateDB_SQL", Split(tvCodeItems.SelectedNode.FullPath, "\", -1, CompareMethod.Binary)(1))
            End If
        End If

        ' Unsaved notes and code are written while the connection is still open, before
        ' UpdateUserAccess closes it.
        If rtbNotes.Modified Then
            SaveNotes(rtbNotes, Nothing)
        End If
        If _codeModified Then
            SaveCodeToDatabase(tacCode, Nothing)
        End If

        UpdateUserAccess()

        'delete contents of zip folder and web
        Try
            ' Both temporary folders are prepared for reuse, and a failure here does not stop
            ' shutdown.
            PrepareTempDirectory("ZipTemp")
            PrepareTempDirectory("CodeWeb")
        Catch ex As Exception
        End Try

        _statusReporter.Closer()
        _statusReporter.Close()
    End Sub

    Private Sub OnExitClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The tray icon goes first: at End, Mono's finalizer of a shown icon fails or never ends.
        niSysTray.Dispose()
        End
    End Sub

    ''' <summary>
    ''' Reads every editor option from the settings with its own default, then calls OptionsChanged
    ''' so the control applies them. Being Shared, it can configure any TextEditorControl.
    ''' </summary>
    Friend Shared Sub ApplyEditorSettings(ByVal delegater As TextEditorControl)
        Dim properties As ITextEditorProperties = delegater.TextEditorProperties

        With properties
            .AllowCaretBeyondEOL = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "AllowCaretBeyondEOL", "True"))
            .AutoInsertCurlyBracket = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "AutoInsertCurlyBracket", "True"))
            .ConvertTabsToSpaces = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "ConvertTabsToSpaces", "False"))
            .EnableFolding = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "Folding", "True"))
            ' The font is stored as FontConverter's string form and defaults to Courier New 10.
            .Font = FontConverter.StringToFont(GetSetting(LibraryConfig.Passphrase, "Settings", "TextFont", "[Font: Name=Courier New, Size=10, Units=3, GdiCharSet=1, GdiVerticalFont=False]"))
            .HideMouseCursor = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "HideMouseCursor", "True"))
            .ShowHorizontalRuler = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "HorizontalRuler", "False"))
            .ShowInvalidLines = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "InvalidLine", "False"))
            .ShowLineNumbers = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "LineNumber", "True"))
            .ShowEOLMarker = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "EOL", "False"))
            .ShowMatchingBracket = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "ShowMatchingBracket", "False"))
            .ShowSpaces = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "Space", "False"))
            .ShowTabs = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "Tab", "False"))
            .ShowVerticalRuler = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "ColumnRuler", "False"))
            .TabIndent = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "TabIndent", "4"))
            .UseAntiAliasedFont = CBool(GetSetting(LibraryConfig.Passphrase, "Settings", "AntiAlias", "False"))
            .VerticalRulerRow = CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "ColumnRulerRow", "80"))
        End With

        delegater.OptionsChanged()
    End Sub
#End Region

#Region "Load and Save data files"
    ''' <summary>
    ''' Refuses a file whose name, without folder, matches an open CodeDocument's title, so equal
    ''' names in different folders also count as already open. A file that fails validation or
    ''' throws while opening is dropped from the recent list, and an exception is also shown.
    ''' </summary>
    Public Sub OpenMRUFile(ByVal fileName As String) Implements IMruFileOpener.OpenMRUFile
        Dim fileTitle As String = Path.GetFileName(fileName)

        For Each winEnum As CodeDocument In NodeRegistry
            If winEnum.Title = fileTitle Then
                MessageBox.Show("The specified database (" & fileTitle & ") is already open.", "Open Database", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If
        Next

        Try
            If ValidateDatabase(fileName, True) Then
                DataLoader.OpenDatabase(fileName)
            Else
                DataLoader.RemoveRecentFile(fileName)
            End If
        Catch dbEx As Exception
            DataLoader.RemoveRecentFile(fileName)
            MessageBox.Show(Me, dbEx.Message, "Error loading from database file")
        End Try
    End Sub
#End Region

#Region "Shared Utilities"
    ''' <summary>
    ''' True locks drawing of the whole desktop window, and False passes a zero handle, which
    ''' releases the lock.
    ''' </summary>
    Public Shared Sub SetRedraw(ByVal lockUpdate As Boolean)
        If lockUpdate = True Then
            WindowsAPI.LockWindowUpdate(WindowsAPI.GetDesktopWindow)
        Else
            Dim emptyHandle As IntPtr
            WindowsAPI.LockWindowUpdate(emptyHandle)
        End If
    End Sub

    ''' <summary>
    ''' Divides by 1024 while the quotient is strictly above 1, up to GB, and formats one decimal.
    ''' For example, 1536 gives "1.5 KB", while exactly 1024 stays "1024.0 B".
    ''' </summary>
    Public Shared Function FormatFileSize(ByVal bytes As Double) As String
        Dim s As String = " B"

        If bytes / 1024 > 1 Then
            bytes /= 1024
            s = " KB"

            If bytes / 1024 > 1 Then
                bytes /= 1024
                s = " MB"

                If bytes / 1024 > 1 Then
                    bytes /= 1024
                    s = " GB"
                End If
            End If
        End If

        Return Format(bytes, "###0.0") & s
    End Function

    ''' <summary>
    ''' Gives the same result as FormatFileSize for the file's length; the separate tests work
    ''' because a value not divided at one step cannot pass the next. A missing file throws from
    ''' Length.
    ''' </summary>
    Public Shared Function FormatFileSizeFromPath(ByVal filePath As String) As String
        Dim unit As String
        Dim fileInfo As New FileInfo(filePath)
        unit = " B"
        Dim K As Double

        K = fileInfo.Length
        If K / 1024 > 1 Then
            K /= 1024
            unit = " KB"
        End If

        If K / 1024 > 1 Then
            K /= 1024
            unit = " MB"
        End If

        If K / 1024 > 1 Then
            K /= 1024
            unit = " GB"
        End If

        Return Format(K, "###0.0") & unit
    End Function

    ''' <summary>
    ''' Looks the name up in the shared resource set and casts the result to Bitmap.
    ''' </summary>
    Public Shared Function GetBitmap(ByVal resourceName As String) As Bitmap
        Return CType(_resources.GetObject(resourceName), Bitmap)
    End Function

    Public Shared Function GetIcon(ByVal resourceName As String) As Icon
        Return CType(_resources.GetObject(resourceName), Icon)
    End Function

    ''' <summary>
    ''' Configures the given item in place and returns that same instance; the image is set only
    ''' when one is passed. Each call adds the handler again, so reusing an item attaches it twice.
    ''' </summary>
    Public Shared Function CreateToolBarItem(ByVal toolBarItem As UtilityLibrary.CommandBars.ToolBarItem, ByVal styleType As UtilityLibrary.CommandBars.ToolBarItemStyle, ByVal aHandler As System.EventHandler, ByVal itemTag As String, ByVal tooltip As String, Optional ByVal itemImage As Image = Nothing) As UtilityLibrary.CommandBars.ToolBarItem
        With toolBarItem
            .Style = styleType

            If Not itemImage Is Nothing Then
                .Image = itemImage
            End If

            .ToolTip = tooltip
            .Tag = itemTag
            .Enabled = True

            AddHandler .Click, aHandler
        End With

        Return toolBarItem
    End Function
#End Region

#Region "Utilities and Common Window"
    ''' <summary>
    ''' Reads the window style (index -16, GWL_STYLE). If bit &amp;H80 is already set it does
    ''' nothing; otherwise it writes the style with that bit set and then without it, leaving the
    ''' original value.
    ''' </summary>
    Private Sub RemoveClientEdge(ByVal Tree As System.Windows.Forms.TreeView)
        Dim intStyle As Long
        Dim intHandle As IntPtr = Tree.Handle

        intStyle = WindowsAPI.GetWindowLong(intHandle, (-16))
        If (intStyle And &H80) <> 0 Then Exit Sub
        WindowsAPI.SetWindowLong(intHandle, (-16), CInt(intStyle Or &H80))
        WindowsAPI.SetWindowLong(intHandle, (-16), CInt(intStyle And Not (&H80)))
    End Sub

    ''' <summary>
    ''' Re-runs the tree's style adjustment whenever a docking content property changes.
    ''' </summary>
    Private Sub OnContentPropertyChanged(ByVal sender As Crownwood.Magic.Docking.Content, _
                    ByVal property_type As Crownwood.Magic.Docking.Content.Property)
        RemoveClientEdge(tvCodeItems)
    End Sub
#End Region

#Region "Turn Into Common Window Class"
    ''' <summary>
    ''' Double-clicking the tray icon shows the form again and reapplies the saved layout under a
    ''' redraw lock, then hides the tray icon.
    ''' </summary>
    Private Sub OnTrayRestoreClick(ByVal sender As Object, _
                           ByVal e As System.EventArgs) Handles niSysTray.DoubleClick
        SetRedraw(True)
        Show()
        LoadLayout(False)
        niSysTray.Visible = False
        SetRedraw(False)
    End Sub
#End Region

End Class
