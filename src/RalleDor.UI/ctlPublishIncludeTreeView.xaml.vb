' Shows the child items of the assigned container's writing in the tvIncludes tree view.
Imports RalleDor.DataModel
Imports RalleDor.Documents
Imports RalleDor.DataModel.clsDocument
Imports System.Windows.Controls

Partial Public Class ctlPublishIncludeTreeView

    Private m_objUDC As UDContainer
    Public Property objUDC() As UDContainer
        Set(ByVal value As UDContainer)
            m_objUDC = value
            ' ItemsSource is cleared first because Items cannot be changed while an ItemsSource is
            ' bound.
            tvIncludes.ItemsSource = Nothing
            tvIncludes.Items.Clear()
            tvIncludes.ItemsSource = m_objUDC.objWriting.objChildren
        End Set
        Get
            Return m_objUDC
        End Get
    End Property

End Class
