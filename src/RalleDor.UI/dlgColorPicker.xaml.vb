Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation

'''<summary>
'''This is the Picker dialog
'''--Used inside
'''</summary>
Partial Public Class dlgColorPicker
    Inherits Window


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.DataContext = Me
        ' Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Clicking elsewhere closes the dialog without raising ColorSelected, so no color is reported.
    ''' </summary>
    Private Sub Window_LostFocus(sender As Object, e As RoutedEventArgs) Handles Me.LostFocus
        If Me.IsKeyboardFocusWithin Then Return
        Me.Close()
    End Sub
    Public Event ColorSelected(ByVal Brush As Brush)
    '
    ' Propogate the Brush selected from within 
    '  ctlColorPicker.xaml.vb if Brush has been selected 
    '  then unload the dlgColorPicker form.
    Private Sub objCP_ColorSelected(ByVal Brush As Brush) Handles objCP.ColorSelected
        ' The host is notified before Close, so its handler runs while this dialog is still open.
        RaiseEvent ColorSelected(Brush)
        Me.Close()

    End Sub
    Public ReadOnly Property Theme() As RalleDor.DataModel.clsTheme
        Get
            Return modMain.objTheme
        End Get
    End Property


End Class
