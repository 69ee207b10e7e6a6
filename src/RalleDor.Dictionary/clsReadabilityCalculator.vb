' Computes word, sentence and letter counts for a text and derives six readability scores from
' them, storing every result in public fields rather than returning them. CalculateFromRTF first
' converts RTF to plain text, and both entry points end in mfn_Calculate. That method relies on
' clsWordCount for splitting words and on mfn_GetWordSyllablesCount for a vowel-group syllable
' estimate. The fields are meaningful only after a call returns True. On an exception the method
' returns False, and the fields assigned before the failure keep their new values.
Imports System.Text.RegularExpressions

Public Class clsReadabilityCalculator

    Public sAverageWordsPerSentance As Single
    Public sAverageSyllablesPerWord As Single
    Public dPercentageWordsWith3Syllables As Single
    Public iSentanceCount As Integer
    Public iWordCount As Integer
    Public iLetterCount As Integer

    Public sFleschKincaidReadingEase As Single
    Public sFleschKincaidGradeLevel As Single
    Public sGunningFogScore As Single
    Public sColemanLiauIndex As Single
    Public sSmogIndex As Single
    Public sAutomatedIndex As Single

    Public Function CalculateFromRTF(ByVal szRTF As String) As Integer
        Dim objConv As New CoreGen.clsRTFConversions
        Dim szText As String = objConv.ConvertRTFToText(szRTF)
        Return CalculateFromText(szText)
    End Function


    Public Function CalculateFromText(ByVal szText As String) As Boolean
        Return mfn_Calculate(szText)
    End Function

    Private Function mfn_Calculate(ByVal m_szText As String) As Boolean

        Try

            Dim dblTemp As Double


            ' Zero counts are raised to 1 so that none of the divisions below can divide by zero;
            ' empty text therefore scores as one word in one sentence.
            Dim objWC As New clsWordCount
            iWordCount = objWC.GetWordCountNow(m_szText)
            If iWordCount = 0 Then iWordCount = 1

            ' Sentences are counted by periods: "Hi. Go." splits into three parts, giving 2. Text
            ' with no period counts as one sentence.
            iSentanceCount = m_szText.Split("."c).Length - 1
            If iSentanceCount <= 0 Then iSentanceCount = 1

            Dim sTempSentance As String = m_szText 'only used for deriving letter count
            ' Letters are whatever remains after removing spaces, CR-LF pairs, tabs and the
            ' punctuation that clsWordCount treats as separators, so digits and other symbols
            ' count as letters.
            sTempSentance = Replace(sTempSentance, " ", "")
            sTempSentance = Replace(sTempSentance, vbCrLf, "")
            sTempSentance = Replace(sTempSentance, vbTab, "")
            sTempSentance = Replace(sTempSentance, ".", "")
            sTempSentance = Replace(sTempSentance, ",", "")
            sTempSentance = Replace(sTempSentance, ":", "")
            sTempSentance = Replace(sTempSentance, ";", "")
            sTempSentance = Replace(sTempSentance, "-", "")
            iLetterCount = Len(sTempSentance)
            If iLetterCount = 0 Then iLetterCount = 1

            'FleschKincaid -------------------------------------------------
            sAverageWordsPerSentance = iWordCount / iSentanceCount

            Dim iSyllables As Integer = 0
            ' Syllables are summed over the same word list that GetWordCountNow counted, so the
            ' per-word averages use matching totals.
            Dim vecWords As List(Of String) = objWC.GetWordsAsArray(m_szText)
            Dim sWord As String
            Dim iWordsWith3OrMore As Integer = 0
            Dim iWordSyllables As Integer
            For Each sWord In vecWords
                iWordSyllables = mfn_GetWordSyllablesCount(sWord)
                iSyllables += iWordSyllables
                If iWordSyllables >= 3 Then iWordsWith3OrMore += 1
            Next
            sAverageSyllablesPerWord = iSyllables / iWordCount
            dPercentageWordsWith3Syllables = (iWordsWith3OrMore / iWordCount) * 100


            dblTemp = 0
            ' With 10 words, 1 sentence and 15 syllables, the averages are 10 and 1.5, giving
            ' 206.835 - 10.15 - 126.9 = 69.785, which is stored rounded to one decimal.
            dblTemp = 206.835 - (1.015 * sAverageWordsPerSentance) - (84.6 * sAverageSyllablesPerWord)
            sFleschKincaidReadingEase = Math.Round(dblTemp, 1)

            ' With the same text, 3.9 + 17.7 - 15.59 = 6.01 is stored as 6.0.
            dblTemp = (0.39 * sAverageWordsPerSentance) + (11.8 * sAverageSyllablesPerWord) - 15.59
            sFleschKincaidGradeLevel = Math.Round(dblTemp, 1)


            dblTemp = (sAverageWordsPerSentance + dPercentageWordsWith3Syllables) * 0.4
            sGunningFogScore = Math.Round(dblTemp, 1)

            ' Uses letters per word and sentences per 100 words, both taken from the clamped
            ' counts above.
            dblTemp = (5.89 * (iLetterCount / iWordCount)) - (0.3 * ((iSentanceCount / iWordCount) * 100)) - 15.8
            sColemanLiauIndex = Math.Round(dblTemp, 1)

            ' Scales the polysyllable count to a 30-sentence sample. For example, 6 such words in
            ' 3 sentences gives sqrt(60) ≈ 7.75, and 1.043 * 7.75 + 3.1291 ≈ 11.2.
            dblTemp = 1.043 * Math.Sqrt(iWordsWith3OrMore * (30 / iSentanceCount)) + 3.1291
            sSmogIndex = Math.Round(dblTemp, 1)

            dblTemp = (4.71 * (iLetterCount / iWordCount)) + (0.5 * (iWordCount / iSentanceCount)) - 21.43
            sAutomatedIndex = Math.Round(dblTemp, 1)


            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Estimates syllables by counting runs of vowels, with y counted as a vowel. It takes one off
    ''' for a final e that follows a vowel-consonant pair. For example, "make" has the runs "a" and
    ''' "e" for 2, minus 1 gives 1; "the" stays at 1 because no vowel comes before its h.
    ''' </summary>
    Private Function mfn_GetWordSyllablesCount(ByVal szWord As String) As Integer

        szWord = szWord.ToLower.Trim

        Dim match As String = "[aeiouy]+"
        Dim iCount As Integer = Regex.Matches(szWord, match).Count

        If (szWord.EndsWith("e")) AndAlso (Regex.IsMatch(szWord, "[aeiouy][^aeiouy]e$")) Then iCount -= 1

        ' Words without vowels, such as numbers, still count as one syllable.
        If iCount < 1 Then iCount = 1

        Return iCount
    End Function

End Class
