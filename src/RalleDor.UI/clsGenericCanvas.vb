Imports RalleDor.DataModel
Imports System.Windows.Media.Media3D
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Media
Imports System.Windows.Input
Imports System.Xml
Imports System.IO

Public Class clsGenericCanvas
    Inherits Canvas

    Protected origCursorLocation As Point
    Protected origHorizOffset As Double
    Protected origVertOffset As Double
    ''' <summary>
    ''' True when the dragged child is positioned by Left, False when by Right; modifyTopOffset
    ''' works the same way for Top and Bottom.
    ''' </summary>
    Protected modifyLeftOffset As Boolean
    Protected modifyTopOffset As Boolean
    Friend isDragInProgress As Boolean
    Public Property objThought As UDThought
    Public Property SideNoteCanvas As Boolean = False

    Public Event HasChanged()
    Public Enum eBackgroundStyle
        Graph = 0
        Cork = 1
    End Enum

    ''' <summary>
    ''' This only records the saved style; no brush is applied until the BackgroundStyle property is
    ''' set.
    ''' </summary>
    Private m_BackgroundStyle As eBackgroundStyle = My.Settings.iThoughtsBackground
    Protected m_iGridPitch As Double
    Protected m_gridTile As DrawingBrush
    Friend objSelectedChild As clsThoughtCanvasChild
    Private m_objResizer As clsChildResizer = Nothing

    Public Sub New()

        AllowDrop = True
        ' Editing an item's text changes the canvas.
        Me.AddHandler(Primitives.TextBoxBase.TextChangedEvent, New TextChangedEventHandler(AddressOf Child_Changed))


    End Sub

    Public Property objCanvasChildren() As UIElementCollection
        Get
            Return Children
        End Get
        Set(ByVal value As UIElementCollection)
            ' The clear runs first, so assigning this canvas's own Children empties it.
            Children.Clear()
            For Each objChild In value
                Children.Add(objChild)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Returns a memory stream of the whole canvas object as XML
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CanvasXMLStream As MemoryStream
        Get
            'Returns a stream of the canvas object as XML
            If Children.Count <= 0 Then Return Nothing

            Dim objXSettings As XmlWriterSettings = New XmlWriterSettings
            objXSettings.Indent = True
            objXSettings.ConformanceLevel = ConformanceLevel.Auto
            Dim objStream As MemoryStream = New MemoryStream
            Dim objXWriter As XmlWriter = XmlWriter.Create(objStream, objXSettings)
            objXWriter.WriteStartDocument()
            objXWriter.WriteStartElement("Canvas")

            Dim objChild As clsThoughtCanvasChild
            ' Every child must be a clsThoughtCanvasChild, otherwise the For Each cast fails.
            ' Children are written in collection order.
            For Each objChild In objCanvasChildren
                objChild.WriteXML(objXWriter)
            Next

            'write the end of the element
            objXWriter.WriteEndElement()
            objXWriter.WriteEndDocument()

            'save and close the object
            objXWriter.Flush()
            ' The writer is flushed but not closed, so the stream stays open. It is rewound so the
            ' caller reads it from the start.
            objStream.Position = 0
            Return objStream


        End Get
        Set(ByVal objstream As MemoryStream)
            'Set is passed a memory stream of the canvas as xml
            Children.Clear()

            ' Children are already cleared at this point, so a Nothing stream leaves an empty
            ' canvas. This matches the getter returning Nothing for an empty canvas.
            If objstream Is Nothing Then Exit Property
            objstream.Position = 0

            'Parse this file first into an xml document
            Dim objNewStream As New MemoryStream
            ' XmlTextReader.Close also closes the stream it reads, so parsing a copy leaves the
            ' caller's stream open. The caller's stream is left positioned at its end.
            objstream.CopyTo(objNewStream)
            objNewStream.Position = 0

            Dim objXReader As XmlTextReader = New XmlTextReader(objNewStream)
            ' Whitespace nodes are dropped, so the indentation written by the getter does not show
            ' up among the child nodes.
            objXReader.WhitespaceHandling = Xml.WhitespaceHandling.None
            ' External references in the XML are not resolved while loading.
            objXReader.XmlResolver = Nothing
            Dim objXDoc As New Xml.XmlDocument
            objXDoc.Load(objXReader)
            objXReader.Close()

            'this list contains those canvas children that must be post processed (elementcards)
            Dim objPostProcessControls As New List(Of ctlThoughtElementCard)
            For Each objChildNode As Object In objXDoc.DocumentElement.ChildNodes
                Dim objCtl As clsThoughtCanvasChild = modThoughts.GetChildFromXMLNode(objChildNode, Me, objThought)
                ' Nodes that GetChildFromXMLNode does not recognise are skipped.
                If objCtl Is Nothing Then Continue For

                objCtl.ReadXML(objChildNode)

                ' Element cards are only collected here. They are checked after every node has
                ' been loaded, and cards whose element no longer exists are then deleted.
                If TypeOf (objCtl) Is ctlThoughtElementCard Then objPostProcessControls.Add(objCtl)
                objCtl.SideNoteCanvas = Me.SideNoteCanvas
                AddChildControl(objCtl)
            Next

            'we have to do post processing on elementcards - check that they are still ok
            ProcessElementCards(objPostProcessControls)

        End Set
    End Property

    Private Function GetChildFromXMLNode1(ByVal objNode As XmlNode) As clsThoughtCanvasChild
        'This routine reads an xml node and returns the control that it should be
        Select Case objNode.Name
            Case "FreeLabel" : Return New ctlThoughtFreeLabel(Me)
            Case "Sticky" : Return New ctlThoughtSticky(Me)
            Case "Image" : Return New ctlThoughtImage(Me)
            Case "Webpage" : Return New ctlThoughtWebpage(Me)
            Case "IndexCard" : Return New ctlThoughtIndexCard(Me)
            Case "ElementCard" : Return New ctlThoughtElementCard(Me, Nothing)
            Case "IndexCardDeck" : Return New ctlThoughtIndexCardDeck(Me, objThought)
            Case "FileLink" : Return New ctlThoughtFileLink(Me)
            Case "FolderLink" : Return New ctlThoughtFolderLink(Me)
            Case "ThoughtLink" : Return New ctlThoughtLink(Me)
            Case Else : Return Nothing
        End Select
    End Function

    Private Sub ProcessElementCards(ByVal objControlList As List(Of ctlThoughtElementCard))
        'this routine checks each element card on the screen to ensure that it is pointing
        'at an element that contains a thought layout to this thought
        If objControlList.Count < 0 Then Return
        ' With no thought attached, element cards are kept exactly as they were read, with no
        ' check.
        If objThought Is Nothing Then Return

        'look at the elements in the document and check that the cards are still pointing to valid elements
        Dim objElements As List(Of UDElement) = objThought.objDocument.objElements.GetAllElements

        For Each objControl In objControlList
            'find the element that the control says it is pointing at in the list
            Dim objElement As UDElement = GetElementObjectForControl(objControl, objElements)

            If objElement Is Nothing Then
                'this control is pointing to an element that we cant find, so destroy it
                DeleteChild(objControl)
            Else
                objControl.objElement = objElement
            End If
        Next

    End Sub

    Private Function GetElementObjectForControl(objControl As ctlThoughtElementCard, objElements As List(Of UDElement)) As UDElement

        For Each objElement In objElements
            ' Cards are matched to elements by oid, and the first match wins.
            If objElement.oid = objControl.oidElement Then Return objElement
        Next

        Return Nothing

    End Function

    Public Property BackgroundStyle As eBackgroundStyle
        Get
            Return m_BackgroundStyle
        End Get
        Set(ByVal value As eBackgroundStyle)
            Dim objImgHandler As New clsWPFImageHandler

            'flush graph object
            m_BackgroundStyle = value
            ' The choice is saved straight away, so canvases created later start with the same
            ' style.
            My.Settings.iThoughtsBackground = value
            My.Settings.Save()

            Select Case m_BackgroundStyle
                Case eBackgroundStyle.Graph
                    Background = New SolidColorBrush(Colors.White)
                    ' Must run before CanvasGridBrush, which returns a transparent brush while no
                    ' tile exists.
                    CreateCanvasGrid()
                    Background = CanvasGridBrush()
                Case eBackgroundStyle.Cork
                    Background = New ImageBrush(objImgHandler.GetBitMapImageFromResourceFile("Thoughts/Inherits/CorkBig.jpg", True))

            End Select

        End Set
    End Property

    Public Property GridPitch() As Double
        Get
            Return m_iGridPitch
        End Get
        Set(ByVal value As Double)
            ' Changing the pitch does not rebuild the tile; that only happens when
            ' CreateCanvasGrid runs again.
            m_iGridPitch = value
        End Set
    End Property

    Public Sub CreateCanvasGrid()
        ' A pitch of 0 falls back to 20.
        If m_iGridPitch = 0 Then m_iGridPitch = 20

        Dim r As New Rect(0, 0, m_iGridPitch, m_iGridPitch)
        Dim objLineBrush As SolidColorBrush = Brushes.LightGray

        Dim iThickness As Double = 1

        ' Now create a DrawingBrush and use a GeometryGroup to define its Drawing. We will 
        ' draw two lines in it.
        Dim objViewPort As New Rect(0, 0, m_iGridPitch, m_iGridPitch)
        m_gridTile = New DrawingBrush
        m_gridTile.Stretch = Stretch.None
        m_gridTile.TileMode = TileMode.Tile
        m_gridTile.Viewport = objViewPort
        ' Absolute units keep the pitch in device-independent pixels whatever the canvas size.
        m_gridTile.ViewportUnits = BrushMappingMode.Absolute

        Dim objDrawing As New GeometryDrawing
        objDrawing.Pen = New Pen(objLineBrush, iThickness)

        Dim lines As New GeometryGroup()

        ' Each tile draws only its right and bottom edges; tiling them gives one line every pitch
        ' units. For example, a pitch of 20 gives lines at 20, 40, 60 and so on, with none at 0.
        lines.Children.Add(New LineGeometry(objViewPort.TopRight, objViewPort.BottomRight))
        lines.Children.Add(New LineGeometry(objViewPort.BottomLeft, objViewPort.BottomRight))
        objDrawing.Geometry = lines

        m_gridTile.Drawing = objDrawing

    End Sub

    Public Function CanvasGridBrush() As Brush

        ' Before CreateCanvasGrid has run, the graph background is transparent.
        If m_gridTile Is Nothing Then Return New SolidColorBrush(Colors.Transparent)

        ' The rectangle that needs filling
        Dim rect As New Rect(0, 0, ActualWidth, ActualHeight)

        ' Create a DrawingBrush. The Viewport will define the "tile" for the brush. 
        ' We make the tile exactly the size of the rectangle to be filled.
        Dim outerBrush As New DrawingBrush()
        outerBrush.Stretch = Stretch.None
        outerBrush.AlignmentX = AlignmentX.Left
        outerBrush.AlignmentY = AlignmentY.Top
        outerBrush.Transform = New TranslateTransform(rect.Left, rect.Top)
        outerBrush.Drawing = New GeometryDrawing With {
         .Brush = m_gridTile,
         .Geometry = New RectangleGeometry(New Rect(rect.Size))
       }

        ' Use the brush to fill the rectangle.
        Return outerBrush

    End Function


    Private Sub clsGenericCanvas_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Paints the saved style, so the empty canvas takes right-clicks and drops from the start.
        BackgroundStyle = m_BackgroundStyle
    End Sub

    Protected Sub clsGenericCanvas_SizeChanged(ByVal sender As Object, ByVal e As System.Windows.SizeChangedEventArgs) Handles Me.SizeChanged
        ' Only the graph brush depends on the canvas size; the cork image brush is left alone.
        If BackgroundStyle = eBackgroundStyle.Graph Then Background = CanvasGridBrush()

    End Sub

    Friend Sub ChildControlSelected(objChild As clsThoughtCanvasChild)
        ' Clears the previous selection so that only one child is selected at a time.
        If objSelectedChild Is Nothing = False Then
            If objChild Is objSelectedChild = False Then
                'unselect the old one that was selected
                objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Still
            End If
        End If

        objSelectedChild = objChild
        ' Selecting a child also raises it above the other visible children.
        BringToFront(objSelectedChild)
    End Sub

    Friend Sub ChildControlLostSelection(objChild As clsThoughtCanvasChild)
        'this child control says it lost selection, so update
        If objChild Is objSelectedChild Then objSelectedChild = Nothing
    End Sub

    Friend Sub ChildModeChanged(objChild As clsThoughtCanvasChild)
        ' The old resizer is always removed first, so there is at most one, and it belongs only to
        ' a child in Selected mode.
        KillChildResizer()
        If objChild.Mode = clsThoughtCanvasChild.eMode.Selected Then CreateChildResizer(objChild)
    End Sub


    Public Sub BringToFront(ByVal objChild As UIElement)
        UpdateZOrder(objChild, True)
    End Sub

    Public Sub SendToBack(ByVal objChild As UIElement)
        UpdateZOrder(objChild, False)
    End Sub

    Protected Sub UpdateZOrder(ByVal objChild As UIElement, ByVal bringToFront As Boolean)

        If objChild Is Nothing Then Return
        If Me.Children.Contains(objChild) = False Then Exit Sub

        ' Determine the Z-index based on the top-most, or bottom-most child.
        Dim valueFirstChildZIndex As Integer = -1
        If bringToFront Then

            ' When bringing an item to the top, we need to ignore invisible elements because
            ' they're not rendered anyway.
            Dim objElement As UIElement
            For Each objElement In Children()
                ' Only Collapsed children are left out of the count; Hidden children still count.
                If objElement.Visibility <> Visibility.Collapsed Then valueFirstChildZIndex += 1
            Next

        Else
            valueFirstChildZIndex = 0

        End If

        ' When the target index is 0 (send to back, or bring to front with only one visible child)
        ' the other children move up by one; otherwise they move down by one. For example, with
        ' z-indexes 0,1,2,3, bringing the z=1 child to front gives it 3 and turns 2,3 into 1,2;
        ' sending the z=2 child to back gives it 0 and turns 0,1 into 1,2.
        Dim valueIncrement As Integer = If(valueFirstChildZIndex = 0, 1, -1)

        ' Reorder all of the children accordingly.
        Dim valueOldZIndex As Integer = Panel.GetZIndex(objChild)
        For Each objElement As UIElement In Children
            If objElement Is objChild Then
                Panel.SetZIndex(objChild, valueFirstChildZIndex)

            Else
                Dim number As Integer = Panel.GetZIndex(objElement)

                ' If we have an invisible element then it can retain its position in the Z-order.
                ' Since we're only changing the places the visible elements sit in the z-order.
                If ((
                        bringToFront _
                        AndAlso (valueOldZIndex _
                            < number)) OrElse ((
                            Not bringToFront _
                            AndAlso (number < valueOldZIndex)))) Then

                    Panel.SetZIndex(objElement, (number + valueIncrement))
                End If
            End If
        Next
    End Sub

    Public Function FindCanvasChild(ByVal depObj As DependencyObject) As UIElement

        While depObj IsNot Nothing
            Dim element As UIElement = TryCast(depObj, UIElement)

            ' See if we've found an element that is a direct child of this canvas.
            If element IsNot Nothing AndAlso Me.Children.Contains(element) Then Exit While

            ' Keep searching up the visual tree until we either:
            '   a) Find a child of this canvas.
            '   b) Reach the root of the visual tree.
            If TypeOf depObj Is Media.Visual OrElse TypeOf depObj Is Visual3D Then
                ' VisualTreeHelper.GetParent accepts only Visual or Visual3D, so other objects
                ' such as content elements are walked through the logical tree instead.
                depObj = VisualTreeHelper.GetParent(depObj)
            Else
                depObj = LogicalTreeHelper.GetParent(depObj)
            End If
        End While

        ' Returns Nothing when the root is reached without meeting a direct child of this canvas.
        Return TryCast(depObj, UIElement)

    End Function

    Protected Overrides Sub OnMouseLeftButtonDown(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        MyBase.OnMouseLeftButtonDown(e)

        isDragInProgress = False

        Dim objChild As clsThoughtCanvasChild
        ' All children must be clsThoughtCanvasChild. Every child except the selected one is
        ' returned to Still.
        For Each objChild In Children
            If objChild Is objSelectedChild = False Then
                objChild.Mode = clsThoughtCanvasChild.eMode.Still
            End If
        Next


        If objSelectedChild Is Nothing Then Exit Sub

        ' A mouse-down on a child in Dragging mode records the cursor and the anchor offsets that
        ' the mouse-move handler measures from.
        If objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Dragging Then
            'we are dragging this label

            'Remember the location from where the drag originated, relative to the Canvas.
            origCursorLocation = e.GetPosition(Me)

            'Determine initial offset values, as well as how to modify them.
            Dim l As Double = GetLeft(objSelectedChild)
            Dim r As Double = GetRight(objSelectedChild)
            Dim t As Double = GetTop(objSelectedChild)
            Dim b As Double = GetBottom(objSelectedChild)

            origHorizOffset = ResolveOffset(l, r, modifyLeftOffset)
            origVertOffset = ResolveOffset(t, b, modifyTopOffset)


            isDragInProgress = True
            objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Dragging
            Exit Sub

        End If

        ' A second click on a child that is already selected deselects it.
        If objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Selected Then
            'this element has been selected once already and someone clicked on it!
            objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Still
            Exit Sub
        End If

        ' Evoking becomes Selected on the next click.
        If objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Evoking Then
            objSelectedChild.Mode = clsThoughtCanvasChild.eMode.Selected
            Exit Sub

        End If

    End Sub

    Protected Overrides Sub OnPreviewMouseMove(ByVal e As System.Windows.Input.MouseEventArgs)
        'If the left mouse button is pressed and we're in a panning operation, we adjust the offset adjust based
        'on the change in cursor location.

        MyBase.OnPreviewMouseMove(e)

        If objSelectedChild Is Nothing = False Then


            ' The child moves only between the mouse-down that started the drag and the next
            ' mouse-up.
            If isDragInProgress = False Then Exit Sub

            Dim cursorLocation As Point = e.GetPosition(Me)
            objSelectedChild.Opacity = 0.5

            'Determine how far the cursor has been moved from its starting point.
            Dim left As Double
            ' A child anchored by Canvas.Right moves left as its Right offset grows, so the cursor
            ' delta is subtracted. For example, Right 100 with the cursor moved 30 to the right
            ' gives Right 70.
            If modifyLeftOffset Then
                left = origHorizOffset + (cursorLocation.X - origCursorLocation.X)
            Else
                left = origHorizOffset - (cursorLocation.X - origCursorLocation.X)
            End If

            Dim top As Double
            If modifyTopOffset Then
                top = origVertOffset + (cursorLocation.Y - origCursorLocation.Y)
            Else
                top = origVertOffset - (cursorLocation.Y - origCursorLocation.Y)
            End If

            Dim elementRect As Rect = CalculateDragElementRect(left, top)

            'If the element is being dragged out of the ViewPort, constrain its movement to the ViewPort's bounds.
            Dim outOfLeftBound As Boolean = elementRect.Left < 0
            Dim outOfRightBound As Boolean = elementRect.Right > ActualWidth
            If outOfLeftBound Then
                ' Clamping to the left edge means Left 0 for a Left-anchored child, or Right =
                ' canvas width minus element width for a Right-anchored one; both put the
                ' element's left edge at 0.
                left = If(modifyLeftOffset, 0, ActualWidth - elementRect.Width)
            ElseIf outOfRightBound Then
                left = If(modifyLeftOffset, ActualWidth - elementRect.Width, 0)
            End If

            Dim outOfTopBound As Boolean = elementRect.Top < 0
            Dim outOfBottomBound As Boolean = elementRect.Bottom > ActualHeight
            If outOfTopBound Then
                top = If(modifyTopOffset, 0, ActualHeight - elementRect.Height)
            ElseIf outOfBottomBound Then
                top = If(modifyTopOffset, ActualHeight - elementRect.Height, 0)
            End If

            'Canvas.SetLeft() and Canvas.SetRight() don't like being passed Double.NaN values, so we'll only set
            'whichever value is appropriate.
            If modifyLeftOffset Then
                Canvas.SetLeft(objSelectedChild, left)
            Else
                Canvas.SetRight(objSelectedChild, left)
            End If

            If modifyTopOffset Then
                Canvas.SetTop(objSelectedChild, top)
            Else
                Canvas.SetBottom(objSelectedChild, top)
            End If


        End If


    End Sub

    Protected Overrides Sub OnPreviewMouseUp(ByVal e As System.Windows.Input.MouseButtonEventArgs)
        MyBase.OnPreviewMouseUp(e)

        ' Uses the Preview event so the drag ends even when a child handles the mouse-up itself.
        If isDragInProgress Then RaiseEvent HasChanged()
        isDragInProgress = False

    End Sub

    Protected Function CalculateDragElementRect(ByVal newHorizOffset As Double, ByVal newVertOffset As Double) As Rect
        ' Only meaningful while a child is selected, because the rectangle uses that child's
        ' RenderSize.
        If objSelectedChild Is Nothing Then Throw New InvalidOperationException("ElementBeingDragged is null.")
        Dim elemSize As Size = objSelectedChild.RenderSize

        'Step 1:  Calculate the element's top-left point relative to the ConstrainedCanvas.
        Dim x As Double
        If modifyLeftOffset Then
            x = newHorizOffset
        Else
            ' Converts a Right offset back to an x coordinate. For example, canvas width 800,
            ' Right 100 and element width 200 give x = 500.
            x = ActualWidth - newHorizOffset - elemSize.Width
        End If

        Dim y As Double
        If modifyTopOffset Then
            y = newVertOffset
        Else
            y = ActualHeight - newVertOffset - elemSize.Height
        End If

        Dim elemLocation As New Point(x, y)

        'Step 2:  Return the new Rect of the element.
        Return New Rect(elemLocation, elemSize)
    End Function

 


    ''' <summary>
    ''' useSide1 is returned through ByRef and tells the drag code whether Left/Top or Right/Bottom
    ''' anchors the child. When both sides are NaN it returns 0 with useSide1 True, so the child is
    ''' then moved by Left/Top.
    ''' </summary>
    Protected Shared Function ResolveOffset(ByVal side1 As Double, ByVal side2 As Double, _
      ByRef useSide1 As Boolean) As Double
        'The logic in this method depends on whether the we're resolving the Left/Right property,
        'or the Top/Bottom property.  We pass in the values of the properties that we know about,
        'and get back a single resolved value.  This value is resolved in one of two ways:
        '  1) If both of the given values are identical, then side1 is given priority.
        '  2) Otherwise, whichever value is not Double.NaN is returned.

        useSide1 = True
        If Double.IsNaN(side1) Then
            If Double.IsNaN(side2) Then
                Return 0
            Else
                useSide1 = False
                Return side2
            End If
        Else
            Return side1
        End If
    End Function

    Protected Sub AddChildControlAtCursor(ByVal objChild As clsThoughtCanvasChild, Optional ByVal pMouse As Point = Nothing, Optional ByVal bLeftAlignOverride As Boolean = False, Optional ByVal bSkipProperties As Boolean = False)
        If objChild Is Nothing Then Return

        If Not objChild.objPreviousDockParent Is Nothing Then
            'Pinch out all the hard work from the old control
            If TypeOf (objChild.objPreviousDockParent) Is ctlThoughtIndexCardDeck Then bSkipProperties = True

            ' Cleared so the child is treated as new the next time it is added.
            objChild.objPreviousDockParent = Nothing
        End If

        AddChildControl(objChild)
        ChildControlSelected(objChild)
        objChild.Refresh()
        objChild.Mode = clsThoughtCanvasChild.eMode.Selected

        If bSkipProperties = False Then objChild.MenuPropertiesClicked()

        'Work out where the mouse is pointing and put the control there
        If pMouse = Nothing Then pMouse = Mouse.GetPosition(Me)
        ' The override pins the item near the left edge whatever the cursor's X.
        If bLeftAlignOverride = True Then pMouse.X = 5

        'Set the position of the new child, being careful not to put it off the edge of the canvas
        objChild.Refresh()

        'If we dont put the bottom of the note under the mouse, it looks a bit funny
        'so lets shift the pointer up the distance of the item's height
        If bSkipProperties = False Then pMouse.Y = pMouse.Y - objChild.ActualHeight
        If pMouse.Y < 0 Then pMouse.Y = 0

        objChild.Position = pMouse
        objChild.Refresh()

        'This routine allows a child object to perform any final configuration on startup
        If bSkipProperties = False Then objChild.JustCreated()

    End Sub

    Protected Sub AddChildControl(ByVal objChild As clsThoughtCanvasChild)
        'This just does the heavy lifting on putting a control inside me - no fancy logic here

        AddHandler objChild.MySelected, AddressOf ChildControlSelected
        AddHandler objChild.NotMySelected, AddressOf ChildControlLostSelection
        AddHandler objChild.ModeChanged, AddressOf ChildModeChanged
        AddHandler objChild.ReleaseMeToDockRequest, AddressOf ReleaseChildForDocking

        ' A child that is already present is not added twice. HasChanged is still raised on every
        ' call, including while loading.
        If Children.Contains(objChild) = False Then Children.Add(objChild)
        RaiseEvent HasChanged()
    End Sub

    Public Overridable Sub AddNewLabel()

        AddChildControlAtCursor(New ctlThoughtFreeLabel(Me))

    End Sub

    Public Overridable Sub AddNewSticky()

        AddChildControlAtCursor(New ctlThoughtSticky(Me))

    End Sub

    Public Overridable Sub AddNewIndexCard()

        AddChildControlAtCursor(New ctlThoughtIndexCard(Me))

    End Sub

    Public Overridable Sub AddNewCardDeck()

        AddChildControlAtCursor(New ctlThoughtIndexCardDeck(Me, objThought))

    End Sub

    Public Overridable Sub AddNewImage()

        AddChildControlAtCursor(New ctlThoughtImage(Me))

    End Sub

    Public Overridable Sub AddNewWebpage()

        AddChildControlAtCursor(New ctlThoughtWebpage(Me))

    End Sub
    Public Overridable Sub AddNewFileLink()

        AddChildControlAtCursor(New ctlThoughtFileLink(Me))

    End Sub
    Public Overridable Sub AddNewFolderLink()

        AddChildControlAtCursor(New ctlThoughtFolderLink(Me))

    End Sub
    Public Overridable Sub AddNewThoughtLink()

        AddChildControlAtCursor(New ctlThoughtLink(Me))

    End Sub

    Public Sub AddNewThoughtLink(ByVal objThought As UDThought, ByVal pMouse As Point)
        Dim objLink As New ctlThoughtLink(Me)
        objLink.objThought = objThought

        ' A dropped thought link is placed exactly at the drop point, with no properties dialog.
        AddChildControlAtCursor(objLink, pMouse, False, True)

    End Sub

    Public Overridable Sub PasteThoughtControl()

    End Sub


    Friend Sub DeleteChild(ByVal objChild As clsThoughtCanvasChild)
        objChild.Mode = clsThoughtCanvasChild.eMode.Still
        Children.Remove(objChild)
        RaiseEvent HasChanged()
    End Sub

    Private Sub CreateChildResizer(ByVal objChild As clsThoughtCanvasChild)
        'Lets create a point to drag child sizes around
        Dim objAdornerLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(Me)
        ' With no adorner layer above the canvas, no resizer is shown.
        If objAdornerLayer Is Nothing Then Exit Sub

        If Not m_objResizer Is Nothing Then
            objAdornerLayer.Remove(m_objResizer)
        End If

        m_objResizer = New clsChildResizer(objChild)
        ' The resizer sits in the adorner layer, outside the canvas, so its thumbs report here.
        m_objResizer.AddHandler(Primitives.Thumb.DragCompletedEvent, New Primitives.DragCompletedEventHandler(AddressOf Child_Changed))
        objAdornerLayer.Add(m_objResizer)

    End Sub

    Private Sub Child_Changed(ByVal sender As Object, ByVal e As RoutedEventArgs)
        RaiseEvent HasChanged()
    End Sub

    Private Sub KillChildResizer()
        If m_objResizer Is Nothing Then Exit Sub

        Dim objAdornerLayer As AdornerLayer = AdornerLayer.GetAdornerLayer(Me)
        If Not objAdornerLayer Is Nothing Then
            objAdornerLayer.Remove(m_objResizer)
        End If
        m_objResizer = Nothing

    End Sub


    Private Sub me_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.LostFocus
        'This handles me losing focus
        'remove the child resizer
        If sender Is Me Then KillChildResizer()

    End Sub
    Private Sub clsGenericCanvas_DragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        ' Refuses drags that carry no "ThoughtObject" data, or whose source is this canvas. The
        ' `Or` evaluates both tests.
        If e.Data.GetDataPresent("ThoughtObject") = False Or sender Is e.Source Then e.Effects = DragDropEffects.None
    End Sub

    Private Sub clsGenericCanvas_Drop(sender As Object, e As DragEventArgs) Handles Me.Drop
        Me.Focus()

        If e.Data.GetDataPresent("ThoughtObject") Then
            ' The dragged data must be a clsThoughtCanvasChild instance, or the cast fails.
            Dim objChild As clsThoughtCanvasChild = CType(e.Data.GetData("ThoughtObject"), clsThoughtCanvasChild)

            'We have dropped an element of the toolbox - create a new control
            AddChildControlAtCursor(objChild, e.GetPosition(Me))
        End If
    End Sub


    Private Sub ReleaseChildForDocking(objChild As clsThoughtCanvasChild)
        'This function is just here to avoid memory leaks
        'If the child is a member of its parent, release it
        If Children.Contains(objChild) Then Children.Remove(objChild)
    End Sub

  
    Public Event ThoughtRedirectRequest(ByVal objThought As UDThought)
    Public Sub RequestThoughtRedirect(ByVal objThought As UDThought)
        RaiseEvent ThoughtRedirectRequest(objThought)
    End Sub


End Class
