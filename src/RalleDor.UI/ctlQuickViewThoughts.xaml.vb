' Shows one UDThought in a quick view: a header, a thought-view control fed the thought's canvas
' stream, and an icon for its parent. Mouse-wheel turns change the zoom slider in steps of 0.1,
' clamped to the slider's range. A left-button drag pans the surrounding scroll viewer, with
' bCanvasMove and ptMouseMove carrying the drag state from press through move to release. Clicks
' on the parent icon, and redirect requests from the view, are passed on as events for the host to
' handle.
#Region "Imports Statements"

Imports System.Windows
Imports System.Windows.Input
Imports RalleDor.DataModel
Imports RalleDor.Utilities
Imports System.Math

#End Region ' Imports Statements

Public Class ctlQuickViewThoughts

#Region "Declarations"

    ''' <summary>
    ''' Stored by SetToObject; the parent-icon click reads its objParent.
    ''' </summary>
    Private m_objThought As UDThought
    ''' <summary>
    ''' True from a left press on the view until release or leaving it. MouseMove pans only while
    ''' this is set.
    ''' </summary>
    Private bCanvasMove As Boolean = False
    ''' <summary>
    ''' Last mouse position relative to svTV. It is reset on each move, so every pan applies only
    ''' the change since the previous event.
    ''' </summary>
    Private ptMouseMove As Point

#End Region ' Declaration

#Region "New Thought"

    Public Sub SetToObject(ByVal objThought As UDThought)
        m_objThought = objThought

        ' Title
        txtHeader.Text = objThought.txtName

        ' Thoughts View
        objTV.objThought = objThought
        objTV.CanvasXMLStream = objThought.CanvasXMLStream

        ' Parent
        If TypeOf objThought.objParent Is UDThoughts Then
            ' A thought whose parent is a UDThoughts gets no parent icon. Any other parent shows
            ' its tree image.
            SetVisibility(imgParent, False, True)
        Else
            imgParent.Source = objThought.objParent.imgTreeViewImage
            SetVisibility(imgParent, True)
        End If

    End Sub

#Region "New Canvas XML Stream"

    ''' <summary>
    ''' Lets the host replace the canvas stream in the view without touching the header or the
    ''' parent icon.
    ''' </summary>
    Public WriteOnly Property CanvasXMLStream() As Object
        Set(ByVal value As Object)
            objTV.CanvasXMLStream = value
        End Set
    End Property

#End Region ' New Canvas XML Stream

#End Region ' New Thought

#Region "Mouse Wheel - Zoom"

    Private Sub objTV_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles objTV.MouseWheel

        ' The horizontal offset is captured before the zoom changes and reapplied after it.
        Dim intHoriz As Integer = svTV.ContentHorizontalOffset
        Dim intVert As Integer = svTV.VerticalOffset
        Dim dbStepSize As Double

        ' Figure out how large a scroll step to take
        dbStepSize = 0.1

        ' Scroll Up
        If e.Delta > 0 Then
            ' Clamp at the top: with Value 1.95 and Maximum 2, adding the step would give 2.05, so
            ' Maximum is used instead.
            If sldZoom.Value + dbStepSize < sldZoom.Maximum Then
                sldZoom.Value = sldZoom.Value + dbStepSize
            Else
                sldZoom.Value = sldZoom.Maximum
            End If
            ' Scroll Down
        Else
            ' Same clamp at the bottom, so the value never goes below Minimum.
            If sldZoom.Value - dbStepSize > sldZoom.Minimum Then
                sldZoom.Value = sldZoom.Value - dbStepSize
            Else
                sldZoom.Value = sldZoom.Minimum
            End If
        End If

        ' Realign to center of screen so scroll bars look good
        svTV.ScrollToHorizontalOffset(intHoriz)

        ' Marking the wheel event handled keeps it from also reaching svTV as a scroll.
        e.Handled = True

    End Sub

#End Region ' Mouse Wheel - Zoom

#Region "Thought View Canvas Move"

#Region "Thought View - MouseLeftButtonDown / MouseLeftButtonUp"

    Private Sub objTV_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles objTV.MouseLeftButtonDown
        objTV.Cursor = Cursors.ScrollAll
        bCanvasMove = True
        ptMouseMove = Mouse.GetPosition(svTV)
    End Sub

    Private Sub objTV_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles objTV.MouseLeftButtonUp
        objTV.Cursor = Cursors.Arrow
        bCanvasMove = False
    End Sub

#End Region ' Thought View - MouseLeftButtonDown / MouseLeftButtonUp

#Region "Thought View - MouseMove"

    Private Sub objTV_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles objTV.MouseMove
        ' Both the flag and a pressed left button are required, so moving after a release outside
        ' the control does not pan.
        If Not bCanvasMove Or Not e.LeftButton = Windows.Input.MouseButtonState.Pressed Then Exit Sub

        Try
            Dim ptMouse As Point = Mouse.GetPosition(svTV)
            ' The offset moves against the mouse. With an offset of 100 and the mouse 10 px right
            ' of the last point, the new offset is 90, so the content follows the cursor.
            Dim dbHoriz As Double = svTV.HorizontalOffset - ptMouse.X + ptMouseMove.X
            Dim dbVert As Double = svTV.VerticalOffset - ptMouse.Y + ptMouseMove.Y

            svTV.ScrollToHorizontalOffset(dbHoriz)
            svTV.ScrollToVerticalOffset(dbVert)

            ptMouseMove = ptMouse
        Catch ex As Exception
            ' Any failure while scrolling only beeps, and ptMouseMove keeps its previous value.
            Beep()
        End Try
    End Sub

#End Region ' Thought View - MouseMove

#Region "Thought View - MouseEnter/MouseLeave"

    Private Sub objTV_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles objTV.MouseEnter
        If e.LeftButton <> Windows.Input.MouseButtonState.Pressed Then Exit Sub
        ' Coming back in with the button held resumes the drag from the entry point. Nothing is
        ' passed because the handler ignores its arguments.
        objTV_MouseLeftButtonDown(Nothing, Nothing)
    End Sub

    Private Sub objTV_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles objTV.MouseLeave
        If e.LeftButton <> Windows.Input.MouseButtonState.Pressed Then Exit Sub
        ' Leaving with the button held ends the drag and restores the arrow cursor.
        objTV_MouseLeftButtonUp(Nothing, Nothing)
    End Sub

#End Region ' Thought View - MouseEnter/MouseLeave

#End Region ' Thought View Canvas Move

#Region "Request Thought's Parent"

    Public Event RequestThoughtParent(ByVal objParent As UDObject)
    Private Sub imgParent_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgParent.MouseDown
        RaiseEvent RequestThoughtParent(m_objThought.objParent)
    End Sub

#End Region ' Request Thought's Parent

#Region "Request Thought Redirect"

    Public Event ThoughtRedirectRequest(ByVal objThought As UDThought)
    ''' <summary>
    ''' Forwards the view's redirect request, unchanged, to this control's host.
    ''' </summary>
    Private Sub RequestThoughtRedirect(ByVal objThought As UDThought) Handles objTV.ThoughtRedirectRequest
        RaiseEvent ThoughtRedirectRequest(objThought)
    End Sub

#End Region ' Request Thought Redirect

End Class
