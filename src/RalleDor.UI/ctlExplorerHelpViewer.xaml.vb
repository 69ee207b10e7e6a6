' Hosts a help view that is navigated only the first time the control gets focus. Its hide button
' is passed on as HideRequest for the container to act on.
Imports System.Windows
Imports RalleDor.DataModel
Public Class ctlExplorerHelpViewer

    Private bInitialized As Boolean = False

    Private Sub ctlExplorerBrowser_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.GotFocus

        ' The flag keeps later focus changes from navigating again.
        If bInitialized = True Then

            Exit Sub

        End If

        objHelp.Focus()
        objHelp.Navigate(Application.Current.MainWindow, False, "", "")
        bInitialized = True


    End Sub

    Public Event HideRequest()

    Private Sub btHide_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btHide.Click
        RaiseEvent HideRequest()
    End Sub

End Class
