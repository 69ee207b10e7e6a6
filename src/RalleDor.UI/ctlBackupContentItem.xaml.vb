' Displays one backup entry, identified by its timestamp text. It only raises restore or delete
' requests that carry that timestamp, and whoever handles the events does the work. A left-click
' and the "Restore" menu item raise the same request, and the tile stays dimmed except while the
' pointer is over it.
Imports System.Windows.Controls

Public Class ctlBackupContentItem
    Public Sub New(ByVal szTimestamp As String)
        Me.InitializeComponent()
        m_szTimestamp = szTimestamp
        Me.ContextMenu = GetContextMenu()
        ' 0.6 is the same value MouseLeave sets, so the tile starts in its unhovered look.
        Me.Opacity = 0.6
        txtTitle.Text = szTimestamp
    End Sub

    Private m_szTimestamp As String

    Public Function GetContextMenu() As ContextMenu
        Dim newMenu As New ContextMenu
        newMenu.Items.Add(modMain.NewContextMenuItem("Restore", AddressOf RestoreMe, True, False))
        newMenu.Items.Add(New Separator)
        newMenu.Items.Add(modMain.NewContextMenuItem("Delete", AddressOf DeleteMe, True, False))
        Return newMenu
    End Function

    Public Event RestoreMeRequest(ByVal szTimestamp As String)
    Public Sub RestoreMe()
        RaiseEvent RestoreMeRequest(m_szTimestamp)
    End Sub

    Public Event DeleteMeRequest(ByVal szTimestamp As String)
    Public Sub DeleteMe()
        RaiseEvent DeleteMeRequest(m_szTimestamp)
    End Sub

    Private Sub ctlBackupContentItem_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' A plain left-click restores through the same event as the menu item, so a handler cannot
        ' tell the two apart.
        RaiseEvent RestoreMeRequest(m_szTimestamp)
    End Sub

    Private Sub ctlBackupContentItem_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        Me.Opacity = 1
    End Sub

    Private Sub ctlBackupContentItem_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        Me.Opacity = 0.6
    End Sub

End Class
