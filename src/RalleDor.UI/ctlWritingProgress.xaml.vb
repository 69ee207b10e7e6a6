' Draws a line chart of a container's word-count history, running from the first recorded entry to
' the last one or to the target date. The actual line carries the last known count forward across
' days with no entry. When a target is shown, a straight target line and a straight projected line
' are added. Draw stores the history in m_objList, and GetValueValueIfPresent searches that stored
' list.
Imports RalleDor.Documents
Imports RalleDor.DataModel
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Controls.DataVisualization.Charting

Public Class ctlWritingProgress
    Const NUMBER_X_LABELS As Int32 = 10 ' Number of labels
    Private m_objList As List(Of UDWriting.clsWordCountHistory.clsWordCountHistoryItem)

    Public Sub Draw(ByVal objUDC As UDContainer, ByVal bShowTarget As Boolean)

        Me.cht.Series.Clear()
        Me.cht.Title = "Word count progress for " & objUDC.txtName & "."
        Me.m_objList = objUDC.objWriting.objWordCountHistory.objHistory

        ' With no history, the chart stays cleared and shows only the title.
        If Me.m_objList.Count < 1 Then Exit Sub

        With objUDC.objProductivity
            ' A target is drawn only when the caller asks for it, the target is at least 100
            ' words, and the target date differs from the default it is compared with here.
            Dim bDisplayTarget As Boolean = .iTargetWordCount >= 100 And .dtTarget <> #1/1/2000# And bShowTarget

            Dim colActual As New VB.Collection
            Dim sActual As New System.Windows.Controls.DataVisualization.Charting.LineSeries
            sActual.ItemsSource = colActual
            sActual.IndependentValueBinding = New System.Windows.Data.Binding("Key")
            sActual.DependentValueBinding = New System.Windows.Data.Binding("Value")
            sActual.Title = "Actual"

            Dim sTarget As New System.Windows.Controls.DataVisualization.Charting.LineSeries
            Dim colTarget As New VB.Collection
            sTarget.ItemsSource = colTarget
            sTarget.IndependentValueBinding = New System.Windows.Data.Binding("Key")
            sTarget.DependentValueBinding = New System.Windows.Data.Binding("Value")
            sTarget.Title = "Target"

            Dim sProjected As New System.Windows.Controls.DataVisualization.Charting.LineSeries
            Dim colProjected As New VB.Collection
            sProjected.ItemsSource = colProjected
            sProjected.IndependentValueBinding = New System.Windows.Data.Binding("Key")
            sProjected.DependentValueBinding = New System.Windows.Data.Binding("Value")
            sProjected.Title = "Projected"

            Dim dtStart As DateTime
            Dim dtEnd As DateTime
            dtStart = Me.m_objList(0).dtWhen
            dtEnd = Me.m_objList(Me.m_objList.Count - 1).dtWhen
            If bDisplayTarget Then
                dtEnd = .dtTarget
            End If
            Dim iDayDiff As Int32
            Dim iPreviousValue As Int32
            iPreviousValue = 0


            iDayDiff = VB.DateDiff(VB.DateInterval.Day, dtStart, dtEnd)
            Dim iMod As Integer
            Dim iModCounter As Integer
            iModCounter = 0
            ' Days are sampled so that about NUMBER_X_LABELS points are plotted. For example, 25
            ' days gives Floor(2.5)+1 = 3, so days 0, 3, …, 24 are plotted, which is 9 points.
            ' Fewer than 10 days gives 1, so every day is plotted.
            iMod = Math.Floor(iDayDiff / NUMBER_X_LABELS) + 1

            ' Counters for projected production
            Dim iProjectedCount As Int32
            Dim iProjectedDays As Int32
            iProjectedDays = 0
            iProjectedCount = 0

            For i As Integer = 0 To iDayDiff
                Dim dt As DateTime
                ' Add a label every so many increments that will be added to the control so that
                ' the labels aren't bunched up
                If i / iMod <> CInt(i / iMod) Then
                    Continue For
                End If
                dt = VB.DateAdd(VB.DateInterval.Day, i, dtStart)
                Dim iValue As Int32
                ' Only sampled days are looked up, so entries that fall on skipped days never
                ' update the line.
                iValue = Me.GetValueValueIfPresent(dt)
                If iValue >= 0 Then
                    iPreviousValue = iValue
                    iModCounter = iModCounter + 1
                    iProjectedCount = iPreviousValue
                    ' Remembers the last sampled day that had an entry, which gives the slope of
                    ' the projection.
                    iProjectedDays = i
                End If
                Dim sDate As String = dt.ToString("dd MMM")
                colActual.Add(New Generic.KeyValuePair(Of String, Single)(sDate, iPreviousValue))
            Next

            Me.cht.Series.Add(sActual)

            If bDisplayTarget = False Then Exit Sub

            Dim iMaxTargetX As Int32
            Dim iMaxTargetY As Int32

            iMaxTargetX = iDayDiff
            iMaxTargetY = .iTargetWordCount

            Dim dTargetGradient As Single
            ' The slope from the first count to the target over the whole range. For example, a
            ' first count of 1000, a target of 5000 and 40 days give 100 words per day.
            dTargetGradient = (iMaxTargetY - m_objList(0).iCount) / iMaxTargetX

            ' Projected
            Dim dProjectedGradient As Single
            ' The average rate so far. For example, 1000 on day 0 and 1600 on day 6 give 100 per
            ' day, and the line is extended across the full range.
            dProjectedGradient = (iProjectedCount - m_objList(0).iCount) / iProjectedDays

            For i As Integer = 0 To iDayDiff

                Dim dt As DateTime
                dt = VB.DateAdd(VB.DateInterval.Day, i, dtStart)
                Dim sLabel As String = dt.ToString("dd MMM")
                colTarget.Add(New Generic.KeyValuePair(Of String, Single)(sLabel, dTargetGradient * i + m_objList(0).iCount))
                If iProjectedDays > 0 Then
                    colProjected.Add(New Generic.KeyValuePair(Of String, Single)(sLabel, dProjectedGradient * i + m_objList(0).iCount))
                End If

            Next
            Me.cht.Series.Add(sTarget)

            If iProjectedDays > 0 Then
                Me.cht.Series.Add(sProjected)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Matches on exact DateTime equality, time of day included, and returns the first match or -1
    ''' when there is none.
    ''' </summary>
    Private Function GetValueValueIfPresent(ByVal dtWhen As DateTime) As Int32

        For Each objItem In Me.m_objList
            If objItem.dtWhen = dtWhen Then
                Return objItem.iCount
            End If
        Next
        Return -1
    End Function

    Private Sub ctlWritingProgress_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetChartBackground(cht, Nothing)

    End Sub


End Class
