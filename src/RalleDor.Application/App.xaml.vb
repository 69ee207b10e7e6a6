Imports RalleDor.DataModel

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Partial Public Class Application
    ''' <summary>
    ''' Builds a new AssemblyInfo over the executing assembly on every read; nothing is cached.
    ''' </summary>
    Friend ReadOnly Property Info As Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <System.Diagnostics.DebuggerHidden()> Get
            Return New Global.Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly)
        End Get
    End Property

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' Passes the full exception text, including the stack trace, to the crash handler.
        Call modCrash.HandleCrash(e.Exception.ToString)
    End Sub

    ''' <summary>
    ''' Hooks into when the app closes, and saves the settings
    ''' </summary>
    Private Sub Application_Exit(ByVal sender As Object, ByVal e As System.Windows.ExitEventArgs) Handles MyBase.Exit
        ' Settings changed during the session are written to disk when the application exits.
        My.Settings.Save()
    End Sub
End Class
