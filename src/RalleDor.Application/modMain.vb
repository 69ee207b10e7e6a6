' Holds the program's global objects, recovers the open document after a crash, and manages the
' trial and unlock license. HandleCrash stores the error text and the path of a crash-saved copy
' in settings, and TestPostCrash reads them back on the next start, swapping a larger .bak copy in
' over the document and showing the crash dialog. clsLicense assigns itself to objLicense when
' constructed. It loads its record from settings or from a hidden fallback file, advances the
' trial day count, and writes the encrypted record back to both places after each change.
Imports RalleDor.DataModel
Imports RalleDor.CoreGen
Imports RalleDor.UI
Imports System.Reflection
Imports System.IO
Imports System.Text
Imports System.Xaml
Imports System.Windows.Markup
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Media.Animation


''' <summary>
''' The program's own state. The theme, the restriction flag, the tips and the shared helpers are
''' the UI's (RalleDor.UI.modMain), which the explorer and its views read as well.
''' </summary>
Module modMain
    Public objLicense As clsLicense
    Public objUDocHandler As UDHandler
    Public objRecentDocuments As clsRecentDocuments
    ''' <summary>
    ''' The document of the item selected in the explorer, or Nothing.
    ''' </summary>
    Public objSelectedUDoc As UDContainer
    ''' <summary>
    ''' The guide document shipped beside the exe.
    ''' </summary>
    Public szQuickStartGuide As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Quick Start Guide.few")
End Module

Module modCrash
    ''' <summary>
    ''' Saves the error text first, so it is reported even if saving the document fails. Any
    ''' exception, including one raised when no document is selected, is swallowed so that the crash
    ''' handler cannot throw again.
    ''' </summary>
    Public Sub HandleCrash(ByVal szError As String)
        Try
            My.Settings.txtCrashError = szError
            My.Settings.Save()

            ' The guide ships beside the exe, so it is never crash-saved over.
            If objSelectedUDoc.FilePath = szQuickStartGuide Then Exit Sub
            objSelectedUDoc.CollectAllData()

            ' An unsaved document gets a path in My Documents built from its name, so "Notes"
            ' becomes Documents\Notes.few.
            If objSelectedUDoc.FilePath = "" Then objSelectedUDoc.FilePath = Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments) + "\" + objSelectedUDoc.txtName + ".few"

            ' The path is recorded only when CrashSave reports success, so the next start looks
            ' for a backup only when one was written.
            If objUDocHandler.CrashSave(objSelectedUDoc) Then
                My.Settings.txtCrashFile = objSelectedUDoc.FilePath
                My.Settings.Save()
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when nothing was recorded. Otherwise it tries to restore the file, shows AppCrash
    ''' only when an error text was stored, and clears that text. It returns the crashed path only
    ''' if the backup actually replaced the file.
    ''' </summary>
    Public Function TestPostCrash() As String
        If My.Settings.txtCrashFile = "" And My.Settings.txtCrashError = "" Then Return ""

        Dim bCrashFileHandled As Boolean
        Dim szCrashedFile As String = My.Settings.txtCrashFile

        bCrashFileHandled = False
        If My.Settings.txtCrashFile <> "" Then bCrashFileHandled = HandleCrashFile()
        If bCrashFileHandled = False Then szCrashedFile = ""

        If My.Settings.txtCrashError <> "" Then
            Dim objDialog As New AppCrash(bCrashFileHandled)
            objDialog.ShowDialog()

            My.Settings.txtCrashError = ""
            My.Settings.Save()
        End If

        Return szCrashedFile

    End Function

    ''' <summary>
    ''' Restores the document from its .bak copy and returns True only when the copy was swapped in.
    ''' Any failure returns False.
    ''' </summary>
    Private Function HandleCrashFile() As Boolean
        Try
            Dim szCrashFile As String = My.Settings.txtCrashFile
            If szCrashFile = "" Then Return False

            ' The setting is cleared before any file work, so a restore that fails is not retried
            ' on every later start.
            My.Settings.txtCrashFile = ""
            My.Settings.Save()

            If IO.File.Exists(szCrashFile + ".bak") = False Then Return False

            Dim iCrashedFileSize As Integer = 0
            If IO.File.Exists(szCrashFile) Then iCrashedFileSize = GetFileSize(szCrashFile)
            Dim iBackupFileSize As Integer = GetFileSize(szCrashFile + ".bak")
            ' The backup must be strictly larger than the current file, and a missing file counts
            ' as 0. A 12 KB .bak against a 0 KB file is restored, but equal sizes are not.
            If iBackupFileSize <= iCrashedFileSize Then Return False

            Dim objLoader As New UDContainer
            objLoader.FilePath = szCrashFile + ".bak"
            ' The backup must load as a document, so an unreadable backup never replaces the file.
            If objLoader.LoadFromFile() = False Then Return False

            ' Replace changes every ".few" in the path, so C:\Docs\a.few becomes
            ' C:\Docs\a.PreCrash.few. An older pre-crash copy is deleted first because File.Copy
            ' does not overwrite.
            Dim szPreCrashFilePath As String = Replace(szCrashFile, ".few", ".PreCrash.few")
            If IO.File.Exists(szPreCrashFilePath) Then
                IO.File.Delete(szPreCrashFilePath)
            End If
            ' The current file is kept as the pre-crash copy before the backup takes its place.
            If IO.File.Exists(szCrashFile) Then
                IO.File.Copy(szCrashFile, szPreCrashFilePath)
                IO.File.Delete(szCrashFile)
            End If

            IO.File.Copy(szCrashFile + ".bak", szCrashFile)
            IO.File.Delete(szCrashFile + ".bak")

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' FileInfo.Length is a Long and is narrowed to Integer here. A file too large for Integer
    ''' raises an overflow, which the caller's Catch turns into False.
    ''' </summary>
    Private Function GetFileSize(ByVal szFile As String) As Integer
        Dim objFileInfo As New FileInfo(szFile)
        Return objFileInfo.Length
    End Function
