' Reads the main document part of a .docx package and builds one FlowDocument with one paragraph
' for each w:p element, each paragraph holding all of its text as a single run. Font family and
' size for that run come from the first rFonts and sz elements under the paragraph properties. The
' document is returned as the only item of a list.
Imports Ionic.Zip
Imports System.Windows

Imports System.IO.Packaging
Imports System.Xml.Linq


Public Class clsDocxImporter
    Inherits clsImporterBase

    Public Function GetFlowDocumentFromDOCXFile(ByVal szFilename As String) As List(Of System.Windows.Documents.FlowDocument)

        Dim fdReturn As New System.Windows.Documents.FlowDocument

        Dim xdoc As XElement = Nothing
        Try
			Dim objPackage     As Package            '//System.IO.Packaging
			Dim partUri     As Uri
			Dim documentPart As PackagePart
			objPackage = Package.Open(szFilename)
			Using objPackage
				partUri = New Uri("/word/document.xml", UriKind.Relative)
				documentPart = objPackage.GetPart(partUri)
				Using srDocument As New IO.StreamReader(documentPart.GetStream)
					xdoc = XElement.Load(srDocument)
				End Using
			End Using
		Catch ex As Exception
			' Any failure opening the package or reading word/document.xml returns Nothing instead
			' of a list, so callers must check for it.
			Return Nothing
		End Try

		Dim wordmlns = CType("http://schemas.openxmlformats.org/wordprocessingml/2006/main", XNamespace)

		Dim enumeratedData = From paragraphs In xdoc.Descendants(wordmlns + "p")

		For Each p In enumeratedData

			Dim enumeratedParagraphData = From properties In p.Descendants(wordmlns + "pPr")
			' Only the first attribute of the first rFonts element is used, whichever attribute
			' the XML lists first.
			Dim enumeratedFontData = (From fontdef In enumeratedParagraphData.Descendants(wordmlns + "rFonts") Select fontdef.FirstAttribute).FirstOrDefault
			Dim enumeratedFontSizeData = (From fontdef In enumeratedParagraphData.Descendants(wordmlns + "sz") Select fontdef.FirstAttribute).FirstOrDefault

			Dim fdParagraph As New System.Windows.Documents.Paragraph
			' XElement.Value joins the text of every descendant, so run-level formatting and
			' breaks inside the paragraph are lost.
			Dim fdRun As New System.Windows.Documents.Run(p.Value)

			If enumeratedFontData IsNot Nothing Then
				Dim converter As New Windows.Media.FontFamilyConverter
				fdRun.FontFamily = converter.ConvertFrom(enumeratedFontData.Value)
			End If

			If enumeratedFontSizeData IsNot Nothing Then
				' sz is in half-points: halve for points, then scale to WPF units at 96 per 72,
				' e.g. 24 → 12 pt → 16.
				fdRun.FontSize = Double.Parse(enumeratedFontSizeData.Value) / 2 * 96 / 72
			End If

			fdParagraph.Inlines.Add(fdRun)

			fdReturn.Blocks.Add(fdParagraph)

		Next

		Dim lstReturn As New List(Of System.Windows.Documents.FlowDocument)
		lstReturn.Add(fdReturn)

		Return lstReturn

	End Function

End Class
