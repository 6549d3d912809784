''' <summary>
''' Paints a caption-style label: the whole control is filled with the right color, and when an
''' image is assigned a horizontal gradient strip from the left color to the right color is drawn
''' behind the text, with the image at its start. Optional border lines and then the text are drawn
''' on top. UpdateGradient keeps the text rectangle mRect in step with the control's size and
''' whether an ImageList is set. OnPaint draws the text into mRect, so size and color changes call
''' UpdateGradient before the control repaints.
''' </summary>
Public Class GradientLabel

    Private _leftColor As Color
    Private _rightColor As Color
    Private lgBrush As Drawing2D.LinearGradientBrush
    Private gradientBounds As Rectangle
    Private mRect As RectangleF
    Private m_CaptionBorder As Boolean


    Public Sub New()
        ' This call is required by the Windows.Forms Form Designer.
        InitializeComponent()

        ' Gives mRect a non-empty starting value in case UpdateGradient skips its body while Width
        ' or Height is still zero.
        mRect = New RectangleF(0, 0, 1, 1)
        _leftColor = SystemColors.ActiveCaption
        _rightColor = SystemColors.Control
        ForeColor = SystemColors.ActiveCaptionText
        UpdateGradient()
    End Sub


    ''' <summary>
    ''' Left empty because OnPaint fills the full control with the right color itself, so the base
    ''' background fill is not needed.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim g As Graphics = e.Graphics
        Dim sb As New SolidBrush(_rightColor)


        g.FillRectangle(sb, 0, 0, Width, Height)
        sb.Dispose()

        If Not ImageList Is Nothing And ImageIndex >= 0 Then
            Dim textSize As SizeF = e.Graphics.MeasureString(Me.Text, Font, 10000)
            Dim LabelWidth As Int32
            ' The strip is the text width plus 80, limited to the control width minus 20. For
            ' example, text 100 wide gives 180, and in a 150-wide control 180 - 20 > 150, so it
            ' becomes 130.
            LabelWidth = textSize.Width + 80
            If LabelWidth - 20 > Me.Width Then
                LabelWidth = Me.Width - 20
            End If

            ' The brush uses the same rectangle as the fill, so the gradient runs exactly from the
            ' left color at x = 1 to the right color at the strip's end.
            Dim gb As New Drawing2D.LinearGradientBrush(New Rectangle(1, 4, LabelWidth, Me.Height - 7), _leftColor, _rightColor, Drawing2D.LinearGradientMode.Horizontal)
            Try
                e.Graphics.FillRectangle(gb, 1, 4, LabelWidth, Me.Height - 7)
            Finally
                gb.Dispose()
            End Try

            If Not m_CaptionBorder Then
                Dim cp As New Pen(SystemColors.Control)
                Try
                    ' Without a caption border, frames the 19-pixel-wide image area in the Control
                    ' color.
                    e.Graphics.DrawRectangle(cp, 2, 2, 19, Me.Height - 5)
                Finally
                    cp.Dispose()
                End Try
            End If

            ' The image sits at (4,4), inside the 20-pixel text offset that UpdateGradient adds
            ' when an ImageList is present.
            e.Graphics.DrawImage(ImageList.Images(ImageIndex), 4, 4)
        End If

        'Border
        Dim WhitePen As Pen = New Pen(ControlPaint.LightLight(SystemColors.ControlText))
        Dim csize As Size = Me.ClientSize
        Dim h As Integer = 3
        Dim w As Integer = csize.Width
        ' With a height of 30, ih is 24, so the horizontal lines fall at y = 3 and y = 27 and the
        ' side lines run from y = 4 to y = 26.
        Dim ih As Integer = csize.Height - h * 2
        If m_CaptionBorder Then
            e.Graphics.DrawLine(WhitePen, 1, h, w - 2, h)
            e.Graphics.DrawLine(WhitePen, 1, ih + 3, w - 2, ih + 3)
            e.Graphics.DrawLine(WhitePen, 0, h + 1, 0, ih + 2)
            e.Graphics.DrawLine(WhitePen, w - 1, h + 1, w - 1, ih + 2)
        End If
        WhitePen.Dispose()

        Dim tb As New SolidBrush(ForeColor)
        Try
            e.Graphics.DrawString(Me.Text, Font, tb, mRect)
        Finally
            tb.Dispose()
        End Try

    End Sub

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        Me.Invalidate(Me.ClientRectangle, False)
        UpdateGradient()
    End Sub

    Protected Sub UpdateGradient()
        If Not lgBrush Is Nothing Then lgBrush.Dispose()

        Dim w As Int32 = Me.Width, h As Int32 = 0
        Dim x As Int32 = 0
        ' h is still 0 here, so this only tests for a positive width and height; at zero size the
        ' previous mRect is kept.
        If (w > h) And (Me.Height > 0) Then

            x = 2
            h = 5
            If Not ImageList Is Nothing Then
                x = x + 20
            End If
            ' With an ImageList assigned, text starts at (22,5), otherwise at (2,5).
            mRect = New RectangleF(0 + x, 0 + h, Me.Width, Me.Height)
            gradientBounds = New Rectangle(0, 0, Me.Width, Me.Height)
            lgBrush = New Drawing2D.LinearGradientBrush(gradientBounds, _leftColor, _rightColor, Drawing2D.LinearGradientMode.Horizontal)


        End If
    End Sub


    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The color on the left-hand side of the gradient")> Public Property LeftColor() As Color

        Get
            Return _leftColor
        End Get

        Set(ByVal Value As Color)

            _leftColor = Value
            ' Recomputes the gradient before invalidating, so the next paint uses the new color.
            UpdateGradient()
            Me.Invalidate()

        End Set

    End Property
    Public Property CaptionBorder() As Boolean
        Get
            Return m_CaptionBorder
        End Get

        Set(ByVal Value As Boolean)
            m_CaptionBorder = Value
        End Set

    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("The color on the right-hand side of the gradient")> Public Property RightColor() As Color

        Get

            Return _rightColor

        End Get

        Set(ByVal Value As Color)

            _rightColor = Value
            UpdateGradient()
            Me.Invalidate()

        End Set

    End Property
    Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
        MyBase.OnTextChanged(e)
        ' Force repaint to avoid seeing garbage on screen.
        Invalidate(ClientRectangle, False)
        Try
            ' Paints the invalidated area at once instead of waiting for the next paint message;
            ' any exception from it is caught and ignored.
            Update()
        Catch ex As Exception

        End Try
    End Sub

End Class
