' Splits text into words by turning CR-LF pairs and the characters . , : ; - into spaces, then
' keeping the non-blank pieces. GetWordsAsArray and GetWordCountNow do this on the caller's
' thread. ScheduleWordCount stores the text in fields and starts a new thread that runs
' WordCountThread, which raises WordsCounted and then clears InProgress. Scheduling again while a
' count is in progress aborts the running thread before the next one starts.
Imports System.Threading


Public Class clsWordCount
    Dim m_threadCounter As Threading.Thread
    Dim m_szText As String
    Dim m_bAsync As Boolean
    ''' <summary>
    ''' Set to True just before the worker starts and set to False by WordCountThread when it ends;
    ''' ScheduleWordCount reads it to decide whether to abort the running thread.
    ''' </summary>
    Public InProgress As Boolean

    ''' <summary>
    ''' Raised on the worker thread, so handlers that touch WPF controls have to go through the
    ''' dispatcher.
    ''' </summary>
    Public Event WordsCounted(ByVal iCount As Integer)

    Public Function ScheduleWordCount(ByVal szText As String) As Integer
        m_szText = szText
        m_bAsync = True

        If InProgress Then
            If Not m_threadCounter Is Nothing Then
                m_threadCounter.Abort()
            End If
        End If

        m_threadCounter = Nothing

        m_threadCounter = New Thread(AddressOf WordCountThread)

        InProgress = True
        m_threadCounter.Start()

        ' The count arrives later through WordsCounted, not through this return value.
        Return 0
    End Function

    Public Function GetWordCountNow(ByVal szText As String) As Integer
        Return GetWordsAsArray(szText).Count
    End Function

    ''' <summary>
    ''' Reads m_szText and m_bAsync set by ScheduleWordCount, and raises the event for each count.
    ''' </summary>
    Public Function WordCountThread() As Integer

        Dim szModdedText As String = m_szText
        szModdedText = Replace(szModdedText, vbCrLf, " ")
        szModdedText = Replace(szModdedText, ".", " ")
        szModdedText = Replace(szModdedText, ",", " ")
        szModdedText = Replace(szModdedText, ":", " ")
        szModdedText = Replace(szModdedText, ";", " ")
        szModdedText = Replace(szModdedText, "-", " ")

        Dim aszWords() As String = Split(szModdedText, " ")

        Dim iCnt As Integer = 0
        For Each sText As String In aszWords
            If Trim(sText).Length > 0 Then
                iCnt += 1
            End If

        Next

        If m_bAsync Then RaiseEvent WordsCounted(iCnt)

        InProgress = False

        Return iCnt
    End Function

    ''' <summary>
    ''' For example, "one-two, three." becomes "one two  three " and yields one, two and three. Tabs
    ''' are not separators, so two words joined by a tab count as one.
    ''' </summary>
    Public Function GetWordsAsArray(ByVal szText As String) As List(Of String)

        Dim vecWords As New List(Of String)


        szText = Replace(szText, vbCrLf, " ")
        szText = Replace(szText, ".", " ")
        szText = Replace(szText, ",", " ")
        szText = Replace(szText, ":", " ")
        szText = Replace(szText, ";", " ")
        szText = Replace(szText, "-", " ")

        Dim aszWords() As String = Split(szText, " ")

        Dim iCnt As Integer = 0
        For Each sText As String In aszWords
            sText = Trim(sText)
            If sText.Length > 0 Then
                vecWords.Add(sText)
            End If

        Next

        Return vecWords
    End Function


End Class
