' Wraps the browser control wb. Navigate passes the string to it as a Uri and records it for
' RequestedURL. The browser's Navigating and Navigated events are re-raised unchanged, so the host
' can observe or cancel navigation.
Partial Public Class ctlBrowserBare
    Private m_RequestedURL As String = ""

    'INIT
    Public Sub New()
        InitializeComponent()
    End Sub

    'MANAGED ACTIONS
    Public Sub Navigate(ByVal szURL As String)
        wb.Navigate(New Uri(szURL))
        ' Recorded only after the Uri is built, so a malformed string that makes New Uri throw
        ' leaves the previous value in place.
        m_RequestedURL = szURL
    End Sub
    Public ReadOnly Property RequestedURL() As String
        Get
            Return m_RequestedURL
        End Get
    End Property

    'EVENTS
    Public Event Navigated(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationEventArgs)
    Private Sub wb_Navigated(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationEventArgs) Handles wb.Navigated
        RaiseEvent Navigated(sender, e)
    End Sub
    Public Event Navigating(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigatingCancelEventArgs)
    Private Sub wb_Navigating(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigatingCancelEventArgs) Handles wb.Navigating
        RaiseEvent Navigating(sender, e)
    End Sub
End Class
