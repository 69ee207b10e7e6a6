' Busy dialog window that takes its message and its owner at construction and shows the message
' once the window has loaded. Both constructors swallow any exception raised after
' InitializeComponent.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows
Imports RalleDor.DataModel

''' <summary>
''' Interaction Logic
''' </summary>
Public Class dlgBusyIndicator
    Private m_txtInfo As String

    Sub New(ByVal txtInfo As String)
        InitializeComponent()
        Try
            Owner = Application.Current.MainWindow
            m_txtInfo = txtInfo
            Me.DataContext = Me
        Catch ex As Exception

        End Try
    End Sub
    Sub New(ByVal txtInfo As String, ByVal objOwner As Object)
        InitializeComponent()
        Try
            ' If objOwner is not a Window, this cast throws, so m_txtInfo and DataContext are
            ' never set and the dialog shows no message.
            Owner = CType(objOwner, Window)
            m_txtInfo = txtInfo
            Me.DataContext = Me
        Catch ex As Exception

        End Try
    End Sub


    Private Sub dlgBusyIndicator_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The text is copied only on Loaded, so changing m_txtInfo after this point does not
        ' update the display.
        txtInfo.Text = m_txtInfo
    End Sub

    Public ReadOnly Property Theme() As clsTheme
        Get
            Return objTheme
        End Get
    End Property
End Class
