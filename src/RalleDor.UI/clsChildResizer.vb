Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Resize handles on the four corners of the selected canvas child. The left and top handles
''' also move its Canvas.Left and Canvas.Top, so the opposite corner stays where it is.
''' </summary>
Public Class clsChildResizer
    Inherits clsEditorItemResizer

    Public Sub New(ByVal objChild As clsThoughtCanvasChild)
        MyBase.New(objChild)
    End Sub

    Protected Overrides Sub ResizeItem(ByVal dChangeX As Double, ByVal dChangeY As Double, ByVal iDirX As Integer, ByVal iDirY As Integer)
        Dim objChild As FrameworkElement = CType(AdornedElement, FrameworkElement)
        Dim dWidth As Double = If(Double.IsNaN(objChild.Width), objChild.ActualWidth, objChild.Width)
        Dim dHeight As Double = If(Double.IsNaN(objChild.Height), objChild.ActualHeight, objChild.Height)

        MyBase.ResizeItem(dChangeX, dChangeY, iDirX, iDirY)

        If iDirX < 0 Then Canvas.SetLeft(objChild, Canvas.GetLeft(objChild) + dWidth - objChild.Width)
        If iDirY < 0 Then Canvas.SetTop(objChild, Canvas.GetTop(objChild) + dHeight - objChild.Height)
    End Sub

End Class
