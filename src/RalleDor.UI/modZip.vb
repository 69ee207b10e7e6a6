' Keeps document backups as named entries inside one zip archive through the DotNetZip library,
' adding timestamped snapshots, listing, deleting or extracting entries by exact name, and
' checking that the archive's folder exists. Each call opens the archive afresh and disposes of it
' before returning, so no archive handle is shared between calls.
Imports ZipLib = Ionic.Zip
Imports System.IO
Imports System.Collections.Generic

Module modZip

    Public Function ZipAddStreamToDocumentBackup(ByVal szFilePath As String, ByVal objStream As MemoryStream) As Boolean
        Dim bSuccess As Boolean
        Dim zipFile As ZipLib.ZipFile = Nothing

        Try
            zipFile = New ZipLib.ZipFile(szFilePath)
            If zipFile Is Nothing Then Return False
            ' The entry is named by the current time to the minute, so a second backup within the
            ' same minute clashes with an existing entry name; any exception makes the function
            ' return False.
            zipFile.AddEntry(Now.ToString("dd-MMM-yy HH:mm"), objStream)
            zipFile.Save()
            bSuccess = True
        Catch ex As Exception
            bSuccess = False
        Finally
            If zipFile IsNot Nothing Then zipFile.Dispose()
        End Try

        Return bSuccess
    End Function

    Public Function ZipGetDocumentBackupContents(ByVal szFilePath As String) As List(Of String)
        Dim lst As New List(Of String)
        Using zipFile As New ZipLib.ZipFile(szFilePath)

            If zipFile Is Nothing Then Return Nothing

            For Each entry In zipFile
                lst.Add(entry.FileName)
            Next

        End Using
        Return lst
    End Function

    Public Function ZipDeleteDocumentFromBackup(ByVal szFilePath As String, ByVal szDocument As String) As Boolean
        Using zipFile As New ZipLib.ZipFile(szFilePath)

            If zipFile Is Nothing Then Return False

            Dim entryToDelete As ZipLib.ZipEntry = Nothing

            For Each entry In zipFile
                ' Names must match exactly; only the first matching entry is removed, and Save
                ' then rewrites the archive.
                If entry.FileName = szDocument Then
                    entryToDelete = entry
                    Exit For
                End If
            Next

            If entryToDelete Is Nothing Then Return False

            zipFile.RemoveEntry(entryToDelete)
            zipFile.Save()

        End Using
        Return True
    End Function

    Public Function ZipExtractDocumentFromBackup(ByVal szFilePath As String, ByVal szDocument As String) As System.IO.MemoryStream
        Dim entryToExtract As ZipLib.ZipEntry = Nothing
        Dim ms As System.IO.MemoryStream

        Using zipFile As New ZipLib.ZipFile(szFilePath)

            If zipFile Is Nothing Then Return Nothing

            For Each entry In zipFile
                If entry.FileName = szDocument Then
                    entryToExtract = entry
                    Exit For
                End If
            Next

            If entryToExtract Is Nothing Then Return Nothing

            ms = New System.IO.MemoryStream
            entryToExtract.Extract(ms)
            ' Rewound so that the caller reads from the start; the memory stream stays usable
            ' after the archive is disposed of.
            ms.Position = 0

        End Using
        Return ms
    End Function

    Public Function ZipDoesZipFileFolderExist(ByVal szZipFile As String) As Boolean
        Dim iPos As Integer = InStrRev(szZipFile, "\")
        Dim szFolder As String

        ' InStrRev is one-based, so iPos - 1 is the zero-based index of the last backslash, e.g.
        ' C:\a\b.zip gives 5 and the folder C:\a.
        szFolder = szZipFile.Substring(0, iPos - 1)

        Return System.IO.Directory.Exists(szFolder)
    End Function

End Module
