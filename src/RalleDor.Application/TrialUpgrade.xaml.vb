Imports RalleDor.DataModel
Imports RalleDor.UI

Public Class TrialUpgrade

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.DataContext = Me
        Me.Owner = System.Windows.Application.Current.MainWindow
        Me.Tag = Nothing

    End Sub

    Private Sub Window_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        objContent.Webpath = "http://www.product-site.example/app/upgrade/"
        objContent.Navigate(Me, True, modMain.objLicense.LicenseCode, modMain.objLicense.State)

    End Sub

    Public ReadOnly Property Theme() As clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btOk.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each navigation of the embedded page is checked by parsing its query string into name=value
    ''' pairs: "ac" is an action, "uc" an unlock code and "c" a code. A URL with no "?" is ignored,
    ''' pairs without "=" are skipped, and if a name repeats, the last value wins.
    ''' </summary>
    Private Sub objContent_Navigated(ByVal szURL As String) Handles objContent.Navigated
        Dim vURL As String() = Nothing
        Dim vCommands As String() = Nothing

        vURL = Split(szURL, "?")

        If vURL.Length > 1 Then
            vCommands = Split(vURL(1), "&")

            Dim szCommand As String = ""
            Dim szCode As String
            Dim szUnlockCode As String = ""
            szCode = ""
            Dim vSubCommand As String()

            For Each sz As String In vCommands
                vSubCommand = Split(sz, "=")
                If vSubCommand.Length > 1 Then
                    If vSubCommand(0) = "ac" Then szCommand = vSubCommand(1)
                    If vSubCommand(0) = "uc" Then szUnlockCode = vSubCommand(1)
                    If vSubCommand(0) = "c" Then szCode = vSubCommand(1)

                End If
            Next

            ' The "pwt" action opens the purchase page through Process.Start, apart from any
            ' unlock handling below.
            If szCommand = "pwt" Then
                System.Diagnostics.Process.Start("http://www.product-site.example/pro/buy.php")
            End If

            ' An unlock is tried only when both the unlock code and the code are non-empty.
            If szUnlockCode <> "" And szCode <> "" Then
                ' On success, the page is forced to the completion view with the updated license
                ' code and state. The shared restricted flag is cleared and Tag is set to
                ' "Unlocked" for the caller. On failure, only the failure page and the Finish
                ' label are shown, and Tag stays Nothing.
                If modMain.objLicense.Unlock(szUnlockCode, szCode) Then
                    objContent.ForceNavigate("http://www.product-site.example/app/upgrade/completeok.php", modMain.objLicense.LicenseCode, modMain.objLicense.State)
                    UI.modMain.bRestricted = False
                    btOk.Text = "Finish"
                    btCancel.Visibility = System.Windows.Visibility.Hidden
                    Me.Tag = "Unlocked"
                Else
                    objContent.ForceNavigate("http://www.product-site.example/app/upgrade/completefailed.php", modMain.objLicense.LicenseCode, modMain.objLicense.State)
                    btOk.Text = "Finish"
                    btCancel.Visibility = System.Windows.Visibility.Hidden
                End If

                ' This runs after either outcome, with Cancel hidden, so the button relabelled
                ' Finish is the remaining way out.
                UI.modMain.SetVisibility(btOk, True, False)
            End If

        End If

    End Sub

End Class
