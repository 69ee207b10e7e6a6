Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports RalleDor.DataModel
Imports RalleDor.CoreGen
Imports RalleDor.Dictionary
Imports RalleDor.Dictionary.Words
''' <summary>
''' This is the color picker user control
''' </summary>
''' <remarks></remarks>
Partial Public Class ctlColorPicker

    Public Sub New()
    '
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    End Sub
    '
    ' Private Variable with Public Access
    Private m_Brush As Brush
    Private m_isLoaded As Boolean = False
    Public Property Brush() As Brush
        Get
            Return m_Brush
        End Get
        Set(ByVal value As Brush)
            m_Brush = value
            bcc.Brush = Brush
        End Set
    End Property

    Public Event ColorSelected(ByVal Brush As Brush)
    '
    ' This routine is executed after the dialog is loaded and initialized
    Private Sub ColorPicker_Loaded(ByVal sender As System.Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        m_isLoaded = True
    End Sub
    '
    ' This routine is executed when the standard color are clicked
    Private Sub StandardColor_MouseDown(ByVal sender As System.Object, ByVal e As MouseButtonEventArgs)
        ' sender is late-bound here; this relies on the handler being attached only to the swatch
        ' Rectangles in the XAML, so it always has a Fill.
        Me.m_Brush = sender.Fill
        bcc.Brush = m_Brush
        RaiseEvent ColorSelected(Brush)
    End Sub
    Private Sub bcc_ColorSelected(ByVal Brush As System.Windows.Media.Brush) Handles bcc.ColorSelected
        ' Only the field is set, so the combo is not written back with the brush it just reported.
        m_Brush = Brush
        RaiseEvent ColorSelected(Brush)
    End Sub

End Class
