' Lets the user grab part of the screen as a JPEG and hand it to the main window. On load the form
' copies the whole screen into a bitmap and shows it maximized as its own background. Region mode
' lets the user drag a rectangle while a size label and a magnified view follow the cursor. Window
' mode first builds a list of visible top-level window rectangles, then highlights whichever one
' is under the cursor. Full mode takes the whole screen. Mouse-up cuts the selection out of the
' stored bitmap, saves it to a temporary file named by today's date, imports it into the main
' window, deletes the file and closes the form.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.IO
Imports CodeLib.Win32

''' <summary>
''' Full-screen frozen snapshot whose mouse handlers share the selection state in selRect; the
''' snapshot in screenImage must exist (from Load) before any mouse handler clones from it.
''' </summary>
Public Class CaptureForm


    Inherits Form
    ''' <summary>
    ''' Receives the captured image and the imported file when the capture finishes.
    ''' </summary>
    Private mainWindow As MainForm
    Private screenWidth As Integer
    Private screenHeight As Integer
    ''' <summary>
    ''' Raw GDI handles used only inside CaptureScreen; each is released there once screenImage
    ''' exists.
    ''' </summary>
    Private screenDc As IntPtr
    Private memDc As IntPtr
    Private hBitmap As IntPtr
    Private oldBitmap As IntPtr
    Private screenImage As Bitmap
    Private selectedImage As Bitmap     '被选中区域原图
    Private selRect As Rectangle         '截取区域
    Private oldSelRect As Rectangle         '截取区域原始状态
    Private screenRect As Rectangle         '屏幕截取区域
    Private oldScreenRect As Rectangle         '屏幕截取区域原始状态
    Private borderWidth As Integer         '截取区域的边的宽度
    Private startPoint As System.Drawing.Point      '所选中区域的左上角
    Private lastPoint As System.Drawing.Point
    Private backBrush As SolidBrush
    Private textBrush As SolidBrush
    Private textFont As Font                '文字字体
    Private textFormat As StringFormat
    ''' <summary>
    ''' WINDOWPLACEMENT entries in Z order from the top, filled once in Load and searched in that
    ''' order by MouseMove in Window mode.
    ''' </summary>
    Private windowList As ArrayList
    Public Enum CaptureKind
        Region 'Region capture
        Window 'Window capture
        FULL 'Full screen capture: a click takes the whole screen
    End Enum
    Private m_CaptureMode As CaptureKind
    Private pickerForm As ColorPickerForm
    ''' <summary>
    ''' Pixels of screenImage that the size label covered last time, so the next mouse move can
    ''' paint them back before drawing a new label.
    ''' </summary>
    Private labelBackup As Bitmap
    Private labelRect As Rectangle
    ''' <summary>
    ''' Magnification of the picker preview; the source area is the picture box size divided by
    ''' this.
    ''' </summary>
    Private zoomFactor As Integer
    Public Sub New(ByVal owner As MainForm)
        MyBase.New()
        InitializeComponent()
        mainWindow = owner
        zoomFactor = 4
        borderWidth = 3
        windowList = New ArrayList
        backBrush = New SolidBrush(Color.FromArgb(200, Color.LightYellow))
        textBrush = New SolidBrush(Color.Black)
        textFont = New Font("Tahoma", 8.25!)
        textFormat = New StringFormat
        ' The whole screen, and its inner edge, is the fallback highlight of a window capture.
        screenRect = New Rectangle(0, 0, Screen.PrimaryScreen.Bounds.Width, Screen.PrimaryScreen.Bounds.Height)
        ' Shrinks the screen by borderWidth on every side, e.g. a 1920x1080 screen gives
        ' (3,3,1914,1074); it is drawn as the second frame of the full-screen highlight.
        oldScreenRect = Rectangle.Inflate(screenRect, -borderWidth, -borderWidth)
        AddHandler Me.Load, AddressOf CaptureForm_Load
        AddHandler Me.KeyDown, AddressOf CaptureForm_KeyDown
        AddHandler Me.MouseDown, AddressOf CaptureForm_MouseDown
        AddHandler Me.MouseMove, AddressOf CaptureForm_MouseMove
        AddHandler Me.MouseUp, AddressOf CaptureForm_MouseUp
    End Sub

    Public Property CaptureMode() As CaptureKind
        Get
            Return m_CaptureMode
        End Get
        Set(ByVal value As CaptureKind)
            m_CaptureMode = value
            ' A full-screen capture takes the whole screen on the first click.
            If value = CaptureKind.FULL Then selRect = screenRect
        End Set
    End Property

    ''' <summary>
    ''' Captures the screen first, then prepares either the region tools or the window list, so
    ''' every later handler reads a finished snapshot.
    ''' </summary>
    Private Sub CaptureForm_Load(ByVal sender As Object, ByVal e As EventArgs)

        ' The pending messages are processed and the pause runs before CaptureScreen, so the
        ' snapshot is what the screen shows about half a second after Load starts.
        Application.DoEvents()
        Dim iSleep As Integer = 500

        Dim ptrWnd As IntPtr
        Dim oWp As New Win32.WINDOWPLACEMENT()
        Dim sb As Win32.STRINGBUFFER            '句柄对应的标题缓冲区
        System.Threading.Thread.Sleep(iSleep) 'Sleep 500 millisecond
        CaptureScreen()
        Me.BackgroundImage = screenImage
        Me.WindowState = FormWindowState.Maximized
        ' Only Region mode gets the picker; Window and Full mode both go through the window
        ' enumeration below.
        If m_CaptureMode = CaptureKind.Region Then
            Me.Cursor = Cursors.Cross
            '显示控制窗体
            pickerForm = New ColorPickerForm
            ' Hides the picker's group box area by shrinking the form by that height.
            pickerForm.Height -= pickerForm.GroupBox1.Height
            pickerForm.Show()
            ' The capture form is taken out of TopMost and refocused so the picker can stay
            ' visible while Escape and mouse input still reach this form.
            Me.TopMost = False
            Me.Focus()
        Else
            Me.Cursor = Cursors.WaitCursor
            ptrWnd = Win32.WindowsAPI.GetForegroundWindow() 'Get the top level window

            ' Walks down the Z order from the foreground window; GetNextWindow with 2 returns the
            ' next lower window, and the loop ends when it returns a zero handle.
            Do

                Win32.WindowsAPI.GetWindowPlacement(ptrWnd, oWp)   '获取窗口状态

                If Win32.WindowsAPI.IsWindowVisible(ptrWnd.ToInt32) Then '判断窗口是否可见
                    ' Keeps only windows whose normal rectangle starts at or right of the screen
                    ' origin and has positive size.
                    If oWp.rcNormalPosition.top >= 0 AndAlso oWp.rcNormalPosition.left >= 0 AndAlso oWp.rcNormalPosition.bottom > 0 AndAlso oWp.rcNormalPosition.right > 0 Then
                        If oWp.rcNormalPosition.top < oWp.rcNormalPosition.bottom AndAlso oWp.rcNormalPosition.left < oWp.rcNormalPosition.right Then
                            Win32.WindowsAPI.GetWindowText(ptrWnd, sb, 256)
                            ' A normal window with a title is added only if no window already
                            ' listed (that is, higher in Z order) fully contains its rectangle.
                            ' While the list is still empty this branch is skipped, so the first
                            ' such window reaches the last ElseIf and is added without the check.
                            If windowList.Count > 0 AndAlso oWp.showCmd.ToString() = "1" AndAlso sb.szText.ToString().Trim() <> "" Then    ' 窗口可见，且标题不为空 
                                Dim bFlag As Boolean = True
                                For Each rect As Win32.WINDOWPLACEMENT In windowList      '窗体遮盖

                                    '判断旧的窗口矩形是否遮盖新窗口矩形
                                    If oWp.rcNormalPosition.left >= rect.rcNormalPosition.left Then '左边缘不在旧窗口矩形范围
                                        If oWp.rcNormalPosition.right <= rect.rcNormalPosition.right Then ' 右边缘不在旧窗口矩形范围
                                            If oWp.rcNormalPosition.top >= rect.rcNormalPosition.top Then '上边缘不在旧窗口矩形范围
                                                If oWp.rcNormalPosition.bottom <= rect.rcNormalPosition.bottom Then '下边缘不在旧窗口矩形范围
                                                    bFlag = False
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                                If bFlag = True Then
                                    windowList.Add(oWp)
                                End If
                            ElseIf oWp.showCmd.ToString() = "3" AndAlso sb.szText.ToString().Trim() <> "" Then '窗口可见，最大化显示 
                                ' A maximized window's stored normal rectangle is not where it is
                                ' shown, so it is replaced by the form's top-left corner and the
                                ' primary working area size.
                                oWp.rcNormalPosition.top = Me.Top
                                oWp.rcNormalPosition.left = Me.Left
                                oWp.rcNormalPosition.bottom = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Height
                                oWp.rcNormalPosition.right = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea.Width
                                windowList.Add(oWp)  'Save window position
                            ElseIf oWp.showCmd.ToString() = "1" Then
                                windowList.Add(oWp)
                            End If
                        End If
                    End If
                End If
                ptrWnd = Win32.WindowsAPI.GetNextWindow(ptrWnd, 2)

            Loop Until ptrWnd.ToInt32() = 0

            Me.Cursor = Cursors.Arrow
        End If

    End Sub

    ''' <summary>
    ''' Copies the whole display into screenImage through a memory DC. The size comes from
    ''' GetDeviceCaps indexes 8 and 10 (horizontal and vertical resolution), and &amp;HCC0020 is the
    ''' plain source-copy raster operation.
    ''' </summary>
    Protected Sub CaptureScreen()
        Dim scrDc As String = "DISPLAY"
        Dim nullPtr As Object = Nothing
        Dim nullStr As String = ""
        screenDc = Win32.WindowsAPI.CreateDC(scrDc, nullStr, nullStr, nullPtr)
        memDc = Win32.WindowsAPI.CreateCompatibleDC(screenDc)
        screenWidth = Win32.WindowsAPI.GetDeviceCaps(screenDc.ToInt32(), 8)
        screenHeight = Win32.WindowsAPI.GetDeviceCaps(screenDc.ToInt32(), 10)
        hBitmap = Win32.WindowsAPI.CreateCompatibleBitmap(screenDc, screenWidth, screenHeight)
        oldBitmap = Win32.WindowsAPI.SelectObject(memDc, hBitmap)
        Win32.WindowsAPI.BitBlt(memDc, 0, 0, screenWidth, screenHeight, screenDc, 0, 0, &HCC0020)
        ' Selecting the old bitmap back detaches the captured bitmap from memDc and returns its
        ' handle, which FromHbitmap then reads.
        hBitmap = Win32.WindowsAPI.SelectObject(memDc, oldBitmap)
        Win32.WindowsAPI.DeleteDC(screenDc)
        Dim len As IntPtr = Win32.WindowsAPI.DeleteDC(memDc)
        ' FromHbitmap builds a GDI+ bitmap that does not depend on the handle, which is why the
        ' GDI bitmap is deleted straight after.
        screenImage = Bitmap.FromHbitmap(hBitmap)
        Dim ok As Boolean = Win32.WindowsAPI.DeleteObject(hBitmap)

    End Sub

    ''' <summary>
    ''' Escape abandons the capture with nothing saved; the label backup and picker are released
    ''' before the form closes.
    ''' </summary>
    Private Sub CaptureForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.Escape Then       'If press ESC key,quit capture
            If Not labelBackup Is Nothing Then
                labelBackup.Dispose()
            End If
            '隐藏控制窗体
            If Not pickerForm Is Nothing Then
                pickerForm.Close()
            End If
            Me.Cursor = Cursors.Default
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only Region mode starts a new zero-size selection anchored at the press point; Window and
    ''' Full mode keep the rectangle chosen by hovering or by the CaptureMode setter.
    ''' </summary>
    Private Sub CaptureForm_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        Select Case m_CaptureMode
            Case CaptureKind.Region
                selRect.Width = 0
                selRect.Height = 0
                selRect.X = e.X
                selRect.Y = e.Y
                startPoint.X = e.X
                startPoint.Y = e.Y
                Me.lastPoint = Me.startPoint
        End Select
    End Sub


    ''' <summary>
    ''' In Region mode this redraws the drag frame, the size label and the zoom preview. In Window
    ''' mode it moves the red highlight to the window under the cursor.
    ''' </summary>
    Private Sub CaptureForm_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        If m_CaptureMode = CaptureKind.Region Then
            If e.Button = MouseButtons.Left Then
                Dim thisForm As Form = CType(sender, Form)
                ' The dashed frame is drawn by XOR, so drawing the old rectangle again erases it;
                ' the second call at the end draws the updated one.
                ControlPaint.DrawReversibleFrame(thisForm.RectangleToScreen(selRect), Color.Black, FrameStyle.Dashed)
                selRect.Width = e.X - selRect.X
                selRect.Height = e.Y - selRect.Y
                Dim newGraph As Graphics = thisForm.CreateGraphics()
                If Not labelBackup Is Nothing Then
                    newGraph.DrawImage(labelBackup, labelRect)
                    labelBackup.Dispose()
                End If
                ' Shows absolute sizes, because dragging up or left makes width or height
                ' negative.
                Dim sizeText As String = IIf(selRect.Width < 0, 0 - selRect.Width, selRect.Width).ToString() & "x" & IIf(selRect.Height < 0, -selRect.Height, selRect.Height).ToString()
                Dim textSize As Size = newGraph.MeasureString(sizeText, textFont).ToSize()
                ' Centres the label on the selection centre. Example: selection (100,100) size
                ' 200x100 with a 40x13 label gives X = 100+100-20 = 180 and Y = 100+50-6 = 144,
                ' because CInt(6.5) rounds to the even 6.
                labelRect = New Rectangle(selRect.X + CInt(selRect.Width / 2) - CInt(textSize.Width / 2), selRect.Y + CInt(selRect.Height / 2) - CInt(textSize.Height / 2), textSize.Width, textSize.Height)
                Try
                    ' Clone throws when the label rectangle reaches outside the snapshot; the
                    ' label is then not drawn and no backup is kept for the next move.
                    labelBackup = screenImage.Clone(labelRect, PixelFormat.Format32bppArgb)
                    newGraph.FillRectangle(backBrush, labelRect)
                    newGraph.DrawString(sizeText, textFont, textBrush, labelRect.X, labelRect.Y, textFormat)
                Catch ex As Exception
                    labelBackup = Nothing
                End Try
                newGraph.Dispose()
                ControlPaint.DrawReversibleFrame(thisForm.RectangleToScreen(selRect), Color.Black, FrameStyle.Dashed)
            End If

            If Not pickerForm Is Nothing Then
                ' The preview source is the picture box size divided by zoomFactor, centred on the
                ' cursor. Example: a 160-wide box at factor 4 gives width 40 and X = e.X - 20;
                ' Inflate then makes it 42 wide at e.X - 21.
                Dim zoomRect As New Rectangle(CInt(e.X - pickerForm.PictureBox1.Width / zoomFactor + pickerForm.PictureBox1.Width / zoomFactor / 2), CInt(e.Y - pickerForm.PictureBox1.Height / zoomFactor + pickerForm.PictureBox1.Height / zoomFactor / 2), CInt(pickerForm.PictureBox1.Width / zoomFactor), CInt(pickerForm.PictureBox1.Height / zoomFactor))
                zoomRect.Inflate(1, 1)
                ' Keeps its value across calls: 0 means the picker sits at the top-left corner, 1
                ' at the top-right.
                Static moveState As Integer = 0
                ' When the cursor comes within 50 pixels of the picker's area (zoom width times
                ' factor), the picker jumps to the opposite top corner. The toggle in moveState
                ' stops it from bouncing on every move.
                If e.X - 50 <= pickerForm.Location.X + zoomRect.Width * zoomFactor AndAlso e.Y - 50 <= pickerForm.Location.Y + zoomRect.Height * zoomFactor AndAlso moveState = 0 Then
                    pickerForm.Location = New Point(Me.Width - pickerForm.Width, 0)
                    moveState = 1
                ElseIf e.X + 50 >= pickerForm.Location.X AndAlso e.Y - 50 <= pickerForm.Location.Y + zoomRect.Height * zoomFactor AndAlso moveState = 1 Then
                    pickerForm.Location = New Point(0, 0)
                    moveState = 0
                End If

                ' The unclamped position is kept so the offset applied by the clamping below can
                ' be passed into the preview drawing.
                Dim oldX As Integer = zoomRect.X
                Dim oldY As Integer = zoomRect.Y
                ' Pushes the source rectangle back inside the form so Clone from the snapshot does
                ' not throw near the edges.
                If zoomRect.Y <= 0 Then
                    zoomRect.Y = 0
                End If
                If zoomRect.Y + zoomRect.Height >= Me.Height Then
                    zoomRect.Y = Me.Height - zoomRect.Height
                End If
                If zoomRect.X <= 0 Then
                    zoomRect.X = 0
                End If
                If zoomRect.X + zoomRect.Width >= Me.Width Then
                    zoomRect.X = Me.Width - zoomRect.Width
                End If
                ' Holds the preview bitmap that the picture box showed until now; it is disposed
                ' only after the new one is assigned.
                Static lastZoom As Bitmap = Nothing
                If Not selectedImage Is Nothing Then
                    selectedImage.Dispose()
                End If
                selectedImage = screenImage.Clone(zoomRect, PixelFormat.Format32bppArgb)
                pickerForm.PictureBox1.Image = selectedImage
                Dim zoomImage As New Bitmap(zoomRect.Width, zoomRect.Height)
                Dim zoomGraph As Graphics = Graphics.FromImage(zoomImage)
                ' Draws the clipped source shifted by the clamping offset, so near an edge the
                ' preview moves instead of recentring.
                zoomGraph.DrawImage(selectedImage, New Rectangle(zoomRect.X - oldX, zoomRect.Y - oldY, zoomImage.Width, zoomImage.Height), 0, 0, zoomRect.Width, zoomRect.Height, GraphicsUnit.Pixel)
                pickerForm.PictureBox1.Image = zoomImage
                If Not lastZoom Is Nothing Then
                    lastZoom.Dispose()
                End If
                lastZoom = zoomImage
                zoomGraph.Dispose()
                pickerForm.Invalidate()
            End If
        ElseIf m_CaptureMode = CaptureKind.Window Then
            Dim bFound As Boolean = False
            ' The first listed rectangle that contains the cursor wins, which is the highest one
            ' in Z order.
            For Each wp As Win32.WINDOWPLACEMENT In windowList
                Dim outerRect As New Rectangle(wp.rcNormalPosition.left, wp.rcNormalPosition.top, wp.rcNormalPosition.right - wp.rcNormalPosition.left, wp.rcNormalPosition.bottom - wp.rcNormalPosition.top)
                Dim innerRect As New Rectangle(wp.rcNormalPosition.left + borderWidth, wp.rcNormalPosition.top + borderWidth, wp.rcNormalPosition.right - wp.rcNormalPosition.left - borderWidth * 2, wp.rcNormalPosition.bottom - wp.rcNormalPosition.top - borderWidth * 2)
                If e.X >= wp.rcNormalPosition.left AndAlso e.X <= wp.rcNormalPosition.right AndAlso e.Y >= wp.rcNormalPosition.top AndAlso e.Y <= wp.rcNormalPosition.bottom Then
                    ' XOR frames: the first two calls erase the previous outer and inner frames,
                    ' the next two draw the new pair. Nothing is redrawn while the cursor stays
                    ' over the same window.
                    If Not outerRect.Equals(selRect) Then
                        ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(selRect), Color.Red, FrameStyle.Thick)
                        ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(oldSelRect), Color.Red, FrameStyle.Thick)
                        ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(outerRect), Color.Red, FrameStyle.Thick)
                        ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(innerRect), Color.Red, FrameStyle.Thick)
                        selRect = outerRect
                        oldSelRect = innerRect
                    End If
                    bFound = True
                    Exit For
                End If
            Next
            ' Outside every listed window the highlight falls back to the whole screen, using the
            ' same erase-then-draw pairing.
            If Not bFound Then
                If Not screenRect.Equals(selRect) Then
                    ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(selRect), Color.Red, FrameStyle.Thick)
                    ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(oldSelRect), Color.Red, FrameStyle.Thick)
                    ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(screenRect), Color.Red, FrameStyle.Thick)
                    ControlPaint.DrawReversibleFrame(Me.RectangleToScreen(oldScreenRect), Color.Red, FrameStyle.Thick)
                    selRect = screenRect
                    oldSelRect = oldScreenRect
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Finishes the capture in every mode. Region mode first checks the dragged rectangle and may
    ''' return, leaving the form open for another drag.
    ''' </summary>
    Private Sub CaptureForm_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        If m_CaptureMode = CaptureKind.Region Then
            ' Turns a drag up or left into a positive rectangle. Example: X=300, Width=-120
            ' becomes X=180, Width=120.
            If selRect.Width <= 0 Then
                selRect.X = selRect.X + selRect.Width
                selRect.Width = 0 - Me.selRect.Width
            End If
            If selRect.Height <= 0 Then
                selRect.Y = selRect.Y + selRect.Height
                selRect.Height = 0 - selRect.Height
            End If
            ' Selections 10 pixels or less in either direction are ignored so the user can drag
            ' again.
            If selRect.Width <= 10 OrElse selRect.Height <= 10 Then
                Exit Sub
            End If
            ' Also ignores the release when it lies 10 or more pixels left of or above the
            ' normalized selection.
            If (e.X + 10) <= Me.selRect.X OrElse (e.Y + 10) <= Me.selRect.Y Then
                Exit Sub
            End If
            If Not labelBackup Is Nothing Then
                labelBackup.Dispose()
            End If
            '隐藏控制窗体
            If Not pickerForm Is Nothing Then
                pickerForm.Close()
            End If
        End If

        If Not screenImage Is Nothing Then
            Dim captured As Bitmap
            Dim thisForm As Form = CType(sender, Form)
            Dim newGraph As Graphics = thisForm.CreateGraphics()
            Dim myPen As New Pen(Color.Blue, 1)
            If m_CaptureMode = CaptureKind.Region Then
                ' Erases the last dashed drag frame before the blue outline is drawn in its place.
                ControlPaint.DrawReversibleFrame(thisForm.RectangleToScreen(selRect), Color.Black, FrameStyle.Dashed)
            End If
            newGraph.DrawRectangle(myPen, Me.selRect)

            '将所选择的图片区域保存到文件,文件名由当前日期构成
            Dim sFileName As String = Now.ToString("yyyyMMdd")
            sFileName = sFileName + ".jpg"
            Dim saved As Boolean = False
            Try
                ' Cuts from the frozen snapshot, not the live screen. If Clone or the save throws,
                ' the message box reports it and saved stays False, so nothing is imported or
                ' deleted.
                captured = screenImage.Clone(selRect, PixelFormat.Format32bppArgb)
                ' Quality comes from the VB registry settings under the LibraryConfig.Passphrase
                ' key, default "75"; a stored value that is not a number makes CInt throw into the
                ' same Catch.
                LibraryConfig.SaveJpeg(captured, sFileName, CInt(GetSetting(LibraryConfig.Passphrase, "Settings", "Quality", "75")))
                saved = True
            Catch ex As Exception
                MessageBox.Show(ex.ToString, "Capture error!!", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Try

            newGraph.Dispose()
            ' The dated file is only a carrier: it is imported into the main window and then
            ' deleted. A file that already had this name is overwritten and then removed.
            If saved AndAlso File.Exists(sFileName) Then
                mainWindow.PictureBox1.Image = captured
                Me.mainWindow.ImportPicture(sFileName)
                File.Delete(sFileName)
            End If

            ' Pauses for half a second with the blue outline on screen before the form closes.
            System.Threading.Thread.Sleep(500)
        End If
        Me.Cursor = Cursors.Default
        Me.Close()

    End Sub


End Class
