' Wraps a rich text editor (NativeRTB) with a side canvas for notes, a zoom slider, and find and
' replace over the editor's FlowDocument. Most properties and events pass straight through to
' NativeRTB or cnvNotes, and the editor's SelectionChanged, LookupRequest and
' CropCreateSectionRequest events are raised again for the host. Find methods start at the caret
' and walk text runs with TextPointers, then select the match, centre it in view and focus the
' editor. ReplaceFindNext depends on a previous find having left the match selected. Replace-all
' walks the whole document from its start, and both replace paths use the same capitalisation
' rule.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports RalleDor.CoreGen
Imports RalleDor.DataModel
Imports RalleDor.Documents

Partial Public Class ctlNotedRichTextBox

#Region "Property Variables"

    ''' <summary>
    ''' Backing value for isNotesEnabled; it changes only through that setter, which also updates
    ''' the layout.
    ''' </summary>
    Private m_bIsNotesEnabled As Boolean

#End Region

#Region "Properties"

    Public Property isNotesEnabled() As Boolean
        Set(ByVal value As Boolean)
            ' Enabling opens the second grid column to 300 units and shows the canvas and
            ' splitter. Disabling hides them and collapses the column to 0, so the editor takes
            ' the full width.
            If value = True Then
                grdMain.ColumnDefinitions(1).Width = New GridLength(300)
                cnvNotes.Visibility = Windows.Visibility.Visible
                gsMain.Visibility = Windows.Visibility.Visible
            Else
                cnvNotes.Visibility = Windows.Visibility.Hidden
                gsMain.Visibility = Windows.Visibility.Hidden
                grdMain.ColumnDefinitions(1).Width = New GridLength(0)
            End If
            m_bIsNotesEnabled = value
        End Set
        Get
            Return m_bIsNotesEnabled
        End Get
    End Property

    Public Property Document() As System.Windows.Documents.FlowDocument
        Set(ByVal value As System.Windows.Documents.FlowDocument)
            '-----
            Dim objFDH As New clsFlowDocumentHandler()
            '-----
            NativeRTB.Document = objFDH.CloneFlowDocumentObject(value)
            ' Focusing after the load lets caret-based calls such as FindNext start inside the
            ' editor straight away.
            NativeRTB.Focus()
        End Set
        Get
            Return (NativeRTB.Document)
        End Get
    End Property

    Public ReadOnly Property SpellCheck() As System.Windows.Controls.SpellCheck
        Get
            Return (NativeRTB.SpellCheck)
        End Get
    End Property

    ''' <summary>
    ''' Shadows hides any inherited member named Selection, so callers of this control get the inner
    ''' editor's selection.
    ''' </summary>
    Public Shadows ReadOnly Property Selection() As System.Windows.Documents.TextSelection
        Get
            Return (NativeRTB.Selection)
        End Get
    End Property

    Public ReadOnly Property CaretPosition() As System.Windows.Documents.TextPointer
        Get
            Return (NativeRTB.CaretPosition)
        End Get
    End Property

#End Region

#Region "Public Events"

    Public Event SelectionChanged(ByVal sender As Object, ByVal e As RoutedEventArgs)

    Private Sub rtb_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles NativeRTB.SelectionChanged
        ' The inner editor is passed on as sender, not this control.
        RaiseEvent SelectionChanged(sender, e)
    End Sub

    Private Sub NativeRTB_LostFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles NativeRTB.LostFocus
        ' Marking LostFocus handled stops ancestors that do not ask for handled events from seeing
        ' it.
        e.Handled = True
    End Sub

#End Region

