' Implements one browser tab with an address box, back, forward, reload and starting-page buttons,
' all driving the browser held in objBB. Every navigation passes through Navigate, which raises a
' "Busy" label request, passes the address through VerifyRepairURL and hands it to objBB. When
' objBB reports Navigated, the tab relabels itself with the page's host, copies the full address
' into the box and updates the back and forward buttons. Right-clicking the starting-page button
' opens a dialog that can replace the starting page. The new page is saved to settings, announced
' through HomepageChangeRequest and then visited.
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Speech.Synthesis
Imports System.Windows.Input

Partial Public Class ctlBrowserTab

    Public Event AlterTabLabelRequest(ByVal szTitle As String)
    Public Event HomepageChangeRequest(ByVal szHomepage As String)
    Public ReadOnly Property txtWebpage As String
        Get
            Return txtURL.Text
        End Get
    End Property

    ''' <summary>
    ''' When false, Loaded does nothing and the tab stays blank until a caller invokes Navigate, as
    ''' the tab container does on first focus.
    ''' </summary>
    Private m_bAutoOpen As Boolean = False
    Public Property AutoOpen() As Boolean
        Get
            Return m_bAutoOpen
        End Get
        Set(ByVal value As Boolean)
            m_bAutoOpen = value
        End Set
    End Property

    Private Sub ctlBrowserTab_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        If Not m_bAutoOpen Then Return

        ' The address box is filled before navigating, so the box and the request agree even
        ' before the page answers.
        txtURL.Text = My.Settings.txtBrowserHomepage
        Navigate(txtURL.Text)

        txtURL.Focus()
    End Sub

    Friend Sub Navigate(ByVal szURL As String)
        ' The header reads "Busy" until wb_Navigated replaces it with the host name of the loaded
        ' page.
        RaiseEvent AlterTabLabelRequest("Busy")
        szURL = VerifyRepairURL(szURL)
        objBB.Navigate(szURL)
    End Sub

    Public ReadOnly Property RequestedURL() As String
        Get
            Return objBB.RequestedURL
        End Get
    End Property

    Public Event Navigated(ByVal szURL As String)

    Private Sub wb_Navigated(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationEventArgs) Handles objBB.Navigated

        ' Only the host goes to the header and to Navigated, so a page deep inside a site is
        ' labeled by its site name alone, while the address box below gets the full address.
        RaiseEvent AlterTabLabelRequest(e.Uri.Host.ToString)
        RaiseEvent Navigated(e.Uri.Host.ToString)

        txtURL.Text = e.Uri.ToString
        ' The button states are re-read after each completed navigation, so they follow the
        ' browser's history.
        btBack.IsEnabled = objBB.wb.CanGoBack
        btNext.IsEnabled = objBB.wb.CanGoForward
    End Sub

    Private Sub btBack_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btBack.Click
        ' Going back can throw, for instance with no history; any exception here is reported only
        ' by a beep.
        Try
            objBB.wb.GoBack()
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    Private Sub btNext_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btNext.Click
        Try
            objBB.wb.GoForward()
        Catch ex As Exception
            Beep()
        End Try
    End Sub

    Private Sub btReload_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btReload.Click
        objBB.wb.Refresh()
    End Sub

    Private Sub btStartingPage_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btStartingPage.Click
        Navigate(txtStartingPageURL)
    End Sub

    Dim objCHD As ChangeStartPageDialog
    Private Sub btStartingPage_MouseRightButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles btStartingPage.MouseRightButtonDown
        Dim objCHD As ChangeStartPageDialog
        Dim ptButton As System.Windows.Point = GetScreenPositionOfControl(btStartingPage, Me)
        objCHD = New ChangeStartPageDialog(ptButton)

        ' Tag carries the current address into the dialog and the chosen address back out; a Tag
        ' returned empty means nothing is changed.
        objCHD.Tag = txtURL.Text
        objCHD.ShowDialog()

        If objCHD.Tag <> "" Then
            txtStartingPageURL = objCHD.Tag
            ' Saving here makes the choice the homepage that other tabs and later sessions load.
            My.Settings.txtBrowserHomepage = txtStartingPageURL
            My.Settings.Save()

            RaiseEvent HomepageChangeRequest(txtStartingPageURL)

            Navigate(txtStartingPageURL)
        End If

        objCHD = Nothing
    End Sub

    ''' <summary>
    ''' Takes the saved homepage when the tab is constructed; within this class only the right-click
    ''' dialog changes it afterwards.
    ''' </summary>
    Private m_txtStartingPageURL As String = My.Settings.txtBrowserHomepage
    Property txtStartingPageURL() As String
        Get
            Return m_txtStartingPageURL
        End Get
        Set(ByVal Value As String)
            m_txtStartingPageURL = Value
        End Set
    End Property

    Private Sub txtURL_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtURL.KeyDown
        If e.Key = Key.Enter Then Navigate(txtURL.Text)
    End Sub

    Private Sub txtURL_PreviewMouseLeftButtonUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles txtURL.PreviewMouseLeftButtonUp
        ' Clicks toggle the selection: the first click selects the whole address for easy
        ' replacement, and the next clears the selection so the caret can be placed.
        If txtURL.SelectedText.Length = txtURL.Text.Length Then
            txtURL.SelectionLength = 0
        Else
            txtURL.SelectAll()
        End If
        txtURL.Focus()
    End Sub

End Class
