Option Explicit On

Imports System.Linq
Imports System.Text
Imports System.Xml.Serialization
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents

''' <summary>
''' Module-wide state for the data layer: the restriction flag, the current theme and the single
''' copy/paste slot.
''' </summary>
Module modMain

    ''' <summary>
    ''' Set only by the clsRestrictedConveyor constructor in this code.
    ''' </summary>
    Public bRestricted As Boolean

    ''' <summary>
    ''' Full subnamespace to resource image. Fill from anywhere in the project subfolders by specifying the path after the root / namespace.
    ''' </summary>
    ''' <param name="szAbsImagePath"></param>
    ''' <returns></returns>
    Function GetImageFromResource(ByVal szAbsImagePath) As System.Windows.Media.ImageSource
        Dim szAssemblyName = System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
        Dim imageSourceConverter As System.Windows.Media.ImageSourceConverter = New System.Windows.Media.ImageSourceConverter()
        Return imageSourceConverter.ConvertFromString(String.Format("pack://application:,,,/{0};component{1}", szAssemblyName, szAbsImagePath))
    End Function

    ''' <summary>
    ''' Translate the .NET class type to the protocol Tree node type.
    ''' </summary>
    ''' <param name="obj"></param>
    ''' <returns></returns>
    Public Function GetUDObjectType(obj As Object) As String

        ' UDSection, a plain UDElement and any type not listed here fall through to
        ' "[Unknown]".
        If TypeOf (obj) Is UDContainer Then Return "Document"
        If TypeOf (obj) Is UDFolder Then Return "Folder"
        If TypeOf (obj) Is UDThought Then Return "Thought"
        If TypeOf (obj) Is UDCharacter Then Return "Character"
        If TypeOf (obj) Is UDPlace Then Return "Place"
        If TypeOf (obj) Is UDThing Then Return "Thing"
        If TypeOf (obj) Is UDEvent Then Return "Event"
        If TypeOf (obj) Is UDTwist Then Return "Twist"
        If TypeOf (obj) Is UDMilepost Then Return "Milepost"

        Return "[Unknown]"
    End Function

    ''' <summary>
    ''' Convert the given RTF source text into a lightweight flowdocument. If passed nothing it will simply return a new, empty document.
    ''' </summary>
    ''' <param name="szRTF"></param>
    ''' <returns></returns>
    Public Function RTFAsFlowDocument(ByVal szRTF As String) As System.Windows.Documents.FlowDocument
        ' Only Nothing is short-circuited here. An empty string still goes to the RTF loader.
        If szRTF Is Nothing Then Return New FlowDocument
        Dim objFD As New FlowDocument
        ' ASCII encoding turns every character above 127 into '?' before parsing, so the
        ' source must carry such characters as RTF escapes.
        Dim encoding As New System.Text.ASCIIEncoding
        Dim memoryStream As New MemoryStream(encoding.GetBytes(szRTF))
        If memoryStream Is Nothing Then Return New FlowDocument
        Dim tr As New TextRange(objFD.ContentStart, objFD.ContentEnd)
        ' Loading into a range that spans the whole new document replaces its content with the
        ' parsed RTF.
        tr.Load(memoryStream, System.Windows.DataFormats.Rtf)
        Return objFD
    End Function

    ''' <summary>
    ''' Convert the given FlowDocument to the proper RTF formatted source text which will be saved to the protocol document. Return "" if unable.
    ''' </summary>
    ''' <param name="objFD"></param>
    ''' <returns></returns>
    Public Function FlowDocumentAsRTF(ByVal objFD As System.Windows.Documents.FlowDocument) As String

        Dim TR As New TextRange(objFD.ContentStart, objFD.ContentEnd)
        Dim objStream As New System.IO.MemoryStream
        TR.Save(objStream, System.Windows.DataFormats.Rtf)
        If objStream.Length > 0 Then
            Dim byteArray As Byte() = objStream.ToArray
            ' Decoded with Encoding.Default (the system ANSI code page), not with the ASCII
            ' encoding that RTFAsFlowDocument uses.
            Dim result As String = System.Text.Encoding.Default.GetString(byteArray)
            Return result
        End If
        ' An empty save gives "" rather than Nothing.
        Return ""
    End Function

    ''' <summary>
    ''' Deep copy by a XAML round trip. The result shares no elements with the source, which
    ''' matters because a WPF block can belong to only one document. Only what XamlWriter.Save
    ''' can serialize survives, and objSource must not be Nothing.
    ''' </summary>
    Public Function CloneFlowDocumentObject(ByVal objSource As FlowDocument) As FlowDocument
        Dim objFD As FlowDocument
        Dim szString = System.Windows.Markup.XamlWriter.Save(objSource)
        Dim sr As New System.IO.StringReader(szString)
        Dim xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(sr)
        objFD = CType(System.Windows.Markup.XamlReader.Load(xr), FlowDocument)
        Return objFD
    End Function

    ''' <summary>
    ''' Any type not matched below returns Nothing, so callers must treat Nothing as "cannot be
    ''' copied".
    ''' </summary>
    Public Function CloneUDObject(ByVal objSource As UDObject) As UDObject
        'NOTE -- if you add a new object with a UDThought word processing surface INSIDE it (like a Folder type UDObject)
        '       it must be added in this cloning function, too! Folder is not here becuase it's not intended to be cloned in a copy/paste.
        'Other objects added in the future to the sales tree may also need cloning here, using a conditional like this below:
        If TypeOf objSource Is UDSection Then Return CloneSectionObject(CType(objSource, UDSection))
        If TypeOf objSource Is UDThought Then Return CloneThoughtObject(CType(objSource, UDThought))
        If TypeOf objSource Is UDElement Then Return CloneElementObject(CType(objSource, UDElement))
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the name, the canvas XML and the child count. objParent is left for the caller to
    ''' set. Any exception returns Nothing.
    ''' </summary>
    Public Function CloneThoughtObject(ByVal objSource As UDThought) As UDThought
        Try
            ' Add new scene object.
            Dim objThought = New UDThought
            objThought.txtName = objSource.txtName                   ' set the HEADER from the TITLE
            ' The copy always gets its own stream, even when the source has none, so the two
            ' never share a stream.
            objThought.CanvasXMLStream = New MemoryStream            ' create stream space
            If objSource.CanvasXMLStream IsNot Nothing Then
                objSource.CanvasXMLStream.WriteTo(objThought.CanvasXMLStream)                ' THOUGHTS travel in serialized XML form. write their data to protocol
                ' MemoryStream.WriteTo copies the whole buffer whatever the position is. Both
                ' streams are rewound so either can be read from the start.
                objThought.CanvasXMLStream.Position = 0
                objSource.CanvasXMLStream.Position = 0
            End If
            objThought.CanvasChildrenCount = objSource.CanvasChildrenCount            ' set the number of images
            Return objThought
        Catch pEx As Exception
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Thoughts are copied only when they hold at least one canvas child. An empty thought
    ''' leaves the copy's thought as Nothing.
    ''' </summary>
    Public Function CloneSectionObject(ByVal objSource As UDSection) As UDSection
        Dim objSection As New UDSection
        objSection.txtName = objSource.txtName                          ' set the HEADER from the TITLE
        objSection.objFDProse = CloneFlowDocumentObject(objSource.objFDProse)           ' clone the prose
        objSection.objFDNotes = CloneFlowDocumentObject(objSource.objFDNotes)           ' clone the notes
        ' Clone the thought
        If objSource.objThought IsNot Nothing Then
            If objSource.objThought.CanvasChildrenCount > 0 Then                 ' does the section have a thought with objects inside?
                objSection.objThought = CloneThoughtObject(objSource.objThought)
                ' The copied thought points to the new section, not to the source section.
                objSection.objThought.objParent = objSection
            End If
        End If
        If objSource.objSideNoteThought IsNot Nothing Then
            If objSource.objSideNoteThought.CanvasChildrenCount > 0 Then                 ' does the section have a thought with objects inside?
                objSection.objSideNoteThought = CloneThoughtObject(objSource.objSideNoteThought)
                objSection.objSideNoteThought.objParent = objSection
            End If
        End If
        Return objSection
    End Function

    Public Function CloneElementObject(ByVal objSource As UDElement) As UDElement
        ' A plain UDElement or an unlisted subtype is copied as a base UDElement. The concrete
        ' type is kept only for the five types listed.
        Dim objAElement As New UDElement
        If TypeOf objSource Is UDCharacter Then
            objAElement = New UDCharacter
        ElseIf TypeOf objSource Is UDPlace Then
            objAElement = New UDPlace
        ElseIf TypeOf objSource Is UDThing Then
            objAElement = New UDThing
        ElseIf TypeOf objSource Is UDEvent Then
            objAElement = New UDEvent
        ElseIf TypeOf objSource Is UDTwist Then
            objAElement = New UDTwist
        End If
        objAElement.txtName = objSource.txtName
        ' Only the name, the notes and a non-empty thought are copied into the new element.
        objAElement.objFDNotes = CloneFlowDocumentObject(objSource.objFDNotes)           ' clone the notes
        If objSource.objThought IsNot Nothing Then
            If objSource.objThought.CanvasChildrenCount > 0 Then                 ' does the element have a thought with objects inside?
                objAElement.objThought = CloneThoughtObject(objSource.objThought)
                objAElement.objThought.objParent = objAElement
            End If
        End If
        Return objAElement
    End Function

    ''' <summary>
    ''' Find and replace ALL occurences of string in the source FlowDocument.
    ''' </summary>
    ''' <param name="objFD"></param>
    ''' <param name="szFind"></param>
    ''' <param name="szReplace"></param>
    ''' <returns></returns>
    Public Function FlowDocumentFindReplaceAll(ByRef objFD As System.Windows.Documents.FlowDocument, szFind As String, szReplace As String, bCaseSensitive As Boolean) As Integer
        ' Returns the number of replacements. Any exception ends the scan and returns the
        ' count reached so far.
        Dim iTotal As Integer = 0
        Try
            Dim caretPosition = objFD.ContentStart
            Dim method As StringComparison = StringComparison.CurrentCultureIgnoreCase
            If bCaseSensitive Then method = StringComparison.CurrentCulture
            While (caretPosition IsNot Nothing)
                If caretPosition.GetPointerContext(LogicalDirection.Forward) = TextPointerContext.Text Then
                    ' Matching happens inside a single text run, so an occurrence split across
                    ' formatting runs is not found.
                    Dim run As String = caretPosition.GetTextInRun(LogicalDirection.Forward)
                    ' Matches in a run are replaced from last to first, so a replacement never
                    ' shifts the offsets of earlier matches. For "cat cat" the match at 4 is
                    ' replaced first, then the one at 0.
                    Dim indexInRun As Integer = run.LastIndexOf(szFind, method)
                    While indexInRun >= 0
                        Dim start As TextPointer = caretPosition.GetPositionAtOffset(indexInRun)
                        Dim selection As New TextRange(start, start.GetPositionAtOffset(szFind.Length))
                        ReplaceTextRangeText(selection, szReplace, bCaseSensitive)
                        iTotal += 1
                        ' A match at offset 0 ends the loop, because searching again from
                        ' index -1 would throw.
                        If indexInRun = 0 Then Exit While
                        ' Searches only the text before the previous match, so text already
                        ' replaced is not searched again.
                        indexInRun = run.LastIndexOf(szFind, indexInRun - 1, method)
                    End While
                End If
                caretPosition = caretPosition.GetNextContextPosition(LogicalDirection.Forward)
            End While
        Catch pEx As Exception
        End Try
        Return iTotal
    End Function
    ''' <summary>
    ''' Internally used only here by the Find/Replace function to format (upper/lower case) the new Text according to the format of the original.
    ''' </summary>
    ''' <param name="objTR"></param>
    ''' <param name="szReplace"></param>
    ''' <param name="bMatchCase"></param>
    ''' <remarks></remarks>
    Private Sub ReplaceTextRangeText(ByRef objTR As TextRange, szReplace As String, bMatchCase As Boolean)
        ' Case copying applies only to case-insensitive searches with a non-empty
        ' replacement. If the matched text starts in uppercase, the first letter of the
        ' replacement is capitalized and the rest is kept as typed. For example, replacing
        ' "dog" with "cat" over "Dog" gives "Cat". A non-letter first character equals its
        ' UCase, so it also capitalizes.
        If Not bMatchCase AndAlso szReplace.Length > 0 Then
            Dim szFirstChar = objTR.Text.Substring(0, 1)
            If szFirstChar = UCase(szFirstChar) Then szReplace = UCase(szReplace.Substring(0, 1)) & szReplace.Substring(1)
        End If
        objTR.Text = szReplace
    End Sub

    ''' <summary>
    ''' objTheme must be set before this is called. Disabled items use the theme's secondary
    ''' font brush.
    ''' </summary>
    Public Function NewContextMenuItem(header As String, fnHandler As RoutedEventHandler, Optional bEnabled As Boolean = True) As MenuItem
        Dim objMI As New MenuItem
        objMI.Header = header
        objMI.IsEnabled = bEnabled
        If Not bEnabled Then
            objMI.Foreground = (modMain.objTheme.SubFontBrush1)
        Else
            objMI.Foreground = (modMain.objTheme.MainFontBrush)
        End If
        AddHandler objMI.Click, fnHandler         ' link to the EDIT button
        Return objMI
    End Function

    Public Function NewContextMenuItem(header As String, command As System.Windows.Input.ICommand, Optional bUseHeaderAsParam As Boolean = True) As MenuItem
        Dim objMI As New MenuItem
        objMI.Header = header
        objMI.Command = command
        ' The header text becomes the CommandParameter, so one command can serve several items
        ' told apart by their label.
        If bUseHeaderAsParam Then objMI.CommandParameter = header
        Return objMI
    End Function

    ''' <summary>
    ''' Properly set the FrameworkElement which arrives via draw or remove the drawing of UIElements in the UI based on
    ''' whether you wish the item to be visible (and participate in layout, visiable or not), -OR- collapsed (no layout/no
    ''' drawing)
    ''' </summary>
    ''' <param name="objUIE">The FrameworkElement to manipulate</param>
    ''' <param name="bVisible"></param>
    ''' <param name="bCollapse"></param>
    Friend Sub SetVisibility(objUIE As System.Windows.UIElement,
                         bVisible As Boolean, Optional bCollapse As Boolean = False)
        ' Hidden keeps the element's layout space and Collapsed removes it. bCollapse is
        ' ignored when bVisible is True.
        If bVisible Then
            objUIE.Visibility = Visibility.Visible
        Else
            If bCollapse Then
                objUIE.Visibility = Visibility.Collapsed
            Else
                objUIE.Visibility = Visibility.Hidden
            End If
        End If
    End Sub

    Public Function GetResourceContentsFromEntryAssembly(szResource As String) As String
        Dim curAssembly = System.Reflection.Assembly.GetEntryAssembly()
        ' Manifest names are "<entry assembly name>.<resource>". For example, "Notes.txt" in
        ' assembly "App" becomes "App.Notes.txt". This is the entry assembly, not this one.
        ' The resource must exist, or the StreamReader constructor throws on the Nothing
        ' stream.
        Dim resourceName As String = String.Format("{0}.{1}", curAssembly.GetName.Name, szResource)
        Using reader = New StreamReader(curAssembly.GetManifestResourceStream(resourceName))
            Return reader.ReadToEnd
        End Using
    End Function

    ''' <summary>
    ''' Show a message box titled with the product name.
    ''' </summary>
    ''' <param name="Prompt"></param>
    ''' <param name="Style"></param>
    ''' <param name="szTitle"></param>
    ''' <returns></returns>
    Public Function ProductMessageBox(Prompt As String,
                               Optional Style As MsgBoxStyle = MsgBoxStyle.OkOnly,
                               Optional szTitle As String = "RalleDor") As MsgBoxResult
        Return MsgBox(Prompt, Style, szTitle)
    End Function

#Region " T H E M E "
    ''' <summary>
    ''' The current program theme to render items in during the cycle of operation.
    ''' </summary>
    Public WithEvents objTheme As clsTheme
