' Shows at most one busy dialog at a time and sets the wait cursor for the whole application while
' it is up. A new request closes any open dialog first, and hiding clears both the dialog and the
' cursor override, while SetBusy changes only the cursor.
Option Explicit On
Option Strict On
Option Infer On
Imports System.Windows
Imports System.Windows.Input

Public Module BusyIndicator
    Private m_objDlg As dlgBusyIndicator
    Public Sub ShowBusyIndicator(ByVal bVisible As Boolean, Optional ByVal szInfo As String = "", Optional ByVal objOwner As Object = Nothing)
        If bVisible Then
            If m_objDlg IsNot Nothing Then
                m_objDlg.Close()
                m_objDlg = Nothing
            End If
            If objOwner IsNot Nothing Then
                m_objDlg = New dlgBusyIndicator(szInfo, objOwner)
            Else
                m_objDlg = New dlgBusyIndicator(szInfo)
            End If
            m_objDlg.Show()
            Mouse.OverrideCursor = Cursors.Wait
        Else
            ' Hiding when no dialog is open returns here, so a wait cursor set by SetBusy stays in
            ' place.
            If m_objDlg Is Nothing Then Exit Sub
            m_objDlg.Close()
            m_objDlg = Nothing
            Mouse.OverrideCursor = Nothing
        End If
    End Sub

    Public Sub SetBusy(ByVal bBusy As Boolean)
        If bBusy Then
            Mouse.OverrideCursor = Cursors.Wait
        Else
            Mouse.OverrideCursor = Nothing
        End If
    End Sub

End Module
