''' <summary>
''' A single clickable name cell. NameGeneratorControl creates it with a name and reads ItemName
''' back when it is pressed. Hovering raises its opacity to full, and leaving drops it back to 0.7
''' unless Selected is true.
''' </summary>
Public Class NameGeneratorItemControl

    Public Event ItemSelected(ByVal szName As String)

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Sub New(ByVal ItemName As String)
        InitializeComponent()
        Me.txtName.Content = ItemName
    End Sub

    Public Property ItemName() As String
        Get
            Return txtName.Content
        End Get
        Set(ByVal value As String)
            txtName.Content = value
        End Set
    End Property

    Private Sub NameGeneratorItem_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        Me.Opacity = 1.0
    End Sub

    Public Selected As Boolean = False

    Private Sub NameGeneratorItem_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If Selected = False Then Me.Opacity = 0.7
    End Sub

End Class
