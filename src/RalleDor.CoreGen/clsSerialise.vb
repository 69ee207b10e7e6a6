''' <summary>
''' Turns objects into bytes with BinaryFormatter and back again, returning Nothing instead of
''' throwing on any failure. ObjectCopy chains the two into a deep copy through a byte round trip,
''' so the whole object graph must be serialisable, or the copy is Nothing.
''' </summary>
Public Class clsSerialise
    Public Function SerialiseObject(ByVal obj As Object) As Byte()
        Try
            Dim ms As New System.IO.MemoryStream()
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            bf.Serialize(ms, obj)
            Return ms.ToArray()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function DeserialiseObject(ByVal byteData As Byte()) As Object
        Try
            Dim ms1 As New System.IO.MemoryStream(byteData)
            Dim bf1 As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Return bf1.Deserialize(ms1)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Public Function ObjectCopy(ByVal objSource As Object) As Object
        Dim byData As Byte() = SerialiseObject(objSource)
        Return DeserialiseObject(byData)
    End Function
End Class