#End Region

#Region " M E M O R Y   S T R E A M S "
    Public Const DEFAULT_DATE As String = "#2000-01-01 00:00:00#"

    ''' <summary>
    ''' Dates are written into a document in this invariant form, so the file reads back the same
    ''' under any regional format.
    ''' </summary>
    Public Const XML_DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

    Public Function DateToXML(ByVal dtDate As Date) As String
        Return dtDate.ToString(XML_DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Reads a date written in XML_DATE_FORMAT. A file saved before that form holds the saving
    ''' machine's own format, which is read as before.
    ''' </summary>
    Public Function DateFromXML(ByVal szDate As String) As Date
        Dim dtDate As Date
        If Date.TryParseExact(szDate, XML_DATE_FORMAT, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, dtDate) Then Return dtDate
        Return CDate(szDate)
    End Function
#End Region
#Region " D O C U M E N T   F R A G M E N T   C O P Y / P A S T E "
    ''' <summary>
    ''' Holds a single UDObject, so only one copied item is kept at a time.
    ''' </summary>
    Public m_objCopyPasteObject As UDObject = Nothing
#End Region

    ''' <summary>
    ''' Moves objItem to stand just before objBefore. Move takes the index after the removal, so a
    ''' later target is one lower: in [A,B,C], A before C gives [B,A,C].
    ''' </summary>
    Friend Sub MoveBefore(Of T)(ByVal objList As ObjectModel.ObservableCollection(Of T), ByVal objItem As T, ByVal objBefore As T)
        Dim iFrom As Integer = objList.IndexOf(objItem)
        Dim iTo As Integer = objList.IndexOf(objBefore)
        If iFrom < iTo Then iTo -= 1
        objList.Move(iFrom, iTo)
    End Sub

End Module
