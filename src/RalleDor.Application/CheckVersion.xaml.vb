Imports System.Windows
Imports RalleDor.DataModel

''' <summary>
''' Shows the product site's version page for this version; offline it shows the bundled page.
''' </summary>
Public Class CheckVersion

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
        Me.Owner = System.Windows.Application.Current.MainWindow

    End Sub

    ''' <summary>
    ''' Navigate adds the licence, theme and version number to the address.
    ''' </summary>
    Private Sub CheckVersion_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = "Check Version (this is version " & GetVersionString() & ")"
        objContent.Webpath = "http://www.product-site.example/app/version/"
        objContent.Navigate(Me, True, objLicense.LicenseCode, objLicense.State)
    End Sub

    Public ReadOnly Property Theme() As clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btOk_Click(sender As Object, e As RoutedEventArgs) Handles btOk.Click
        Me.Close()
    End Sub

End Class
