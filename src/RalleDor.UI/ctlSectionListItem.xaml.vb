' Shows one UDSection as a card: title, opening prose, a status box, created, modified and status
' dates, word count, and child sections nested below it. On Loaded the card fills itself from the
' section and builds one child card per subsection, which repeats down the tree. A status change
' goes from the combo box into the section's Status, then BindToStatus stamps and shows the
' matching date and sets the status colour. m_bLoading is raised only while Loaded sets the combo
' box, so stored dates are shown instead of being replaced with Now. When bRestricted is True the
' status is held at index 0 and no dates or colours follow from it.
Imports System.ComponentModel
Imports System.Windows.Media
Imports RalleDor.DataModel
Imports System.Windows.Media.Effects

Partial Public Class ctlSectionListItem
    Private m_objSection As UDSection
    Private m_bLoading As Boolean
    Sub New(ByVal objSection As UDSection)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objSection = objSection

    End Sub

    Private Sub ctlSectionListItem_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        txtTitle.Text = m_objSection.txtName
        txtSectionProseStart.Text = m_objSection.txtProseStart

        ' Setting index 0 here also runs cbStatus_SelectionChanged, which writes 0 into the
        ' section's Status.
        If bRestricted = True Then
            cbStatus.SelectedIndex = 0
            cbStatus.IsReadOnly = True
            cbStatus.ToolTip = "Status may only be set in RalleDor Professional"

            SetStatusAppearance(Colors.LightGray, 1.0, 10, 20, 1.0)

        Else
            ' On first load this changes the index from -1, so SelectionChanged runs. BindToStatus
            ' then shows the stored dates without re-stamping them.
            m_bLoading = True
            ' The round trip between Status and SelectedIndex needs the combo box items to be in
            ' the same order as the eStatus values.
            cbStatus.SelectedIndex = m_objSection.Status
            m_bLoading = False

        End If

        txtCreated.Text = "Created: " & m_objSection.dtCreated.ToString("dd-MMMM-yy")

        ' DEFAULT_DATE marks a section that was never modified, and its modified line then stays
        ' as the layout left it.
        If m_objSection.dtModified <> DEFAULT_DATE Then
            txtModified.Text = "Modified: " & m_objSection.dtModified.ToString("dd-MMMM-yy")
            SetVisibility(txtModified, True, False)
        End If

        txtWordCount.Text = "Word Count: " & m_objSection.WordCount

        If bRestricted = True Then
            cbStatus.SelectedIndex = 0
        End If

        ' Loaded runs again each time the control re-enters the visual tree, so clearing first
        ' keeps child cards from being added twice.
        spSections.Children.Clear()

        'refresh list
        Dim objSection As UDSection
        Dim objItem As ctlSectionListItem

        ' Each child card fills its own subsections when it loads, so the whole section tree is
        ' built one level at a time.
        For Each objSection In m_objSection.objSections
            objItem = New ctlSectionListItem(objSection)
            spSections.Children.Add(objItem)
        Next

    End Sub

    Private Sub txtTitle_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles txtTitle.KeyUp
        m_objSection.txtName = txtTitle.Text
    End Sub

    Private Sub cbStatus_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbStatus.SelectionChanged
        If bRestricted = True Then
            cbStatus.SelectedIndex = 0
            e.Handled = True
        End If

        ' Under restriction the index was just forced to 0, so the section is always saved as
        ' index 0.
        m_objSection.Status = cbStatus.SelectedIndex
        BindToStatus()
    End Sub

    Sub BindToStatus()
        If bRestricted = True Then Exit Sub

        ' Set before the Select so that a status outside the three cases still shows the stored
        ' completed date.
        txtCompleted.Text = "Completed: " & m_objSection.dtCompleted.ToString("dd-MMMM-yy")

        Select Case m_objSection.Status
            Case UDObject.eStatus.Completed
                txtDraft.Text = "Draft: " & m_objSection.dtDraft.ToString("dd-MMMM-yy")
                ' Only a real user choice stamps the date. Inside Loaded the stored date is shown
                ' unchanged.
                If Not m_bLoading Then m_objSection.dtCompleted = Now
                txtCompleted.Text = "Completed: " & m_objSection.dtCompleted.ToString("dd-MMMM-yy")
                SetStatusAppearance(Colors.Red, 1.0, 5, 10, 1.0)

            Case UDObject.eStatus.Draft
                'clear completed date
                If Not m_bLoading Then m_objSection.dtDraft = Now
                txtDraft.Text = "Draft: " & m_objSection.dtDraft.ToString("dd-MMMM-yy")
                txtCompleted.Text = ""
                SetStatusAppearance(Colors.GreenYellow, 1.0, 5, 10, 1.0)

            ' Only the shown text is blanked; the stored draft and completed dates are kept, and
            ' they come back if the status is set again.
            Case UDObject.eStatus.InProgess
                'clear draft and completed dates.
                txtDraft.Text = ""
                txtCompleted.Text = ""
                SetStatusAppearance(Colors.Yellow, 1.0, 5, 10, 1.0)

        End Select

    End Sub

    Private Sub imgSection_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgSection.MouseLeftButtonDown
        m_objSection.IsSelected = True
    End Sub

    'Simple helper function to deal with status appearance
    Friend Overridable Sub SetStatusAppearance(objEffectColor As Color, _
                                        fEffectOpacity As Single, _
                                        iEffectShadowDepth As Integer, _
                                        iEffectBlurRadius As Integer, _
                                        Optional fOpacity As Single = 1.0)

        Me.Opacity = fOpacity

        ' One new effect object is shared by the image and the title, so both always show the same
        ' shadow.
        Dim shadowEffect As DropShadowEffect = New DropShadowEffect()
        shadowEffect.Color = objEffectColor
        shadowEffect.BlurRadius = iEffectBlurRadius
        shadowEffect.Opacity = fEffectOpacity
        shadowEffect.ShadowDepth = iEffectShadowDepth

        imgSection.Effect = shadowEffect
        txtTitle.Effect = shadowEffect

    End Sub
End Class
