Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' Resize handles on the four corners of the selected canvas child. A handle changes the child's
''' Width and Height; the left and top handles also move its Canvas.Left and Canvas.Top, so the
''' opposite corner stays where it is.
''' </summary>
Public Class clsChildResizer
    Inherits Adorner

    Private Const HANDLE_SIZE As Double = 10
    Private Const MIN_SIZE As Double = 20

    Private m_objChild As clsThoughtCanvasChild
    Private m_objVisuals As VisualCollection
    Private m_thTopLeft As Thumb
    Private m_thTopRight As Thumb
    Private m_thBottomLeft As Thumb
    Private m_thBottomRight As Thumb

    Public Sub New(ByVal objChild As clsThoughtCanvasChild)
        MyBase.New(objChild)
        m_objChild = objChild
        m_objVisuals = New VisualCollection(Me)

        m_thTopLeft = NewHandle(Cursors.SizeNWSE)
        m_thTopRight = NewHandle(Cursors.SizeNESW)
        m_thBottomLeft = NewHandle(Cursors.SizeNESW)
        m_thBottomRight = NewHandle(Cursors.SizeNWSE)

        AddHandler m_thTopLeft.DragDelta, Sub(s, e) ResizeChild(e.HorizontalChange, e.VerticalChange, True, True)
        AddHandler m_thTopRight.DragDelta, Sub(s, e) ResizeChild(e.HorizontalChange, e.VerticalChange, False, True)
        AddHandler m_thBottomLeft.DragDelta, Sub(s, e) ResizeChild(e.HorizontalChange, e.VerticalChange, True, False)
        AddHandler m_thBottomRight.DragDelta, Sub(s, e) ResizeChild(e.HorizontalChange, e.VerticalChange, False, False)
    End Sub

    Private Function NewHandle(ByVal objCursor As Cursor) As Thumb
        Dim objThumb As New Thumb
        objThumb.Width = HANDLE_SIZE
        objThumb.Height = HANDLE_SIZE
        objThumb.Cursor = objCursor
        objThumb.Background = Brushes.GreenYellow
        m_objVisuals.Add(objThumb)
        Return objThumb
    End Function

    ''' <summary>
    ''' dX and dY are the mouse movement since the last call. bLeft and bTop say which edges the
    ''' handle drags; the size never goes below MIN_SIZE.
    ''' </summary>
    Private Sub ResizeChild(ByVal dX As Double, ByVal dY As Double, ByVal bLeft As Boolean, ByVal bTop As Boolean)
        ' A child sized by its content has no Width yet, so start from what is shown.
        If Double.IsNaN(m_objChild.Width) Then m_objChild.Width = m_objChild.ActualWidth
        If Double.IsNaN(m_objChild.Height) Then m_objChild.Height = m_objChild.ActualHeight

        Dim dWidth As Double = Math.Max(MIN_SIZE, m_objChild.Width + If(bLeft, -dX, dX))
        Dim dHeight As Double = Math.Max(MIN_SIZE, m_objChild.Height + If(bTop, -dY, dY))

        If bLeft Then Canvas.SetLeft(m_objChild, Canvas.GetLeft(m_objChild) + m_objChild.Width - dWidth)
        If bTop Then Canvas.SetTop(m_objChild, Canvas.GetTop(m_objChild) + m_objChild.Height - dHeight)

        m_objChild.Width = dWidth
        m_objChild.Height = dHeight
    End Sub

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        Dim dWidth As Double = AdornedElement.RenderSize.Width
        Dim dHeight As Double = AdornedElement.RenderSize.Height
        Dim dHalf As Double = HANDLE_SIZE / 2

        m_thTopLeft.Arrange(New Rect(-dHalf, -dHalf, HANDLE_SIZE, HANDLE_SIZE))
        m_thTopRight.Arrange(New Rect(dWidth - dHalf, -dHalf, HANDLE_SIZE, HANDLE_SIZE))
        m_thBottomLeft.Arrange(New Rect(-dHalf, dHeight - dHalf, HANDLE_SIZE, HANDLE_SIZE))
        m_thBottomRight.Arrange(New Rect(dWidth - dHalf, dHeight - dHalf, HANDLE_SIZE, HANDLE_SIZE))

        Return finalSize
    End Function

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return m_objVisuals.Count
        End Get
    End Property

    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return m_objVisuals(index)
    End Function

End Class
