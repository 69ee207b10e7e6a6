''' <summary>
''' Answers word lookups from an index embedded as a resource, plus record details kept in a
''' separate binary file next to the executable. Load parses the resource once into a keyed
''' collection that maps each word to file offsets of its meaning records and to ids of rhyming
''' words. The finder methods call Load, then seek to each offset through GetMeaningFileRecord,
''' which reads one record and can also read the records it lists as similar. AddMeaningFileRecord
''' and SetMeaningFileRecordSimilars write that same binary layout. AddRhymings merges rhyme groups
''' from a text file into the index and writes the index back out as text. All file access goes
''' through one shared stream, opened lazily and released by Close.
''' </summary>
Public Class clsWordDictionary


    ''' <summary>
    ''' One record of the meaning file. lFPRecord is its byte offset in that file, and it is the
    ''' value the index and other records use to refer to it. objFPSimilarRecords holds offsets as
    ''' read or written, while objSimilarWordRecords is filled only when GetMeaningFileRecord is
    ''' asked to load similar objects.
    ''' </summary>
    Public Class clsMeaningFileRecord
        Public lFPRecord As Long = 0
        Public szType As Char
        Public szWords As String
        Public szMeanings As String

        Public objFPSimilarRecords As New Collection
        Public objSimilarWordRecords As New Collection
        Public objLookupIndices As New Collection

        Public ReadOnly Property szFullType As String
            Get
                ' The type is a one-character code. Any code other than these three yields an
                ' empty name, so the formatted output then shows empty parentheses.
                Select Case szType
                    Case "n"
                        szFullType = "Noun"
                    Case "v"
                        szFullType = "Verb"
                    Case "a"
                        szFullType = "Adjective"
                    Case Else
                        szFullType = ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Builds a plain-text block: the type and words on one line, then the meanings, then an
        ''' optional See Also line listing similar records' words separated by spaces. A blank line
        ''' ends the block so that records stay apart when concatenated.
        ''' </summary>
        Public ReadOnly Property FormatAsText()
            Get
                Dim szDescription As String = ""

                szDescription = "(" & Me.szFullType & ") " & szWords & vbCrLf
                szDescription = szDescription & szMeanings & vbCrLf

                If (objSimilarWordRecords.Count > 0) Then
                    szDescription = szDescription & "See Also:" & vbCrLf
                    Dim objSimilar As clsMeaningFileRecord
                    ' Only similar records already loaded into objSimilarWordRecords appear here.
                    ' When a record was read with bLoadSimilarObjects False, the list is empty and
                    ' the See Also section is skipped.
                    For Each objSimilar In objSimilarWordRecords
                        szDescription = szDescription & objSimilar.szWords & " "
                    Next
                    szDescription = szDescription & vbCrLf
                End If
                szDescription = szDescription & vbCrLf

                Return szDescription
            End Get
        End Property

        Public ReadOnly Property FormatAsHTML()
            Get
                ' the meanings already have newlines
                Dim szDescription As String = ""
                Dim szReplacement As String

                ' Commas in the word list get a following space, so "run,sprint" shows as "run,
                ' sprint". The heading is bold.
                szDescription = "<b>(" & Me.szFullType & ") " & Replace(szWords, ",", ", ") & "</b>" & vbCrLf
                ' The meanings mark quoted examples with a pair of ¬ characters. A ¬ after a space
                ' opens italics and a quote mark, and every remaining ¬ closes them. The order
                ' matters, because without this first replace the opening marker would also become
                ' a closing one. For example, "as in ¬go home¬" ends with go home shown quoted and
                ' in italics.
                szReplacement = Replace(szMeanings, " ¬", " <i>""")
                szReplacement = Replace(szReplacement, "¬", """</i>")

                szDescription = szDescription & szReplacement & vbCrLf

                If (objSimilarWordRecords.Count > 0) Then
                    szDescription = szDescription & "See Also:" & vbCrLf

                    Dim objSimilar As clsMeaningFileRecord
                    For Each objSimilar In objSimilarWordRecords

                        szDescription = szDescription & "http://" & objSimilar.szWords & " "
                    Next
                    szDescription = szDescription & vbCrLf
                End If
                szDescription = szDescription & vbCrLf

                Return szDescription
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Index entry for one word. id is its 1-based position in m_objWordLookups, lFPMeanings holds
    ''' byte offsets into the meaning file, and objRhymingIds holds ids of other entries.
    ''' </summary>
    <Serializable()> _
    Private Class _clsWordLookup
        Public id As Long
        Public szWord As String
        Public lFPMeanings As New Collection
        Public objRhymingIds As New Collection
    End Class

    Private m_szLastError As String
    ''' <summary>
    ''' Keyed by "i" plus the word. Insertion order matters too, because rhyming ids are resolved by
    ''' position.
    ''' </summary>
    Private m_objWordLookups As New Collection
    Private m_bLoaded As Boolean = False
    Private m_fsMeaningFile As IO.FileStream = Nothing
    ''' <summary>
    ''' Path of the binary meaning file beside the executable; every offset in the index points into
    ''' this file.
    ''' </summary>
    Private m_szMeaningFilename = System.AppDomain.CurrentDomain.BaseDirectory() & "RalleDor.Dictionary.dat"

    Public ReadOnly Property LastError() As String
        Get
            Return m_szLastError
        End Get
    End Property

    Public ReadOnly Property isLoaded() As Boolean
        Get
            Return m_bLoaded
        End Get
    End Property

    Public Function Open() As Boolean


        ' Opens read-only and throws if the file is missing. A stream that is already open is
        ' reused whatever its mode, and both branches report True.
        If m_fsMeaningFile Is Nothing Then
            m_fsMeaningFile = New IO.FileStream(m_szMeaningFilename, IO.FileMode.Open, IO.FileAccess.Read)
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Releases the shared stream, so the next open call creates a new one, possibly with a
    ''' different access mode.
    ''' </summary>
    Public Sub Close()

        If Not m_fsMeaningFile Is Nothing Then
            m_fsMeaningFile.Close()
            m_fsMeaningFile = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Parses the embedded index once; later calls return True at once. Each line reads
    ''' word|offsets|rhyme ids, with ~ separating list items. For example, "cat|120~988|4~17" gives
    ''' two meaning offsets and rhyme ids 4 and 17.
    ''' </summary>
    Public Function Load() As Boolean

        Try
            m_szLastError = ""

            If (m_bLoaded = True) Then Return True

            Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim szAssemName As String = assem.GetName.Name
            Dim szResourceName As String = szAssemName & ".word_dictionary_embedded.dat"
            ' Resource names are prefixed with the assembly's name, so renaming the assembly
            ' changes the name looked up. If the resource is absent, no entries are loaded and
            ' m_bLoaded stays False.
            Dim fs As IO.Stream = assem.GetManifestResourceStream(szResourceName)

            If Not fs Is Nothing Then
                Dim sReader As New IO.StreamReader(fs)
                Dim objWordLookup As _clsWordLookup
                Dim id As Integer = 0


                While (sReader.EndOfStream = False)

                    objWordLookup = New _clsWordLookup
                    ' Ids count lines from 1 and one entry is appended per line, so an id equals
                    ' the entry's position in m_objWordLookups.
                    id = id + 1
                    objWordLookup.id = id

                    Dim szLine As String = sReader.ReadLine()
                    Dim objWordSplits() As String = Split(szLine, "|")
                    Dim objMeanings() As String
                    Dim objSimilars() As String
                    Dim szMeaning As String
                    Dim szSimilar As String

                    objWordLookup.szWord = objWordSplits(0)
                    ' A line without a second field, or with a non-numeric offset, throws here and
                    ' lands in the catch.
                    objMeanings = Split(objWordSplits(1), "~")
                    For Each szMeaning In objMeanings
                        objWordLookup.lFPMeanings.Add(CLng(szMeaning))
                    Next

                    ' The rhyme field is optional. Empty items, such as those from a trailing ~ or
                    ' an empty field, are skipped.
                    If (objWordSplits.Length > 2) Then
                        objSimilars = Split(objWordSplits(2), "~")
                        For Each szSimilar In objSimilars
                            If (Not (szSimilar = "")) Then
                                objWordLookup.objRhymingIds.Add(CLng(szSimilar))
                            End If
                        Next
                    End If

                    ' A repeated word throws on the duplicate key. Entries added before it stay in
                    ' the collection while m_bLoaded stays False.
                    m_objWordLookups.Add(objWordLookup, "i" & objWordLookup.szWord)

                    objWordLookup = Nothing
                End While

                sReader.Close()
                m_bLoaded = True

                Return True

            End If

        Catch exErr As Exception

            ' Errors are reported through LastError rather than thrown.
            m_szLastError = "Dictionary Lookup loading failed: " & exErr.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Concatenates the HTML formatting of every meaning record for the word, each read with its
    ''' similar records loaded. The query is lowercased before lookup, and "Not Found" is returned
    ''' for an unknown word. The result of Load is not checked and file errors are not caught, so
    ''' they reach the caller.
    ''' </summary>
    Public Function FindWordRTF(ByVal szWord As String) As String
        Load()

        Dim szMeanings As String = ""

        If (Not m_objWordLookups.Contains("i" & LCase(szWord))) Then
            Return "Not Found"
        End If

        Dim objWordLookup As _clsWordLookup = m_objWordLookups("i" & LCase(szWord))
        Dim lFPMeaning As Long
        Dim objMeaningFileRecord As clsMeaningFileRecord

        For Each lFPMeaning In objWordLookup.lFPMeanings
            objMeaningFileRecord = GetMeaningFileRecord(lFPMeaning, True)
            szMeanings = szMeanings & objMeaningFileRecord.FormatAsHTML
        Next

        Return szMeanings
    End Function

    ''' <summary>
    ''' Returns the word's meaning records, with similar records loaded, leaving out records whose
    ''' meanings are empty. An unknown word gives Nothing; any exception also gives Nothing and
    ''' stores the message in LastError.
    ''' </summary>
    Public Function FindWordMeaningObjects(ByVal szWord As String) As Collection

        Try

            Load()

            If (Not m_objWordLookups.Contains("i" & LCase(szWord))) Then
                Return Nothing
            End If

            Dim objMeanings As New Collection
            Dim objWordLookup As _clsWordLookup = m_objWordLookups("i" & LCase(szWord))
            Dim lFPMeaning As Long
            Dim objMeaningFileRecord As clsMeaningFileRecord
            For Each lFPMeaning In objWordLookup.lFPMeanings
                objMeaningFileRecord = GetMeaningFileRecord(lFPMeaning, True)
                If (objMeaningFileRecord.szMeanings <> "") Then
                    objMeanings.Add(objMeaningFileRecord)
                End If
            Next

            Return objMeanings
        Catch exErr As Exception
            m_szLastError = exErr.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the rhyming words as strings; gives Nothing for an unknown word or on error.
    ''' </summary>
    Public Function FindRhymingWords(ByVal szWord As String) As Collection

        Try

            Load()

            If (Not m_objWordLookups.Contains("i" & LCase(szWord))) Then
                Return Nothing
            End If

            Dim objRhymes As New Collection
            Dim objWordLookup As _clsWordLookup = m_objWordLookups("i" & LCase(szWord))
            Dim lId As Long
            For Each lId In objWordLookup.objRhymingIds
                ' A numeric argument makes Collection.Item select by position, not by key. So id
                ' 17 yields the 17th entry loaded, which is the word on the 17th line of the
                ' index.
                objRhymes.Add(m_objWordLookups.Item(lId).szWord)
            Next

            Return objRhymes
        Catch exErr As Exception
            m_szLastError = "Dictionary Lookup loading failed: " & exErr.Message
            Return Nothing
        End Try
    End Function

