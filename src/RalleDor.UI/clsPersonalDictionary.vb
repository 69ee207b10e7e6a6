''' <summary>
''' Keeps the user's word list in memory and mirrors it in a text file, one word per line, whose
''' path is built from CoreGen.clsFile's user data path. The constructor creates an empty file or
''' loads its lines. AddToDictionary appends to the file, Remove rewrites the whole file from the
''' list, and Purge recreates the file empty. Words passed to the add and remove methods are
''' lower-cased before the duplicate check.
''' </summary>
Public Class clsPersonalDictionary
    Dim m_objFile As New CoreGen.clsFile
    Public ReadOnly Property txtDictionaryName As String
        Get
            Return m_txtDictionaryName
        End Get
    End Property
    Dim m_txtDictionaryName As String
    Dim m_objWordList As New List(Of String)

    Public Sub New()




        Try
            m_txtDictionaryName = m_objFile.GetUserDataPath & "nnpersonaldict.txt"

            If System.IO.File.Exists(m_txtDictionaryName) = False Then
                System.IO.File.Create(m_txtDictionaryName).Close()
                Exit Sub
            End If
            Dim objStreamReader As System.IO.StreamReader
            objStreamReader = New System.IO.StreamReader(m_txtDictionaryName)
            Dim txtTempString As String

            Do
                txtTempString = objStreamReader.ReadLine
                ' ReadLine returns Nothing at end of file, and VB compares Nothing as equal to "",
                ' so neither that final Nothing nor blank lines are added.
                If txtTempString <> "" Then m_objWordList.Add(txtTempString)
            Loop While txtTempString IsNot Nothing
            objStreamReader.Close()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddToDictionary(szWord As String)
        szWord = szWord.ToLower
        If m_objWordList.Contains(szWord) = True Then Exit Sub
        m_objFile.AppendLineToFile(m_txtDictionaryName, szWord)
        m_objWordList.Add(szWord)

    End Sub

    Public Sub Remove(szWord As String)
        szWord = szWord.ToLower
        If m_objWordList.Contains(szWord) = False Then
            Exit Sub
        End If
        m_objWordList.Remove(szWord)
        System.IO.File.Delete(m_txtDictionaryName)
        System.IO.File.Create(m_txtDictionaryName).Close()
        Dim aszWords(m_objWordList.Count) As String
        For i As Integer = 0 To m_objWordList.Count - 1
            aszWords(i) = m_objWordList.Item(i)
        Next
        System.IO.File.WriteAllLines(m_txtDictionaryName, aszWords)
    End Sub

    Public Sub Purge()
        System.IO.File.Delete(m_txtDictionaryName)
        System.IO.File.Create(m_txtDictionaryName).Close()
        m_objWordList.Clear()
    End Sub

End Class
