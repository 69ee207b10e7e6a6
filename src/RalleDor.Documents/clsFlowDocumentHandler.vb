Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports Ionic.Zip

''' <summary>
''' Copying, merging and page layout of flow documents, page numbering for their paginator and
''' their conversion to a web page.
''' </summary>
Public Class clsFlowDocumentHandler

    ''' <summary>
    ''' Deep copy by a XAML round trip, so the copy shares no block with the source.
    ''' </summary>
    Public Function CloneFlowDocumentObject(ByVal objSource As FlowDocument) As FlowDocument
        ' A source of Nothing gives Nothing, but MergeFlowDocuments checks for Nothing before it
        ' calls this, so it never gets Nothing from here.
        If objSource Is Nothing Then Return Nothing
        ' XamlReader.Load builds a new object tree from the saved markup, so every block in the
        ' copy has the copy as its parent and can be moved without touching objSource.
        Dim szString As String = XamlWriter.Save(objSource)
        Dim sr As New System.IO.StringReader(szString)
        Dim xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(sr)
        Return CType(XamlReader.Load(xr), FlowDocument)
    End Function

    ''' <summary>
    ''' A4 pages with a single column, as the paginator expects before it lays out pages.
    ''' </summary>
    Public Sub SetFlowDocumentDefaults(ByVal objFD As FlowDocument)
        ' At 96 device-independent pixels per inch, 793.7 by 1122.5 is 8.27 by 11.69 inches, the
        ' 210 by 297 mm of A4.
        objFD.PageWidth = 793.7
        objFD.PageHeight = 1122.5
        ' Ninety-six units is one inch of padding on every side, which leaves a text area 601.7
        ' wide.
        objFD.PagePadding = New Thickness(96)
        objFD.ColumnGap = 0
        ' Setting the column width to the full page width, wider than the space between the
        ' paddings, with no gap, leaves room for one column only.
        objFD.ColumnWidth = objFD.PageWidth
    End Sub

    ''' <summary>
    ''' Appends copies of the source's blocks to the target, after an optional title paragraph;
    ''' the first appended block starts a new page when bInsertPageBreakBefore is set.
    ''' </summary>
    Public Function MergeFlowDocuments(ByVal objTarget As FlowDocument, ByVal objSource As FlowDocument, Optional ByVal bInsertPageBreakBefore As Boolean = False, Optional ByVal objParaTitle As Paragraph = Nothing) As Boolean
        Try
            Dim objBlocks As New List(Of Block)
            ' The title, when given, becomes objBlocks(0), so it is the block that takes the page
            ' break. Without a title, the first copied block takes it.
            If objParaTitle IsNot Nothing Then objBlocks.Add(objParaTitle)
            ' ToList takes a snapshot of the copy's blocks, so the loop below can remove them from
            ' the copy while it walks this list.
            If objSource IsNot Nothing Then objBlocks.AddRange(CloneFlowDocumentObject(objSource).Blocks.ToList)
            ' The flag is assigned either way, so passing False also clears a page break the first
            ' block already had.
            If objBlocks.Count > 0 Then objBlocks(0).BreakPageBefore = bInsertPageBreakBefore
            For Each objBlock As Block In objBlocks
                ' A block can belong to only one document, so each one is first detached from its
                ' current parent. A title paragraph that sits in another document is moved, not
                ' copied.
                If objBlock.Parent IsNot Nothing Then CType(objBlock.Parent, FlowDocument).Blocks.Remove(objBlock)
                objTarget.Blocks.Add(objBlock)
            Next
            ' True means every block was appended. When an exception is caught, the blocks added
            ' before it stay in objTarget.
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hands out the inner paginator's pages with the page number drawn at the foot of each,
    ''' except the first page when bNoFirstPageNumber is set.
    ''' </summary>
    Public Class DocumentPaginatorWrapper
        Inherits DocumentPaginator

        ''' <summary>
        ''' The inner paginator does the layout. Every property below forwards to it, and GetPage
        ''' adds the number on top of its pages.
        ''' </summary>
        Private m_objPaginator As DocumentPaginator
        Private m_bNoFirstPageNumber As Boolean

        Public Sub New(ByVal objPaginator As DocumentPaginator, ByVal objPageSize As Size, ByVal bNoFirstPageNumber As Boolean)
            m_objPaginator = objPaginator
            m_bNoFirstPageNumber = bNoFirstPageNumber
            ' A Size.Empty or zero-width size keeps the inner paginator's own page size.
            If Not objPageSize.IsEmpty AndAlso objPageSize.Width > 0 Then m_objPaginator.PageSize = objPageSize
        End Sub

        Public Overrides Function GetPage(ByVal pageNumber As Integer) As DocumentPage
            ' pageNumber is zero-based, so page 0 is printed as 1.
            Dim objPage As DocumentPage = m_objPaginator.GetPage(pageNumber)
            If pageNumber = 0 AndAlso m_bNoFirstPageNumber Then Return objPage

            ' The inner page's visual is left unchanged. It and a separate DrawingVisual carrying
            ' the number are both placed in a new container.
            Dim objVisual As New Media.ContainerVisual
            objVisual.Children.Add(objPage.Visual)
            Dim objNumber As New Media.DrawingVisual
            Using dc As Media.DrawingContext = objNumber.RenderOpen()
                Dim objText As New Media.FormattedText((pageNumber + 1).ToString, Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, New Media.Typeface("Times New Roman"), 12, Media.Brushes.Black)
                ' Centred across the page and 48 up from the bottom edge. On a 793.7-wide page
                ' with text 7 wide, x is 393.35. With the 96 padding from SetFlowDocumentDefaults,
                ' the number sits halfway into the bottom margin.
                dc.DrawText(objText, New Point((objPage.Size.Width - objText.Width) / 2, objPage.Size.Height - 48))
            End Using
            objVisual.Children.Add(objNumber)
            ' The new page keeps the inner page's size, bleed box and content box, so only the
            ' added number differs from the inner page.
            Return New DocumentPage(objVisual, objPage.Size, objPage.BleedBox, objPage.ContentBox)
        End Function

        Public Overrides ReadOnly Property IsPageCountValid As Boolean
            Get
                Return m_objPaginator.IsPageCountValid
            End Get
        End Property

        Public Overrides ReadOnly Property PageCount As Integer
            Get
                Return m_objPaginator.PageCount
            End Get
        End Property

        Public Overrides Property PageSize As Size
            Get
                Return m_objPaginator.PageSize
            End Get
            Set(ByVal value As Size)
                m_objPaginator.PageSize = value
            End Set
        End Property

        Public Overrides ReadOnly Property Source As IDocumentPaginatorSource
            Get
                Return m_objPaginator.Source
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Writes a flow document as one HTML page: paragraphs, lists, tables, bold, italic and
    ''' underline.
    ''' </summary>
    Public Class clsHTMLConverter
        ''' <summary>
        ''' Holds the output of the last successful CreateHTML. Both save methods write whatever it
        ''' holds, which is "" before any successful call.
        ''' </summary>
        Public szHTML As String = ""

        Public Function CreateHTML(ByVal objFD As FlowDocument, ByVal szTitle As String) As Boolean
            Try
                Dim sb As New System.Text.StringBuilder
                sb.Append("<!DOCTYPE html>" & vbCrLf & "<html><head><meta charset=""utf-8""><title>" & Encode(szTitle) & "</title></head><body>" & vbCrLf)
                AppendBlocks(sb, objFD.Blocks)
                sb.Append("</body></html>" & vbCrLf)
                ' szHTML is replaced only after the whole page has been built, so a failed call
                ' leaves the previous HTML in place.
                szHTML = sb.ToString
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Sub SaveHTMLToFile(ByVal szPath As String)
            System.IO.File.WriteAllText(szPath, szHTML, System.Text.Encoding.UTF8)
        End Sub

        Public Sub SaveAllAsZipFile(ByVal szPath As String)
            ' The archive holds a single entry, index.html, with the same text that SaveHTMLToFile
            ' writes.
            Using objZip As New ZipFile()
                objZip.AddEntry("index.html", szHTML, System.Text.Encoding.UTF8)
                objZip.Save(szPath)
            End Using
        End Sub

        ''' <summary>
        ''' Recurses through list items, table cells and sections. Blocks of any other type, such as
        ''' a BlockUIContainer, write nothing.
        ''' </summary>
        Private Sub AppendBlocks(ByVal sb As System.Text.StringBuilder, ByVal objBlocks As IEnumerable(Of Block))
            For Each objBlock As Block In objBlocks
                If TypeOf objBlock Is Paragraph Then
                    sb.Append("<p>")
                    AppendInlines(sb, CType(objBlock, Paragraph).Inlines)
                    sb.Append("</p>" & vbCrLf)
                ElseIf TypeOf objBlock Is List Then
                    Dim objList As List = CType(objBlock, List)
                    ' Only Decimal markers give a numbered list. Every other marker style,
                    ' including None and letters, gives a bulleted list.
                    Dim szTag As String = If(objList.MarkerStyle = TextMarkerStyle.Decimal, "ol", "ul")
                    sb.Append("<" & szTag & ">" & vbCrLf)
                    For Each objItem As ListItem In objList.ListItems
                        sb.Append("<li>")
                        AppendBlocks(sb, objItem.Blocks)
                        sb.Append("</li>" & vbCrLf)
                    Next
                    sb.Append("</" & szTag & ">" & vbCrLf)
                ElseIf TypeOf objBlock Is Table Then
                    sb.Append("<table>" & vbCrLf)
                    ' Header and body row groups alike become plain rows, with no header cells.
                    For Each objGroup As TableRowGroup In CType(objBlock, Table).RowGroups
                        For Each objRow As TableRow In objGroup.Rows
                            sb.Append("<tr>")
                            For Each objCell As TableCell In objRow.Cells
                                sb.Append("<td>")
                                AppendBlocks(sb, objCell.Blocks)
                                sb.Append("</td>")
                            Next
                            sb.Append("</tr>" & vbCrLf)
                        Next
                    Next
                    sb.Append("</table>" & vbCrLf)
                ElseIf TypeOf objBlock Is Section Then
                    ' A section has no tag of its own; its blocks are written in place.
                    AppendBlocks(sb, CType(objBlock, Section).Blocks)
                End If
            Next
        End Sub

        Private Sub AppendInlines(ByVal sb As System.Text.StringBuilder, ByVal objInlines As InlineCollection)
            For Each objInline As Inline In objInlines
                Dim szOpen As String = ""
                Dim szClose As String = ""
                ' Closing tags are prepended so they nest in reverse order: bold and italic give
                ' <b><i>text</i></b>. Weights from 700 up count as bold, so SemiBold (600) does
                ' not and ExtraBold (800) does.
                If objInline.FontWeight.ToOpenTypeWeight >= FontWeights.Bold.ToOpenTypeWeight Then szOpen &= "<b>" : szClose = "</b>" & szClose
                If objInline.FontStyle = FontStyles.Italic Then szOpen &= "<i>" : szClose = "</i>" & szClose
                ' Any text decoration, including strikethrough or overline, is written as
                ' underline.
                If objInline.TextDecorations IsNot Nothing AndAlso objInline.TextDecorations.Count > 0 Then szOpen &= "<u>" : szClose = "</u>" & szClose
                sb.Append(szOpen)
                If TypeOf objInline Is Run Then
                    sb.Append(Encode(CType(objInline, Run).Text))
                ElseIf TypeOf objInline Is LineBreak Then
                    sb.Append("<br>")
                ElseIf TypeOf objInline Is Span Then
                    AppendInlines(sb, CType(objInline, Span).Inlines)
                End If
                sb.Append(szClose)
            Next
        End Sub

        Private Function Encode(ByVal szText As String) As String
            ' Escapes characters such as <, > and &, so document text cannot open tags in the
            ' page.
            Return System.Net.WebUtility.HtmlEncode(szText)
        End Function
    End Class

End Class
