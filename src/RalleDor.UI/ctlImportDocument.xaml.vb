' A RichTextBox that loads an RTF document from an embedded resource named by ResourceFile when it
' is loaded, and raises HyperlinkClicked with a clicked link's target as written. SetContent is
' public, so calling it again after ResourceFile changes reloads the content.
Imports RalleDor.DataModel
Imports RalleDor.Dictionary
Imports RalleDor.Documents
Imports System.Printing

Public Class clsSimpleHelpViewer
    Inherits System.Windows.Controls.RichTextBox

    Public Property ResourceFile As String

    Private Sub ctlSimpleHelpViewer_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded

        Call SetContent()

    End Sub

    ''' <summary>
    ''' The method returns without touching Document when ResourceFile is Nothing or empty, when the
    ''' resource is not found, or when any step throws, because the Catch swallows the error.
    ''' </summary>
    Public Sub SetContent()

        Try

            If ResourceFile Is Nothing = True Then

                Exit Sub

            End If

            If ResourceFile = "" Then

                Exit Sub

            End If

            Dim objFlowDoc As Windows.Documents.FlowDocument
            Dim objEncoder As System.Text.ASCIIEncoding
            Dim objMemStream As System.IO.MemoryStream
            Dim objTextRange As System.Windows.Documents.TextRange

            Dim szContents As String = modMain.GetResourceContentsFromEntryAssembly(ResourceFile)

            If szContents Is Nothing Then

                Exit Sub

            End If

            objFlowDoc = New Windows.Documents.FlowDocument

            objEncoder = New System.Text.ASCIIEncoding

            ' RTF is a 7-bit text format that writes other characters as escapes, so ASCII bytes
            ' are enough for the RTF loader.
            objMemStream = New System.IO.MemoryStream(objEncoder.GetBytes(szContents))

            If objMemStream Is Nothing = True Then

                Exit Sub

            End If

            objTextRange = New System.Windows.Documents.TextRange(objFlowDoc.ContentStart, objFlowDoc.ContentEnd)

            ' The range spans the whole new, empty document, so loading fills it completely.
            ' Document is assigned only after this succeeds, so a failed parse leaves the old
            ' content in place.
            objTextRange.Load(objMemStream, System.Windows.DataFormats.Rtf)

            Document = objFlowDoc

        Catch ex As Exception


        End Try

    End Sub

    Public Event HyperlinkClicked(ByVal szHyperlink As String)

    Private Sub HyperlinkClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        ' CType throws if the event source is not a Hyperlink.
        Dim objLink As System.Windows.Documents.Hyperlink = CType(e.Source, System.Windows.Documents.Hyperlink)

        Dim objUri As System.Uri = objLink.NavigateUri

        ' OriginalString gives the link exactly as it was written, not the normalized URI form.
        RaiseEvent HyperlinkClicked(objUri.OriginalString)

    End Sub

End Class
