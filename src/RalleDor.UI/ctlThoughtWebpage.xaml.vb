' A canvas child that stands for a web link, shown as an icon with a label, a tooltip comment and
' a URL that evoking opens through the system. The properties command saves the control's size,
' enlarges it to a fixed edit size and fills three text boxes from the current values or from
' prompt texts. OK validates and accepts the input, while Cancel discards it; both restore the
' size and return to selected mode. The prompt texts stay fully selected so typing replaces them,
' and WriteXML and ReadXML persist the label and URL as attributes of a Webpage element.
' clsThoughtCloner copies a child by writing its XML into a memory stream and builds fresh
' children from it for pasting.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xaml
Imports System.Xml
Imports System.IO
Imports RalleDor.DataModel
Partial Public Class ctlThoughtWebpage
    Inherits clsThoughtCanvasChild

    ''' <summary>
    ''' These prompts fill an edit box when its value is empty, and they are told apart from user
    ''' input by exact text comparison.
    ''' </summary>
    Private Const NO_LABEL As String = "Please provide a label"
    Private Const NO_COMMENT As String = "Please provide an optional comment that " &
                                         "will be seen on moving your mouse over this weblink"
    Private _objPath As String
    Private Const NO_PATH As String = "Please cut and paste the url of the webpage into this box or click on the 'Browse' button"

    Sub New(ByVal objCanvas As Canvas)
        MyBase.New(objCanvas)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        ContextMenu = GetContextMenu(True, True)
    End Sub
    ''' <summary>
    ''' The label is held directly in txtLabel.Content, so it needs no backing field.
    ''' </summary>
    Public Overrides Property objLabel() As String
        Get
            Return txtLabel.Content
        End Get
        Set(value As String)
            txtLabel.Content = value
        End Set
    End Property
    ''' <summary>
    ''' The comment is stored as the control's ToolTip, so it shows on hover.
    ''' </summary>
    Public Property objComment() As String
        Get
            Return ToolTip
        End Get
        Set(value As String)
            ToolTip = value
        End Set
    End Property
    Public Property objPath() As String
        Get
            Return _objPath
        End Get
        Set(value As String)
            _objPath = value
        End Set
    End Property
    ''' <summary>
    ''' A new webpage opens the browser dialog straight away, so it starts with a chosen URL and a
    ''' domain label.
    ''' </summary>
    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtWebpage)
        btBrowse_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Only URLs that BrowserIsValidURL accepts are started, and any exception from starting the
    ''' process is swallowed.
    ''' </summary>
    Protected Overrides Sub Evoke()
        Try
            If BrowserIsValidURL(objPath) Then Process.Start(objPath)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' SetPropertiesSize runs first so the current size is saved before the control is enlarged.
    ''' </summary>
    Friend Overrides Sub MenuPropertiesClicked()
        SetPropertiesSize()

        Mode = clsThoughtCanvasChild.eMode.Properties
        objProperties.Visibility = Visibility.Visible
        objIcon.Visibility = Visibility.Hidden

        ' update the label property control
        If objLabel <> "" Then
            txtLabelEdit.Text = objLabel
        Else
            txtLabelEdit.Text = NO_LABEL
        End If
        txtLabelEdit.SelectAll()

        ' update the comment property control
        If objComment <> "" Then
            txtCommentEdit.Text = objComment
        Else
            txtCommentEdit.Text = NO_COMMENT
        End If
        txtCommentEdit.SelectAll()

        ' update the path property control
        If objPath <> "" Then
            txtPathEdit.Text = objPath
        Else
            txtPathEdit.Text = NO_PATH
        End If
        txtPathEdit.SelectAll()
        ' All three boxes are selected, but only the path box receives keyboard focus.
        txtPathEdit.Focus()

    End Sub
    ''' <summary>
    ''' While the prompt is showing, any partial selection is widened to the whole text, so the
    ''' first keystroke replaces the prompt entirely.
    ''' </summary>
    Private Sub txtLabelEdit_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtLabelEdit.SelectionChanged
        If txtLabelEdit.Text = NO_LABEL And
           txtLabelEdit.SelectedText <> NO_LABEL Then
            txtLabelEdit.SelectAll()
        End If
    End Sub
    Private Sub txtCommentEdit_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtCommentEdit.SelectionChanged
        If txtCommentEdit.Text = NO_COMMENT And
           txtCommentEdit.SelectedText <> NO_COMMENT Then
            txtCommentEdit.SelectAll()
        End If
    End Sub

    Private Sub txtPathEdit_LostFocus(ByVal sender As Object,
                            ByVal e As System.Windows.RoutedEventArgs) Handles txtPathEdit.LostFocus
        If BrowserIsValidURL(txtPathEdit.Text) Then Exit Sub
        If txtPathEdit.Text = "" Or txtPathEdit.Text = NO_PATH Then Exit Sub
        txtPathEdit.Text = "http://" & txtPathEdit.Text
    End Sub
    Private Sub txtPath_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtPathEdit.SelectionChanged
        If txtPathEdit.Text = NO_PATH And
           txtPathEdit.SelectedText <> NO_PATH Then
            txtPathEdit.SelectAll()
        End If
    End Sub
    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        ' Deleting needs a clsGenericCanvas, so on any other canvas Cancel does nothing.
        If Not TypeOf (objCanvas) Is clsGenericCanvas Then Exit Sub
        Dim objGenericCanvas As clsGenericCanvas = objCanvas

        ' An empty objPath means OK has never been accepted, as with a newly created link, so
        ' Cancel removes the control instead of leaving an empty link.
        If objPath = "" Then
            objGenericCanvas.DeleteChild(Me)
            Exit Sub
        End If

        ResetPropertiesSize()
        objIcon.Visibility = Visibility.Visible
        objProperties.Visibility = Visibility.Collapsed

        ' Return to selected mode
        Mode = clsThoughtCanvasChild.eMode.Selected
    End Sub
    Private Sub btOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btOK.Click
        'Validate the input
        If txtLabelEdit.Text = "" Or txtLabelEdit.Text = NO_LABEL Then
            ProductMessageBox("Please provide a label for this Weblink", MsgBoxStyle.OkOnly, "RalleDor")
            txtLabelEdit.Focus()
            Exit Sub
        End If
        If Not BrowserIsValidURL(txtPathEdit.Text) Then
            ProductMessageBox("Please provide a valid URL for this Weblink." & vbCrLf & vbCrLf &
                                "It must start with either http:// or https://", MsgBoxStyle.OkOnly, "RalleDor")
            txtPathEdit.Focus()
            Exit Sub
        End If

        ' accept the input
        objLabel = txtLabelEdit.Text
        ' The comment prompt is never stored; if it is left in place, the earlier comment stays.
        If txtCommentEdit.Text <> NO_COMMENT Then objComment = txtCommentEdit.Text
        objPath = txtPathEdit.Text

        ResetPropertiesSize()
        objIcon.Visibility = Visibility.Visible
        objProperties.Visibility = Visibility.Collapsed

        ' Return to selected mode
        Mode = clsThoughtCanvasChild.eMode.Selected
    End Sub
    ''' <summary>
    ''' The dialog is modal and owned by the main window. Choosing a URL replaces the path and
    ''' resets the label to the URL's domain, overwriting any typed label. Closing without a
    ''' selection leaves both boxes as they were.
    ''' </summary>
    Private Sub btBrowse_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btBrowse.Click
        ' Call up the browser dialog
        Dim objWin As New dlgBrowserTab(dlgBrowserTab.eMode.Use)
        With objWin
            .Width = 1024
            .Height = 768
            .Owner = Application.Current.MainWindow()
            .ShowDialog()
            If .txtSelectedURL <> "" Then
                txtPathEdit.Text = .txtSelectedURL
                txtLabelEdit.Text = BrowserGetDomainFromURL(.txtSelectedURL, False)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Holds the size saved before properties mode, stored as Integers, so fractional actual sizes
    ''' are rounded.
    ''' </summary>
    Private m_iWidth, m_iHeight As Integer
    Private Sub SetPropertiesSize()
        m_iWidth = ActualWidth
        m_iHeight = ActualHeight

        Width = 260
        Height = 212
    End Sub
    Private Sub ResetPropertiesSize()
        Width = m_iWidth
        Height = m_iHeight
    End Sub

    ''' <summary>
    ''' The base class writes its own attributes inside the Webpage element first. The comment is
    ''' not written, and a path equal to the prompt is written as an empty string.
    ''' </summary>
    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        objXMLWriter.WriteStartElement("Webpage")
        MyBase.WriteXML(objXMLWriter)

        objXMLWriter.WriteAttributeString("Name", txtLabel.Content)
        Dim strPath As String = ""
        If objPath <> NO_PATH Then strPath = objPath
        objXMLWriter.WriteAttributeString("Path", strPath)

        objXMLWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' A missing attribute raises an exception that is swallowed. Because the name is read first, a
    ''' missing Path still leaves the label set.
    ''' </summary>
    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        Try
            MyBase.ReadXML(objXMLNode)

            ' get the name
            txtLabel.Content = objXMLNode.Attributes.GetNamedItem("Name").Value

            ' get the path
            objPath = objXMLNode.Attributes.GetNamedItem("Path").Value
        Catch ex As Exception

        End Try
    End Sub
