Imports RalleDor.DataModel

''' <summary>
''' Hosts the new-novel wizard. objUDoc is the document it made, or Nothing when it was cancelled
''' or closed.
''' </summary>
Public Class NewNovelWizard

    Private m_objUDoc As UDContainer

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Owner = System.Windows.Application.Current.MainWindow

    End Sub

    Public ReadOnly Property objUDoc As UDContainer
        Get
            Return m_objUDoc
        End Get
    End Property

    ''' <summary>
    ''' The wizard's objUDoc is Nothing when Cancel finished it.
    ''' </summary>
    Private Sub objWizard_Finished() Handles objWizard.Finished
        m_objUDoc = objWizard.objUDoc
        Me.Close()
    End Sub

End Class
