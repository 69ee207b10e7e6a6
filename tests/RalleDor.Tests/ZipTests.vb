Imports System.IO
Imports System.Threading
Imports RalleDor.UI
Imports Xunit

''' <summary>
''' The backup zip helpers of the UI (modZip) on a temporary zip file: a document stream is added
''' under its backup time, listed, extracted and deleted.
''' </summary>
Public Class ZipTests

    Private Shared Function TempZip() As String
        ' Only the path is made here; the zip file itself first appears on the first add.
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".zip")
    End Function

    Private Shared Function DocumentStream(szText As String) As MemoryStream
        ' The stream starts at position 0, so the whole text is stored.
        Return New MemoryStream(System.Text.Encoding.UTF8.GetBytes(szText))
    End Function

    ''' <summary>
    ''' The entry is named by the minute, so a test that adds twice must not straddle a minute.
    ''' </summary>
    Private Shared Sub WaitClearOfMinuteEnd()
        ' At second 58 this sleeps (61 - 58) * 1000 = 3000 ms, which lands just past the start of
        ' the next minute.
        If Now.Second >= 57 Then Thread.Sleep((61 - Now.Second) * 1000)
    End Sub

    <Fact>
    Public Sub BackupIsAddedListedExtractedAndDeleted()
        Dim szZip As String = TempZip()
        Try
            ' Entries are named by the add time as "dd-MMM-yy HH:mm". Taking the time before and
            ' after the add covers an add that crosses a minute boundary.
            Dim szBefore As String = Now.ToString("dd-MMM-yy HH:mm")
            Assert.True(modZip.ZipAddStreamToDocumentBackup(szZip, DocumentStream("<Document>draft one</Document>")))
            Dim szAfter As String = Now.ToString("dd-MMM-yy HH:mm")
            Assert.True(File.Exists(szZip))

            Dim lstEntries As List(Of String) = modZip.ZipGetDocumentBackupContents(szZip)
            Assert.Equal(1, lstEntries.Count)
            Assert.Contains(lstEntries(0), {szBefore, szAfter})

            Dim objMs As MemoryStream = modZip.ZipExtractDocumentFromBackup(szZip, lstEntries(0))
            ' The extracted stream comes back rewound, so it can be read without seeking.
            Assert.Equal(0, objMs.Position)
            Assert.Equal("<Document>draft one</Document>", New StreamReader(objMs).ReadToEnd())

            ' Removing the only entry leaves a zip whose listing is empty rather than failing.
            Assert.True(modZip.ZipDeleteDocumentFromBackup(szZip, lstEntries(0)))
            Assert.Empty(modZip.ZipGetDocumentBackupContents(szZip))
        Finally
            File.Delete(szZip)
        End Try
    End Sub

    <Fact>
    Public Sub SecondBackupInTheSameMinuteFailsAndKeepsTheFirst()
        Dim szZip As String = TempZip()
        Try
            ' Both adds must fall in the same minute so the second one produces the same entry
            ' name.
            WaitClearOfMinuteEnd()
            Assert.True(modZip.ZipAddStreamToDocumentBackup(szZip, DocumentStream("first")))
            ' An add whose entry name already exists returns False, and the first content is kept.
            Assert.False(modZip.ZipAddStreamToDocumentBackup(szZip, DocumentStream("second")))

            Dim lstEntries As List(Of String) = modZip.ZipGetDocumentBackupContents(szZip)
            Assert.Equal(1, lstEntries.Count)
            Assert.Equal("first", New StreamReader(modZip.ZipExtractDocumentFromBackup(szZip, lstEntries(0))).ReadToEnd())
        Finally
            File.Delete(szZip)
        End Try
    End Sub

    <Fact>
    Public Sub UnknownBackupIsNeitherExtractedNorDeleted()
        Dim szZip As String = TempZip()
        Try
            Assert.True(modZip.ZipAddStreamToDocumentBackup(szZip, DocumentStream("kept")))
            ' The write time is recorded to show that the failed extract and delete leave the zip
            ' file untouched.
            Dim dtWritten As DateTime = File.GetLastWriteTimeUtc(szZip)

            ' This name has the entry format but matches no entry, so the extract returns Nothing.
            Assert.Null(modZip.ZipExtractDocumentFromBackup(szZip, "01-Jan-00 00:00"))
            Assert.False(modZip.ZipDeleteDocumentFromBackup(szZip, "01-Jan-00 00:00"))

            Assert.Equal(dtWritten, File.GetLastWriteTimeUtc(szZip))
            Assert.Equal(1, modZip.ZipGetDocumentBackupContents(szZip).Count)
        Finally
            File.Delete(szZip)
        End Try
    End Sub

End Class
