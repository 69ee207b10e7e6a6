''' <summary>
''' Hosts objBrowserView, initialising it only when the control first receives focus, and forwards
''' hide-button clicks as HideRequest.
''' </summary>
Public Class ctlExplorerBrowser
    'bInitialized
    '  If the control has been initialized
    Private bInitialized As Boolean = False

    'SUBS
    Private Sub ctlExplorerBrowser_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.GotFocus
        ' The flag makes Initialize run once, and later focus events return immediately.
        If bInitialized = True Then Exit Sub
        objBrowserView.Focus()
        objBrowserView.Initialize()
        bInitialized = True
    End Sub

    'Events
    Public Event HideRequest()
    Private Sub btHide_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btHide.Click
        RaiseEvent HideRequest()
    End Sub
End Class
