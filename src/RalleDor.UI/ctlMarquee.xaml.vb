' Scrolls a text block horizontally across a canvas as an endless marquee, driven by a four-value
' state that the State property turns into storyboard actions. Mouse clicks on the main grid step
' through the states, while setting Text or loading the control resets it to Stopped, which shows
' the start text instead. Play builds a new storyboard, and the Pause and Resumed steps act on
' that stored storyboard, so they rely on Play having run first.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation

Partial Public Class ctlMarquee

    Private _marqueeTimeInSeconds As Double = 30.0

    Enum eState As Byte
        Stopped = 0
        Play = 1
        Pause = 2
        Resumed = 3
    End Enum

    ''' <summary>
    ''' Read back by State's getter; it still holds the previous state while a transition runs,
    ''' because the setter assigns it only after the matching action.
    ''' </summary>
    Private m_State As eState = ctlMarquee.eState.Stopped
    Private m_objSB As Storyboard

    ''' <summary>
    ''' Contains Marquee Text
    ''' </summary>
    Public WriteOnly Property Text() As String
        Set(ByVal value As String)
            ' Resetting first stops any running scroll, so new text waits behind the start text
            ' until the next click.
            State = ctlMarquee.eState.Stopped
            tbMarquee.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Marquee Start Text
    ''' </summary>
    Public WriteOnly Property StartText() As String
        Set(ByVal value As String)
            tbStart.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Length it takes for the text to travel across the screen
    ''' </summary>
    Public Property MarqueeTimeInSeconds() As Double
        Get
            Return _marqueeTimeInSeconds
        End Get
        Set(ByVal value As Double)
            _marqueeTimeInSeconds = value
        End Set
    End Property

    Private Sub ctlMarquee_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        State = ctlMarquee.eState.Stopped
    End Sub

    ''' <summary>
    ''' Marquee state code
    ''' </summary>
    Public Property State() As eState
        Get
            Return m_State
        End Get
        Set(ByVal value As eState)
            Select Case value
                Case eState.Stopped
                    Stopped()
                Case eState.Play
                    Play()
                Case eState.Pause
                    Pause()
                Case eState.Resumed
                    Resumed()
            End Select
            m_State = value
        End Set
    End Property

    Private Sub grdMain_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles grdMain.MouseDown
        ' Clicks cycle Stopped, Play, Pause, Resumed, Pause, Resumed and so on; a click never
        ' returns the control to Stopped.
        Select Case m_State
            Case eState.Stopped
                State = ctlMarquee.eState.Play
            Case eState.Play
                State = ctlMarquee.eState.Pause
            Case eState.Pause
                State = ctlMarquee.eState.Resumed
            Case eState.Resumed
                State = ctlMarquee.eState.Pause
        End Select
    End Sub

    Private Sub Stopped()
        SetVisibility(tbMarquee, False)
        SetVisibility(tbStart, True)

        'stop current stuff, and stay stopped
        If (Not (m_objSB Is Nothing)) And (State <> eState.Stopped) Then
            m_objSB.Stop()
            m_objSB = Nothing
        End If

    End Sub

    Private Sub Play()
        'figure out to put text in middle of Canvas
        Dim lHeight As Double = cnvMain.ActualHeight - tbMarquee.ActualHeight
        Dim d As DoubleAnimation

        ' The top margin centres the text vertically, e.g. a canvas 100 high and text 20 high give
        ' a margin of 40.
        tbMarquee.Margin = New Thickness(0, lHeight / 2, 0, 0)

        d = New DoubleAnimation()
        ' Canvas.Right runs from minus the text width, which puts the whole text past the right
        ' edge, to the canvas width, where its right edge meets the left edge, so the text enters
        ' and leaves fully; widths are read once here, so a resize during a run keeps the old
        ' path.
        d.From = -tbMarquee.ActualWidth
        d.To = cnvMain.ActualWidth
        d.RepeatBehavior = RepeatBehavior.Forever

        d.Duration = New Duration(TimeSpan.FromSeconds(_marqueeTimeInSeconds))

        m_objSB = New Storyboard
        Storyboard.SetTarget(d, tbMarquee)
        Storyboard.SetTargetProperty(d, New PropertyPath("(Canvas.Right)"))
        m_objSB.Children.Add(d)
        m_objSB.Begin()

        SetVisibility(tbStart, False)
        SetVisibility(tbMarquee, True)
    End Sub

    Private Sub Pause()
        m_objSB.Pause()
    End Sub

    Private Sub Resumed()
        m_objSB.Resume()
    End Sub

End Class
