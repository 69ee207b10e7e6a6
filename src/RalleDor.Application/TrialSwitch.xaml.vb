Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Media.Effects
Imports System.Windows.Threading

Imports RalleDor.DataModel
Imports RalleDor.UI


Public Class TrialSwitch

    Private m_DaysLeft As Int32 = 0
    Private m_DaysTotal As Int32 = 0

    Public Sub New(ByVal iDaysLeft As Int32, ByVal iDaysTotal As Int32)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DataContext = Me

        Me.Owner = System.Windows.Application.Current.MainWindow

        m_DaysLeft = iDaysLeft
        m_DaysTotal = iDaysTotal

    End Sub

    Private Sub TrialSwitch_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Me.Tag = Nothing

        ' bRestricted True means the dialog offers to enable the trial, and False means it offers
        ' to pause it. btOk_Click reads the same flag to choose the new license state.
        If UI.modMain.bRestricted = True Then
            Me.Title = "Enable RalleDor Professional Trial"
            Me.btOk.Text = "Enable Trial"
        Else
            Me.Title = "Pause RalleDor Professional Trial"
            Me.btOk.Text = "Pause Trial"
        End If

        Me.Tag = Nothing

        ' Unlike TrialProgress, today counts as one of the days left. So 2 means one day beyond
        ' today, 5 gives "another 4 days", and anything below 2 shows the last-day text.
        If m_DaysLeft < 2 Then
            txtTitleDays.Text = "You are on the last day of your trial."
        ElseIf m_DaysLeft = 2 Then
            txtTitleDays.Text = "Your have one more day available in addition to today."
        Else
            txtTitleDays.Text = "Your have another " & m_DaysLeft - 1 & " days available in addition to today."
        End If

        ' Counts of 3 or fewer are shown in red.
        If m_DaysLeft < 4 Then
            txtTitleDays.Foreground = Brushes.Red

        End If

        ' Today is drawn as used. With 30 total and 5 left, the pie gets 26 and 4.
        PieChart.Draw((m_DaysTotal - m_DaysLeft) + 1, m_DaysLeft - 1)

    End Sub

    Public ReadOnly Property Theme() As DataModel.clsTheme
        Get
            Return UI.modMain.objTheme
        End Get
    End Property

    Private Sub btOk_Click(sender As Object, e As RoutedEventArgs) Handles btOk.Click

        If UI.modMain.bRestricted = True Then
            modMain.objLicense.State = clsLicense.eState.ProTrialActive
        Else
            modMain.objLicense.State = clsLicense.eState.ProTrialStandard
        End If

        ' After the state is set and Touch(False) is called, the shared restricted flag is read
        ' back from the license rather than simply flipped. The UI then matches whatever the
        ' license reports.
        modMain.objLicense.Touch(False)
        UI.modMain.bRestricted = modMain.objLicense.Restricted

        Me.Tag = "Changed"
        Me.Close()

    End Sub

    Private Sub btCancel_Click(sender As Object, e As RoutedEventArgs) Handles btCancel.Click

        Me.Close()

    End Sub

End Class
