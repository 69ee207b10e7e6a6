' Lets the user pan a thought canvas by dragging it inside a scroll viewer, and passes the
' thought, its saved items and the background choice through to that canvas. A left press starts a
' drag, and each mouse move scrolls by how far the pointer moved since the last move. A release
' ends the drag, and entering or leaving the canvas with the button held restarts or ends it.
' Redirect requests from canvas items are raised again from this control.
Imports System.Windows
Imports System.Windows.Input
Imports RalleDor.CoreGen, RalleDor.DataModel

Public Class ctlThoughtViewer
    ''' <summary>
    ''' True between a left press on the canvas and the matching release or leave.
    ''' </summary>
    Private bCanvasMove As Boolean = False
    ''' <summary>
    ''' Last pointer position relative to the scroll viewer, updated after each pan step.
    ''' </summary>
    Private ptMouseMove As Point

    Public WriteOnly Property CanvasXMLStream As Object
        Set(value As Object)
            objTV.CanvasXMLStream = value


        End Set
    End Property

    Public Property objThought As UDThought
        Set(value As UDThought)
            objTV.objThought = value
            ' Setting the thought also reloads the canvas items from the thought's stored stream.
            objTV.CanvasXMLStream = value.CanvasXMLStream
        End Set
        Get
            Return objTV.objThought
        End Get
    End Property

    Private Sub objTV_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles objTV.MouseLeftButtonDown
        objTV.Cursor = Cursors.ScrollAll
        bCanvasMove = True

        ' Measured against the scroll viewer, not the canvas, because scrolling moves the canvas
        ' under the pointer and would distort the movement.
        ptMouseMove = Mouse.GetPosition(Me.svTV)

    End Sub

    Private Sub objTV_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles objTV.MouseLeftButtonUp
        objTV.Cursor = Cursors.Arrow
        bCanvasMove = False
    End Sub

    Private Sub objTV_MouseMove(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles objTV.MouseMove
        If bCanvasMove = False Then
            Exit Sub
        ElseIf e.LeftButton <> Input.MouseButtonState.Pressed Then
            Exit Sub
        End If

        Dim ptNewMouseMove As Point
        Try
            ptNewMouseMove = Mouse.GetPosition(Me.svTV)

            Dim dH As Double
            ' Scrolling by the opposite of the pointer movement makes the content follow the
            ' mouse: with offset 50 and the pointer moving from X 100 to 90, the new offset is 50
            ' - 90 + 100 = 60.
            dH = (Me.svTV.HorizontalOffset - ptNewMouseMove.X + ptMouseMove.X)

            Dim dV As Double
            dV = (Me.svTV.VerticalOffset - ptNewMouseMove.Y + ptMouseMove.Y)


            Me.svTV.ScrollToHorizontalOffset(dH)
            Me.svTV.ScrollToVerticalOffset(dV)

            ptMouseMove = ptNewMouseMove
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    Private Sub objTV_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles objTV.MouseEnter
        If e.LeftButton <> Input.MouseButtonState.Pressed Then
            Exit Sub
        End If

        ' Re-entering with the button held resumes the drag from the current pointer position, so
        ' the content does not jump.
        objTV_MouseLeftButtonDown(Nothing, Nothing)
    End Sub

    Private Sub objTV_MouseLeave(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles objTV.MouseLeave
        If e.LeftButton <> Input.MouseButtonState.Pressed Then
            Exit Sub
        End If
        objTV_MouseLeftButtonUp(Nothing, Nothing)
    End Sub

    Public Property BackgroundStyle As clsThoughtViewCanvas.eBackgroundStyle
        Get
            Return objTV.BackgroundStyle
        End Get
        Set(value As clsThoughtViewCanvas.eBackgroundStyle)
            objTV.BackgroundStyle = value
        End Set
    End Property


    Public Event ThoughtRedirectRequest(objThought As UDThought)
    Private Sub RequestThoughtRedirect(objThought As UDThought) Handles objTV.ThoughtRedirectRequest
        RaiseEvent ThoughtRedirectRequest(objThought)
    End Sub

End Class
