' Exposes the objSld control from the XAML half of this partial class as a zoom control: each
' property passes straight through to objSld, and objSld's ValueChanged is relayed outward twice,
' as a PropertyChanged notice for bindings and as this class's own ValueChanged event.
Partial Public Class Zoomer
    Implements ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private Sub NotifyPropertyChanged(info As String)
        RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' Nothing is stored here, so a read returns whatever objSld holds; WPF range controls coerce
    ''' Value into Minimum..Maximum.
    ''' </summary>
    Public Property Value As Double
        Get
            Return objSld.Value
        End Get

        Set(ByVal value As Double)
            objSld.Value = value
        End Set
    End Property

    Public Property Minimum As Double
        Get
            Return objSld.Minimum
        End Get

        Set(ByVal value As Double)
            objSld.Minimum = value
        End Set
    End Property

    Public Property Maximum As Double
        Get
            Return objSld.Maximum
        End Get

        Set(ByVal value As Double)
            objSld.Maximum = value
        End Set
    End Property

    Public Property SmallChange As Double
        Get
            Return objSld.SmallChange
        End Get

        Set(ByVal value As Double)
            objSld.SmallChange = value
        End Set
    End Property

    Public Property LargeChange As Double
        Get
            Return objSld.LargeChange
        End Get

        Set(ByVal value As Double)
            objSld.LargeChange = value
        End Set
    End Property

    Public Property TickFrequency As Double
        Get
            Return objSld.TickFrequency
        End Get

        Set(ByVal value As Double)
            objSld.TickFrequency = value
        End Set
    End Property

    Public Event ValueChanged(Value As Double)

    ''' <summary>
    ''' Setting Value in code also reaches this handler. Only "Value" is ever announced; changes to
    ''' the other properties raise no PropertyChanged.
    ''' </summary>
    Private Sub objSld_ValueChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles objSld.ValueChanged
        NotifyPropertyChanged("Value")
        RaiseEvent ValueChanged(objSld.Value)
    End Sub
End Class
