' Smaller image button with the same quiet, up and down looks and the same toggle handling as the
' big one, but without restriction or strobing. It keeps a light image and a dark image, and from
' load onward it follows a shared theme object's ThemeChanged event to show the image for the
' current theme.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media

Imports RalleDor.DataModel

''' <summary>
''' Interaction Logic
''' </summary>
Partial Public Class tbButtonSmall
    Inherits UserControl
#Region "   Properties  "
    ''' <summary>
    ''' The light image is kept separately because imgLabel.Source may be holding the dark one.
    ''' </summary>
    Private m_LabelImage As ImageSource = Nothing
    Private m_LabelImageDarkTheme As ImageSource = Nothing
    Public Property LabelImage() As ImageSource
        Get
            Return m_LabelImage
        End Get
        Set(ByVal Value As ImageSource)
            m_LabelImage = Value
            ' The image is shown at once, even under a dark theme, until the next load or theme
            ' change picks again.
            imgLabel.Source = m_LabelImage
        End Set
    End Property
    Public Property LabelImageDarkTheme() As ImageSource
        Get
            Return m_LabelImageDarkTheme
        End Get
        Set(ByVal Value As ImageSource)
            ' Only stored here; it appears on load or on the next theme change while the theme is
            ' dark.
            m_LabelImageDarkTheme = Value
        End Set
    End Property
    Public Property isToggleButton() As Boolean
    Private m_isTogglePressed As Boolean = False
    Public Property isTogglePressed() As Boolean
        Get
            Return m_isTogglePressed
        End Get
        Set(ByVal Value As Boolean)
            ' The value is ignored unless isToggleButton is already True.
            If isToggleButton = False Then Exit Property
            m_isTogglePressed = Value
            SetButtonToToggleValue()
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        Me.DataContext = Me
    End Sub

    Private Sub tbButtonSmall_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Hooking up here ties m_objTheme to whatever objTheme holds at load, and calling
        ' ThemeChanged once picks the first image.
        m_objTheme = objTheme
        ThemeChanged()

    End Sub

    Private WithEvents m_objTheme As clsTheme
    ''' <summary>
    ''' If the image for the current theme is Nothing, the image already shown stays, which may be
    ''' the other theme's one. Any exception, such as the one thrown when m_objTheme is unset, is
    ''' swallowed and leaves the image as it is.
    ''' </summary>
    Private Sub ThemeChanged() Handles m_objTheme.ThemeChanged
        Try
            If m_objTheme.isDarkTheme Then
                If m_LabelImageDarkTheme IsNot Nothing Then
                    imgLabel.Source = m_LabelImageDarkTheme
                End If
            Else
                If m_LabelImage IsNot Nothing Then
                    imgLabel.Source = m_LabelImage
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    Public Event LeftMouseClicked()
    Public Event ButtonToggled(ByVal isTogglePressed As Boolean)
#End Region

    Private Sub tbButtonBig_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If isToggleButton Then
            SetButtonToToggleValue(False)
        Else
            SetButtonUp()
        End If
    End Sub
    Private Sub tbButtonBig_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        ' A pressed toggle keeps its down look when the mouse leaves.
        If (isToggleButton And m_isTogglePressed) Then
            'arghh... with VB6 I had to give my first born for this kind of thing...
        Else
            SetButtonQuiet()
        End If
    End Sub

    Private Sub tbButton_Big_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        If isToggleButton Then
            isTogglePressed = Not isTogglePressed
        Else
            SetButtonDown()
        End If
    End Sub
    Private Sub tbButton_Big_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        ' Handlers run after the press has already flipped isTogglePressed, and an unpressed
        ' toggle then redraws in the quiet look.
        If isToggleButton Then
            RaiseEvent LeftMouseClicked()
            SetButtonToToggleValue()
        Else
            RaiseEvent LeftMouseClicked()
            SetButtonUp()
        End If
    End Sub
    Private Sub SetButtonQuiet()
        Me.Opacity = 0.7
        rctBorder.Visibility = Visibility.Hidden
        rctShadow.Visibility = Visibility.Hidden
    End Sub
    Private Sub SetButtonUp()
        Me.Opacity = 1
        rctBorder.Margin = New Thickness(0, 0, 1, 1)
        rctBorder.Visibility = Visibility.Visible
        rctShadow.Visibility = Visibility.Visible
    End Sub
    Private Sub SetButtonDown()
        Me.Opacity = 1
        rctBorder.Margin = New Thickness(1, 1, 0, 0)
        rctBorder.Visibility = Visibility.Visible
        rctShadow.Visibility = Visibility.Visible
    End Sub
    ''' <summary>
    ''' A pressed toggle always shows the down look here, since this control has no strobe look.
    ''' </summary>
    Private Sub SetButtonToToggleValue(Optional ByVal bSetToQuiet As Boolean = True)
        If m_isTogglePressed Then
            SetButtonDown()
        Else
            If bSetToQuiet Then
                SetButtonQuiet()
            Else
                SetButtonUp()
            End If
        End If
    End Sub
End Class