#Region "Public Methods"

    Public Sub RefreshSelection()
        NativeRTB.Selection.Select(NativeRTB.Selection.Start, NativeRTB.Selection.End)
    End Sub

    Public Sub AppendText(ByVal szText As String)
        NativeRTB.AppendText(szText)
    End Sub

    Public Sub ScrollToSelection()
        Try
            ' GetCharacterRect gives a top relative to the visible area, so adding VerticalOffset
            ' turns it into a document position. Subtracting half the height centres the match: a
            ' top of 50, an offset of 400 and a height of 300 scroll to 450 - 150 = 300. Any
            ' failure leaves the scroll position as it was.
            Dim dVertOff As Double = NativeRTB.Selection.Start.GetCharacterRect(LogicalDirection.Forward).Top + NativeRTB.VerticalOffset
            NativeRTB.ScrollToVerticalOffset(dVertOff - NativeRTB.ActualHeight / 2)
        Catch ex As Exception

        End Try
    End Sub

    Public Function FindNext(ByVal szFind As String, ByVal bMatchCase As Boolean) As Boolean
        Return (FindAndHighlightTextFromCurrentPosition(szFind, LogicalDirection.Forward, bMatchCase))
    End Function

    Public Function FindLast(ByVal szFind As String, ByVal bMatchCase As Boolean) As Boolean
        Try
            ' Moving the caret to the start of the current selection makes the backward search
            ' skip the match that is already highlighted.
            NativeRTB.CaretPosition = NativeRTB.Selection.Start
            Return (FindAndHighlightTextFromCurrentPosition(szFind, LogicalDirection.Backward, bMatchCase))
        Catch ex As Exception

        End Try
        Return (False)
    End Function

    Public Function ReplaceFindNext(ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean) As Boolean
        Dim bDoReplace As Boolean = False
        '-----
        If bMatchCase Then
            ' The current selection is replaced only if it equals the search text under the chosen
            ' case rule. A first call with nothing matching selected therefore just finds the next
            ' match.
            If NativeRTB.Selection.Text = szFind Then bDoReplace = True
        Else
            If LCase(NativeRTB.Selection.Text) = LCase(szFind) Then bDoReplace = True
        End If
        If bDoReplace Then ReplaceSelectedText(szReplace, bMatchCase)
        '-----
        Return (FindAndHighlightTextFromCurrentPosition(szFind, LogicalDirection.Forward, bMatchCase))
    End Function

    Private Sub ReplaceSelectedText(ByVal szReplace As String, ByVal bMatchCase As Boolean)
        Dim szFChar As String
        '-----
        If bMatchCase = False Then
            ' A lowercase replacement is capitalised only when the replaced text starts with an
            ' uppercase letter. For example, "Cat" replaced with "dog" gives "Dog".
            If szReplace.Length > 0 Then
                ' The first character's own case is tested: if UCase leaves it unchanged, the
                ' replacement's first letter is uppercased.
                szFChar = NativeRTB.Selection.Text.Substring(0, 1)
                If szFChar = UCase(szFChar) Then szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)
            End If
        End If
        NativeRTB.Selection.Text = szReplace
    End Sub

    Public Function ReplaceAll(ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean) As Integer
        Return (FindReplaceAllText(szFind, szReplace, bMatchCase))
    End Function

    ''' <summary>
    ''' Returns False and leaves the selection alone when nothing is found.
    ''' </summary>
    Private Function FindAndHighlightTextFromCurrentPosition(ByVal szFind As String, ByVal eDir As LogicalDirection, ByVal bMatchCase As Boolean) As Boolean
        Dim objTR As TextRange = FindTextFromCurrentPosition(szFind, eDir, bMatchCase)
        '-----
        If objTR Is Nothing Then Return (False)
        NativeRTB.Selection.Select(objTR.Start, objTR.End)
        ScrollToSelection()
        NativeRTB.Focus()
        Return (True)
    End Function

    Private Function FindTextFromCurrentPosition(ByVal szFind As String, ByVal eDir As LogicalDirection, ByVal bMatchCase As Boolean) As TextRange
        Dim ctrP As TextPointer
        Dim szFound As String
        Dim iFindIndex As Integer
        Dim ctrTPNext As TextPointer
        Dim eCompare As StringComparison
        '-----
        Try
            ' The search starts at the insertion position nearest the caret in the search
            ' direction and moves one context position at a time. Only text-run positions are
            ' examined, so each match must lie inside a single run.
            ctrP = NativeRTB.CaretPosition.GetInsertionPosition(eDir)
            eCompare = StringComparison.CurrentCultureIgnoreCase
            If bMatchCase = True Then eCompare = StringComparison.CurrentCulture
            Do While Not ctrP Is Nothing
                If ctrP.GetPointerContext(eDir) = TextPointerContext.Text Then
                    ' GetTextInRun returns only the run text on the search side of ctrP. For the
                    ' first run, that is the text after the caret (forward) or before it
                    ' (backward).
                    szFound = ctrP.GetTextInRun(eDir)
                    iFindIndex = -1 : ctrTPNext = Nothing
                    If eDir = LogicalDirection.Forward Then
                        iFindIndex = szFound.IndexOf(szFind, eCompare)
                        If iFindIndex >= 0 Then ctrTPNext = ctrP.GetPositionAtOffset(iFindIndex, LogicalDirection.Forward)
                    Else
                        iFindIndex = szFound.LastIndexOf(szFind, eCompare)
                        ' Going backward, the run text ends at ctrP, so the match start lies at a
                        ' negative offset. With run text "abcde" and search text "cd", LastIndexOf
                        ' gives 2, and 2 - 5 = -3 points just before "c".
                        If iFindIndex >= 0 Then ctrTPNext = ctrP.GetPositionAtOffset(iFindIndex - szFound.Length, LogicalDirection.Forward)
                    End If
                    If Not ctrTPNext Is Nothing Then Return (New TextRange(ctrTPNext, ctrTPNext.GetPositionAtOffset(szFind.Length, LogicalDirection.Forward)))
                End If
                ctrP = ctrP.GetNextContextPosition(eDir)
            Loop
            NativeRTB.Focus()
        Catch ex As Exception

        End Try
        ' Reached when the walk runs off the document's end or start, or when an exception is
        ' swallowed.
        Return (Nothing)
    End Function

    Private Function FindReplaceAllText(ByVal szFind As String, ByVal szReplace As String, ByVal bMatchCase As Boolean) As Integer
        Dim ctrP As TextPointer
        Dim szFound As String
        Dim iFindIndex As Integer
        Dim ctrTPNext As TextPointer
        Dim objReplaceTR As TextRange
        Dim eCompare As StringComparison
        Dim iTotalCount As Integer = 0
        '-----
        Try
            ' Replace-all ignores the caret and the selection and always scans from the document's
            ' start.
            ctrP = NativeRTB.Document.ContentStart
            eCompare = StringComparison.CurrentCultureIgnoreCase
            If bMatchCase = True Then eCompare = StringComparison.CurrentCulture
            Do While Not ctrP Is Nothing
                If ctrP.GetPointerContext(LogicalDirection.Forward) = TextPointerContext.Text Then
                    szFound = ctrP.GetTextInRun(LogicalDirection.Forward)
                    ' Matches in a run are replaced from last to first, so each replacement
                    ' changes only text after the offsets still to be used. In "a cat, a cat" with
                    ' search text "cat", index 9 is replaced first, then the search from 8
                    ' backward finds 2.
                    iFindIndex = szFound.LastIndexOf(szFind, eCompare)
                    Do While iFindIndex >= 0
                        ctrTPNext = ctrP.GetPositionAtOffset(iFindIndex)
                        objReplaceTR = New TextRange(ctrTPNext, ctrTPNext.GetPositionAtOffset(szFind.Length))
                        ReplaceTextRangeText(objReplaceTR, szReplace, bMatchCase)
                        iTotalCount += 1
                        If iFindIndex > 0 Then
                            ' The search resumes one character before the last match start, so a
                            ' match that begins there cannot be found twice.
                            iFindIndex = szFound.LastIndexOf(szFind, iFindIndex - 1, eCompare)
                        Else
                            iFindIndex = -1
                        End If
                    Loop
                End If
                ctrP = ctrP.GetNextContextPosition(LogicalDirection.Forward)
            Loop
        Catch ex As Exception

        End Try
        ' The count covers every replacement made before the walk ended, including when an
        ' exception stops it part way.
        Return (iTotalCount)
    End Function

    Private Sub ReplaceTextRangeText(ByRef objTR As TextRange, ByVal szReplace As String, ByVal bMatchCase As Boolean)
        Dim szFChar As String
        '-----
        If bMatchCase = False Then
            If szReplace.Length > 0 Then
                szFChar = objTR.Text.Substring(0, 1)
                If szFChar = UCase(szFChar) Then szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)
            End If
        End If
        ' Uses the same capitalisation rule as ReplaceSelectedText, applied to the given range
        ' rather than to the selection.
        objTR.Text = szReplace
    End Sub

#End Region

#Region "Methods to do with the NotesCanvas"

    ''' <summary>
    ''' Passes the notes canvas content through as a stream; reading and writing are both handled by
    ''' cnvNotes.
    ''' </summary>
    Public Property NotesCanvasXAML() As System.IO.MemoryStream
        Get
            Return cnvNotes.CanvasXMLStream
        End Get
        Set(ByVal value As System.IO.MemoryStream)
            cnvNotes.CanvasXMLStream = value
        End Set
    End Property

    Public ReadOnly Property CanvasChildrenCount() As Integer
        Get
            Return cnvNotes.objCanvasChildren.Count
        End Get
    End Property

#End Region

#Region "Methods to do with the Zoom"

    ''' <summary>
    ''' ZoomFactor and SetScaleFactor both write the slider, so either one triggers
    ''' sldZoom_ValueChanged and rescales the editor.
    ''' </summary>
    Public Property ZoomFactor() As Double
        Get
            Return sldZoom.Value
        End Get
        Set(ByVal value As Double)
            sldZoom.Value = value
        End Set
    End Property

    Public Sub SetScaleFactor(ByVal value As Double)
        sldZoom.Value = value
    End Sub

    ''' <summary>
    ''' The slider value scales the editor, e.g. 2 shows the prose at twice its size.
    ''' </summary>
    Private Sub sldZoom_ValueChanged(ByVal Value As Double) Handles sldZoom.ValueChanged
        ' A LayoutTransform, unlike a render transform, makes layout measure the editor at its
        ' scaled size, so the surrounding layout and scrolling follow the zoom.
        NativeRTB.LayoutTransform = New System.Windows.Media.ScaleTransform(Value, Value)
    End Sub