End Class
''' <summary>
''' Holds one serialised child at a time, and IsActive becomes true once a stream has been created.
''' </summary>
Public Class clsThoughtCloner
    Private m_objMS As MemoryStream = Nothing
    Private m_ChildTypeString As String = ""

    Public ReadOnly Property IsActive() As Boolean
        Get
            Return (Not m_objMS Is Nothing)
        End Get
    End Property

    Public ReadOnly Property ChildTypeString As String
        Get
            Return m_ChildTypeString
        End Get
    End Property

    Public Sub New()
        ' default constructor
    End Sub
    ''' <summary>
    ''' Each call replaces the previous stream, and the position is rewound to 0 so later reads
    ''' start at the beginning.
    ''' </summary>
    Public Sub SetCanvasChild(ByVal objChild As clsThoughtCanvasChild)
        ' Save the child to the memory stream using serialisation
        Try
            m_ChildTypeString = objChild.ChildType

            If Not m_objMS Is Nothing Then m_objMS = Nothing
            m_objMS = New MemoryStream
            Dim objSettings As New XmlWriterSettings
            objSettings.Indent = True
            objSettings.ConformanceLevel = ConformanceLevel.Auto
            Dim objWriter As XmlWriter = XmlWriter.Create(m_objMS, objSettings)
                objWriter.WriteStartDocument()
                    objChild.WriteXML(objWriter)
                objWriter.WriteEndDocument()
            objWriter.Flush()

            m_objMS.Position = 0
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' The stored bytes are copied into a fresh stream on every call, so the same child can be
    ''' pasted many times. GetChildFromXMLNode chooses the control type from the root element, and
    ''' ReadXML then fills it. Any failure, or having nothing stored, returns Nothing.
    ''' </summary>
    Public Function GetCanvasChild(ByVal objParentCanvas As Canvas, ByVal bSideNoteCanvas As Boolean, Optional ByVal objThought As UDThought = Nothing) As clsThoughtCanvasChild
        ' Return a new child from the memory stream using serialisation
        Try
            If Not IsActive Then Return Nothing
            m_objMS.Position = 0

            Dim objChildMS As New MemoryStream
            m_objMS.CopyTo(objChildMS)
            objChildMS.Position = 0

            Dim objXMLDoc As XmlDocument
            Dim objTextReader As New XmlTextReader(objChildMS)
            objTextReader.WhitespaceHandling = WhitespaceHandling.None
            objTextReader.XmlResolver = Nothing
            objXMLDoc = New XmlDocument
            objXMLDoc.Load(objTextReader)
            objTextReader.Close()

            Dim objChild As clsThoughtCanvasChild = GetChildFromXMLNode(objXMLDoc.DocumentElement, objParentCanvas, objThought)
            If objChild Is Nothing Then Return Nothing
            objChild.ReadXML(objXMLDoc.DocumentElement)
            objChild.SideNoteCanvas = bSideNoteCanvas

            Return objChild
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
