' A WPF dialog that shows a tip title and body and closes from its OK button. On closing it leaves
' the "not again" checkbox state in Tag for the caller to read afterwards.
Option Strict On
Imports System.ComponentModel
Public Class NewUserTip
    Sub New(ByVal szTitle As String, ByVal szBody As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.DataContext = Me
        txtTitle.Text = szTitle
        txtBody.Text = szBody
    End Sub


    Private Sub NewUserTip_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Me.Tag = Nothing
        ' IsChecked is a nullable Boolean, so Tag holds a boxed True, False or Nothing.
        Me.Tag = ckNotAgain.IsChecked
    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btOK.Click
        Me.Close()
    End Sub

    Public ReadOnly Property Theme() As DataModel.clsTheme
        Get
            ' Because DataContext is Me, bindings reach the shared modMain theme through this
            ' property.
            Return modMain.objTheme
        End Get
    End Property
End Class
