Imports System.Drawing.Drawing2D

''' <summary>
''' Separator line of the login and connection dialogs: a line LineWidth pixels thick across the
''' middle of the control, blending from StartColor to EndColor (plain StartColor when
''' UseGradientInterpolation is off). LoginForm.Designer.vb knows it as XpLine, ConnectionDialog
''' and LoginForm.NoProfile.Designer.vb as GradientLine.
''' </summary>
Public Class XpLine
    Inherits System.Windows.Forms.Control

    Public Enum eLineDirection
        HorizontalLeftToRight
        VerticalTopToBottom
    End Enum

    Private m_LineDirection As eLineDirection
    Private m_StartColor As Color = SystemColors.ControlDarkDark
    Private m_EndColor As Color = SystemColors.ControlLight
    Private m_LineWidth As Integer = 1
    Private m_UseGradientInterpolation As Boolean = True

    Public Sub New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        TabStop = False
    End Sub

    Public Property _LineDirection() As eLineDirection
        Get
            Return m_LineDirection
        End Get
        Set(ByVal Value As eLineDirection)
            m_LineDirection = Value
            Invalidate()
        End Set
    End Property

    Public Property StartColor() As Color
        Get
            Return m_StartColor
        End Get
        Set(ByVal Value As Color)
            m_StartColor = Value
            Invalidate()
        End Set
    End Property

    Public Property EndColor() As Color
        Get
            Return m_EndColor
        End Get
        Set(ByVal Value As Color)
            m_EndColor = Value
            Invalidate()
        End Set
    End Property

    Public Property LineWidth() As Integer
        Get
            Return m_LineWidth
        End Get
        Set(ByVal Value As Integer)
            m_LineWidth = Value
            Invalidate()
        End Set
    End Property

    Public Property UseGradientInterpolation() As Boolean
        Get
            Return m_UseGradientInterpolation
        End Get
        Set(ByVal Value As Boolean)
            m_UseGradientInterpolation = Value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim vertical As Boolean = (m_LineDirection = eLineDirection.VerticalTopToBottom)
        Dim line As Rectangle
        If vertical Then
            line = New Rectangle((Width - m_LineWidth) \ 2, 0, m_LineWidth, Height)
        Else
            line = New Rectangle(0, (Height - m_LineWidth) \ 2, Width, m_LineWidth)
        End If
        If line.Width <= 0 OrElse line.Height <= 0 Then Return

        Dim brush As Brush
        If m_UseGradientInterpolation Then
            Dim mode As LinearGradientMode = LinearGradientMode.Horizontal
            If vertical Then mode = LinearGradientMode.Vertical
            brush = New LinearGradientBrush(line, m_StartColor, m_EndColor, mode)
        Else
            brush = New SolidBrush(m_StartColor)
        End If
        e.Graphics.FillRectangle(brush, line)
        brush.Dispose()
    End Sub
End Class

''' <summary>
''' The same line under its other name, with the direction names its designers use (Horizontal is
''' HorizontalLeftToRight, Vertical is VerticalTopToBottom).
''' </summary>
Public Class GradientLine
    Inherits XpLine

    Public Enum LineDirection
        Horizontal
        Vertical
    End Enum
End Class
