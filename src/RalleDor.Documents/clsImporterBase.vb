''' <summary>
''' Collects an audit log for importers: one CRLF-ended line per entry, errors prefixed.
''' </summary>
Public Class clsImporterBase

	Public szAudit As String = ""

	Friend Sub WriteAudit(ByVal szEntry As String, Optional ByVal bError As Boolean = False)

		If bError = True Then
			szAudit &= "ERROR - "
		End If

		szAudit &= szEntry & vbCrLf

	End Sub

End Class
