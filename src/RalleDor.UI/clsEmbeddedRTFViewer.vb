' A RichTextBox that shows RTF text stored as an embedded resource of the entry assembly and
' reports hyperlink clicks to its owner. The caller sets ResourceFile, then calls SetContent,
' which reads the resource as a string, loads it as RTF into a new FlowDocument and only then
' swaps it in as Document. HyperlinkClick raises HyperlinkClicked with the link's URI string.
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.IO
Imports System.Text
Imports System.Reflection


Public Class clsEmbeddedRTFViewer
    Inherits RichTextBox

    Private _ResourceFile As String
    Public Property ResourceFile() As String
        Get
            Return _ResourceFile
        End Get
        Set(ByVal value As String)
            _ResourceFile = value
        End Set
    End Property

    ''' <summary>
    ''' Exits quietly when ResourceFile is Nothing or empty; any exception from the lookup or RTF
    ''' parsing is swallowed, so the previously shown Document stays in place.
    ''' </summary>
    Public Sub SetContent()
        Try
            If ResourceFile Is Nothing Then Exit Sub
            If ResourceFile = "" Then Exit Sub
            Dim s As String = GetResourceContentsFromEntryAssembly(ResourceFile)
            If s Is Nothing Then Exit Sub
            Dim objFD As New FlowDocument
            Dim aE As New ASCIIEncoding
            ' ASCIIEncoding turns every non-ASCII character into '?', so the RTF text has to carry
            ' such characters as RTF escapes.
            Dim mstream As MemoryStream = New MemoryStream(aE.GetBytes(s))
            If mstream Is Nothing Then Exit Sub
            Dim oRange As New TextRange(objFD.ContentStart, objFD.ContentEnd)
            oRange.Load(mstream, System.Windows.DataFormats.Rtf)
            Document = objFD
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The manifest name is the entry assembly's simple name, a dot and szResource, e.g. "App" and
    ''' "Help.rtf" give "App.Help.rtf"; a missing resource yields a Nothing stream, which makes the
    ''' StreamReader constructor throw.
    ''' </summary>
    Private Function GetResourceContentsFromEntryAssembly(ByVal szResource As String) As String
        Dim entryAssembly As Assembly = Assembly.GetEntryAssembly()

        Dim res As String = String.Format("{0}.{1}", entryAssembly.GetName().Name, szResource)

        Using sr As New StreamReader(entryAssembly.GetManifestResourceStream(res))
            Return sr.ReadToEnd()
        End Using
    End Function

    'Event that occurs when a Hyperlink object is clicked
    Public Event HyperlinkClicked(ByVal szHyperlink As String)
    ''' <summary>
    ''' Forwards NavigateUri.OriginalString, the text the link was built with.
    ''' </summary>
    Private Sub HyperlinkClick(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim hl As Hyperlink = CType(e.Source, Hyperlink)
        Dim uri As Uri = hl.NavigateUri
        RaiseEvent HyperlinkClicked(uri.OriginalString) 'Raise the event and pass the uri string to the location of the link
    End Sub


End Class
