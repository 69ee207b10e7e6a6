''' <summary>
''' Shows the given section and document names and loads the flow document into the viewer objFDR,
''' with a busy indicator shown during the load and any failure reported in a message box.
''' </summary>
Public Class ctlUDReview
  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.

  End Sub

  Public Sub SetDetails(szItemName As String, ByVal szDocName As String, ByVal objFD As System.Windows.Documents.FlowDocument)
    txtSection.Text = szItemName
    txtDoc.Text = szDocName

    Dim objXPS As New RalleDor.Documents.clsXPSDocument

    BusyIndicator.ShowBusyIndicator(True, "Preparing", Nothing)

    Try
      objXPS.LoadFlowDocumentIntoDocumentViewer(objFD, objFDR, True)
    Catch ex As System.Exception
      ' The indicator is hidden before the message box opens, and the call after the Try still
      ' runs on this path as well.
      BusyIndicator.ShowBusyIndicator(False, "", Nothing)
      ProductMessageBox("Unable to load document: " & ex.Message, MsgBoxStyle.OkOnly, "RalleDor")
    End Try

    BusyIndicator.ShowBusyIndicator(False, "", Nothing)
  End Sub
End Class
