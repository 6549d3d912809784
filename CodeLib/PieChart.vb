' Lays out and draws pie slices over ChartBase. LayoutItems must run before drawing: it turns each
' slice's share of the parent's total into a start angle, sweep, center point and expand offset,
' and DrawShape fills a pie from the angles. GetChartRectangle centers a square in the area.
Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

Friend Class PieChart
    Inherits ChartBase

    Public Sub New(ByVal data As ChartData)
        MyBase.New(data)

    End Sub
    Public Overrides Sub LayoutItems(ByVal TotalRectangle As Rectangle)

        ' Areas one pixel wide or high leave the slices unchanged.
        If TotalRectangle.Width <= 1 Or TotalRectangle.Height <= 1 Then
            Return
        End If
        Dim curSlice As PieSlice
        Dim StartValue As Single = 0
        Dim SweepValue As Single = 0

        For Each curSlice In m_Parent.List
            ' A value of 25 out of a total of 100 sweeps 90 degrees.
            SweepValue = curSlice.Value * 360 / CType(m_Parent.TotalValue, Single)

            ' The rim point at the slice's middle angle, made relative to the center.
            Dim OffsetPoint As Point = GetPoint(StartValue + SweepValue / 2, TotalRectangle.Width, TotalRectangle.Height)
            OffsetPoint.X = OffsetPoint.X - CType(TotalRectangle.Width / 2, Integer)
            OffsetPoint.Y = OffsetPoint.Y - CType(TotalRectangle.Height / 2, Integer)

            ' Scales the direction so its larger component equals SliceLayout.ExpandSize; an
            ' offset of (50, 0) with size 10 becomes (10, 0).
            Dim Scale As Single = CType(SliceLayout.ExpandSize, Single) / Math.Max(Math.Abs(OffsetPoint.X), Math.Abs(OffsetPoint.Y))
            OffsetPoint.X = CType(OffsetPoint.X * Scale, Integer)
            OffsetPoint.Y = CType(OffsetPoint.Y * Scale, Integer)

            curSlice.ExpandOffset = OffsetPoint

            Dim CenterPoint As Point = GetPoint(StartValue + SweepValue / 2, TotalRectangle.Width, TotalRectangle.Height)
            ' Halfway between the center and the rim point, moved by the rectangle's origin.
            CenterPoint.X = CType(((TotalRectangle.Right - TotalRectangle.Left) / 2 + CenterPoint.X) / 2, Integer) + TotalRectangle.Left
            CenterPoint.Y = CType(((TotalRectangle.Bottom - TotalRectangle.Top) / 2 + CenterPoint.Y) / 2, Integer) + TotalRectangle.Top
            curSlice.CenterPoint = CenterPoint
            curSlice.StartPos = StartValue
            curSlice.SweepSize = SweepValue

            StartValue += SweepValue

        Next
    End Sub

    Public Overrides Sub DrawShape(ByVal g As Graphics, ByVal objBrush As Brush, _
     ByVal drawRect As Rectangle, ByVal curSlice As PieSlice)

        If drawRect.Width > 1 And drawRect.Height > 1 Then
            g.FillPie(objBrush, drawRect, curSlice.StartPos, curSlice.SweepSize)
        End If

    End Sub
    Public Overrides Sub DrawEmptyChart(ByVal g As Graphics, ByVal TotalRectangle As Rectangle)
        If TotalRectangle.Width > 1 And TotalRectangle.Height > 1 Then
            Dim objPen As New Pen(Color.DarkGray)
            Try
                g.DrawEllipse(objPen, TotalRectangle)
            Finally
                objPen.Dispose()
            End Try
        End If
    End Sub

    Public Overrides Function GetChartRectangle(ByVal width As Integer, ByVal height As Integer) As Rectangle
        Dim chartWidth As Integer 'pie size
        Dim adjWidth As Integer
        Dim adjHeight As Integer 'remaining space left or right
        ' The smaller side sets the square and the leftover is split evenly; 300 by 200 gives a
        ' 200 square at (50, 0).
        chartWidth = CType(System.Math.Min(width, height), Integer)
        adjWidth = CType(((width - chartWidth) / 2), Integer)
        adjHeight = CType(((height - chartWidth)) / 2, Integer)
        Dim ChartRect As New Rectangle(adjWidth, adjHeight, chartWidth, chartWidth)
        Return ChartRect
    End Function

    ''' <summary>
    ''' Rotates (width/2, 0) by value degrees and adds the center; 90 degrees in 100 by 100 gives
    ''' (50, 100), clockwise on screen like FillPie.
    ''' </summary>
    Private Function GetPoint(ByVal value As Single, ByVal width As Integer, ByVal height As Integer) As Point
        Dim consPoint As New Point(CType(width / 2, Integer), 0)
        Dim consAngle As Double = (Math.PI * 2 * value) / 360
        Dim pnt1 As New Point
        pnt1.X = CType((Math.Cos(consAngle) * consPoint.X - Math.Sin(consAngle) * consPoint.Y + width / 2), Integer)
        pnt1.Y = CType(((Math.Sin(consAngle) * consPoint.X + Math.Cos(consAngle) * consPoint.Y) + height / 2), Integer)
        Return pnt1
    End Function

End Class
