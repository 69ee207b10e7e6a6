' Provides a sticky note on a thought canvas whose text box holds the message itself. When it is
' first created, it shows a tip, fills the box with placeholder text and focuses it. The focus and
' mouse-up handlers keep that placeholder fully selected, so typing replaces it. The message is
' saved as the Name attribute of a Sticky element ahead of the base attributes and is read back
' before the base state.
Option Strict On
Option Explicit On

Imports System.Xml
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Input
Imports RalleDor.CoreGen

Public Partial Class ctlThoughtSticky
    Inherits clsThoughtCanvasChild

    Private Const NO_LABEL As String = "Write your sticky message here"
    
    Public Sub New(ByVal objCanvas As Canvas)
        MyBase.New(objCanvas)

        ' This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.ContextMenu = Me.GetContextMenu(False, False)

        Me.txtLabel.ContextMenu = Nothing
    End Sub

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtSticky)

        ' Placeholder is set before focusing so the GotFocus handler selects all of it.
        Me.txtLabel.Text = NO_LABEL
        txtLabel.Focus()
    End Sub

    Public Overrides Property objLabel() As String
        Get
            Return txtLabel.Text
        End Get
        Set(ByVal value As String)
            txtLabel.Text = value
        End Set
    End Property

    Private Sub txtLabel_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtLabel.GotFocus
        If txtLabel.Text = NO_LABEL And txtLabel.SelectedText <> NO_LABEL Then
            txtLabel.SelectAll()
        End If
    End Sub

    Private Sub txtLabel_PreviewMouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles txtLabel.PreviewMouseLeftButtonUp
        ' A click would place the caret inside the placeholder, so the whole text is selected
        ' again after the button is released.
        If txtLabel.Text = NO_LABEL And txtLabel.SelectedText <> NO_LABEL Then
            txtLabel.SelectAll()
        End If
    End Sub

    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        'Write the start element
        objXMLWriter.WriteStartElement("Sticky")
        objXMLWriter.WriteAttributeString("Name", txtLabel.Text)
        MyBase.WriteXML(objXMLWriter)

        'Write the end element
        objXMLWriter.WriteEndElement()
    End Sub

    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        ' The Name attribute must exist; GetNamedItem returns Nothing otherwise and reading .Value
        ' fails.
        txtLabel.Text = objXMLNode.Attributes.GetNamedItem("Name").Value

        MyBase.ReadXML(objXMLNode)
    End Sub
End Class
