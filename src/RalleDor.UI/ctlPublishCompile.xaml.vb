' Builds a preview of the container's complete prose in the chosen publish format and reports the
' compiled result to listeners. Setting objUDC resets the view to the start grid, and setting
' FormatType also returns to it. The Compile button then runs DoBasicPrintPreview, which turns the
' writing into one flow document and routes it to the right preview. PRINT and RTF go to an XPS
' document viewer, TEXT goes to a plain text box, HTML goes to a web browser, and WEB goes to the
' XPS viewer. ShowControl keeps exactly one of the four views visible, and both objUDC and
' FormatType must be set before compiling.
Imports System.Windows.Documents
Imports RalleDor.DataModel
Imports RalleDor.Documents
Imports RalleDor.UI.ctlPublishFormat


''' <summary>
''' Interaction logic for ctlPublishCompile.xaml
''' </summary>

Partial Public Class ctlPublishCompile

    ''' <summary>
    ''' DoBasicPrintPreview dereferences this field without a check, so a container must be assigned
    ''' before Compile is clicked.
    ''' </summary>
    Private m_objUDoc As UDContainer
    ''' <summary>
    ''' Assigning a container shows the start grid and collapses the XPS, text and web previews, so a
    ''' preview must be compiled again for the new document.
    ''' </summary>
    Public Property objUDC() As UDContainer
        Set(ByVal value As UDContainer)
            m_objUDoc = value
            modMain.SetVisibility(grdStart, True, False)
            modMain.SetVisibility(objDV, False, True)
            modMain.SetVisibility(objTBSV, False, True)
            modMain.SetVisibility(objWB, False, True)
        End Set
        Get
            Return m_objUDoc
        End Get
    End Property

    ''' <summary>
    ''' Defaults to eFormatType.None (0), which DoBasicPrintPreview treats as a failure without
    ''' changing the view.
    ''' </summary>
    Private m_FormatType As eFormatType
    ''' <summary>
    ''' Setting the format does not compile anything; it only brings back the start grid, so any
    ''' earlier preview is hidden.
    ''' </summary>
    Public WriteOnly Property FormatType() As eFormatType
        Set(ByVal value As eFormatType)
            m_FormatType = value
            Me.ShowControl(grdStart)
        End Set
    End Property

    ''' <summary>
    ''' The payload type depends on the format: the FlowDocumentAsRTF result for PRINT and RTF, a
    ''' String for TEXT, and the clsHTMLConverter instance for HTML and WEB.
    ''' </summary>
    Public Event CompileSuccess(ByVal objResult As Object)
    Private Enum eCompileResult As Byte
        Success = 0
        Warn = 1
        Failed = 2
    End Enum

    Private Sub btCompile_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btCompile.Click
        ' The message is replaced by "Preparing" inside DoBasicPrintPreview and cleared after it
        ' returns.
        BusyIndicator.ShowBusyIndicator(True, "Compiling", Nothing)
        DoBasicPrintPreview()
        BusyIndicator.ShowBusyIndicator(False, "", Nothing)
    End Sub

    Private Function DoBasicPrintPreview() As eCompileResult
        ' Here we do a basic print preview only
        ' RTF and PRINT are XPS

        Dim objFD = m_objUDoc.objWriting.GetCompleteProse(True, False)

        BusyIndicator.ShowBusyIndicator(True, "Preparing", Nothing)
        ' PRINT and RTF share the same path and are both previewed as XPS; they differ only in how
        ' a listener uses the RTF payload.
        If m_FormatType = eFormatType.PRINT Or m_FormatType = eFormatType.RTF Then
            Dim objXPS As New clsXPSDocument
            Try
                ' When loading returns False, the method fails without switching views and without
                ' raising CompileSuccess.
                If objXPS.LoadFlowDocumentIntoDocumentViewer(objFD, objDV, True) Then
                    Me.ShowControl(objDV)
                    RaiseEvent CompileSuccess(modMain.FlowDocumentAsRTF(objFD))
                    Return eCompileResult.Success
                Else
                    Return eCompileResult.Failed
                End If
            Catch ex As Exception
                BusyIndicator.ShowBusyIndicator(False, "", Nothing)
                Me.ShowControl(grdStart)
                ProductMessageBox("The document could not be compiled. " & ex.Message, MsgBoxStyle.OkOnly, "RalleDor")
                Return eCompileResult.Failed
            End Try
        ElseIf m_FormatType = eFormatType.TEXT Then
            ' A TextRange spanning the whole document gives its text with all formatting dropped.
            Dim r As New TextRange(objFD.ContentStart, objFD.ContentEnd)
            objTB.Text = r.Text
            RaiseEvent CompileSuccess(objTB.Text)
            Me.ShowControl(objTBSV)
            Return eCompileResult.Success
        ElseIf m_FormatType = eFormatType.HTML Or m_FormatType = eFormatType.WEB Then
            Dim oHTML As New clsFlowDocumentHandler.clsHTMLConverter
            ' On failure nothing is shown and no event is raised.
            If Not oHTML.CreateHTML(objFD, "") Then Return eCompileResult.Failed
            If m_FormatType = eFormatType.HTML Then
                objWB.NavigateToString(oHTML.szHTML)
                Me.ShowControl(objWB)
            ElseIf m_FormatType = eFormatType.WEB Then
                ' WEB is previewed as XPS rather than in the browser. If that load fails, the view
                ' stays unchanged, but the HTML is still raised and Success is returned.
                Dim oXPS As New clsXPSDocument
                If oXPS.LoadFlowDocumentIntoDocumentViewer(objFD, objDV, True) Then
                    Me.ShowControl(objDV)
                End If
            End If
            ' Listeners receive the converter object, not a string, and read its szHTML.
            RaiseEvent CompileSuccess(oHTML)
            Return eCompileResult.Success
        Else
            Return eCompileResult.Failed
        End If
    End Function

    ''' <summary>
    ''' Prints whatever the document viewer currently holds, which is set only by a PRINT, RTF or
    ''' WEB compile.
    ''' </summary>
    Public Sub PrintFromViewer()
        objDV.Print()
    End Sub

    ''' <summary>
    ''' Hides each of the four views except the target, then shows the target. For example,
    ''' ShowControl(objWB) hides grdStart, objDV and objTBSV.
    ''' </summary>
    Private Sub ShowControl(ByVal objControl As Object)
        'Hide all but the one we want
        If objControl IsNot grdStart Then modMain.SetVisibility(grdStart, False, True)
        If objControl IsNot objDV Then modMain.SetVisibility(objDV, False, True)
        If objControl IsNot objTBSV Then modMain.SetVisibility(objTBSV, False, True)
        If objControl IsNot objWB Then modMain.SetVisibility(objWB, False, True)

        modMain.SetVisibility(objControl, True, False)
    End Sub
End Class
