Imports System.IO
Imports System.Reflection
Imports System.security
Imports System.Security.Cryptography

Public Class clsFile

    Public Function GetUserDataPath() As String
        Dim szPath As String

        szPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
        szPath = Replace(szPath, "\" & My.Application.Info.ProductName, "")
        szPath = Replace(szPath, "\" & My.Application.Info.Version.ToString, "")

        Return szPath & "\"
    End Function

    Public Function GetUserProductDataPath() As String
        Dim szPath As String

        ' Unlike GetUserDataPath, this keeps the product and version folders and has no trailing
        ' backslash.
        szPath = My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData
        Return szPath
    End Function

    Public Function GetApplicationPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory()
    End Function

    Public Function GetMyDocumentsFolder() As String
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
    End Function

    Public Function GetMyPicturesFolder() As String
        Return System.Environment.GetFolderPath(Environment.SpecialFolder.MyPictures)
    End Function

    Public Function WriteBinaryFile(ByVal szFileName As String, ByVal byData As Byte()) As Boolean
        '-- this will create or overwrite a file
        Dim fsFile As FileStream = Nothing

        Try
            ' FileMode.Create truncates an existing file, so earlier contents are lost even if the
            ' write then fails.
            fsFile = New FileStream(szFileName, FileMode.Create, FileAccess.Write)
            Dim bFile As BinaryWriter = New BinaryWriter(fsFile)
            ' BinaryWriter writes the raw array with no length prefix, so ReadBinaryFile gets back
            ' exactly these bytes. A Nothing array throws, and the function returns False.
            bFile.Write(byData)
            If fsFile Is Nothing = False Then
                ' Closing the FileStream flushes it to disk; the writer is not closed separately.
                fsFile.Close()
            End If
            Return True
        Catch ex As Exception
            If fsFile Is Nothing = False Then
                fsFile.Close()
            End If
            Return False
        End Try
    End Function

    Public Function ReadBinaryFile(ByVal szFileName As String) As Byte()
        Dim byData As Byte()
        Dim fsFile As FileStream = Nothing

        Try
            fsFile = New FileStream(szFileName, FileMode.Open, FileAccess.Read)
            Dim bFile As New BinaryReader(fsFile)
            ' CInt limits this to files under 2 GB, since larger lengths overflow into the Catch.
            ' Missing or locked files also end there, and the function returns Nothing.
            byData = bFile.ReadBytes(CInt(fsFile.Length))
            If fsFile Is Nothing = False Then
                fsFile.Close()
            End If
            Return byData
        Catch ex As Exception
            If fsFile Is Nothing = False Then
                fsFile.Close()
            End If
            Return Nothing
        End Try
    End Function

    Public Function ReadEmbeddedFile(ByVal szFilename As String) As Byte()
        Dim a As Assembly = Assembly.GetEntryAssembly
        Dim szDelim As String = "."
        ' Resource names are prefixed with the entry assembly name, with spaces turned into
        ' underscores: "My App" and "data.bin" look up "My_App.data.bin".
        Dim szMyName As String = Replace(a.GetName.Name, " ", "_")

        ' This returns Nothing when no resource has that name, and the Else branch passes that on.
        Dim stream As Stream = a.GetManifestResourceStream(szMyName & szDelim & szFilename)

        Try
            If stream Is Nothing = False Then
                Dim byData(CInt(stream.Length) - 1) As Byte
                stream.Read(byData, 0, CInt(Fix(stream.Length)))
                stream.Close()
                Return byData
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetEmbeddedFileObject(ByVal szFilename As String) As Object
        ' A missing resource returns Nothing without calling the deserialiser.
        Dim byData As Byte() = ReadEmbeddedFile(szFilename)
        If byData Is Nothing Then
            Return Nothing
        Else
            Dim ser As New clsSerialise
            Dim objOutput As Object = ser.DeserialiseObject(byData)
            Return objOutput
        End If
    End Function

    Public Function ReadBinaryObjectFile(ByVal szFilename As String) As Object
        ' This works like GetEmbeddedFileObject, but the bytes come from disk through
        ' ReadBinaryFile, so unreadable files give Nothing.
        Dim byData As Byte() = ReadBinaryFile(szFilename)
        If byData Is Nothing Then
            Return Nothing
        Else
            Dim ser As New clsSerialise
            Dim objOutput As Object = ser.DeserialiseObject(byData)
            Return objOutput
        End If
    End Function

    Public Function WriteBinaryObjectFile(ByVal szFilename As String, ByVal obj As Object) As Boolean
        Dim byData As Byte()
        Dim ser As New clsSerialise
        byData = ser.SerialiseObject(obj)
        ' When serialising yields Nothing, the file is neither created nor touched.
        If byData Is Nothing Then
            Return False
        Else
            Return WriteBinaryFile(szFilename, byData)
        End If
    End Function

    Public Function AppendLineToFile(ByVal szFilename As String, ByVal szLine As String) As Boolean
        Try
            '-- will create the file if it does not exist
            Dim sw As StreamWriter = File.AppendText(szFilename)
            ' WriteLine adds Environment.NewLine after the text, and Close flushes it. Any I/O
            ' exception returns False.
            sw.WriteLine(szLine)
            sw.Close()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
