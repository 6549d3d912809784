' Shows one file in a form whose layout depends on the file's extension: pictures in a picture box
' with fit modes and rotation, text and source in a code editor with find and replace, and
' anything else in a byte viewer with an Ansi/Hexdump/Unicode switch. The constructor sets
' ViewMode and creates all controls, and Load builds only that mode's toolbar and status bar. In
' picture mode the form steps through the items of the ListView passed in through lvPic, loading
' each image's bytes from the database by the ID in the item's Tag. The wheel, the Previous/Next
' buttons and the position panel all share the SelectedItem index. Closing offers to save picture
' edits.
#Region " Imports "

Imports System.Drawing.Imaging
Imports System.ComponentModel.Design
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.ComponentModel

Imports CodeLib.Win32

Imports ICSharpCode.TextEditor
Imports ICSharpCode.TextEditor.Document

Imports Crownwood.Magic.Menus

Imports UtilityLibrary
Imports UtilityLibrary.Collections
Imports UtilityLibrary.WinControls
Imports UtilityLibrary.CommandBars
Imports UtilityLibrary.KeyboardHook
Imports UtilityLibrary.Win32

#End Region

Public Class ViewerForm

#Region " Declarations "
    ''' <summary>
    ''' 0 for pictures, 1 for text, 2 for the byte viewer. It is set once in the constructor, and
    ''' Load, Closing and ResetImg branch on it.
    ''' </summary>
    Public ViewMode As Integer
    ''' <summary>
    ''' While True, MouseScroll does nothing. Because the Previous and Next buttons also go through
    ''' MouseScroll, this stops them too.
    ''' </summary>
    Public IsWheelBlocked As Boolean
    ''' <summary>
    ''' Set only when the user answers Yes to the save prompt in Closing and the edits are applied,
    ''' so the caller can check it after the form closes.
    ''' </summary>
    Public ChangesSaved As Boolean
    Private viewToolBar As ToolBarEx
    Private rebTools As ReBar
    Friend _fitModeMenu As Crownwood.Magic.Menus.PopupMenu
    Private lvPics As ListView
    Private _findWindow As FindReplaceForm
    Friend _shortcutMenu As Crownwood.Magic.Menus.PopupMenu
    ''' <summary>
    ''' Position of the shown picture in lvPics. It is not the database ID, which ShowRecord takes
    ''' from the item's Tag.
    ''' </summary>
    Private SelectedItem As Integer
