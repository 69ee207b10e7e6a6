' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

''' <summary>
''' The chart's legend: a list of entries (a colour swatch and a text) that the chart fills.
''' </summary>
Public Class Legend
    Inherits ItemsControl

    ''' <summary>
    ''' Replaces the entries with one per (text, brush) pair.
    ''' </summary>
    Friend Sub SetEntries(ByVal colEntries As IEnumerable(Of KeyValuePair(Of String, Brush)))
        Me.Items.Clear()
        For Each objEntry In colEntries
            Dim objPanel As New StackPanel With {.Orientation = Orientation.Horizontal, .Margin = New Thickness(2)}
            objPanel.Children.Add(New Rectangle With {.Width = 10, .Height = 10, .Fill = objEntry.Value, .VerticalAlignment = VerticalAlignment.Center})
            objPanel.Children.Add(New TextBlock With {.Text = objEntry.Key, .Margin = New Thickness(4, 0, 0, 0)})
            Me.Items.Add(objPanel)
        Next
    End Sub

End Class
