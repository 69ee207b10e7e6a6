Imports System.Windows.Documents
Public Class clsProductVersion
    Private Const APP_MAJOR As Integer = 1
    Private Const APP_MINOR As Integer = 0
    Private Const APP_BUILD As Integer = 7

    Public Function GetVersionString() As String

        GetVersionString = APP_MAJOR & "." & APP_MINOR & "." & APP_BUILD

    End Function

    ''' <summary>
    ''' With the constants above this gives 100000 + 0 + 7 = 100007; APP_MAJOR does not enter the
    ''' sum.
    ''' </summary>
    Public Function GetVersionNumber() As String

        Dim iAns As Integer

        iAns = 100000
        iAns = iAns + APP_MINOR
        iAns = iAns + APP_BUILD

        GetVersionNumber = iAns.ToString

    End Function

End Class
Public Class clsRTFFindReplaceStrings

#Region "Declarations"

    Private m_objRTB As Windows.Controls.RichTextBox

#End Region

#Region "New Class / Dispose"

    Public Sub New()

        m_objRTB = New Windows.Controls.RichTextBox

    End Sub

#End Region

#Region "Public Procedures"

    'Check a string for instances of a specified search term within the overall text, formatted or not
    Public Function DoesRTFStringContainText(ByVal szRTF As String, ByVal szFind As String, ByVal bMatchCase As Boolean) As Boolean

        Using objRTB As New System.Windows.Forms.RichTextBox
            Dim iLocation As Integer

            objRTB.Rtf = szRTF
            If bMatchCase = True Then

                iLocation = objRTB.Find(szFind, System.Windows.Forms.RichTextBoxFinds.MatchCase)

            Else

                iLocation = objRTB.Find(szFind)

            End If
            DoesRTFStringContainText = iLocation >= 0
        End Using

    End Function

    Public Function ReplaceAllTextStringsInRTFString(ByVal szRTF As String, ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean, ByRef iCount As Integer) As String

        Dim objFD As FlowDocument

        Try
            ' If there is no match, the input is returned unchanged and iCount is not touched.
            If DoesRTFStringContainText(szRTF, szFind, bMatchCase) = False Then

                Return szRTF

            End If

            Dim objTR As TextRange
            objFD = New FlowDocument
            Dim objENC As New System.Text.ASCIIEncoding
            Dim objMS As New System.IO.MemoryStream(objENC.GetBytes(szRTF))
            If objMS Is Nothing Then Return szRTF
            objTR = New TextRange(objFD.ContentStart, objFD.ContentEnd)
            objTR.Load(objMS, System.Windows.DataFormats.Rtf)
            m_objRTB.Document = objFD

            ' iCount is ByRef and added to, not reset, so it can total replacements over many
            ' documents; the caller must start it at the right value.
            iCount += FindReplaceAllText(szFind, szReplace, bMatchCase)

            objTR = New TextRange(m_objRTB.Document.ContentStart, m_objRTB.Document.ContentEnd)
            Dim objNewMS As New System.IO.MemoryStream
            objTR.Save(objNewMS, System.Windows.DataFormats.Rtf)

            Return System.Text.Encoding.Default.GetString(objNewMS.ToArray)

        Catch ex As Exception

            ' Any failure returns the original RTF. If the failure happens while saving, iCount
            ' has already been increased.
            Return szRTF

        End Try

    End Function

#End Region

