' A WPF user control that wraps the RichTextBox rtb and exposes its document, culture, selection
' and caret, along with find, replace and scrolling helpers. FindNext, FindLast and
' ReplaceFindNext all route through FindAndHighlightTextFromCurrentPosition, which searches from
' the caret with FindTextFromCurrentPosition, then selects, scrolls to and focuses the match.
' ReplaceAll walks the whole document independently of the caret. The caret and selection of rtb
' are the shared state, so each search starts where the previous one left its selection. Most
' methods swallow exceptions and report failure only through a False, Nothing or zero result.
Imports System.IO.Packaging
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.Threading
Imports System.Globalization
Imports System.ComponentModel
Imports RalleDor.Documents
Imports RalleDor.clsConstants
Imports RalleDor.clsCultureHandler
Imports RalleDor.clsMicrosoftWordFileFormats
Imports RalleDor.clsGoogleGumbo
Imports System.Printing
Imports System.Windows.Xps
Imports System.Windows.Input
Public Class ctlTextEntry

    ' Events
    Public Event SelectionChanged(sender As Object, e As RoutedEventArgs)

    Private Sub ctlTextEntry_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    End Sub

    Public Property objFlowDocument As FlowDocument
        Get
            ' Returns the document currently held by rtb itself, so edits made through it show in
            ' the control.
            Return Me.rtb.Document
        End Get
        Set(value As FlowDocument)

            Dim objFDH As New clsFlowDocumentHandler
            ' The box always receives the result of CloneFlowDocumentObject rather than the
            ' caller's own object.
            Me.rtb.Document = objFDH.CloneFlowDocumentObject(value)

        End Set
    End Property

    Public Property objCulture As CultureInfo
        Get
            ' Reads the input language assigned to rtb, which the setter writes last, so it need
            ' not match the thread culture.
            Return System.Windows.Input.InputLanguageManager.GetInputLanguage(Me.rtb)
        End Get
        Set(value As CultureInfo)
            Try
                ' Spell checking is turned off while the thread cultures change and turned back on
                ' afterwards.
                Me.rtb.SpellCheck.IsEnabled = False
                Thread.CurrentThread.CurrentCulture = value
                Thread.CurrentThread.CurrentUICulture = value
                Me.rtb.SpellCheck.IsEnabled = True
                Dim objTR As New TextRange(Me.rtb.Document.ContentStart, Me.rtb.Document.ContentEnd)
                ' Tags every existing run with the new language, and then sets the control and the
                ' document too, so text typed later inherits it. Any exception skips the remaining
                ' steps without notice.
                objTR.ApplyPropertyValue(TextElement.LanguageProperty, value.IetfLanguageTag)
                Dim xlLanguage As XmlLanguage = XmlLanguage.GetLanguage(value.IetfLanguageTag)
                Me.rtb.Language = xlLanguage
                Me.rtb.Document.Language = xlLanguage
                System.Windows.Input.InputLanguageManager.SetInputLanguage(Me.rtb, value)
            Catch ex As Exception

            End Try
        End Set
    End Property


    Public ReadOnly Property SpellCheck As SpellCheck
        Get
            Return Me.rtb.SpellCheck
        End Get
    End Property

    Public ReadOnly Property Selection As TextSelection
        Get
            Return Me.rtb.Selection
        End Get
    End Property

    Public ReadOnly Property CaretPosition As TextPointer
        Get
            Return Me.rtb.CaretPosition
        End Get
    End Property

    Public ReadOnly Property NativeRTB() As RichTextBox
        Get
            Return Me.rtb
        End Get
    End Property

    Public Sub AppendText(szText As String)
        Me.rtb.AppendText(szText)
    End Sub

    Public Sub ScrollToSelection()
        Try
            ' The character rectangle is relative to the viewport, so adding VerticalOffset gives
            ' a document position. For example, with offset 200, a rect top of 50 and a height of
            ' 300, the target becomes 250 - 150 = 100, which centres the selection.
            Dim dblTop = rtb.Selection.Start.GetCharacterRect(LogicalDirection.Forward).Top + Me.rtb.VerticalOffset
            rtb.ScrollToVerticalOffset(dblTop - Me.rtb.ActualHeight / 2)
        Catch ex As Exception

        End Try
    End Sub

    Public Function FindNext(szFind As String,
                             bMatchCase As Boolean) As Boolean

        Return FindAndHighlightTextFromCurrentPosition(szFind,
                                                       LogicalDirection.Forward,
                                                       bMatchCase)

    End Function

    Public Function FindLast(szFind As String,
                             bMatchCase As Boolean) As Boolean
        Try
            ' Moving the caret to the start of the current match makes the backward search begin
            ' before it, instead of finding the same text again.
            rtb.CaretPosition = rtb.Selection.Start

            Return FindAndHighlightTextFromCurrentPosition(szFind,
                                                           LogicalDirection.Backward,
                                                           bMatchCase)
        Catch ex As Exception

        End Try
        Return False
    End Function

    Public Function ReplaceFindNext(szFind As String,
                                    szReplace As String,
                                    bMatchCase As Boolean) As Boolean
        Dim bFind As Boolean = False
        If bMatchCase = True Then
            ' The current selection is replaced only if it still equals the search text, so the
            ' first call just finds and later calls replace-then-find.
            If rtb.Selection.Text = szFind Then bFind = True
        Else
            If LCase(rtb.Selection.Text) = LCase(szFind) Then bFind = True
        End If
        If bFind = True Then ReplaceSelectedText(szReplace, bMatchCase)
        Return FindAndHighlightTextFromCurrentPosition(szFind, LogicalDirection.Forward, bMatchCase)
    End Function

    Private Sub ReplaceSelectedText(szReplace As String,
                                    bMatchCase As Boolean)
        ' When case is ignored, capitalisation follows the found text. Finding "Cat" with
        ' replacement "dog" writes "Dog". An empty replacement skips this step.
        If bMatchCase = False AndAlso szReplace.Length > 0 Then
            Dim szFirstLetter As String = rtb.Selection.Text.Substring(0, 1)
            If szFirstLetter = UCase(szFirstLetter) Then
                szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)
            End If
        End If
        rtb.Selection.Text = szReplace
    End Sub

    Public Function ReplaceAll(szFind As String,
                               szReplace As String,
                               bMatchCase As Boolean) As Integer

        Return FindReplaceAllText(szFind, szReplace, bMatchCase)

    End Function

    Private Function FindAndHighlightTextFromCurrentPosition(szFind As String,
                                                             eDir As LogicalDirection,
                                                             bMatchCase As Boolean) As Boolean

        Dim objFoundTextRange As TextRange = FindTextFromCurrentPosition(szFind, eDir, bMatchCase)

        If objFoundTextRange Is Nothing Then Return False

        rtb.Selection.Select(objFoundTextRange.Start, objFoundTextRange.End)

        ScrollToSelection()

        rtb.Focus()

        Return True

    End Function

    Private Function FindTextFromCurrentPosition(szFind As String,
                                                 eDir As LogicalDirection,
                                                 bMatchCase As Boolean) As TextRange
        Try
            ' Only runs of plain text are searched, one at a time, so a match split across a
            ' formatting boundary is not found.
            Dim objPointer As TextPointer = rtb.CaretPosition.GetInsertionPosition(eDir)
            Dim eComparison = StringComparison.CurrentCultureIgnoreCase
            If bMatchCase = True Then eComparison = System.StringComparison.CurrentCulture
            While Not objPointer Is Nothing
                If objPointer.GetPointerContext(eDir) = TextPointerContext.Text Then
                    Dim szText As String = objPointer.GetTextInRun(eDir)
                    Dim nIndex As Integer = -1
                    Dim objFoundPosition As TextPointer = Nothing
                    If eDir = LogicalDirection.Forward Then
                        ' Going forward, the run text starts at the pointer, so the index is the
                        ' offset directly.
                        nIndex = szText.IndexOf(szFind, eComparison)
                        If nIndex >= 0 Then
                            objFoundPosition = objPointer.GetPositionAtOffset(nIndex, LogicalDirection.Forward)
                        End If
                    Else
                        nIndex = szText.LastIndexOf(szFind, eComparison)
                        If nIndex >= 0 Then
                            ' Going backward, the run text ends at the pointer, so the match
                            ' begins nIndex - length symbols back. For a run "hello world" and the
                            ' word "world", the index is 6 and the offset is 6 - 11 = -5.
                            objFoundPosition = objPointer.GetPositionAtOffset(nIndex - szText.Length, LogicalDirection.Forward)
                        End If
                    End If
                    If Not objFoundPosition Is Nothing Then
                        Return New TextRange(objFoundPosition, objFoundPosition.GetPositionAtOffset(szFind.Length, LogicalDirection.Forward))
                    End If
                End If
                objPointer = objPointer.GetNextContextPosition(eDir)
            End While
            ' Focus is only reached here when nothing matched; a hit returns earlier.
            Me.rtb.Focus()
        Catch ex As Exception
        End Try
        Return Nothing
    End Function


    Private Function FindReplaceAllText(szFind As String,
                                          szReplace As String,
                                          bMatchCase As Boolean) As Integer
        Dim nNumReplacements As Integer = 0
        Try
            ' Replacement ignores caret and selection and always scans from the document start.
            Dim objPointer As TextPointer = rtb.Document.ContentStart
            Dim eComparison = StringComparison.CurrentCultureIgnoreCase
            If bMatchCase = True Then eComparison = System.StringComparison.CurrentCulture
            While Not objPointer Is Nothing
                If objPointer.GetPointerContext(LogicalDirection.Forward) = TextPointerContext.Text Then
                    Dim szText As String = objPointer.GetTextInRun(LogicalDirection.Forward)
                    ' Matches inside a run are handled from last to first, so replacing one never
                    ' shifts the offsets of the matches still to do.
                    Dim nIndex As Integer = szText.LastIndexOf(szFind, eComparison)

                    While nIndex >= 0

                        Dim objFoundPosition As TextPointer
                        objFoundPosition = objPointer.GetPositionAtOffset(nIndex)

                        Dim objTR As New TextRange(objFoundPosition, objFoundPosition.GetPositionAtOffset(szFind.Length))
                        ReplaceTextRangeText(objTR, szReplace, bMatchCase)

                        nNumReplacements = nNumReplacements + 1

                        ' For "cat cat", the first match is at 4; searching backward from 3 then
                        ' finds 0, which ends the loop. The nIndex > 0 guard avoids passing a
                        ' start index of -1.
                        nIndex = If(nIndex > 0, szText.LastIndexOf(szFind, nIndex - 1, eComparison), -1)

                    End While

                End If
                objPointer = objPointer.GetNextContextPosition(LogicalDirection.Forward)
            End While
        Catch ex As Exception
        End Try
        Return nNumReplacements
    End Function

    Private Sub ReplaceTextRangeText(ByRef objTR As TextRange,
                                     szReplace As String,
                                     bMatchCase As Boolean)
        ' Uses the same capitalisation rule as ReplaceSelectedText, but applied to a given range
        ' instead of the selection.
        If bMatchCase = False AndAlso szReplace.Length > 0 Then
            Dim szFirstLetter As String = objTR.Text.Substring(0, 1)
            If szFirstLetter = UCase(szFirstLetter) Then
                szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)
            End If
        End If
        objTR.Text = szReplace
    End Sub

    Public Sub SetScaleFactor(value As Double)
        ' Only sets the sldZoom slider's value; whatever is bound to that slider applies the
        ' scale.
        Me.sldZoom.Value = value
    End Sub

    ' Event Handlers

    Private Sub rtb_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles rtb.SelectionChanged
        RaiseEvent SelectionChanged(sender, e)
    End Sub

    Private Sub ctlTextEntry_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        ' Passes focus that lands on the control through to rtb, so keyboard input reaches the
        ' text box.
        rtb.Focus()
    End Sub

    Private Sub rtb_LostFocus(sender As Object, e As RoutedEventArgs) Handles rtb.LostFocus
        ' Marks the event handled, so rtb's LostFocus does not keep routing past this control.
        e.Handled = True
    End Sub

End Class
