' Shows a FlowDocument in a DocumentViewer by serializing its pages, through a paginator wrapper,
' into an in-memory XPS package. The package is registered in PackageStore under a fixed pack URI,
' and the viewer then gets the fixed document sequence read back from it. The method returns True
' when it finishes; errors outside the removal step propagate.
Imports System.Windows
Imports System.Windows.Documents

Public Class clsXPSDocument

    Public Function LoadFlowDocumentIntoDocumentViewer(ByVal objFlowDoc As FlowDocument, ByVal dv As System.Windows.Controls.DocumentViewer, Optional bNoFirstPageNumber As Boolean = True) As Boolean

        Dim objFDH As New clsFlowDocumentHandler

        objFDH.SetFlowDocumentDefaults(objFlowDoc)


        ' This sets a 70-unit padding on every page edge and changes the caller's document object
        ' itself.
        objFlowDoc.PagePadding = New Thickness(70)

        Dim ps As IDocumentPaginatorSource = objFlowDoc
        Dim dp As System.Windows.Documents.DocumentPaginator = ps.DocumentPaginator

        Dim dpw As New clsFlowDocumentHandler.DocumentPaginatorWrapper(dp, Nothing, bNoFirstPageNumber)


        '.NET 3.0
        Dim m As New IO.MemoryStream
        Dim p As IO.Packaging.Package = IO.Packaging.Package.Open(m, IO.FileMode.Create, System.IO.FileAccess.ReadWrite)

        ' Because the URI is fixed, each call removes the package that the previous call
        ' registered before adding its own.
        Dim packageUriString As String = "pack://temp.xps"

        Try
            ' In .NET 3.0 we have to clear off and reuse any previous package
            ' wp: otherwise the Uri has already been registered exception is thrown
            System.IO.Packaging.PackageStore.RemovePackage(New Uri(packageUriString))
        Catch ex As Exception

        End Try

        System.IO.Packaging.PackageStore.AddPackage(New Uri(packageUriString), p)
        Dim d As New System.Windows.Xps.Packaging.XpsDocument(p, IO.Packaging.CompressionOption.SuperFast, packageUriString)

        Dim xpsDocWriter As New System.Windows.Xps.Serialization.XpsSerializationManager(New System.Windows.Xps.Serialization.XpsPackagingPolicy(d), False)
        ' Writes the wrapped paginator's pages into the package as fixed XPS content.
        xpsDocWriter.SaveAsXaml(dpw)

        dv.Document = d.GetFixedDocumentSequence

        Return True

    End Function

End Class
