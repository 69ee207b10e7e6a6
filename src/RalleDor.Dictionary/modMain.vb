' Holds a shared dictionary instance and two WPF helpers: one swaps the wait and arrow cursors,
' and the other maps False to Hidden, which still reserves layout space.
Imports System.Windows.Input
Imports System.Windows

Module modMain
    Public objWordDictionary As clsWordDictionary

    Public Sub SetBusy(ByVal bBusy As Boolean)
        If bBusy Then
            Mouse.SetCursor(Cursors.Wait)
        Else
            Mouse.SetCursor(Cursors.Arrow)
        End If
    End Sub

    Public Function BoolToVisibility(ByVal b As Boolean) As Visibility
        If (b = True) Then
            Return Visibility.Visible
        Else
            Return Visibility.Hidden
        End If
    End Function

End Module
