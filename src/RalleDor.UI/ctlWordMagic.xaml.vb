' Dictionary, thesaurus and rhyme lookup panel that builds its results as WPF text blocks inside
' spResults. Lookup drives everything: it lazily loads one clsWordDictionary through
' CheckLoadDictionary and clears the old results. It then appends a header, one block per meaning
' record and a block of rhyming words. Thesaurus and rhyming words are shown as hand-cursor text
' blocks whose click handler calls Lookup again with that word, so each click replaces the whole
' result list.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports RalleDor.Dictionary

Public Class ctlWordMagic

    ''' <summary>
    ''' Created by CheckLoadDictionary on first use and reused by later lookups; loading is
    ''' attempted again whenever isLoaded is False.
    ''' </summary>
    Dim objWordDictionary As clsWordDictionary

    Private Sub btLookup_Click(sender As Object, e As RoutedEventArgs) Handles btLookup.Click

        Lookup()
    End Sub

    Private Sub txtLookup_KeyDown(sender As Object, e As KeyEventArgs) Handles txtLookup.KeyDown

        If e.Key = Key.Enter Then

            Lookup()

        End If

    End Sub

    ''' <summary>
    ''' A non-empty szSearch replaces the box text first, which is how thesaurus and rhyme clicks
    ''' start a new search. With no argument the current box text is used, and an empty box does
    ''' nothing.
    ''' </summary>
    Public Sub Lookup(Optional szSearch As String = "")

        If szSearch <> "" Then txtLookup.Text = szSearch
        If txtLookup.Text = "" Then Exit Sub

        ' Selecting the text lets the user type a new word straight over the old one.
        txtLookup.SelectAll()
        txtLookup.Focus()

        spResults.Children.Clear()

        ' The dictionary is loaded only here, on the first real search; a failure leaves just an
        ' error line in the results.
        If CheckLoadDictionary() = False Then
            Dim objTextBlock As New TextBlock
            objTextBlock.Text = "Dictionary could not be loaded."
            spResults.Children.Add(objTextBlock)
            Exit Sub
        End If

        AddResultHeaderEntry("Dictionary and Thesaurus")

        Dim objCol As Collection = objWordDictionary.FindWordMeaningObjects(txtLookup.Text)
        ' When the exact word has no meanings, one retry drops its last character, e.g. "cats"
        ' becomes "cat". If that retry finds meanings, the box is updated so the rhyme search
        ' below also uses "cat". A one-character word is retried as an empty string.
        If objCol Is Nothing Then
            Dim szWord As String = txtLookup.Text.Substring(0, txtLookup.Text.Length - 1)
            objCol = objWordDictionary.FindWordMeaningObjects(szWord)
            If objCol IsNot Nothing Then txtLookup.Text = szWord
        End If
        If objCol Is Nothing Then
            Dim objTextBlock As New TextBlock
            objTextBlock.Text = "No records found."
            spResults.Children.Add(objTextBlock)
        Else
            For Each objMeaning As clsWordDictionary.clsMeaningFileRecord In objCol
                AddResultMeaningEntry(objMeaning)
            Next
        End If    

        ' Rhymes use the box text, which may be the shortened word from the retry above.
        Dim objRhyming As Collection = objWordDictionary.FindRhymingWords(txtLookup.Text)
        If objRhyming IsNot Nothing Then
            AddResultRhymingRecords(objRhyming)
        End If
    End Sub

    Private Sub AddResultHeaderEntry(szText As String)
        Dim objTextBlock As New TextBlock
        objTextBlock.Text = szText
        objTextBlock.Foreground = objTheme.MainFontBrush
        objTextBlock.FontWeight = FontWeights.Bold
        spResults.Children.Add(objTextBlock)
    End Sub

    Private Sub AddResultMeaningEntry(objMeaning As clsWordDictionary.clsMeaningFileRecord)
        Dim szList() As String
        Dim objTheslist As New List(Of String)
        Dim objText1 As New TextBlock

        objText1.TextWrapping = TextWrapping.Wrap

        szList = Split(objMeaning.FormatAsText, vbCrLf)

        objText1.Inlines.Add(vbCrLf)
        If szList.Length > 0 Then objText1.Inlines.Add(GetInlineTextBox(szList(0), FontWeights.SemiBold, True))

        objText1.Inlines.Add(vbCrLf)
        If szList.Length > 1 Then
            ' Each "¬" in the sample is shown as a double quote.
            Dim szUseSample As String = Replace(szList(1), "¬", Chr(34))
            objText1.Inlines.Add(GetInlineTextBox(szUseSample, FontWeights.Normal, True))
        End If

        If szList.Length > 3 Then
            Dim objSplit() As String = Split(szList(3), ",")   ' Thesaurus
            For Each szThes In objSplit
                szThes = Trim(szThes)
                ' The list is also filled by AddThesaurusWords, so a word found in both this
                ' record and a similar record appears once, in first-seen order.
                If objTheslist.Contains(szThes) = False Then objTheslist.Add(szThes)
            Next
        End If

        For Each objSimilarRecord As clsWordDictionary.clsMeaningFileRecord In objMeaning.objSimilarWordRecords
            AddThesaurusWords(objSimilarRecord, objTheslist)
        Next

        If objTheslist.Count > 0 Then
            objText1.Inlines.Add(vbCrLf)
            objText1.Inlines.Add(GetInlineTextBox("Thesaurus: ", FontWeights.SemiBold, True))
            For intItem As Integer = 0 To objTheslist.Count - 1
                If intItem > 0 Then objText1.Inlines.Add(", ")
                ' Each word is its own TextBlock with a hand cursor; clicking it looks that word
                ' up.
                Dim objHyperLink As TextBlock = GetInlineTextBox(objTheslist(intItem), FontWeights.Normal, False, , True)
                AddHandler objHyperLink.MouseLeftButtonDown, AddressOf HyperlinkClicked
                objText1.Inlines.Add(objHyperLink)
            Next
        End If

        spResults.Children.Add(objText1)

    End Sub

    ''' <summary>
    ''' szWords is a comma list whose items may carry a bracketed suffix, e.g. "glad (adj), happy"
    ''' yields "glad" and "happy". Words already in objThes are not added again.
    ''' </summary>
    Private Sub AddThesaurusWords(objWord As clsWordDictionary.clsMeaningFileRecord, ByRef objThes As List(Of String))
        Dim szW As String = objWord.szWords
        Dim szw2() As String
        Dim szWord As String

        Dim szList() As String = szW.Split(","c)
        For Each szWord In szList
            szw2 = szWord.Split("("c)
            szWord = szw2(0)
            szWord = szWord.Trim
            If objThes.Contains(szWord) = False Then objThes.Add(szWord)
        Next
    End Sub


    Private Sub AddResultRhymingRecords(objRhyming As Collection)
        Dim objText1 As New TextBlock
        Dim szRhym As String
        Dim objList As New List(Of String)

        objText1.TextWrapping = TextWrapping.Wrap

        ' The leading line break separates this header from the meaning blocks above it.
        AddResultHeaderEntry(vbCrLf & "Rhyming Words")

        ' Duplicates are removed while keeping the order the dictionary returned.
        For Each szRhym In objRhyming
            If objList.Contains(szRhym) = False Then objList.Add(szRhym)
        Next

        objText1.TextWrapping = TextWrapping.Wrap

        For intItem As Integer = 0 To objList.Count - 1
            If intItem > 0 Then objText1.Inlines.Add(", ")
            Dim objHyperLink As TextBlock = GetInlineTextBox(objList(intItem), FontWeights.Normal, False, , True)
            AddHandler objHyperLink.MouseLeftButtonDown, AddressOf HyperlinkClicked
            objText1.Inlines.Add(objHyperLink)
        Next

        spResults.Children.Add(objText1)

    End Sub

    ''' <summary>
    ''' Builds the inline pieces used inside result blocks. bHyperlink only sets the hand cursor;
    ''' callers attach the click handler themselves.
    ''' </summary>
    Private Function GetInlineTextBox(szText As String, FontWeight As FontWeight, bItalic As Boolean, Optional bMainFontColor As Boolean = False, Optional bHyperlink As Boolean = False) As TextBlock
        Dim objTextBlock As New TextBlock

        objTextBlock.Margin = New Thickness(0)
        objTextBlock.Padding = New Thickness(0)
        objTextBlock.TextWrapping = TextWrapping.Wrap
        objTextBlock.Text = szText
        objTextBlock.FontWeight = FontWeight

        If bItalic = True Then objTextBlock.FontStyle = FontStyles.Italic
        If bMainFontColor = True Then objTextBlock.Foreground = objTheme.MainFontBrush
        If bHyperlink = True Then objTextBlock.Cursor = Cursors.Hand

        Return objTextBlock
    End Function

    Private Sub HyperlinkClicked(sender As Object, e As RoutedEventArgs)
        ' Any failure, such as a sender that is not a TextBlock, is ignored, so a click never
        ' surfaces an error.
        Try
            Dim objTextBlock As TextBlock = DirectCast(sender, TextBlock)
            Lookup(objTextBlock.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the dictionary is already loaded, otherwise the result of Load. An
    ''' exception during creation or loading returns False after hiding the busy indicator, so it is
    ''' not left showing.
    ''' </summary>
    Public Function CheckLoadDictionary() As Boolean
        Try
            If objWordDictionary Is Nothing Then objWordDictionary = New clsWordDictionary
            If objWordDictionary.isLoaded = False Then
                BusyIndicator.ShowBusyIndicator(True, "Loading Dictionary", Nothing)
                Dim boResult As Boolean = objWordDictionary.Load
                BusyIndicator.ShowBusyIndicator(False, "", Nothing)
                Return boResult
            End If
            Return True
        Catch ex As Exception
            BusyIndicator.ShowBusyIndicator(False, "", Nothing)
        End Try
        Return False
    End Function

End Class
