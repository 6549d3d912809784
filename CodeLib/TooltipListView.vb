''' <summary>
''' A details-view ListView that shows a cell's full text in a small floating window when the text
''' is wider than its column. Each mouse move passes the item under the cursor, or Nothing, to the
''' nested borderless form. That form hit-tests the columns against the screen mouse position,
''' measures the text, and either places itself next to the cursor or parks itself. A parked form is
''' a 1x1 window at (-2,-2), not a hidden one. When the owning form is topmost, Win32 SetWindowPos
''' calls keep the tip above it.
''' </summary>
Public Class TooltipListView
    Inherits System.Windows.Forms.ListView

    Private mTooltip As TooltipForm

    Public Sub New()
        ' The tip form keeps a reference to this list so that it can later find the owning form.
        ' Details view is forced because OnMouseMove only tracks items in that view.
        mTooltip = New TooltipForm(Me)
        MyBase.View = View.Details
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        GC.SuppressFinalize(Me)
        ' The tip is a separate top-level form held only by this field, so it has to be disposed
        ' here alongside the list.
        If Not mTooltip Is Nothing Then
            mTooltip.Dispose()
            mTooltip = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        ' In any other view the mouse is ignored, and a tip already showing stays until
        ' MouseLeave.
        If MyBase.View = View.Details Then
            Dim item As ListViewItem = MyBase.GetItemAt(e.X, e.Y)
            If Not item Is Nothing Then
                mTooltip.ShowTooltipText(item)
            Else
                mTooltip.ShowTooltipText(Nothing)
            End If
        End If
    End Sub

    Private Sub ListViewWithTooltip_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        ' Passing Nothing resets the tracked item and parks the tip.
        mTooltip.ShowTooltipText(Nothing)
    End Sub
