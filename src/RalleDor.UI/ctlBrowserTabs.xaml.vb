''' <summary>
''' Hosts five browser tabs, objBT1 to objBT5, each shown in the tab item tab1 to tab5, and loads
''' each tab's homepage lazily. Initialize and each tab's GotFocus handler call TestForInitialOpen.
''' It navigates to the saved homepage only while that tab's RequestedURL is still empty, so a tab
''' loads once, on first view, and keeps its page after that. Each tab's AlterTabLabelRequest writes
''' that tab's header, which reads "Busy" while loading and then the page's host. A homepage change
''' from any tab, wired up in Loaded, is saved to settings and passed on through
''' StartingPageChangeRequest.
''' </summary>
Public Class ctlBrowserTabs

    Private Sub ctlBrowserTabs_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        AddHandler objBT1.HomepageChangeRequest, AddressOf objBT_StartingPageChangeRequest
        AddHandler objBT2.HomepageChangeRequest, AddressOf objBT_StartingPageChangeRequest
        AddHandler objBT3.HomepageChangeRequest, AddressOf objBT_StartingPageChangeRequest
        AddHandler objBT4.HomepageChangeRequest, AddressOf objBT_StartingPageChangeRequest
        AddHandler objBT5.HomepageChangeRequest, AddressOf objBT_StartingPageChangeRequest
    End Sub

    Sub Initialize()
        TestForInitialOpen(objBT1)
    End Sub

    Private Sub tab1_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles tab1.GotFocus
        TestForInitialOpen(objBT1)
    End Sub

    Private Sub tab2_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles tab2.GotFocus
        TestForInitialOpen(objBT2)
    End Sub

    Private Sub tab3_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles tab3.GotFocus
        TestForInitialOpen(objBT3)
    End Sub

    Private Sub tab4_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles tab4.GotFocus
        TestForInitialOpen(objBT4)
    End Sub

    Private Sub tab5_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles tab5.GotFocus
        TestForInitialOpen(objBT5)
    End Sub

    Private Sub TestForInitialOpen(ByVal objBT As ctlBrowserTab)
        If objBT.RequestedURL = "" Then objBT.Navigate(My.Settings.txtBrowserHomepage)
    End Sub

    Private Sub objBT1_Navigated(ByVal szTitle As String) Handles objBT1.AlterTabLabelRequest
        tab1.Header = szTitle
    End Sub

    Private Sub objBT2_Navigated(ByVal szTitle As String) Handles objBT2.AlterTabLabelRequest
        tab2.Header = szTitle
    End Sub

    Private Sub objBT3_Navigated(ByVal szTitle As String) Handles objBT3.AlterTabLabelRequest
        tab3.Header = szTitle
    End Sub

    Private Sub objBT4_Navigated(ByVal szTitle As String) Handles objBT4.AlterTabLabelRequest
        tab4.Header = szTitle
    End Sub

    Private Sub objBT5_Navigated(ByVal szTitle As String) Handles objBT5.AlterTabLabelRequest
        tab5.Header = szTitle
    End Sub

    Public Event StartingPageChangeRequest(ByVal szHomepage As String)
    Private Sub objBT_StartingPageChangeRequest(ByVal szHomepage As String)
        My.Settings.txtBrowserHomepage = szHomepage
        My.Settings.Save()
        RaiseEvent StartingPageChangeRequest(szHomepage)
    End Sub

End Class
