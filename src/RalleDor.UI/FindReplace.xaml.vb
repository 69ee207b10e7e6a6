' Shows a find-and-replace window that does no searching itself: each button raises an event
' carrying the search text, the index of the chosen search scope and the match-case flag, and
' whatever code handles the event does the work. The find box and the find box on the replace side
' are copied into each other on every key release, so both sides always search for the same text.
' Closing only hides the window, so the same instance can be shown again.
Imports System.ComponentModel


Public Class FindReplace

    Public Event FindNextRequest(ByVal szFind As String, ByVal idWhere As Integer, ByVal bMatchCase As Boolean)

    Private Sub btFind_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btFind.Click
        ' SelectedIndex is -1 when no scope is selected, so handlers receive -1 in that case.
        RaiseEvent FindNextRequest(txtFind.Text, cbSearch.SelectedIndex, ckMatchCase.IsChecked)
    End Sub

    Private Sub btFindR_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btFindR.Click
        ' Searching from the replace side uses that side's own find box, which already holds the
        ' same text as the find side.
        RaiseEvent FindNextRequest(txtFindR.Text, cbSearch.SelectedIndex, ckMatchCase.IsChecked)
    End Sub

    Public Event FindLastRequest(ByVal szFind As String, ByVal idWhere As Integer, ByVal bMatchCase As Boolean)

    Private Sub btLast_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btLast.Click
        RaiseEvent FindLastRequest(txtFind.Text, cbSearch.SelectedIndex, ckMatchCase.IsChecked)
    End Sub

    Public Event FindReplaceRequest(ByVal szFind As String, ByVal szReplace As String, ByVal idWhere As Integer, ByVal bMatchCase As Boolean)

    Private Sub btReplace_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btReplace.Click
        RaiseEvent FindReplaceRequest(txtFindR.Text, txtReplace.Text, cbSearch.SelectedIndex, ckMatchCase.IsChecked)
    End Sub

    Public Event FindReplaceAllRequest(ByVal szFind As String, ByVal szReplace As String, ByVal idWhere As Integer, ByVal bMatchCase As Boolean)

    Private Sub btReplaceAll_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btReplaceAll.Click
        RaiseEvent FindReplaceAllRequest(txtFindR.Text, txtReplace.Text, cbSearch.SelectedIndex, ckMatchCase.IsChecked)
    End Sub

    Private Sub txtFind_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtFind.KeyUp

        ' KeyUp fires after the key has changed Text, so the copy is already up to date.
        txtFindR.Text = txtFind.Text

    End Sub

    Private Sub txtFindR_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtFindR.KeyUp

        txtFind.Text = txtFindR.Text

    End Sub

    Private Sub btDone_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btDone.Click

        Me.Hide()

    End Sub

    Private Sub FindReplace_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        ' A WPF window that has really closed cannot be shown again, so the close is cancelled and
        ' the window is only hidden.
        e.Cancel = True

        Me.Hide()

    End Sub

    Private Sub Window_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        txtFind.Focus()

    End Sub

End Class