#Region "Private Procedures"

    'Find an replace each instance of a search term within the text.  An instance could be a part of a word, depending on whether the search terms starts or ends with a space
    Private Function FindReplaceAllText(ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean) As Integer

        Dim iReplaced As Integer
        FindReplaceAllText = 0
        Try
            Dim objCurrentPos As TextPointer = m_objRTB.Document.ContentStart
            Dim iSearchOffset As Integer
            Dim objCompare As StringComparison = StringComparison.CurrentCultureIgnoreCase

            If bMatchCase Then

                objCompare = StringComparison.CurrentCulture

            End If
            Do Until objCurrentPos Is Nothing

                If objCurrentPos.GetPointerContext(LogicalDirection.Forward) = TextPointerContext.Text Then

                    ' Only the text of a single run is searched, so a term that crosses a
                    ' formatting change is not replaced, even though DoesRTFStringContainText
                    ' finds it in the plain text.
                    Dim szText As String = objCurrentPos.GetTextInRun(LogicalDirection.Forward)
                    ' Matches are taken from the end of the run backwards, so replacing a later
                    ' match does not shift the offsets of earlier ones, which are still measured
                    ' from objCurrentPos at the run start.
                    iSearchOffset = szText.LastIndexOf(szFind, objCompare)

                    Do While iSearchOffset >= 0

                        Dim objStart As TextPointer = objCurrentPos.GetPositionAtOffset(iSearchOffset)
                        Dim objTR As New TextRange(objStart, objStart.GetPositionAtOffset(szFind.Length))
                        ReplaceSelectedText(objTR, szReplace, bMatchCase)

                        iReplaced += 1

                        ' LastIndexOf with a start index of -1 would throw, so a match at offset 0
                        ' ends the search of this run.
                        If iSearchOffset > 0 Then
                            iSearchOffset = szText.LastIndexOf(szFind, iSearchOffset - 1, objCompare)
                        Else
                            iSearchOffset = -1
                        End If

                    Loop

                End If

                ' After replacing, the walk moves on from the run start, past the changed run.
                objCurrentPos = objCurrentPos.GetNextContextPosition(LogicalDirection.Forward)

            Loop

        Catch ex As Exception

        End Try

        ' An exception stops the scan, and the count of replacements made so far is still
        ' returned.
        Return iReplaced

    End Function

    'Replace text in the specified text range, matching the original case of the first character if specified
    Private Sub ReplaceSelectedText(ByRef objTR As TextRange, ByVal szReplace As String, ByVal bMatchCase As Boolean)

        Dim szTest As String

        If bMatchCase = False Then

            ' Example: matching "Cat" when replacing with "dog" gives "Dog".
            If szReplace.Length > 0 Then

                szTest = objTR.Text.Substring(0, 1)

                ' A first character with no case, such as a digit, equals its upper case too, so
                ' the replacement is still capitalised.
                If szTest = UCase(szTest) Then

                    'If the original character was uppercase, convert the new string to match
                    szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)

                End If

            End If

        End If
        objTR.Text = szReplace

    End Sub

#End Region

End Class
Public Class clsWordCounter
#Region "Declarations"

    Private m_threadCounter As Threading.Thread
    '<-- Separate thread for performing words-count
    Private m_szText As String
    '<-- Text to be counted
    Private m_bAsync As Boolean
    '<-- True = Count asynchronously and broadcast count
    Public InProgress As Boolean
    '<-- True = a word count is in progress

#End Region

#Region "Declare Events"

    Public Event WordsCounted(ByVal iCount As Integer)

#End Region

#Region "Public Methods"

    Public Sub ScheduleWordCount(ByVal szText As String)
        'Schedule a background-thread word count of the text

        m_szText = szText
        m_bAsync = True
        ' Only the count for the latest text is wanted, so a count still running is aborted first.
        If InProgress AndAlso m_threadCounter IsNot Nothing Then m_threadCounter.Abort()
        m_threadCounter = Nothing
        m_threadCounter = New System.Threading.Thread(AddressOf WordCountThread)
        InProgress = True
        m_threadCounter.Start()

    End Sub

    Public Function GetWordCountNow(ByVal szText As String) As Integer

        'Return the word-count of the text IMMEDIATELY
        '(Synchronous)

        Return GetWordsAsArray(szText).Count

    End Function

#End Region

#Region "Private Methods"

    Public Function WordCountThread() As Integer
        'Count words in text and return the number.
        'If this procedure was called on an ASYNCHRONOUS THREAD then
        'the result is broadcast as an event

        Dim szWords() As String
        Dim iCount As Integer
        ' The text is copied to a local so that a later ScheduleWordCount
        ' changing m_szText does not alter a count already under way.
        Dim szText As String = m_szText
        'Strip line-breaks and punctuation
        szText = Replace(szText, vbCrLf, " ")
        szText = Replace(szText, ".", " ")
        szText = Replace(szText, ",", " ")
        szText = Replace(szText, ":", " ")
        szText = Replace(szText, ";", " ")
        szText = Replace(szText, "-", " ")
        'Split into an array of words
        szWords = Split(szText, " ")
        iCount = 0
        'Count each word
        For Each szWord As String In szWords
            If Trim(szWord).Length > 0 Then iCount += 1
        Next

        'Return the result
        If m_bAsync Then
            ' When scheduled, this is raised on the background thread, so handlers that touch the
            ' UI must marshal to it.
            RaiseEvent WordsCounted(iCount)
        End If
        ' Cleared when the count finishes.
        InProgress = False
        Return iCount

    End Function

    Public Function GetWordsAsArray(ByVal szText As String) As Generic.List(Of String)

        Dim szWords() As String
        Dim iCount As Integer
        Dim objAns As New Generic.List(Of String)

        'Strip line-breaks and punctuation
        szText = Replace(szText, vbCrLf, " ")
        szText = Replace(szText, ".", " ")
        szText = Replace(szText, ",", " ")
        szText = Replace(szText, ":", " ")
        szText = Replace(szText, ";", " ")
        szText = Replace(szText, "-", " ")
        'Split into an array of words
        szWords = Split(szText, " ")
        iCount = 0
        'Count each word
        For Each szWord As String In szWords
            szWord = Trim(szWord)
            If szWord.Length > 0 Then objAns.Add(szWord)
        Next

        'Return the result
        Return objAns

    End Function

#End Region

End Class
