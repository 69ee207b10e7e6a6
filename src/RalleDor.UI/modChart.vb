' Repaints a chart's plot area and legend with one brush, transparent by default, by finding named
' parts in the chart's rendered visual tree.
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization.Charting.Primitives

Public Module modChart

    Public Sub SetChartBackground(ByVal objChart As DataVisualization.Charting.Chart, Optional ByVal objBackgroundBrush As Brush = Nothing)
        Dim objEP As EdgePanel
        Dim objLegend As DataVisualization.Legend

        If objBackgroundBrush Is Nothing Then objBackgroundBrush = New SolidColorBrush(Colors.Transparent)

        ' Looks for the panel named ChartArea; if the chart's template is not yet applied, nothing
        ' is found and that part is left unchanged.
        objEP = FindVisualChild(Of EdgePanel)(objChart, "ChartArea")
        If (Not (objEP Is Nothing)) Then
            ' Only the first Grid and the first Border directly inside that panel are changed.
            Dim objGrid As Grid = objEP.Children.OfType(Of Grid)().FirstOrDefault()
            Dim objBorder As Border = objEP.Children.OfType(Of Border)().FirstOrDefault()

            If (Not (objGrid Is Nothing)) Then
                objGrid.Background = objBackgroundBrush
            End If

            If (Not (objBorder Is Nothing)) Then
                objBorder.BorderBrush = objBackgroundBrush
            End If
        End If

        objLegend = FindVisualChild(Of DataVisualization.Legend)(objChart, "Legend")
        If (Not (objLegend Is Nothing)) Then
            objLegend.Background = objBackgroundBrush
            objLegend.BorderBrush = objBackgroundBrush
        End If
    End Sub

End Module
