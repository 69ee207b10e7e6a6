' Draws a pie chart with one slice per section, sized by that section's total word count. Each
' call replaces the chart's series with a new one and sets a title from the container name and the
' total that was passed in.
Imports RalleDor.Documents
Imports RalleDor.DataModel
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Controls.DataVisualization.Charting

Public Class ctlWritingPie

    ''' <summary>
    ''' Each slice is keyed "name:count" so the legend shows the number. For example, a section
    ''' "Intro" with 120 words gives the key "Intro:120" and the value 120. The total in the title
    ''' is passed in, not summed from the slices.
    ''' </summary>
    Public Sub Draw(ByVal m_objSections As ObjectModel.ObservableCollection(Of udsection), ByVal szUDC As String, ByVal iTotal As Int32)


        Dim colDic As New VB.Collection
        Dim s As New System.Windows.Controls.DataVisualization.Charting.PieSeries
        s.ItemsSource = colDic
        s.IndependentValueBinding = New System.Windows.Data.Binding("Key")
        s.DependentValueBinding = New System.Windows.Data.Binding("Value")

        For Each objSection As UDSection In m_objSections
            Dim iCount As Int32
            iCount = objSection.WordCountAll
            colDic.Add(New Generic.KeyValuePair(Of String, Single)(objSection.txtName & ":" & iCount, iCount))
        Next

        Me.cht.Series.Clear()
        Me.cht.Series.Add(s)

        Me.cht.Title = "Word count for " & szUDC & " prose (" & iTotal & " total)."

    End Sub

    Private Sub ctlWritingPie_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetChartBackground(cht, Nothing)

    End Sub

End Class
