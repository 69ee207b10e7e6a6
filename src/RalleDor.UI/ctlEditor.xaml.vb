Option Explicit On
Option Strict On

Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports RalleDor.CoreGen
Imports RalleDor.DataModel

''' <summary>
''' A UserControl based on RichTextBox that contains hooked up formatting commands linked to the toolbar at the top.
''' </summary>
Partial Public Class ctlEditor : Inherits UserControl

#Region "Properties"

    ''' <summary>
    ''' Gets or sets a FlowDocument object for this control
    ''' </summary>
    Public Property Document As FlowDocument
        Get
            'http://stackoverflow.com/questions/3666116/rich-textbox-flowdocument-binding
            ' Give cloned document to reader
            Document = CloneFlowDocumentObject(objNRTB.NativeRTB.Document)
        End Get
        Set(value As FlowDocument)
            ' A FlowDocument can belong to only one RichTextBox at a time, so the value must not
            ' already be hosted elsewhere.
            objNRTB.NativeRTB.Document = value
            objNRTB.NativeRTB.Focus()
        End Set
    End Property

#End Region

#Region "Constructor"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Sets the default font on the control which also effects new typing (but not copy pasted text in)
    ''' </summary>
    Public Sub SetDefaultFont(objFontFamily As FontFamily, fFontSize As Double)
        ' Any failure to set the font is swallowed and the previous font stays. These
        ' control-level values only show on text without its own font settings.
        Try
            objNRTB.NativeRTB.FontFamily = objFontFamily
            objNRTB.NativeRTB.FontSize = fFontSize
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The font of the header labels above the toolbar buttons
    ''' </summary>
    Public Property HeaderFontFamily As FontFamily
        Get
            Return objToolbar.tbHeader.FontFamily
        End Get
        Set(value As FontFamily)
            objToolbar.tbHeader.FontFamily = value
            objToolbar.tbTitle.FontFamily = value
            objToolbar.tbDoc.FontFamily = value
        End Set
    End Property

    Public Sub SetHeaderLabels(szObject As String, szDoc As String)
        ' Set parent document location and section title
        objToolbar.tbTitle.Text = szObject
        objToolbar.tbTitle.ToolTip = szObject
        objToolbar.tbDoc.Text = szDoc
        objToolbar.tbDoc.ToolTip = szDoc
    End Sub

    Public ReadOnly Property AllText As String
        Get
            ' This spans the whole document, including content outside the current selection.
            Dim range As New TextRange(objNRTB.NativeRTB.Document.ContentStart, objNRTB.NativeRTB.Document.ContentEnd)

            Return range.Text
        End Get
    End Property

    ''' <summary>
    ''' Synchronise side notes to thought object for saving. Call before save
    ''' </summary>
    Public Sub SyncSideNotesToThoughtObject(ByRef objThought As UDThought) ' Needs to be byref
        ' The canvas XAML and its child count are saved together and should be kept consistent.
        objThought.CanvasXMLStream = objNRTB.NotesCanvasXAML
        objThought.CanvasChildrenCount = objNRTB.CanvasChildrenCount
    End Sub

    ''' <summary>
    ''' Synchronise side notes from loaded thought before doing any operation with the notes canvas
    ''' </summary>
    Public Sub SyncSideNotesFromThoughtObject(ByRef objThought As UDThought) ' Needs to be byref
        ' This replaces the whole notes canvas with the thought's stored XAML.
        objNRTB.NotesCanvasXAML = objThought.CanvasXMLStream
    End Sub

#End Region

#Region "Notes Mode"

    Public WriteOnly Property NotesMode As Boolean
        Set(value As Boolean)
            objToolbar.NotesMode = value
            objNRTB.NativeRTB.NotesMode = value ' Adorner doesnt work when in readonly mode
        End Set
    End Property

#End Region

#Region "Commands"