#End Region

#Region "General Events To Code Editor"

    Public Event LookupRequest(ByVal szWord As String)

    Private Sub NativeRTB_LookupRequest(ByVal szWord As String) Handles NativeRTB.LookupRequest
        RaiseEvent LookupRequest(szWord)
    End Sub

#End Region

#Region "Respond To Clipboard Events"

    ''' <summary>
    ''' Whatever value is written, true or false, the only effect is a refresh of the notes canvas.
    ''' </summary>
    Public WriteOnly Property Restricted() As Boolean
        Set(ByVal value As Boolean)
            cnvNotes.Refresh()
        End Set
    End Property

#End Region

#Region "Grab Selected Text As New Section"

    ''' <summary>
    ''' bCompleted is ByRef, so a host handler can set it and the value flows back through this
    ''' control to the code in NativeRTB that raised the request.
    ''' </summary>
    Public Event CropCreateSectionRequest(ByVal objFD As FlowDocument, ByVal bSubsection As Boolean, ByRef bCompleted As Boolean)

    Private Sub NativeRTB_CropCreateSectionRequest(ByVal objFD As System.Windows.Documents.FlowDocument, ByVal bSubsection As Boolean, ByRef bCompleted As Boolean) Handles NativeRTB.CropCreateSectionRequest
        RaiseEvent CropCreateSectionRequest(objFD, bSubsection, bCompleted)
    End Sub

#End Region

End Class
