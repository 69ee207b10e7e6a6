' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

Namespace Charting

    ''' <summary>
    ''' Draws its items as a line through points: across by the place of the item's label among
    ''' the chart's labels, up by its value.
    ''' </summary>
    Public Class LineSeries
        Inherits DataPointSeries

        ''' <summary>
        ''' Draws the line and a dot at each point in rctArea. colLabels holds every label of the
        ''' chart's line series in order, spread evenly across; dMin and dMax are the values at
        ''' the bottom and the top.
        ''' </summary>
        Friend Sub Draw(ByVal dc As DrawingContext, ByVal rctArea As Rect, ByVal colLabels As List(Of String), ByVal dMin As Double, ByVal dMax As Double, ByVal objBrush As Brush)
            Dim colPoints = Me.GetPoints()
            If colPoints.Count = 0 Then Exit Sub

            Dim objPen As New Pen(objBrush, 2)
            Dim colScreen As New List(Of Point)
            For Each objPoint In colPoints
                Dim iIndex As Integer = colLabels.IndexOf(Chart.LabelOf(objPoint.Key))
                Dim dX As Double
                If colLabels.Count > 1 Then
                    dX = rctArea.X + rctArea.Width * iIndex / (colLabels.Count - 1)
                Else
                    dX = rctArea.X + rctArea.Width / 2
                End If
                Dim dY As Double = rctArea.Bottom - rctArea.Height * (objPoint.Value - dMin) / (dMax - dMin)
                colScreen.Add(New Point(dX, dY))
            Next

            Dim objGeometry As New StreamGeometry()
            Using ctx As StreamGeometryContext = objGeometry.Open()
                ctx.BeginFigure(colScreen(0), False, False)
                ctx.PolyLineTo(colScreen.Skip(1).ToList(), True, True)
            End Using
            objGeometry.Freeze()
            dc.DrawGeometry(Nothing, objPen, objGeometry)
            For Each ptScreen In colScreen
                dc.DrawEllipse(objBrush, Nothing, ptScreen, 2.5, 2.5)
            Next
        End Sub

    End Class

End Namespace
