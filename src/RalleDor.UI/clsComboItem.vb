''' <summary>
''' One entry of an image-and-text combo box (the quick view's item types).
''' </summary>
Public Class clsComboItem

    Public Property txtName As String

    Private m_txtImageSource As String

    ''' <summary>
    ''' The image path is one of this assembly's resources, e.g. "/Images/section48.png". A bound
    ''' relative path would be looked for in the entry assembly, so the full pack URI is handed out.
    ''' </summary>
    Public ReadOnly Property txtImageSource As String
        Get
            Return "pack://application:,,,/RalleDor.UI;component" & m_txtImageSource
        End Get
    End Property

    Public Sub New(ByVal szName As String, ByVal szImageSource As String)
        txtName = szName
        m_txtImageSource = szImageSource
    End Sub

End Class