#Region "Regular Handlers"

    Private Sub Request_Undo() Handles objToolbar.Request_Undo
        ' Perform undo
        ApplicationCommands.Undo.Execute(Nothing, objNRTB.NativeRTB)
    End Sub

    Private Sub Request_Redo() Handles objToolbar.Request_Redo
        ' Perform redo
        ApplicationCommands.Redo.Execute(Nothing, objNRTB.NativeRTB)
    End Sub

    Public Event TakeSnapshotRequest()
    Private Sub Request_Snapshot_Request() Handles objToolbar.Request_Snapshot
        ' The toolbar request is forwarded unchanged to whoever handles snapshots.
        RaiseEvent TakeSnapshotRequest()
    End Sub

    Private Sub Request_Paste() Handles objToolbar.Request_Paste
        ApplicationCommands.Paste.Execute(Nothing, objNRTB.NativeRTB)
    End Sub

    Private Sub Request_Cut() Handles objToolbar.Request_Cut
        ApplicationCommands.Cut.Execute(Nothing, objNRTB.NativeRTB)
    End Sub

    Private Sub Request_Copy() Handles objToolbar.Request_Copy
        ApplicationCommands.Copy.Execute(Nothing, objNRTB.NativeRTB)
    End Sub


    Private Sub Request_Bold(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Bold
        ' Apply bold style
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(TextElement.FontWeightProperty, If(isTogglePressed, FontWeights.Bold, DirectCast(FontWeights.Normal, Object)))
    End Sub

    Private Sub Request_Italic(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Italic
        ' Apply italic style
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(TextElement.FontStyleProperty, If(isTogglePressed, FontStyles.Italic, DirectCast(FontStyles.Normal, Object)))
    End Sub

    ''' <summary>
    ''' Underline and strikethrough share TextDecorationsProperty, so applying one replaces the
    ''' other, and turning either off clears both.
    ''' </summary>
    Private Sub Request_Underline(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Underline
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Inline.TextDecorationsProperty, If(isTogglePressed, TextDecorations.Underline, Nothing))
    End Sub

    Private Sub Request_StrikeThru(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_StrikeThru
        ' Turning this off sets decorations to Nothing, which also removes any underline.
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Inline.TextDecorationsProperty, If(isTogglePressed, TextDecorations.Strikethrough, Nothing))
    End Sub

    ''' <summary>
    ''' Change font size in editor
    ''' </summary>
    Private Sub objToolbar_Request_FontSize_Change(fSize As Double) Handles objToolbar.Request_FontSize_Change
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(TextElement.FontSizeProperty, fSize)

        ' Update default font size so typing with match the selection the size when finishing
        objSelectedItem.objDocument.DefaultFontSize = fSize

        ' Focus goes back to the editor, since the combo box took it.
        objNRTB.NativeRTB.Focus()
    End Sub

    ''' <summary>
    ''' Change font family in editor
    ''' </summary>
    Private Sub objToolbar_Request_FontFamily_Change(objFontFamily As FontFamily) Handles objToolbar.Request_FontFamily_Change
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(TextElement.FontFamilyProperty, objFontFamily)

        ' Update default font family so typing will match the selection when finishing
        objSelectedItem.objDocument.DefaultFontFamily = objFontFamily

        objNRTB.NativeRTB.Focus()
    End Sub

    ''' <summary>
    ''' Change brush color request for new text
    ''' </summary>
    Private Sub objToolbar_FontColorSelectedRequest(Brush As System.Windows.Media.Brush) Handles objToolbar.FontColorSelectedRequest
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(TextElement.ForegroundProperty, Brush)

    End Sub

    ''' <summary>
    ''' isTogglePressed is ignored; ToggleNumbering flips based on the current paragraphs.
    ''' </summary>
    Private Sub Request_Numbering(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Numbering
        EditingCommands.ToggleNumbering.Execute(Nothing, objNRTB.NativeRTB)
    End Sub

    Private Sub Request_Bullets(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Bullets
        EditingCommands.ToggleBullets.Execute(Nothing, objNRTB.NativeRTB)
    End Sub

    Private Sub Request_ParaLeftToRight(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_ParaLeftToRight
        ' Unpressing left-to-right switches the paragraph to right-to-left rather than leaving it
        ' unset.
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Block.FlowDirectionProperty, If(isTogglePressed, FlowDirection.LeftToRight, FlowDirection.RightToLeft))
    End Sub

    Private Sub Request_ParaRightToLeft(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_ParaRightToLeft
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Block.FlowDirectionProperty, If(isTogglePressed, FlowDirection.RightToLeft, FlowDirection.LeftToRight))
    End Sub

    Private Sub Request_AlignLeft(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_AlignLeft
        ' Both branches apply Left, so unpressing Left keeps the text left aligned.
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, If(isTogglePressed, TextAlignment.Left, TextAlignment.Left))
    End Sub

    Private Sub Request_AlignCentre(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_AlignCentre
        ' Unpressing any other alignment button falls back to Left.
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, If(isTogglePressed, TextAlignment.Center, TextAlignment.Left))
    End Sub

    Private Sub Request_AlignRight(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_AlignRight
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, If(isTogglePressed, TextAlignment.Right, TextAlignment.Left))
    End Sub

    Private Sub Request_AlignJustify(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_AlignJustify
        objNRTB.NativeRTB.Selection.ApplyPropertyValue(Block.TextAlignmentProperty, If(isTogglePressed, TextAlignment.Justify, TextAlignment.Left))
    End Sub

    Private Sub objToolbar_Request_Notes(isTogglePressed As Boolean) Handles objToolbar.Request_Notes
        ' This flips the current state and ignores isTogglePressed. It only matches the button
        ' while every press reaches this handler.
        objNRTB.isNotesEnabled = Not objNRTB.isNotesEnabled
    End Sub

    Private Sub Request_Spelling(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Spelling
        objNRTB.NativeRTB.SpellCheck.IsEnabled = isTogglePressed
    End Sub

    Private Sub Request_Words(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Words
        ToggleWordsPanel()
    End Sub

#End Region

#Region "Vista Feature Handlers"

#Region "Read Back"

    Private WithEvents m_objSpeech As New clsSpeech

    ''' <summary>
    ''' Read prose aloud to the user. isTogglePressed is false when already pressed and pressed button was clicked again
    ''' </summary>
    Private Sub Request_Readback(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Readback
        Try
            If isTogglePressed = True Then
                objTips.ShowTip(clsTips.eTip.Readback)

                ' Added BusyIndicator as Speak freezes FW if the rate mode is on the second slowest
                BusyIndicator.SetBusy(True)
                ' A non-empty selection reads only the selection; otherwise the whole document is
                ' read.
                If objNRTB.NativeRTB.Selection.Text <> "" Then
                    ' Read Selection
                    m_objSpeech.Speak(objNRTB.NativeRTB.Selection.Text, -2, False)

                    ' Set focus back to the text box as it comes off when using buttons
                    objNRTB.NativeRTB.Focus()
                Else

                    Dim range As New TextRange(objNRTB.NativeRTB.Document.ContentStart, objNRTB.NativeRTB.Document.ContentEnd)
                    m_objSpeech.Speak(range.Text, -2, False)
                End If

                BusyIndicator.SetBusy(False)
            Else
                BusyIndicator.SetBusy(True)
                m_objSpeech.Halt()
                BusyIndicator.SetBusy(False)
            End If
        Catch ex As Exception
            ' The busy state is cleared here too, so an exception from Speak or Halt never leaves
            ' the indicator stuck.
            BusyIndicator.SetBusy(False)
        End Try
    End Sub

    ''' <summary>
    ''' Toggle button as read back has finished
    ''' </summary>
    Private Delegate Sub m_ReadBack_FinishedDelegate()
    Private Sub m_ReadBack_Finished() Handles m_objSpeech.Finished
        ' The speech object may raise Finished from a thread other than the UI thread. In that
        ' case this handler re-queues itself on the Dispatcher, and the second call then passes
        ' this check and touches the toolbar safely.
        If Me.Dispatcher.Thread.ManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId Then
            objToolbar.btReadback_isTogglePressed = False
        Else
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New m_ReadBack_FinishedDelegate(AddressOf m_ReadBack_Finished))
        End If
    End Sub

#End Region

#Region "Dictation"

    Private WithEvents m_objDictate As clsDictate

    ''' <summary>
    ''' Open speech recognition control panel
    ''' </summary>
    Private Sub Request_Dictate(ByVal isTogglePressed As Boolean) Handles objToolbar.Request_Dictate
        ' Dictation is toggled on whether an object exists, not on isTogglePressed. Dropping the
        ' object stops its TextDetected events.
        If m_objDictate IsNot Nothing Then
            m_objDictate.isEnabled = False
            m_objDictate = Nothing
            objToolbar.btReadback_isTogglePressed = False

            objToolbar.btReadback.IsEnabled = True
        Else
            ' Readback is stopped and its button disabled while dictation runs; the branch above
            ' re-enables it.
            Request_Readback(False) ' Toggle readback off
            objToolbar.btReadback.IsEnabled = False


            objTips.ShowTip(clsTips.eTip.Dictate)

            m_objDictate = New clsDictate
            If Not m_objDictate.isPrepared Then
                If Not m_objDictate.Prepare() Then
                    Dim objOS As New clsOS
                    If Not objOS.IsVistaGroup Then
                        ProductMessageBox("The speech recognition engine could not be started. Please check your microphone is plugged in and check your speech recognition settings in your computers Control Panel", MsgBoxStyle.OkOnly, "RalleDor")
                    End If

                    ' The object is discarded on failure so the next press tries Prepare again.
                    ' The message is only shown outside the Vista group.
                    m_objDictate = Nothing
                    objToolbar.btDictate.isTogglePressed = False
                    objToolbar.btReadback.IsEnabled = True
                    Exit Sub
                End If
            End If

            m_objDictate.isEnabled = True
            objToolbar.btReadback_isTogglePressed = False
        End If
    End Sub

    ''' <summary>
    ''' Event throw when the dictation object detects any speech. Pump text into editor
    ''' </summary>
    Public Sub m_objDictate_TextDetected(szText As String) Handles m_objDictate.TextDetected
        ' AppendText always adds at the document end, not at the caret. The leading space keeps
        ' each recognised phrase apart from the previous text.
        objNRTB.NativeRTB.AppendText(" " & szText)
    End Sub

#End Region

#End Region

#End Region

#Region "Workarounds"

    Private m_updateSelectionPropertiesPending As Boolean = False

    ''' <summary>
    ''' Toggle bold, italic etc icons as the current selected switches from one part of the text to another thanks to the MS rich text box control
    ''' </summary>
    Private Sub objNRTB_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles objNRTB.SelectionChanged
        Dim oRtb As RichTextBox = objNRTB.NativeRTB
        Dim objProperty As Object

        ' Font family
        objProperty = oRtb.Selection.GetPropertyValue(TextElement.FontFamilyProperty)
        If objProperty IsNot DependencyProperty.UnsetValue Then objToolbar.cbFontFamily.SelectedItem = objProperty

        ' Font size
        objProperty = oRtb.Selection.GetPropertyValue(TextElement.FontSizeProperty)
        ' Fractional sizes are rounded to an integer to match the combo items. CInt uses banker's
        ' rounding, so 10.5 becomes 10 and 11.5 becomes 12.
        If objProperty IsNot DependencyProperty.UnsetValue Then objToolbar.cbFontSize.SelectedItem = CInt(objProperty.ToString)

        ' Is bold
        objProperty = oRtb.Selection.GetPropertyValue(TextElement.FontWeightProperty)
        ' A selection mixing weights returns UnsetValue, so the button shows unpressed rather than
        ' guessing.
        objToolbar.btBold.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso DirectCast(objProperty, FontWeight) = FontWeights.Bold

        ' Is italic
        objProperty = oRtb.Selection.GetPropertyValue(TextElement.FontStyleProperty)
        objToolbar.btItalic.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso DirectCast(objProperty, FontStyle) = FontStyles.Italic

        ' Is underline
        objProperty = oRtb.Selection.GetPropertyValue(Inline.TextDecorationsProperty)
        ' objProperty still holds the TextDecorations value when the strikethrough button is set
        ' just below. Any other lookup inserted in between would break that test. A decoration
        ' collection that is neither exactly Underline nor exactly Strikethrough leaves both
        ' buttons unpressed.
        objToolbar.btUnderline.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso objProperty IsNot Nothing AndAlso TextDecorations.Underline.Equals(objProperty)

        ' Is strikethru
        objToolbar.btStrikeThru.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso objProperty IsNot Nothing AndAlso TextDecorations.Strikethrough.Equals(objProperty)


        Dim startParagraph As Paragraph = oRtb.Selection.Start.Paragraph
        Dim endParagraph As Paragraph = oRtb.Selection.End.Paragraph
        ' List buttons are only refreshed when the selection starts and ends in the same List.
        ' Otherwise they keep whatever state they had from the previous selection.
        If startParagraph IsNot Nothing AndAlso endParagraph IsNot Nothing AndAlso TypeOf startParagraph.Parent Is ListItem AndAlso TypeOf endParagraph.Parent Is ListItem AndAlso CType(startParagraph.Parent, ListItem).List Is CType(endParagraph.Parent, ListItem).List Then
            Dim markerStyle As TextMarkerStyle = CType(startParagraph.Parent, ListItem).List.MarkerStyle

            ' Bullets
            objToolbar.btBullets.isTogglePressed = (markerStyle = TextMarkerStyle.Disc OrElse markerStyle = TextMarkerStyle.Circle OrElse markerStyle = TextMarkerStyle.Square OrElse markerStyle = TextMarkerStyle.Box)

            ' Numbers
            objToolbar.btNumbering.isTogglePressed = (markerStyle = TextMarkerStyle.LowerRoman OrElse markerStyle = TextMarkerStyle.UpperRoman OrElse markerStyle = TextMarkerStyle.LowerLatin OrElse markerStyle = TextMarkerStyle.UpperLatin OrElse markerStyle = TextMarkerStyle.Decimal)
        End If

        If oRtb.Selection.Start.Paragraph IsNot Nothing Then
            ' Handle Left to right and right to left paragraphe
            objToolbar.btParaLeftToRight.isTogglePressed = oRtb.Selection.Start.Paragraph.FlowDirection = FlowDirection.LeftToRight
            objToolbar.btParaRightToLeft.isTogglePressed = Not objToolbar.btParaLeftToRight.isTogglePressed
        End If

        objProperty = oRtb.Selection.GetPropertyValue(Block.TextAlignmentProperty)
        ' Mixed alignment across the selection returns UnsetValue, and this shows Left as pressed
        ' with the other three unpressed.
        objToolbar.btAlignLeft.isTogglePressed = (objProperty Is DependencyProperty.UnsetValue) OrElse DirectCast(objProperty, TextAlignment) = TextAlignment.Left
        objToolbar.btAlignCentre.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso DirectCast(objProperty, TextAlignment) = TextAlignment.Center
        objToolbar.btAlignRight.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso DirectCast(objProperty, TextAlignment) = TextAlignment.Right
        objToolbar.btAlignJustify.isTogglePressed = (objProperty IsNot DependencyProperty.UnsetValue) AndAlso DirectCast(objProperty, TextAlignment) = TextAlignment.Justify

        ' A caret inside an InlineUIContainer with a child gets a resize adorner. Moving anywhere
        ' else removes it, so at most one resizer exists at a time.
        Dim objUIC As InlineUIContainer = clsEditorHelpers.GetInlineUIContainerFromPosition(oRtb.Selection.Start)
        If objUIC IsNot Nothing Then
            ' Its an UIC thing
            If objUIC.Child IsNot Nothing Then
                ' Add image resize adorner
                CreateImageResizer(objUIC)
            End If
        Else
            ' Can kill it now, not within an UIC
            KillImageResizer()
        End If


    End Sub

#End Region

#Region "Editor Sizing"

    ''' <summary>
    ''' Sets the editor caret to the end of the control
    ''' </summary>
    Public Sub SetEditorCaretToEnd()
        ' Start and end are the same position, so the selection collapses to an empty caret at the
        ' end.
        objNRTB.NativeRTB.Selection.Select(objNRTB.NativeRTB.Document.ContentEnd, objNRTB.NativeRTB.Document.ContentEnd)
    End Sub

#End Region

#Region "Insert Image"

    Private Sub InsertImage() Handles objToolbar.Request_ImageInsert
        ' Pop open a browse window
        Dim objBrowse As New clsBrowseForFile
        Dim szPath As String = objBrowse.BrowseForImageFile("Import Image File", "")
        ' An empty path means the browse dialog was cancelled.
        If szPath = "" Then Exit Sub

        ' Get bitmap image
        Try
            ' Any failure to load or decode the file is reported by the Catch below, and nothing
            ' is inserted.
            Dim bimImage As New BitmapImage(New Uri(szPath, UriKind.Absolute))

            ' Create graphic
            Dim newImage As New Image With {.Source = bimImage, .Width = bimImage.Width, .Height = bimImage.Height}

            ' Find caret
            Dim objInsertPosition As TextPointer = objNRTB.NativeRTB.CaretPosition.GetInsertionPosition(LogicalDirection.Forward)

            ' Insert image
            Dim objUIC As New InlineUIContainer(newImage, objInsertPosition)
        Catch ex As Exception
            ProductMessageBox("The image could not be inserted. " & ex.Message, MsgBoxStyle.OkOnly, "RalleDor")

        End Try
    End Sub

#End Region

#Region "Live Image Resizing"

    Private m_objResizer As clsEditorItemResizer = Nothing
    Private Sub CreateImageResizer(objUIC As InlineUIContainer)
        ' GetAdornerLayer returns Nothing when no adorner layer exists above the editor in the
        ' visual tree; then no resizer is shown.
        Dim layer As AdornerLayer = AdornerLayer.GetAdornerLayer(objNRTB.NativeRTB)
        If layer Is Nothing Then Exit Sub

        ' The old adorner must be removed before its reference is overwritten, or it would stay on
        ' screen with no way to remove it.
        If m_objResizer IsNot Nothing Then layer.Remove(m_objResizer)

        m_objResizer = New clsEditorItemResizer(objUIC.Child)
        layer.Add(m_objResizer)
    End Sub

    Private Sub KillImageResizer()
        If m_objResizer Is Nothing Then Exit Sub

        Dim layer As AdornerLayer = AdornerLayer.GetAdornerLayer(objNRTB.NativeRTB)
        If layer IsNot Nothing Then layer.Remove(m_objResizer)
        ' The reference is cleared even when the layer could not be found, so a later Create
        ' starts fresh.
        m_objResizer = Nothing
    End Sub

#End Region

#Region "Words and Dictionary Panel"

    ''' <summary>
    ''' Flick words and dictionary panel open and closed
    ''' </summary>
    Private bWordPanelOpen As Boolean = False
    Private Sub ToggleWordsPanel()
        If bWordPanelOpen Then
            ' Close words panel
            grdMain.ColumnDefinitions(0).Width = New GridLength(0)
        Else
            ' Open words panel
            grdMain.ColumnDefinitions(0).Width = New GridLength(200 + 40)
        End If

        ' This flag is the only record of the panel state. Callers must keep the toolbar's Words
        ' button in step with it, as the lookup handler does.
        bWordPanelOpen = Not bWordPanelOpen
    End Sub

    ''' <summary>
    ''' Handle dictionary lookup request
    ''' </summary>
    Private Sub NativeRTB_LookupRequest(szWord As String) Handles objNRTB.LookupRequest
        ' Ensure words panel is open
        If Not bWordPanelOpen Then
            ' The toolbar button is pressed first so it matches the panel that is about to open.
            objToolbar.btWords_isTogglePressed = True
            ToggleWordsPanel()
        End If

        ' Lookup word definition
        If szWord <> "" Then objWords.DictionaryLookup(szWord)
    End Sub

#End Region

#Region "Find and Replace"

    ''' <summary>
    ''' Handle find request
    ''' </summary>
    Private Sub objWords_FindRequest(szFind As String, bBackward As Boolean, bAllSections As Boolean, bCaseSensitive As Boolean) Handles objWords.FindRequest
        If bBackward Then
            ' Going backwards
            If Not objNRTB.FindLast(szFind, bCaseSensitive) Then
                If bAllSections = False Then
                    ProductMessageBox("No more occurances of '" & szFind & "' were found going backwards in this sections prose", MsgBoxStyle.OkOnly, "RalleDor")
                Else
                    ' Look to the next section and search from its end to its start
                    Try
                        ' DirectCast throws when the selected item is not a UDSection. The Catch
                        ' then ends the search silently.
                        Dim objSection As UDSection = DirectCast(objSelectedItem, UDSection)
                        ' The second argument matches the search direction: True here going
                        ' backwards, False in the forward calls.
                        Dim objNextSection As UDSection = objSection.GetNextWithTextPresent(szFind, True, bCaseSensitive, False)
                        If objNextSection Is Nothing Then
                            ProductMessageBox("No more occurances of '" & szFind & "' were found going backwards in this document", MsgBoxStyle.OkOnly, "RalleDor")
                        Else
                            ' Select the subsection
                            objNextSection.IsSelected = True

                            ' Set the caret to the end of the editor, then find last working backwards
                            objNRTB.Selection.Select(objNRTB.Document.ContentEnd, objNRTB.Document.ContentEnd)
                            ' This only finds text in the new section if setting IsSelected has
                            ' already loaded that section's prose into the editor.
                            objNRTB.FindLast(szFind, bCaseSensitive)
                        End If
                    Catch ex As Exception
                        ' Ensure search now fails when the selected section is a topic and not a section
                    End Try
                End If
            End If
        Else
            ' Search step forwards
            If Not objNRTB.FindNext(szFind, bCaseSensitive) Then
                If bAllSections = False Then
                    ProductMessageBox("No more occurances of '" & szFind & "' were found going forward in this sections prose", MsgBoxStyle.OkOnly, "RalleDor")
                Else
                    ' Look to the next section and search from its start
                    Try
                        Dim objSection As UDSection = DirectCast(objSelectedItem, UDSection)
                        Dim objNextSection As UDSection = objSection.GetNextWithTextPresent(szFind, False, bCaseSensitive, False)
                        If objNextSection Is Nothing Then
                            ProductMessageBox("No more occurances of '" & szFind & "' were found going forward in this document", MsgBoxStyle.OkOnly, "RalleDor")
                        Else
                            ' Select the subsection
                            objNextSection.IsSelected = True

                            ' Find going forwards at the start
                            objNRTB.FindNext(szFind, bCaseSensitive)
                        End If
                    Catch ex As Exception
                        ' Ensure search now fails when the selected section is a topic and not a section
                    End Try
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handle replace request
    ''' </summary>
    Private Sub objWords_FindReplaceRequest(szFind As String, szReplace As String, bReplaceAll As Boolean, bAllSections As Boolean, bCaseSensitive As Boolean) Handles objWords.FindReplaceRequest
        If bReplaceAll = False Then
            ' Replace the next occurance
            If Not objNRTB.ReplaceFindNext(szFind, szReplace, bCaseSensitive) Then
                If bAllSections = False Then
                    ProductMessageBox("No more occurances of " & szFind & " were found going forwards in this sections prose", MsgBoxStyle.OkOnly, "RalleDor")
                Else
                    ' Center on the next suitable section first to the secion and select all in it
                    Try
                        Dim objSection As UDSection = DirectCast(objSelectedItem, UDSection)
                        Dim objNextSection As UDSection = objSection.GetNextWithTextPresent(szFind, False, bCaseSensitive, False)
                        If objNextSection Is Nothing Then
                            ProductMessageBox("No more occurances of '" & szFind & "' were found going forward in this document", MsgBoxStyle.OkOnly, "RalleDor")
                        Else
                            ' Select the subsection
                            objNextSection.IsSelected = True

                            ' Find going forwards at the start
                            objNRTB.FindNext(szFind, bCaseSensitive)
                        End If
                    Catch ex As Exception
                        ' Ensure search now fails when the selected section is a topic and not a section
                    End Try
                End If
            End If
        Else
            If bAllSections = False Then
                ' Any answer other than Yes, including No and Cancel, aborts.
                If modMain.ProductMessageBox("You are about to find all occurances of '" & szFind & "' and replace them with '" & szReplace & "' in this section only." & vbCrLf & vbCrLf & "Are you sure?", _
                              MsgBoxStyle.YesNoCancel, "RalleDor") <> MsgBoxResult.Yes Then Exit Sub

                ' Perform find and replace just on these controls content
                ' This objects find or replace all will be out of the scope and FindReplaceAll
                objNRTB.ReplaceAll(szFind, szReplace, bCaseSensitive)
            Else
                Dim objDoc As UDContainer = objSelectedItem.objDocument
                If modMain.ProductMessageBox("You are about to find all occurances of '" & szFind & "' and replace them with '" & szReplace & "' in the complete document '" & objDoc.txtName & "'" & vbCrLf & vbCrLf & "Are you sure?", _
                                MsgBoxStyle.YesNoCancel, "RalleDor") <> MsgBoxResult.Yes Then Exit Sub

                ' Write any current changes to the dataobject incase among the changes is text in our find and replace list so the correct changes are carrired out
                objSelectedItem.CollectAllData()

                ' Replace all in our visible editor
                objNRTB.ReplaceAll(szFind, szReplace, bCaseSensitive)

                ' Then replace all in the document clone within the data
                BusyIndicator.ShowBusyIndicator(True, "Replacing", Nothing)
                ' iCount comes only from the data-level replace; the editor's ReplaceAll above is
                ' not counted.
                Dim iCount As Integer = objDoc.objWriting.FindReplaceAll(szFind, szReplace, bCaseSensitive)
                BusyIndicator.ShowBusyIndicator(False, "", Nothing)

                ' For example, 3 gives "3 occurances", and 1 is switched to the singular form
                ' below.
                Dim szCount As String = CStr(iCount) & " occurances"
                If iCount = 1 Then szCount = "1 occurance"

                ' Inform user of changes
                ProductMessageBox(szCount & " of '" & szFind & "' have been replaced with '" & szReplace & "' in '" & objDoc.txtName & "'", MsgBoxStyle.OkOnly, "RalleDor")
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Toggle the control between restricted and normal mode
    ''' </summary>
    Public WriteOnly Property Restricted As Boolean
        Set(value As Boolean)
            objToolbar.Restricted = value
            ' Toolbar and editor are always set together, so their restricted states cannot
            ' diverge through this property.
            objNRTB.Restricted = value
        End Set
    End Property

    ''' <summary>
    ''' Crop and create a new section from a left over selection
    ''' </summary>
    Public Event CropCreateSectionRequest(objFD As FlowDocument, bSubsection As Boolean, ByRef bCompleted As Boolean)
    Private Sub objNRTB_CropCreateSectionRequest(objFD As FlowDocument, bSubsection As Boolean, ByRef bCompleted As Boolean) Handles objNRTB.CropCreateSectionRequest
        ' bCompleted is ByRef, so whatever a handler of this event sets is passed back to objNRTB.
        RaiseEvent CropCreateSectionRequest(objFD, bSubsection, bCompleted)
    End Sub
End Class
