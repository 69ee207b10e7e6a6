' Holds shared application-wide state and small WPF helpers for loading packed images and embedded
' text, converting between RTF strings and FlowDocuments, building context menu items, showing or
' hiding elements, and searching the visual tree up or down. The public fields carry global
' settings such as the current theme and the selected data object. Apart from the first menu
' builder, which reads objTheme for its font brushes, the helpers keep no state and can be called
' in any order.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Documents
Imports System.Windows.Markup
Imports System.IO
Imports RalleDor.DataModel
Imports System.Xml
Imports System.Text
Imports ZipLib = Ionic.Zip
Imports System.Reflection
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports RalleDor.CoreGen

Partial Module modMain

    Public bOffline As Boolean = False
    Public txtLicenseCode As String = ""
    Public GlobalFontFamily As New System.Windows.Media.FontFamily("Georgia")
    Public objSelectedItem As RalleDor.DataModel.UDObject
    Public WithEvents objTheme As clsTheme
    Public bRestricted As Boolean

    Public objTips As New clsTips

    Public objThoughtCloner As New clsThoughtCloner

    ''' <summary>
    ''' Held as a VB date literal in text form, not as a Date value.
    ''' </summary>
    Public Const DEFAULT_DATE As String = "#2000-01-01 00:00:00#"


    Public Function GetImageFromResource(ByVal szAbsImagePath) As ImageSource
        Dim szAssemblyName As String = Assembly.GetExecutingAssembly().GetName().Name
        Dim szFullRelativePath As String = String.Format("pack://application:,,,/{0};component{1}", szAssemblyName, szAbsImagePath)
        Dim isc As New ImageSourceConverter

        Return isc.ConvertFromString(szFullRelativePath)
    End Function

    Public Function GetUDObjectType(ByVal obj As Object) As String
        'generic functions
        If TypeOf obj Is UDContainer Then Return "Document"
        If TypeOf obj Is UDFolder Then Return "Folder"
        If TypeOf obj Is UDThought Then Return "Thought"
        If TypeOf obj Is UDCharacter Then Return "Character"
        If TypeOf obj Is UDPlace Then Return "Place"
        If TypeOf obj Is UDThing Then Return "Thing"
        If TypeOf obj Is UDEvent Then Return "Event"
        If TypeOf obj Is UDTwist Then Return "Twist"
        If TypeOf obj Is UDMilepost Then Return "Milepost"

        Return "[Unknown]"
    End Function

    Public Function RTFAsFlowDocument(ByVal szRTF As String) As FlowDocument

        If (szRTF Is Nothing) Then
            Return New FlowDocument
        End If

        Dim objFD As New FlowDocument

        'check to see if RTF has content
        Dim objEncoding As New ASCIIEncoding
        ' The RTF text is turned into bytes with ASCII and loaded through a TextRange spanning the
        ' new empty document, which fills that document in place.
        Dim objRtfMemoryStream As New MemoryStream(objEncoding.GetBytes(szRTF))

        If objRtfMemoryStream Is Nothing Then
            Return New FlowDocument
        End If

        Dim tr As New TextRange(objFD.ContentStart, objFD.ContentEnd)

        tr.Load(objRtfMemoryStream, DataFormats.Rtf)

        Return objFD
    End Function

    Public Function FlowDocumentAsRTF(ByVal objFD As FlowDocument) As String
        Dim tr As New TextRange(objFD.ContentStart, objFD.ContentEnd)
        Dim ms As New MemoryStream

        tr.Save(ms, DataFormats.Rtf, True)

        ' The True argument asks TextRange to preserve text elements; the bytes are decoded with
        ' the system's default ANSI code page.
        Return Encoding.Default.GetString(ms.ToArray())
    End Function

    Public Function CloneFlowDocumentObject(ByVal objSource As FlowDocument) As FlowDocument
        Dim objDest As FlowDocument
        Dim objXamlClone As String
        Dim objStringReader As System.IO.StringReader
        Dim objXmlReader As XmlReader

        ' Copies by writing the document to XAML and parsing it back, which gives a separate tree;
        ' only what XamlWriter can serialize reaches the copy.
        objXamlClone = XamlWriter.Save(objSource)
        objStringReader = New System.IO.StringReader(objXamlClone)
        objXmlReader = XmlReader.Create(objStringReader)
        objDest = DirectCast(XamlReader.Load(objXmlReader), FlowDocument)

        Return objDest
    End Function

    Public Function NewContextMenuItem(ByVal header As String, ByVal fnHandler As RoutedEventHandler, Optional ByVal bEnabled As Boolean = True, Optional ByVal bBold As Boolean = False) As System.Windows.Controls.MenuItem
        Dim mi As New System.Windows.Controls.MenuItem

        mi.Header = header

        If bBold = True Then
            mi.FontWeight = FontWeights.Bold
        End If

        'enable
        mi.IsEnabled = bEnabled

        ' With a theme loaded, disabled items take the secondary font brush and enabled ones the
        ' main brush; without a theme the default foreground stays.
        If bEnabled = False Then
            If Not objTheme Is Nothing Then mi.Foreground = objTheme.SubFontBrush1
        Else
            If Not objTheme Is Nothing Then mi.Foreground = objTheme.MainFontBrush
        End If

        AddHandler mi.Click, fnHandler

        Return mi
    End Function

    Public Function NewContextMenuItem(ByVal header As String, ByVal command As System.Windows.Input.ICommand, Optional ByVal bUseHeaderAsParam As Boolean = True, Optional ByVal bEnabled As Boolean = True, Optional ByVal bBold As Boolean = False) As System.Windows.Controls.MenuItem
        Dim mi As New System.Windows.Controls.MenuItem

        mi.Header = header

        If bBold = True Then
            mi.FontWeight = FontWeights.Bold
        End If

        mi.Command = command
        ' By default the command receives the header text as its parameter, so one command can
        ' serve several items.
        If bUseHeaderAsParam = True Then mi.CommandParameter = header

        'enable
        mi.IsEnabled = bEnabled

        Return mi
    End Function

    Public Sub SetVisibility(ByVal objUIE As UIElement, ByVal bVisible As Boolean, Optional ByVal bCollapse As Boolean = False)
        ' Hidden keeps the element's layout space; Collapsed, used only when bCollapse is True,
        ' frees it.
        If bVisible = True Then
            objUIE.Visibility = Windows.Visibility.Visible
        Else
            If bCollapse = True Then
                objUIE.Visibility = Windows.Visibility.Collapsed
            Else
                objUIE.Visibility = Windows.Visibility.Hidden
            End If
        End If
    End Sub

    Public Function GetScreenPositionOfControl(ByVal objControl As Object, ByVal objParent As Object) As Windows.Point
        ' Both arguments are late bound, so the control must expose PointToScreen; its top-left
        ' corner in device pixels is converted into device-independent units through the parent's
        ' presentation source.
        Dim pp As Point = objControl.PointToScreen(New Point(0, 0))
        Dim source As PresentationSource = PresentationSource.FromVisual(objParent)

        Return source.CompositionTarget.TransformFromDevice.Transform(pp)

    End Function

    Public Function FindVisualChild(Of T As DependencyObject)(ByVal parent As DependencyObject, ByVal childName As String) As T
        If parent Is Nothing Then Return Nothing
        Dim foundChild As T = Nothing
        Dim countChildren = VisualTreeHelper.GetChildrenCount(parent)

        For i = 0 To countChildren - 1
            Dim child = VisualTreeHelper.GetChild(parent, i)
            Dim castedChild = TryCast(child, T)
            'traverse visual tree if casting is not possible
            If castedChild Is Nothing Then
                foundChild = FindVisualChild(Of T)(child, childName)
                'stop searching if item is found 
                If foundChild IsNot Nothing Then Exit For
            Else
                If [String].IsNullOrEmpty(childName) = False Then
                    'cast to FrameworkElement for checking the name property
                    Dim objFrameworkElement = TryCast(child, FrameworkElement)
                    'stop searching if item is found
                    If objFrameworkElement IsNot Nothing AndAlso objFrameworkElement.Name = childName Then
                        foundChild = DirectCast(child, T)
                        Exit For
                    End If
                Else
                    ' With no name given, the first T in depth-first order is returned.
                    foundChild = DirectCast(child, T)
                    Exit For
                End If
            End If
        Next
        Return foundChild
    End Function

    Public Function FindVisualParent(Of T As UIElement)(ByVal element As UIElement) As T
        ' Starts with the element itself, so an element already of type T returns itself; the walk
        ' ends with Nothing at the root or at a parent that is not a UIElement.
        Dim parent As UIElement = element
        While parent IsNot Nothing
            Dim correctlyTyped As T = TryCast(parent, T)
            If correctlyTyped IsNot Nothing Then
                Return correctlyTyped
            End If
            parent = TryCast(VisualTreeHelper.GetParent(parent), UIElement)
        End While
        Return Nothing
    End Function

    ''' <summary>
    ''' Clips string if longer than allowed length
    ''' </summary>
    Public Function ClipString(ByVal szString As String, ByVal iLength As Integer, Optional ByVal cClip As Char = "."c) As String
        ' iLength counts the three clip characters, e.g. "Hello world" with 8 gives "Hello...";
        ' clipping with iLength below 3 makes Substring throw.
        If (szString.Length <= iLength) Then Return szString
        Return (szString.Substring(0, iLength - 3) & cClip & cClip & cClip)
    End Function

    Public Function GetResourceContentsFromEntryAssembly(ByVal szResource As String) As String
        Dim asm As Assembly = Assembly.GetEntryAssembly()
        ' Manifest names are the entry assembly's name, a dot and the resource path, e.g.
        ' Folder.File.txt becomes AssemblyName.Folder.File.txt; this uses the entry assembly,
        ' unlike the image loader, which uses the executing assembly.
        Dim resourceName As String = String.Format("{0}.{1}", asm.GetName().Name, szResource)
        Using r As StreamReader = New StreamReader(asm.GetManifestResourceStream(resourceName))

            Return r.ReadToEnd()
        End Using
    End Function

    Public Function GetWebDomainFromURL(ByVal szURL As String) As String
        Dim aryTmp() As String
        aryTmp = Split(szURL, "://")
        If aryTmp.Count() < 2 Then Return ""
        aryTmp = Split(aryTmp(1), "/")
        Return aryTmp(0)
    End Function

    Public txtWebsite As String = ""

    Public Function ProductMessageBox(ByVal Prompt As String, Optional ByVal Style As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal szTitle As String = "RalleDor") As MsgBoxResult
        Return MsgBox(Prompt, Style, szTitle)
    End Function

    Public Function GetVersionNumber() As String
        Dim objVersion As New clsProductVersion

        Return objVersion.GetVersionNumber

    End Function

    Public Function GetVersionString() As String
        Dim objVersion As New clsProductVersion

        Return objVersion.GetVersionString
    End Function

End Module
