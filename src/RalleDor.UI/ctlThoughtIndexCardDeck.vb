' Implements a deck control that holds index cards and element cards and shows one of them at a
' time. Cards come in by a drag-drop, by a loose card dropped onto it from the canvas, or from
' XML. Each arrival goes through DockChild, which links the card to the deck, subscribes to its
' undock event and selects it. DisconnectChild reverses this when the card leaves. m_iSelectedCard
' indexes objChildren, and ShowCard wraps it into range before displaying that card. On load,
' element cards are matched to the thought document's elements by oid and are docked only when a
' match exists.
Imports RalleDor.DataModel
Imports System.Windows.Controls
Imports System.Xml

Public Class ctlThoughtIndexCardDeck
    Inherits clsThoughtCanvasChild

    Private Const NO_LABEL As String = "Please provide a label"

    Public Overrides Property objLabel As String
        Get
            Return txtLabel.Text
        End Get
        Set(value As String)
            txtLabel.Text = value
        End Set
    End Property

    Public Property objChildren As List(Of clsThoughtCanvasChild)
    ''' <summary>
    ''' Index of the displayed card. The navigation handlers may push it out of range, and ShowCard
    ''' wraps it back.
    ''' </summary>
    Private m_iSelectedCard As Integer
    Public Property objThought As UDThought

    Public Sub New(objCanvas As Canvas, Thought As UDThought)
        MyBase.New(objCanvas)
        objChildren = New List(Of clsThoughtCanvasChild)
        InitializeComponent()

        Me.ContextMenu = GetContextMenu(False, False)
        objThought = Thought
    End Sub

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtCardDeck)
    End Sub

    Private Sub ctlThoughtIndexCardDeck_DragEnter(sender As Object, e As System.Windows.DragEventArgs) Handles Me.DragEnter
        ' A drag is refused when it has no "ThoughtObject" data or when that data is not an index
        ' card.
        If Not e.Data.GetDataPresent("ThoughtObject") Then e.Effects = Windows.DragDropEffects.None
        If Not TypeOf e.Data.GetData("ThoughtObject") Is ctlThoughtIndexCard Then
            e.Effects = Windows.DragDropEffects.None
        End If
    End Sub

    Public Event ChildDockRequest(objContainer As clsThoughtCanvasChild, objChild As clsThoughtCanvasChild)
    Private Sub ctlThoughtIndexCardDeck_Drop(sender As Object, e As System.Windows.DragEventArgs) Handles Me.Drop
        If Not e.Data.GetDataPresent("ThoughtObject") Then Exit Sub

        Dim objChild As Object = e.Data.GetData("ThoughtObject")

        'Only index cards allowed here
        If Not TypeOf objChild Is ctlThoughtIndexCard Then
            Exit Sub
        End If

        DockChild(objChild)

        ' Marking the drop handled keeps it from bubbling further up the element tree.
        e.Handled = True
    End Sub

    Public Sub DropCardFromCanvas(objChild As clsThoughtCanvasChild)
        ' The card is first released from its canvas placement, and is then docked in the same way
        ' as a dragged card.
        objChild.ReleaseMeToDock()
        DockChild(objChild)
    End Sub

    ''' <summary>
    ''' Returns True when docking completed and False if any step threw. The newly docked card
    ''' becomes the selected and displayed one.
    ''' </summary>
    Private Function DockChild(objChild As clsThoughtCanvasChild)
        Try
            objChild.objDockParent = Me

            objChildren.Add(objChild)

            ' Subscribing here means a docked card that raises UndockMe, as its move handle does,
            ' calls DisconnectChild on this deck.
            AddHandler objChild.UndockMe, AddressOf DisconnectChild

            m_iSelectedCard = objChildren.Count - 1

            RaiseEvent ChildDockRequest(Me, objChild)

            ShowCard()

            Me.Focus()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub DisconnectChild(objChild As clsThoughtCanvasChild)
        ' Removing the handler keeps a card that is later docked here again from being
        ' disconnected twice.
        RemoveHandler objChild.UndockMe, AddressOf DisconnectChild

        objChildren.Remove(objChild)
        ' Redisplaying right after removal lets ShowCard pull the index back into range. With
        ' cards A, B, C and C shown at index 2, removing C wraps the index to 0, which shows A.
        ShowCard()

        objChild.objDockParent = Nothing
        objChild.objPreviousDockParent = Me
    End Sub

    Private Sub ShowCard()
        ' With no cards, the tip text is shown instead and the card slot is emptied. This also
        ' covers imgLast setting -1 on an empty deck.
        If objChildren.Count <= 0 Then
            tbTip.Visibility = Windows.Visibility.Visible
            objCard.Child = Nothing
            objCard.Visibility = Windows.Visibility.Hidden
            Exit Sub
        End If

        tbTip.Visibility = Windows.Visibility.Hidden
        objCard.Visibility = Windows.Visibility.Visible

        'Keep the selected index within the range of cards
        If m_iSelectedCard >= objChildren.Count Then m_iSelectedCard = 0
        ' The wrapping makes navigation circular. With 3 cards, Next from index 2 gives 3, which
        ' becomes 0, and Previous from 0 gives -1, which becomes 2.
        If m_iSelectedCard < 0 Then m_iSelectedCard = objChildren.Count - 1

        objCard.Child = objChildren(m_iSelectedCard)
    End Sub

    Private Sub imgFront_MouseLeftButtonDown(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgFront.Click
        m_iSelectedCard = 0
        ShowCard()
    End Sub

    Private Sub imgLast_MouseLeftButtonDown(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgLast.Click
        m_iSelectedCard = objChildren.Count - 1
        ShowCard()
    End Sub

    Private Sub imgPrevious_MouseLeftButtonDown(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgPrevious.Click
        m_iSelectedCard -= 1
        ShowCard()
    End Sub

    Private Sub imgNext_MouseLeftButtonDown(sender As Object, e As System.Windows.RoutedEventArgs) Handles imgNext.Click
        m_iSelectedCard += 1
        ShowCard()
    End Sub

#Region "Serialisation"
    Public Overrides Sub WriteXML(objXMLWriter As XmlWriter)
        objXMLWriter.WriteStartElement("IndexCardDeck")

        ' Name is written before the base's output, so it comes first in the element. Each child
        ' writes its own IndexCard or ElementCard element inside Children.
        objXMLWriter.WriteAttributeString("Name", txtLabel.Text)

        MyBase.WriteXML(objXMLWriter)

        objXMLWriter.WriteStartElement("Children")
        Dim objChild As clsThoughtCanvasChild
        For Each objChild In objChildren
            objChild.WriteXML(objXMLWriter)
        Next
        objXMLWriter.WriteEndElement()

        objXMLWriter.WriteEndElement()
    End Sub

    Public Overrides Sub ReadXML(objXMLNode As System.Xml.XmlNode)
        MyBase.ReadXML(objXMLNode)

        txtLabel.Text = objXMLNode.Attributes.GetNamedItem("Name").Value

        ' This local XmlNode hides the objChildren list inside this method. DockChild still adds
        ' to the list.
        Dim objChildren As XmlNode = objXMLNode.SelectSingleNode("Children")
        If objChildren Is Nothing Then Exit Sub

        Dim objElementCards As New List(Of ctlThoughtElementCard)

        Dim objChild As clsThoughtCanvasChild
        Dim objNode As XmlNode
        ' Index cards are docked straight away in file order, while element cards wait until every
        ' index card is in. A saved mix therefore comes back with all element cards after the
        ' index cards, and the last one docked is the one shown.
        For Each objNode In objChildren.ChildNodes
            objChild = Nothing

            Select Case objNode.Name
                Case "IndexCard"
                    objChild = New ctlThoughtIndexCard(objCanvas)
                    objChild.ReadXML(objNode)
                    DockChild(objChild)

                Case "ElementCard"
                    objChild = New ctlThoughtElementCard(objCanvas, Nothing)
                    objChild.ReadXML(objNode)

                    objElementCards.Add(objChild)

            End Select
        Next

        ProcessElementCards(objElementCards)
    End Sub

    Private Sub ProcessElementCards(objControlList As List(Of ctlThoughtElementCard))
        If objControlList.Count < 0 Then Exit Sub
        If objThought Is Nothing Then Exit Sub

        Dim objElements As List(Of UDElement)

        objElements = objThought.objDocument.objElements.GetAllElements

        Dim objElementControl As ctlThoughtElementCard
        For Each objElementControl In objControlList
            ' An element card whose oid matches no element in the thought's document is skipped
            ' and never docked.
            Dim objElement As UDElement = GetElementObjectForControl(objElementControl, objElements)
            If objElement Is Nothing Then Continue For

            objElementControl.objElement = objElement

            DockChild(objElementControl)
        Next
    End Sub

    Private Function GetElementObjectForControl(objControl As ctlThoughtElementCard, objElements As List(Of UDElement)) As UDElement
        ' A linear search that returns the first element with a matching oid, or Nothing when none
        ' matches.
        For Each objE As UDElement In objElements
            If objE.oid = objControl.oidElement Then
                Return objE
            End If
        Next

        Return Nothing
    End Function
#End Region

End Class
