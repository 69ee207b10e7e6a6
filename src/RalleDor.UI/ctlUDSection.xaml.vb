' Hosts the editing view for one UDSection, with prose and notes editors, a thoughts panel, a
' review tab and a help tab inside the tbMain tab control. Assigning objItem loads the section's
' documents, fonts, labels and side notes into the editors and restores the tab last used. While
' editing, the content lives in the controls. PushToObject copies it back into the section when
' the section raises GiveMeYourDataRequest and before a snapshot. Tab changes are recorded on the
' section and reported through AddToHistory.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports System.Windows.Input
Imports RalleDor.DataModel

Public Class ctlUDSection
    ''' <summary>
    ''' Index of the thoughts tab in tbMain; index 0 is the section's own tab, which the history
    ''' logic in tbMain_SelectionChanged relies on.
    ''' </summary>
    Private Const THOUGHTTAB As Integer = 1

    Private WithEvents m_objItem As UDSection
    Property objItem() As UDSection
        Get
            Return m_objItem
        End Get
        Set(ByVal value As UDSection)
            m_objItem = value
            ' Every assignment rebinds all editors, so the controls show the section just set.
            BindControls()
        End Set
    End Property

    Private Sub BindControls()
        ' Changing tbMain's selection here can raise tbMain_SelectionChanged, which writes the
        ' flag back and raises AddToHistory, since m_objItem is already set.
        If m_objItem.bThoughtTabActive Then
            SetTabIndex(THOUGHTTAB)
        Else
            SetTabIndex(0)
        End If

        Dim objRoot = m_objItem.objDocument

        objProse.Document = m_objItem.objFDProse
        objProse.SetDefaultFont(objRoot.DefaultFontFamily, objRoot.DefaultFontSize)
        objProse.SetHeaderLabels(m_objItem.txtName, m_objItem.objDocument.txtName)
        objProse.SyncSideNotesFromThoughtObject(m_objItem.objSideNoteThought)
        objNotes.Document = m_objItem.objFDNotes
        objNotes.NotesMode = True
        objNotes.SetHeaderLabels(m_objItem.txtName, m_objItem.objDocument.txtName)

        objThoughts.objThought = m_objItem.objThought
        objThoughts.Restricted = bRestricted
        objProse.Restricted = bRestricted
        objNotes.Restricted = bRestricted

    End Sub

    Private Sub tbReview_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles tbReview.PreviewMouseLeftButtonDown
        objReview.SetDetails(m_objItem.txtName, m_objItem.objDocument.txtName, objProse.Document)
    End Sub

    ''' <summary>
    ''' Runs when the section asks for its data, so the section's stored documents, side notes, word
    ''' count and thoughts catch up with what the editors hold.
    ''' </summary>
    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        m_objItem.objFDProse = objProse.Document
        objProse.SyncSideNotesToThoughtObject(m_objItem.objSideNoteThought)
        m_objItem.ScheduleWordCount(objProse.AllText)
        m_objItem.objFDNotes = objNotes.Document
        objThoughts.SyncToThoughtObject()
    End Sub

    Public Event AddToHistory(ByVal objItem As UDObject)
    Private m_bHelpLoaded As Boolean = False

    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        ' SelectionChanged bubbles up from selectors nested inside the tabs, so only events raised
        ' by tbMain itself are handled, and nothing happens before a section is bound.
        If m_objItem Is Nothing Or e.Source IsNot tbMain Then Exit Sub

        m_objItem.bThoughtTabActive = tbMain.SelectedIndex = THOUGHTTAB

        If tbMain.SelectedIndex = 0 Then
            RaiseEvent AddToHistory(m_objItem)
        End If
        If tbMain.SelectedIndex = THOUGHTTAB Then
            RaiseEvent AddToHistory(m_objItem.objThought)
        End If

        ' The help page navigates only on the first visit to its tab, and m_bHelpLoaded stays True
        ' afterwards.
        If tbMain.SelectedItem Is tabHelp AndAlso m_bHelpLoaded = False Then
            m_bHelpLoaded = True
            objHelp.Navigate(Application.Current.MainWindow, False)
        End If
    End Sub

    Public Sub SetTabIndex(ByVal TabIndex As Short)
        tbMain.SelectedIndex = TabIndex
    End Sub

    Public Sub ShowThoughtTab()
        SetTabIndex(THOUGHTTAB)
    End Sub

    Public Sub ActivateThoughtTab(Optional ByVal bActive As Boolean = True) Handles m_objItem.ActivateThoughtTabRequest
        If bActive Then SetTabIndex(THOUGHTTAB) Else SetTabIndex(0)
    End Sub


    ''' <summary>
    ''' Typing in the prose or the notes marks the document changed; the editors' find boxes do not.
    ''' </summary>
    Private Sub Editor_TextChanged(ByVal sender As Object, ByVal e As TextChangedEventArgs)
        If TypeOf e.OriginalSource Is RichTextBox Then m_objItem.SetChanged()
    End Sub

    Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
        m_objItem.SetChanged()
    End Sub

    Private Sub objProse_TakeSnapshotRequest() Handles objProse.TakeSnapshotRequest
        ' Pushing first makes the snapshot hold the text as currently edited, not the last copy
        ' the section received.
        PushToObject()
        objTips.ShowTip(clsTips.eTip.Snapshot)
        m_objItem.TakeSnapshot()
    End Sub

    WriteOnly Property Restricted As Boolean
        Set(value As Boolean)
            objThoughts.Restricted = value
            objProse.Restricted = value
            objNotes.Restricted = value
        End Set
    End Property

    Private Sub objProse_CropCreateSectionRequest(ByVal objFD As System.Windows.Documents.FlowDocument, ByVal bSubsection As Boolean, ByRef bCompleted As Boolean) Handles objProse.CropCreateSectionRequest
        ' The section's result goes back to the raising editor through the ByRef flag.
        bCompleted = Me.objItem.AddCroppedSection(objFD, bSubsection)
  End Sub
End Class
