' Wraps an inner button, a text block and an image in one control and passes the inner click on as
' the control's own Click event. Most properties read and write those inner parts directly, so
' they keep no state of their own, and ButtonText is just another name for Text.
Option Explicit On
Option Strict On
Option Infer On
Imports RalleDor.DataModel
Imports RalleDor.UI.Converters
''' <summary>
''' Interaction Logic
''' </summary>
Partial Public Class GelButton
    Public Event Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Raising the event again with Me as sender lets handlers see the GelButton and not the inner
    ''' button, and the routed args are passed on unchanged.
    ''' </summary>
    Private Sub btMain_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btMain.Click
        RaiseEvent Click(Me, e)
    End Sub

    Public Property Text() As String
        Get
            Return txtButton.Text
        End Get
        Set(ByVal value As String)
            txtButton.Text = value
        End Set
    End Property
    Public Property ButtonText() As String
        Get
            Return Text
        End Get
        Set(ByVal value As String)
            Text = value
        End Set
    End Property
    Public Property ButtonImage() As System.Windows.Media.ImageSource
        Get
            Return imgButton.Source
        End Get
        Set(ByVal value As System.Windows.Media.ImageSource)
            imgButton.Source = value
        End Set
    End Property
    Public Property WrapText() As Boolean
        Get
            ' Only Wrap reads as True, so any other wrapping mode, such as WrapWithOverflow, reads
            ' back as False.
            Return txtButton.TextWrapping = System.Windows.TextWrapping.Wrap
        End Get
        Set(ByVal value As Boolean)
            txtButton.TextWrapping = If(value, System.Windows.TextWrapping.Wrap, System.Windows.TextWrapping.NoWrap)
        End Set
    End Property
    ''' <summary>
    ''' Moves the text down by this many pixels within the button.
    ''' </summary>
    Public Property FontOffset() As Double
        Get
            Return txtButton.Margin.Top
        End Get
        Set(ByVal value As Double)
            ' The whole margin is replaced, so left, right and bottom become zero; setting 4 gives
            ' Thickness(0, 4, 0, 0), and reading it back gives 4.
            txtButton.Margin = New System.Windows.Thickness(0, value, 0, 0)
        End Set
    End Property
    ''' <summary>
    ''' While True, mouse presses on the button go no further up to the controls that hold it.
    ''' </summary>
    Public Property StopsMouseEvents() As Boolean
    ''' <summary>
    ''' Handles both presses and releases, so setting e.Handled stops either one from bubbling to
    ''' enclosing elements.
    ''' </summary>
    Private Sub GelButton_MouseButton(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseDown, Me.MouseUp
        If StopsMouseEvents Then e.Handled = True
    End Sub
    Public Property IsDefault() As Boolean
        Get
            ' Passed to the inner button, which WPF clicks on Enter when IsDefault is True and on
            ' Escape when IsCancel is True.
            Return btMain.IsDefault
        End Get
        Set(ByVal value As Boolean)
            btMain.IsDefault = value
        End Set
    End Property
    Public Property IsCancel() As Boolean
        Get
            Return btMain.IsCancel
        End Get
        Set(ByVal value As Boolean)
            btMain.IsCancel = value
        End Set
    End Property

    Public Property Theme() As clsTheme
End Class
