' Fills a quick-view panel from one UDElement: its name and tree image, its notes document, a
' combo box of attributes with a value box, and a ticker line built from every attribute.
' SetToObject must run before the thought image is clicked, because that handler reads the element
' stored there.
#Region "Imports Statements"

Imports RalleDor.DataModel

#End Region ' Imports Statements

Public Class ctlQuickViewElement

#Region "Declarations"

    Private m_objElement As UDElement

#End Region ' Declaration

#Region "New Element"

    Public Sub SetToObject(ByVal objElement As UDElement)
        m_objElement = objElement

        ' Notes
        rtb.Document = CloneFlowDocumentObject(objElement.objFDNotes)

        ' Title
        txtHeader.Text = objElement.txtName
        imgType.Source = objElement.imgTreeViewImage

        ' Attributes
        cbAttrib.ItemsSource = objElement.objAttribs
        ' Selecting index 0 fires SelectionChanged, so the value box shows the first attribute at
        ' once. An empty list leaves nothing selected.
        If cbAttrib.Items.Count > 0 Then cbAttrib.SelectedIndex = 0

        ' Ticker
        Dim txtTicker As String = ""
        For Each objAttrib As UDElement.clsElementAttribute In objElement.objAttribs
            ' Each attribute adds "key :: value" plus a run of spaces. For example, Size and Large
            ' give "Size :: Large" followed by padding. No attributes leave the ticker empty.
            txtTicker &= objAttrib.txtKey & " :: " & objAttrib.txtValue & "               "
        Next
        objTicker.Text = txtTicker

    End Sub

#End Region ' New Element

#Region "Attribute Changed"

    Private Sub cbAttrib_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbAttrib.SelectionChanged
        If cbAttrib.SelectedItem Is Nothing Then
            tbAttribValue.Text = ""
            Exit Sub
        End If
        ' SelectedItem is typed Object, so txtValue is read late-bound from the selected
        ' attribute.
        tbAttribValue.Text = cbAttrib.SelectedItem.txtValue
    End Sub

#End Region ' Attribute Changed

#Region "Request Thought"

    Public Event RequestThought(ByVal objThought As UDThought)
    Private Sub imgThought_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgThought.MouseDown
        RaiseEvent RequestThought(m_objElement.objThought)
    End Sub

#End Region ' Thought

End Class
