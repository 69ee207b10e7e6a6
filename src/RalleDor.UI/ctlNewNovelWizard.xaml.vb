' A wizard for starting a new novel that fills a fresh document container from what the user
' enters on its tabs. On load it sets a default target date and links the thoughts editor to the
' container's thought object. Moving between tabs with Back and Next switches the button captions,
' visibility and enabled state. The first-time tip hides the thoughts editor until it is dismissed
' or turned off in the saved settings. Finish writes the name, the optional target and the chosen
' sections into the container, while Cancel drops the container; both then raise Finished.
Imports System.Windows.Input

Public Class ctlNewNovelWizard

    Private m_objUDoc As New RalleDor.DataModel.UDContainer

    Public ReadOnly Property objUDoc As RalleDor.DataModel.UDContainer
        Get
            Return m_objUDoc
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

        Me.DataContext = Me

    End Sub

    Private Sub ctlNewNovelWizard_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        Dim iYear As Integer = Date.Today.Year

        'Automatically use next year if we are past November
        If Date.Today.Month > 11 Then iYear += 1

        dtTarget.SelectedDate = New Date(iYear, 11, 30)

        ' Calls the handler directly so the target controls start enabled or disabled to match the
        ' checkbox's initial state, since no Checked or Unchecked event has fired yet.
        ckIsTarget_Checked(Nothing, Nothing)

        objThoughts.objThought = m_objUDoc.objThought

        objThoughts.Restricted = bRestricted


    End Sub

    Public ReadOnly Property Theme As RalleDor.DataModel.clsTheme
        Get
            Return objTheme
        End Get
    End Property

    Private Sub TestForFirstThoughtTip(Optional ByVal bNoTipOverride As Boolean = False)

        ' Shows the thoughts editor when the tip is flagged off in settings or the caller
        ' overrides it; otherwise it shows the tip and disables Next until OK is pressed.
        If CBool(My.Settings.TipFlags And RalleDor.DataModel.xdTipFlags.NewProjectThoughtDisplay) _
            Or bNoTipOverride Then


            SetVisibility(grdFirstTimeTip, False, False)
            SetVisibility(objThoughts, True, False)

            btNext.IsEnabled = True

        Else

            SetVisibility(grdFirstTimeTip, True, False)
            SetVisibility(objThoughts, False, False)

            btNext.IsEnabled = False

        End If

    End Sub


    Public Event Finished()

    Private Sub btCancel_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btCancel.Click

        'Unload all the data.
        m_objUDoc = Nothing

        RaiseEvent Finished()

    End Sub

    Private Sub TestCreateSection(ByVal objCheckBox As System.Windows.Controls.CheckBox, ByVal szTitle As String)

        ' IsChecked is nullable, and an indeterminate (Nothing) state adds no section.
        If objCheckBox.IsChecked Then m_objUDoc.objWriting.AddNewSection(szTitle)

    End Sub

    Private Sub ckIsTarget_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckIsTarget.Checked, ckIsTarget.Unchecked

        TargetTxt1.IsEnabled = ckIsTarget.IsChecked
        txtWords.IsEnabled = ckIsTarget.IsChecked
        TargetTxt2.IsEnabled = ckIsTarget.IsChecked
        dtTarget.IsEnabled = ckIsTarget.IsChecked

    End Sub

    Private Sub txtWords_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtWords.KeyUp

        Dim szNew As String = ""
        ' Keeps only digits so the word count can be parsed, and moves the caret back past the
        ' characters it removes.
        Dim iNewPoint As Integer = txtWords.SelectionStart
        For Each [cChar] As Char In txtWords.Text

            If Char.IsDigit([cChar]) Then

                szNew &= [cChar]

            End If

        Next

        ' Subtracts each removed character before the caret from the caret position. Example: "5a000" with the
        ' caret after "a" (2) becomes "5000" with the caret at 1.
        For Each [cChar] As Char In txtWords.Text.Substring(0, txtWords.SelectionStart)
            If Not Char.IsDigit([cChar]) Then iNewPoint -= 1
        Next

        txtWords.Text = szNew

        txtWords.SelectionStart = iNewPoint

    End Sub

    Private Sub btOK_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btOK.Click

        If ckNotAgain.IsChecked Then

            ' Saving the flag makes later wizards skip the tip and show the thoughts editor at
            ' once.
            My.Settings.TipFlags = My.Settings.TipFlags Or RalleDor.DataModel.xdTipFlags.NewProjectThoughtDisplay
            My.Settings.Save()

        End If

        ' The override shows the thoughts editor even when "not again" was left unchecked, so the
        ' tip only returns in a later wizard.
        TestForFirstThoughtTip(True)

    End Sub

    Private Sub tbMain_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged

        ' Tab 0 holds the name and structure, tab 1 the thoughts editor whose Next acts as Finish,
        ' and tab 2 disables Next.
        Select Case tbMain.SelectedIndex

            Case 0
                txtName.Focus()
                btNext.Text = "Next >>"

                SetVisibility(btBack, False, False)
                SetVisibility(btNext, True, False)

                btNext.IsEnabled = True

            Case 1

                TestForFirstThoughtTip()

                btNext.Text = "Finish"

                SetVisibility(btBack, True, False)
                SetVisibility(btNext, True, False)

            Case 2

                SetVisibility(btBack, True, False)

                objHelpViewer.Navigate(Nothing, False, "", "")

                btNext.IsEnabled = False

        End Select

    End Sub

    Private Sub btBack_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btBack.Click

        ' Back always returns to the first tab, even from tab 2.
        If tbMain.SelectedIndex > 0 Then

            tbMain.SelectedIndex = 0

        End If

    End Sub

    Private Sub btNext_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btNext.Click

        ' On the first tab Next only advances; on any other tab it validates and builds the
        ' document.
        If tbMain.SelectedIndex = 0 Then

            tbMain.SelectedIndex = 1

        Else

            ' An empty name sends the user back to the first tab and changes nothing.
            If txtName.Text = "" Then

                ProductMessageBox("Please give you new novel a name", MsgBoxStyle.OkOnly, "RalleDor")
                tbMain.SelectedIndex = 0

            Else

                objUDoc.txtName = txtName.Text

                If ckIsTarget.IsChecked Then

                    Dim iWords As Integer
                    ' If the text does not parse, for example when it is empty, the container's
                    ' word target is left as it was while the date is still set.
                    If Integer.TryParse(txtWords.Text, iWords) Then objUDoc.objProductivity.iTargetWordCount = iWords
                    objUDoc.objProductivity.dtTarget = CDate(dtTarget.SelectedDate)

                End If

                ' Sections are added in reading order: front matter, then chapters, then back
                ' matter.
                TestCreateSection(ckForeTitle, "Title Page")
                TestCreateSection(ckForeForeword, "Foreword")
                TestCreateSection(ckForePreface, "Preface")
                TestCreateSection(ckForeAcknowledgments, "Acknowledgments")
                TestCreateSection(ckForeIntroduction, "Introduction")
                TestCreateSection(ckForePrologue, "Prologue")

                ' The combo index is zero-based, so index 2 creates Chapter 1 to Chapter 3; with
                ' no selection (-1) the loop runs zero times.
                For iChapter As Integer = 1 To cbChapters.SelectedIndex + 1

                    m_objUDoc.objWriting.AddNewSection("Chapter " & iChapter)

                Next

                TestCreateSection(ckBackEpilogue, "Epilogue")
                TestCreateSection(ckBackAfterword, "Afterword")
                TestCreateSection(ckBackConclusion, "Conclusion")
                TestCreateSection(ckBackAppendum, "Appendum")
                TestCreateSection(ckBackGlossary, "Glossary")
                TestCreateSection(ckBackBibliography, "Bibliography")

                ' Syncs the editor's contents into the thought object before listeners read the
                ' finished container.
                objThoughts.SyncToThoughtObject()
                RaiseEvent Finished()

            End If


        End If

    End Sub

End Class
