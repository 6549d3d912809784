' Keeps the form's list views, tooltips and side controls in step with the tree and the window.
' The bookmark, search and root-list helpers find rows by comparing each row's Tag text with the
' TreeNode's Tag text, then remove, rename or rebuild them. One Shared tooltip routine serves
' every list view; it caches the screen bounds of the last measured cell in Shared fields so that
' mouse moves inside that cell do no work. Resize handlers widen the first column of each list,
' re-apply the picture size mode and pin toolbars and the logo. Small handlers store splitter
' states and set the Shared print mode.
Imports System.Drawing.Drawing2D
Imports CodeLib.Win32
Imports UtilityLibrary.CommandBars

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Members"

    ''' <summary>
    ''' Screen-coordinate bounds of the last measured cell, shared by every list view that uses
    ''' UpdateListItemToolTip.
    ''' </summary>
    Private Shared _hoverLeft As Integer
    Private Shared _hoverRight As Integer
    Private Shared _hoverTop As Integer
    ''' <summary>
    ''' Panel size at the last size-mode update, so OnPanelResize can skip resizes that do not
    ''' change the size.
    ''' </summary>
    Private _lastPanelWidth As Integer
    Private Shared _hoverHeight As Integer
    Private _lastPanelHeight As Integer
    ''' <summary>
    ''' Width of the column under the mouse, set just before the text is measured against it.
    ''' </summary>
    Private Shared _columnWidth As Integer


#End Region   ' Members

#Region "Procedures"


    ' Remove the lvBookmarks item of the node whose second subitem equals Text
    Private Sub RemoveBookmarkByText(ByVal tn As TreeNode, ByVal Text As String)
        ' Rows match when the row Tag text equals the node Tag text and the second subitem equals
        ' Text; only the first such row is removed.
        Dim i As Integer
        For i = 0 To lvBookmarks.Items.Count - 1
            If lvBookmarks.Items(i).Tag.ToString = tn.Tag.ToString Then
                Dim item As ListViewItem = lvBookmarks.Items(i)
                If item.SubItems(1).Text = Text Then
                    lvBookmarks.BeginUpdate()
                    lvBookmarks.Items(i).Remove()
                    lvBookmarks.EndUpdate()
                    Exit For
                End If
            End If
        Next
    End Sub


    ' Remove all lvSearch items whose second subitem equals the connection prefix
    Private Sub RemoveMatchingSearchItems(ByVal text As String)
        ' i is the index being tested and n only counts passes, set by the count taken at the
        ' start; i stays put after a removal because the next row moves into that index. The text
        ' parameter is not read.
        Dim i, n As Integer
        With lvSearch
            For n = 0 To .Items.Count - 1
                If lvSearch.Items(i).SubItems(1).Text = LibraryConfig.ConnectionPrefix Then
                    lvSearch.Items(i).Remove()
                Else
                    i = i + 1
                End If
            Next
        End With
    End Sub


    ' Remove all lvBookmarks items whose second subitem equals the connection prefix
    Private Sub RemoveDefaultBookmark(ByVal Text As String)
        ' Same scan as RemoveMatchingSearchItems: i advances only past kept rows, so each removal
        ' is followed by a test of the row that slid into its place.
        Dim i, n As Integer
        For n = 0 To lvBookmarks.Items.Count - 1
            If Not lvBookmarks.Items(i).SubItems(1).Text = LibraryConfig.ConnectionPrefix Then
                i = i + 1
            Else
                lvBookmarks.Items(i).Remove()
            End If
        Next
    End Sub


    ' Sets the text of the root list item that belongs to the node
    Private Sub UpdateNodeText(ByVal tn As TreeNode, ByVal Text As String)
        ' Drawing is held off before the scan, and only the first row whose Tag text matches the
        ' node is renamed.
        _currentItem.lvRoot.BeginUpdate()
        Dim i As Integer
        For i = 0 To _currentItem.lvRoot.Items.Count - 1
            If _currentItem.lvRoot.Items(i).Tag.ToString = tn.Tag.ToString Then
                _currentItem.lvRoot.Items(i).Text = Text
                Exit For
            End If
        Next
        _currentItem.lvRoot.EndUpdate()
    End Sub


    ' Removes the root list item of the node and fills the list again from the node
    Private Sub ProcessRootNode(ByVal tn As TreeNode)
        ' compiled stays False unless the matching row showed image index 5.
        Dim compiled As Boolean
        _currentItem.lvRoot.BeginUpdate()
        Dim i As Integer
        For i = 0 To _currentItem.lvRoot.Items.Count - 1
            If _currentItem.lvRoot.Items(i).Tag.ToString = tn.Tag.ToString Then
                ' The third subitem text and the image state are read before the row is removed,
                ' because they are passed to PopulateListFromNode once the row is gone.
                Dim tmp As String = _currentItem.lvRoot.Items(i).SubItems(2).Text
                If _currentItem.lvRoot.Items(i).ImageIndex = 5 Then
                    compiled = True
                End If
                _currentItem.lvRoot.Items(i).Remove()
                PopulateListFromNode(_currentItem, tn, compiled, tmp)
                Exit For
            End If
        Next
        _currentItem.lvRoot.EndUpdate()
    End Sub


    ' Renames the lvSearch item of the node if its second subitem equals OldName
    Private Sub UpdateSearchItemText(ByVal tn As TreeNode, ByVal OldName As String, ByVal text As String)
        ' Renames only a row that matches the node's Tag and still shows OldName in its second
        ' subitem; a node with several rows changes only the first match.
        Dim i As Integer
        With lvSearch
            For i = 0 To .Items.Count - 1
                If lvSearch.Items(i).Tag.ToString = tn.Tag.ToString Then
                    If lvSearch.Items(i).SubItems(1).Text = OldName Then
                        Me.lvSearch.BeginUpdate()
                        lvSearch.Items(i).Text = text
                        lvSearch.EndUpdate()
                        Exit For
                    End If
                End If
            Next
        End With
    End Sub


    ' Renames the lvBookmarks item of the node if its second subitem equals OldName
    Private Sub UpdateBookmarkText(ByVal tn As TreeNode, ByVal OldName As String, ByVal text As String)
        ' Same rule as UpdateSearchItemText, applied to lvBookmarks.
        Dim n As Integer
        For n = 0 To lvBookmarks.Items.Count - 1
            If Me.lvBookmarks.Items(n).Tag.ToString = tn.Tag.ToString Then
                If lvBookmarks.Items(n).SubItems(1).Text = OldName Then
                    lvBookmarks.BeginUpdate()
                    lvBookmarks.Items(n).Text = text
                    lvBookmarks.EndUpdate()
                    Exit For
                End If
            End If
        Next
    End Sub


    ' Open the project website
    Private Sub OpenProjectSite(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Process.Start hands the address to the shell, and any failure is shown in a message box
        ' whose caption is the address.
        Try
            System.Diagnostics.Process.Start("http://dotnet.example/")
        Catch ex As Exception
            MessageBox.Show(ex.Message.ToString, "http://dotnet.example/")
        End Try
    End Sub


    Private Sub PaintLogoBackground(ByVal sender As Object, ByVal e As PaintEventArgs)
        ' x and y are never assigned, so the gradient rectangle starts at 0,0 and covers the whole
        ' picture box, fading from the control colour to transparent from left to right.
        Dim x, y As Integer
        Dim brush As Brush
        With pbLogo
            Dim rect As New Rectangle(x, y, .Width, .Height)
            brush = New LinearGradientBrush(rect, SystemColors.Control, Color.Transparent, LinearGradientMode.Horizontal)
            e.Graphics.FillRectangle(brush, rect)
            brush.Dispose()
        End With
    End Sub


    Private Sub SaveSplitterPicState(ByVal sender As Object, ByVal e As EventArgs)
        ' SaveSetting writes to the Visual Basic registry settings store, using
        ' LibraryConfig.Passphrase as the application name; the value is "True" or "False".
        SaveSetting(LibraryConfig.Passphrase, "Settings", "SplitterPic_IsCollapsed", Me.SplitterPic.IsCollapsed.ToString)
    End Sub
    Private Sub SaveSplitterPicListState(ByVal sender As Object, ByVal e As EventArgs)
        SaveSetting(LibraryConfig.Passphrase, "Settings", "SplitterPicList_IsCollapsed", Me.SplitterPicList.IsCollapsed.ToString)
    End Sub


#End Region   ' Procedures

#Region "All lvs"

    Private Sub OnListMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        UpdateListItemToolTip(sender, e, Me.ToolTip1)
    End Sub


    ' One function for all listviews: shows the text of a cut-off cell as tooltip
    Public Shared Sub UpdateListItemToolTip(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal ToolTip1 As System.Windows.Forms.ToolTip)
        ' i is the subitem index and ColX the running left offset of the column being tested.
        Dim i As Integer
        Dim ptItem, ptLeft, ptRight As Point
        Dim ColX As Integer
        Dim lv As ListView = CType(sender, ListView)

        Dim item As ListViewItem = lv.GetItemAt(e.X, e.Y)
        ' MousePosition is in screen coordinates, which is why the column edges below are
        ' converted with PointToScreen.
        Dim pos As Point = Control.MousePosition

        If item IsNot Nothing Then

            ' The hover fields are Shared, so one cached cell serves every list view. While the
            ' mouse stays inside the last measured cell (left _hoverLeft, right _hoverRight, top
            ' _hoverTop, height _hoverHeight), nothing is measured again.
            If pos.Y > _hoverTop + _hoverHeight OrElse pos.Y < _hoverTop OrElse _
            pos.X < _hoverLeft OrElse pos.X > _hoverRight Then

                Dim itemBounds As Rectangle = item.Bounds
                Dim bounds As Rectangle, ColumnHeader As ColumnHeader
                ' Each column's left edge is the row's left edge plus the widths of the columns
                ' before it. Example: widths 120 and 80 put column 1 at 120 to 199 pixels from the
                ' row start.
                For Each ColumnHeader In item.ListView.Columns
                    bounds = itemBounds
                    bounds.Offset(New Point(ColX, 0))
                    ptLeft = item.ListView.PointToScreen(New Point(bounds.X, bounds.Y))
                    ptRight = New Point(ptLeft.X + ColumnHeader.Width - 1, ptLeft.Y)
                    ptItem = item.ListView.PointToScreen(New Point(itemBounds.Left, itemBounds.Top))
                    If pos.X >= ptLeft.X AndAlso pos.X <= ptRight.X Then
                        Dim text As String = item.SubItems(i).Text
                        ' A blank cell clears and deactivates the tooltip and leaves the loop
                        ' without measuring.
                        If text.Trim = "" Then
                            ToolTip1.RemoveAll()
                            ToolTip1.Active = False
                            Exit For
                        End If
                        _columnWidth = ColumnHeader.Width
                        Dim g As Graphics = item.ListView.CreateGraphics
                        ' The layout width passed to MeasureString is the space from the cell's
                        ' left edge to the right edge of the primary screen's working area.
                        Dim size As SizeF = g.MeasureString(text, item.Font, Screen.PrimaryScreen.WorkingArea.Width - ptLeft.X)
                        g.Dispose()
                        ' The tooltip appears when the text needs nearly all of the column: in a
                        ' column 100 wide, text measuring 96 passes because 96 >= 95, and text
                        ' measuring 90 does not.
                        If CInt(size.Width) >= _columnWidth - 5 Then
                            If ToolTip1 IsNot Nothing Then
                                If ToolTip1.Active Then
                                    ToolTip1.RemoveAll()
                                    ToolTip1.Active = False
                                End If
                            End If
                            ' The tooltip is attached to the whole list view, and any old tip is
                            ' removed first so the new text replaces it.
                            ToolTip1.SetToolTip(CType(sender, ListView), text)
                            ToolTip1.Active = True
                        Else
                            If Not ToolTip1 Is Nothing Then
                                If ToolTip1.Active Then
                                    ToolTip1.RemoveAll()
                                    ToolTip1.Active = False
                                End If
                            End If
                        End If
                        Exit For
                    End If
                    i = i + 1
                    ColX += ColumnHeader.Width
                Next
                ' The cache stores the bounds of the last column tested, which is the hovered
                ' column when the loop ended by Exit For.
                _hoverLeft = ptLeft.X
                _hoverRight = ptRight.X
                _hoverTop = ptItem.Y
                _hoverHeight = item.Bounds.Height
            End If
        Else
            If Not ToolTip1 Is Nothing Then
                If ToolTip1.Active Then
                    ToolTip1.RemoveAll()
                    ToolTip1.Active = False
                End If
            End If
            ' A height of -1 forces the next move to re-measure: with _hoverTop 300, a pointer at
            ' Y 300 fails 300 > 299 and one at Y 250 fails 250 < 300, so the cell test is always
            ' true.
            _hoverLeft = -1
            _hoverHeight = -1
        End If
    End Sub


    ' Play soundfile
    Public Function PlaySoundFile(ByVal sound As String) As Boolean
        ' Any exception from the API call is swallowed and reported as False.
        Dim RetVal As Boolean = False
        Try
            ' SND_FILENAME makes sound a file path, and the module handle is zero.
            RetVal = WindowsAPI.PlaySound(sound, Convert.ToUInt32(0), PlaySoundFlags.SND_FILENAME)
        Catch
        End Try
        Return RetVal
    End Function


    Private Sub ResetCodeReBarLocation(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpCode.Resize
        ' Puts the rebar back at the top-left corner of the tab after every resize.
        _codeReBar.Location = New System.Drawing.Point(0, 0)
    End Sub
    Private Sub ResetWebReBarLocation(ByVal sender As Object, ByVal e As System.EventArgs)
        _webReBar.Location = New System.Drawing.Point(0, 0)
    End Sub


    Private Sub PositionLogo(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The logo is 24 pixels from the right edge in full screen or when toolbar item 6 is
        ' checked, and 32 pixels otherwise.
        If _webToolBar IsNot Nothing Then
            If FullScreen OrElse _webToolBar.Items(6).Checked Then
                pbLogo.Location = New Point(Me.Width - 24, 0)
            Else
                pbLogo.Location = New Point(Me.Width - 32, 0)
            End If
        End If
    End Sub


    ' Synced listviews
    Private Sub ResizeListColumns(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim LV As ListView = CType(sender, ListView)
        Dim ColW As Integer
        ' The list is chosen by its Tag text. Each case acts only when its width differs from the
        ' cached width and the column count is as expected, then gives column 0 whatever the other
        ' columns leave, with a minimum. Example: lvSearch 800 wide gives 800 - 261 = 539; at 700
        ' it gives 439, which is raised to 510.
        Dim tagName As String = CStr(LV.Tag)
        Select Case tagName
            Case "lvChildParent"
                If _childParentWidth <> lvChildParent.Width Then
                    If lvChildParent.Columns.Count = 2 Then
                        _childParentWidth = lvChildParent.Width
                        ColW = _childParentWidth - 161
                        If ColW < 435 Then
                            ColW = 435
                        End If
                        lvChildParent.Columns(0).Width = ColW
                    End If
                End If
            Case "lvSearch"
                If _searchListWidth <> lvSearch.Width AndAlso lvSearch.Columns.Count = 3 Then
                    _searchListWidth = lvSearch.Width
                    ColW = _searchListWidth - 261
                    If ColW < 510 Then
                        ColW = 510
                    End If
                    lvSearch.Columns(0).Width = ColW
                End If
            Case "lvBookmarks"
                If _bookmarksWidth <> lvBookmarks.Width AndAlso lvBookmarks.Columns.Count = 3 Then
                    _bookmarksWidth = lvBookmarks.Width
                    ColW = _bookmarksWidth - 261
                    If ColW < 510 Then
                        ColW = 510
                    End If
                    lvBookmarks.Columns(0).Width = ColW
                End If
            Case "lvDependencies"
                If _dependenciesWidth <> lvDependencies.Width Then
                    If lvDependencies.Columns.Count = 1 Then
                        _dependenciesWidth = lvDependencies.Width
                        ' A single column fills all but 21 pixels, never below 510.
                        ColW = _dependenciesWidth - 21
                        If ColW < 510 Then
                            ColW = 510
                        End If
                        lvDependencies.Columns(0).Width = ColW
                    End If
                End If
            Case "lvFile"
                If _fileListWidth <> lvFile.Width Then
                    If lvFile.Columns.Count = 4 Then
                        _fileListWidth = lvFile.Width
                        ColW = _fileListWidth - 371
                        If ColW < 100 Then
                            ColW = 100
                        End If
                        lvFile.Columns(0).Width = ColW
                    End If
                End If
            ' The "lvView" tag sizes FileList, and its last width is cached in _archiveListWidth.
            Case "lvView"
                If _archiveListWidth <> FileList.Width Then
                    If FileList.Columns.Count = 6 Then
                        _archiveListWidth = FileList.Width
                        ColW = _archiveListWidth - 451
                        If ColW < 150 Then
                            ColW = 150
                        End If
                        Me.FileList.Columns(0).Width = ColW
                    End If
                End If
        End Select
    End Sub


    Private Sub OnPanelResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles panelPic.Resize
        ' Resize can fire with an unchanged size, and the size mode is only re-applied when width
        ' or height really differs.
        If Me.panelPic.Width = _lastPanelWidth AndAlso Me.panelPic.Height = _lastPanelHeight Then Exit Sub
        Dim temp As PictureBoxEx = PictureBox1
        ApplySizeMode(temp, False)
        PictureBox1 = temp
        ' The size is recorded after ApplySizeMode, so the next Resize at these dimensions returns
        ' early.
        _lastPanelWidth = Me.panelPic.Width
        _lastPanelHeight = Me.panelPic.Height
    End Sub


    Public Shared Sub PrintClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The three handlers set the Shared PrintMode to 0, 1 or 2 for print, print preview and
        ' page setup.
        PrintMode = 0
    End Sub
    Public Shared Sub PrintPreviewClick(ByVal sender As Object, ByVal e As System.EventArgs)
        PrintMode = 1
    End Sub
    Public Shared Sub PageSetupClick(ByVal sender As Object, ByVal e As System.EventArgs)
        PrintMode = 2
    End Sub


#End Region   ' All lvs

End Class
