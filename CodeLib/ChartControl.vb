Imports System.Drawing.Drawing2D

''' <summary>
''' The chart on MainForm's panelMain: paints the slices of its Data with a PieChart.
''' </summary>
Public Class ChartControl
    Inherits System.Windows.Forms.Control

    Private m_Data As ChartData
    Private m_Chart As ChartBase

    Public Sub New()
        SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer, True)
        Data = New ChartData
    End Sub

    Public Property Data() As ChartData
        Get
            Return m_Data
        End Get
        Set(ByVal Value As ChartData)
            m_Data = Value
            m_Chart = New PieChart(Value)
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        m_Chart.Draw(e.Graphics, ClientSize.Width, ClientSize.Height, Font, ForeColor)
    End Sub
End Class

''' <summary>
''' What a chart shows: its slices and their total.
''' </summary>
Public Class ChartData
    Private m_List As New ArrayList
    Private m_Palette As New ColorPalette

    Public ReadOnly Property List() As ArrayList
        Get
            Return m_List
        End Get
    End Property

    Public ReadOnly Property TotalValue() As Integer
        Get
            Dim total As Integer = 0
            For Each slice As PieSlice In m_List
                total += slice.Value
            Next
            Return total
        End Get
    End Property

    ''' <summary>
    ''' Adds a slice coloured from the palette in turn.
    ''' </summary>
    Public Function Add(ByVal label As String, ByVal value As Integer) As PieSlice
        Dim slice As New PieSlice(label, value, m_Palette.GetColor(m_List.Count))
        m_List.Add(slice)
        Return slice
    End Function
End Class

''' <summary>
''' How far an expanded slice moves out of the chart, in pixels.
''' </summary>
Friend Class SliceLayout
    Public Shared ExpandSize As Integer = 10
End Class

''' <summary>
''' Renderer of a chart of a ChartData (m_Parent): a kind of chart gives its area, lays the slices
''' out and draws one slice, or the chart without data.
''' </summary>
Friend MustInherit Class ChartBase
    Protected m_Parent As ChartData

    Public Sub New(ByVal data As ChartData)
        m_Parent = data
    End Sub

    Public MustOverride Sub LayoutItems(ByVal TotalRectangle As Rectangle)
    Public MustOverride Sub DrawShape(ByVal g As Graphics, ByVal objBrush As Brush, ByVal drawRect As Rectangle, ByVal curSlice As PieSlice)
    Public MustOverride Sub DrawEmptyChart(ByVal g As Graphics, ByVal TotalRectangle As Rectangle)
    Public MustOverride Function GetChartRectangle(ByVal width As Integer, ByVal height As Integer) As Rectangle

    ''' <summary>
    ''' Draws the chart into a width x height area, ChartDefaults.Spacing in from its edges: each
    ''' slice in its colour (lit when the mouse is over it, moved out when expanded), then the
    ''' labels at the slice centres.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, ByVal width As Integer, ByVal height As Integer, ByVal font As Font, ByVal textColor As Color)
        Dim chart As Rectangle = GetChartRectangle(width, height)
        chart.Inflate(-ChartDefaults.Spacing, -ChartDefaults.Spacing)
        If m_Parent.TotalValue = 0 Then
            DrawEmptyChart(g, chart)
            Return
        End If
        LayoutItems(chart)
        g.SmoothingMode = SmoothingMode.AntiAlias

        For Each slice As PieSlice In m_Parent.List
            Dim drawRect As Rectangle = chart
            If slice.IsExpanded Then drawRect.Offset(slice.ExpandOffset)
            Dim fill As New SolidBrush(If(slice.IsOver, slice.HighlightColor, slice.Color))
            DrawShape(g, fill, drawRect, slice)
            fill.Dispose()
        Next

        Dim centred As New StringFormat
        centred.Alignment = StringAlignment.Center
        centred.LineAlignment = StringAlignment.Center
        Dim text As New SolidBrush(textColor)
        For Each slice As PieSlice In m_Parent.List
            If slice.Value > 0 Then g.DrawString(slice.Label, font, text, slice.CenterPoint.X, slice.CenterPoint.Y, centred)
        Next
        text.Dispose()
        centred.Dispose()
    End Sub
End Class
