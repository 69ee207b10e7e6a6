Imports System.IO
Imports RalleDor.UI
Imports Xunit

Public Class PersonalDictionaryTests

    ''' <summary>
    ''' The dictionary lives in the user's application data folder, which Mono takes from
    ''' XDG_CONFIG_HOME; the test points that at a temporary folder, so the real file is untouched.
    ''' </summary>
    <Fact>
    Public Sub WordsAreKeptOnceLowercasedInTheDictionaryFile()
        Dim szHome As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Dim szOld As String = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME")
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", szHome)
        Try
            Dim objDict As New clsPersonalDictionary
            Assert.StartsWith(szHome, objDict.txtDictionaryName)
            objDict.AddToDictionary("Frodo")
            objDict.AddToDictionary("FRODO")
            objDict.AddToDictionary("Samwise")
            Assert.Equal(New String() {"frodo", "samwise"}, File.ReadAllLines(objDict.txtDictionaryName))

            ' A new instance reads the file back, so a word it holds is not added again.
            Dim objReloaded As New clsPersonalDictionary
            objReloaded.AddToDictionary("Samwise")
            objReloaded.Remove("FRODO")
            Assert.Equal(New String() {"samwise"}, File.ReadAllLines(objReloaded.txtDictionaryName).Where(Function(s) s <> "").ToArray())

            objReloaded.Purge()
            Assert.Empty(File.ReadAllLines(objReloaded.txtDictionaryName))
        Finally
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", szOld)
            If Directory.Exists(szHome) Then Directory.Delete(szHome, True)
        End Try
    End Sub

End Class
