Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Text
Imports System.IO

''' <summary>
''' Finds and replaces text inside RTF strings; a match is only found when it lies within a
''' single text run.
''' </summary>
Public Class clsRTFFindReplaceStrings

    Private m_objRTB As New RichTextBox

    Public Function DoesRTFStringContainText(ByVal szRTF As String, ByVal szFind As String, ByVal bMatchCase As Boolean) As Boolean

        Using objTRTB As New System.Windows.Forms.RichTextBox
            objTRTB.Rtf = szRTF

            If bMatchCase Then
                Return objTRTB.Find(szFind, System.Windows.Forms.RichTextBoxFinds.MatchCase) >= 0
            ElseIf Not bMatchCase Then
                Return objTRTB.Find(szFind) >= 0
            End If

            Return False
        End Using

    End Function

    ''' <summary>
    ''' iCount is an accumulator: replacements are added to whatever value the caller passed in.
    ''' </summary>
    Public Function ReplaceAllTextStringsInRTFString(ByVal szRTF As String, ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean, ByRef iCount As Integer) As String

        Try

            'Assumes all strings in string are part of the RTBFrame.text value localized to ONE RTB
            'If strings stretch across two Text values, will not replace (though in future could combine and replace)
            'iCount is just keeping track of the number of replacements made

            If Not DoesRTFStringContainText(szRTF, szFind, bMatchCase) Then Return szRTF

            'Load into FlowDocument (err on low-memory side as opposed to just trying for RTB.text live update).
            Dim objFD As New FlowDocument
            ' ASCII encoding turns any non-ASCII character in szRTF into a '?' byte before
            ' loading.
            Dim objEncoder As New ASCIIEncoding
            Dim msTemp As MemoryStream

            msTemp = New MemoryStream(objEncoder.GetBytes(szRTF))
            If msTemp Is Nothing Then Return szRTF
            Dim objTR As New TextRange(objFD.ContentStart, objFD.ContentEnd)
            objTR.Load(msTemp, DataFormats.Rtf)
            ' FindReplaceAllText works on m_objRTB.Document, so the loaded document must be
            ' attached first.
            m_objRTB.Document = objFD

            'Run through text and replace rtf
            iCount = iCount + FindReplaceAllText(szFind, szReplace, bMatchCase)

            'Save FlowDocument as RTF
            objTR = New TextRange(m_objRTB.Document.ContentStart, m_objRTB.Document.ContentEnd)
            Dim msSave As New MemoryStream
            objTR.Save(msSave, DataFormats.Rtf)

            ' The saved bytes are read back with the system ANSI code page, not ASCII.
            Return System.Text.Encoding.Default.GetString(msSave.ToArray)

        Catch ex As Exception
            Return szRTF
        End Try

    End Function


    Private Function FindReplaceAllText(ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean) As Integer

        Dim iReturn As Integer = 0

        ' An exception stops the scan and returns the count made so far.
        Try

            Dim objTP As TextPointer = m_objRTB.Document.ContentStart
            Dim eComparisonMethod As StringComparison = StringComparison.CurrentCultureIgnoreCase

            If bMatchCase Then eComparisonMethod = StringComparison.CurrentCulture


            Do Until objTP Is Nothing

                If objTP.GetPointerContext(LogicalDirection.Forward) = TextPointerContext.Text Then

                    Dim P As Integer
                    Dim szRun As String = objTP.GetTextInRun(LogicalDirection.Forward)
                    ' Matches are replaced from the end of the run backwards so earlier
                    ' offsets from objTP stay valid; for "abab" and "ab", P is 2 then 0.
                    P = szRun.LastIndexOf(szFind, eComparisonMethod)

                    Do Until P < 0
                        Dim objTPBegin = objTP.GetPositionAtOffset(P)
                        Dim objTR As New TextRange(objTPBegin, objTPBegin.GetPositionAtOffset(szFind.Length))
                        ReplaceSelectedText(objTR, szReplace, bMatchCase)
                        iReturn += 1
                        ' LastIndexOf with a start of -1 would throw, so the loop stops once
                        ' the match at the run's first character is done.
                        If P = 0 Then Exit Do
                        P = szRun.LastIndexOf(szFind, P - 1, eComparisonMethod)
                    Loop

                End If

                ' Returns Nothing at the document end, which ends the loop.
                objTP = objTP.GetNextContextPosition(LogicalDirection.Forward)

            Loop

        Catch ex As Exception

        End Try

        Return iReturn

    End Function

    Private Sub ReplaceSelectedText(ByRef objTR As TextRange, ByVal szReplace As String, ByVal bMatchCase As Boolean)

        'Level of upcasing no included in RTB find, so this must be done manuall in the find/replace process.
        If Not bMatchCase Then
            'Find upper-lower casing.
            If szReplace.Length > 0 Then
                Dim szTest As String = objTR.Text.Substring(0, 1)
                ' A found text starting with a capital, or with a non-letter that UCase leaves
                ' unchanged, capitalises the replacement: "Cat" with "dog" gives "Dog".
                If szTest = UCase(szTest) Then
                    szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)
                End If
            End If
        End If

        objTR.Text = szReplace

    End Sub


End Class
