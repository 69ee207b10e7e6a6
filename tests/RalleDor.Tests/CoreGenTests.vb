Imports System.IO
Imports RalleDor.CoreGen
Imports Xunit

''' <summary>
''' Checks the CoreGen helpers by round trips: compressing and expanding bytes, AES encryption with
''' one key and a wrong one, copying an object by serialisation, and writing then reading binary and
''' object files, plus how clsOS reads processor width from environment variables. Each test makes
''' its own helper objects, and the two tests that touch disk or process settings undo their changes
''' in Finally blocks.
''' </summary>
Public Class CoreGenTests

    ''' <summary>
    ''' Marked Serializable so that ObjectCopy and WriteBinaryObjectFile can handle it;
    ''' NotSerialisable lacks the mark to check the Nothing result.
    ''' </summary>
    <Serializable>
    Public Class Sample
        Public szName As String
        Public iCount As Integer
    End Class

    Public Class NotSerialisable
    End Class

    <Fact>
    Public Sub CompressionRoundTripRestoresBytes()
        Dim objCompression As New clsCompression
        ' A thousand repeated "a" plus "tail" gives 1004 very repetitive bytes, so the packed form
        ' is expected to come out shorter.
        Dim byData As Byte() = System.Text.Encoding.UTF8.GetBytes(New String("a"c, 1000) & "tail")
        Dim byPacked As Byte() = objCompression.CompressByteArray(byData)
        Assert.True(byPacked.Length < byData.Length)
        Assert.Equal(byData, objCompression.DecompressByteArray(byPacked))
    End Sub

    <Fact>
    Public Sub AesByteArrayRoundTripNeedsTheSameKey()
        Dim objAES As New clsAES
        Dim byData As Byte() = System.Text.Encoding.UTF8.GetBytes("The quick brown fox")
        Dim byKey As Byte() = System.Text.Encoding.UTF8.GetBytes("secret")

        Dim bySecure As Byte() = objAES.CryptAESEncryptByteArray(byData, byKey)
        Assert.NotEqual(byData, bySecure)
        Assert.Equal(byData, objAES.CryptAESDecryptByteArray(bySecure, byKey))
        ' A wrong key fails the padding check, which the class turns into Nothing.
        Dim byWrong As Byte() = objAES.CryptAESDecryptByteArray(bySecure, System.Text.Encoding.UTF8.GetBytes("other"))
        ' Either outcome is accepted for a wrong key: Nothing, or bytes that differ from the
        ' plaintext.
        Assert.True(byWrong Is Nothing OrElse Not byWrong.SequenceEqual(byData))
    End Sub

    <Fact>
    Public Sub SerialisationRoundTripCopiesTheObject()
        Dim objSer As New clsSerialise
        Dim objCopy As Sample = CType(objSer.ObjectCopy(New Sample With {.szName = "Ann", .iCount = 3}), Sample)
        Assert.Equal("Ann", objCopy.szName)
        Assert.Equal(3, objCopy.iCount)
        ' A type that is not serialisable yields Nothing rather than an exception.
        Assert.Null(objSer.SerialiseObject(New NotSerialisable))
    End Sub

    <Fact>
    Public Sub BinaryAndObjectFilesRoundTrip()
        Dim objFile As New clsFile
        ' A folder named by a new Guid keeps runs apart; the Finally deletes it and its files even
        ' when an assertion fails.
        Dim szFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Directory.CreateDirectory(szFolder)
        Try
            Dim szBinary As String = Path.Combine(szFolder, "data.bin")
            Assert.True(objFile.WriteBinaryFile(szBinary, New Byte() {1, 2, 3}))
            Assert.Equal(New Byte() {1, 2, 3}, objFile.ReadBinaryFile(szBinary))

            Dim szObject As String = Path.Combine(szFolder, "data.obj")
            Assert.True(objFile.WriteBinaryObjectFile(szObject, New Sample With {.szName = "Bo", .iCount = 7}))
            Assert.Equal("Bo", CType(objFile.ReadBinaryObjectFile(szObject), Sample).szName)

            ' A missing file reads as Nothing.
            Assert.Null(objFile.ReadBinaryFile(Path.Combine(szFolder, "missing.bin")))
            Assert.Null(objFile.ReadBinaryObjectFile(Path.Combine(szFolder, "missing.obj")))
        Finally
            Directory.Delete(szFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub PlatformPrecisionOfA32BitProcessOnA64BitSystemIs64()
        Dim aszNames As String() = {"PROCESSOR_ARCHITECTURE", "PROCESSOR_ARCHITEW6432"}
        ' Both values are saved first so the Finally can restore them; a saved Nothing removes a
        ' variable that was unset before.
        Dim aszSaved As String() = aszNames.Select(Function(sz) Environment.GetEnvironmentVariable(sz)).ToArray
        Try
            ' This pair, x86 with PROCESSOR_ARCHITEW6432 set to AMD64, is what a 32-bit process
            ' sees on 64-bit Windows.
            Environment.SetEnvironmentVariable("PROCESSOR_ARCHITECTURE", "x86")
            Environment.SetEnvironmentVariable("PROCESSOR_ARCHITEW6432", "AMD64")
            Assert.Equal(64, New clsOS().PlatformPrecision)
        Finally
            For i As Integer = 0 To aszNames.Length - 1
                Environment.SetEnvironmentVariable(aszNames(i), aszSaved(i))
            Next
        End Try
    End Sub

End Class
