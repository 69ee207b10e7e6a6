''' <summary>
''' Offers to start a professional trial. On load it points the embedded content at the welcome page
''' and navigates with the license code from the constructor and "-1" as the fourth argument. OK
''' sets Tag to "Pro" and closes, leaving the caller to act on it. Cancel shows a message on how to
''' start the trial later from the menu and closes with Tag still Nothing.
''' </summary>
Public Class TrialWelcome
    Private m_txtLicenseCode As String = ""

    Public Sub New(ByVal szLicenseCode As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

        Me.Owner = System.Windows.Application.Current.MainWindow

        m_txtLicenseCode = szLicenseCode

    End Sub

    Private Sub TrialWelcome_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Tag = Nothing

        objContent.Webpath = "http://www.product-site.example/app/trial/welcome.php"
        objContent.Navigate(Me, True, m_txtLicenseCode, "-1")

    End Sub

    Public ReadOnly Property Theme() As DataModel.clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btOk_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btOk.Click


        Me.Tag = "Pro"

        Me.Close()

    End Sub

    Private Sub btCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click

        UI.modMain.ProductMessageBox("You have chosen not to start a Professional Trial now. You can still start it anytime you like by going to Trial menu option and selecting the 'Enable Professional Trial' option.", MsgBoxStyle.OkOnly, "RalleDor")

        Me.Close()


    End Sub

End Class
