' A WPF editor toolbar that holds no text itself: each button click or combo selection is turned
' into a public Request_ event, and the host editor does the editing. Most toggle buttons have a
' matching read/write property so the host can read or set their pressed state. Some buttons act
' as groups: numbering and bullets clear each other, the two paragraph-direction buttons work like
' a radio pair, and the four alignment buttons work like a radio group. Font colour goes through a
' separate picker window and comes back later through a second event. NotesMode and Restricted
' reconfigure buttons and tooltips.
Imports System.ComponentModel

Partial Public Class ctlEditorToolbar

    ''' <summary>
    ''' Sorts the font family list by each FontFamily's Source name through the items view. The sort
    ''' list is cleared first because Loaded can fire more than once when the control re-enters the
    ''' visual tree, and clearing stops duplicate sort keys from building up.
    ''' </summary>
    Private Sub ctlEditorToolbar_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        cbFontFamily.Items.SortDescriptions.Clear()
        cbFontFamily.Items.SortDescriptions.Add(New System.ComponentModel.SortDescription("Source", ListSortDirection.Ascending))
    End Sub

    Dim m_bNotesMode As Boolean = False
    ''' <summary>
    ''' The header, snapshot and notes-button changes below run on every set whatever the value, and
    ''' nothing here undoes them, so this is a one-way switch into notes layout.
    ''' </summary>
    Public WriteOnly Property NotesMode() As Boolean
        Set(ByVal value As Boolean)
            m_bNotesMode = value
            tbHeader.Text = "Notes"
            SetVisibility(btSnapshot, False, False)
            btNotes.Restricted = True
            btNotes.ToolTip = "Side Notes are not available for this notes panel"
        End Set
    End Property

    ''' <summary>
    ''' The plain command buttons (undo, redo, snapshot, paste, cut, copy) carry no state, so their
    ''' events pass no arguments and only forward the click.
    ''' </summary>
    Public Event Request_Undo()
    Private Sub btUndo_LeftMouseClicked() Handles btUndo.LeftMouseClicked
        RaiseEvent Request_Undo()
    End Sub
    Public Event Request_Redo()
    Private Sub btRedo_LeftMouseClicked() Handles btRedo.LeftMouseClicked
        RaiseEvent Request_Redo()
    End Sub
    Public Event Request_Snapshot()
    Private Sub btSnapshot_LeftMouseClicked() Handles btSnapshot.LeftMouseClicked
        RaiseEvent Request_Snapshot()
    End Sub
    Public Event Request_Paste()
    Private Sub btPaste_LeftMouseClicked() Handles btPaste.LeftMouseClicked
        RaiseEvent Request_Paste()
    End Sub
    Public Event Request_Cut()
    Private Sub btCut_LeftMouseClicked() Handles btCut.LeftMouseClicked
        RaiseEvent Request_Cut()
    End Sub
    Public Event Request_Copy()
    Private Sub btCopy_LeftMouseClicked() Handles btCopy.LeftMouseClicked
        RaiseEvent Request_Copy()
    End Sub

    ''' <summary>
    ''' Toggle events pass the button's pressed state as it is after the click, so the host applies
    ''' the state shown on screen rather than flipping its own copy.
    ''' </summary>
    Public Event Request_Bold(ByVal isTogglePressed As Boolean)
    Private Sub btBold_LeftMouseClicked() Handles btBold.LeftMouseClicked
        RaiseEvent Request_Bold(btBold.isTogglePressed)
    End Sub
    ''' <summary>
    ''' Lets the host set the bold button to match the text at the caret; the setter only writes the
    ''' button state and raises no event of this class.
    ''' </summary>
    Public Property btBold_isTogglePressed() As Boolean
        Get
            Return btBold.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btBold.isTogglePressed = value
        End Set
    End Property
    Public Event Request_Italic(ByVal isTogglePressed As Boolean)
    Private Sub btItalic_LeftMouseClicked() Handles btItalic.LeftMouseClicked
        RaiseEvent Request_Italic(btItalic.isTogglePressed)
    End Sub
    Public Property btItalic_isTogglePressed() As Boolean
        Get
            Return btItalic.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btItalic.isTogglePressed = value
        End Set
    End Property
    Public Event Request_Underline(ByVal isTogglePressed As Boolean)
    Private Sub btUnderline_LeftMouseClicked() Handles btUnderline.LeftMouseClicked
        RaiseEvent Request_Underline(btUnderline.isTogglePressed)
    End Sub
    Public Property btUnderline_isTogglePressed() As Boolean
        Get
            Return btUnderline.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btUnderline.isTogglePressed = value
        End Set
    End Property
    Public Event Request_StrikeThru(ByVal isTogglePressed As Boolean)
    Private Sub btStrikeThru_LeftMouseClicked() Handles btStrikeThru.LeftMouseClicked
        RaiseEvent Request_StrikeThru(btStrikeThru.isTogglePressed)
    End Sub
    Public Property btStrikeThru_isTogglePressed() As Boolean
        Get
            Return btStrikeThru.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btStrikeThru.isTogglePressed = value
        End Set
    End Property

    Public Event Request_FontSize_Change(ByVal fSize As Double)
    ''' <summary>
    ''' The selected item is converted with CDbl, so the size list must hold items that convert to
    ''' Double, for example 12 or "12".
    ''' </summary>
    Private Sub cbFontSize_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbFontSize.SelectionChanged
        BusyIndicator.SetBusy(True)

        ' SelectedItem is Nothing when the selection is cleared, and in that case no size change
        ' is requested.
        If (cbFontSize.SelectedItem IsNot Nothing) Then
            RaiseEvent Request_FontSize_Change(CDbl(cbFontSize.SelectedItem))
        End If
        BusyIndicator.SetBusy(False)
    End Sub

    Public Event Request_FontFamily_Change(ByVal objFontFamily As System.Windows.Media.FontFamily)
    Private Sub cbFontFamily_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbFontFamily.SelectionChanged
        ' Any exception from a handler of the family-change event is caught below, so the busy
        ' flag set here is always cleared again.
        BusyIndicator.SetBusy(True)
        Try
            ' Exit Try jumps to just after End Try, so an empty selection still reaches
            ' SetBusy(False).
            If cbFontFamily.SelectedItem Is Nothing Then Exit Try
            RaiseEvent Request_FontFamily_Change(CType(cbFontFamily.SelectedItem, System.Windows.Media.FontFamily))
        Catch ex As Exception
            ' some error - fonts that can't handle non-latin text? particularly vector with many glyphs?
        End Try
        BusyIndicator.SetBusy(False)
    End Sub

    Public Event Request_FontColorChange()
    Private Sub btFontColourLeftMouseClicked() Handles btFontColour.LeftMouseClicked
        ' A new picker window is created on every click; it is shown modelessly, so the chosen
        ' colour arrives later through ColorSelected rather than as a return value.
        Dim objColorPicker As New dlgColorPicker
        ' Places the picker at the screen position of the colour button so it opens next to the
        ' toolbar.
        Dim pOffset As System.Windows.Point = GetScreenPositionOfControl(btFontColour, Me)
        objColorPicker.Left = pOffset.X
        objColorPicker.Top = pOffset.Y
        ' The picker's ColorSelected is routed through FontColorSelected, which re-raises it as
        ' FontColorSelectedRequest for the host.
        AddHandler objColorPicker.ColorSelected, AddressOf FontColorSelected
        objColorPicker.Show()
        objColorPicker.Focus()
    End Sub
    Public Event FontColorSelectedRequest(ByVal Brush As System.Windows.Media.Brush)
    ''' <summary>
    ''' Only forwards the brush from the picker, so the host needs to handle only this toolbar's
    ''' event and not the picker window.
    ''' </summary>
    Private Sub FontColorSelected(ByVal Brush As System.Windows.Media.Brush)
        RaiseEvent FontColorSelectedRequest(Brush)
    End Sub

    Public Event Request_ImageInsert()
    Private Sub btImageLeftMouseClicked() Handles btImage.LeftMouseClicked
        RaiseEvent Request_ImageInsert()
    End Sub

    Public Event Request_Numbering(ByVal isTogglePressed As Boolean)
    Private Sub btNumbering_LeftMouseClicked() Handles btNumbering.LeftMouseClicked
        ' Numbering and bullets clear each other. If numbering is now pressed, bullets is
        ' released: with bullets on, a click on numbering gives numbering on and bullets off, and
        ' then Request_Numbering(True). Turning numbering off leaves bullets as it is.
        If btNumbering.isTogglePressed = True Then
            btBullets.isTogglePressed = False
        End If
        RaiseEvent Request_Numbering(btNumbering.isTogglePressed)
    End Sub
    Public Property btNumbering_isTogglePressed() As Boolean
        Get
            Return btNumbering.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btNumbering.isTogglePressed = value
        End Set
    End Property
    Public Event Request_Bullets(ByVal isTogglePressed As Boolean)
    Private Sub btBullets_LeftMouseClicked() Handles btBullets.LeftMouseClicked
        ' The mirror of the numbering rule: pressing bullets releases numbering, and releasing
        ' bullets changes nothing else.
        If btBullets.isTogglePressed = True Then
            btNumbering.isTogglePressed = False
        End If

        RaiseEvent Request_Bullets(btBullets.isTogglePressed)
    End Sub
    Public Property btBullets_isTogglePressed() As Boolean
        Get
            Return btBullets.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btBullets.isTogglePressed = value
        End Set
    End Property
    Public Event Request_ParaLeftToRight(ByVal isTogglePressed As Boolean)
    ''' <summary>
    ''' Works like one button of a radio pair. A click that leaves the button unpressed is undone
    ''' and no event is raised, so only a click on RTL can clear LTR.
    ''' </summary>
    Private Sub btParaLeftToRight_LeftMouseClicked() Handles btParaLeftToRight.LeftMouseClicked
        '? You can never press LTR and retain it only when you press RTL
        If (btParaLeftToRight.isTogglePressed = False) Then
            ' Pressed again at once so one direction always shows as selected; the host gets no
            ' event because the direction has not changed.
            btParaLeftToRight.isTogglePressed = True
            Exit Sub
        End If

        ' A real change to LTR releases RTL before the host is told, so both buttons are never
        ' pressed together.
        btParaRightToLeft.isTogglePressed = False
        RaiseEvent Request_ParaLeftToRight(btParaLeftToRight.isTogglePressed)
    End Sub
    Public Property btParaLeftToRight_isTogglePressed() As Boolean
        Get
            Return btParaLeftToRight.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btParaLeftToRight.isTogglePressed = value
        End Set
    End Property
    Public Event Request_ParaRightToLeft(ByVal isTogglePressed As Boolean)
    ''' <summary>
    ''' Same radio-pair rule as the LTR handler, with the two buttons swapped.
    ''' </summary>
    Private Sub btParaRightToLeft_LeftMouseClicked() Handles btParaRightToLeft.LeftMouseClicked
        '? You can never press RTL and retain it only when you press LTR
        If (btParaRightToLeft.isTogglePressed = False) Then
            btParaRightToLeft.isTogglePressed = True
            Exit Sub
        End If

        btParaLeftToRight.isTogglePressed = False
        RaiseEvent Request_ParaRightToLeft(btParaRightToLeft.isTogglePressed)
    End Sub
    Public Property btParaRightToLeft_isTogglePressed() As Boolean
        Get
            Return btParaRightToLeft.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btParaRightToLeft.isTogglePressed = value
        End Set
    End Property

    Public Event Request_AlignLeft(ByVal isTogglePressed As Boolean)
    ''' <summary>
    ''' Left, centre, right and justify form a radio group, and each handler follows the same
    ''' pattern. If centre is pressed and the user clicks left, left becomes pressed, the other
    ''' three are released, and Request_AlignLeft(True) is raised.
    ''' </summary>
    Private Sub btAlignLeft_LeftMouseClicked() Handles btAlignLeft.LeftMouseClicked
        ' A click on the alignment already active leaves it unpressed, so it is pressed again and
        ' no event is raised; alignment can only change by choosing another one.
        If (btAlignLeft.isTogglePressed = False) Then
            btAlignLeft.isTogglePressed = True
            Exit Sub
        End If
        btAlignCentre.isTogglePressed = False
        btAlignRight.isTogglePressed = False
        btAlignJustify.isTogglePressed = False
        RaiseEvent Request_AlignLeft(btAlignLeft.isTogglePressed)
    End Sub
    Public Property btAlignLeft_isTogglePressed() As Boolean
        Get
            Return btAlignLeft.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btAlignLeft.isTogglePressed = value
        End Set
    End Property
    Public Event Request_AlignCentre(ByVal isTogglePressed As Boolean)
    ''' <summary>
    ''' Radio-group handler for centre: it re-presses itself if released by the click, otherwise it
    ''' releases left, right and justify, then raises its event.
    ''' </summary>
    Private Sub btAlignCentre_LeftMouseClicked() Handles btAlignCentre.LeftMouseClicked
        If (btAlignCentre.isTogglePressed = False) Then
            btAlignCentre.isTogglePressed = True
            Exit Sub
        End If
        btAlignLeft.isTogglePressed = False
        btAlignRight.isTogglePressed = False
        btAlignJustify.isTogglePressed = False
        RaiseEvent Request_AlignCentre(btAlignCentre.isTogglePressed)
    End Sub
    Public Property btAlignCentre_isTogglePressed() As Boolean
        Get
            Return btAlignCentre.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btAlignCentre.isTogglePressed = value
        End Set
    End Property
    Public Event Request_AlignRight(ByVal isTogglePressed As Boolean)
    ''' <summary>
    ''' Radio-group handler for right, the same as left and centre but releasing the other three
    ''' buttons.
    ''' </summary>
    Private Sub btAlignRight_LeftMouseClicked() Handles btAlignRight.LeftMouseClicked
        If (btAlignRight.isTogglePressed = False) Then
            btAlignRight.isTogglePressed = True
            Exit Sub
        End If

        btAlignLeft.isTogglePressed = False
        btAlignCentre.isTogglePressed = False
        btAlignJustify.isTogglePressed = False
        RaiseEvent Request_AlignRight(btAlignRight.isTogglePressed)
    End Sub
    Public Property btAlignRight_isTogglePressed() As Boolean
        Get
            Return btAlignRight.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btAlignRight.isTogglePressed = value
        End Set
    End Property
    Public Event Request_AlignJustify(ByVal isTogglePressed As Boolean)
    ''' <summary>
    ''' Radio-group handler for justify, the last of the four alignment buttons; it keeps the same
    ''' rule of exactly one pressed button after a click.
    ''' </summary>
    Private Sub btAlignJustify_LeftMouseClicked() Handles btAlignJustify.LeftMouseClicked
        If (btAlignJustify.isTogglePressed = False) Then
            btAlignJustify.isTogglePressed = True
            Exit Sub
        End If

        btAlignLeft.isTogglePressed = False
        btAlignCentre.isTogglePressed = False
        btAlignRight.isTogglePressed = False
        RaiseEvent Request_AlignJustify(btAlignJustify.isTogglePressed)
    End Sub
    Public Property btAlignJustify_isTogglePressed() As Boolean
        Get
            Return btAlignJustify.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btAlignJustify.isTogglePressed = value
        End Set
    End Property

    ''' <summary>
    ''' When NotesMode has been set, the notes button is restricted.
    ''' </summary>
    Public Event Request_Notes(ByVal isTogglePressed As Boolean)
    Private Sub btNotes_LeftMouseClicked() Handles btNotes.LeftMouseClicked
        RaiseEvent Request_Notes(btNotes.isTogglePressed)
    End Sub
    Public Property btNotes_isTogglePressed() As Boolean
        Get
            Return btNotes.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btNotes.isTogglePressed = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the spelling button's post-click state to the host, with no link to the other
    ''' toggles.
    ''' </summary>
    Public Event Request_Spelling(ByVal isTogglePressed As Boolean)
    Private Sub btSpelling_LeftMouseClicked() Handles btSpelling.LeftMouseClicked
        RaiseEvent Request_Spelling(btSpelling.isTogglePressed)
    End Sub
    Public Property btSpelling_isTogglePressed() As Boolean
        Get
            Return btSpelling.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btSpelling.isTogglePressed = value
        End Set
    End Property

    ''' <summary>
    ''' The word panel toggle can also be restricted through the Restricted property, which also
    ''' changes its tooltip.
    ''' </summary>
    Public Event Request_Words(ByVal isTogglePressed As Boolean)
    Private Sub btWords_LeftMouseClicked() Handles btWords.LeftMouseClicked
        RaiseEvent Request_Words(btWords.isTogglePressed)
    End Sub
    Public Property btWords_isTogglePressed() As Boolean
        Get
            Return btWords.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btWords.isTogglePressed = value
        End Set
    End Property

    ''' <summary>
    ''' The read-back toggle is one of the three buttons whose restriction and tooltip Restricted
    ''' sets.
    ''' </summary>
    Public Event Request_Readback(ByVal isTogglePressed As Boolean)
    Private Sub btReadback_LeftMouseClicked() Handles btReadback.LeftMouseClicked
        RaiseEvent Request_Readback(btReadback.isTogglePressed)
    End Sub
    Public Property btReadback_isTogglePressed() As Boolean
        Get
            Return btReadback.isTogglePressed
        End Get
        Set(ByVal value As Boolean)
            btReadback.isTogglePressed = value
        End Set
    End Property
    ''' <summary>
    ''' Dictate is exposed only as an event; no property here reads or sets its pressed state.
    ''' </summary>
    Public Event Request_Dictate(ByVal isTogglePressed As Boolean)
    Private Sub btDictate_LeftMouseClicked() Handles btDictate.LeftMouseClicked
        RaiseEvent Request_Dictate(btDictate.isTogglePressed)
    End Sub

    ''' <summary>
    ''' Applies restriction to the words, snapshot and read-back buttons together and chooses their
    ''' tooltips from the value passed in.
    ''' </summary>
    Public WriteOnly Property Restricted() As Boolean
        Set(ByVal value As Boolean)
            btWords.Restricted = bRestricted
            btSnapshot.Restricted = bRestricted
            btReadback.Restricted = bRestricted

            ' When True, each tooltip explains why the feature is unavailable; when False, the
            ' tooltips go back to describing what each button does.
            If (value = True) Then
                btWords.ToolTip = "The Word Lookup panel is only available in RalleDor Professional"
                btSnapshot.ToolTip = "Snapshots can only be taken with RalleDor Professional"
                btReadback.ToolTip = "Read back is only available in RalleDor Professional"
            Else
                btWords.ToolTip = "Toggle the Find, Replace, Dictionary and Thesaurus panel"
                btSnapshot.ToolTip = "Take a snapshot of this section now"
                btReadback.ToolTip = "Read back all or the selected text"
            End If
        End Set
    End Property
End Class
