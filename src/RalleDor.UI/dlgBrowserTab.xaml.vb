' Shows a modal window around a browser tab so the user can pick a web address, leaving the result
' in txtSelectedURL for the caller. On load the browser goes to the saved homepage. In Use mode
' the Use button is offered; in any other mode it is hidden and Cancel reads Done. Use stores the
' current address and closes, Cancel closes without storing, and any other way of closing asks
' whether to keep the current page.
Imports System.ComponentModel
Imports System.Windows

Public Class dlgBrowserTab
    Sub New(ByVal Mode As eMode)
        InitializeComponent()
        m_Mode = Mode

        Me.Owner = Application.Current.MainWindow
        Me.DataContext = Me
    End Sub

    Enum eMode As Byte
        Simple
        Use
    End Enum
    Dim m_Mode As eMode

    Public txtSelectedURL As String = ""
    ''' <summary>
    ''' Both buttons set this before closing, so Closing skips its question for them.
    ''' </summary>
    Public m_bCleanClose As Boolean = False

    Private Sub dlgBrowserTab_Loaded(ByVal sender As System.Object, _
                                    ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        objBrowser.Navigate(My.Settings.txtBrowserHomepage)

        Select Case m_Mode
            Case eMode.Use

            Case Else
                ' Every mode but Use, which today means Simple, hides the Use button.
                SetVisibility(btUse, False, True)
                btCancel.Text = "Done"
        End Select
    End Sub

    Private Sub dlgBrowserTab_Closing(ByVal sender As Object, _
                                    ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If m_bCleanClose Then Return

        ' Answering No leaves txtSelectedURL unchanged; the close goes ahead in either case, since
        ' the handler never cancels it.
        If ProductMessageBox("You are closing the browser but have not used the Cancel or Use buttons below. Do you want to use this page as a weblink?", MsgBoxStyle.YesNo, "RalleDor") = MsgBoxResult.No Then Return
        txtSelectedURL = objBrowser.txtWebpage
    End Sub

    Private Sub btUse_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btUse.Click
        txtSelectedURL = objBrowser.txtWebpage
        m_bCleanClose = True
        Me.Close()
    End Sub

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        m_bCleanClose = True
        Me.Close()
    End Sub

    Public ReadOnly Property Theme() As RalleDor.DataModel.clsTheme
        Get
            Return objTheme
        End Get
    End Property

End Class
