' Wraps the inner button btMain: Text, IsDefault and IsCancel read and write it directly, and its
' Click is re-raised as this control's Click with the GelButton itself as sender.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Public Class GelButton

    Public Event Click(ByVal sender As Object, e As Windows.RoutedEventArgs)

    Public Property Text As String
        Get
            Return CStr(btMain.Content)
        End Get
        Set(value As String)
            btMain.Content = value
        End Set
    End Property

    Public Property IsDefault As Boolean
        Get
            Return btMain.IsDefault
        End Get
        Set(value As Boolean)
            btMain.IsDefault = value
        End Set
    End Property

    Public Property IsCancel As Boolean
        Get
            Return btMain.IsCancel
        End Get
        Set(value As Boolean)
            btMain.IsCancel = value
        End Set
    End Property

    Private Sub btMain_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btMain.Click
        ' Passing Me rather than the inner sender lets handlers identify the GelButton rather than
        ' btMain.
        RaiseEvent Click(Me, e)
    End Sub

    Public Property Theme As clsTheme

End Class
