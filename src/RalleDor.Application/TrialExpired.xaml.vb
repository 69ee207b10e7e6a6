Imports System.Windows
Imports RalleDor.DataModel
Imports RalleDor.UI

''' <summary>
''' The result goes back through Tag. Tag stays Nothing on Cancel or when the window is closed, and
''' becomes "Upgrade" only when OK is pressed, so the caller should read Tag after the dialog
''' closes.
''' </summary>
Public Class TrialExpired

    Private m_txtLicenseCode As String = ""

    Public Sub New(ByVal szLicenseCode As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Owner = System.Windows.Application.Current.MainWindow
        Me.DataContext = Me
        Me.Tag = Nothing

        m_txtLicenseCode = szLicenseCode

    End Sub

    Private Sub btOk_Loaded(sender As Object, e As RoutedEventArgs) Handles btOk.Loaded
        objContent.Webpath = "http://www.product-site.example/app/trial/expired.php"
        ' The page loads once the OK button has loaded. It passes the license code from the
        ' constructor and an empty fourth argument.
        objContent.Navigate(Me, True, m_txtLicenseCode, "")

    End Sub

    Public ReadOnly Property Theme() As clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btOk_Click(sender As Object, e As RoutedEventArgs) Handles btOk.Click

        Me.Tag = "Upgrade"

        Me.Close()

    End Sub

    Private Sub btCancel_Click(sender As Object, e As RoutedEventArgs) Handles btCancel.Click
        Me.Close()
    End Sub
End Class
