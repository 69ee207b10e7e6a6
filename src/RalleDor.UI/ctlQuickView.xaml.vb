' Drives a side panel that previews one object of an open document next to the main screen, and
' can swap places with the main screen. Three combos work as a chain. Picking a document fills the
' category combo, picking a category fills the item combo from the document's quick-view items,
' and picking an item shows it in the section, thought or element viewer. Each handler selects the
' first entry of the next combo unless m_RedirectInProgress is set, which lets a caller pick a
' specific item after changing the category. The host supplies the history list and handles the
' show, hide and selection-change events.
Imports RalleDor.DataModel
Imports RalleDor.Documents
Imports RalleDor.Dictionary
Imports System.Windows.Media.Animation
Imports RalleDor.CoreGen
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel

Partial Public Class ctlQuickView

    ''' <summary>
    ''' Declared WithEvents so the CollectionChanged handler below can subscribe documents that are
    ''' added after the list was handed over.
    ''' </summary>
    Private WithEvents m_objUDocs As System.Collections.ObjectModel.ObservableCollection(Of RalleDor.DataModel.UDContainer)
    Public Event ShowMeRequest()
    ''' <summary>
    ''' Backing list for the category combo, rebuilt for each document by PopulateItemTypeCombo.
    ''' </summary>
    Private objItemTypeComboItems As New ObservableCollection(Of clsComboItem)
    ''' <summary>
    ''' Backing list for the item combo. For "All Available" this field is repointed at the
    ''' document's own quick-view collection instead of being filled.
    ''' </summary>
    Private objItemComboItems As New ObservableCollection(Of UDObject)
    ''' <summary>
    ''' ByRef so a handler can hand back its list. If no handler assigns one, the list stays Nothing
    ''' and the history is left as it was.
    ''' </summary>
    Public Event RequestHistoryList(ByRef objList As List(Of UDObject))
    Public Event SelectedItemChanged(objItem As UDObject)
    ''' <summary>
    ''' Main-panel object that the quick view could not show. While it is set, a swap uses it as the
    ''' quick-view side instead of the combo selection.
    ''' </summary>
    Private objNotAvailable As UDObject = Nothing
    ''' <summary>
    ''' While True, cbItemTypes_SelectionChanged refills the items but does not select the first
    ''' one, so the caller can select its own target.
    ''' </summary>
    Private m_RedirectInProgress As Boolean = False
    Public Event HideRequest()

#Region "Initialization"
    Public Sub New()
        Me.InitializeComponent()

    End Sub

    Property objUDocs As System.Collections.ObjectModel.ObservableCollection(Of UDContainer)
        Get
            Return m_objUDocs
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of UDContainer))
            ' Each handler is removed before it is added, so a document already subscribed ends up
            ' with one subscription and not two.
            m_objUDocs = value
            For Each objDoc As UDContainer In m_objUDocs
                RemoveHandler objDoc.ThoughtInQuickViewRequest, AddressOf SideNoteThoughtRequest
                AddHandler objDoc.ThoughtInQuickViewRequest, AddressOf SideNoteThoughtRequest
            Next
        End Set
    End Property

    ''' <summary>
    ''' Documents opened after the list was handed over are heard as they join it, so a side-note
    ''' thought link can open in the quick view before the panel has ever been shown.
    ''' </summary>
    Private Sub m_objUDocs_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles m_objUDocs.CollectionChanged
        ' Only additions are handled. Documents that leave the list keep their handler.
        If e.Action <> System.Collections.Specialized.NotifyCollectionChangedAction.Add Then Exit Sub
        For Each objDoc As UDContainer In e.NewItems
            AddHandler objDoc.ThoughtInQuickViewRequest, AddressOf SideNoteThoughtRequest
        Next
    End Sub

    Private Sub ctlQuickView_Initialized(sender As Object, e As System.EventArgs) Handles MyBase.Initialized
        ' Binds the document combo to the shared list, so documents added later show up without a
        ' refresh.
        cbDocuments.ItemsSource = m_objUDocs
    End Sub

    Private Sub ctlQuickView_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If cbDocuments.Items.Count > 0 Then
            ' Selecting the first document starts the chain: item types are filled, then items,
            ' then the first item is shown.
            cbDocuments.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the history, re-lists the documents with single subscriptions, switches to the
    ''' document of objSelectedItem and lines the panel up with that object.
    ''' </summary>
    Public Sub Update()
        PopulateHistoryList()
        cbDocuments.Items.Clear()
        For Each objDoc As UDContainer In m_objUDocs
            RemoveHandler objDoc.ThoughtInQuickViewRequest, AddressOf SideNoteThoughtRequest
            AddHandler objDoc.ThoughtInQuickViewRequest, AddressOf SideNoteThoughtRequest
            cbDocuments.Items.Add(objDoc)
        Next
        cbDocuments.SelectedItem = objSelectedItem.objDocument

        SetInitialPanel(objSelectedItem)

    End Sub

#End Region

#Region "Form Actions"

    ''' <summary>
    ''' Raises ShowMeRequest first so the host reveals the panel. If the thought is not in the
    ''' current category, the handler falls back to "All Available" (index 0). If the thought is
    ''' still not listed, for example because it belongs to another document, nothing is selected.
    ''' </summary>
    Private Sub SideNoteThoughtRequest(objThought As UDThought)
        RaiseEvent ShowMeRequest()
        If Not cbItems.Items.Contains(objThought) Then
            cbItemTypes.SelectedIndex = 0
        End If
        If Not cbItems.Items.Contains(objThought) Then
            Exit Sub
        End If
        cbItems.SelectedItem = objThought

    End Sub

    ''' <summary>
    ''' Only sections are handled; any other object leaves the panel as it is. The quick view shows
    ''' the counterpart of the main panel's view. If the main panel has its thought tab active, the
    ''' section's prose is shown here; otherwise the section's thought is shown. The target is added
    ''' to the item list when missing so that selecting it succeeds.
    ''' </summary>
    Public Sub SetInitialPanel(objMainPanelObject As UDObject)
        If objMainPanelObject Is Nothing Then
            Exit Sub
        End If
        'Select the same object that is in the main panel
        If TypeOf objMainPanelObject Is UDSection Then
            'if it is a section (then I do not want to swap to the thoughts)
            m_RedirectInProgress = True
            ' Index 0 is "All Available". The redirect flag stops the first item from being shown
            ' before the target below is selected.
            cbItemTypes.SelectedIndex = 0
            m_RedirectInProgress = False
            If objMainPanelObject.bThoughtTabActive = True Then
                If Not cbItems.Items.Contains(objMainPanelObject) Then
                    objItemComboItems.Add(objMainPanelObject)
                End If
                cbItems.SelectedItem = objMainPanelObject
            Else
                If Not cbItems.Items.Contains(objMainPanelObject.objThought) Then
                    objItemComboItems.Add(objMainPanelObject.objThought)
                End If
                cbItems.SelectedItem = objMainPanelObject.objThought
            End If
        End If
    End Sub

    ''' <summary>
    ''' PopulateItemTypeCombo already selects index 0; this repeats that selection after the list is
    ''' rebound.
    ''' </summary>
    Private Sub cbDocuments_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbDocuments.SelectionChanged
        PopulateItemTypeCombo()
        If cbItemTypes.Items.Count > 0 Then
            cbItemTypes.SelectedIndex = 0
        End If

    End Sub

    Private Sub PopulateItemTypeCombo()
        ' Clearing both lists first means a missing document leaves both combos empty.
        Dim objUD As UDContainer = cbDocuments.SelectedItem
        objItemTypeComboItems.Clear()
        objItemComboItems.Clear()
        If objUD Is Nothing Then
            Exit Sub
        End If
        ' Entry order sets the indexes used elsewhere: 0 is "All Available", 1 is "Writing" and 2
        ' is "Thoughts". The element categories are appended only when the document has children
        ' of that kind.
        objItemTypeComboItems.Add(New clsComboItem("All Available", "/Images/container48.png"))
        objItemTypeComboItems.Add(New clsComboItem("Writing", "/Images/section48.png"))
        objItemTypeComboItems.Add(New clsComboItem("Thoughts", "/Images/thoughts48.png"))
        If objUD Is Nothing Then
            Exit Sub
        End If
        If objUD.objElements.objChildren.Count > 0 Then
            objItemTypeComboItems.Add(New clsComboItem("All Elements", "/Images/elements48.png"))
        End If
        If objUD.objElements.objCharacters.objChildren.Count > 0 Then
            objItemTypeComboItems.Add(New clsComboItem("Characters", "/Images/characters48.png"))
        End If
        If objUD.objElements.objPlaces.objChildren.Count > 0 Then
            objItemTypeComboItems.Add(New clsComboItem("Places", "/Images/places48.png"))
        End If
        If objUD.objElements.objThings.objChildren.Count > 0 Then
            objItemTypeComboItems.Add(New clsComboItem("Things", "/Images/things48.png"))
        End If
        If objUD.objElements.objEvents.objChildren.Count > 0 Then
            objItemTypeComboItems.Add(New clsComboItem("Events", "/Images/events48.png"))
        End If
        If objUD.objElements.objTwists.objChildren.Count > 0 Then
            objItemTypeComboItems.Add(New clsComboItem("Twists", "/Images/twists48.png"))
        End If

        cbItemTypes.ItemsSource = objItemTypeComboItems
        If cbItemTypes.Items.Count > 0 Then
            cbItemTypes.SelectedIndex = 0
        End If

    End Sub

    ''' <summary>
    ''' Runs whenever the category changes, including changes made in code by the redirect handlers
    ''' and the swap.
    ''' </summary>
    Private Sub cbItemTypes_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbItemTypes.SelectionChanged
        'populate the items combo box
        PopulateItemCombo()
        If cbItems.Items.Count > 0 And Not m_RedirectInProgress Then
            cbItems.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Filters the document's quick-view items by runtime type, keyed on the category's display
    ''' text. For example, "Places" keeps only UDPlace objects. Any other text, which in practice is
    ''' "All Available", shows the whole collection.
    ''' </summary>
    Private Sub PopulateItemCombo()
        Dim objUD As UDContainer = cbDocuments.SelectedItem
        objItemComboItems.Clear()
        If objUD Is Nothing Then
            Exit Sub
        End If
        Dim objItemType As clsComboItem = cbItemTypes.SelectedItem
        If objItemType Is Nothing Then
            Exit Sub
        End If
        Select Case objItemType.txtName
            Case "Writing"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDSection Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "Thoughts"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDThought Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "All Elements"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDElement Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "Characters"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDCharacter Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "Places"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDPlace Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "Things"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDThing Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "Events"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDEvent Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case "Twists"
                For Each objObj As UDObject In objUD.objQuickViewItems
                    If TypeOf objObj Is UDTwist Then
                        objItemComboItems.Add(objObj)
                    End If
                Next
            Case Else
                ' The field now refers to the document's collection itself.
                objItemComboItems = objUD.objQuickViewItems
        End Select

        cbItems.ItemsSource = objItemComboItems
    End Sub
    ''' <summary>
    ''' All three viewers are hidden and the not-available notice is cleared, then at most one
    ''' viewer is shown. The type checks run in order: section, then thought, then element. An
    ''' object of any other type leaves all viewers hidden.
    ''' </summary>
    Private Sub cbItems_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbItems.SelectionChanged
        objSV.Visibility = Windows.Visibility.Collapsed
        objTV.Visibility = Windows.Visibility.Collapsed
        objEV.Visibility = Windows.Visibility.Collapsed

        ShowNotAvailablePanel(False)

        If cbItems.SelectedItem Is Nothing Then
            Exit Sub
        End If
        If TypeOf cbItems.SelectedItem Is UDSection Then
            objSV.SetToObject(cbItems.SelectedItem)
            objSV.Visibility = Windows.Visibility.Visible
        ElseIf TypeOf cbItems.SelectedItem Is UDThought Then
            objTV.SetToObject(cbItems.SelectedItem)
            objTV.Visibility = Windows.Visibility.Visible
        ElseIf TypeOf cbItems.SelectedItem Is UDElement Then
            objEV.SetToObject(cbItems.SelectedItem)
            objEV.Visibility = Windows.Visibility.Visible
        End If

    End Sub

