' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

Imports System.Windows.Controls.DataVisualization.Charting.Primitives

Namespace Charting

    ''' <summary>
    ''' A chart: a title, the series drawn in the template part "ChartArea" (an EdgePanel holding
    ''' the plot grid "PlotArea" and a frame), and the template part "Legend".
    ''' </summary>
    Public Class Chart
        Inherits Control

        Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register("Title", GetType(Object), GetType(Chart), New PropertyMetadata(Nothing))

        ''' <summary>Colours given in turn to pie wedges and to line series.</summary>
        Private Shared ReadOnly m_arrBrushes As Brush() = {Brushes.SteelBlue, Brushes.IndianRed, Brushes.SeaGreen, Brushes.Goldenrod, Brushes.MediumPurple, Brushes.Chocolate, Brushes.CadetBlue, Brushes.Gray}

        Private ReadOnly m_colSeries As New ObservableCollection(Of DataPointSeries)
        Private m_objPlot As PlotElement
        Private m_objLegend As Legend

        Shared Sub New()
            DefaultStyleKeyProperty.OverrideMetadata(GetType(Chart), New FrameworkPropertyMetadata(GetType(Chart)))
        End Sub

        Public Sub New()
            AddHandler m_colSeries.CollectionChanged, AddressOf Series_CollectionChanged
        End Sub

        ''' <summary>The series drawn, in order.</summary>
        Public ReadOnly Property Series As ObservableCollection(Of DataPointSeries)
            Get
                Return m_colSeries
            End Get
        End Property

        ''' <summary>Shown above the chart area.</summary>
        Public Property Title As Object
            Get
                Return Me.GetValue(TitleProperty)
            End Get
            Set(ByVal value As Object)
                Me.SetValue(TitleProperty, value)
            End Set
        End Property

        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            m_objLegend = TryCast(Me.GetTemplateChild("Legend"), Legend)
            m_objPlot = New PlotElement(Me)
            Dim objPlotArea As Panel = TryCast(Me.GetTemplateChild("PlotArea"), Panel)
            If objPlotArea IsNot Nothing Then objPlotArea.Children.Add(m_objPlot)
            Me.Refresh()
        End Sub

        Private Sub Series_CollectionChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
            Me.Refresh()
        End Sub

        ''' <summary>
        ''' Redraws the series and refills the legend: one entry per item of a pie series, one per
        ''' line series under its title.
        ''' </summary>
        Private Sub Refresh()
            If m_objPlot IsNot Nothing Then m_objPlot.InvalidateVisual()
            If m_objLegend Is Nothing Then Exit Sub

            Dim colEntries As New List(Of KeyValuePair(Of String, Brush))
            Dim iLine As Integer = 0
            For Each objSeries In m_colSeries
                If TypeOf objSeries Is PieSeries Then
                    Dim colPoints = objSeries.GetPoints()
                    For i As Integer = 0 To colPoints.Count - 1
                        colEntries.Add(New KeyValuePair(Of String, Brush)(LabelOf(colPoints(i).Key), GetBrush(i)))
                    Next
                Else
                    colEntries.Add(New KeyValuePair(Of String, Brush)(LabelOf(objSeries.Title), GetBrush(iLine)))
                    iLine += 1
                End If
            Next
            m_objLegend.SetEntries(colEntries)
        End Sub

        ''' <summary>The i-th colour, starting again after the last.</summary>
        Friend Shared Function GetBrush(ByVal i As Integer) As Brush
            Return m_arrBrushes(i Mod m_arrBrushes.Length)
        End Function

        ''' <summary>The text of a label or title; Nothing gives "".</summary>
        Friend Shared Function LabelOf(ByVal objValue As Object) As String
            If objValue Is Nothing Then Return ""
            Return objValue.ToString()
        End Function

        ''' <summary>
        ''' Draws the chart's series over the plot grid: each pie in the whole area, and all line
        ''' series on one scale, from 0 (or the lowest value if below 0) up to the highest value.
        ''' </summary>
        Private Class PlotElement
            Inherits FrameworkElement

            Private Const PLOT_MARGIN As Double = 8
            Private ReadOnly m_objChart As Chart

            Public Sub New(ByVal objChart As Chart)
                m_objChart = objChart
            End Sub

            Protected Overrides Sub OnRender(ByVal dc As DrawingContext)
                Dim rctArea As New Rect(PLOT_MARGIN, PLOT_MARGIN, Math.Max(0, Me.ActualWidth - 2 * PLOT_MARGIN), Math.Max(0, Me.ActualHeight - 2 * PLOT_MARGIN))
                If rctArea.Width <= 0 OrElse rctArea.Height <= 0 Then Exit Sub

                For Each objPie In m_objChart.Series.OfType(Of PieSeries)()
                    objPie.Draw(dc, rctArea)
                Next

                Dim colLines = m_objChart.Series.OfType(Of LineSeries)().ToList()
                If colLines.Count = 0 Then Exit Sub

                Dim colLabels As New List(Of String)
                Dim dMin As Double = 0
                Dim dMax As Double = 0
                For Each objLine In colLines
                    For Each objPoint In objLine.GetPoints()
                        Dim szLabel As String = LabelOf(objPoint.Key)
                        If Not colLabels.Contains(szLabel) Then colLabels.Add(szLabel)
                        dMin = Math.Min(dMin, objPoint.Value)
                        dMax = Math.Max(dMax, objPoint.Value)
                    Next
                Next
                If dMax <= dMin Then dMax = dMin + 1

                For i As Integer = 0 To colLines.Count - 1
                    colLines(i).Draw(dc, rctArea, colLabels, dMin, dMax, GetBrush(i))
                Next
            End Sub

        End Class

    End Class

End Namespace