#Region "Tooltip Form"
    Private NotInheritable Class TooltipForm
        Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' Win32 values for ShowWindow and SetWindowPos. SW_SHOWNA shows a window without
        ''' activating it, so the list keeps keyboard focus while a tip appears.
        ''' </summary>
        Private Const SW_SHOWNA As Integer = 8
        Private Const SWP_ASYNCWINDOWPOS As Integer = &H4000
        Private Const SWP_DEFERERASE As Integer = &H2000
        Private Const SWP_DRAWFRAME As Integer = &H20
        Private Const SWP_FRAMECHANGED As Integer = &H20
        Private Const SWP_HIDEWINDOW As Integer = &H80
        Private Const SWP_NOACTIVATE As Integer = &H10
        Private Const SWP_NOCOPYBITS As Integer = &H100
        Private Const SWP_NOMOVE As Integer = &H2
        Private Const SWP_NOOWNERZORDER As Integer = &H200
        Private Const SWP_NOREDRAW As Integer = &H8
        Private Const SWP_NOREPOSITION As Integer = &H200
        Private Const SWP_NOSENDCHANGING As Integer = &H400
        Private Const SWP_NOSIZE As Integer = &H1
        Private Const SWP_NOZORDER As Integer = &H4
        Private Const SWP_SHOWWINDOW As Integer = &H40
        Private Const HWND_BOTTOM As Integer = 1
        Private Const HWND_BROADCAST As Integer = &HFFFF
        Private Const HWND_DESKTOP As Integer = 0
        Private Const HWND_MESSAGE As Integer = -3
        Private Const HWND_NOTOPMOST As Integer = -2
        Private Const HWND_TOP As Integer = 0
        Private Const HWND_TOPMOST As Integer = -1

        ''' <summary>
        ''' Window handles are declared as Integer here, so callers pass Handle.ToInt32().
        ''' </summary>
        Private Declare Function ShowWindow Lib "user32" (ByVal hwnd As Integer, ByVal nCmdShow As Integer) As Integer

        Private Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer


        Private mParent As Control
        Private mColumnWidth As Integer
        Private mRowHeight As Integer
        Private mCurrentListViewItem As ListViewItem
        Private mClickedListViewItem As ListViewItem
        ''' <summary>
        ''' mLastLeft and mLastRight hold the screen X range of the cell last evaluated. Both are -1
        ''' when no tip is shown.
        ''' </summary>
        Private mLastLeft As Integer
        Private mLastRight As Integer
        Private mText As String
        Private mStringFormat As StringFormat
        ''' <summary>
        ''' This is cached from the owner the first time the form is shown and is not refreshed
        ''' afterwards.
        ''' </summary>
        Private mOwnerTopMost As Boolean

        Public Sub New(ByVal parent As TooltipListView)
            mParent = parent
            MyBase.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            MyBase.Font = parent.Font
            MyBase.StartPosition = FormStartPosition.Manual
            MyBase.ShowInTaskbar = False

            ' Top-left alignment with character trimming. Clearing FormatFlags leaves wrapping on,
            ' so long text breaks into lines within the measured width.
            Dim tooltipFormat As New StringFormat(System.Drawing.StringFormat.GenericDefault)
            With tooltipFormat
                .Alignment = StringAlignment.Near
                .LineAlignment = StringAlignment.Near
                .Trimming = StringTrimming.Character
                .FormatFlags = CType(0, StringFormatFlags)
            End With
            mStringFormat = tooltipFormat

            ' This starts the form in its parked 1x1 state. mOwnerTopMost is still False here, so
            ' only the bounds change.
            HideForm()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            GC.SuppressFinalize(Me)
            mCurrentListViewItem = Nothing
            mClickedListViewItem = Nothing
            mParent = Nothing
            If Not mStringFormat Is Nothing Then
                mStringFormat.Dispose()
                mStringFormat = Nothing
            End If
            ' The Owner link is cleared before base disposal so that the owning form no longer
            ' references this window.
            MyBase.Owner = Nothing
            MyBase.Dispose(disposing)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            Dim g As Graphics = e.Graphics

            Dim borderPen As Pen = New Pen(System.Drawing.Color.FromArgb(255, 249, 249, 32))
            ' A thin border is drawn first, then a vertical gradient fill, and finally the text
            ' inset by 4 px on the left and 1 px on top.
            g.DrawRectangle(borderPen, New Rectangle(Me.ClientRectangle.X, Me.ClientRectangle.Y + 1, Me.ClientRectangle.Width - 2, Me.ClientRectangle.Height - 2))
            borderPen.Dispose()
            Dim gradientBrush As New System.Drawing.Drawing2D.LinearGradientBrush(Me.ClientRectangle, _
                                                            System.Drawing.Color.FromArgb(255, 252, 252, 92), _
                                                            System.Drawing.Color.FromArgb(255, 252, 252, 249), _
                                                            System.Drawing.Drawing2D.LinearGradientMode.Vertical)
            g.FillRectangle(gradientBrush, _
                            New Drawing.Rectangle(ClientRectangle.X + 1, ClientRectangle.Y, ClientRectangle.Width - 1, ClientRectangle.Height - 1))
            gradientBrush.Dispose()

            Dim textBrush As New SolidBrush(Me.ForeColor)
            g.DrawString(mText, Me.Font, textBrush, New RectangleF(4, 1, Me.ClientSize.Width - 5, Me.ClientSize.Height - 3), mStringFormat)
            textBrush.Dispose()

        End Sub

        Private Sub ShowForm()
            ' The owner is looked up lazily, because the list may not be on a form yet when the
            ' constructor runs.
            If MyBase.Owner Is Nothing Then
                MyBase.Owner = mParent.FindForm()
                mOwnerTopMost = MyBase.Owner.TopMost
            End If
            Try
            If Not mOwnerTopMost Then
                ShowWindow(MyBase.Handle.ToInt32(), SW_SHOWNA)
            Else
                ShowWindow(MyBase.Handle.ToInt32(), SW_SHOWNA)
                ' With a topmost owner, the tip is made topmost first. The owner is then inserted
                ' directly behind the tip, using the tip's handle as hWndInsertAfter, so the tip
                ' stays above it.
                SetWindowPos(MyBase.Handle.ToInt32(), HWND_TOPMOST, 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE)
                SetWindowPos(MyBase.Owner.Handle.ToInt32(), MyBase.Handle.ToInt32(), 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE)
            End If
            Catch ex As TypeLoadException
                ' No user32 here (DllNotFound/EntryPointNotFound): show the tip through Windows Forms.
                MyBase.TopMost = mOwnerTopMost
                If Not MyBase.Visible Then MyBase.Show()
            End Try
        End Sub


        Private Sub HideForm()
            ' The form is never actually hidden; it shrinks to 1x1 just off-screen, and IsHidden
            ' tests for exactly that size.
            MyBase.Bounds = New Rectangle(-2, -2, 1, 1)
            If mOwnerTopMost Then
                Dim ownerHandle As System.IntPtr = MyBase.Owner.Handle
                Try
                ' This re-asserts the owner as topmost after ShowForm moved it behind the tip.
                SetWindowPos(ownerHandle.ToInt32(), HWND_TOPMOST, 0, 0, 0, 0, SWP_NOACTIVATE Or SWP_NOMOVE Or SWP_NOSIZE)
                Catch ex As TypeLoadException
                    ' No user32 here; the owner's TopMost was never changed, so there is nothing to restore.
                End Try
            End If
        End Sub

        Private ReadOnly Property IsHidden() As Boolean
            Get
                ' Any 1x1 size counts as hidden, whatever the position.
                If MyBase.Width = 1 AndAlso MyBase.Height = 1 Then
                    Return True
                End If
                Return False
            End Get
        End Property


        Public Sub ShowTooltipText(ByVal item As ListViewItem)

            Dim i As Integer
            Dim iSubItemPos As Point
            Dim iSubItemPosOffset As Point
            Dim itemText As String
            Dim columnOffset As Integer
            Dim pos As Point = Control.MousePosition
            ' If the cursor is still on the same item and inside the last cell's X range, the
            ' shown or absent tip stays as it is. This avoids re-measuring and flicker on every
            ' pixel of movement.
            If item Is mCurrentListViewItem AndAlso Not item Is Nothing Then
                If pos.X >= mLastLeft AndAlso pos.X <= mLastRight Then
                    Return
                End If
            End If

            If Not item Is Nothing Then
                If item Is mClickedListViewItem Then
                    Return
                End If
                mClickedListViewItem = Nothing
            End If
            mCurrentListViewItem = item

            If Not item Is Nothing Then
                Dim columnRect As Rectangle, subItemRect As Rectangle = item.Bounds
                ' Each column's screen rectangle is the item bounds shifted by the summed widths
                ' of the preceding columns. Example: with widths 100 and 80 and the cursor 150 px
                ' right of the item's left edge, column 0 covers 0..99 and misses, while column 1
                ' covers 100..179 and matches, giving i = 1.
                For Each header As ColumnHeader In item.ListView.Columns
                    columnRect = subItemRect
                    columnRect.Offset(New Point(columnOffset, 0))
                    iSubItemPos = item.ListView.PointToScreen(New Point(columnRect.X, columnRect.Y))
                    iSubItemPosOffset = New Point(iSubItemPos.X + header.Width - 1, iSubItemPos.Y)
                    If pos.X >= iSubItemPos.X AndAlso pos.X <= iSubItemPosOffset.X Then
                        Try
                            ' If the item has fewer subitems than columns, this throws and is
                            ' swallowed. itemText then stays Nothing and no tip is shown.
                            itemText = item.SubItems(i).Text
                            mColumnWidth = header.Width
                            mRowHeight = item.Bounds.Height
                        Catch
                        End Try
                        Exit For
                    End If
                    i = i + 1
                    columnOffset = columnOffset + header.Width
                Next

                ' When no column matched, these still hold the last column's range, because the
                ' loop leaves the last computed values behind.
                mLastLeft = iSubItemPos.X
                mLastRight = iSubItemPosOffset.X
            End If

            HideForm()

            ' VB string comparison treats Nothing as equal to "", so a missing text also skips the
            ' tip.
            If itemText <> "" Then
                Dim g As Graphics = item.ListView.CreateGraphics()
                Dim area As Rectangle = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
                ' The wrap width is the room from the cursor to the right edge of the primary
                ' working area, minus 25. Example: an area 1920 wide with the cursor at x 1500
                ' allows 395 px.
                Dim stringSize As SizeF = g.MeasureString(itemText, item.Font, area.Width - pos.X - 25, mStringFormat)
                g.Dispose()

                ' The tip appears only when the text is wider than the column minus 18 px.
                ' Example: in a 100 px column, text 90 px wide exceeds 82 and shows. The height is
                ' at least the row height plus 2.
                If stringSize.Width > mColumnWidth - 18 Then
                    If stringSize.Height < mRowHeight + 2 Then
                        stringSize.Height = mRowHeight + 2
                    End If
                    Dim tipBounds As New Rectangle(New Point(iSubItemPos.X, iSubItemPos.Y), New Size(CInt(stringSize.Width + 6), CInt(stringSize.Height)))
                    If i = 0 Then
                        If item.ListView.CheckBoxes Then
                            tipBounds.Offset(16, 0)
                        End If
                        If Not item.ImageList Is Nothing AndAlso item.ImageIndex <> -1 Then
                            tipBounds.Offset(item.ImageList.Images(item.ImageIndex).Width + 1, 0)
                        End If
                    End If
                    ' The final position is the cursor plus (16, 14) in screen coordinates.
                    tipBounds.X = Control.MousePosition.X + 16
                    tipBounds.Y = Control.MousePosition.Y + 14

                    Me.BackColor = System.Drawing.SystemColors.Info
                    Me.ForeColor = item.ForeColor
                    Me.Font = item.Font
                    ' The text is stored before showing, so the first paint already draws it.
                    ' Update then forces that paint immediately.
                    mText = itemText
                    ShowForm()
                    MyBase.Bounds = tipBounds
                    MyBase.Update()
                Else
                    itemText = ""
                End If
            End If

            If itemText = "" Then
                ' With the range reset, the same-item shortcut above no longer matches, so the
                ' next move re-evaluates the cell.
                mLastLeft = -1
                mLastRight = -1
            End If
        End Sub
    End Class


#End Region
End Class
