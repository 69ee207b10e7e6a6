' A canvas card tied to one data-model element, with a label, a colour and an editable body text.
' Assigning objElement fills the icon, label and tooltip and records the element's oid, and the
' element's NameChanged event keeps the label current afterwards. When released undocked on the
' canvas, the card hit-tests for a deck under the pointer and hands itself to it; when docked,
' pressing the move image undocks it and starts a drag-and-drop. WriteXML and ReadXML store the
' oid, colour and body next to the base class's own attributes.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Partial Public Class ctlThoughtElementCard
    Inherits clsThoughtCanvasChild
    ''' <summary>
    ''' Placeholder body text. The constructor replaces it with one that names the element, and the
    ''' click and focus handlers select it whole so that typing overwrites it.
    ''' </summary>
    Private NO_BODY As String = "Write your element card details here"

    ''' <summary>
    ''' The byte values are written to and read from XML, so renumbering changes how saved cards
    ''' load. Click cycling relies on Green to Gray being consecutive.
    ''' </summary>
    Public Enum eCardColor As Byte
        Green = 0
        Yellow = 1
        Blue = 2
        Red = 3
        Gray = 4
    End Enum

    Private m_CardColor As eCardColor

    Private WithEvents m_objElement As RalleDor.DataModel.UDElement = Nothing

    ''' <summary>
    ''' Held apart from objElement so that a card read from XML keeps its element id before any
    ''' element object is assigned.
    ''' </summary>
    Private _oidElement As Integer
    Private objHitTestDeck As ctlThoughtIndexCardDeck

    Public Overrides Property objLabel() As String
        Get
            Return txtLabel.Text
        End Get
        Set(ByVal value As String)
            txtLabel.Text = value
        End Set
    End Property

    Public Property CardColor As eCardColor
        Get
            Return m_CardColor
        End Get
        Set(ByVal value As eCardColor)
            m_CardColor = value
            SetToColor()
        End Set
    End Property

    Public Property objElement() As RalleDor.DataModel.UDElement
        Get
            Return m_objElement
        End Get
        Set(ByVal value As RalleDor.DataModel.UDElement)
            ' The value must not be Nothing, because its members are read straight away.
            m_objElement = value
            oidElement = (objElement.oid)
            Me.imgType.Source = m_objElement.imgTreeViewImage
            Me.txtLabel.Text = m_objElement.txtName
            Me.txtLabel.ToolTip = m_objElement.txtName
        End Set
    End Property

    Private Sub m_objElement_NameChanged(ByVal szName As String) Handles m_objElement.NameChanged
        txtLabel.Text = szName
        txtLabel.ToolTip = szName
    End Sub

    Public Property oidElement() As Integer
        Get
            Return _oidElement
        End Get
        Set(ByVal value As Integer)
            _oidElement = value
        End Set
    End Property

    Public Sub New(ByVal objCanvas As Canvas, Optional Element As RalleDor.DataModel.UDElement = Nothing)
        MyBase.New(objCanvas)

        InitializeComponent()

        Me.ContextMenu = GetContextMenu(False, False)

        If Element IsNot Nothing Then
            objElement = Element
            ' For example, an element of type "Place" named "Harbour" gives "Write about the
            ' involvement of your place 'Harbour' in these thoughts, here."
            NO_BODY = "Write about the involvement of your " & LCase(Element.txtType) & " '" & objElement.txtName & "' in these thoughts, here."
        End If

    End Sub

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtElementCard)
        ' Setting the placeholder before Focus lets txtBody_GotFocus select it whole.
        Me.txtBody.Text = NO_BODY
        Me.txtBody.Focus()
    End Sub

    Private Sub txtBody_PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles txtBody.PreviewMouseLeftButtonUp
        ' Selects the whole placeholder only when it is not already fully selected, so a click
        ' into it selects all of it rather than placing a caret.
        If txtBody.Text = NO_BODY And txtBody.SelectedText <> NO_BODY Then
            txtBody.SelectAll()
        End If
    End Sub

    Private Sub txtBody_GotFocus(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtBody.GotFocus
        If txtBody.Text = NO_BODY And txtBody.SelectedText <> NO_BODY Then
            txtBody.SelectAll()
        End If
    End Sub

    Friend Overrides Sub SetModeAppearance(ByVal objCursor As System.Windows.Input.Cursor, ByVal objEffectColor As System.Windows.Media.Color, ByVal fEffectOpacity As Single, ByVal iEffectShadowDepth As Integer, ByVal iEffectBlurRadius As Integer, Optional ByVal fOpacity As Single = 1)
        ' Docked cards show no effect at all instead of the base mode styling.
        If isDocked Then
            Me.Effect = Nothing
        Else
            MyBase.SetModeAppearance(objCursor, objEffectColor, fEffectOpacity, iEffectShadowDepth, iEffectBlurRadius, fOpacity)
        End If
    End Sub

    Private Sub imgColor_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgColor.MouseLeftButtonDown
        ' Gray (4) wraps round to Green (0); any other colour steps up by one, so Yellow (1)
        ' becomes Blue (2). The property setter repaints the card.
        If CardColor = eCardColor.Gray Then
            CardColor = eCardColor.Green
        Else
            CardColor = CType(CardColor + 1, eCardColor)
        End If
    End Sub

    Private Sub SetToColor()
        Dim objColor As Color

        Select Case m_CardColor
            Case eCardColor.Green
                objColor = Color.FromRgb(0, 255, 0)
            Case eCardColor.Blue
                objColor = Color.FromRgb(0, 0, 255)
            Case eCardColor.Red
                objColor = Color.FromRgb(255, 0, 0)
            Case eCardColor.Yellow
                objColor = Colors.Yellow
            Case Else
                objColor = Colors.Gray
        End Select

        ' Uses the brush's default diagonal direction, with the card colour at both ends and a
        ' white band at 15%.
        Dim brush As LinearGradientBrush
        brush = New LinearGradientBrush
        brush.GradientStops.Add(New GradientStop(objColor, 0))
        brush.GradientStops.Add(New GradientStop(Colors.White, 0.15))
        brush.GradientStops.Add(New GradientStop(objColor, 1))
        Me.brdMain.Background = brush
        ' Color is a structure, so this alpha change affects only the body's faint tint. The
        ' gradient stops already built keep full opacity.
        objColor.ScA = 0.05

        Me.txtBody.Background = New System.Windows.Media.SolidColorBrush(objColor)
    End Sub

    Private Sub Me_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        ' While docked, hovering puts the dock parent in Properties mode, and leaving returns it
        ' to Selected.
        If Not isDocked() Then Return
        objDockParent.Mode = eMode.Properties
    End Sub

    Private Sub Me_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If Not isDocked() Then Return
        objDockParent.Mode = eMode.Selected
    End Sub


    Private Sub imgMove_DragOver(ByVal sender As Object, ByVal e As System.Windows.DragEventArgs) Handles imgMove.DragOver
    End Sub

    Private Sub imgMove_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgMove.MouseLeftButtonDown
        If isDocked() Then
            RaiseUndockMe(Me)

            ' The card travels under the "ThoughtObject" format. DoDragDrop does not return until
            ' the drop ends.
            Dim data As DataObject = New DataObject("ThoughtObject", Me)
            DragDrop.DoDragDrop(Me, data, DragDropEffects.All)
        End If
    End Sub

    Private Sub ctlThoughtElementCard_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        If isDocked Then Return

        ' Cleared so that a deck found by an earlier release is not reused.
        objHitTestDeck = Nothing

        Dim p As Point = e.GetPosition(objCanvas)

        ' Perform the hit test against a given portion of the visual object tree.
        VisualTreeHelper.HitTest(objCanvas, AddressOf HitTestForDeckFilter, AddressOf HitTestForDeckResultHandler, New PointHitTestParameters(p))

        If objHitTestDeck Is Nothing Then Return

        objHitTestDeck.DropCardFromCanvas(Me)

    End Sub

    ''' <summary>
    ''' The filter does the search: it records the first deck visual it meets and stops the walk.
    ''' The result handler just continues.
    ''' </summary>
    Private Function HitTestForDeckFilter(ByVal objVisual As Object) As HitTestFilterBehavior
        If TypeOf objVisual Is ctlThoughtIndexCardDeck Then
            objHitTestDeck = CType(objVisual, ctlThoughtIndexCardDeck)
            Return HitTestFilterBehavior.Stop
        End If
        Return HitTestFilterBehavior.Continue

    End Function

    Private Function HitTestForDeckResultHandler(ByVal result As HitTestResult) As HitTestResultBehavior
        Return HitTestResultBehavior.Continue
    End Function

    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        objXMLWriter.WriteStartElement("ElementCard")
        MyBase.WriteXML(objXMLWriter)

        ' oidElement is set both by objElement and by ReadXML, so a pasted card whose element is
        ' not looked up yet is saved too.
        objXMLWriter.WriteAttributeString("oid", oidElement)
        ' Written as its byte number, so Blue is saved as "2".
        objXMLWriter.WriteAttributeString("Color", CType(m_CardColor, Byte).ToString())
        objXMLWriter.WriteAttributeString("Body", txtBody.Text)

        objXMLWriter.WriteEndElement()

    End Sub

    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        Try
            MyBase.ReadXML(objXMLNode)

            ' A missing attribute throws inside the Try, and the exception is swallowed, so the
            ' fields after it keep their current values. The oid is read first, then the colour
            ' (whose setter repaints), then the body.
            oidElement = CInt(objXMLNode.Attributes.GetNamedItem("oid").Value)
            CardColor = CByte(objXMLNode.Attributes.GetNamedItem("Color").Value)
            txtBody.Text = objXMLNode.Attributes.GetNamedItem("Body").Value

        Catch ex As Exception

        End Try
    End Sub

End Class
