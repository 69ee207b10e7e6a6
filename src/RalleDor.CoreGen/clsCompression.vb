Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Security.Cryptography
Imports System.Windows.Forms

Public Class clsCompression

    Public Function CompressByteArray(ByVal data As Byte()) As Byte()
        Dim msIn = New MemoryStream()
        ' This writes raw Deflate data with no gzip header, despite the variable name;
        ' DecompressByteArray reads the same format.
        Dim gzip = New DeflateStream(msIn, CompressionMode.Compress)

        gzip.Write(data, 0, data.Length)
        gzip.Flush()
        ' Close writes the final compressed block. ToArray is read afterwards, which a closed
        ' MemoryStream still allows.
        gzip.Close()

        Return msIn.ToArray()
    End Function

    Public Function DecompressByteArray(ByVal data As Byte()) As Byte()
        Dim buffer = New Byte(255) {}
        Dim buflist As List(Of Byte())
        Dim TotalSize As Integer = 0
        Dim CurrentSize As Integer = 0

        buflist = New List(Of Byte())

        Dim msIn = New MemoryStream(data)
        Dim gzip = New DeflateStream(msIn, CompressionMode.Decompress)

        ' InlineAssignHelper stores the Read count in CurrentSize while the While test uses it. A
        ' count of 0 marks the end of the data.
        While (InlineAssignHelper(CurrentSize, gzip.Read(buffer, 0, 256))) > 0
            '-- if we have another entire buffer, add it
            If CurrentSize = 256 Then
                ' The full buffer is kept as it is, so a new one must be allocated before the next
                ' Read, or the stored chunk would be overwritten.
                buflist.Add(buffer)
                buffer = New Byte(255) {}
            Else
                '-- we have a partial buffer to add
                '-- size it correctly and add it
                Dim bufitem As Byte() = New Byte(CurrentSize - 1) {}
                ' Read may return fewer than 256 bytes before the end, so each short chunk is
                ' copied to its exact size. For example, 600 bytes may arrive as 256, 256 and 88.
                System.Array.Copy(buffer, 0, bufitem, 0, CurrentSize)
                buflist.Add(bufitem)
            End If
            TotalSize += CurrentSize
        End While

        '-- now combine the buflist
        Dim allbytes As Byte() = New Byte(TotalSize - 1) {}
        ' CurrentSize is reused here as the write offset into allbytes. The chunks, in order, add
        ' up to exactly TotalSize.
        CurrentSize = 0
        For Each buf As Byte() In buflist
            System.Array.Copy(buf, 0, allbytes, CurrentSize, buf.Length)
            CurrentSize += buf.Length
        Next
        Return allbytes
    End Function

    '-- helpers
    Private Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
        target = value
        Return value
    End Function
End Class
