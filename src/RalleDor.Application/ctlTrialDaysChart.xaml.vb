' Draws a two-slice pie chart of trial days used against days left on the chart named cht, and
' applies the shared chart background once the control has loaded. Draw binds a PieSeries to
' Key/Value pairs and adds it as a new series on each call.
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data

Public Class ctlTrialDaysChart

    Public Sub Draw(ByVal iDaysUsed As Integer, ByVal iDaysLeft As Integer)

        Dim objCollection As New Collection
        Dim ChartSeries As New System.Windows.Controls.DataVisualization.Charting.PieSeries
        With ChartSeries
            .ItemsSource = objCollection
            .IndependentValueBinding = New Binding("Key")
            .DependentValueBinding = New Binding("Value")
        End With


        ' With zero or negative days used, a 0.1 slice labelled "Just Started" keeps a used slice
        ' visible, so Draw(0, 10) charts 0.1 against 10.
        If iDaysUsed > 1 Then
            objCollection.Add(New KeyValuePair(Of String, Single)(iDaysUsed & " Days Used", iDaysUsed))

        ElseIf iDaysUsed = 1 Then
            objCollection.Add(New KeyValuePair(Of String, Single)("1 Day Used", iDaysUsed))

        Else
            objCollection.Add(New KeyValuePair(Of String, Single)("Just Started", 0.1))

        End If
        ' No slice is added when iDaysLeft is 0 or less, so an expired trial shows only the used
        ' slice.
        If iDaysLeft > 1 Then
            objCollection.Add(New KeyValuePair(Of String, Single)(iDaysLeft & " Days Left", iDaysLeft))

        ElseIf iDaysLeft = 1 Then
            objCollection.Add(New KeyValuePair(Of String, Single)("1 Day Left", iDaysLeft))

        End If


        cht.Series.Add(ChartSeries)
    End Sub

    Private Sub ctlTrialDaysChart_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetChartBackground(cht, Nothing)
    End Sub
End Class
