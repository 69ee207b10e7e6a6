' Find-and-replace panel that collects a search term, an optional replacement and two combo-box
' options, then raises FindRequest or FindReplaceRequest so its host can do the searching; it
' searches nothing itself. The action combo switches between a find-only grid and a replace grid.
' The two find boxes mirror each other, so the term carries over when the mode changes. On every
' request, cbWhere index 1 maps to all sections and cbOptions index 1 maps to case-sensitive.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input

Public Class ctlFindReplace

    ''' <summary>
    ''' bBackward is True only from the Find Last button; the other flags come from the combo
    ''' indexes.
    ''' </summary>
    Event FindRequest(szFind As String, bBackward As Boolean, bAllSections As Boolean, bCaseSensitive As Boolean)
    Event FindReplaceRequest(szFind As String, szReplace As String, bReplaceAll As Boolean, bAllSections As Boolean, bCaseSensitive As Boolean)

#Region "Set Selected Text"

    ''' <summary>
    ''' Assigning txtFind also copies the word into txtFindR through the mirroring handler below.
    ''' </summary>
    Public Sub SetFind(szWord As String)

        txtFind.Text = szWord
    End Sub


#End Region


#Region "Custom Controls Event Handlers"





    ''' <summary>
    ''' These two handlers copy text each way, keeping both find boxes equal whichever one the user
    ''' types in.
    ''' </summary>
    Private Sub txtFind_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFind.TextChanged

        txtFindR.Text = txtFind.Text
    End Sub

    Private Sub txtFindR1_TextChanged(sender As Object, e As TextChangedEventArgs) Handles txtFindR.TextChanged

        txtFind.Text = txtFindR.Text
    End Sub

    Private Sub cbAction_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbAction.SelectionChanged

        ' Skips the update while either grid reference is Nothing.
        If grdFindReplace Is Nothing Or grdFindOnly Is Nothing Then Exit Sub

        ' Index 0 shows only the find grid; any higher index shows the replace grid instead.
        SetVisibility(grdFindReplace, cbAction.SelectedIndex > 0, False)
        SetVisibility(grdFindOnly, cbAction.SelectedIndex = 0, False)

    End Sub

    Private Sub txtFind_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFind.KeyDown

        If e.Key = Key.Enter Then

            ' Enter behaves like Find Next; that handler does not use the Nothing arguments.
            btFindNext_Click(Nothing, Nothing)

        End If

    End Sub


    Private Sub btFindNext_Click(sender As Object, e As RoutedEventArgs) Handles btFindNext.Click

        ' An empty term raises nothing, so the host never receives a blank search.
        If txtFind.Text.Length <= 0 Then Exit Sub

        RaiseEvent FindRequest(txtFind.Text, False, cbWhere.SelectedIndex = 1, cbOptions.SelectedIndex = 1)

    End Sub

    Private Sub btFindLast_Click(sender As Object, e As RoutedEventArgs) Handles btFindLast.Click

        If txtFind.Text.Length <= 0 Then Exit Sub

        RaiseEvent FindRequest(txtFind.Text, True, cbWhere.SelectedIndex = 1, cbOptions.SelectedIndex = 1)

    End Sub

    Private Sub btReplaceAll_Click(sender As Object, e As RoutedEventArgs) Handles btReplaceAll.Click

        ' Replace actions read txtFindR, the replace grid's copy of the term; bReplaceAll is what
        ' separates this button from single Replace.
        If txtFindR.Text.Length <= 0 Then Exit Sub

        RaiseEvent FindReplaceRequest(txtFindR.Text, txtReplace.Text, True, cbWhere.SelectedIndex = 1, cbOptions.SelectedIndex = 1)

    End Sub

    Private Sub btReplace_Click(sender As Object, e As RoutedEventArgs) Handles btReplace.Click

        If txtFindR.Text.Length <= 0 Then Exit Sub

        RaiseEvent FindReplaceRequest(txtFindR.Text, txtReplace.Text, False, cbWhere.SelectedIndex = 1, cbOptions.SelectedIndex = 1)

    End Sub

    Private Sub btFindNextR_Click(sender As Object, e As RoutedEventArgs) Handles btFindNextR.Click

        btFindNext_Click(Nothing, Nothing)
    End Sub

#End Region

End Class
