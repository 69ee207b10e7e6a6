' Shows a web page in wb and falls back to an RTF document in objRTF when the site cannot be used.
' Navigate builds the URL and extracts its domain into m_szWebDomain. It appends query parameters,
' shows the busy indicator and starts a timeout timer. Whichever comes first ends the wait:
' wb_Navigated checks the loaded page's domain against m_szWebDomain, or the timer fires. A
' timeout, a domain mismatch or an error sets modMain.bOffline and switches to the RTF view.
Imports System.Windows
Partial Public Class ctlBrowserOrRTF
    Public Property Webpath As String = ""
    ''' <summary>
    ''' Timeout in seconds: the default 10 gives a 10000 ms timer in Navigate.
    ''' </summary>
    Public Property WebWait As Byte = 10
    Private m_szWebDomain As String = ""
    Private WithEvents m_objTimeout As System.Timers.Timer

    'INITIALIZE
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Property RTFResource As String
        Get
            Return objRTF.ResourceFile
        End Get
        Set(ByVal value As String)
            ' A resource name the RTF control rejects becomes empty, and Loaded later replaces an
            ' empty name with NoWeb.rtf.
            Try
                objRTF.ResourceFile = value
            Catch ex As Exception
                objRTF.ResourceFile = ""
            End Try
        End Set
    End Property
    Private Sub ctlBrowserOrRTF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If objRTF.ResourceFile = "" Then
            objRTF.ResourceFile = "NoWeb.rtf"
        End If
    End Sub

    'ACTIONS
    Public Sub SwitchToRTF()
        BusyIndicator.SetBusy(False)
        modMain.SetVisibility(wb, False, False)
        objRTF.SetContent()
        modMain.SetVisibility(objRTF, True, False)
    End Sub

    'EVENTS
    Private Sub m_objTimeout_Elapsed() Handles m_objTimeout.Elapsed
        ' Disabled first so the timer does not fire again while the fallback is pending.
        m_objTimeout.Enabled = False
        ' System.Timers.Timer raises Elapsed off the UI thread, so the handler re-queues itself on
        ' the dispatcher and does the switch on that second pass.
        If Me.Dispatcher.Thread.ManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId Then
            BusyIndicator.SetBusy(False)
            modMain.bOffline = True
            SwitchToRTF()
        Else
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New m_objTimeout_ElapsedDelegate(AddressOf m_objTimeout_Elapsed))
        End If
    End Sub
    Public Event Navigated(ByVal szURL As String)
    Private Sub wb_Navigated(ByVal sender As Object, ByVal e As System.Windows.Navigation.NavigationEventArgs) Handles wb.Navigated
        ' Stops the timeout so a page that did arrive is not replaced by the RTF fallback.
        m_objTimeout.Enabled = False
        BusyIndicator.SetBusy(False)
        Try
            ' A mismatched domain and any failure reading the document's domain both end in the
            ' Catch and are treated as offline.
            If LCase(wb.Document.Domain.ToString) <> LCase(m_szWebDomain) Then Throw New Exception("Bad Domain")
            RaiseEvent Navigated(e.Uri.ToString)
        Catch ex As Exception
            modMain.bOffline = True
            SwitchToRTF()
        End Try
    End Sub

    'DEFER NAVIGATION
    Public Sub Navigate(ByVal objParentWindow As Window, Optional ByVal bAbsPath As Boolean = False, Optional ByVal szLicenseCode As String = "", Optional ByVal szLicenseState As String = "")
        'build the full pathname, if not absolute
        Dim szWebpath As String = Webpath
        ' Relative paths are appended to modMain.txtWebsite. With bAbsPath set, Webpath is used as
        ' it stands.
        If Not bAbsPath Then szWebpath = modMain.txtWebsite & Webpath

        'get the domain
        m_szWebDomain = modMain.GetWebDomainFromURL(szWebpath)
        ' Without a domain there is nothing to verify the page against, so the RTF view is shown
        ' without starting a timer.
        If m_szWebDomain = "" Then
            SwitchToRTF()
            Exit Sub
        End If

        'must we change the license code?
        If szLicenseCode <> "" Then modMain.txtLicenseCode = szLicenseCode

        'build the license info from shared settings
        szWebpath &= "?lc=" & modMain.txtLicenseCode & "&s=" & szLicenseState & "&t=" & modMain.objTheme.idChoice & "&v=" & modMain.GetVersionNumber()

        'fire the navigator
        BusyIndicator.SetBusy(True)
        ' A new timer each call. The WithEvents field attaches the Elapsed handler to whichever
        ' timer it currently holds.
        m_objTimeout = New System.Timers.Timer(WebWait * 1000)
        m_objTimeout.Enabled = True
        wb.Navigate(New Uri(szWebpath))
    End Sub

    'FORCENAVIGATE
    Public Sub ForceNavigate(ByVal szURL As String, ByVal szLicenseCode As String, Optional ByVal szLicenseState As String = "")
        ' Unlike Navigate, this starts no timer or busy indicator and leaves m_szWebDomain
        ' unchanged. wb_Navigated therefore compares against the domain from the last Navigate
        ' call.
        szURL &= "?lc=" & modMain.txtLicenseCode & "&s=" & szLicenseState & "&t=" & modMain.objTheme.idChoice & "&v=" & modMain.GetVersionNumber()
        wb.Navigate(New Uri(szURL))
    End Sub
    ''' <summary>
    ''' Matches the parameterless Elapsed handler so it can be passed to Dispatcher.BeginInvoke.
    ''' </summary>
    Private Delegate Sub m_objTimeout_ElapsedDelegate()
End Class
