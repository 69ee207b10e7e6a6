Imports System.Windows.Controls

''' <summary>
''' A ComboBox of the installed text to speech voices. The chosen voice is kept in the setting
''' txtTTSVoice, which clsSpeech reads before it speaks.
''' </summary>
Public Class clsAvailableVoicesCombo
    Inherits Controls.ComboBox

    Public Sub New()
        MyBase.New()

        Dim objSpeech As New clsSpeech
        ' Nothing comes back when the speech engine cannot list its voices; the list stays empty.
        Dim colVoices As Collection = objSpeech.GetInstalledVoiceNames()
        If colVoices IsNot Nothing Then
            For Each szVoice As String In colVoices
                Me.Items.Add(szVoice)
            Next
        End If

        Me.SelectedItem = My.Settings.txtTTSVoice
    End Sub

    Private Sub clsAvailableVoicesCombo_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Me.SelectionChanged
        If Me.SelectedItem Is Nothing Then Exit Sub

        My.Settings.txtTTSVoice = CStr(Me.SelectedItem)
        My.Settings.Save()
    End Sub

End Class
