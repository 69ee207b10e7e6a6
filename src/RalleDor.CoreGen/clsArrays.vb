Imports System.security
Imports System.Security.Cryptography

<Serializable()> _
Public Class clsArrays
    ''' <summary>
    ''' If ar1 is Nothing, ar2 itself is returned, not a copy. Otherwise ar2 must not be Nothing,
    ''' because its Length is read.
    ''' </summary>
    Public Function ArrayAppendByteArrays(ByVal ar1() As Byte, ByVal ar2() As Byte) As Byte()
        '-- append ar2 to ar1
        If ar1 Is Nothing Then
            Return ar2
        End If

        ' VB array bounds are upper indexes, so lengths 3 and 2 give a bound of 4, which is 5
        ' bytes.
        Dim arOut(ar1.Length + ar2.Length - 1) As Byte
        System.Array.Copy(ar1, arOut, ar1.Length)
        System.Array.Copy(ar2, 0, arOut, ar1.Length, ar2.Length)
        Return arOut
    End Function

    Public Function ArrayGetSubArray(ByVal byteBase() As Byte, ByVal iStart As Integer, Optional ByVal iLength As Integer = 0) As Byte()
        ' An iLength of 0 means "to the end", and a longer length is clipped. For a 10-byte array
        ' and iStart 4, both 0 and 20 give 6 bytes.
        If iLength = 0 Then
            iLength = byteBase.Length - iStart
        End If
        If iLength > byteBase.Length - iStart Then
            iLength = byteBase.Length - iStart
        End If

        Dim byteData(iLength - 1) As Byte
        System.Array.Copy(byteBase, iStart, byteData, 0, iLength)
        Return byteData
    End Function

    Public Function GetZeroFilledByteArray(ByVal iArraySize As String) As Byte()
        ' The result has iArraySize + 1 bytes, since the bound is an upper index; "8" gives 9.
        Dim byArray(CInt(iArraySize)) As Byte
        Return byArray
    End Function

    Public Function isZeroFilledArray(ByVal by() As Byte) As Boolean
        '-- returns true if at least one byte is non-zero
        If by Is Nothing Then
            Return True
        End If
        Dim i As Integer
        For i = 0 To by.Count - 1
            If by(i) <> 0 Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