#End Region

#Region "History"

    ''' <summary>
    ''' Only thoughts, sections and elements get a history entry; other objects in the host's list
    ''' are skipped.
    ''' </summary>
    Public Sub PopulateHistoryList()
        'Import and rebuild the history list
        Dim objList As List(Of UDObject) = Nothing
        RaiseEvent RequestHistoryList(objList)
        If objList Is Nothing Then
            Exit Sub
        End If
        spHistory.Children.Clear()
        If objList.Count > 0 Then
            For Each objItem As UDObject In objList
                If Not TypeOf objItem Is UDThought And Not TypeOf objItem Is UDSection And Not TypeOf objItem Is UDElement Then
                    Continue For
                End If
                Dim strHint As String = "Click to open this item" + vbNewLine
                ' Both buttons are active by default. The types tested below get right click only,
                ' which opens them in the main screen. Everything else also gets a left-click line
                ' in the tooltip. For a plain thought, the tooltip has three lines: open, left
                ' click for the quick view, right click for the main screen.
                Dim eBtnClicks As ctlListViewDetailItem.eButtonClicks = ctlListViewDetailItem.eButtonClicks.LeftAndRight
                If TypeOf objItem Is UDContainer Or TypeOf objItem Is UDWriting Or TypeOf objItem Is UDThoughts _
                    Or TypeOf objItem Is UDElements Or TypeOf objItem Is UDProductivity Then
                    eBtnClicks = ctlListViewDetailItem.eButtonClicks.Right
                Else
                    strHint += "Left click to open in the Quick View panel" + vbNewLine
                End If
                strHint += "Right click to open in the main screen"

                Dim objUD As New ctlListViewDetailItem(objItem, eBtnClicks, ctlListViewDetailItem.eStyle.Normal)
                objUD.ToolTip = strHint
                AddHandler objUD.LeftMouseClick, AddressOf HistoryLeftMouseClick
                AddHandler objUD.RightMouseClick, AddressOf HistoryRightMouseClick
                objUD.Foreground = New SolidColorBrush(Colors.Black)
                objUD.Margin = New Thickness(1, 5, 1, 2)
                spHistory.Children.Add(objUD)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Changing the document rebuilds the categories and items through the selection chain. If the
    ''' item is still not listed, the handler falls back to "All Available" before selecting it.
    ''' </summary>
    Private Sub HistoryLeftMouseClick(objItem As UDObject)
        'Open in the quick view panel
        If objItem.objDocument IsNot cbDocuments.SelectedItem Then
            'must set the document
            cbDocuments.SelectedItem = objItem.objDocument
            'Items are populated automatically
        End If

        If Not cbItems.Items.Contains(objItem) Then
            cbItemTypes.SelectedIndex = 0
        End If
        'Now select the item on the main panel
        cbItems.SelectedItem = objItem

    End Sub

    ''' <summary>
    ''' A thought whose parent is not the general UDThoughts collection is opened through its
    ''' parent, with the thought tab flagged. Setting IsSelected is how the item is handed to the
    ''' main screen.
    ''' </summary>
    Private Sub HistoryRightMouseClick(objItem As UDObject)
        If TypeOf objItem Is UDThought And Not TypeOf objItem.objParent Is UDThoughts Then
            objItem = objItem.objParent
            objItem.bThoughtTabActive = True
        End If
        objItem.IsSelected = True
    End Sub

#End Region

#Region "Swap"

    ''' <summary>
    ''' Swaps the quick-view object with the main-panel object. First, the main object is shown
    ''' here: as its thought if the thought tab is active, otherwise as itself. If it cannot be
    ''' listed even under "All Available", the not-available notice is shown and the object is
    ''' remembered, so the next swap can still send it back. Then the former quick-view object is
    ''' handed to the main panel through SelectedItemChanged.
    ''' </summary>
    Private Sub btSwap_MouseDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles btSwap.MouseDown

        ' request thought sections and move between sections
        BusyIndicator.ShowBusyIndicator(True, "Swapping")

        'Get the objItem from quick view panel
        Dim objQuickView As UDObject
        If objNotAvailable Is Nothing Then
            objQuickView = cbItems.SelectedItem
        Else
            objQuickView = objNotAvailable
        End If
        If objQuickView Is Nothing Then
            BusyIndicator.ShowBusyIndicator(False)
            Exit Sub
        End If


        'get the objItem From the main panel
        'if TypeOf objItem is thoughts or Section And it is in the quick view panel
        Dim objMainPanel As UDObject = objSelectedItem

        ' Called before bThoughtTabActive is read, and before the main panel changes, so pending
        ' edits are gathered first.
        objMainPanel.CollectAllData()
        If objMainPanel.bThoughtTabActive Then
            objMainPanel = objMainPanel.objThought
        End If

        'Try to set the main panel to either the section or a thought in that section
        If cbItems.Items.Contains(objMainPanel) Then
            cbItems.SelectedItem = objMainPanel
            'shut down the notAvailable panel
            ShowNotAvailablePanel(False)
        Else
            'Set the quickview panel to one that will show the main panel object and then go and set it
            m_RedirectInProgress = True
            ' Same redirect pattern as in SetInitialPanel: "All Available" is listed without
            ' auto-selecting, so the main object can be looked up.
            cbItemTypes.SelectedIndex = 0
            m_RedirectInProgress = False
            If cbItems.Items.Contains(objMainPanel) Then
                cbItems.SelectedItem = objMainPanel
                'shut down the notAvailable document
                ShowNotAvailablePanel(False)
            Else
                ShowNotAvailablePanel(True, objMainPanel)

            End If

        End If


        'Set the main panel to the current quick view one
        If TypeOf objQuickView Is UDThought Then
            ' A thought that belongs to the object just moved in here only needs its owner's
            ' thought tab switched on. A thought from the general Thoughts collection is selected
            ' directly. Any other thought is opened through its parent, with the thought tab
            ' flagged.
            If objQuickView.objParent Is objMainPanel Then
                objQuickView.objParent.ActivateThoughtTab(True)
            ElseIf TypeOf objQuickView.objParent Is UDThoughts Then
                RaiseEvent SelectedItemChanged(objQuickView)
            Else
                objQuickView.objParent.bThoughtTabActive = True
                RaiseEvent SelectedItemChanged(objQuickView.objParent)
            End If
        Else
            'Turn off this flag first becasue it interferes
            objQuickView.ActivateThoughtTab(False)
            objQuickView.bThoughtTabActive = False
            RaiseEvent SelectedItemChanged(objQuickView)
        End If

        'And swap over

        BusyIndicator.ShowBusyIndicator(False)

    End Sub

    ''' <summary>
    ''' Clearing the selection comes first because it runs cbItems_SelectionChanged, which hides
    ''' this notice and resets objNotAvailable. The notice and the remembered object are set only
    ''' after that handler has run.
    ''' </summary>
    Private Sub ShowNotAvailablePanel(bShow As Boolean, Optional objItem As UDObject = Nothing)
        If Not bShow Then
            objNotAvailable = Nothing
            SetVisibility(txtNotAvailable, False)
            Exit Sub
        End If
        cbItems.SelectedItem = Nothing
        SetVisibility(txtNotAvailable, True)
        txtNotAvailable.Text = "We are sorry but it is only possible to view Writing Prose and Thoughts."
        If objItem IsNot Nothing Then
            txtNotAvailable.Text &= vbNewLine & vbNewLine & "A quick view for " & objItem.txtName & " is not available."
            objNotAvailable = objItem
        End If
    End Sub

#End Region

#Region "Thought Redirect"

    ''' <summary>
    ''' Index 2 is "Thoughts". The redirect flag keeps the first thought from being shown before the
    ''' requested one is selected. If the thought is still not listed, the current item stays on
    ''' screen.
    ''' </summary>
    Private Sub objSV_RequestThought(objThought As UDThought) Handles objSV.RequestThought
        'use objThought to set the cbItems and cbItemTypes to target this thought
        m_RedirectInProgress = True
        If Not cbItems.Items.Contains(objThought) Then
            cbItemTypes.SelectedIndex = 2
        End If
        If cbItems.Items.Contains(objThought) Then
            cbItems.SelectedItem = objThought
        End If
        m_RedirectInProgress = False
    End Sub
    ''' <summary>
    ''' Moves from a thought to its parent object through "All Available", with the same guard
    ''' against auto-selecting the first item.
    ''' </summary>
    Private Sub objTV_RequestThought(objParent As UDObject) Handles objTV.RequestThoughtParent
        'use objThought to set the cbItems and cbItemTypes to target this thought
        m_RedirectInProgress = True
        If Not cbItems.Items.Contains(objParent) Then
            cbItemTypes.SelectedIndex = 0
        End If
        If cbItems.Items.Contains(objParent) Then
            cbItems.SelectedItem = objParent
        End If
        m_RedirectInProgress = False
    End Sub

    ''' <summary>
    ''' Same routing as the section viewer's request: switch to "Thoughts" if needed, then select
    ''' the thought when it is listed.
    ''' </summary>
    Private Sub objEV_RequestThought(objThought As UDThought) Handles objEV.RequestThought
        'use objThought to set the cbItems and cbItemTypes to target this thought
        m_RedirectInProgress = True
        If Not cbItems.Items.Contains(objThought) Then
            cbItemTypes.SelectedIndex = 2
        End If
        If cbItems.Items.Contains(objThought) Then
            cbItems.SelectedItem = objThought
        End If
        m_RedirectInProgress = False
    End Sub

    ''' <summary>
    ''' No redirect flag is set here, so switching to "All Available" first shows the first item,
    ''' then the thought replaces it when it is listed.
    ''' </summary>
    Private Sub RequestThoughtRedirect(objThought As UDThought) Handles objTV.ThoughtRedirectRequest
        'use objThought to set the cbItems and cbItemTypes to target this thought
        If Not cbItems.Items.Contains(objThought) Then
            cbItemTypes.SelectedIndex = 0
        End If
        If Not cbItems.Items.Contains(objThought) Then
            Exit Sub
        End If
        cbItems.SelectedItem = objThought
    End Sub

#End Region

    ''' <summary>
    ''' The host decides how to hide the panel.
    ''' </summary>
    Private Sub btHide_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btHide.Click
        RaiseEvent HideRequest()
    End Sub

End Class