End Module
Public Class clsLicense
    Private Class clsHDSerial
        ''' <summary>
        ''' Runs "vol" and returns the trimmed text after "Number is", matched case-insensitively.
        ''' It returns "" when the phrase is absent, sits at index 0, or is followed by fewer than
        ''' two characters.
        ''' </summary>
        Public Shared Function GetSerial() As String
            Dim szDiskSerialNumber As String
            szDiskSerialNumber = ExecuteCommandSync("vol")

            Dim iIndex As Integer = szDiskSerialNumber.IndexOf("Number is", StringComparison.InvariantCultureIgnoreCase)
            If iIndex > 0 Then
                Dim szSerialNumber As String = szDiskSerialNumber.Substring(iIndex + "Number is".Length).Trim()
                If szSerialNumber.Length > 1 Then Return szSerialNumber
            End If
            Return ""
        End Function

        ''' <summary>
        ''' Runs the command through cmd /c with no window and reads all of standard output before
        ''' returning. It returns Nothing if the process cannot be started.
        ''' </summary>
        Public Shared Function ExecuteCommandSync(ByVal command) As String
            Try
                Dim procStartInfo As New ProcessStartInfo("cmd", "/c " & Convert.ToString(command))
                procStartInfo.RedirectStandardOutput = True
                procStartInfo.UseShellExecute = False
                procStartInfo.CreateNoWindow = True

                Dim proc As New Process()
                proc.StartInfo = procStartInfo
                proc.Start()

                Dim result As String = proc.StandardOutput.ReadToEnd()

                Return result
            Catch objException As Exception
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' The values are stored as integers in field 0 of the license record, so reordering them
    ''' changes the meaning of saved licenses. Restricted is true for ProTrialStandard and Standard
    ''' only.
    ''' </summary>
    Enum eState
        ProTrialStandard
        ProTrialActive
        Standard
        Unlocked
    End Enum

    ''' <summary>
    ''' Set in the constructor to 2000-01-01 and used as the "never unlocked" value of m_dtUnlocked.
    ''' </summary>
    Private m_dtNull As Date
    Private m_txtComputerUID As String
    Private m_txtGUID As String
    Private m_State As eState = eState.ProTrialStandard
    Private m_bRestricted As Boolean
    ''' <summary>
    ''' Persisted, so the expiry dialog in Touch is shown only once over all runs.
    ''' </summary>
    Private m_bExpired As Boolean = False
    Private m_dtInstalled As Date
    Private m_dtLastTrial As Date
    Private m_dtUnlocked As Date
    Private Const NUM_TRIAL_DAYS As Integer = 10
    Private m_iTrialDaysUsed As Integer
    Public txtPurchaseEmail As String = ""

    ''' <summary>
    ''' Filled once in CreateLicense with four 32-character GUIDs, 128 characters in all, and then
    ''' carried unchanged through every read and write of the record.
    ''' </summary>
    Private txtDigestPadding As String = ""

    ''' <summary>
    ''' Counts constructions that found an existing record. A newly created license starts at 1.
    ''' </summary>
    Private m_iRunUps As Integer = 0

    Public ReadOnly Property LicenseCode() As String
        Get
            ' Combines the volume serial and the 16-character GUID part around a fixed separator.
            ' This value is the base of the unlock digest, so changing either part invalidates
            ' issued codes.
            Return m_txtComputerUID & "-GKL8-" & m_txtGUID
        End Get
    End Property

    Public Property State() As eState
        Get
            Return m_State
        End Get
        Set(ByVal value As eState)
            m_State = value
        End Set
    End Property

    Public ReadOnly Property Restricted() As Boolean
        Get
            Return m_State <> eState.ProTrialActive And m_State <> eState.Unlocked
        End Get
    End Property

    Public ReadOnly Property InstallDate() As Date
        Get
            Return m_dtInstalled
        End Get
    End Property

    Public ReadOnly Property LastTrialDate() As Date
        Get
            Return m_dtLastTrial
        End Get
    End Property

    Public ReadOnly Property UnlockedDate() As Date
        Get
            Return m_dtUnlocked
        End Get
    End Property

    Public ReadOnly Property TrialDaysUsed() As Integer
        Get
            Return m_iTrialDaysUsed
        End Get
    End Property

    Public ReadOnly Property TrialDaysLeft() As Integer
        Get
            ' Clamped at zero, so 12 days used out of 10 gives 0 days left.
            Return Math.Max(NUM_TRIAL_DAYS - m_iTrialDaysUsed, 0)
        End Get
    End Property

    Public ReadOnly Property TrialExpired() As Boolean
        Get
            Return TrialDaysLeft <= 0
        End Get
    End Property

    Public ReadOnly Property TrialDaysTotal() As Integer
        Get
            Return NUM_TRIAL_DAYS
        End Get
    End Property

    Public ReadOnly Property Unlocked()
        Get
            Return m_dtUnlocked <> m_dtNull
        End Get
    End Property

    Public ReadOnly Property RunUps() As Integer
        Get
            Return m_iRunUps
        End Get
    End Property

    ''' <summary>
    ''' Sets the global objLicense before anything else. It then loads the record from settings, or
    ''' from the fallback file when settings hold none, or creates a new license when neither works.
    ''' </summary>
    Public Sub New()
        objLicense = Me


        ' The sentinel must be set before CreateLicense or ReadInflateLicense uses it.
        m_dtNull = CDate("#2000-01-01#")

        Dim szLicense As String = My.Settings.txtLicense
        If My.Settings.txtLicense = "" Then


            Try
                ' Takes the path up to the first "EvnoTix" and appends the file name directly,
                ' with no separator.
                Dim szUserAppDataFolder() As String = Split(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "EvnoTix")
                Dim szAltLicenseFilePath As String = szUserAppDataFolder(0) + "_fwwin32bk-3DEF-8688.cfg"

                ' This covers an empty settings record while the fallback file survives. Touch
                ' then writes the record back into settings.
                If File.Exists(szAltLicenseFilePath) Then


                    ReadInflateLicense(File.ReadAllText(szAltLicenseFilePath))
                    m_iRunUps += 1
                    Touch()
                    Exit Sub
                End If

            Catch ex As Exception
            End Try

            ' Reached when no fallback file exists or reading it threw, so a new license starts as
            ' run 1.
            m_iRunUps = 1
            CreateLicense()
        Else


            ReadInflateLicense(My.Settings.txtLicense)
            m_iRunUps += 1


            Touch()

        End If
    End Sub
    ''' <summary>
    ''' Counts at most one trial day per calendar date on which it runs. If the last trial was
    ''' yesterday with 3 used, the count becomes 4 and the last date becomes today, and a second
    ''' call the same day changes nothing. On expiry the state drops to Standard, and the record is
    ''' always written at the end.
    ''' </summary>
    Public Sub Touch(Optional ByVal bStatusDialogs As Boolean = True)
        If m_State = eState.ProTrialActive Then

            If Me.TrialExpired = False And m_dtLastTrial <> Date.Today Then
                m_iTrialDaysUsed += 1
                m_dtLastTrial = Date.Today
            End If

            ' The same call that uses the tenth day also expires the trial, so 9 used becomes 10
            ' and the state becomes Standard.
            If Me.TrialExpired = True Then


                m_State = eState.Standard

                If m_bExpired = False Then
                    Dim objDialog As New TrialExpired(Me.LicenseCode)
                    objDialog.ShowDialog()

                    m_bExpired = True

                    ' A Tag set by TrialExpired means the user asked to upgrade, which opens
                    ' TrialUpgrade.
                    If objDialog.Tag Is Nothing = False Then
                        Dim objDialog2 As New TrialUpgrade
                        objDialog2.ShowDialog()
                    End If
                End If

            ElseIf bStatusDialogs Then
                ' Without expiry, status dialogs show the remaining days unless the caller passes
                ' False.
                Me.ShowProgressDialog()
            End If
        End If

        Me.DeflateWriteLicense()

    End Sub

    ''' <summary>
    ''' A non-Nothing Tag means the user chose to upgrade. The license is written before the upgrade
    ''' dialog opens.
    ''' </summary>
    Private Sub ShowProgressDialog()

        Dim objDialog As New TrialProgress(Me.TrialDaysLeft, Me.NUM_TRIAL_DAYS, True)
        objDialog.ShowDialog()

        If objDialog.Tag Is Nothing = False Then
            Me.DeflateWriteLicense()

            Dim objDialog2 As New TrialUpgrade
            objDialog2.ShowDialog()
        End If

    End Sub
    ''' <summary>
    ''' Builds a new identity from the volume serial and 16 uppercase hex characters of a GUID. The
    ''' trial starts at 0 days with today as the last trial date, so the first Touch on a later day
    ''' counts day 1.
    ''' </summary>
    Private Sub CreateLicense()

        m_txtComputerUID = clsHDSerial.GetSerial()
        m_txtGUID = UCase(Guid.NewGuid().ToString("N").Substring(0, 16))
        m_dtInstalled = Date.Today
        m_dtLastTrial = Date.Today
        m_iTrialDaysUsed = 0
        m_dtUnlocked = m_dtNull

        For Index As Integer = 1 To 4
            txtDigestPadding &= Guid.NewGuid().ToString("N")
        Next

        ' The trial becomes active only if the welcome dialog sets its Tag. Otherwise the license
        ' stays ProTrialStandard, which is restricted.
        m_State = eState.ProTrialStandard
        Dim objTrialWelcomeDialog As New TrialWelcome(Me.LicenseCode)
        objTrialWelcomeDialog.ShowDialog()

        If objTrialWelcomeDialog.Tag Is Nothing = False Then
            m_State = eState.ProTrialActive

            Dim objDialog As New TrialProgress(Me.TrialDaysLeft, Me.NUM_TRIAL_DAYS, False)
            objDialog.ShowDialog()
        End If

        DeflateWriteLicense()

    End Sub
    ''' <summary>
    ''' The expected code is the lowercase hex of a SHA-256 digest over the UTF-8 bytes of
    ''' LicenseCode, a fixed text and szCarrier, which makes 64 characters. The comparison is exact
    ''' and case-sensitive. On a match it records the unlock time, persists the record and clears
    ''' the shared restriction flag.
    ''' </summary>
    Public Function Unlock(ByVal szUnlockCode As String, ByVal szCarrier As String) As Boolean

        Dim objMD5 As New Security.Cryptography.SHA256Managed
        Dim szDigestString As String = Me.LicenseCode & "UNLOCK_SECRET_PLACEHOLDER" & szCarrier

        Dim szDigestString_ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(szDigestString)
        Dim szUnlockKey_ByteArray() As Byte = objMD5.ComputeHash(szDigestString_ByteArray)

        Dim szUnlockKey As String = ""
        For Each ByteCode As Byte In szUnlockKey_ByteArray
            szUnlockKey += ByteCode.ToString("x2")
        Next

        If szUnlockCode = szUnlockKey Then


            m_dtUnlocked = Now()
            Me.State = eState.Unlocked
            Me.DeflateWriteLicense()
            bRestricted = False
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' This is the same check without a carrier, so a code built with a carrier does not match
    ''' here.
    ''' </summary>
    Public Function Unlock(ByVal szUnlockCode As String) As Boolean

        Dim objMD5 As New Security.Cryptography.SHA256Managed
        Dim szDigestString As String = Me.LicenseCode & "UNLOCK_SECRET_PLACEHOLDER"

        Dim szDigestString_ByteArray() As Byte = System.Text.Encoding.UTF8.GetBytes(szDigestString)
        Dim szUnlockKey_ByteArray() As Byte = objMD5.ComputeHash(szDigestString_ByteArray)

        Dim szUnlockKey As String = ""
        For Each ByteCode As Byte In szUnlockKey_ByteArray
            szUnlockKey += ByteCode.ToString("x2")
        Next

        If szUnlockCode = szUnlockKey Then


            m_dtUnlocked = Now()
            Me.State = eState.Unlocked
            Me.DeflateWriteLicense()
            bRestricted = False
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Decrypts the record and splits it on "~¬~" in the field order DeflateWriteLicense writes.
    ''' Field 10, the run count, is optional, so records without it still load.
    ''' </summary>
    Private Sub ReadInflateLicense(ByVal szLicense As String)
        Dim szDecryptedFileStream As String = Me.DecryptString(szLicense, "LICENSE_PASSWORD_PLACEHOLDER")
        Dim aryLicense() As String = Split(szDecryptedFileStream, "~¬~")

        ' Failed decryption returns "", and splitting that gives one element, so the record is
        ' ignored here and the fields keep their defaults.
        If aryLicense.Count < 10 Then Exit Sub
        m_State = CInt(aryLicense(0))
        m_txtComputerUID = aryLicense(1)
        m_txtGUID = aryLicense(2)
        m_dtInstalled = aryLicense(3)
        m_dtLastTrial = aryLicense(4)
        m_iTrialDaysUsed = CInt(aryLicense(5))
        m_bExpired = aryLicense(6)
        txtPurchaseEmail = aryLicense(7)
        m_dtUnlocked = aryLicense(8)
        txtDigestPadding = aryLicense(9)

        If aryLicense.Length >= 11 Then m_iRunUps = aryLicense(10)
    End Sub
    ''' <summary>
    ''' Builds the 11-field record, encrypts it into settings and mirrors the same text into the
    ''' fallback file. A failure writing the file is ignored, but the settings copy has already been
    ''' saved.
    ''' </summary>
    Private Sub DeflateWriteLicense()

        Dim szLicense As String = _
            CInt(m_State).ToString & "~¬~" & _
            m_txtComputerUID & "~¬~" & _
            m_txtGUID & "~¬~" & _
            m_dtInstalled.ToString & "~¬~" & _
            m_dtLastTrial.ToString & "~¬~" & _
            m_iTrialDaysUsed & "~¬~" & _
            m_bExpired & "~¬~" & _
            txtPurchaseEmail & "~¬~" & _
            m_dtUnlocked.ToString & "~¬~" & _
            txtDigestPadding & "~¬~" & _
            m_iRunUps.ToString

        My.Settings.txtLicense = EncryptString(szLicense, "LICENSE_PASSWORD_PLACEHOLDER")
        My.Settings.Save()

        Try
            Dim szUserAppDataFolder() As String = Split(My.Computer.FileSystem.SpecialDirectories.CurrentUserApplicationData, "EvnoTix")
            Dim szAltLicenseFilePath As String = szUserAppDataFolder(0) + "_fwwin32bk-3DEF-8688.cfg"

            ' The attributes are reset first because WriteAllText cannot overwrite the read-only
            ' file written on an earlier save.
            If File.Exists(szAltLicenseFilePath) Then File.SetAttributes(szAltLicenseFilePath, FileAttributes.Normal)
            File.WriteAllText(szAltLicenseFilePath, My.Settings.txtLicense)
            ' The write time is set into the past, and the file is then made hidden and read-only
            ' again.
            File.SetLastWriteTime(szAltLicenseFilePath, DateAdd(DateInterval.Day, -47, Now))
            File.SetAttributes(szAltLicenseFilePath, FileAttributes.ReadOnly Or FileAttributes.Hidden)

        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Converts the text with Encoding.Default, encrypts it with the byte-key overload, and
    ''' converts the result back the same way. Any failure returns "".
    ''' </summary>
    Private Function EncryptString(ByVal szValue As String, ByVal szPassword As String) As String
        Try
            Dim byEncryptedData() As Byte = CryptAESEncryptByteArray(System.Text.Encoding.Default.GetBytes(szValue), System.Text.Encoding.Default.GetBytes(szPassword))
            Return System.Text.Encoding.Default.GetString(byEncryptedData)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The inverse of EncryptString using the byte-key decrypt overload. It returns "" on any
    ''' failure, including a wrong password, which ReadInflateLicense treats as no record.
    ''' </summary>
    Private Function DecryptString(ByVal szSecureValue As String, ByVal szPassword As String) As String
        Try
            Dim byEncryptedData() As Byte = CryptAESDecryptByteArray(System.Text.Encoding.Default.GetBytes(szSecureValue), System.Text.Encoding.Default.GetBytes(szPassword))
            Return System.Text.Encoding.Default.GetString(byEncryptedData)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Derives the key and IV from the password and the UTF-8 salt with the default iteration
    ''' count. It takes a 16-byte AES-128 key and then the next 16 bytes as the IV, so both sides
    ''' must read them in this order.
    ''' </summary>
    Private Function CryptAESEncryptByteArray(ByVal byteData() As Byte, ByVal szPassword As String, ByVal szSalt As String) As Byte()
        Try
            Dim objDeriveBytes As New System.Security.Cryptography.Rfc2898DeriveBytes(szPassword, System.Text.Encoding.UTF8.GetBytes(szSalt))
            Dim objAES As New System.Security.Cryptography.AesManaged
            objAES.Key = objDeriveBytes.GetBytes(16)
            objAES.IV = objDeriveBytes.GetBytes(16)
            Dim objMemoryStream As New IO.MemoryStream
            Dim objStreamEncryptor As New System.Security.Cryptography.CryptoStream(objMemoryStream, objAES.CreateEncryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            objStreamEncryptor.Write(byteData, 0, byteData.Length)
            objStreamEncryptor.FlushFinalBlock()
            objStreamEncryptor.Close()
            Return objMemoryStream.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The byte-key overload runs one derivation iteration and takes a 32-byte AES-256 key, then a
    ''' 16-byte IV. Its decrypt counterpart must derive them identically.
    ''' </summary>
    Private Function CryptAESEncryptByteArray(ByVal byteData() As Byte, ByVal byKey() As Byte) As Byte()
        Try
            Dim objUtils As New clsArrays
            Dim objDeriveBytes As New Security.Cryptography.Rfc2898DeriveBytes(byKey, objUtils.GetZeroFilledByteArray("8"), 1)
            Dim objAES As New System.Security.Cryptography.AesManaged
            objAES.Key = objDeriveBytes.GetBytes(32)
            objAES.IV = objDeriveBytes.GetBytes(16)
            Dim objMemoryStream As New IO.MemoryStream
            Dim objStreamEncryptor As New System.Security.Cryptography.CryptoStream(objMemoryStream, objAES.CreateEncryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            objStreamEncryptor.Write(byteData, 0, byteData.Length)
            objStreamEncryptor.FlushFinalBlock()
            objStreamEncryptor.Close()
            Return objMemoryStream.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pushes the ciphertext through a decrypting CryptoStream into memory. FlushFinalBlock strips
    ''' the padding, and it throws on a wrong key or corrupt data, which returns Nothing.
    ''' </summary>
    Private Function CryptAESDecryptByteArray(ByVal byteData() As Byte, ByVal szPassword As String, ByVal szSalt As String) As Byte()
        Try
            Dim objDeriveBytes As New System.Security.Cryptography.Rfc2898DeriveBytes(szPassword, System.Text.Encoding.UTF8.GetBytes(szSalt))
            Dim objAES As New System.Security.Cryptography.AesManaged
            objAES.Key = objDeriveBytes.GetBytes(16)
            objAES.IV = objDeriveBytes.GetBytes(16)
            Dim objMemoryStream As New IO.MemoryStream
            Dim objStreamEncryptor As New System.Security.Cryptography.CryptoStream(objMemoryStream, objAES.CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            objStreamEncryptor.Write(byteData, 0, byteData.Length)
            objStreamEncryptor.FlushFinalBlock()
            objStreamEncryptor.Close()
            Return objMemoryStream.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' The decrypt counterpart of the byte-key overload, deriving the same AES-256 key and IV in
    ''' the same order. Bad input returns Nothing.
    ''' </summary>
    Private Function CryptAESDecryptByteArray(ByVal byteData() As Byte, ByVal byKey() As Byte) As Byte()
        Try
            Dim objUtils As New clsArrays
            Dim objDeriveBytes As New Security.Cryptography.Rfc2898DeriveBytes(byKey, objUtils.GetZeroFilledByteArray("8"), 1)
            Dim objAES As New System.Security.Cryptography.AesManaged
            objAES.Key = objDeriveBytes.GetBytes(32)
            objAES.IV = objDeriveBytes.GetBytes(16)
            Dim objMemoryStream As New IO.MemoryStream
            Dim objStreamEncryptor As New System.Security.Cryptography.CryptoStream(objMemoryStream, objAES.CreateDecryptor, System.Security.Cryptography.CryptoStreamMode.Write)
            objStreamEncryptor.Write(byteData, 0, byteData.Length)
            objStreamEncryptor.FlushFinalBlock()
            objStreamEncryptor.Close()
            Return objMemoryStream.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
