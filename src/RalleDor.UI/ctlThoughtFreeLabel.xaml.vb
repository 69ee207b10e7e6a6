' Shows an editable free-text label on a thought canvas. A new label shows a tip, fills in a
' placeholder and takes focus. The focus and click handlers keep the placeholder fully selected so
' typing replaces it. The text is saved and restored as the Name attribute around the base class's
' XML.
Imports System.Xml
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ctlThoughtFreeLabel.xaml
''' </summary>
Partial Public Class ctlThoughtFreeLabel
    Inherits clsThoughtCanvasChild

#Region "Declarations"
    Private Const NO_LABEL As String = "Write your label text here"
#End Region

#Region "Properties"
    Public Overrides Property objLabel As String
        Set(value As String)
            Me.txtLabel.text = value
        End Set
        Get
            Return (Me.txtLabel.Text)
        End Get
    End Property
#End Region

    Public Sub New(ByVal objCanvas As Canvas)
        MyBase.New(objCanvas)
        Me.InitializeComponent()
        Me.ContextMenu = Me.GetContextMenu(False, False)
        ' Only the outer control gets the canvas context menu; the text box's own menu is cleared.
        Me.txtLabel.ContextMenu = Nothing
    End Sub

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtLabel)
        Me.txtLabel.Text = NO_LABEL
        Me.txtLabel.Focus()
    End Sub

    Private Sub txtLabel_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles txtLabel.PreviewMouseLeftButtonUp
        ' A click would leave the caret inside the placeholder, so the whole placeholder is
        ' selected again.
        If txtLabel.Text = NO_LABEL And txtLabel.SelectedText <> NO_LABEL Then
            txtLabel.SelectAll()
        End If
    End Sub

    Private Sub txtLabel_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtLabel.GotFocus
        If txtLabel.Text = NO_LABEL And txtLabel.SelectedText <> NO_LABEL Then
            txtLabel.SelectAll()
        End If
    End Sub

    Public Overrides Sub WriteXML(objXMLWriter As System.Xml.XmlWriter)
        objXMLWriter.WriteStartElement("FreeLabel")
        objXMLWriter.WriteAttributeString("Name", Me.txtLabel.Text)
        MyBase.WriteXML(objXMLWriter)
        objXMLWriter.WriteEndElement()
    End Sub

    Public Overrides Sub ReadXML(objXMLNode As System.Xml.XmlNode)
        ' A missing Name attribute makes GetNamedItem return Nothing, and reading its Value then
        ' throws.
        Me.txtLabel.Text = objXMLNode.Attributes.GetNamedItem("Name").Value
        MyBase.ReadXML(objXMLNode)
    End Sub

End Class
