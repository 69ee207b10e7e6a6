Imports System.IO
Imports System.Text
Imports System.security
Imports System.Security.Cryptography

Public Class clsAES
    '-- encrypt/decrypt string using 256-bit AES
    '-- This is for protecting strings in the database
    '-- NOT for encrypting/decrpyting entire files
    Public Function EncryptString(ByVal szValue As String, ByVal szPassword As String) As String
        ' Any exception in this block, such as a Nothing value or password, makes the function
        ' return an empty string rather than throw.
        Try
            Dim byData() As Byte = Encoding.Default.GetBytes(szValue)
            Dim byKey() As Byte = Encoding.Default.GetBytes(szPassword)

            ' This call uses the byte-key overload, which derives a 32-byte key. If that overload
            ' returns Nothing, GetString(Nothing) then throws, so the caller still gets "".
            Dim byEncoded() As Byte = CryptAESEncryptByteArray(byData, byKey)
            ' The cipher bytes are mapped back to text through the same default code page that
            ' DecryptString uses to turn them into bytes again.
            Return Encoding.Default.GetString(byEncoded)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function DecryptString(ByVal szSecureValue As String, ByVal szPassword As String) As String
        Try
            Dim byData() As Byte = Encoding.Default.GetBytes(szSecureValue)
            Dim byKey() As Byte = Encoding.Default.GetBytes(szPassword)

            ' A wrong password normally fails the padding check, so the overload returns Nothing.
            ' GetString then throws on it, and the Catch returns "".
            Dim byDecoded() As Byte = CryptAESDecryptByteArray(byData, byKey)
            Return Encoding.Default.GetString(byDecoded)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' In this overload the salt string's UTF-8 bytes go to Rfc2898DeriveBytes, which rejects salts
    ''' shorter than 8 bytes. A short salt therefore ends in the Catch and returns Nothing.
    ''' </summary>
    Public Function CryptAESEncryptByteArray(ByVal byteData() As Byte, ByVal szPassword As String, ByVal szSalt As String) As Byte()
        Try
            Dim password As DeriveBytes = New Rfc2898DeriveBytes(szPassword, System.Text.Encoding.UTF8.GetBytes(szSalt))
            Dim AESprovider As Security.Cryptography.AesManaged = New Security.Cryptography.AesManaged
            '-- set up the key here
            AESprovider.Key = password.GetBytes(16)
            ' Key and IV are consecutive 16-byte slices of one derivation stream, so the key is
            ' 128 bits. The same password and salt always rebuild the same pair, which is how the
            ' matching decrypt overload reproduces them.
            AESprovider.IV = password.GetBytes(16)

            Dim ms As IO.MemoryStream = New IO.MemoryStream
            Dim cs As CryptoStream = New Security.Cryptography.CryptoStream(ms, _
                AESprovider.CreateEncryptor, Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(byteData, 0, byteData.Length)
            ' FlushFinalBlock pads the last block (AesManaged defaults to CBC with PKCS7), so the
            ' output length rounds up to the next multiple of 16: 5 bytes become 16, and 16 bytes
            ' become 32.
            cs.FlushFinalBlock()
            cs.Close()

            ' ToArray still works after the CryptoStream has closed the MemoryStream.
            Return ms.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function CryptAESEncryptByteArray(ByVal byteData() As Byte, ByVal byKey() As Byte) As Byte()
        Try
            Dim exArray As New clsArrays

            ' GetZeroFilledByteArray(8) gives 9 zero bytes. With one iteration, the password bytes
            ' alone fix the derived values, so the byte-key decrypt overload rebuilds the same key
            ' and IV.
            Dim password As DeriveBytes = New Rfc2898DeriveBytes(byKey, exArray.GetZeroFilledByteArray(8), 1)
            Dim AESprovider As Security.Cryptography.AesManaged = New Security.Cryptography.AesManaged
            '-- set up the key here
            AESprovider.Key = password.GetBytes(32)
            ' The IV is the 16 bytes that follow the 32-byte key in the same stream, so both sides
            ' must request the key first and the IV second.
            AESprovider.IV = password.GetBytes(16)

            Dim ms As IO.MemoryStream = New IO.MemoryStream
            Dim cs As CryptoStream = New Security.Cryptography.CryptoStream(ms, _
                AESprovider.CreateEncryptor, Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(byteData, 0, byteData.Length)
            cs.FlushFinalBlock()
            cs.Close()

            Return ms.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function CryptAESDecryptByteArray(ByVal byteData() As Byte, ByVal szPassword As String, ByVal szSalt As String) As Byte()
        Try
            Dim password As DeriveBytes = New Rfc2898DeriveBytes(szPassword, System.Text.Encoding.UTF8.GetBytes(szSalt))
            Dim AESprovider As Security.Cryptography.AesManaged = New Security.Cryptography.AesManaged
            AESprovider.Key = password.GetBytes(16)
            AESprovider.IV = password.GetBytes(16)

            Dim ms As IO.MemoryStream = New IO.MemoryStream
            Dim cs As CryptoStream = New Security.Cryptography.CryptoStream(ms, _
                AESprovider.CreateDecryptor, Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(byteData, 0, byteData.Length)
            ' Writing through a decryptor and flushing strips the padding. A wrong key or
            ' truncated data makes this throw, which the Catch turns into Nothing.
            cs.FlushFinalBlock()
            cs.Close()

            Return ms.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function CryptAESDecryptByteArray(ByVal byteData() As Byte, ByVal byKey() As Byte) As Byte()
        Try
            Dim exArray As New clsArrays

            Dim password As DeriveBytes = New Rfc2898DeriveBytes(byKey, exArray.GetZeroFilledByteArray(8), 1)
            Dim AESprovider As Security.Cryptography.AesManaged = New Security.Cryptography.AesManaged
            ' Key and IV must be requested in the same order and sizes as in the byte-key encrypt
            ' overload, or the values will not match.
            AESprovider.Key = password.GetBytes(32)
            AESprovider.IV = password.GetBytes(16)

            Dim ms As IO.MemoryStream = New IO.MemoryStream
            Dim cs As CryptoStream = New Security.Cryptography.CryptoStream(ms, _
                AESprovider.CreateDecryptor, Security.Cryptography.CryptoStreamMode.Write)
            cs.Write(byteData, 0, byteData.Length)
            cs.FlushFinalBlock()
            cs.Close()

            Return ms.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
