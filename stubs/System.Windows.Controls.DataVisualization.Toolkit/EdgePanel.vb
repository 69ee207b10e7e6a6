' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

Namespace Charting.Primitives

    ''' <summary>
    ''' Panel of the chart area: every child is laid over the whole panel.
    ''' </summary>
    Public Class EdgePanel
        Inherits Panel

        Protected Overrides Function MeasureOverride(ByVal objAvailableSize As Size) As Size
            Dim dWidth As Double = 0
            Dim dHeight As Double = 0
            For Each objChild As UIElement In Me.InternalChildren
                objChild.Measure(objAvailableSize)
                dWidth = Math.Max(dWidth, objChild.DesiredSize.Width)
                dHeight = Math.Max(dHeight, objChild.DesiredSize.Height)
            Next
            Return New Size(dWidth, dHeight)
        End Function

        Protected Overrides Function ArrangeOverride(ByVal objFinalSize As Size) As Size
            For Each objChild As UIElement In Me.InternalChildren
                objChild.Arrange(New Rect(objFinalSize))
            Next
            Return objFinalSize
        End Function

    End Class

End Namespace
