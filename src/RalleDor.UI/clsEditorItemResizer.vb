Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Documents
Imports System.Windows.Input
Imports System.Windows.Media

''' <summary>
''' An adorner with a handle on each corner of an item in the editor, such as an inserted image.
''' Dragging a handle changes the item's Width and Height.
''' </summary>
Public Class clsEditorItemResizer
    Inherits Adorner

    ''' <summary>
    ''' Each handle is an 8 by 8 square centred on its corner.
    ''' </summary>
    Private Const HANDLESIZE As Double = 8
    ''' <summary>
    ''' The floor keeps a drag from collapsing the item or making its size negative.
    ''' </summary>
    Private Const MINSIZE As Double = 10

    ''' <summary>
    ''' The thumbs live in this collection. VisualChildrenCount and GetVisualChild expose it, so the
    ''' thumbs are drawn and receive the mouse.
    ''' </summary>
    Private m_objVisuals As VisualCollection
    Private WithEvents m_thTopLeft As Thumb
    Private WithEvents m_thTopRight As Thumb
    Private WithEvents m_thBottomLeft As Thumb
    Private WithEvents m_thBottomRight As Thumb

    Public Sub New(ByVal objAdornedElement As UIElement)
        MyBase.New(objAdornedElement)
        m_objVisuals = New VisualCollection(Me)
        ' Top-left and bottom-right share the diagonal NW-SE cursor; the other two corners use
        ' NE-SW.
        m_thTopLeft = NewHandle(Cursors.SizeNWSE)
        m_thTopRight = NewHandle(Cursors.SizeNESW)
        m_thBottomLeft = NewHandle(Cursors.SizeNESW)
        m_thBottomRight = NewHandle(Cursors.SizeNWSE)
    End Sub

    Private Function NewHandle(ByVal objCursor As Cursor) As Thumb
        Dim thHandle As New Thumb
        thHandle.Width = HANDLESIZE
        thHandle.Height = HANDLESIZE
        thHandle.Cursor = objCursor
        m_objVisuals.Add(thHandle)
        Return thHandle
    End Function

    ''' <summary>
    ''' iDirX and iDirY are +1 where dragging right or down grows the item (right and bottom
    ''' handles) and -1 where it shrinks it (left and top handles).
    ''' </summary>
    Protected Overridable Sub ResizeItem(ByVal dChangeX As Double, ByVal dChangeY As Double, ByVal iDirX As Integer, ByVal iDirY As Integer)
        ' An adorned element that is not a FrameworkElement has no Width or Height to set, so it
        ' is left alone.
        Dim objElement As FrameworkElement = TryCast(AdornedElement, FrameworkElement)
        If objElement Is Nothing Then Exit Sub

        ' An item without a set size (e.g. pasted in) starts from the size it shows at.
        If Double.IsNaN(objElement.Width) Then objElement.Width = objElement.ActualWidth
        If Double.IsNaN(objElement.Height) Then objElement.Height = objElement.ActualHeight

        ' A left-handle drag of 5 to the right on a 100-wide item gives 100 + (-1 × 5) = 95. A
        ' right-handle drag of -15 on a 20-wide item gives 5, which is raised to 10.
        objElement.Width = Math.Max(objElement.Width + iDirX * dChangeX, MINSIZE)
        objElement.Height = Math.Max(objElement.Height + iDirY * dChangeY, MINSIZE)
    End Sub

    Private Sub m_thTopLeft_DragDelta(ByVal sender As Object, ByVal e As DragDeltaEventArgs) Handles m_thTopLeft.DragDelta
        ResizeItem(e.HorizontalChange, e.VerticalChange, -1, -1)
    End Sub

    Private Sub m_thTopRight_DragDelta(ByVal sender As Object, ByVal e As DragDeltaEventArgs) Handles m_thTopRight.DragDelta
        ResizeItem(e.HorizontalChange, e.VerticalChange, 1, -1)
    End Sub

    Private Sub m_thBottomLeft_DragDelta(ByVal sender As Object, ByVal e As DragDeltaEventArgs) Handles m_thBottomLeft.DragDelta
        ResizeItem(e.HorizontalChange, e.VerticalChange, -1, 1)
    End Sub

    Private Sub m_thBottomRight_DragDelta(ByVal sender As Object, ByVal e As DragDeltaEventArgs) Handles m_thBottomRight.DragDelta
        ResizeItem(e.HorizontalChange, e.VerticalChange, 1, 1)
    End Sub

    Protected Overrides Function ArrangeOverride(ByVal finalSize As Size) As Size
        ' RenderSize is the item's laid-out size, so the handles follow the item as it is resized.
        Dim dWidth As Double = AdornedElement.RenderSize.Width
        Dim dHeight As Double = AdornedElement.RenderSize.Height
        Dim dHalf As Double = HANDLESIZE / 2

        ' With dHalf at 4, a 100 by 50 item gets handles at (-4,-4), (96,-4), (-4,46) and (96,46).
        m_thTopLeft.Arrange(New Rect(-dHalf, -dHalf, HANDLESIZE, HANDLESIZE))
        m_thTopRight.Arrange(New Rect(dWidth - dHalf, -dHalf, HANDLESIZE, HANDLESIZE))
        m_thBottomLeft.Arrange(New Rect(-dHalf, dHeight - dHalf, HANDLESIZE, HANDLESIZE))
        m_thBottomRight.Arrange(New Rect(dWidth - dHalf, dHeight - dHalf, HANDLESIZE, HANDLESIZE))
        Return finalSize
    End Function

    Protected Overrides ReadOnly Property VisualChildrenCount As Integer
        Get
            Return m_objVisuals.Count
        End Get
    End Property

    ''' <summary>
    ''' The index runs from 0 to 3 in the order the handles were created: top-left, top-right,
    ''' bottom-left, bottom-right.
    ''' </summary>
    Protected Overrides Function GetVisualChild(ByVal index As Integer) As Visual
        Return m_objVisuals(index)
    End Function

End Class
