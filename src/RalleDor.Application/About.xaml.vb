Imports System.Windows
Imports RalleDor.DataModel

''' <summary>
''' Shows the product's name and copyright from the assembly information and its version.
''' </summary>
Public Class About

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me
        Me.Owner = System.Windows.Application.Current.MainWindow

    End Sub

    Private Sub About_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Title = "About " & My.Application.Info.ProductName
        txtProduct.Text = My.Application.Info.ProductName
        txtVersion.Text = "Version " & GetVersionString()
        txtCopyright.Text = My.Application.Info.Copyright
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
