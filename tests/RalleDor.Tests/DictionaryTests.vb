Imports System.IO
Imports RalleDor.Dictionary
Imports Xunit

Public Class DictionaryTests

    ''' <summary>
    ''' Runs a check in a new AppDomain whose base directory is szBase. clsWordDictionary appends
    ''' the data file name straight to the base directory, which the program's own domain reports
    ''' with a trailing separator and the test runner's domain under Mono does not; so record reads
    ''' run in a domain set up like the program's. Returns the check's failure text, or Nothing.
    ''' </summary>
    Private Shared Function RunInDomain(ByVal szBase As String, ByVal objCheck As CrossAppDomainDelegate) As String
        Dim objSetup As New AppDomainSetup With {.ApplicationBase = szBase.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar}
        Dim objDomain As AppDomain = AppDomain.CreateDomain("DictionaryCheck", Nothing, objSetup)
        Try
            objDomain.SetData("check", objCheck)
            objDomain.DoCallBack(AddressOf RunCheck)
            Return CType(objDomain.GetData("failure"), String)
        Finally
            AppDomain.Unload(objDomain)
        End Try
    End Function

    Private Shared Sub RunCheck()
        Try
            CType(AppDomain.CurrentDomain.GetData("check"), CrossAppDomainDelegate).Invoke()
        Catch ex As Exception
            ' Assertion exceptions cannot cross domains, so their text is handed back instead.
            AppDomain.CurrentDomain.SetData("failure", ex.ToString)
        End Try
    End Sub

    Private Shared Function ReadNameList(ByVal szFile As String) As List(Of String)
        Dim objAssembly As System.Reflection.Assembly = GetType(clsCharacterNameDictionary).Assembly
        Dim objNames As New List(Of String)
        Using objReader As New StreamReader(objAssembly.GetManifestResourceStream("RalleDor.Dictionary." & szFile))
            While Not objReader.EndOfStream
                objNames.Add(objReader.ReadLine())
            End While
        End Using
        Return objNames
    End Function

    <Fact>
    Public Sub MeaningsOfAWordComeFromEveryRecordItNames()
        Assert.Null(RunInDomain(AppDomain.CurrentDomain.BaseDirectory, AddressOf CheckMeanings))
    End Sub

    Private Shared Sub CheckMeanings()
        Dim objDict As New clsWordDictionary
        ' "light" has a noun and an adjective record; the lookup lowercases the query.
        Dim objCol As Collection = objDict.FindWordMeaningObjects("Light")
        Assert.Equal(2, objCol.Count)
        Dim objNoun As clsWordDictionary.clsMeaningFileRecord = objCol(1)
        Dim objAdjective As clsWordDictionary.clsMeaningFileRecord = objCol(2)
        Assert.Equal("Noun", objNoun.szFullType)
        Assert.Equal("light", objNoun.szWords)
        Assert.Equal("the brightness that makes things visible ¬the light of the sun¬", objNoun.szMeanings)
        Assert.Equal("Adjective", objAdjective.szFullType)
        Assert.Equal("of little weight; not heavy ¬a light bag¬", objAdjective.szMeanings)
        ' The record's lookup index is the word's line number in the embedded index.
        Assert.Equal(New Object() {23L}, objNoun.objLookupIndices.Cast(Of Object).ToArray())

        ' The HTML form joins the synonyms with ", " and shows the ¬ example as a quote.
        Assert.Equal("<b>(Noun) cat, puss</b>" & vbCrLf &
                     "a small furry animal kept as a pet <i>""the cat slept by the fire""</i>" & vbCrLf & vbCrLf,
                     objDict.FindWordRTF("cat"))
    End Sub

    <Fact>
    Public Sub ThesaurusFollowsSimilarRecordsBothWays()
        Assert.Null(RunInDomain(AppDomain.CurrentDomain.BaseDirectory, AddressOf CheckThesaurus))
    End Sub

    Private Shared Sub CheckThesaurus()
        Dim objDict As New clsWordDictionary
        Dim objHappy As clsWordDictionary.clsMeaningFileRecord = objDict.FindWordMeaningObjects("happy")(1)
        Assert.Equal("happy,glad", objHappy.szWords)
        Assert.Equal(1, objHappy.objSimilarWordRecords.Count)
        Dim objCheerful As clsWordDictionary.clsMeaningFileRecord = objHappy.objSimilarWordRecords(1)
        Assert.Equal("cheerful,bright", objCheerful.szWords)
        ' Similar records are read one level deep only, and this one points back at "happy".
        Assert.Equal(0, objCheerful.objSimilarWordRecords.Count)
        Assert.Equal(objHappy.lFPRecord, CLng(objCheerful.objFPSimilarRecords(1)))
        Assert.Equal("(Adjective) happy,glad" & vbCrLf &
                     "feeling or showing pleasure; pleased ¬a happy smile¬" & vbCrLf &
                     "See Also:" & vbCrLf & "cheerful,bright " & vbCrLf & vbCrLf,
                     objHappy.FormatAsText)
    End Sub

    <Fact>
    Public Sub RhymesAreTheWordsOfTheLinkedIndexLines()
        Dim objDict As New clsWordDictionary
        Assert.Equal(New Object() {"light", "bright"}, objDict.FindRhymingWords("NIGHT").Cast(Of Object).ToArray())
        ' A line without a rhyme field gives an empty list, not Nothing.
        Assert.Equal(0, objDict.FindRhymingWords("happy").Count)
    End Sub

    <Fact>
    Public Sub UnknownWordIsNotFoundWithoutAnError()
        Dim objDict As New clsWordDictionary
        Assert.Null(objDict.FindWordMeaningObjects("zebra"))
        Assert.Equal("", objDict.LastError)
        Assert.Null(objDict.FindRhymingWords("zebra"))
        Assert.Equal("Not Found", objDict.FindWordRTF("zebra"))
    End Sub

    <Fact>
    Public Sub MissingDataFileFailsTheLookupButNotTheIndexLoad()
        Dim szBin As String = AppDomain.CurrentDomain.BaseDirectory
        Dim szFolder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Directory.CreateDirectory(szFolder)
        Try
            ' The assemblies without RalleDor.Dictionary.dat beside them.
            For Each szFile As String In {"RalleDor.Dictionary.dll", "RalleDor.CoreGen.dll", "RalleDor.Tests.dll", "xunit.assert.dll"}
                File.Copy(Path.Combine(szBin, szFile), Path.Combine(szFolder, szFile))
            Next
            Assert.Null(RunInDomain(szFolder, AddressOf CheckMissingData))
        Finally
            Directory.Delete(szFolder, True)
        End Try
    End Sub

    Private Shared Sub CheckMissingData()
        Dim objDict As New clsWordDictionary
        ' The index is embedded and loads; reading a record needs the file beside the program.
        Assert.True(objDict.Load())
        Assert.Null(objDict.FindWordMeaningObjects("cat"))
        Assert.Contains(AppDomain.CurrentDomain.BaseDirectory & "RalleDor.Dictionary.dat", objDict.LastError)
        Assert.Throws(Of FileNotFoundException)(Function() objDict.FindWordRTF("cat"))
    End Sub

    <Fact>
    Public Sub CharacterNamesComeFromTheShippedLists()
        Dim objMale As List(Of String) = ReadNameList("PersonMaleNames.txt")
        Dim objFemale As List(Of String) = ReadNameList("PersonFemaleNames.txt")
        Dim objLast As List(Of String) = ReadNameList("PersonLastNames.txt")
        Dim objNames As New clsCharacterNameDictionary
        Dim idFirst As Long
        Dim idLast As Long

        Dim szName As String = objNames.GetRandomName(clsCharacterNameDictionary.eNameType.MaleName, idFirst, idLast)
        Assert.True(objNames.isLoaded)
        Assert.Equal(objMale(idFirst - 1), szName)

        ' A one-part name leaves the other id as it was.
        idLast = -1
        szName = objNames.GetRandomName(clsCharacterNameDictionary.eNameType.FemaleName, idFirst, idLast)
        Assert.Equal(objFemale(idFirst - 1), szName)
        Assert.Equal(-1L, idLast)

        idFirst = -1
        szName = objNames.GetRandomName(clsCharacterNameDictionary.eNameType.LastName, idFirst, idLast)
        Assert.Equal(objLast(idLast - 1), szName)
        Assert.Equal(-1L, idFirst)

        szName = objNames.GetRandomName(clsCharacterNameDictionary.eNameType.MaleComplete, idFirst, idLast)
        Assert.Equal(objMale(idFirst - 1) & " " & objLast(idLast - 1), szName)

        szName = objNames.GetRandomName(clsCharacterNameDictionary.eNameType.FemaleComplete, idFirst, idLast)
        Assert.Equal(objFemale(idFirst - 1) & " " & objLast(idLast - 1), szName)
    End Sub

    <Fact>
    Public Sub AnyNameIsOneOfTheFiveForms()
        Dim objFirst As New HashSet(Of String)(ReadNameList("PersonMaleNames.txt").Concat(ReadNameList("PersonFemaleNames.txt")))
        Dim objLast As New HashSet(Of String)(ReadNameList("PersonLastNames.txt"))
        Dim objNames As New clsCharacterNameDictionary
        For iTry As Integer = 1 To 50
            Dim aszParts As String() = objNames.GetRandomName(clsCharacterNameDictionary.eNameType.Any).Split(" "c)
            If aszParts.Length = 1 Then
                Assert.True(objFirst.Contains(aszParts(0)) OrElse objLast.Contains(aszParts(0)), aszParts(0))
            Else
                Assert.Equal(2, aszParts.Length)
                Assert.Contains(aszParts(0), objFirst)
                Assert.Contains(aszParts(1), objLast)
            End If
        Next
    End Sub

    <Fact>
    Public Sub ReadabilityScoresOfAKnownText()
        ' 7 words, 2 full stops, 28 letters. Syllables: the 1, beautiful 3, cat 1, ate 1 (silent e),
        ' it 1, was 1, happy 2 = 10; one word has 3 or more.
        Dim objCalc As New clsReadabilityCalculator
        Assert.True(objCalc.CalculateFromText("The beautiful cat ate. It was happy."))
        Assert.Equal(7, objCalc.iWordCount)
        Assert.Equal(2, objCalc.iSentanceCount)
        Assert.Equal(28, objCalc.iLetterCount)
        Assert.Equal(3.5F, objCalc.sAverageWordsPerSentance)
        Assert.Equal(10.0F / 7.0F, objCalc.sAverageSyllablesPerWord, 5)
        ' 206.835 - 1.015 * 3.5 - 84.6 * 10/7 = 82.425
        Assert.Equal(82.4F, objCalc.sFleschKincaidReadingEase)
        ' 0.39 * 3.5 + 11.8 * 10/7 - 15.59 = 2.632
        Assert.Equal(2.6F, objCalc.sFleschKincaidGradeLevel)
        ' (3.5 + 100/7) * 0.4 = 7.114
        Assert.Equal(7.1F, objCalc.sGunningFogScore)
        ' 5.89 * 28/7 - 0.3 * (2/7 * 100) - 15.8 = -0.811
        Assert.Equal(-0.8F, objCalc.sColemanLiauIndex)
        ' 1.043 * Sqrt(1 * 30/2) + 3.1291 = 7.169
        Assert.Equal(7.2F, objCalc.sSmogIndex)
        ' 4.71 * 28/7 + 0.5 * 7/2 - 21.43 = -0.84
        Assert.Equal(-0.8F, objCalc.sAutomatedIndex)
    End Sub

    <Fact>
    Public Sub ReadabilityFloorsSentencesWordsAndLetters()
        Dim objCalc As New clsReadabilityCalculator
        Assert.True(objCalc.CalculateFromText("Hi there"))
        Assert.Equal(1, objCalc.iSentanceCount)
        Assert.Equal(2.0F, objCalc.sAverageWordsPerSentance)
        ' Empty text floors words and letters to 1, so the scores stay finite.
        Assert.True(objCalc.CalculateFromText(""))
        Assert.Equal(1, objCalc.iWordCount)
        Assert.Equal(1, objCalc.iLetterCount)
    End Sub

    <Fact>
    Public Sub WordCountSplitsOnSpacesLineBreaksAndPunctuation()
        Dim objWC As New clsWordCount
        Dim szText As String = "well-known, ok" & vbCrLf & "one:two;three.  four!"
        ' "-" and the line break split words, "!" does not, and doubled spaces count nothing.
        Assert.Equal(7, objWC.GetWordCountNow(szText))
        Assert.Equal(New String() {"well", "known", "ok", "one", "two", "three", "four!"}, objWC.GetWordsAsArray(szText).ToArray())
    End Sub

    <Fact>
    Public Sub ScheduledWordCountArrivesThroughTheEvent()
        Dim objWC As New clsWordCount
        Dim iCounted As Integer = -1
        Dim objDone As New Threading.ManualResetEvent(False)
        AddHandler objWC.WordsCounted, Sub(iCount As Integer)
                                           iCounted = iCount
                                           objDone.Set()
                                       End Sub
        Assert.Equal(0, objWC.ScheduleWordCount("three little words"))
        Assert.True(objDone.WaitOne(5000))
        Assert.Equal(3, iCounted)
    End Sub

End Class
