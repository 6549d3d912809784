' Stand-in for System.ComponentModel.Design.ByteViewer (System.Design): under Mono its SetBytes
' and SetDisplayMode throw NotImplementedException. ViewerForm's "New ByteViewer" makes this
' subclass, which draws the visible lines of the Ansi, Hexdump or Unicode view itself.
Public Class ByteViewer
    Inherits System.ComponentModel.Design.ByteViewer

    ''' <summary>
    ''' Starts empty so PaintLines and GetBytes work before SetBytes is first called; an empty array
    ''' draws no lines.
    ''' </summary>
    Private _bytes() As Byte = New Byte() {}
    Private _mode As System.ComponentModel.Design.DisplayMode = System.ComponentModel.Design.DisplayMode.Hexdump
    ''' <summary>
    ''' Render sets this to Nothing in Hexdump mode, which tells LineAt and PaintLines to build
    ''' lines from _bytes instead.
    ''' </summary>
    Private _lines() As String = New String() {}
    Private ReadOnly _canvas As New PictureBox
    Private ReadOnly _scroll As New VScrollBar
    Private ReadOnly _font As New Font(FontFamily.GenericMonospace, 9)

    Public Sub New()
        ' Removes whatever child controls the base constructor added, so only the canvas and the
        ' scroll bar are laid out.
        Controls.Clear()
        _canvas.BackColor = SystemColors.Window
        Controls.Add(_canvas)
        Controls.Add(_scroll)
        AddHandler _canvas.Paint, AddressOf PaintLines
        AddHandler _scroll.ValueChanged, AddressOf ScrollMoved
        AddHandler _canvas.MouseWheel, AddressOf WheelTurned
    End Sub

    Private Sub ScrollMoved(ByVal sender As Object, ByVal e As EventArgs)
        _canvas.Invalidate()
    End Sub

    Private Sub WheelTurned(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' A wheel turn away from the user (Delta 120) gives Sign 1, so ScrollBy(-3) moves three
        ' lines toward the start.
        ScrollBy(-Math.Sign(e.Delta) * 3)
    End Sub

    ' Mono's OnLayout, OnPaint and OnKeyDown throw too: the lines fill the view left of the
    ' scroll bar, and the arrow and page keys scroll.
    Protected Overrides Sub OnLayout(ByVal e As LayoutEventArgs)
        Dim width As Integer = SystemInformation.VerticalScrollBarWidth
        _canvas.SetBounds(0, 0, Math.Max(0, ClientSize.Width - width), ClientSize.Height)
        _scroll.SetBounds(Math.Max(0, ClientSize.Width - width), 0, width, ClientSize.Height)
    End Sub

    ''' <summary>
    ''' Left empty so base painting never runs; every line is drawn by PaintLines on the canvas.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    End Sub

    Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
        ' The number of whole lines that fit, at least 1 so a very short canvas still pages; a
        ' 300-pixel canvas with 15-pixel lines gives 20.
        Dim page As Integer = Math.Max(1, _canvas.Height \ _font.Height)
        Select Case e.KeyCode
            Case Keys.Up : ScrollBy(-1)
            Case Keys.Down : ScrollBy(1)
            Case Keys.PageUp : ScrollBy(-page)
            Case Keys.PageDown : ScrollBy(page)
        End Select
    End Sub

    Private Sub ScrollBy(ByVal lines As Integer)
        ' Clamped into 0..Maximum, because assigning a Value outside that range throws.
        _scroll.Value = Math.Max(0, Math.Min(_scroll.Maximum, _scroll.Value + lines))
    End Sub

    Public Overrides Sub SetBytes(ByVal bytes() As Byte)
        _bytes = bytes
        Render()
    End Sub

    Public Overrides Function GetBytes() As Byte()
        Return _bytes
    End Function

    Public Overrides Sub SetDisplayMode(ByVal mode As System.ComponentModel.Design.DisplayMode)
        _mode = mode
        Render()
    End Sub

    Public Overrides Function GetDisplayMode() As System.ComponentModel.Design.DisplayMode
        Return _mode
    End Function

    ''' <summary>
    ''' Hexdump lines are made when drawn (16 bytes a line: offset, hex and printable ASCII); the
    ''' Ansi and Unicode views decode the bytes once and split them at line breaks.
    ''' </summary>
    Private Sub Render()
        If _mode = System.ComponentModel.Design.DisplayMode.Hexdump Then
            _lines = Nothing
            ' Line count rounds up: 33 bytes give (33 + 15) \ 16 = 3 lines, so Maximum is 2; no
            ' bytes give 0.
            _scroll.Maximum = Math.Max(0, (_bytes.Length + 15) \ 16 - 1)
        Else
            Dim text As String
            If _mode = System.ComponentModel.Design.DisplayMode.Unicode Then
                text = System.Text.Encoding.Unicode.GetString(_bytes)
            Else
                text = System.Text.Encoding.Default.GetString(_bytes)
            End If
            ' CRLF becomes LF first, so a Windows line break splits once instead of leaving a
            ' stray CR on each line.
            _lines = Printable(text).Replace(vbCrLf, vbLf).Split(ControlChars.Lf)
            _scroll.Maximum = Math.Max(0, _lines.Length - 1)
        End If
        ' Every new content or mode starts at its first line.
        _scroll.Value = 0
        _canvas.Invalidate()
    End Sub

    Private Function LineAt(ByVal index As Integer) As String
        If Not _lines Is Nothing Then Return _lines(index)
        Dim offset As Integer = index * 16
        ' The last line can be short: 20 bytes at index 1 give offset 16 and count 4.
        Dim count As Integer = Math.Min(16, _bytes.Length - offset)
        Dim chars(count - 1) As Char
        For i As Integer = 0 To count - 1
            chars(i) = "."c
            If _bytes(offset + i) >= 32 AndAlso _bytes(offset + i) < 127 Then chars(i) = ChrW(_bytes(offset + i))
        Next
        ' 48 is 16 bytes times three characters ("41 "), so the ASCII column stays aligned on a
        ' short last line.
        Return offset.ToString("X8") & "  " & BitConverter.ToString(_bytes, offset, count).Replace("-", " ").PadRight(48) & "  " & New String(chars)
    End Function

    Private Shared Function Printable(ByVal text As String) As String
        Dim chars() As Char = text.ToCharArray()
        For i As Integer = 0 To chars.Length - 1
            ' LF and CR are kept so Render can still split at them; all other control characters
            ' show as dots.
            If Char.IsControl(chars(i)) AndAlso chars(i) <> ControlChars.Lf AndAlso chars(i) <> ControlChars.Cr Then chars(i) = "."c
        Next
        Return New String(chars)
    End Function

    Private Sub PaintLines(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim total As Integer = (_bytes.Length + 15) \ 16
        If Not _lines Is Nothing Then total = _lines.Length
        Dim y As Integer = 0
        Dim index As Integer = _scroll.Value
        ' Only the lines from the scroll position down to the canvas bottom are drawn.
        While y < _canvas.Height AndAlso index < total
            e.Graphics.DrawString(LineAt(index), _font, SystemBrushes.WindowText, 2, y)
            y += _font.Height
            index += 1
        End While
    End Sub

End Class
