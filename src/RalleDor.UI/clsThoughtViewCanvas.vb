' Hosts a thought's items on a WPF canvas: it rebuilds them from an XML stream or a XAML string,
' places and sizes them, and paints one of three backgrounds. Loading through CanvasXMLStream
' clears the canvas and maps each XML element name to a new item control via GetChildFromXMLNode.
' Each item reads its own node and is added, and then all items are shifted to sit inside a
' 10-unit margin. The graph background needs CreateCanvasGrid to build the tile before
' CanvasGridBrush can use it, and OnRenderSizeChanged rebuilds that brush after each resize. Items
' call RequestThoughtRedirect to raise ThoughtRedirectRequest for listeners outside the canvas.
Imports System.IO, System.Xml
Imports System.Windows.Controls, System.Windows.Input, System.Windows.Media, System.Windows.Media.Imaging, System.Windows.Ink, System.Windows.Controls.Primitives
Imports System.Windows
Imports RalleDor.CoreGen
Imports RalleDor.DataModel
Imports System.Windows.Markup

Public Class clsThoughtViewCanvas
    Inherits Canvas

    ''' <summary>
    ''' The thought whose items this canvas shows; the setter only stores it, and the items
    ''' themselves are loaded through CanvasXMLStream.
    ''' </summary>
    Private _objThought As UDThought
    Public Property objThought As UDThought
        Get
            Return _objThought
        End Get
        Set(value As UDThought)
            _objThought = value
        End Set
    End Property

    Public Enum eBackgroundStyle
        White
        Graph
        Cork
    End Enum

    ''' <summary>
    ''' Starts as Graph, but because only the field is set here, no background is painted until the
    ''' BackgroundStyle setter runs.
    ''' </summary>
    Private m_BackgroundStyle As eBackgroundStyle = eBackgroundStyle.Graph
    Public Property BackgroundStyle As eBackgroundStyle
        Get
            Return m_BackgroundStyle
        End Get
        Set(value As eBackgroundStyle)
            ' Only the Cork case uses the image handler.
            Dim objImageHandler As New clsWPFImageHandler
            m_BackgroundStyle = value

            Select Case m_BackgroundStyle
                Case eBackgroundStyle.White
                    Me.Background = Brushes.White
                Case eBackgroundStyle.Graph
                    ' The white brush is replaced two lines down. CreateCanvasGrid must run first,
                    ' or CanvasGridBrush finds no tile and returns a transparent brush.
                    Me.Background = New SolidColorBrush(Colors.White)
                    CreateCanvasGrid()
                    Me.Background = CanvasGridBrush()
                Case eBackgroundStyle.Cork
                    ' Cork loads a bitmap from the resource path into an ImageBrush, which
                    ' stretches it over the whole canvas.
                    Me.Background = New ImageBrush(objImageHandler.GetBitMapImageFromResourceFile("/Thoughts/Inherits/CorkBig.jpg", True))
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Spacing of the grid lines in canvas units; zero means unset and is replaced by 20 when the
    ''' grid is built.
    ''' </summary>
    Protected m_iGridPitch As Double
    Public Property GridPitch As Double
        Get
            Return m_iGridPitch
        End Get
        Set(value As Double)
            m_iGridPitch = value
        End Set
    End Property

    ''' <summary>
    ''' A single grid cell brush, built by CreateCanvasGrid and reused by CanvasGridBrush; Nothing
    ''' until the first build.
    ''' </summary>
    Protected m_gridTile As DrawingBrush
    Public Sub CreateCanvasGrid()
        Dim clrLines As System.Windows.Media.SolidColorBrush
        Dim iLineWidth As Double

        If Me.GridPitch = 0 Then
            Me.GridPitch = 20
        End If

        ' One tile is a square one pitch wide; with pitch 20 it spans (0,0) to (20,20).
        Dim sqTileArea As New Rect(0, 0, Me.GridPitch, Me.GridPitch)

        'set color and width of minor lines
        clrLines = System.Windows.Media.Brushes.LightGray
        iLineWidth = 1

        'DrawingBrush is used to make the tiled background    
        m_gridTile = New DrawingBrush()
        m_gridTile.Stretch = Stretch.None
        m_gridTile.TileMode = TileMode.Tile
        m_gridTile.Viewport = sqTileArea
        ' Absolute units keep each tile at the pitch size whatever the painted area, so a pitch of
        ' 20 gives a line every 20 canvas units.
        m_gridTile.ViewportUnits = BrushMappingMode.Absolute

        'define the brush's content: a square with right and bottom line
        Dim gline As New System.Windows.Media.GeometryDrawing()
        gline.Pen = New System.Windows.Media.Pen(clrLines, iLineWidth)
        Dim ggroup As New System.Windows.Media.GeometryGroup()
        ' Only the right and bottom edges are drawn, so adjacent tiles share one line instead of
        ' doubling it; the first column and row get no left or top line.
        ggroup.Children.Add(New System.Windows.Media.LineGeometry(sqTileArea.TopRight, sqTileArea.BottomRight))
        ggroup.Children.Add(New System.Windows.Media.LineGeometry(sqTileArea.BottomLeft, sqTileArea.BottomRight))
        gline.Geometry = ggroup

        m_gridTile.Drawing = gline

    End Sub

    ''' <summary>
    ''' Wraps the tile brush in a rectangle of the canvas's current ActualWidth and ActualHeight.
    ''' That size is captured at call time, so the brush no longer matches after a resize, which is
    ''' why OnRenderSizeChanged calls this again.
    ''' </summary>
    Public Function CanvasGridBrush() As Brush
        If m_gridTile Is Nothing Then
            Return New SolidColorBrush(Colors.Transparent)
        End If

        'Fill the background with a solid rectangle clipped to the canvas geometry        
        Dim sqArea As New Rect(0, 0, Me.ActualWidth, Me.ActualHeight)
        'define the solid background brush
        Dim gbgnd As New System.Windows.Media.DrawingBrush()
        ' No stretching and top-left alignment keep the tiles anchored at the canvas origin, so
        ' lines stay at whole multiples of the pitch.
        gbgnd.Stretch = Stretch.None
        gbgnd.AlignmentX = AlignmentX.Left
        gbgnd.AlignmentY = AlignmentY.Top
        Dim ttHorz As System.Windows.Media.TranslateTransform = New System.Windows.Media.TranslateTransform(sqArea.Left, sqArea.Top)
        gbgnd.Transform = ttHorz
        Dim gpntGrid As New System.Windows.Media.GeometryDrawing()
        gpntGrid.Brush = m_gridTile
        Dim rgeo As New System.Windows.Media.RectangleGeometry(New Rect(sqArea.Size))
        gpntGrid.Geometry = rgeo
        gbgnd.Drawing = gpntGrid

        Return gbgnd
    End Function

    ''' <summary>
    ''' Rebuilds the graph brush at the new size; the White and Cork backgrounds do not depend on
    ''' the canvas size.
    ''' </summary>
    Protected Overrides Sub OnRenderSizeChanged(sizeInfo As SizeChangedInfo)
        MyBase.OnRenderSizeChanged(sizeInfo)
        If m_BackgroundStyle = eBackgroundStyle.Graph AndAlso m_gridTile IsNot Nothing Then
            Me.Background = CanvasGridBrush()
        End If
    End Sub

    ''' <summary>
    ''' Lets a child item ask for another thought to be shown; the canvas only relays the request,
    ''' and ctlThoughtViewer raises it again.
    ''' </summary>
    Public Event ThoughtRedirectRequest(objThought As UDThought)
    Public Sub RequestThoughtRedirect(objThought As UDThought)
        RaiseEvent ThoughtRedirectRequest(objThought)
    End Sub

    ''' <summary>
    ''' Replaces all items with those described in the stream; Nothing just leaves the canvas empty.
    ''' </summary>
    Public WriteOnly Property CanvasXMLStream() As MemoryStream
        Set(value As MemoryStream)
            Me.Children.Clear()

            If value Is Nothing Then Exit Property

            ' Rewinds the caller's stream and parses a copy, so the parse always starts at the
            ' first byte. The caller's stream is left positioned at its end.
            value.Position = 0
            Dim objNewer As New MemoryStream
            value.CopyTo(objNewer)
            objNewer.Position = 0

            Dim objXML As XmlDocument
            Dim objReader As XmlTextReader = New XmlTextReader(objNewer)
            objReader.WhitespaceHandling = WhitespaceHandling.None
            ' With no resolver, external resources the XML refers to are not fetched during
            ' loading.
            objReader.XmlResolver = Nothing
            objXML = New XmlDocument
            objXML.Load(objReader)
            objReader.Close()

            'ensure we have all elements in a visible area of the canvas
            Dim ptTopLeftOldBoundary As New Point(10000, 10000) 'set min to dummy value so it is replaced - if view is smaller than tie z value in the preview things look odd!
            Dim ptBottomRightCurrentBoundary As New Point(0, 0)

            ' Elements whose names GetChildFromXMLNode does not know are skipped. Each known one
            ' reads its own node before its position and size enter the bounds of all items.
            For Each objNode In objXML.DocumentElement.ChildNodes
                Dim objCanvasChild As clsThoughtCanvasChild = GetChildFromXMLNode(objNode)
                If objCanvasChild Is Nothing Then
                    Continue For
                Else
                    objCanvasChild.ReadXML(objNode)
                    AddChildControl(objCanvasChild)
                    ' Tracks the smallest left and top and the largest right and bottom edges over
                    ' all items. Example: items at left 300 width 100 and left 500 width 50 give a
                    ' left bound of 300 and a right bound of 550.
                    If Canvas.GetLeft(objCanvasChild) < ptTopLeftOldBoundary.X Then
                        ptTopLeftOldBoundary.X = Canvas.GetLeft(objCanvasChild)
                    End If
                    If Canvas.GetLeft(objCanvasChild) + objCanvasChild.Width > ptBottomRightCurrentBoundary.X Then
                        ptBottomRightCurrentBoundary.X = Canvas.GetLeft(objCanvasChild) + objCanvasChild.Width
                    End If
                    If Canvas.GetTop(objCanvasChild) < ptTopLeftOldBoundary.Y Then
                        ptTopLeftOldBoundary.Y = Canvas.GetTop(objCanvasChild)
                    End If
                    If Canvas.GetTop(objCanvasChild) + objCanvasChild.Height > ptBottomRightCurrentBoundary.Y Then
                        ptBottomRightCurrentBoundary.Y = Canvas.GetTop(objCanvasChild) + objCanvasChild.Height
                    End If
                End If
            Next

            'move elements (if needed) to the canvas
            For Each C In Me.Children
                ' Shifts every item so the bounds' top-left corner lands at (10,10). In the
                ' example, 300 becomes 10 and 500 becomes 210; items far from the origin are
                ' pulled back the same way.
                Canvas.SetLeft(C, Canvas.GetLeft(C) - ptTopLeftOldBoundary.X + 10)
                Canvas.SetTop(C, Canvas.GetTop(C) - ptTopLeftOldBoundary.Y + 10)

            Next

            ' The canvas takes the size of its items with the same margin, so the scroll viewer
            ' around it can pan and zoom to all of them.
            If Me.Children.Count > 0 Then
                ' Size is the items' span plus 10 on each side: 550 - 300 + 20 = 270, so the right
                ' edge at 210 + 50 = 260 leaves 10 spare. With no items, the previous size is
                ' kept.
                Me.Width = ptBottomRightCurrentBoundary.X - ptTopLeftOldBoundary.X + 20
                Me.Height = ptBottomRightCurrentBoundary.Y - ptTopLeftOldBoundary.Y + 20
            End If
        End Set

    End Property

    ''' <summary>
    ''' Skips an item already on the canvas, since a WPF element can sit in a parent's children only
    ''' once.
    ''' </summary>
    Protected Sub AddChildControl(objChild As clsThoughtCanvasChild)
        If Not Me.Children.Contains(objChild) Then
            Me.Children.Add(objChild)
        End If
    End Sub

    ''' <summary>
    ''' Maps an XML element name to a new, empty item control tied to this canvas. The match is
    ''' case-sensitive, and any unlisted name gives Nothing.
    ''' </summary>
    Private Function GetChildFromXMLNode(objNode As XmlNode) As clsThoughtCanvasChild
        Select Case objNode.Name
            Case "FreeLabel"
                Return New ctlThoughtFreeLabel(Me)
            Case "Sticky"
                Return New ctlThoughtSticky(Me)
            Case "Image"
                Return New ctlThoughtImage(Me)
            Case "Webpage"
                Return New ctlThoughtWebpage(Me)
            Case "IndexCard"
                Return New ctlThoughtIndexCard(Me)
            Case "ElementCard"
                Return New ctlThoughtElementCard(Me, Nothing)
            Case "IndexCardDeck"
                Return New ctlThoughtIndexCardDeck(Me, Nothing)
            Case "FileLink"
                Return New ctlThoughtFileLink(Me)
            Case "FolderLink"
                Return New ctlThoughtFolderLink(Me)
            Case "ThoughtLink"
                Return New ctlThoughtLink(Me)
            Case Else
                Return Nothing
        End Select
    End Function


    ''' <summary>
    ''' Serializes the whole canvas, items included, as XAML text.
    ''' </summary>
    Public Function GetCanvasXAML() As String
        Return Markup.XamlWriter.Save(Me)
    End Function

    ''' <summary>
    ''' Replaces the items with those in a XAML string such as GetCanvasXAML produces; Nothing or an
    ''' empty string just clears the canvas.
    ''' </summary>
    Public Sub SetCanvasXAML(szXAML As String)
        Me.Children.Clear()
        If szXAML Is Nothing Then Exit Sub
        If szXAML = "" Then Exit Sub
        ' The loaded root is held as Object, so its Children collection is reached by late
        ' binding.
        Dim _objTemp As Object = Markup.XamlReader.Load(New XmlTextReader(New StringReader(szXAML)))
        Dim objChildren As New List(Of clsThoughtCanvasChild)
        ' Every child of the loaded root must be a clsThoughtCanvasChild, as the loop casts each
        ' one.
        For Each C As clsThoughtCanvasChild In _objTemp.Children
            objChildren.Add(C)

        Next
        ' The items still belong to the temporary root, and a WPF element can have only one
        ' parent, so clearing the root frees them before they are added here.
        _objTemp.Children.Clear()

        For Each C As Object In objChildren
            Me.Children.Add(C)
        Next

    End Sub

End Class
