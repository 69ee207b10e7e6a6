' Fills a quick-view panel with one UDSection's name and prose. When the thought image is clicked,
' it raises RequestThought with the stored section's thought, so SetToObject must be called first.
#Region "Imports Statements"

Imports RalleDor.DataModel

#End Region ' Imports Statements

Public Class ctlQuickViewSection

#Region "Declarations"

    Private m_objSection As UDSection

#End Region ' Declaration

#Region "New Section"

    Public Sub SetToObject(ByVal objSection As UDSection)
        m_objSection = objSection

        ' Title
        txtHeader.Text = objSection.txtName

        ' Prose
        objFDR.Document = CloneFlowDocumentObject(objSection.objFDProse)

    End Sub

#End Region ' New Section

#Region "Request Thought"

    Public Event RequestThought(ByVal objThought As UDThought)
    Private Sub imgThought_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgThought.MouseDown
        RaiseEvent RequestThought(m_objSection.objThought)
    End Sub

#End Region ' Thought

End Class