#End Region

    ''' <summary>
    ''' Picture files open in the image view (0), text and source files in the text view (1), any
    ''' other file in the byte viewer. extension is the lower-case extension with its dot.
    ''' </summary>
    Private Shared ReadOnly ImageExtensions() As String = {".bmp", ".gif", ".jpg", ".jpeg", ".png", ".ico", ".tif", ".tiff", ".emf", ".wmf"}
    Private Shared ReadOnly TextExtensions() As String = {".txt", ".log", ".ini", ".inf", ".cfg", ".config", ".xml", ".xsl", ".xsd", ".xslt", ".htm", ".html", ".css", ".js", ".vbs", ".asp", ".aspx", ".ascx", ".asmx", ".php", ".sql", ".bat", ".cmd", ".reg", ".cs", ".vb", ".c", ".cpp", ".h", ".hpp", ".java", ".pas", ".py", ".pl", ".resx", ".csproj", ".vbproj", ".sln", ".rtf", ".csv"}

    Public Sub New(ByVal extension As String)
        MyBase.New()
        InitializeComponent()

        ' Array.IndexOf compares exactly, so an upper-case extension such as ".JPG" matches
        ' neither list and falls to the byte viewer.
        If Array.IndexOf(ImageExtensions, extension) >= 0 Then
            ViewMode = 0
        ElseIf Array.IndexOf(TextExtensions, extension) >= 0 Then
            ViewMode = 1
        Else
            ViewMode = 2
        End If

        ' The caller fills pbViewer, tacCode or bvViewer before the form is shown, so all three
        ' exist from here on; Load places the one that ViewMode uses.
        pbViewer = New PictureBoxEx
        pbViewer.Name = "pbViewer"
        tacCode = New ICSharpCode.TextEditor.TextEditorControl
        tacCode.Name = "tacCode"
        bvViewer = New ByteViewer
        rebTools = New ReBar
        StatusBar1 = New ThemedStatusBar
        StatusBar1.Name = "StatusBar1"
        StatusBar1.ShowPanels = True
        StatusBar1.SizingGrip = False
        PositionPanel = New OwnerDrawPanel
        SizePanel = New OwnerDrawPanel
        TypePanel = New OwnerDrawPanel
        InfoPanel = New OwnerDrawPanel
        ZoomPanel = New OwnerDrawPanel
        TypePanel.Width = 150
        InfoPanel.Width = 100
        ZoomPanel.Width = 80

        ' Handlers are attached here rather than declared, so Load runs after the caller has set
        ' ViewMode-dependent content and lvPic.
        AddHandler Me.Load, AddressOf frmViewer_Load
        AddHandler Me.Closing, AddressOf frmViewer_Closing
    End Sub

    ''' <summary>
    ''' Supplies the picture list. Each item's Text is taken as the file name and its Tag as the
    ''' record ID. Picture mode reads it in Load, ShowRecord and MouseScroll.
    ''' </summary>
    Public WriteOnly Property lvPic() As ListView
        Set(ByVal Value As ListView)
            lvPics = Value
        End Set
    End Property

    Private Sub frmViewer_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The same flag value, written as &H711, is passed in ShowRecord. Here the icon is taken
        ' for the form title.
        Dim [iF] As New UtilityLibrary.WinControls.FileIcon(Me.Text, 1809)

        [iF].GetInfo()
        Me.Icon = [iF].ShellIcon

        Select Case ViewMode
            Case 0
                SetupImageView()
                ZoomPanel.Text = pbViewer.SizeMode.ToString()

                Try
                    ' This throws when nothing is selected or no list was set, and ShowRecord can
                    ' also throw on a bad record. Either case lands in the catch below, which
                    ' shows the already loaded image as a lone item.
                    SelectedItem = lvPics.SelectedItems(0).Index

                    ' For example, the third of ten items gives "3/10".
                    PositionPanel.Text = SelectedItem + 1 & "/" & lvPics.Items.Count.ToString
                    AddHandler Me.MouseWheel, AddressOf Me.MouseScroll

                    ' Items 0 and 1 of the toolbar are Previous and Next, in the order
                    ' SetupImageView adds them. Each button is enabled only if there is a
                    ' neighbour on that side.
                    If lvPics.Items.Count > 1 Then
                        If SelectedItem > 0 Then
                            viewToolBar.Items(0).Enabled = True
                        End If

                        If SelectedItem < lvPics.Items.Count - 1 Then
                            viewToolBar.Items(1).Enabled = True
                        End If
                    End If

                    ' The Tag, not the list position, is the record ID that ShowRecord queries.
                    ShowRecord(CInt(lvPics.Items(SelectedItem).Tag))
                Catch ex As Exception
                    SelectedItem = 0
                    PositionPanel.Text = "1/1"
                    ' Takes the part of the title after the first colon and the character after
                    ' it, so a title "Size: 12 KB" gives "12 KB". With no colon, IndexOf returns
                    ' -1 and the text starts at index 1.
                    SizePanel.Text = Me.Text.Substring(Me.Text.IndexOf(":") + 2)
                    TypePanel.Text = [iF].TypeName.ToString
                    With TypePanel
                        .Icon = [iF].ShellIcon
                    End With

                    ' If the picture box holds no image, reading its size throws and the panel is
                    ' left blank.
                    Try
                        With InfoPanel
                            .Text = pbViewer.Image.Width & "x" & pbViewer.Image.Height & "x" & _
                            Image.GetPixelFormatSize(pbViewer.Image.PixelFormat) & "b"
                        End With
                    Catch ex2 As Exception

                    End Try
                End Try

            Case 1
                PositionPanel.Text = Me.Text.Substring(Me.Text.IndexOf(":") + 2)
                SizePanel.Width = 200
                SizePanel.Icon = [iF].ShellIcon
                SizePanel.Text = [iF].TypeName.ToString
                ' SetupFileView also fills TypePanel and InfoPanel with the caret line, column and
                ' insert mode.
                SetupFileView()

                With StatusBar1

                    ' Panels for text mode are added here in this order. Picture mode adds its own
                    ' five panels in SetupImageView.
                    Dim StatusBarPanels() As StatusBarPanel
                    ReDim StatusBarPanels(3)
                    StatusBarPanels(0) = PositionPanel
                    StatusBarPanels(1) = SizePanel
                    StatusBarPanels(2) = TypePanel
                    StatusBarPanels(3) = InfoPanel
                    .Panels.AddRange(StatusBarPanels)
                End With

            Case Else
                ' Byte mode gets no status bar on the form. Only the viewer and the mode combo are
                ' shown.
                Me.CreateToolBar()
        End Select

        ' Spring makes the widened panel take any spare width of the status bar. The status bar is
        ' added after the filled view, so it claims its docked edge first and the view fills what
        ' is left.
        If ViewMode = 1 Then
            PositionPanel.Width = 200
            PositionPanel.AutoSize = StatusBarPanelAutoSize.Spring
            Me.Controls.Add(StatusBar1)
        ElseIf ViewMode = 0 Then
            SizePanel.Width = 200
            SizePanel.AutoSize = StatusBarPanelAutoSize.Spring

            Me.Controls.Add(StatusBar1)
            ' Refits the picture to the now final client area, using the picture box's current
            ' size mode.
            pbViewer.ApplySizeMode()
        End If
    End Sub

    Private Sub frmViewer_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If ViewMode = 0 Then
            ' Only picture mode can hold edits. Answering No discards them, and the form closes
            ' either way because Cancel is never set.
            If pbViewer.EditModify = True Then
                Dim R As DialogResult

                R = MessageBox.Show("Save changes to " + Me.Text.Substring(Me.Text.IndexOf(":") + 2), "Edit " + Me.Text.Substring(Me.Text.IndexOf(":") + 2), MessageBoxButtons.YesNo)
                Select Case R
                    Case DialogResult.Yes : pbViewer.ApplyEdits()
                        ChangesSaved = True
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Image view: the picture fills the form, with a toolbar for previous/next (enabled by Load
    ''' when there are neighbours), the fit mode menu and rotation, and a status bar with the
    ''' position, size, type, dimensions and fit mode.
    ''' </summary>
    Private Sub SetupImageView()
        pbViewer.Dock = DockStyle.Fill
        Me.Controls.Add(pbViewer)

        viewToolBar = New ToolBarEx()
        viewToolBar.Name = "viewToolBar"
        ' The first two items must stay Previous and Next, because Load and MouseScroll enable
        ' them by index 0 and 1. Both start disabled.
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf PreviousPictureClick, "tbbPrevious", "<", "Previous picture").Enabled = False
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf NextPictureClick, "tbbNext", ">", "Next picture").Enabled = False
        AddToolItem(ToolBarItemStyle.DropDownButton, AddressOf ShowPopup, "tbbPicMode", "Fit", "Fit mode")
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf RotateLeftClick, "tbbRotateLeft", "Rotate left", "Rotate left")
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf RotateRightClick, "tbbRotateRight", "Rotate right", "Rotate right")
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf FlipHorizontalClick, "tbbFlipX", "Flip horizontal", "Flip horizontal")
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf FlipVerticalClick, "tbbFlipY", "Flip vertical", "Flip vertical")
        ' The rebar docks at the top. It is added after the filled picture box so it takes its
        ' band before the fill is laid out.
        rebTools.Bands.Add(viewToolBar)
        rebTools.Dock = DockStyle.Top
        Me.Controls.Add(rebTools)

        ' The Tag of each command is its index, which FitModeClick checks; the order is that of
        ' PictureBoxEx.SizeModeEx.
        _fitModeMenu = New PopupMenu()
        Dim captions() As String = {"Normal", "Stretch", "Keep ratio"}
        ' Each command starts checked only if it matches the picture box's current size mode, so
        ' one entry starts checked.
        For i As Integer = 0 To captions.Length - 1
            Dim cmd As New Crownwood.Magic.Menus.MenuCommand(captions(i))
            cmd.Tag = i
            cmd.Checked = (i = CInt(pbViewer.SizeMode))
            AddHandler cmd.Click, AddressOf FitModeClick
            _fitModeMenu.MenuCommands.Add(cmd)
        Next
        ' A double-click steps to the next fit mode; resizing refits the picture.
        AddHandler pbViewer.DoubleClicked, AddressOf NextFitMode
        AddHandler Me.Resize, AddressOf ResetImg

        StatusBar1.Panels.AddRange(New StatusBarPanel() {PositionPanel, SizePanel, TypePanel, InfoPanel, ZoomPanel})
    End Sub

    ''' <summary>
    ''' Text view: the editor fills the form, with a Find toolbar and shortcut menu (also Ctrl+F);
    ''' the caret position and insert mode go to TypePanel and InfoPanel. Load adds the panels.
    ''' </summary>
    Private Sub SetupFileView()
        tacCode.Dock = DockStyle.Fill
        Me.Controls.Add(tacCode)

        viewToolBar = New ToolBarEx()
        viewToolBar.Name = "viewToolBar"
        AddToolItem(ToolBarItemStyle.PushButton, AddressOf Serif1_Click, "tbbFind", "Find...", "Find and replace (Ctrl+F)")
        rebTools.Bands.Add(viewToolBar)
        rebTools.Dock = DockStyle.Top
        Me.Controls.Add(rebTools)

        _shortcutMenu = New PopupMenu()
        Dim findCommand As New Crownwood.Magic.Menus.MenuCommand("Find...")
        AddHandler findCommand.Click, AddressOf Serif1_Click
        _shortcutMenu.MenuCommands.Add(findCommand)

        AddHandler tacCode.MouseUp, AddressOf tacCode_MouseUP
        AddHandler tacCode.KeyDown, AddressOf tacCode_HideKey
        ' The caret handlers keep TypePanel (line, column, character) and InfoPanel (INS/OVR)
        ' current as the caret moves or the mode toggles.
        AddHandler tacCode.ActiveTextAreaControl.Caret.PositionChanged, AddressOf SbRowCol1_Click
        AddHandler tacCode.ActiveTextAreaControl.Caret.CaretModeChanged, AddressOf SbIns_Click
        ' Fills both panels once before the caret first moves, so they are not empty when the form
        ' opens.
        StatusBarbtnCount_Click(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' viewToolBar must already be created, because the item is appended to it. The item is
    ''' returned so callers can set Enabled on the same line.
    ''' </summary>
    Private Function AddToolItem(ByVal style As ToolBarItemStyle, ByVal handler As EventHandler, ByVal tag As String, ByVal caption As String, ByVal tip As String) As ToolBarItem
        Dim item As ToolBarItem = MainForm.CreateToolBarItem(New ToolBarItem(), style, handler, tag, tip)
        item.Text = caption
        viewToolBar.Items.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' Builds the byte view. The viewer has a fixed, undocked size, with the mode combo in a rebar
    ''' docked at the bottom.
    ''' </summary>
    Private Sub CreateToolBar()
        Dim myDispSize As Size
        Dim tbbAddress As ToolBarItem

        bvViewer.Name = "bvViewer"
        bvViewer.AllowDrop = False
        bvViewer.ClientSize = New System.Drawing.Size(633, 535)
        bvViewer.Dock = System.Windows.Forms.DockStyle.None
        bvViewer.SetDisplayMode(System.ComponentModel.Design.DisplayMode.Ansi)
        ' This is the viewer's outer size, read after its client area is set to 633x535. With a
        ' border it can be larger than that.
        myDispSize = bvViewer.Size

        Me.viewToolBar = New UtilityLibrary.CommandBars.ToolBarEx()
        '
        'viewToolBar
        '
        Me.viewToolBar.Name = "viewToolBar"
        Me.viewToolBar.TabIndex = 0
        tcbAddress = New UtilityLibrary.WinControls.TextComboBox()
        tcbAddress.Name = "tcbAddress"
        tbbAddress = New ToolBarItem
        tbbAddress.Style = UtilityLibrary.CommandBars.ToolBarItemStyle.ComboBox
        tbbAddress.ComboBox = tcbAddress
        tbbAddress.Tag = "tbbAddress"
        tbbAddress.Enabled = True

        viewToolBar.Items.Add(tbbAddress)

        rebTools.Bands.Add(viewToolBar)

        rebTools.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Controls.Add(bvViewer)
        Me.Controls.Add(rebTools)
        tcbAddress.Items.Add("Ansi")
        tcbAddress.Items.Add("Hexdump")
        tcbAddress.Items.Add("Unicode")
        ' Starts on Ansi to match the display mode set above.
        tcbAddress.Text = "Ansi"

        Dim iToolWidth As Integer = myDispSize.Width
        Dim iToolHeight As Integer = myDispSize.Height
        ' Sizes the form so the viewer and the rebar both fit. A rebar h pixels tall gives a
        ' client area of 633 by 535 + h when the viewer has no border.
        Me.ClientSize = New System.Drawing.Size(iToolWidth, iToolHeight + rebTools.Height)
    End Sub

    Private Sub tcbAddress_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tcbAddress.SelectedIndexChanged
        ' Any text other than the three listed items leaves the display mode unchanged.
        Select Case tcbAddress.Text
            Case "Ansi"
                bvViewer.SetDisplayMode(System.ComponentModel.Design.DisplayMode.Ansi)
                SizePanel.Text = "Mode: Ansi"
            Case "Hexdump"
                bvViewer.SetDisplayMode(System.ComponentModel.Design.DisplayMode.Hexdump)
                SizePanel.Text = "Mode: Hexdump"
            Case "Unicode"
                bvViewer.SetDisplayMode(System.ComponentModel.Design.DisplayMode.Unicode)
                SizePanel.Text = "Mode: Unicode"
        End Select
    End Sub

    Private Sub Serif1_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Closes an open find window first, so there is only one at a time. Each window is built
        ' fresh against the editor and the form's current bounds.
        If Not _findWindow Is Nothing Then _findWindow.Close()

        _findWindow = New FindReplaceForm(tacCode, Me.Bounds)
        _findWindow._documentType = "Code"
        _findWindow._showReplaceRow = True

        ' As an owned form, it stays above this form and closes with it.
        Me.AddOwnedForm(_findWindow)
        _findWindow.Show()
    End Sub

    Private Sub tacCode_MouseUP(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            ' Converts the click point from editor coordinates to screen coordinates, so the menu
            ' opens under the mouse.
            _shortcutMenu.TrackPopup(tacCode.PointToScreen(New Point(e.X, e.Y)))
        End If
    End Sub

    Private Sub tacCode_HideKey(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Only Control is checked, so Ctrl+Shift+F opens the window as well. Serif1_Click ignores
        ' its event arguments, which is why Nothing can be passed.
        If e.Control = True Then
            If e.KeyCode = Keys.F Then
                Serif1_Click(Me, Nothing)
            End If
        End If
    End Sub

    Private Sub SbRowCol1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Doc As IDocument = tacCode.ActiveTextAreaControl.Document
        Dim Pos As Point = Doc.OffsetToPosition(tacCode.ActiveTextAreaControl.Caret.Offset)
        Dim Segment As LineSegment = tacCode.Document.GetLineSegment(Pos.Y)
        ' Line and column come from OffsetToPosition and are shown 1-based. Ch is the caret offset
        ' minus the line's start offset, plus 1. For example, offset 57 on a line that starts at
        ' 50 gives Ch 8. Each number is left-aligned in 12 characters.
        TypePanel.Text = String.Format("Ln {0,-12} Col {1,-12} Ch {2,-12}", _
        Pos.Y + 1, _
        Pos.X + 1, _
        tacCode.ActiveTextAreaControl.Caret.Offset - Segment.Offset + 1)
    End Sub

    Private Sub SbIns_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InfoPanel.Text = CStr(IIf(tacCode.ActiveTextAreaControl.Caret.CaretMode = CaretMode.InsertMode, "INS", "OVR"))
    End Sub

    ''' <summary>
    ''' Refreshes both caret panels at once. SetupFileView uses it for the first fill.
    ''' </summary>
    Private Sub StatusBarbtnCount_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        SbRowCol1_Click(Nothing, Nothing)
        SbIns_Click(Nothing, Nothing)
    End Sub

    Private Sub picPrintDocument_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles picPrintDocument.PrintPage
        Dim strCounter As Graphics = e.Graphics
        With pbViewer
            ' Draws the whole image at the page origin at its pixel width and height in the page's
            ' units, on a single page.
            strCounter.DrawImage(.Image, New Rectangle(0, 0, .Image.Width, .Image.Height))
            e.HasMorePages = False
        End With
    End Sub

    ''' <summary>
    ''' Index is the record ID. SelectedItem must already point at the matching list item, because
    ''' the title, panels and file type are all read from that item.
    ''' </summary>
    Public Sub ShowRecord(ByVal Index As Integer)
        Dim [iF] As UtilityLibrary.WinControls.FileIcon

        Dim sql(4) As String
        sql(0) = "SELECT [FILE] FROM [Pics"
        sql(1) = LibraryConfig.ConnectionPrefix
        sql(2) = "] WHERE ID = "
        sql(3) = Index
        sql(4) = ""
        ' Produces SELECT [FILE] FROM [Pics<prefix>] WHERE ID = <Index>, where the table name ends
        ' with LibraryConfig.ConnectionPrefix.
        Dim sSql As String = String.Concat(sql)

        Dim D As Byte()
        LibraryConfig.Command = New SqlCommand(sSql, LibraryConfig.Connection)
        Try
            ' ExecuteScalar returns the first column of the first row, and needs
            ' LibraryConfig.Connection to be open. If no row matches, D stays Nothing and the size
            ' line below throws.
            D = CType(LibraryConfig.Command.ExecuteScalar(), Byte())
        Finally
            ' The shared command is disposed whether the query succeeds or throws.
            If Not (LibraryConfig.Command Is Nothing) Then LibraryConfig.Command.Dispose()
        End Try

        With PositionPanel
            .Text = SelectedItem + 1 & "/" & lvPics.Items.Count.ToString
        End With

        With SizePanel
            ' Grouped as the regional settings give, for example 123456 becomes "123,456 bytes".
            .Text = FormatNumber(D.Length, 0).ToString & " bytes"
        End With

        Dim info As Integer = &H711
        ' The file type and icon come from the item's file name, not from the image bytes.
        [iF] = New UtilityLibrary.WinControls.FileIcon(lvPics.Items(SelectedItem).Text, info)
        TypePanel.Text = [iF].TypeName.ToString
        With TypePanel
            .Icon = [iF].ShellIcon
        End With

        Me.Text = lvPics.Items(SelectedItem).Text
        ' Loads the image in KeepRatio mode. The following ApplySizeMode then fits it to the form
        ' as it is now.
        MainForm.SetImageFromBytes(pbViewer, D, lvPics.Items(SelectedItem).Text, PictureBoxEx.SizeModeEx.KeepRatio)
        pbViewer.ApplySizeMode()

        Try
            With InfoPanel
                ' Width x height x bits per pixel. For example, an 800x600 picture at 24 bits per
                ' pixel shows "800x600x24b". A failed load leaves no image, and the catch keeps
                ' the old text.
                .Text = pbViewer.Image.Width & "x" & pbViewer.Image.Height & "x" & _
                Image.GetPixelFormatSize(pbViewer.Image.PixelFormat) & "b"
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MouseScroll(ByVal s As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If IsWheelBlocked = False Then
            ' A positive delta, such as a wheel notch up, goes to the previous picture. Zero or
            ' negative goes to the next one.
            If e.Delta > 0 Then
                SelectedItem -= 1
                ' At either end the index is clamped and nothing is reloaded. With 5 items at
                ' index 4, a step forward gives 5, which is pulled back to 4.
                If SelectedItem < 0 Then
                    SelectedItem = 0
                Else
                    ShowRecord(CInt(lvPics.Items(SelectedItem).Tag))
                End If
            Else
                SelectedItem += 1
                If SelectedItem > lvPics.Items.Count - 1 Then
                    SelectedItem = lvPics.Items.Count - 1
                Else
                    ShowRecord(CInt(lvPics.Items(SelectedItem).Tag))
                End If
            End If

            ' The Previous and Next buttons are recomputed after every step, so each is enabled
            ' only when there is a picture on its side.
            With viewToolBar
                If SelectedItem > 0 Then
                    .Items(0).Enabled = True
                Else
                    .Items(0).Enabled = False
                End If

                If SelectedItem < lvPics.Items.Count - 1 Then
                    .Items(1).Enabled = True
                Else
                    .Items(1).Enabled = False
                End If
            End With
        End If
    End Sub

    Private Sub PreviousPictureClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Fakes one wheel notch (delta 120) so the button follows the same clamping and button
        ' logic as the wheel.
        MouseScroll(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
    End Sub

    Private Sub NextPictureClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MouseScroll(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120))
    End Sub

    Private Sub ShowPopup(ByVal sender As Object, ByVal e As System.EventArgs)
        If TypeOf sender Is ToolBarItem Then
            Dim tbi As ToolBarItem = CType(sender, ToolBarItem)
            Select Case CStr(tbi.Tag)
                Case "tbbPicMode"
                    ' Opens the fit menu just below the button, converting the button's rectangle
                    ' from toolbar coordinates to screen coordinates.
                    _fitModeMenu.TrackPopup(viewToolBar.PointToScreen(New Point(tbi.ItemRectangle.X, tbi.ItemRectangle.Y + tbi.ItemRectangle.Height)))
            End Select

        End If
    End Sub

    Private Sub FitModeClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If TypeOf sender Is Crownwood.Magic.Menus.MenuCommand Then
            For i As Integer = 0 To _fitModeMenu.MenuCommands.Count - 1
                _fitModeMenu.MenuCommands(i).Checked = False
            Next
            ' Each menu command's Tag holds its own index in _fitModeMenu, so exactly one entry
            ' ends up checked.
            _fitModeMenu.MenuCommands(CInt(CType(sender, Crownwood.Magic.Menus.MenuCommand).Tag)).Checked = True
            ChangeFitMode(pbViewer, False)
        End If
    End Sub

    ''' <summary>
    ''' Moves the check to the next entry, wrapping from the last back to the first: Normal,
    ''' Stretch, Keep ratio, then Normal again. If nothing was checked, nothing becomes checked, and
    ''' ChangeFitMode then falls back to KeepRatio.
    ''' </summary>
    Private Sub NextFitMode(ByVal sender As Object, ByVal e As System.EventArgs)
        For i As Integer = 0 To _fitModeMenu.MenuCommands.Count - 1
            If _fitModeMenu.MenuCommands(i).Checked = True Then
                _fitModeMenu.MenuCommands(i).Checked = False
                If i + 1 <= _fitModeMenu.MenuCommands.Count - 1 Then
                    _fitModeMenu.MenuCommands(i + 1).Checked = True
                Else
                    _fitModeMenu.MenuCommands(0).Checked = True
                End If
                Exit For
            End If
        Next

        ChangeFitMode(pbViewer, False)
    End Sub

    ''' <summary>
    ''' Rotates a clone and shows that clone, so the earlier Image object is left unchanged. The
    ''' wait cursor covers the work on large pictures.
    ''' </summary>
    Private Sub RotateImage(ByVal ft As System.Drawing.RotateFlipType)
        Cursor.Current = Cursors.WaitCursor
        Dim i As Image = CType(pbViewer.Image.Clone(), Image)
        i.RotateFlip(ft)
        pbViewer.Image = i
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub RotateLeftClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rotate270 with no flip turns the picture 90 degrees counterclockwise.
        RotateImage(RotateFlipType.Rotate270FlipNone)
    End Sub

    Private Sub RotateRightClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RotateImage(RotateFlipType.Rotate90FlipNone)
    End Sub

    Private Sub FlipHorizontalClick(ByVal sender As Object, ByVal e As System.EventArgs)
        RotateImage(RotateFlipType.RotateNoneFlipX)
    End Sub

    Private Sub FlipVerticalClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rotating 180 degrees and then flipping on X gives the same result as a flip on Y, so
        ' this mirrors the picture top to bottom.
        RotateImage(RotateFlipType.Rotate180FlipX)
    End Sub

    Private Sub ChangeFitMode(ByRef pb As PictureBoxEx, Optional ByVal forceNormal As Boolean = False)
        ' With no picture loaded, the size mode and the zoom panel are left as they are.
        If pb.Image Is Nothing Then
            Exit Sub
        End If

        ' Menu order: entry 0 is Normal and entry 1 is Stretch; anything else gives KeepRatio.
        ' Passing forceNormal as True forces Normal.
        If _fitModeMenu.MenuCommands(0).Checked OrElse forceNormal Then
            pb.ApplySizeMode(PictureBoxEx.SizeModeEx.Normal)
        ElseIf _fitModeMenu.MenuCommands(1).Checked Then
            pb.ApplySizeMode(PictureBoxEx.SizeModeEx.Stretch)
        Else
            pb.ApplySizeMode(PictureBoxEx.SizeModeEx.KeepRatio)
        End If
        ' Shows the mode the picture box actually took, as its enum name.
        ZoomPanel.Text = pbViewer.SizeMode.ToString()
    End Sub

    ''' <summary>
    ''' Refits the picture on each resize of the form, only in picture mode.
    ''' </summary>
    Private Sub ResetImg(ByVal sender As Object, ByVal e As System.EventArgs)
        If ViewMode = 0 Then
            pbViewer.ApplySizeMode()
        End If
    End Sub

End Class
