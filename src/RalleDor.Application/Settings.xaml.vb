' A settings window that binds to itself and acts on the recent-documents list its caller passes
' in. Its buttons clear closed entries from that list, switch all first-time tips off or on, or
' close the window. The tip buttons also call SetResetTips on the main window's objExplorer,
' passing True after switching tips off and False after switching them on.
Imports System.Windows
Imports System.Windows.Controls

Imports RalleDor.DataModel

Partial Public Class Settings

    Private m_objRDS As clsRecentDocuments

    Public Sub New(ByVal objRDS As clsRecentDocuments)
        InitializeComponent()
        m_objRDS = objRDS
        ' Bindings then resolve against this instance, so Theme is reachable from markup.
        Me.DataContext = Me
        Me.Owner = System.Windows.Application.Current.MainWindow
    End Sub

    Public ReadOnly Property Theme() As DataModel.clsTheme
        Get
            Return objTheme
        End Get
    End Property

    Private Sub btReset_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btResetRecentHistory.Click

        ' Any answer other than Yes returns before the list is touched.
        If ProductMessageBox("This will remove documents, that are not currently open, from your Recent Document list. Are you sure?", MsgBoxStyle.YesNo, "RalleDor") <> MsgBoxResult.Yes Then Return
        m_objRDS.RemoveAllClosed()

    End Sub

    Private Sub btNewUserTipsOff_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btNewUserTipsOff.Click

        objTips.SetAllOff()
        Try
            ' If this cast or anything after it throws, the exception is swallowed and no message
            ' appears, though SetAllOff has already run.
            Dim f As MainWindow = System.Windows.Application.Current.MainWindow
            f.objExplorer.SetResetTips(True)
            ProductMessageBox("Your first time tips are now all now inactive", MsgBoxStyle.OkOnly, "RalleDor")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btNewUserTipsOn_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btNewUserTipsOn.Click

        objTips.SetAllOn()
        Try
            Dim f As MainWindow = System.Windows.Application.Current.MainWindow
            f.objExplorer.SetResetTips(False)
            ProductMessageBox("Your first time tips are now all active again", MsgBoxStyle.OkOnly, "RalleDor")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btClose_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btClose.Click

        Me.Close()

    End Sub


End Class
