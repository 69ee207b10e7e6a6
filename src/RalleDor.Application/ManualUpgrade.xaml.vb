Imports System.Windows
Imports RalleDor.DataModel

''' <summary>
''' Unlocks the program with a code the user types. Tag is "Unlocked" once a code was accepted.
''' </summary>
Public Class ManualUpgrade

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
        Me.Owner = System.Windows.Application.Current.MainWindow
        Me.Tag = Nothing

    End Sub

    ''' <summary>
    ''' The unlock code is issued for this licence code.
    ''' </summary>
    Private Sub ManualUpgrade_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        txtLicenseCode.Text = objLicense.LicenseCode
    End Sub

    Public ReadOnly Property Theme() As clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btUnlock_Click(sender As Object, e As RoutedEventArgs) Handles btUnlock.Click
        If objLicense.Unlock(Trim(txtUnlockCode.Text)) Then
            txtResult.Text = "Thank you. RalleDor Professional is now unlocked."
            btUnlock.Visibility = Visibility.Hidden
            btCancel.Text = "Finish"
            Me.Tag = "Unlocked"
        Else
            txtResult.Text = "This unlock code does not belong to your licence code. Please check it and try again."
        End If
    End Sub

    Private Sub btCancel_Click(sender As Object, e As RoutedEventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

End Class
