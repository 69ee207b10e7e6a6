' Fills two WPF list boxes from a word dictionary and passes the user's double-clicked pick back
' to the host through the SelectionMade event. Search clears both lists and uses _CheckDictionary
' to create and load the shared dictionary held in modMain. It then fills the thesaurus list from
' meaning records and their similar-word records, and the result list from rhyming words. Both
' lists skip duplicate entries and are sorted ascending by item text. Double-clicking an item in
' either list raises SelectionMade with that item's text.
Imports System.ComponentModel
Imports System.Windows.Controls
Public Class WordMagic

    ''' <summary>
    ''' Raised with the Content text of the double-clicked item from either list.
    ''' </summary>
    Public Event SelectionMade(ByVal szSel As String)


    ''' <summary>
    ''' Returns False only when the dictionary can't be made ready. A search that finds no meanings
    ''' or rhymes still returns True, with empty lists. Both lists are cleared first, so a failed
    ''' search never leaves results from the previous one on screen.
    ''' </summary>
    Public Function Search(ByVal szSearch As String, ByRef objWordDictionary As clsWordDictionary) As Boolean

        ThesaurusList.Items.Clear()
        ResultList.Items.Clear()

        Dim bLoaded As Boolean = _CheckDictionary()
        If Not bLoaded Then
            SetBusy(False)
            Return False
        End If

        Dim vecThes As Collection = objWordDictionary.FindWordMeaningObjects(szSearch)

        If vecThes IsNot Nothing Then
            For Each objMeaning As clsWordDictionary.clsMeaningFileRecord In vecThes
                AddToThesaurus(objMeaning)

                ' Words from records listed as similar to this meaning go into the same list, so
                ' related senses show up together.
                For Each objMeaning2 As clsWordDictionary.clsMeaningFileRecord In objMeaning.objSimilarWordRecords
                    AddToThesaurus(objMeaning2)
                Next
                ThesaurusList.Items.SortDescriptions.Add(New System.ComponentModel.SortDescription("Content", ListSortDirection.Ascending))
            Next
        End If

        Dim vecRhyme As Collection = objWordDictionary.FindRhymingWords(szSearch)
        If vecRhyme IsNot Nothing Then

            For Each s As String In vecRhyme

                ' Linear scan of the items already added, so each rhyme appears once even if the
                ' dictionary returns it more than once.
                If ResultList.Items.Cast(Of ListBoxItem)().Any(Function(x) CStr(x.Content) = s) Then Continue For
                Dim itm As New ListBoxItem
                itm.Content = s
                ResultList.Items.Add(itm)
            Next

            ResultList.Items.SortDescriptions.Add(New System.ComponentModel.SortDescription("Content", ListSortDirection.Ascending))
        End If


        Return True

    End Function

    ''' <summary>
    ''' Creates the shared modMain dictionary on first use and loads it only if it isn't loaded yet.
    ''' A failed Load or any exception gives False.
    ''' </summary>
    Public Function _CheckDictionary(Optional bLoad As Boolean = True) As Boolean

        Try
            If modMain.objWordDictionary Is Nothing Then modMain.objWordDictionary = New clsWordDictionary
            If Not modMain.objWordDictionary.isLoaded Then
                If Not modMain.objWordDictionary.Load() Then Return False
            End If

            Return True
        Catch ex As Exception

        End Try
        Return False
    End Function

    Private Sub ResultList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ResultList.MouseDoubleClick
        If ResultList.SelectedItem IsNot Nothing Then
            RaiseEvent SelectionMade(ResultList.SelectedItem.Content)
        End If
    End Sub

    Private Sub ThesaurusList_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles ThesaurusList.MouseDoubleClick
        If ThesaurusList.SelectedItem IsNot Nothing Then
            RaiseEvent SelectionMade(ThesaurusList.SelectedItem.Content)
        End If
    End Sub


    Private Sub AddToThesaurus(ByVal objMeaning As clsWordDictionary.clsMeaningFileRecord)

        ' szWords is a comma-separated word list, and each word may carry a parenthesised note,
        ' which is cut off below. For example, "big (informal), large" becomes the items "big" and
        ' "large". szMeanings is split on semicolons, and only its first meaning goes into the
        ' tooltip.
        Dim aszWordsMaster As String() = objMeaning.szWords.Split(",")
        Dim aszMeaningsMaster As String() = objMeaning.szMeanings.Split(";")

        Dim szToolTip As String = objMeaning.szFullType & " (" & aszMeaningsMaster(0) & ")"
        For Each sWord2 As String In aszWordsMaster
            Dim aTemp As String() = sWord2.Split("(")
            sWord2 = aTemp(0)

            sWord2 = sWord2.Trim
            ' Blank entries and words already in the list are skipped, so the first record that
            ' contributes a word decides its tooltip.
            If Not isThesaurusContains(sWord2) And sWord2 <> "" Then
                Dim itm As New ListBoxItem
                itm.Content = sWord2
                itm.Tag = sWord2
                itm.ToolTip = szToolTip
                ThesaurusList.Items.Add(itm)

            End If
        Next

    End Sub

    ''' <summary>
    ''' Linear scan comparing each item's Content with the word; AddToThesaurus uses it to keep
    ''' entries unique.
    ''' </summary>
    Private Function isThesaurusContains(ByVal szWord As String) As Boolean
        For Each itmX As ListBoxItem In ThesaurusList.Items
            If itmX.Content = szWord Then
                Return True
            End If
        Next
        Return False
    End Function


End Class
