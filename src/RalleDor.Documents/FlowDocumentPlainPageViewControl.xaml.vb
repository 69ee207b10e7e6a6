Imports System.Threading
Imports ioPath = System.IO.Path

Imports wControls = System.Windows.Controls
Imports wDocuments = System.Windows.Documents
Imports wMedia = System.Windows.Media
Imports System
Imports System.Windows
Imports System.Windows.Documents

''' <summary>
''' Tracks the current page itself in m_iPage: 1-based, with 0 meaning no document. The viewer's
''' page is never read back, so page moves must go through PageForward or PageBack.
''' </summary>
Public Class FlowDocumentPlainPageViewControl
    Private m_iPage As Integer
    Private m_isTestData As Boolean
    Private m_szPageText As String = ""

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Property Document() As FlowDocument
        Get
            ' Returns the clone shown by the viewer, not the object that was assigned.
            Return dvMain.Document
        End Get
        Set(ByVal value As FlowDocument)

            ' must set visibility to hidden before updating otherwise it jumps straight to page 2
            dvMain.Visibility = Windows.Visibility.Hidden

            '----------------------------------------------------------------------------
            '   - create a new object instead of assigning existing object
            '----------------------------------------------------------------------------
            Dim objOrg As FlowDocument
            Dim objClone As FlowDocument
            Dim fH As New clsFlowDocumentHandler
            objOrg = value
            ' The viewer and the handler below use this clone, so SetToTextToBlack and SelectText
            ' recolor the clone the viewer shows.
            objClone = fH.CloneFlowDocumentObject(objOrg)
            dvMain.Document = objClone
            ' Hyperlink.Click bubbles, so one handler on the document catches every link in it.
            If objClone IsNot Nothing Then objClone.AddHandler(wDocuments.Hyperlink.ClickEvent, New System.Windows.RoutedEventHandler(AddressOf HyperlinkClick))

            ' When the clone is Nothing, the viewer stays hidden and m_iPage and the cached page
            ' text keep their old values.
            If dvMain.Document Is Nothing Then
                Exit Property
            Else
                SetToTextToBlack()
            End If

            m_iPage = 1    ' go to the first page
            m_isTestData = False

            ' calculate the text on this page
            CalculatePageText()

            ' show
            dvMain.Visibility = Windows.Visibility.Visible

        End Set
    End Property

    Property Page() As Integer
        Get
            Return m_iPage
        End Get
        Set(ByVal Value As Integer)

            ' must set visibility to hidden before updating otherwise it jumps straight to page 2
            dvMain.Visibility = Windows.Visibility.Hidden

            ' Moves one page at a time from m_iPage; an equal Value only recalculates the text.
            If Value > m_iPage Then
                ' page forward
                PageForward(Value - m_iPage)

            ElseIf Value < m_iPage Then
                ' page back
                PageBack(m_iPage - Value)

            End If

            ' calculate the text on this page
            CalculatePageText()

            ' show
            dvMain.Visibility = Windows.Visibility.Visible

        End Set
    End Property

    Public ReadOnly Property Pages() As Integer
        Get
            Return dvMain.PageCount
        End Get
    End Property

    Public ReadOnly Property ZoomMin() As Integer
        Get
            Return dvMain.MinZoom
        End Get
    End Property

    Public ReadOnly Property ZoomMax() As Integer
        Get
            Return dvMain.MaxZoom
        End Get
    End Property

    ''' <summary>
    ''' The viewer's zoom is a Double; this Integer property rounds it half to even, so 62.5 reads
    ''' as 62.
    ''' </summary>
    Public Property Zoom() As Integer
        Get
            Return dvMain.Zoom
        End Get
        Set(value As Integer)
            dvMain.Zoom = value
        End Set
    End Property

    Public Property ZoomIncrement() As Integer
        Get
            Return dvMain.ZoomIncrement
        End Get
        Set(value As Integer)
            dvMain.ZoomIncrement = value
        End Set
    End Property

    Public Property isTestData() As Boolean
        Get
            Return m_isTestData
        End Get
        Set(bValue As Boolean)

            ' Test data replaces the document directly, skipping the clone, hyperlink handler,
            ' black text and page-text calculation that the Document setter does.
            If bValue = True Then

                Dim objFD As FlowDocument

                Dim pLoremI As Paragraph = New Paragraph
                pLoremI.FontSize = 24
                pLoremI.FontWeight = FontWeights.Bold
                Dim str As String = "Bedford was a market town for the surrounding " & _
                                     "agricultural region from the early Middle Ages" & _
                                     "[citation needed] " & _
                                     "The Anglo-Saxon King Offa of Mercia was buried " & _
                                     "in the town in 796.[1]  In 886 it became a " & _
                                     "boundary town separating Wessex and Danelaw.[2][3] " & _
                                     " It was the seat of the Barony of Bedford. " & _
                                     "In 919 Edward the Elder built the town's first " & _
                                     "known fortress, on the south side of the River " & _
                                     "Ouse and there received the area's submission. " & _
                                     "This fortress was destroyed by the Danes. " & _
                                     "William II gave the barony of Bedford to Paine " & _
                                     "de Beauchamp who built a new, strong castle. " & _
                                     "The new Bedford Castle was razed in 1224 and " & _
                                     "today only a mound remains."

                pLoremI.Inlines.Add(New Run(str))
                str = "Bedford traces its borough charter in 1166 by Henry " & _
                      "II[5]  and elected two members to the unreformed House " & _
                      "of Commons"
                pLoremI.Inlines.Add(New Run(str))

                str = "Bedford remained a small agricultural town, with wool being " & _
                    "an important industry in the area for much of the Middle Ages" & _
                    "[citation needed] From the 1560s Bedford and much of " & _
                    "Bedfordshire became one of the main centres of England's " & _
                    "Lace industry, with skilled lace-makers such as the Flemings" & _
                    "[citation needed] and then later the Huguenots " & _
                    "emigrating from Europe to settle in the town and surrounding " & _
                    "county.[6]  Lace continued to be an important industry in " & _
                    "Bedford up until the early 20th century."
                pLoremI.Inlines.Add(New Run(str))

                str = "The River Great Ouse became navigable as far as Bedford in " & _
                    "1689. Wool declined in importance with brewing becoming a " & _
                    "major industry in the town."
                pLoremI.Inlines.Add(New Run(str))

                objFD = New FlowDocument()
                objFD.Blocks.Add(pLoremI)
                dvMain.Document = objFD
                m_iPage = 1    ' go to the first page

            Else

                dvMain.Document = Nothing
                ' With m_iPage at 0, CalculatePageText returns an empty string and SelectText does
                ' nothing.
                m_iPage = 0

            End If

            m_isTestData = bValue
            m_szPageText = ""

        End Set
    End Property

    Public ReadOnly Property GetPageText()
        Get

            ' An empty string counts as not cached, so a page with no text is recalculated on
            ' every read.
            If m_szPageText = "" Then

                ' must set visibility to hidden before updating otherwise it jumps straight to page 2
                dvMain.Visibility = Windows.Visibility.Hidden

                ' calculate the text on this page
                CalculatePageText()

                ' show
                dvMain.Visibility = Windows.Visibility.Visible

            End If

            Return m_szPageText

        End Get
    End Property

    ''' <summary>
    ''' Reads the start of the page in PageViews(0), flips to the next page to read its start, then
    ''' flips back. The page text is what lies between the two. Any exception leaves an empty
    ''' string.
    ''' </summary>
    Private Sub CalculatePageText()

        Try

            If m_iPage > dvMain.PageCount Or
                m_iPage < 1 Then

                m_szPageText = ""
                Exit Sub

            End If

            ' The cached text keeps its previous value here.
            If dvMain.PageViews Is Nothing Then
                Exit Sub
            End If

            Dim tpNext As TextPointer

            ' get the start of this page
            Dim paginatorBase As wControls.Primitives.DocumentPageView = dvMain.PageViews(0)
            Dim paginator As DynamicDocumentPaginator = paginatorBase.DocumentPaginator
            Dim docpage As DocumentPage
            Dim tpStart As TextPointer = paginator.GetPagePosition(dvMain.PageViews(0).DocumentPage)

            ' get the end of this page --------------------------------------------------------------------
            ' is it the last page?
            If m_iPage = dvMain.PageCount Then
                ' the end of this page is the end of the document
                Dim textRange As New TextRange(tpStart, tpStart.DocumentEnd)
                m_szPageText = textRange.Text
                Exit Sub

            Else

                ' get the start of the next page

                ' The PageViews collection is repopulated when we flip to next page.
                ' In order to refetch a DocumentPaginator for the next page we must
                ' give some time for rendering. Application.DoEvents is what pauses
                ' thread to give time for rendering.

                dvMain.NextPage()
                System.Windows.Forms.Application.DoEvents()

                paginator = DirectCast(dvMain.PageViews(0).DocumentPaginator, DynamicDocumentPaginator)
                docpage = dvMain.PageViews(0).DocumentPage

                Dim i As Integer = 0
                ' Polls up to 1000 times until the next page is rendered.
                While docpage Is DocumentPage.Missing And i < 1000
                    paginator = DirectCast(dvMain.PageViews(0).DocumentPaginator, DynamicDocumentPaginator)
                    docpage = dvMain.PageViews(0).DocumentPage
                    System.Windows.Forms.Application.DoEvents()
                    i = i + 1
                End While

				' Both paths call PreviousPage, so the viewer returns to this page.
				If (docpage Is DocumentPage.Missing) Then
					m_szPageText = ""
					dvMain.PreviousPage()
					Exit Sub
				Else
					tpNext = paginator.GetPagePosition(dvMain.PageViews(0).DocumentPage)
					dvMain.PreviousPage()
				End If

                '' create a text range and return to the calling code
                Dim textRange As New TextRange(tpStart, tpNext)
                m_szPageText = textRange.Text
            End If


        Catch ex As Exception

            m_szPageText = ""

        End Try

    End Sub

    Public Event HyperlinkClicked(ByVal szHyperlink As String)

    ''' <summary>
    ''' A page past PageCount hides the viewer instead of clamping, and m_iPage still counts up. A
    ''' PageCount of 0 is treated as valid.
    ''' </summary>
    Sub PageForward(Optional ByVal iPages As Integer = 1)

        m_szPageText = ""

        For x As Integer = 1 To iPages

            ' increment the page
            m_iPage += 1

            ' is this a legitimate page?
            If m_iPage >= 1 And m_iPage <= dvMain.PageCount _
                Or dvMain.PageCount = 0 Then

                ' make sure we can see it
                If dvMain.Visibility = Visibility.Hidden Then
                    dvMain.Visibility = Windows.Visibility.Visible
                End If

                ' Going from 0 to 1 does not move the viewer, which already shows the first page.
                If m_iPage > 1 Then
                    ' then do the actual page-forward
                    dvMain.NextPage()
                End If

            Else

                ' this is not a legitimate page, make sure it is hidden
                dvMain.Visibility = Windows.Visibility.Hidden


            End If

        Next

        Exit Sub

    End Sub

    ''' <summary>
    ''' Going to 0 or below hides the viewer while m_iPage keeps counting down.
    ''' </summary>
    Sub PageBack(Optional ByVal iPages As Integer = 1)

        m_szPageText = ""

        For x As Integer = 1 To iPages

            ' decrement the page
            m_iPage -= 1

            ' is this a legitimate page?
            If m_iPage >= 1 And m_iPage <= dvMain.PageCount Then

                ' make sure we can see it
                If m_iPage < dvMain.PageCount Then
                    ' Skipped when arriving at PageCount from beyond it, since PageForward never
                    ' moves the viewer past the last page.
                    dvMain.PreviousPage()
                End If

                If dvMain.Visibility = Visibility.Hidden Then
                    dvMain.Visibility = Windows.Visibility.Visible
                End If


            Else

                ' this is not a legitimate page, make sure it is hidden
                dvMain.Visibility = Windows.Visibility.Hidden


            End If

        Next

        Exit Sub

    End Sub

    ''' <summary>
    ''' iCharPos and iWordLength index m_szPageText, so the text must be calculated for the current
    ''' page first.
    ''' </summary>
    Sub SelectText(ByVal szWord As String, ByVal iCharPos As Integer, ByVal iWordLength As Integer)

        If m_iPage > dvMain.PageCount Or
            m_iPage < 1 Then

            Exit Sub

        End If

        If dvMain.PageViews Is Nothing Then
            Exit Sub
        End If

        ' Get the start of the current page.
        Dim paginatorBase As wControls.Primitives.DocumentPageView = dvMain.PageViews(0)
        Dim paginator As DynamicDocumentPaginator = paginatorBase.DocumentPaginator
        Dim tpStart As TextPointer = paginator.GetPagePosition(dvMain.PageViews(0).DocumentPage)

        Dim tpWordStart As TextPointer
        Dim tpWordNext As TextPointer
		Dim szPageText As String
		Dim szParts() As String
		' An iCharPos beyond the length of m_szPageText throws here and is not caught.
		szPageText = m_szPageText.Substring(0, iCharPos)
        ' Each CRLF before iCharPos adds a part. For example, two CRLFs give 3 parts, so iCharPos
        ' 20 becomes 20 - 5 = 15 below.
        szParts = Split(szPageText, vbCrLf)

        ' there are two linefeed entries per line in the array,
        ' deduct those entries - dont forget the -1 because otherwise we are off-by-one
        iCharPos = iCharPos - ((szParts.Count * 2) - 1)
        tpWordStart = GetRTFTextPoint(tpStart, iCharPos)
        tpWordNext = GetRTFTextPoint(tpStart, iCharPos + iWordLength)
        Dim textRange As New TextRange(tpWordStart, tpWordNext)
        ' The blue stays until SetToTextToBlack or a new Document resets all text to black.
        textRange.ApplyPropertyValue(TextElement.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Windows.Media.Colors.Blue))
    End Sub

    ''' <summary>
    ''' Steps forward one symbol at a time, counting a step only when the symbol behind is text or
    ''' the document start. Stops at the document end; x of 0 or less returns start.
    ''' </summary>
    Private Function GetRTFTextPoint(ByVal start As TextPointer, ByVal x As Integer) As TextPointer

        Dim txtPointerX As TextPointer
        Dim txtPointerReturn As TextPointer

        '' move up to x chars
        txtPointerReturn = start

        Dim iCounter As Integer = 0
        While iCounter < x

            ' only increment the counter if the text is not a paragraph start/end
            ' or if it is not the start of the document. Otherwise it might mess
            ' up your count
            If txtPointerReturn.GetPointerContext(LogicalDirection.Backward) = TextPointerContext.Text Or
               txtPointerReturn.GetPointerContext(LogicalDirection.Backward) = TextPointerContext.None Then
                iCounter += 1
            End If

            ' make sure we haven’t hit the end of the document
            txtPointerX = txtPointerReturn.GetPositionAtOffset(1, LogicalDirection.Forward)
            If txtPointerX Is Nothing Then
                Return txtPointerReturn
            End If

            txtPointerReturn = txtPointerReturn.GetPositionAtOffset(1, LogicalDirection.Forward)

        End While

        Return txtPointerReturn

    End Function

    Public Sub SetToTextToBlack()
        ' Any failure is swallowed and the colors stay as they were.
        Try
            Dim fldoc As FlowDocument = dvMain.Document
            If fldoc Is Nothing Then Exit Sub
            Dim textRange As New TextRange(fldoc.ContentStart, fldoc.ContentEnd)
            textRange.ApplyPropertyValue(TextElement.ForegroundProperty, New System.Windows.Media.SolidColorBrush(Windows.Media.Colors.Black))
        Catch ex As Exception

        End Try
    End Sub

    Private Sub HyperlinkClick(sender As Object, e As RoutedEventArgs)
        ' Retrieve navigated Uri property
        Dim hyperLink As Hyperlink = CType(e.Source, Hyperlink)
        Dim clickedUri As Uri = hyperLink.NavigateUri
        If clickedUri Is Nothing Then Exit Sub

        RaiseEvent HyperlinkClicked(clickedUri.OriginalString)

    End Sub
End Class
