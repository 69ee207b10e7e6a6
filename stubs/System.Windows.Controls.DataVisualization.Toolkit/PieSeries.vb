' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

Namespace Charting

    ''' <summary>
    ''' Draws its items as wedges of one circle, each sized by its share of the sum of the values.
    ''' </summary>
    Public Class PieSeries
        Inherits DataPointSeries

        ''' <summary>
        ''' Draws the pie in the middle of rctArea, wedge i in Chart.GetBrush(i), clockwise from the
        ''' top. Items of 0 or less get no wedge.
        ''' </summary>
        Friend Sub Draw(ByVal dc As DrawingContext, ByVal rctArea As Rect)
            Dim colPoints = Me.GetPoints()
            Dim dTotal As Double = colPoints.Where(Function(p) p.Value > 0).Sum(Function(p) p.Value)
            If dTotal <= 0 Then Exit Sub

            Dim dRadius As Double = Math.Min(rctArea.Width, rctArea.Height) / 2
            Dim ptCentre As New Point(rctArea.X + rctArea.Width / 2, rctArea.Y + rctArea.Height / 2)
            Dim dStart As Double = 0

            For i As Integer = 0 To colPoints.Count - 1
                If colPoints(i).Value <= 0 Then Continue For
                Dim dSweep As Double = colPoints(i).Value / dTotal * 360
                Dim objBrush As Brush = Chart.GetBrush(i)
                If dSweep >= 360 Then
                    dc.DrawEllipse(objBrush, Nothing, ptCentre, dRadius, dRadius)
                Else
                    Dim objGeometry As New StreamGeometry()
                    Using ctx As StreamGeometryContext = objGeometry.Open()
                        ctx.BeginFigure(ptCentre, True, True)
                        ctx.LineTo(PointOnCircle(ptCentre, dRadius, dStart), True, False)
                        ctx.ArcTo(PointOnCircle(ptCentre, dRadius, dStart + dSweep), New Size(dRadius, dRadius), 0, dSweep > 180, SweepDirection.Clockwise, True, False)
                    End Using
                    objGeometry.Freeze()
                    dc.DrawGeometry(objBrush, Nothing, objGeometry)
                End If
                dStart += dSweep
            Next
        End Sub

        ''' <summary>The point at dAngle degrees clockwise from the top of the circle.</summary>
        Private Shared Function PointOnCircle(ByVal ptCentre As Point, ByVal dRadius As Double, ByVal dAngle As Double) As Point
            Dim dRadians As Double = dAngle * Math.PI / 180
            Return New Point(ptCentre.X + dRadius * Math.Sin(dRadians), ptCentre.Y - dRadius * Math.Cos(dRadians))
        End Function

    End Class

End Namespace
