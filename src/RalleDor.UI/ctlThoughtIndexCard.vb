' Implements an index card that sits on a thought canvas or inside a card deck, with a title, a
' body text and a background colour that cycles when clicked. Behaviour depends on docked state: a
' loose card looks for a deck under the pointer on mouse-up and drops itself into it, while a
' docked card undocks and starts a drag when its move handle is pressed. The colour lives in
' m_CardColor, and every change goes through CardColor so that SetToColor repaints. WriteXML and
' ReadXML save and restore title, colour and body on top of the base element's data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Xml

Public Class ctlThoughtIndexCard
    Inherits clsThoughtCanvasChild

    ''' <summary>
    ''' Placeholder texts set by JustCreated; the click handlers compare against them to decide
    ''' whether to select the whole text.
    ''' </summary>
    Private Const NO_LABEL As String = "New Index Card"
    Private Const NO_BODY As String = "Write your index card details here"

    Public Overrides Property objLabel As String
        Get
            Return txtLabel.Text
        End Get
        Set(value As String)
            txtLabel.Text = value
        End Set
    End Property

    Private m_CardColor As eCardColor

    ''' <summary>
    ''' Values are numbered 0 to 4 in this order. The click handler cycles through them, and
    ''' WriteXML saves them as those numbers.
    ''' </summary>
    Public Enum eCardColor As Byte
        Green
        Yellow
        Blue
        Red
        Gray
    End Enum


    ''' <summary>
    ''' Setting this always repaints through SetToColor, so ReadXML assigns the property rather than
    ''' the field.
    ''' </summary>
    Public Property CardColor As eCardColor
        Get
            Return m_CardColor
        End Get
        Set(value As eCardColor)
            m_CardColor = value
            SetToColor()
        End Set
    End Property

    Public Sub New(objCanvas As Canvas)
        MyBase.New(objCanvas)
        InitializeComponent()

        Me.ContextMenu = GetContextMenu(False, False)
        txtLabel.ContextMenu = Nothing
        txtBody.ContextMenu = Nothing
    End Sub

    ''' <summary>
    ''' Fills in both placeholders before focusing the title, so the title's GotFocus handler
    ''' selects the placeholder and typing replaces it.
    ''' </summary>
    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtIndexCard)
        txtBody.Text = NO_BODY
        txtLabel.Text = NO_LABEL

        txtLabel.Focus()
    End Sub

    ''' <summary>
    ''' A docked card gets no effect at all and ignores every argument. Only a loose card takes the
    ''' cursor and shadow settings from the base.
    ''' </summary>
    Friend Overrides Sub SetModeAppearance(objCursor As Cursor, objEffectColor As System.Windows.Media.Color, fEffectOpacity As Single, iEffectShadowDepth As Integer, iEffectBlurRadius As Integer, Optional fOpacity As Single = 1)
        If isDocked Then
            Me.Effect = Nothing
        Else
            MyBase.SetModeAppearance(objCursor, objEffectColor, fEffectOpacity, iEffectShadowDepth, iEffectBlurRadius, fOpacity)
        End If
    End Sub

    Private Sub imgColor_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgColor.MouseLeftButtonDown
        ' Cycles Green → Yellow → Blue → Red → Gray → Green. For example, Red (3) + 1 gives Gray
        ' (4), and Gray wraps to Green (0) instead of stepping to the undefined 5.
        If CardColor = eCardColor.Gray Then
            CardColor = eCardColor.Green
        Else
            CardColor = CardColor + 1
        End If

    End Sub

    Private Sub SetToColor()
        Dim objColor As System.Windows.Media.Color

        Select Case m_CardColor
            Case eCardColor.Green : objColor = System.Windows.Media.Color.FromRgb(0, &HFF, 0)
            Case eCardColor.Blue : objColor = System.Windows.Media.Color.FromRgb(0, 0, &HFF)
            Case eCardColor.Red : objColor = System.Windows.Media.Color.FromRgb(&HFF, 0, 0)
            Case eCardColor.Yellow : objColor = System.Windows.Media.Colors.Yellow
            Case Else : objColor = System.Windows.Media.Colors.Gray
        End Select

        ' With no start or end point set, the brush runs diagonally across the border: full
        ' colour, white at 15%, then full colour again.
        Dim objBrush As New LinearGradientBrush
        objBrush.GradientStops.Add(New GradientStop(objColor, 0))
        objBrush.GradientStops.Add(New GradientStop(System.Windows.Media.Colors.White, 0.15))
        objBrush.GradientStops.Add(New GradientStop(objColor, 1))

        brdMain.Background = objBrush

        ' Color is a structure, so this changes only the local copy and leaves the gradient stops
        ' already added untouched. The body gets a nearly transparent tint of the card colour.
        objColor.ScA = 0.05
        txtBody.Background = New System.Windows.Media.SolidColorBrush(objColor)

    End Sub


    ''' <summary>
    ''' While docked, hovering over the card switches the deck's mode to Properties, and leaving
    ''' switches it back to Selected.
    ''' </summary>
    Private Sub Me_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If Not isDocked Then Exit Sub

        objDockParent.Mode = eMode.Properties
    End Sub

    Private Sub Me_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If Not isDocked Then Exit Sub

        objDockParent.Mode = eMode.Selected
    End Sub

    Private Sub imgMove_DragOver(sender As Object, e As System.Windows.DragEventArgs) Handles imgMove.DragOver
    End Sub

    ''' <summary>
    ''' Raising the undock event first lets the deck's DisconnectChild remove this card before the
    ''' drag begins. The "ThoughtObject" format is the one the deck's DragEnter and Drop handlers
    ''' check for.
    ''' </summary>
    Private Sub imgMove_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgMove.MouseLeftButtonDown
        If Not isDocked Then Exit Sub

        RaiseUndockMe(Me)

        Dim objPanelObject As New DataObject("ThoughtObject", Me)

        System.Windows.DragDrop.DoDragDrop(Me, objPanelObject, DragDropEffects.All)
    End Sub

    ''' <summary>
    ''' Set by HitTestForDeckFilter during the hit test in the mouse-up handler, and read right
    ''' after it.
    ''' </summary>
    Private objHitTestDeck As ctlThoughtIndexCardDeck
    Private Sub ctlThoughtIndexCard_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        If isDocked Then Exit Sub

        ' Cleared first so that a deck found by an earlier release cannot be used when no deck is
        ' under the pointer now.
        objHitTestDeck = Nothing

        Dim objPoint As Point = e.GetPosition(objCanvas)
        VisualTreeHelper.HitTest(objCanvas, AddressOf Me.HitTestForDeckFilter, AddressOf Me.HitTestForDeckResultHandler, New PointHitTestParameters(objPoint))

        If objHitTestDeck Is Nothing Then Exit Sub
        objHitTestDeck.DropCardFromCanvas(Me)
    End Sub

    Private Function HitTestForDeckFilter(ByVal objVisual As Object) As HitTestFilterBehavior
        ' Returning Stop ends the whole hit test at the first deck met. Any other visual lets the
        ' walk continue.
        If TypeOf objVisual Is ctlThoughtIndexCardDeck Then
            objHitTestDeck = objVisual
            Return HitTestFilterBehavior.Stop
        Else
            Return HitTestFilterBehavior.Continue
        End If
    End Function

    Private Function HitTestForDeckResultHandler(ByVal result As HitTestResult) As HitTestResultBehavior
        Return HitTestResultBehavior.Continue
    End Function

    Private Sub txtLabel_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtLabel.GotFocus
        txtLabel.SelectAll()
    End Sub

    Private Sub txtLabel_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles txtLabel.PreviewMouseLeftButtonUp
        ' A click would otherwise put the caret into the placeholder and drop the selection made
        ' on focus, so the whole placeholder is selected again.
        If txtLabel.Text = NO_LABEL Then txtLabel.SelectAll()
    End Sub

    Private Sub txtBody_GotFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtBody.GotFocus
        txtBody.SelectAll()
    End Sub

    Private Sub txtBody_MouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles txtBody.PreviewMouseLeftButtonUp
        If txtBody.Text = NO_BODY Then txtBody.SelectAll()
    End Sub

#Region "Serialisation"
    Public Overrides Sub WriteXML(objXMLWriter As System.Xml.XmlWriter)
        objXMLWriter.WriteStartElement("IndexCard")

        MyBase.WriteXML(objXMLWriter)

        objXMLWriter.WriteAttributeString("Name", txtLabel.Text)
        ' The colour is stored as its numeric value, for example Red becomes "3".
        objXMLWriter.WriteAttributeString("Color", CByte(m_CardColor).ToString)
        objXMLWriter.WriteAttributeString("Body", txtBody.Text)

        objXMLWriter.WriteEndElement()
    End Sub

    Public Overrides Sub ReadXML(objXMLNode As System.Xml.XmlNode)
        ' If any attribute is missing or the colour value is not a byte, reading stops at that
        ' point without an error. Fields already set stay set, and the rest keep their current
        ' values.
        Try
            MyBase.ReadXML(objXMLNode)
            txtLabel.Text = objXMLNode.Attributes.GetNamedItem("Name").Value
            CardColor = CByte(objXMLNode.Attributes.GetNamedItem("Color").Value)
            txtBody.Text = objXMLNode.Attributes.GetNamedItem("Body").Value
        Catch ex As Exception

        End Try

    End Sub
#End Region


End Class
