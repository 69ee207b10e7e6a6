Imports RalleDor.DataModel
Imports System.Threading
Imports System.Timers

''' <summary>
''' Window to show that the application has crashed
''' </summary>
Partial Class AppCrash
    Private m_bRestored As Boolean
    Const CRASHPAGE As String = "http://crashreports.example/app/appcrash.php"
    Const PRODUCTNUMBER As String = "1"

    ''' <summary>
    ''' A window alerting the user to the crash
    ''' </summary>
    ''' <param name="bRestored">Specifying whether or not documents were successfully
    ''' reopened</param>
    Public Sub New(ByVal bRestored As Boolean)

        InitializeComponent()

        Me.DataContext = Me
        ' Setting the main window as owner lets CenterOwner place the dialog over it.
        Me.Owner = Application.Current.MainWindow
        m_bRestored = bRestored

        ' The stored error holds the exception and its stack trace; its first line names the error.
        tb1.Text = "RalleDor stopped unexpectedly the last time it ran."
        tb2.Text = Split(My.Settings.txtCrashError, vbCrLf)(0)
        tb2.ToolTip = My.Settings.txtCrashError
        If m_bRestored Then
            tb3.Text = "The document you were working on has been restored from the copy saved at the crash. The version it replaced is kept beside it as a "".PreCrash.few"" file."
        Else
            tb3.Text = "No document was restored; your documents are as they were last saved."
        End If
        tb4.Text = "Do you want to send this error report to help fix the problem?"
        tb5.Text = "Press Done to continue."
    End Sub

    WithEvents m_objTimer As Timers.Timer

    Private m_iNavigates As Integer = 2
    Private Sub btDone_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btDone.Click
        If rbNo.IsChecked Then Me.Close() : Exit Sub
        Try
            Dim szURL As String = CRASHPAGE & "?lc=" & objLicense.LicenseCode & "&s=" & CInt(objLicense.State) & "&t=" & objTheme.idChoice & "&v=" & GetVersionNumber()

            ' "&" and "?" in the error text would break the query string, so they are swapped for
            ' "~amp;" and "~qum;". The result is then URL-encoded.
            Dim szError As String = Replace(My.Settings.txtCrashError, "&", "~amp;")
            szError = Replace(szError, "?", "~qum;")
            szError = Uri.EscapeDataString(szError)

            szURL &= "&e=" & szError

            wb.Navigate(szURL)

            m_objTimer = New Timers.Timer
            ' If no Navigated event arrives within 10000 ms (10 seconds), the timer closes the
            ' window.
            m_objTimer.Interval = 10000
            m_objTimer.Start()
        Catch ex As Exception
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Closes as soon as the report page finishes loading.
    ''' </summary>
    Private Sub wb_Navigated(sender As Object, e As System.Windows.Navigation.NavigationEventArgs) Handles wb.Navigated
        Try
            If m_objTimer IsNot Nothing Then
                m_objTimer.Stop()
                m_objTimer.Dispose()
            End If
            Me.Close()
        Catch ex As Exception

        End Try

    End Sub
    Private Delegate Sub m_objTimer_CompletedDelegate()

    Private Sub m_objTimer_Completed() Handles m_objTimer.Elapsed
        Try
            ' Timers.Timer raises Elapsed on a thread-pool thread. Closing the window must happen
            ' on the dispatcher thread, so the call is queued there.
            If Me.Dispatcher.Thread.ManagedThreadId <> Thread.CurrentThread.ManagedThreadId Then _
            Me.Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Normal, New m_objTimer_CompletedDelegate(AddressOf m_objTimer_Completed)) : Exit Sub

            m_objTimer.Stop()
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

End Class
