' Importers that turn a Word (docx), RTF or plain-text file into a new UDContainer named "Imported
' " plus the file name, with the content placed in its writing as sections. Each ImportFromFile
' catches any exception and returns Nothing, so Nothing means the import failed.
' clsRestrictedConveyor only sets the module-wide bRestricted flag.
Option Explicit On


Public Class clsDocConverterDocx

    ' FORMAT:
    ' + writing.Imported:"XXXXX"
    '   + file path
    ' + prose
    '   + [Sxxxx] "Imported"
    '       xxxxx = converted font/styles
    Public Function ImportFromFile(szFilePath As String) As UDContainer
        Try
            Dim objUDoc As New UDContainer
            ' InStrRev is 1-based but Substring is 0-based, so the result is the text after the
            ' last backslash. For "C:\docs\a.docx", InStrRev gives 8 and Substring(8) gives
            ' "a.docx". With no backslash, InStrRev gives 0 and the whole path is kept.
            Dim iFind = InStrRev(szFilePath, "\")
            objUDoc.txtName = "Imported " & szFilePath.Substring(iFind)
            Dim objDocxImporter = New RalleDor.Documents.clsDocxImporter
            Dim FDoc = objDocxImporter.GetFlowDocumentFromDOCXFile(szFilePath)
            If FDoc IsNot Nothing Then
                ' Each flow document the importer returns becomes its own "Imported" section. If
                ' it returns Nothing, the container comes back with no sections.
                For Each objFD In FDoc
                    objUDoc.objWriting.AddNewSection("Imported", objFD)
                Next
            End If
            Return objUDoc
        Catch pEx As Exception

        End Try
        Return Nothing
    End Function
End Class

Public Class clsDocConverterRTF

    Public Function ImportFromFile(szFilePath As String) As UDContainer
        Try
            Using objFileStream = New System.IO.FileStream(szFilePath, IO.FileMode.Open)
                If objFileStream Is Nothing Then Return Nothing
                Dim FDoc As New System.Windows.Documents.FlowDocument
                Dim tr As New System.Windows.Documents.TextRange(FDoc.ContentStart, FDoc.ContentEnd)
                ' Loading into a range spanning the empty document fills it with the parsed RTF.
                ' The Using block closes the file on every exit.
                tr.Load(objFileStream, System.Windows.DataFormats.Rtf)
                Dim objUDoc As New UDContainer
                Dim iFind = InStrRev(szFilePath, "\")
                objUDoc.txtName = "Imported " & szFilePath.Substring(iFind)
                objUDoc.objWriting.AddNewSection("Imported RTF", FDoc)
                Return objUDoc
            End Using
        Catch pEx As Exception

        End Try
        Return Nothing
    End Function
End Class

' FORMAT:
' + writing.Imported:"XXXXX"
'   + file path
' + prose
'   + [Sxxxx] "Imported"
'       xxxxx = "Imported Data
Public Class clsDocConverterText
    Public Function ImportFromFile(szFilePath As String) As UDContainer
        Try
            Dim objRichTextBox = New System.Windows.Forms.RichTextBox
            objRichTextBox.LoadFile(szFilePath, System.Windows.Forms.RichTextBoxStreamType.PlainText)
            Dim objUDoc As New UDContainer
            Dim iFind = InStrRev(szFilePath, "\")
            objUDoc.txtName = "Imported " & szFilePath.Substring(iFind)
            ' Loading as PlainText and reading back Rtf hands the section the text as an RTF
            ' string rather than a FlowDocument.
            objUDoc.objWriting.AddNewSection("Imported Text", objRichTextBox.Rtf)
            Return objUDoc
        Catch pEx As Exception

        End Try
        Return Nothing
    End Function

    Public Function ExportToTextFile(UDoc As UDContainer, szFilePath As String) As Boolean
        Return True
    End Function
End Class
Public Class clsRestrictedConveyor
    Public Sub New(Restricted As Boolean)
        bRestricted = Restricted
    End Sub
End Class
