' A small URL-editing dialog that is positioned relative to a screen point supplied by the caller
' and exchanges its value through Tag. On load it reads the starting text from Tag. Change writes
' the normalised text back to Tag and closes. Cancel clears Tag to an empty string, so the caller
' reads Tag after the dialog closes to learn the outcome.
Imports System.Windows
Public Class ChangeStartPageDialog
    'VARIABLES
    Private m_pCaller As System.Windows.Point

    'INITIALIZE
    Public Sub New(ByVal pCaller As System.Windows.Point)
        InitializeComponent()
        m_pCaller = pCaller
        Me.Owner = System.Windows.Application.Current.MainWindow
    End Sub
    Private Sub ChangeStartPageDialog_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'position
        Me.Top = m_pCaller.Y
        ' The right edge lands 20 units to the right of the caller's point, so the dialog opens
        ' mostly to the left of it.
        Me.Left = m_pCaller.X - Me.Width + 20
        'prepare
        txtURL.Text = Me.Tag
        txtURL.Focus()
    End Sub

    'ACTIONS
    Private Sub btChange_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btChange.Click
        Me.Tag = CleanURLString(txtURL.Text)
        Me.Close()
    End Sub
    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        Me.Tag = ""
        Me.Close()
    End Sub
    Private Function CleanURLString(ByVal szURL As String) As String
        Dim default_domain As String = "http://"

        'add the http:// indicator if missing, cleaning out leading /
        If szURL.Length >= 4 Then
            If szURL.Substring(0, 4).ToLower <> "http" Then
                'clean out leading /
                Do While szURL.Substring(0, 1) = "/" And szURL.Length > 1
                    szURL = szURL.Substring(1)
                Loop
                Return default_domain & szURL
            End If
        End If
        Return szURL
    End Function
    Private Sub txtURL_GotFocus(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtURL.GotFocus
        txtURL.SelectAll()
    End Sub
End Class
