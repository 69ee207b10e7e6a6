' Turns a user control into a small labelled button that works either as a momentary button or as
' a toggle. The mouse handlers pick one of four looks (restricted, quiet, raised, pressed), set
' through opacity, border and shadow visibility and a one-pixel border shift. While Restricted is
' set, every mouse handler returns at once, so the look stays dimmed and no events are raised.
' Toggle state changes on the button press, and LeftMouseClicked is raised on release for both
' kinds.
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows

''' <summary>
''' Interaction logic for tbButtonSmallLabel.xaml
''' </summary>
Partial Public Class tbButtonSmallLabel
    Inherits System.Windows.Controls.UserControl

    Public Sub New()


        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property LabelImage() As ImageSource
        Get
            Return imgLabel.Source
        End Get
        Set(ByVal value As ImageSource)
            imgLabel.Source = value
        End Set
    End Property

    Public Property LabelText() As String
        Get
            Return txtLabel.Content
        End Get
        Set(ByVal value As String)
            txtLabel.Content = value
        End Set
    End Property

    Public Property LabelFontSize() As Integer
        Get
            ' FontSize is a Double, so VB rounds it to the nearest even integer on the way out;
            ' 12.5 reads back as 12 and 13.5 as 14.
            Return txtLabel.FontSize
        End Get
        Set(ByVal value As Integer)
            txtLabel.FontSize = value
        End Set
    End Property

    Public Property LabelFontColor() As Brush
        Get
            Return txtLabel.Foreground
        End Get
        Set(ByVal value As Brush)
            txtLabel.Foreground = value
        End Set
    End Property

    Private _isToggleButton As Boolean
    ''' <summary>
    ''' Changing this does not redraw the button; the new mode shows at the next mouse event.
    ''' </summary>
    Property isToggleButton() As Boolean
        Get
            Return (_isToggleButton)
        End Get
        Set(ByVal value As Boolean)
            _isToggleButton = value
        End Set
    End Property

    Private m_isTogglePressed As Boolean = False
    Property isTogglePressed() As Boolean
        Get
            Return (m_isTogglePressed)
        End Get
        Set(ByVal value As Boolean)
            ' Assignments are ignored unless isToggleButton is already True, so set the mode
            ' before the pressed state.
            If (isToggleButton = False) Then Exit Property
            m_isTogglePressed = value
            SetButtonToToggleValue()
        End Set
    End Property

    Private m_Restricted As Boolean
    Property Restricted() As Boolean
        Get
            Return (m_Restricted)
        End Get
        Set(ByVal value As Boolean)
            m_Restricted = value
            If (value = True) Then
                SetButtonRestricted()
            Else
                ' Clearing the restriction always shows the quiet look, even for a pressed toggle,
                ' until a mouse event redraws it.
                SetButtonQuiet()
            End If
        End Set
    End Property


#Region "Button Events"



    Public Event LeftMouseClicked()
    Public Event ButtonToggled(ByVal isTogglePressed As Boolean)

    Private Sub tbButtonBig_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If (m_Restricted = True) Then Exit Sub

        If (isToggleButton) Then
            SetButtonToToggleValue()
        Else
            SetButtonUp()
        End If
    End Sub

    Private Sub tbButtonBig_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If (m_Restricted = True) Then Exit Sub

        ' A pressed toggle keeps its pressed look after the pointer leaves; every other case goes
        ' quiet.
        If (isToggleButton And m_isTogglePressed) Then
        Else
            SetButtonQuiet()
        End If
    End Sub

    Private Sub tbButton_Big_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        If (m_Restricted = True) Then Exit Sub

        If (isToggleButton) Then
            ' The toggle flips on press and not on release, and ButtonToggled carries the new
            ' state.
            isTogglePressed = Not (isTogglePressed)
            RaiseEvent ButtonToggled(isTogglePressed)
        Else
            SetButtonDown()
        End If
    End Sub


    Private Sub tbButton_Big_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        If (m_Restricted = True) Then Exit Sub

        If (isToggleButton) Then
            ' LeftMouseClicked is raised for toggles too, after ButtonToggled has already fired on
            ' the press.
            RaiseEvent LeftMouseClicked()
            SetButtonToToggleValue()

        Else
            RaiseEvent LeftMouseClicked()
            SetButtonUp()
        End If


    End Sub
#End Region

#Region "Button Control"

    Private Sub SetButtonRestricted()
        ' Opacity marks the state: 0.4 restricted, 0.7 quiet, 1.0 raised or pressed.
        Me.Opacity = 0.4
        rctBorder.Visibility = Visibility.Hidden
        rctShadow.Visibility = Visibility.Hidden
    End Sub

    Private Sub SetButtonQuiet()
        Me.Opacity = 0.7
        rctBorder.Visibility = Visibility.Hidden
        rctShadow.Visibility = Visibility.Hidden
    End Sub


    Private Sub SetButtonUp()
        Me.Opacity = 1.0
        ' The right and bottom margins keep the border at the top left. SetButtonDown moves the
        ' margin to the left and top, so the border moves one pixel down and right to look
        ' pressed.
        rctBorder.Margin = New Thickness(0, 0, 1.0, 1.0)
        rctBorder.Visibility = Visibility.Visible
        rctShadow.Visibility = Visibility.Visible
    End Sub


    Private Sub SetButtonDown()
        Me.Opacity = 1.0
        rctBorder.Margin = New Thickness(1.0, 1.0, 0, 0)
        rctBorder.Visibility = Visibility.Visible
        rctShadow.Visibility = Visibility.Visible
    End Sub


    ''' <summary>
    ''' An unpressed toggle shows the raised look while the pointer is over this button, and
    ''' the quiet look otherwise.
    ''' </summary>
    Private Sub SetButtonToToggleValue()

        ' A pressed toggle shows the pressed look whether or not the pointer is over it.
        If (m_isTogglePressed) Then
            SetButtonDown()
        Else
            If (Me.IsMouseOver) Then
                SetButtonUp()
            Else
                SetButtonQuiet()
            End If
        End If

    End Sub

#End Region

End Class
