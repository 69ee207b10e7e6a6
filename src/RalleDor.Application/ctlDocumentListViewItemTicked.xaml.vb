Imports RalleDor.DataModel

''' <summary>
''' One open document in the Save All list: a tick that says whether it is saved, and its name.
''' </summary>
Partial Public Class ctlDocumentListViewItemTicked
    Private m_objDoc As UDContainer

    Public Sub New(ByVal objDoc As UDContainer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objDoc = objDoc
        txtTitle.Text = objDoc.txtName
        txtTitle.ToolTip = objDoc.FilePath

    End Sub

    Public ReadOnly Property objDoc As UDContainer
        Get
            Return m_objDoc
        End Get
    End Property

    ''' <summary>
    ''' Every document starts ticked.
    ''' </summary>
    Public ReadOnly Property IsChecked As Boolean
        Get
            Return ckItem.IsChecked = True
        End Get
    End Property

    ''' <summary>
    ''' Selects the document itself in the explorer, which makes it the selected document.
    ''' </summary>
    Public Property IsSelected As Boolean
        Get
            Return m_objDoc.IsSelected
        End Get
        Set(ByVal value As Boolean)
            m_objDoc.IsSelected = value
        End Set
    End Property

End Class
