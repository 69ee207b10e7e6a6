' A words panel that hands a looked-up word to both the dictionary and the find/replace parts, and
' passes find and replace requests from objFindReplace on to its host unchanged.
Imports System.Windows.Controls
Imports System.Windows

Partial Public Class ctlWords
    ''' <summary>
    ''' The same word is looked up in objWordMagic and placed in objFindReplace as the search text.
    ''' </summary>
    Public Sub DictionaryLookup(ByVal szWord As String)
        objWordMagic.Lookup(szWord)
        objFindReplace.SetFind(szWord)
    End Sub

    Public Event FindRequest(ByVal szFind As String, ByVal bBackward As Boolean, ByVal bAllSections As Boolean, ByVal bCaseSensitive As Boolean)

    Public Event FindReplaceRequest(ByVal szFind As String, ByVal szReplace As String, ByVal bReplaceAll As Boolean, ByVal bAllSections As Boolean, ByVal bCaseSensitive As Boolean)

    ''' <summary>
    ''' Relays the request with its arguments in the same order, so the host, not this control, does
    ''' the search.
    ''' </summary>
    Private Sub objFindReplace_FindRequest(ByVal szFind As String, ByVal bBackward As Boolean, ByVal bAllSections As Boolean, ByVal bCaseSensitive As Boolean) Handles objFindReplace.FindRequest
        RaiseEvent FindRequest(szFind, bBackward, bAllSections, bCaseSensitive)
    End Sub

    Private Sub objFindReplace_FindReplaceRequest(ByVal szFind As String, ByVal szReplace As String, ByVal bReplaceAll As Boolean, ByVal bAllSections As Boolean, ByVal bCaseSensitive As Boolean) Handles objFindReplace.FindReplaceRequest
        RaiseEvent FindReplaceRequest(szFind, szReplace, bReplaceAll, bAllSections, bCaseSensitive)
    End Sub

End Class