#Region "Mean File File"

    ''' <summary>
    ''' Unlike Open, this opens for reading and writing and creates the file if it is missing.
    ''' </summary>
    Private Function _OpenMeaningFile() As Boolean


        If m_fsMeaningFile Is Nothing Then
            m_fsMeaningFile = New IO.FileStream(m_szMeaningFilename, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite)
            Return True
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Deletes the meaning file by path and does not touch the shared stream.
    ''' </summary>
    Public Sub DeleteMeaningFile()
        Kill(m_szMeaningFilename)
    End Sub

    ''' <summary>
    ''' Appends a record at the end of the file and stores its start offset in lFPRecord, which
    ''' callers then use as the record's reference in the index and in other records' similar lists.
    ''' This method does not open the stream, so it must already be open for writing. The field
    ''' order and widths here must match GetMeaningFileRecord exactly.
    ''' </summary>
    Public Function AddMeaningFileRecord(ByRef objRecord As clsMeaningFileRecord) As Boolean

        m_fsMeaningFile.Seek(0, IO.SeekOrigin.End)

        objRecord.lFPRecord = m_fsMeaningFile.Position

        Dim objBinWriter As New IO.BinaryWriter(m_fsMeaningFile)

        ' similar records FPs
        Dim lSimilarFP As Long
        ' Counts are written as 4-byte Integers, and offsets and indices as 8-byte Longs, matching
        ' ReadInt32 and ReadInt64 on the read side. Strings carry a length prefix, so records vary
        ' in length and can be reached only by their stored offset.
        objBinWriter.Write(objRecord.objFPSimilarRecords.Count)
        For Each lSimilarFP In objRecord.objFPSimilarRecords
            objBinWriter.Write(lSimilarFP)
        Next
        ' type
        objBinWriter.Write(objRecord.szType)
        'words
        objBinWriter.Write(objRecord.szWords)
        'meanings
        objBinWriter.Write(objRecord.szMeanings)
        'lookup indices
        Dim lIndex As Long
        objBinWriter.Write(objRecord.objLookupIndices.Count)
        For Each lIndex In objRecord.objLookupIndices
            objBinWriter.Write(lIndex)
        Next

        Return True

    End Function

    ''' <summary>
    ''' Seeks to the offset and reads one record in the layout AddMeaningFileRecord writes; the
    ''' offset must be a record's start for the fields to line up. Opens the read-only stream on
    ''' first use.
    ''' </summary>
    Public Function GetMeaningFileRecord(ByVal lFPRecord As Long, Optional ByVal bLoadSimilarObjects As Boolean = False) As clsMeaningFileRecord

        Dim objMeaning As New clsMeaningFileRecord
        objMeaning.lFPRecord = lFPRecord

        If (m_fsMeaningFile Is Nothing) Then
            Open()
        End If

        m_fsMeaningFile.Seek(lFPRecord, IO.SeekOrigin.Begin)

        'get each of the fields
        Dim objBinRdr As New IO.BinaryReader(m_fsMeaningFile)
        Dim iItem As Integer
        'file offsets of similar records
        Dim lSimilarCount As Integer = objBinRdr.ReadInt32()
        For iItem = 0 To lSimilarCount - 1
            objMeaning.objFPSimilarRecords.Add(objBinRdr.ReadInt64())
        Next
        'type
        objMeaning.szType = objBinRdr.ReadChar()
        'all the words
        objMeaning.szWords = objBinRdr.ReadString()
        'all the meanings
        objMeaning.szMeanings = objBinRdr.ReadString()
        'word index
        Dim lIndexCount As Integer = objBinRdr.ReadInt32()
        For iItem = 0 To lIndexCount - 1
            objMeaning.objLookupIndices.Add(objBinRdr.ReadInt64())
        Next

        'get each of the similar words
        If (bLoadSimilarObjects = True) Then
            Dim lFPSimilar As Long
            Dim objSimilarMeaning As clsMeaningFileRecord
            For Each lFPSimilar In objMeaning.objFPSimilarRecords
                objSimilarMeaning = GetMeaningFileRecord(lFPSimilar, False)
                objMeaning.objSimilarWordRecords.Add(objSimilarMeaning)
            Next
        End If

        Return objMeaning
    End Function

    ''' <summary>
    ''' Overwrites the count and offsets at the start of the record in place. The new list must have
    ''' the same count as the stored one, or the following fields are overwritten. Open gives a
    ''' read-only stream, so a stream already opened by Open cannot be written here.
    ''' </summary>
    Public Sub SetMeaningFileRecordSimilars(ByVal lFPRecord As Long, ByVal lFPSimilars As Collection)

        If (m_fsMeaningFile Is Nothing) Then
            _OpenMeaningFile()
        End If

        Dim objBinWriter As New IO.BinaryWriter(m_fsMeaningFile)
        objBinWriter.Seek(lFPRecord, IO.SeekOrigin.Begin)

        ' similar records FPs
        Dim lSimilarFP As Long
        objBinWriter.Write(lFPSimilars.Count)
        For Each lSimilarFP In lFPSimilars
            objBinWriter.Write(lSimilarFP)
        Next

    End Sub

    Public Sub AddRhymings()
        ' goes through each line of rhymes.txt. Looks for lines containing two or more words from the dictionary.
        ' then adds these words to each other's rhyming id list. Outputs a dictionary file with rhyming data properly populated.


        ' collection of collections of rhyming words. Each item is a collection of rhyming words
        Dim objRhymingWordsLists As New Collection
        ' read each line of rhymes.txt
        Dim objRhymesFile As Long = FileSystem.FreeFile()
        ' filename is relative to where this exe resides
        FileSystem.FileOpen(objRhymesFile, System.AppDomain.CurrentDomain.BaseDirectory() & "rhymes.txt", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
        ' Each line is split on spaces and its first token is skipped, so only lines with at least
        ' two further tokens are considered.
        While (FileSystem.EOF(objRhymesFile) = False)
            Dim objRhymingWordsList = New Collection
            Dim objSplits() As String = Split(FileSystem.LineInput(objRhymesFile), " ")
            If (objSplits.Length > 2) Then

                For lIndex As Integer = 1 To objSplits.Length - 1
                    'add it to the list of words in this line if it is contained in the words dictionary
                    Dim szLineWord As String = LCase(objSplits(lIndex))
                    ' Tokens are lowercased and stripped of "(2)" and double quotes before lookup,
                    ' so "Read(2)" matches the entry for read.
                    szLineWord = Replace(szLineWord, "(2)", "")
                    szLineWord = Replace(szLineWord, Chr(34), "")
                    If (m_objWordLookups.Contains("i" & szLineWord)) Then
                        objRhymingWordsList.Add(szLineWord)
                    End If
                Next

            End If

            ' add a rhyming word list if there's more than one rhyming word
            If (objRhymingWordsList.Count > 1) Then
                ' A group is kept only if at least two of its words are in the dictionary.
                objRhymingWordsLists.Add(objRhymingWordsList)
            End If
        End While
        FileSystem.FileClose(objRhymesFile)

        ' now go through each rhyming word list, and add Ids to the rhyming list of the dictionary entries
        Dim objRhymingWordsList2 As Collection
        Dim szRhymingWord As String
        Dim lCount As Integer
        Dim objWordLookup As _clsWordLookup
        Dim objRhymingWordLookup As _clsWordLookup
        Dim szWord As String
        ' Every word in a group gets every other member's id, skipping itself and ids already
        ' present. A word in several groups collects ids from all of them. For a group of cat, hat
        ' and bat, cat gains the ids of hat and bat, hat gains those of cat and bat, and so on.
        For Each objRhymingWordsList2 In objRhymingWordsLists
            For Each szWord In objRhymingWordsList2
                lCount = lCount + 1
                objWordLookup = m_objWordLookups.Item("i" & szWord)
                For Each szRhymingWord In objRhymingWordsList2

                    If Not (szRhymingWord = szWord) Then
                        objRhymingWordLookup = m_objWordLookups.Item("i" & szRhymingWord)

                        ' if new relationship then add it to the list
                        If (_ContainsId(objWordLookup.objRhymingIds, objRhymingWordLookup.id) = False) Then
                            objWordLookup.objRhymingIds.Add(objRhymingWordLookup.id)
                        End If
                    End If
                Next
            Next
        Next

        ' output to text file with path relative to where the executable resides
        Dim sOutputFilename As String = System.AppDomain.CurrentDomain.BaseDirectory() & "word_dictionary_embedded_new.dat"
        ' Writes the updated index in the same word|offsets|ids line format that Load reads, to a
        ' new file, leaving the embedded resource unchanged.
        Dim sWriter As IO.StreamWriter = IO.File.CreateText(sOutputFilename)


        For Each objWordLookup In m_objWordLookups
            Dim szOutput As String = objWordLookup.szWord & "|"
            Dim lMeaning As Long
            For Each lMeaning In objWordLookup.lFPMeanings
                szOutput = szOutput & lMeaning.ToString() & "~"
            Next
            ' Drops the trailing ~ after the last item before the next field is appended.
            szOutput = szOutput.Substring(0, Len(szOutput) - 1)
            szOutput = szOutput & "|"
            Dim lRhyming As Long
            For Each lRhyming In objWordLookup.objRhymingIds
                szOutput = szOutput & lRhyming.ToString() & "~"
            Next
            szOutput = szOutput.Substring(0, Len(szOutput) - 1)

            sWriter.WriteLine(szOutput)
        Next

        sWriter.Close()

    End Sub

    ''' <summary>
    ''' Linear scan of the ids, so the cost grows with the length of each word's rhyme list.
    ''' </summary>
    Private Function _ContainsId(ByVal objIds As Collection, ByVal lId As Long) As Boolean
        Dim lExisting As Long
        For Each lExisting In objIds
            If (lExisting = lId) Then Return True
        Next
        Return False
    End Function
#End Region
End Class
