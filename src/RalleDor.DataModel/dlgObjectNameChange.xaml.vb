' Modal window that edits the name of a UDObject, opened at the mouse pointer. The constructor
' stores the item and whether this is a rename; on load, the title, button caption and the
' prefilled, selected text follow that flag. OK writes the text straight into objItem.txtName and
' sets Tag to "Changed", which callers such as UDWriting.AddSection check after ShowDialog. Cancel
' only closes, leaving Tag Nothing.
Imports System.Windows
Imports System.Windows.Input

Public Class dlgObjectNameChange

    Public objItem As UDObject
    Private m_bRename As Boolean

    Sub New(ByVal Item As UDObject, ByVal bRename As Boolean)
        ' Dieser Aufruf ist für den Designer.
        MyBase.New()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        InitializeComponent()
        DataContext = Me
        Owner = Application.Current.MainWindow

        objItem = Item
        m_bRename = bRename
    End Sub


    Private Sub Window_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        ' Opens where the pointer is, in screen coordinates.
        Dim pos As Point = Application.Current.MainWindow.PointToScreen(Mouse.GetPosition(Application.Current.MainWindow))
        Dim src As PresentationSource = PresentationSource.FromVisual(Me)
        ' The mouse point, already in screen pixels, is mapped back to device-independent units
        ' for Left and Top; without a presentation source the pixel value is used unchanged.
        If src IsNot Nothing Then pos = src.CompositionTarget.TransformFromDevice.Transform(pos)
        Left = pos.X
        Top = pos.Y

        If m_bRename Then
            Title = "Rename " & objItem.txtName
            btOK.Text = "Rename"
        Else
            Title = "New " & objItem.txtType
        End If
        txtName.Text = objItem.txtName
        txtName.Focus()
        txtName.SelectAll()
    End Sub


    Public ReadOnly Property Theme As clsTheme
        Get
            Return objTheme
        End Get
    End Property

    Private Sub btOK_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btOK.Click
        objItem.txtName = txtName.Text
        Tag = "Changed"
        Me.Close()
    End Sub

    Private Sub btCancel_Click(sender As Object, e As Windows.RoutedEventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As Windows.Controls.TextChangedEventArgs) Handles txtName.TextChanged
        ' Keeps OK disabled for an empty box, so OK never stores an empty name.
        btOK.IsEnabled = txtName.Text.Length > 0
    End Sub

End Class
