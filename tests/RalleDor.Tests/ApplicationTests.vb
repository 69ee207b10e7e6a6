Imports System.IO
Imports System.Reflection
Imports RalleDor.Application
Imports RalleDor.DataModel
Imports Xunit

''' <summary>
''' The Application part's logic that needs no WPF type: a recent-documents entry, and the data it
''' ships (quick start guide, attribute suggestions, help pages) in the layout their readers expect.
''' The list itself (clsRecentDocuments) holds a WPF MenuItem and keeps UDContainers, and the
''' licence and the crash recovery open windows, so those are followed through the code, not run
''' here.
''' </summary>
Public Class ApplicationTests

    ''' <summary>
    ''' An entry as clsRecentDocument.ComponentString writes it: path, last change, open flag.
    ''' </summary>
    Private Shared Function Entry(szPath As String, dtModified As Date, szOpen As String) As String
        Return szPath & "¬|" & dtModified.ToString & "¬|" & szOpen
    End Function

    <Fact>
    Public Sub RecentDocumentEntryIsParsedAndWrittenBack()
        Dim dtModified As New Date(2024, 3, 9, 14, 30, 5)
        Dim szEntry As String = Entry("C:\Novels\The Long Road.few", dtModified, "1")

        Dim objRD As New clsRecentDocuments.clsRecentDocument(szEntry)

        Assert.Equal("C:\Novels\The Long Road.few", objRD.FilePath)
        Assert.Equal("The Long Road.few", objRD.FileName)
        Assert.Equal(dtModified, objRD.LastModified)
        Assert.True(objRD.isOpen)
        Assert.Equal(szEntry, objRD.ComponentString)
    End Sub

    ''' <summary>
    ''' The list's loader relies on this to stop at a damaged entry.
    ''' </summary>
    <Fact>
    Public Sub RecentDocumentEntryWithABadDateThrows()
        Assert.Throws(Of InvalidCastException)(Function() New clsRecentDocuments.clsRecentDocument("C:\Novels\Book.few¬|not a date¬|1"))
    End Sub

    ''' <summary>
    ''' Ticking the entry in the menu asks its owner to open the file; the entry is marked open only
    ''' when the document has been opened.
    ''' </summary>
    <Fact>
    Public Sub TickingARecentDocumentAsksToOpenItWithoutMarkingItOpen()
        Dim objRD As New clsRecentDocuments.clsRecentDocument(Entry("C:\Novels\Book.few", New Date(2024, 1, 2), "0"))
        Dim objAsked As clsRecentDocuments.clsRecentDocument = Nothing
        AddHandler objRD.FileOpenRequest, Sub(objSender As clsRecentDocuments.clsRecentDocument) objAsked = objSender

        objRD.IsOpenBound = True

        Assert.Same(objRD, objAsked)
        Assert.False(objRD.isOpen)
    End Sub

    ''' <summary>
    ''' GetResourceContentsFromEntryAssembly reads "<entry assembly name>.<file>" from the exe.
    ''' </summary>
    Private Shared Function ReadResource(szFile As String) As String
        Dim objAssembly As Assembly = GetType(clsRecentDocuments.clsRecentDocument).Assembly
        Dim objStream As Stream = objAssembly.GetManifestResourceStream(objAssembly.GetName().Name & "." & szFile)
        Assert.True(objStream IsNot Nothing, szFile & " is not a resource of the exe")
        Using objReader As New StreamReader(objStream)
            Return objReader.ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub QuickStartGuideBesideTheExeReadsAsADocument()
        ' modMain.szQuickStartGuide: the guide is copied beside the exe, and with it beside the tests.
        Dim szGuide As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Quick Start Guide.few")
        Dim objFX As New clsFromXML

        Assert.True(objFX.LoadFromFile(szGuide))
        Assert.Equal("Quick Start Guide", objFX.txtName)
        Dim objSections As Xml.XmlNodeList = objFX.objWritingNode.SelectNodes("Sections/Section")
        Assert.NotEmpty(objSections)
        For Each objSection As Xml.XmlNode In objSections
            ' UDSection.ReadFromXML needs the prose word count; the prose itself is RTF.
            Assert.True(IsNumeric(objSection.SelectSingleNode("Prose").Attributes("WordCount").Value))
            Assert.StartsWith("{\rtf1", objSection.SelectSingleNode("Prose/RTFProse").InnerText)
        Next
    End Sub

    ''' <summary>
    ''' dlgNewElement and ctlUDElement split the suggestions on CRLF and read each line as
    ''' "type~key", type 0-3 (General, Properties, Goods, Bads); the help panes load RTF pages.
    ''' </summary>
    <Fact>
    Public Sub SuggestionsAndHelpPagesAreResourcesOfTheExe()
        For Each szKind As String In {"Character", "Place", "Thing", "Event", "Twist"}
            Dim szLines() As String = Split(ReadResource(szKind & "AttributeSuggestions.txt"), vbCrLf)
            Assert.True(szLines.Length > 1)
            For Each szLine As String In szLines
                If szLine = "" Then Continue For
                Dim szPair() As String = Split(szLine, "~")
                Assert.Equal(2, szPair.Length)
                Assert.InRange(CInt(szPair(0)), 0, 3)
                Assert.NotEqual("", szPair(1))
            Next
            Assert.StartsWith("{\rtf1", ReadResource(LCase(szKind) & ".rtf"))
            Assert.StartsWith("{\rtf1", ReadResource(LCase(szKind) & "s.rtf"))
        Next
        Assert.StartsWith("{\rtf1", ReadResource("NoWeb.rtf"))
        Assert.StartsWith("{\rtf1", ReadResource("File_Procedures.rtf"))
    End Sub

End Class
