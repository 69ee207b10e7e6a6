Option Explicit On
Option Strict On
Option Infer On
Imports RalleDor.DataModel
Imports RalleDor.UI.Converters
''' <summary>
''' Interaction Logic
''' </summary>
Partial Public Class GelButton
    ''' <summary>
    ''' The event is re-raised with the GelButton as sender, so handlers see this control rather
    ''' than the inner Button.
    ''' </summary>
    Public Event Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub btMain_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btMain.Click
        RaiseEvent Click(Me, e)
    End Sub

    Public Property Text() As String
        Get
            ' Content is expected to hold a string, as set through Text.
            Return CStr(btMain.Content)
        End Get
        Set(ByVal value As String)
            btMain.Content = value
        End Set
    End Property
    ''' <summary>
    ''' IsDefault and IsCancel pass straight to the inner Button, so Enter or Escape in the
    ''' window clicks it.
    ''' </summary>
    Public Property IsDefault() As Boolean
        Get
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

    ''' <summary>
    ''' This is an auto-property; nothing in this class reads it.
    ''' </summary>
    Public Property Theme() As clsTheme
End Class
