Imports System.IO
Imports System.Threading
Imports RalleDor.DataModel
Imports Xunit

''' <summary>
''' The parts of the document model that need no WPF type: the .few reader, the word-count
''' history string and the word counter.
''' </summary>
Public Class DataModelTests

    ''' <summary>
    ''' A .few file as UDContainer.PrepareForSave writes it: the header elements, the Objects
    ''' block and the id counter last. szLeaveOut drops one header element.
    ''' </summary>
    Private Shared Function FewXML(Optional szLeaveOut As String = "") As String
        ' Each header pair is appended in the order of aHeader unless its name equals szLeaveOut.
        ' With the default argument no name matches, so all four pairs are written.
        Dim szHeader As String = ""
        Dim aHeader As String()() = {
            New String() {"Name", "The Long Road"},
            New String() {"Path", "C:\Novels\The Long Road.few"},
            New String() {"DefaultFontFamily", "Palatino Linotype"},
            New String() {"DefaultFontSize", "13.5"}}
        For Each aPair In aHeader
            ' For example, FewXML("DefaultFontSize") writes only Name, Path and DefaultFontFamily,
            ' and the required-element test relies on that.
            If aPair(0) <> szLeaveOut Then szHeader &= "<" & aPair(0) & ">" & aPair(1) & "</" & aPair(0) & ">"
        Next
        ' The Objects block holds Writing, FreeThoughts, Elements and Productivity but no Thought
        ' node, and the header test reads oidVector back as the string "42".
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<Document><Agent>MS.NET</Agent><Version>1.0</Version><Schema>open standard</Schema>" &
            szHeader &
            "<Objects><Writing><Sections /><WordCount Current=""0"" History="""" /></Writing>" &
            "<FreeThoughts /><Elements /><Productivity /></Objects>" &
            "<oidVector>42</oidVector></Document>"
    End Function

    Private Shared Function WriteTempFew(szXML As String) As String
        ' A new GUID name on each call means repeated or parallel tests never share a file.
        Dim szFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".few")
        File.WriteAllText(szFile, szXML)
        Return szFile
    End Function

    <Fact>
    Public Sub FromXMLReadsTheHeaderOfAFewFile()
        ' The Path element inside the XML differs from this temporary path, and DocumentPath is
        ' expected to equal szFile, so the reader takes the path from the file it loaded.
        Dim szFile As String = WriteTempFew(FewXML())
        Try
            Dim objFX As New clsFromXML
            Assert.True(objFX.LoadFromFile(szFile))
            Assert.Equal("The Long Road", objFX.txtName)
            Assert.Equal("The Long Road", objFX.DocumentName)
            Assert.Equal("Palatino Linotype", objFX.szDefaultFontFamily)
            Assert.Equal("13.5", objFX.szDefaultFontSize)
            ' The id counter is compared as text, just as it appears in the XML.
            Assert.Equal("42", objFX.oidVector)
            Assert.Equal(szFile, objFX.DocumentPath)
        Finally
            File.Delete(szFile)
        End Try
    End Sub

    <Fact>
    Public Sub FromXMLFailsWhenARequiredHeaderElementIsMissing()
        ' Only DefaultFontSize is missing, which is enough to make LoadFromFile return False.
        Dim szFile As String = WriteTempFew(FewXML("DefaultFontSize"))
        Try
            Dim objFX As New clsFromXML
            Assert.False(objFX.LoadFromFile(szFile))
            ' The path is kept only after a successful parse.
            Assert.Equal("", objFX.DocumentPath)
        Finally
            File.Delete(szFile)
        End Try
    End Sub

    <Fact>
    Public Sub FromXMLFindsEachGroupUnderObjects()
        Dim objFX As New clsFromXML
        ' This parses from a stream, with no file involved.
        Using objMS As New MemoryStream(System.Text.Encoding.UTF8.GetBytes(FewXML()))
            Assert.True(objFX.LoadFromMemoryStream(objMS))
        End Using
        Assert.Equal("Writing", objFX.objWritingNode.Name)
        Assert.Equal("FreeThoughts", objFX.objFreeThoughtsNode.Name)
        Assert.Equal("Elements", objFX.objElementsNode.Name)
        Assert.Equal("Productivity", objFX.objProductivityNode.Name)
        ' A document whose own thought was empty has no Thought node, and the container keeps its
        ' default thought.
        Assert.Null(objFX.objThoughtNode)
    End Sub

    <Fact>
    Public Sub WordCountHistoryKeepsOneEntryADayOverwritingTheSameDay()
        Dim objHistory As New UDWriting.clsWordCountHistory
        ' Both dates are built from today in the yyyyMMdd form used by the history string, so the
        ' test holds on any day.
        Dim szYesterday As String = Date.Today.AddDays(-1).ToString("yyyyMMdd")
        Dim szToday As String = Date.Today.ToString("yyyyMMdd")
        objHistory.FromString(szYesterday & ",800;")

        ' The first touch adds a new entry for today. The second finds today's entry already there
        ' and replaces 950 with 1010, so two entries remain.
        objHistory.TouchWithCount(950)
        objHistory.TouchWithCount(1010)

        Assert.Equal(2, objHistory.objHistory.Count)
        Assert.Equal(szYesterday & ",800;" & szToday & ",1010;", objHistory.ToString)
    End Sub

    <Fact>
    Public Sub WordCountHistoryStringRoundTripsAndSkipsMalformedEntries()
        Dim objHistory As New UDWriting.clsWordCountHistory
        ' "2024x1" is not a valid yyyyMMdd date, so that entry is dropped and the entries for the
        ' 5th and 7th are kept.
        objHistory.FromString("20240105,1200;2024x1,5;20240107,1500;")

        Assert.Equal(2, objHistory.objHistory.Count)
        ' Index 1 is the second kept entry, which shows the list is zero-based.
        Assert.Equal(#1/7/2024#, objHistory.objHistory(1).dtWhen)
        ' ToString writes the kept entries back in the same order, each as date,count followed by
        ' a semicolon.
        Assert.Equal("20240105,1200;20240107,1500;", objHistory.ToString)
    End Sub

    <Fact>
    Public Sub WordCounterSplitsOnSpacesLineBreaksAndPunctuation()
        Dim objCounter As New clsWordCounter
        ' ".", ",", ";" and ":" split words just as spaces and the line break do. The lone "-" and
        ' the doubled spaces add no word, and the apostrophe stays inside "it's", giving 11 + 3 =
        ' 14.
        Dim szText As String = "The cat sat.The dog ran,then stopped;fully:done - ok" & vbCrLf & "End  of   it's"

        Assert.Equal(14, objCounter.GetWordCountNow(szText))
        ' The hyphen splits "well-known". Punctuation is stripped, and the leading space, trailing
        ' space and line break leave no empty entries.
        Assert.Equal(New List(Of String) From {"well", "known", "it's", "end"}, objCounter.GetWordsAsArray(" well-known, it's." & vbCrLf & "end "))
    End Sub

    <Fact>
    Public Sub ScheduledWordCountIsBroadcastFromTheBackgroundThread()
        Dim objCounter As New clsWordCounter
        ' The value -1 can never be a word count, so it shows whether the handler ran at all.
        Dim iCounted As Integer = -1
        Using objDone As New ManualResetEvent(False)
            AddHandler objCounter.WordsCounted, Sub(iCount As Integer)
                                                    iCounted = iCount
                                                    objDone.Set()
                                                End Sub
            objCounter.ScheduleWordCount("one two;three")
            ' The wait is capped at 5 seconds, so a count that never arrives fails the test
            ' instead of hanging it.
            Assert.True(objDone.WaitOne(5000))
        End Using
        ' The handler assigns iCounted before calling Set, so the value is already in place once
        ' WaitOne returns.
        Assert.Equal(3, iCounted)
    End Sub

End Class
