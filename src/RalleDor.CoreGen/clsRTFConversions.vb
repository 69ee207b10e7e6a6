''' <summary>
''' Converts between RTF and plain text, and edits RTF, by loading the input into a new hidden
''' RichTextBox, changing its text or selection, and reading back its Rtf property. Both
''' search-and-replace methods act only on the first occurrence of the search string in the
''' control's plain text. Image replacement goes through the system clipboard and then restores the
''' data object the clipboard held before. Comparison and word counting both build on
''' ConvertRTFToText.
''' </summary>
Public Class clsRTFConversions
    Public Function ConvertRTFToText(ByVal szRTF As String) As String
        Try
            Dim szText As String
            Dim RTF As New System.Windows.Forms.RichTextBox
            ' If the control throws, for example on input it cannot read as RTF, the caller gets
            ' an empty string instead of an exception.
            RTF.Rtf = szRTF
            szText = RTF.Text
            Return szText
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function ConvertTextToRTF(ByVal szText As String, Optional ByVal DesiredFont As System.Drawing.Font = Nothing) As String
        Dim RTF As New System.Windows.Forms.RichTextBox
        If DesiredFont Is Nothing Then
            DesiredFont = New System.Drawing.Font("Segoe UI", 10)
        End If
        ' The font is set before the text so that all of the text is written in it.
        RTF.Font = DesiredFont
        RTF.Text = szText
        Return RTF.Rtf
    End Function
    Public Function SearchReplaceStringWithImage(ByVal szRTF As String, ByVal szFind As String, ByVal byImage As Byte(), ByVal iWidth As Integer) As String
        Dim iStart As Integer
        Dim bChange As Boolean
        Dim ioData As Object
        Dim ms As New System.IO.MemoryStream(byImage)
        Dim img As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
        Dim fRatio As Single
        ' Width divided by height; for example, a 400x200 image with iWidth 100 gives a ratio of 2
        ' and a scaled bitmap of 100x50.
        fRatio = img.Width / img.Height
        Dim scaledBitMap As New System.Drawing.Bitmap(img, iWidth, CInt(iWidth / fRatio))
        img.Dispose()
        ms.Dispose()
        img = scaledBitMap
        Dim RTF As New System.Windows.Forms.RichTextBox
        RTF.Rtf = szRTF
        ' InStr is 1-based and returns 0 when the string is not found, so iStart - 1 gives the
        ' 0-based index that Select needs.
        iStart = InStr(RTF.Text, szFind)
        If iStart = 0 Then
            img.Dispose()
            Return RTF.Rtf
        End If
        RTF.Select(iStart - 1, szFind.Length)
        ' Keeps the current clipboard contents so they can be restored after the image is pasted
        ' over the selection.
        ioData = System.Windows.Forms.Clipboard.GetDataObject
        System.Windows.Forms.Clipboard.SetImage(img)
        RTF.Paste()
        img.Dispose()
        If Not ioData Is Nothing Then
            System.Windows.Forms.Clipboard.SetDataObject(ioData)
        End If
        Return RTF.Rtf

    End Function
    Public Function SearchReplaceStringWithBoldTags(ByVal szRTF As String, ByVal szFind As String, ByVal szReplace As String) As String
        Dim RTF As New System.Windows.Forms.RichTextBox
        RTF.Rtf = szRTF
        Dim iStart As Integer = InStr(RTF.Text, szFind)
        If iStart = 0 Then
            Return RTF.Rtf
        End If
        RTF.Select(iStart - 1, szFind.Length)
        RTF.SelectedText = szReplace

        Dim iStartBTagStart As Integer
        Dim iStartBTagEnd As Integer

        ' The tag search starts just before the replaced text, and the loop continues only while a
        ' closing tag falls inside the replaced range.
        iStartBTagStart = InStr(Math.Max(iStart - 1, 1), RTF.Text, "<b>")
        iStartBTagEnd = InStr(Math.Max(iStart - 1, 1), RTF.Text, "</b>")
        Do While iStartBTagStart > 0 And iStartBTagEnd > 0 And iStartBTagEnd < szReplace.Length + iStart
            ' The selection starts at the opening tag and ends just before the closing tag, so the
            ' "<b>" characters are bolded too and are removed afterwards.
            RTF.Select(iStartBTagStart - 1, iStartBTagEnd - iStartBTagStart)
            RTF.SelectionFont = New System.Drawing.Font(RTF.SelectionFont, System.Drawing.FontStyle.Bold)
            iStartBTagStart = InStr(iStartBTagEnd, RTF.Text, "<b>")
            If iStartBTagStart > 0 Then
                iStartBTagEnd = InStr(iStartBTagStart, RTF.Text, "</b>")
            End If
        Loop

        ' Tags are stripped only from the RTF of the replaced range, with each tag kind removed
        ' after reselecting the range.
        RTF.Select(iStart - 1, szReplace.Length)
        RTF.SelectedRtf = Replace(RTF.SelectedRtf, "<b>", "")
        RTF.Select(iStart - 1, szReplace.Length)
        RTF.SelectedRtf = Replace(RTF.SelectedRtf, "</b>", "")
        Return RTF.Rtf
    End Function
    Public Function IsRTFTextContentTheSame(ByVal szRTF1 As String, ByVal szRTF2 As String) As Boolean
        ' Only the plain text is compared, so two inputs that differ only in formatting count as
        ' the same.
        Return ConvertRTFToText(szRTF1) = ConvertRTFToText(szRTF2)
    End Function
    Public Function GetWordCount(ByVal szRTF As String) As Integer
        Dim arWords() As String
        Dim iCount As Integer
        Dim szTempText As String

        szTempText = ConvertRTFToText(szRTF)

        ' Line breaks and the punctuation below become spaces so that they split words; for
        ' example, "end-to-end, done." counts 4 words.
        szTempText = Replace(szTempText, vbCrLf, " ")
        szTempText = Replace(szTempText, vbLf, " ")
        szTempText = Replace(szTempText, vbCr, " ")
        szTempText = Replace(szTempText, ".", " ")
        szTempText = Replace(szTempText, ",", " ")
        szTempText = Replace(szTempText, ":", " ")
        szTempText = Replace(szTempText, ";", " ")
        szTempText = Replace(szTempText, "-", " ")

        arWords = Split(szTempText, " ")
        iCount = 0
        For Each szWord As String In arWords
            ' Skips the empty pieces that Split produces between consecutive separators.
            If Trim(szWord).Length > 0 Then
                iCount = iCount + 1
            End If
        Next
        Return iCount
    End Function
End Class
