Imports RalleDor.UI
Imports Xunit

''' <summary>
''' A web page thought takes its label from the domain of the chosen address.
''' </summary>
Public Class BrowserTests

    <Fact>
    Public Sub DomainOfAURLIgnoresTheCaseOfTheHost()
        Assert.Equal("example.com", modBrowser.BrowserGetDomainFromURL("http://www.example.com/page"))
        Assert.Equal("Example.com", modBrowser.BrowserGetDomainFromURL("http://WWW.Example.com/Page"))
    End Sub

End Class
