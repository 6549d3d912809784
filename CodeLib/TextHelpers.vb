''' <summary>
''' Small helpers for text splitting, right-to-left detection and colour and icon conversion used by
''' the controls. Each function stands alone and keeps no shared state.
''' </summary>
Friend Module TextHelpers

    ''' <summary>
    ''' Splits text on separator only outside quote nesting, trims each piece and strips the first
    ''' and last character of a piece that starts with openQuote. With separator ",", openQuote "("
    ''' and closeQuote ")", the text "a, (b,c), d" yields "a", "b,c" and "d". Empty text yields one
    ''' empty string.
    ''' </summary>
    Function SplitQuoted(ByVal text As String, ByVal separator As String, ByVal openQuote As String, ByVal closeQuote As String) As String()
        Dim rv As New ArrayList
        Dim i As Integer
        Dim depth As Integer
        Dim start As Integer
        For i = 0 To text.Length - 1
            Dim ch As String = text.Chars(i)
            ' Only single characters are compared, so a separator or quote longer than one
            ' character never matches.
            If ch = openQuote Then
                depth += 1
            ElseIf ch = closeQuote Then
                depth -= 1
            End If
            If ch = separator AndAlso depth = 0 Then
                Dim s As String = text.Substring(start, i - start).Trim
                If s.Length > 0 AndAlso s.Chars(0) = openQuote Then
                    s = s.Substring(1, s.Length - 2)
                End If
                rv.Add(s)
                start = i + 1
            End If
        Next
        ' After the loop i equals text.Length, so this takes everything after the last top-level
        ' separator.
        Dim lastPart As String = text.Substring(start, i - start).Trim
        If lastPart.Length > 0 AndAlso lastPart.Chars(0) = openQuote Then
            lastPart = lastPart.Substring(1, lastPart.Length - 2)
        End If
        rv.Add(lastPart)
        Return rv.ToArray(GetType(String))
    End Function

    Public Function IsRightToLeft(ByVal control As System.Windows.Forms.Control) As Boolean
        ' Inherit is resolved by walking up the parent chain; a control with no parent counts as
        ' left-to-right.
        Select Case control.RightToLeft
            Case RightToLeft.Yes
                Return True
            Case RightToLeft.No
                Return False
            Case RightToLeft.Inherit
                If Not control.Parent Is Nothing Then
                    Return IsRightToLeft(control.Parent)
                Else
                    Return False
                End If
        End Select
    End Function

    Public Function InvertColor(ByVal col As System.Drawing.Color) As Color
        ' Alpha is kept and each channel is mirrored, e.g. (200, 10, 0) becomes (55, 245, 255).
        Return Color.FromArgb(col.A, 255 - col.R, 255 - col.G, 255 - col.B)
    End Function

    Public Function IconToBitmap(ByVal TransparentColor As System.Drawing.Color, ByVal sourceIcon As Drawing.Icon) As Drawing.Bitmap
        Dim output As New Drawing.Bitmap(sourceIcon.Width, sourceIcon.Height, Drawing.Imaging.PixelFormat.Format32bppPArgb)
        Dim gfx As Drawing.Graphics = Drawing.Graphics.FromImage(output)
        Dim fillBrush As New Drawing.SolidBrush(Color.Black)
        Try
            gfx.FillRectangle(fillBrush, New Rectangle(0, 0, output.Width, output.Height))
        Finally
            fillBrush.Dispose()
        End Try
        ' The icon is drawn over a solid black fill, then black is made transparent, so pure black
        ' pixels in the icon become transparent as well.
        gfx.DrawIcon(sourceIcon, 0, 0)
        gfx.Dispose()
        output.MakeTransparent(Color.Black)
        Return output
    End Function

    Function ScaleBrightness(ByVal col As Color, ByVal value As Integer) As Color
        'value in %
        Dim factor As Double = value / 100
        Dim r As Integer
        Dim g As Integer
        Dim b As Integer

        ' Each channel is multiplied by value percent and capped at 255, e.g. value 150 turns R
        ' 200 into 300, capped to 255, while value 50 gives 100.
        r = CInt(col.R * factor)
        If r > 255 Then r = 255
        If g < 0 Then g = 0
        g = CInt(col.G * factor)
        If g > 255 Then g = 255
        If g < 0 Then g = 0
        b = CInt(col.B * factor)
        If b > 255 Then b = 255
        If b < 0 Then b = 0
        Return Color.FromArgb(col.A, r, g, b)

    End Function

End Module
