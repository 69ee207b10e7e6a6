Imports System.Windows

Public Class TrialProgress
    Private m_DaysLeft As Int32 = 0
    Private m_DaysTotal As Int32 = 0
    Private m_bShowOtherButtons As Boolean

    Public Sub New(ByVal iDaysLeft As Int32, ByVal iDaysTotal As Int32, ByVal bShowOtherButtons As Boolean)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

        Me.Owner = System.Windows.Application.Current.MainWindow

        m_DaysLeft = iDaysLeft
        m_DaysTotal = iDaysTotal
        m_bShowOtherButtons = bShowOtherButtons

    End Sub

    Private Sub Window_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Tag = Nothing

        ' Days left picks the wording. Zero or less gives the last-day text, exactly 1 gives the
        ' one-more-day text, and 2 or more shows the count, so 5 gives "Your have 5 days
        ' available."
        If m_DaysLeft < 1 Then
            txtTitleDays.Text = "You are on the last day of your trial."
        ElseIf m_DaysLeft < 2 Then
            txtTitleDays.Text = "Your have one more day available in addition to today."
        Else
            txtTitleDays.Text = "Your have " & m_DaysLeft & " days available."
        End If

        ' When the flag is False, the Upgrade button keeps whatever visibility it was declared
        ' with.
        If m_bShowOtherButtons = True Then
            btUpgrade.Visibility = System.Windows.Visibility.Visible
        End If

        ' The pie is split into used days and remaining days. With 30 total and 12 left, that
        ' gives 18 and 12.
        PieChart.Draw(m_DaysTotal - m_DaysLeft, m_DaysLeft)


    End Sub

    Public ReadOnly Property Theme() As DataModel.clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btOk_Click(sender As Object, e As RoutedEventArgs) Handles btOk.Click

        Me.Close()

    End Sub

    Private Sub btUpgrade_Click(sender As Object, e As RoutedEventArgs) Handles btUpgrade.Click
        Me.Tag = "Upgrade"

        Me.Close()
    End Sub
End Class
