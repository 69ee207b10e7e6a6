Imports System.Windows.Controls
Imports System.Windows.Input

Namespace Global.RalleDor.Generics

    ''' <summary>
    ''' Attached behaviour for a TextBlock (a tab header's text): a double-click on it collapses
    ''' the element named by ContainerToClose. A collapsed tab that was selected hands the
    ''' selection back to the first tab of its TabControl.
    ''' </summary>
    Public Class clsTextBlockDoubleClickBehaviour

        Public Shared ReadOnly ContainerToCloseProperty As DependencyProperty =
            DependencyProperty.RegisterAttached("ContainerToClose", GetType(UIElement), GetType(clsTextBlockDoubleClickBehaviour),
                                                New PropertyMetadata(Nothing, AddressOf ContainerToCloseChanged))

        Public Shared Function GetContainerToClose(ByVal objTarget As DependencyObject) As UIElement
            Return objTarget.GetValue(ContainerToCloseProperty)
        End Function

        Public Shared Sub SetContainerToClose(ByVal objTarget As DependencyObject, ByVal objValue As UIElement)
            objTarget.SetValue(ContainerToCloseProperty, objValue)
        End Sub

        Private Shared Sub ContainerToCloseChanged(ByVal objTarget As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim objTB As TextBlock = TryCast(objTarget, TextBlock)
            If objTB Is Nothing Then Exit Sub

            ' Removing first keeps a second assignment from hooking the handler twice.
            RemoveHandler objTB.MouseLeftButtonDown, AddressOf TextBlock_MouseLeftButtonDown
            AddHandler objTB.MouseLeftButtonDown, AddressOf TextBlock_MouseLeftButtonDown
        End Sub

        Private Shared Sub TextBlock_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            If e.ClickCount <> 2 Then Exit Sub

            Dim objContainer As UIElement = GetContainerToClose(sender)
            If objContainer Is Nothing Then Exit Sub

            objContainer.Visibility = Visibility.Collapsed

            Dim objTab As TabItem = TryCast(objContainer, TabItem)
            If objTab IsNot Nothing AndAlso objTab.IsSelected Then
                Dim objTabControl As TabControl = TryCast(ItemsControl.ItemsControlFromItemContainer(objTab), TabControl)
                If objTabControl IsNot Nothing Then objTabControl.SelectedIndex = 0
            End If

            e.Handled = True
        End Sub

    End Class

End Namespace
