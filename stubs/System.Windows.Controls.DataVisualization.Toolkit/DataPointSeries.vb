' A plain stand-in for the WPF Toolkit charting assembly, written for this project from its callers.

Namespace Charting

    ''' <summary>
    ''' A series of data points: each item of ItemsSource gives an independent value (its label)
    ''' and a dependent value (its number) through the two Bindings.
    ''' </summary>
    Public MustInherit Class DataPointSeries

        ''' <summary>The items to draw, read each time the chart draws.</summary>
        Public Property ItemsSource As IEnumerable

        ''' <summary>Gives an item's label; with no binding the item itself is the label.</summary>
        Public Property IndependentValueBinding As Binding

        ''' <summary>Gives an item's number.</summary>
        Public Property DependentValueBinding As Binding

        ''' <summary>The series' name, shown in the legend for a line series.</summary>
        Public Property Title As Object

        ''' <summary>
        ''' Returns the label and number of each item, in order; an item whose value is no number
        ''' counts as 0.
        ''' </summary>
        Friend Function GetPoints() As List(Of KeyValuePair(Of Object, Double))
            Dim colPoints As New List(Of KeyValuePair(Of Object, Double))
            If Me.ItemsSource Is Nothing Then Return colPoints
            Dim objEvaluator As New BindingEvaluator()
            For Each objItem As Object In Me.ItemsSource
                Dim objIndependent As Object = objEvaluator.Evaluate(Me.IndependentValueBinding, objItem)
                Dim objDependent As Object = objEvaluator.Evaluate(Me.DependentValueBinding, objItem)
                Dim dValue As Double = 0
                If objDependent IsNot Nothing AndAlso IsNumeric(objDependent) Then dValue = Convert.ToDouble(objDependent)
                colPoints.Add(New KeyValuePair(Of Object, Double)(objIndependent, dValue))
            Next
            Return colPoints
        End Function

        ''' <summary>
        ''' Reads a Binding's value for one item by binding a private property to that item.
        ''' </summary>
        Private Class BindingEvaluator
            Inherits DependencyObject

            Private Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(BindingEvaluator))

            Public Function Evaluate(ByVal objBinding As Binding, ByVal objItem As Object) As Object
                If objBinding Is Nothing Then Return objItem
                Dim objItemBinding As New Binding With {
                    .Path = objBinding.Path,
                    .Converter = objBinding.Converter,
                    .ConverterParameter = objBinding.ConverterParameter,
                    .Mode = BindingMode.OneTime,
                    .Source = objItem}
                BindingOperations.SetBinding(Me, ValueProperty, objItemBinding)
                Dim objValue As Object = Me.GetValue(ValueProperty)
                BindingOperations.ClearBinding(Me, ValueProperty)
                Return objValue
            End Function

        End Class

    End Class

End Namespace
