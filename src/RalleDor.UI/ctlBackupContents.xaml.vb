' Lists the backups stored for one document file and carries out restore and delete for them.
' SetList stores the path and rebuilds the panel. Each tile's requests are routed to RestoreBackup
' or DeleteBackup, and both ask the user to confirm first. A restored document is handed to the
' host through BackupRestored rather than saved here, and a successful delete rebuilds the list.
Imports RalleDor.DataModel

Public Class ctlBackupContents

    ''' <summary>
    ''' Every zip call uses this path, so SetList must run before any tile can raise a request.
    ''' </summary>
    Private m_szFilePath As String = ""

    Public Sub SetList(ByVal szFilePath As String)
        m_szFilePath = szFilePath
        UpdateList()
    End Sub

    Private Sub UpdateList()
        wpBackups.Children.Clear()
        Dim lstBackups As List(Of String) = modZip.ZipGetDocumentBackupContents(m_szFilePath)
        ' The panel was cleared first, so a Nothing result leaves it empty.
        If lstBackups Is Nothing Then Exit Sub
        Dim i As Integer
        ' Walks the list backwards, so the last entry is shown first: [A, B, C] appears as C, B,
        ' A.
        For i = lstBackups.Count - 1 To 0 Step -1
            Dim objItem As New ctlBackupContentItem(lstBackups.Item(i))
            AddHandler objItem.RestoreMeRequest, AddressOf RestoreBackup
            AddHandler objItem.DeleteMeRequest, AddressOf DeleteBackup
            wpBackups.Children.Add(objItem)
        Next
    End Sub

    Public Event BackupRestored(ByVal objUDC As UDContainer)
    Private Sub RestoreBackup(ByVal szTimestamp As String)
        Dim eResponse As MsgBoxResult
        eResponse = modMain.ProductMessageBox("You are about to restore the backup from " & szTimestamp & "." & vbNewLine & _
                                      "This will not overwrite anything you already have open and will create it as a new entry in your Explorer." & vbNewLine & vbNewLine & _
                                      "Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor")
        ' Both No and Cancel abort the restore.
        If eResponse <> MsgBoxResult.Yes Then Exit Sub
        Dim objMs As IO.MemoryStream
        objMs = modZip.ZipExtractDocumentFromBackup(m_szFilePath, szTimestamp)
        If Not objMs Is Nothing Then
            Dim objUDC As New UDContainer
            If objUDC.LoadFromMemoryStream(objMs) Then
                ' For example, a restored "Novel" with timestamp T is named "(T)Novel".
                objUDC.txtName = "(" & szTimestamp & ")" & objUDC.txtName
                objUDC.objProductivity.txtBackupFile = ""   'Clear it to prevent us from auto-backing it!
                RaiseEvent BackupRestored(objUDC)
                Exit Sub
            End If
        End If
        ' Reached when no stream came back or the stream could not be loaded.
        modMain.ProductMessageBox("We are sorry but it was not possible to restore " & szTimestamp & " from your backup.", MsgBoxStyle.OkOnly, "RalleDor")
    End Sub

    Private Sub DeleteBackup(ByVal szTimestamp As String)
        Dim eResponse As MsgBoxResult
        eResponse = modMain.ProductMessageBox("You are about to permanently delete the backup from " & szTimestamp & "." & vbNewLine & vbNewLine & _
                                      "Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor")
        If eResponse <> MsgBoxResult.Yes Then Exit Sub
        If modZip.ZipDeleteDocumentFromBackup(m_szFilePath, szTimestamp) Then
            ' The whole list is rebuilt from the backup file rather than removing one tile, so the
            ' panel shows what the zip now reports.
            UpdateList()
        Else
            modMain.ProductMessageBox("It was not possible to delete " & szTimestamp & " from your backup.", MsgBoxStyle.OkOnly, "RalleDor")
        End If
    End Sub

End Class
