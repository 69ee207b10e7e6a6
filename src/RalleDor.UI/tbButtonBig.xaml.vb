' Image-and-label button that draws its own states by setting its opacity and by showing or hiding
' a border rectangle and a shadow rectangle. The mouse handlers choose among a quiet (dimmed)
' look, an up look, a down look and a strobe look in which the image blinks. As a toggle, a press
' flips the pressed flag, and the down or blinking look stays after the mouse leaves. Restricted
' dims the control further and makes every mouse handler return early, and LeftMouseClicked is
' raised on left-button release.
Option Explicit On
Option Strict On
Option Infer On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Media

''' <summary>
''' Interaction Logic
''' </summary>
Public Partial Class tbButtonBig
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Pressed state of a toggle, changed only through isTogglePressed while isToggleButton is
    ''' True.
    ''' </summary>
    Private m_isTogglePressed As Boolean = False
    Private m_isToggleStrobe As Boolean = False
    Private m_Restricted As Boolean
#Region "   Properties  "
    Public Property LabelImage() As ImageSource
        Get
            Return imgLabel.Source
        End Get
        Set(ByVal Value As ImageSource)
            imgLabel.Source = Value
        End Set
    End Property
    Public Property LabelText() As String
        Get
            Return CStr(txtLabel.Content)
        End Get
        Set(ByVal Value As String)
            txtLabel.Content = Value
        End Set
    End Property
    Public Property LabelFontSize() As Integer
        Get
            ' CInt rounds the double font size to the nearest even integer on a tie, so 12.5 reads
            ' back as 12 and 13.5 as 14.
            Return CInt(txtLabel.FontSize)
        End Get
        Set(ByVal Value As Integer)
            txtLabel.FontSize = Value
        End Set
    End Property
    Public Property isToggleButton() As Boolean
    Public Property isTogglePressed() As Boolean
        Get
            Return m_isTogglePressed
        End Get
        Set(ByVal Value As Boolean)
            ' The value is ignored unless the control is already a toggle, so isToggleButton has
            ' to be set before this property.
            If isToggleButton = False Then Exit Property
            m_isTogglePressed = Value
            SetButtonToToggleValue()
        End Set
    End Property
    Public Property isToggleStrobe() As Boolean
        Get
            Return m_isToggleStrobe
        End Get
        Set(ByVal Value As Boolean)
            m_isToggleStrobe = Value
            ' Turning strobe on also makes the control a toggle, while turning it off leaves
            ' isToggleButton as it was.
            If m_isToggleStrobe Then isToggleButton = True
        End Set
    End Property
    Public Property Restricted() As Boolean
        Get
            Return m_Restricted
        End Get
        Set(ByVal Value As Boolean)
            m_Restricted = Value
            ' Clearing the restriction always gives the quiet look, so a pressed toggle looks
            ' unpressed until the mouse next enters.
            If Value = True Then
                SetButtonRestricted()
            Else
                SetButtonQuiet()
            End If
        End Set
    End Property

#End Region
    Public Event LeftMouseClicked()

    ''' <summary>
    ''' On hover a toggle shows the up look when unpressed, not the quiet one, and shows down or
    ''' strobe when pressed.
    ''' </summary>
    Private Sub tbButtonBig_MouseEnter(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If m_Restricted Then Exit Sub
        If isToggleButton Then
            SetButtonToToggleValue(False)
        Else
            SetButtonUp()
        End If
    End Sub
    Private Sub tbButtonBig_MouseLeave(ByVal sender As Object, ByVal e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If m_Restricted Then Exit Sub
        ' A pressed toggle keeps its down or blinking look when the mouse leaves.
        If (isToggleButton And m_isTogglePressed) Then
            'arghh... with VB6 I had to give my first born for this kind of thing...
        Else
            SetButtonQuiet()
        End If
    End Sub

    Private Sub tbButton_Big_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        If m_Restricted Then Exit Sub
        ' The setter redraws straight away, so the new toggle state shows on the press itself.
        If isToggleButton Then
            isTogglePressed = Not isTogglePressed
        Else
            SetButtonDown()
        End If
    End Sub
    Private Sub tbButton_Big_MouseLeftButtonUp(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonUp
        If m_Restricted Then Exit Sub
        ' Handlers run after the press has already flipped isTogglePressed, and an unpressed
        ' toggle then redraws in the quiet look even though the mouse is still over it.
        If isToggleButton Then
            RaiseEvent LeftMouseClicked()
            SetButtonToToggleValue()
        Else
            RaiseEvent LeftMouseClicked()
            SetButtonUp()
        End If
    End Sub

    Private Sub SetButtonRestricted()
        Me.Opacity = 0.4
        rctBorder.Visibility = Visibility.Hidden
        rctShadow.Visibility = Visibility.Hidden
    End Sub
    Private Sub SetButtonQuiet()
        ' Passing Nothing removes any strobe animation, so the image returns to its base opacity.
        imgLabel.BeginAnimation(Image.OpacityProperty, Nothing)
        Me.Opacity = 0.7
        rctBorder.Visibility = Visibility.Hidden
        rctShadow.Visibility = Visibility.Hidden
    End Sub

    Private Sub SetButtonUp()
        imgLabel.BeginAnimation(Image.OpacityProperty, Nothing)
        Me.Opacity = 1
        ' Up and down move the border margin between right/bottom and left/top, shifting the
        ' border by one pixel so it looks pressed.
        rctBorder.Margin = New Thickness(0, 0, 1, 1)
        rctBorder.Visibility = Visibility.Visible
        rctShadow.Visibility = Visibility.Visible
    End Sub

    Private Sub SetButtonDown()
        imgLabel.BeginAnimation(Image.OpacityProperty, Nothing)
        Me.Opacity = 1
        rctBorder.Margin = New Thickness(1, 1, 0, 0)
        rctBorder.Visibility = Visibility.Visible
        rctShadow.Visibility = Visibility.Visible
    End Sub

    ''' <summary>
    ''' The default of True gives an unpressed toggle the quiet look, and mouse enter passes False
    ''' to get the up look instead.
    ''' </summary>
    Private Sub SetButtonToToggleValue(Optional ByVal bSetToQuiet As Boolean = True)
        If m_isTogglePressed Then
            If m_isToggleStrobe Then
                SetButtonStrobe()
            Else
                SetButtonDown()
            End If
        Else
            If bSetToQuiet Then
                SetButtonQuiet()
            Else
                SetButtonUp()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Strobe leaves the control's opacity unchanged and fades only the image from 1 to 0.2 over
    ''' one second and back, forever, until a later BeginAnimation with Nothing clears it.
    ''' </summary>
    Private Sub SetButtonStrobe()
        rctBorder.Visibility = Visibility.Hidden
        rctShadow.Visibility = Visibility.Hidden

        Dim blinker As New DoubleAnimation(1, 0.2, New Duration(TimeSpan.FromSeconds(1)))
        blinker.AutoReverse = True
        blinker.RepeatBehavior = RepeatBehavior.Forever
        imgLabel.BeginAnimation(Image.OpacityProperty, blinker)

    End Sub
End Class
