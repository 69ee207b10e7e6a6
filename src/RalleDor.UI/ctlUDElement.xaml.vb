' Edits one story element through a tab control: tab 0 holds notes and attributes, tab 1 holds its
' thought, and a help tab shows kind-specific help. Assigning objItem binds every sub-control at
' once, restoring the last active tab and rebuilding the four attribute panels from the element's
' objAttribs. When suggestions are on, extra suggestion rows come from per-kind lists that are
' parsed lazily from entry-assembly text resources and cached for the life of the control.
' Attribute rows write straight into objAttribs when they are validated or deleted. Notes and
' thoughts are copied back only when the element raises GiveMeYourDataRequest. Tab changes are
' stored in bThoughtTabActive and reported through AddToHistory.
Imports RalleDor.DataModel
Imports System.Windows
Imports System.Windows.Controls

Public Class ctlUDElement
#Region "Member Variables"
    ''' <summary>
    ''' Index of the thoughts tab in tbMain; index 0 is the notes and attributes tab, which the code
    ''' treats as the element's main view.
    ''' </summary>
    Private Const THOUGHTTAB As Integer = 1

    ''' <summary>
    ''' WithEvents makes the Handles clauses below follow the field: assigning a new element unhooks
    ''' the old element's events and hooks the new one's.
    ''' </summary>
    WithEvents m_objItem As UDElement
#End Region

#Region "Public Interface"
    Public Property objItem() As DataModel.UDElement
        Get
            Return m_objItem
        End Get
        Set(ByVal value As UDElement)
            m_objItem = value
            ' The field is set first because BindControls reads it. The value must not be Nothing,
            ' since BindControls dereferences it without a check.
            BindControls()
        End Set
    End Property

    Private Sub BindControls()
        ' Reselecting the tab stored on the element lets each element reopen on the tab the user
        ' last left. If the index changes, tbMain_SelectionChanged fires and raises AddToHistory.
        If m_objItem.bThoughtTabActive Then
            SetTabIndex(ctlUDElement.THOUGHTTAB)
        Else
            SetTabIndex(0)
        End If

        objNotes.Document = m_objItem.objFDNotes
        objNotes.NotesMode = True
        ' Needs objDocument to be set, because the header shows the owning document's name next to
        ' the element's name.
        objNotes.SetHeaderLabels(m_objItem.txtName, m_objItem.objDocument.txtName)
        objThoughts.objThought = m_objItem.objThought
        objThoughts.Restricted = bRestricted
        objNotes.Restricted = bRestricted
        ' Header and attribute rows are rebuilt here because both depend on bRestricted as well as
        ' on the element.
        SetAttributeHeader()
        ShowAttributes()

        ' Picks the help files by the element's runtime kind. For an element of none of the five
        ' kinds, the previous help target stays in place.
        If TypeOf m_objItem Is UDCharacter Then
            SetHelpTarget("character")
        ElseIf TypeOf m_objItem Is UDPlace Then
            SetHelpTarget("place")
        ElseIf TypeOf m_objItem Is UDThing Then
            SetHelpTarget("thing")
        ElseIf TypeOf m_objItem Is UDEvent Then
            SetHelpTarget("event")
        ElseIf TypeOf m_objItem Is UDTwist Then
            SetHelpTarget("twist")
        End If
    End Sub

    Private Sub SetAttributeHeader()
        If m_objItem Is Nothing Then Exit Sub
        tbAttribHeader.Text = "Attributes for " & m_objItem.txtName
        If bRestricted Then
            tbAttribHeader.Text &= " (Professional Only)"
        End If
    End Sub

    Private Sub SetHelpTarget(ByVal szTarget As String)
        ' For szTarget "place", this gives "place.rtf" and "app/help/place.php".
        objHelp.RTFResource = szTarget & ".rtf"
        objHelp.Webpath = "app/help/" & szTarget & ".php"
    End Sub

    ''' <summary>
    ''' Runs when the element asks for current edits. Only notes and thoughts need copying, because
    ''' the attribute handlers below change objAttribs directly.
    ''' </summary>
    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        m_objItem.objFDNotes = objNotes.Document
        objThoughts.SyncToThoughtObject()
    End Sub

    ''' <summary>
    ''' Passes thought edits up so the element itself is marked changed.
    ''' </summary>
    Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
        m_objItem.SetChanged()
    End Sub

    Public WriteOnly Property Restricted() As Boolean
        Set(ByVal value As Boolean)
            ' After the sub-controls are updated, the header and attribute panels are rebuilt so
            ' the restricted state takes effect on the rows and the suggestions checkbox.
            objThoughts.Restricted = value
            objNotes.Restricted = bRestricted
            SetAttributeHeader()
            ShowAttributes()
        End Set
    End Property

    ''' <summary>
    ''' Raised with either the element or its thought, depending on which tab was just selected.
    ''' </summary>
    Public Event AddToHistory(ByVal objItem As UDObject)


#End Region
#Region "Event Handlers"

    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        ' SelectionChanged is a routed event, so selectors nested inside the tabs also raise it
        ' here. Only changes whose Source is tbMain itself are handled.
        If m_objItem Is Nothing Or e.Source IsNot tbMain Then Return
        ' Stored on the element so the next BindControls reopens the same tab.
        m_objItem.bThoughtTabActive = (tbMain.SelectedIndex = ctlUDElement.THOUGHTTAB)
        If tbMain.SelectedIndex = 0 Then
            RaiseEvent AddToHistory(m_objItem)
        End If
        If tbMain.SelectedIndex = ctlUDElement.THOUGHTTAB Then
            RaiseEvent AddToHistory(m_objItem.objThought)
        End If
        ' Help is loaded only when its tab is selected, not when the element is bound.
        If tbMain.SelectedItem Is tabHelp Then
            objHelp.Navigate(Application.Current.MainWindow, False, "", "")
        End If
    End Sub

    Public Sub SetTabIndex(ByVal TabIndex As Short)
        tbMain.SelectedIndex = TabIndex
    End Sub
    Public Sub ShowThoughtTab()
        SetTabIndex(THOUGHTTAB)
    End Sub

    ''' <summary>
    ''' Lets the element switch the visible tab. Switching fires the selection handler, which stores
    ''' the flag and records history.
    ''' </summary>
    Private Sub m_objItem_ActivateThoughtTabRequest(ByVal bActive As Boolean) Handles m_objItem.ActivateThoughtTabRequest
        If bActive = True Then
            SetTabIndex(THOUGHTTAB)
        Else
            SetTabIndex(0)
        End If
    End Sub

#End Region
#Region "Elements Stuff"

    ''' <summary>
    ''' Suggestion lists, one per element kind. Each stays Nothing until first needed, then is
    ''' filled once and reused for every element later shown in this control.
    ''' </summary>
    Private m_objCharacterSuggestionElements As List(Of UDElement.clsElementAttribute)
    Private m_objPlaceSuggestionElements As List(Of UDElement.clsElementAttribute)
    Private m_objThingSuggestionElements As List(Of UDElement.clsElementAttribute)
    Private m_objEventSuggestionElements As List(Of UDElement.clsElementAttribute)
    Private m_objTwistSuggestionElements As List(Of UDElement.clsElementAttribute)

    ''' <summary>
    ''' Clears all four panels and adds one row per existing attribute to the panel for its type.
    ''' Attributes whose type matches none of the four cases get no row.
    ''' </summary>
    Private Sub ShowAttributes()
        If m_objItem Is Nothing Then Exit Sub

        AttrGeneralList.Children.Clear()
        AttrPropertiesList.Children.Clear()
        AttrGoodsList.Children.Clear()
        AttrBadsList.Children.Clear()

        For Each objAttrib As UDElement.clsElementAttribute In m_objItem.objAttribs
            Select Case objAttrib.AttribType
                Case UDElement.eAttributeType.General
                    AddAttributeControlToList(AttrGeneralList, objAttrib, False)
                Case UDElement.eAttributeType.Properties
                    AddAttributeControlToList(AttrPropertiesList, objAttrib, False)
                Case UDElement.eAttributeType.Goods
                    AddAttributeControlToList(AttrGoodsList, objAttrib, False)
                Case UDElement.eAttributeType.Bads
                    AddAttributeControlToList(AttrBadsList, objAttrib, False)
            End Select
        Next

        ' Restricted mode disables suggestions and offers no add-new rows. Otherwise the checkbox
        ' is re-enabled and re-checked on every rebuild, so an earlier uncheck does not carry over
        ' to the next element.
        If bRestricted Then
            ckSuggestions.IsChecked = False
            ckSuggestions.IsEnabled = False
        Else
            ckSuggestions.IsEnabled = True
            ckSuggestions.IsChecked = True
            ' Each panel gets one blank add-new row, placed after the existing rows and before any
            ' suggestion rows that follow.
            AddAttributeControlToList(AttrGeneralList, New UDElement.clsElementAttribute(UDElement.eAttributeType.General), False, True)
            AddAttributeControlToList(AttrPropertiesList, New UDElement.clsElementAttribute(UDElement.eAttributeType.Properties), False, True)
            AddAttributeControlToList(AttrGoodsList, New UDElement.clsElementAttribute(UDElement.eAttributeType.Goods), False, True)
            AddAttributeControlToList(AttrBadsList, New UDElement.clsElementAttribute(UDElement.eAttributeType.Bads), False, True)
        End If
        If ckSuggestions.IsChecked = True Then
            ShowAttributeSuggestions()
        End If
    End Sub

    ''' <summary>
    ''' An idxPos of -1 appends the row; any other value inserts it at that child index. The
    ''' DeleteMe and Validated handlers tie the row back to this control's attribute bookkeeping.
    ''' </summary>
    Private Sub AddAttributeControlToList(ByVal objList As StackPanel, ByVal objAttrib As UDElement.clsElementAttribute, ByVal bSuggestion As Boolean, Optional ByVal IsAddNew As Boolean = False, Optional ByVal idxPos As Integer = -1)
        Dim objNew As New ctlElementAttribute(objAttrib, bSuggestion, IsAddNew)
        objNew.Margin = New Thickness(0, 2, 0, 2)
        AddHandler objNew.DeleteMe, AddressOf AttributeDeleteHandler
        AddHandler objNew.Validated, AddressOf AttributeValidatedHandler
        If idxPos = -1 Then
            objList.Children.Add(objNew)
        Else
            objList.Children.Insert(idxPos, objNew)
        End If
    End Sub

    Private Sub Add_AddNewAttributeControlToGroup(ByVal objAttrib As UDElement.clsElementAttribute, Optional ByVal idxPos As Integer = -1)
        ' Builds a blank add-new row of the same type as objAttrib, in that type's panel.
        AddAttributeControlToList(GetAttributeListFromObject(objAttrib), New UDElement.clsElementAttribute(objAttrib.AttribType, "", ""), False, True, idxPos)
    End Sub

    ''' <summary>
    ''' Run on every rebuild and on each checkbox click. When checked, it adds suggestion rows; when
    ''' unchecked, it strips them from all four panels.
    ''' </summary>
    Private Sub ShowAttributeSuggestions()
        If m_objItem Is Nothing Then Exit Sub
        If ckSuggestions.IsChecked Then
            Dim lstExistingAttributes As New List(Of String)
            For Each objAttrib As UDElement.clsElementAttribute In m_objItem.objAttribs
                ' Keys are compared by exact string equality, so an existing "Age" hides a
                ' suggested "Age" but not a suggested "age".
                lstExistingAttributes.Add(objAttrib.txtKey)
            Next

            Dim lstSuggestions As List(Of UDElement.clsElementAttribute) = GetCreateAttributeSuggestions()
            ' Nothing means the element is none of the five known kinds, so there are no
            ' suggestions to show.
            If lstSuggestions Is Nothing Then Exit Sub

            For Each objSuggestAttrib As UDElement.clsElementAttribute In lstSuggestions
                If lstExistingAttributes.Contains(objSuggestAttrib.txtKey) = False Then
                    Select Case objSuggestAttrib.AttribType
                        Case UDElement.eAttributeType.General
                            AddAttributeControlToList(AttrGeneralList, objSuggestAttrib, True)
                        Case UDElement.eAttributeType.Properties
                            AddAttributeControlToList(AttrPropertiesList, objSuggestAttrib, True)
                        Case UDElement.eAttributeType.Goods
                            AddAttributeControlToList(AttrGoodsList, objSuggestAttrib, True)
                        Case UDElement.eAttributeType.Bads
                            AddAttributeControlToList(AttrBadsList, objSuggestAttrib, True)
                    End Select
                End If
            Next
        Else
            RemoveSuggestionsFromList(AttrGeneralList)
            RemoveSuggestionsFromList(AttrPropertiesList)
            RemoveSuggestionsFromList(AttrGoodsList)
            RemoveSuggestionsFromList(AttrBadsList)
        End If
    End Sub

    ''' <summary>
    ''' The cached list is assigned before the resource is read and parsed. If loading throws, the
    ''' empty list stays cached and later calls return it without retrying.
    ''' </summary>
    Private Function GetCreateAttributeSuggestions() As List(Of UDElement.clsElementAttribute)
        Dim szSuggestions As String = ""
        If TypeOf m_objItem Is UDCharacter Then
            If m_objCharacterSuggestionElements Is Nothing Then
                m_objCharacterSuggestionElements = New List(Of UDElement.clsElementAttribute)
                szSuggestions = GetResourceContentsFromEntryAssembly("CharacterAttributeSuggestions.txt")
                LoadSuggestionAttribGroup(m_objCharacterSuggestionElements, szSuggestions)
            End If
            Return m_objCharacterSuggestionElements
        ElseIf TypeOf m_objItem Is UDPlace Then
            If m_objPlaceSuggestionElements Is Nothing Then
                m_objPlaceSuggestionElements = New List(Of UDElement.clsElementAttribute)
                szSuggestions = GetResourceContentsFromEntryAssembly("PlaceAttributeSuggestions.txt")
                LoadSuggestionAttribGroup(m_objPlaceSuggestionElements, szSuggestions)
            End If
            Return m_objPlaceSuggestionElements
        ElseIf TypeOf m_objItem Is UDThing Then
            If m_objThingSuggestionElements Is Nothing Then
                m_objThingSuggestionElements = New List(Of UDElement.clsElementAttribute)
                szSuggestions = GetResourceContentsFromEntryAssembly("ThingAttributeSuggestions.txt")
                LoadSuggestionAttribGroup(m_objThingSuggestionElements, szSuggestions)
            End If
            Return m_objThingSuggestionElements
        ElseIf TypeOf m_objItem Is UDEvent Then
            If m_objEventSuggestionElements Is Nothing Then
                m_objEventSuggestionElements = New List(Of UDElement.clsElementAttribute)
                szSuggestions = GetResourceContentsFromEntryAssembly("EventAttributeSuggestions.txt")
                LoadSuggestionAttribGroup(m_objEventSuggestionElements, szSuggestions)
            End If
            Return m_objEventSuggestionElements
        ElseIf TypeOf m_objItem Is UDTwist Then
            If m_objTwistSuggestionElements Is Nothing Then
                m_objTwistSuggestionElements = New List(Of UDElement.clsElementAttribute)
                szSuggestions = GetResourceContentsFromEntryAssembly("TwistAttributeSuggestions.txt")
                LoadSuggestionAttribGroup(m_objTwistSuggestionElements, szSuggestions)
            End If
            Return m_objTwistSuggestionElements
        End If
        Return Nothing
    End Function

    Private Sub LoadSuggestionAttribGroup(ByVal objGroupList As List(Of UDElement.clsElementAttribute), ByVal szAttribSuggestions As String)
        ' The resource must use CRLF line breaks, one suggestion per line; blank lines are
        ' skipped.
        Dim saSuggests As String() = Split(szAttribSuggestions, vbCrLf)
        For Each szOne As String In saSuggests
            If szOne = "" Then Continue For
            ' Each line is "type~text". The first field must be the numeric eAttributeType value.
            ' The text becomes the second constructor argument, and the third argument is left
            ' empty.
            Dim saOne As String() = Split(szOne, "~")
            If saOne.Length > 0 Then
                objGroupList.Add(New UDElement.clsElementAttribute(CType(CInt(saOne(0)), UDElement.eAttributeType), saOne(1), ""))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Matching rows are collected first and removed in a second loop, because removing from
    ''' Children while enumerating it would break the For Each. Every child in the panel must be a
    ''' ctlElementAttribute for the cast to succeed.
    ''' </summary>
    Private Sub RemoveSuggestionsFromList(ByVal objList As StackPanel)
        Dim SuggestionControls As New List(Of ctlElementAttribute)
        For Each objAttribCntl As ctlElementAttribute In objList.Children
            If objAttribCntl.IsSuggestion Then
                SuggestionControls.Add(objAttribCntl)
            End If
        Next
        For Each objAttribCntl As ctlElementAttribute In SuggestionControls
            objList.Children.Remove(objAttribCntl)
        Next
    End Sub

    ''' <summary>
    ''' The click has already toggled IsChecked, so ShowAttributeSuggestions sees the new state.
    ''' </summary>
    Private Sub ckSuggestions_Clicked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles ckSuggestions.Click
        ShowAttributeSuggestions()
    End Sub

    Private Sub AttributeValidatedHandler(ByVal objItem As ctlElementAttribute)
        Dim bWasAddNew As Boolean = objItem.IsAddNew
        Dim idxPos As Integer
        ' The validated row's attribute is appended to the element's own list. Suggestion and
        ' add-new rows first become real attributes at this point.
        m_objItem.objAttribs.Add(objItem.objAttrib)
        ' A validated add-new row turns into a normal row, and a fresh blank row is placed right
        ' after it. If there are 4 children and the row is at index 3 (the last), idxPos becomes
        ' -1 and the new row is appended. If the row is at index 1, the new row is inserted at
        ' index 2.
        If objItem.IsAddNew Then
            objItem.IsAddNew = False
            Dim objStackPanel As StackPanel = GetAttributeListFromObject(objItem.objAttrib)
            idxPos = objStackPanel.Children.IndexOf(objItem)
            If idxPos = objStackPanel.Children.Count - 1 Then
                idxPos = -1
            End If
            If idxPos > -1 Then idxPos += 1
            AddAttributeControlToList(objStackPanel, New UDElement.clsElementAttribute(objItem.objAttrib.AttribType, "", ""), False, True, idxPos)
        End If
    End Sub

    ''' <summary>
    ''' Removes the row from the panel for its type, then removes its attribute from the element.
    ''' </summary>
    Private Sub AttributeDeleteHandler(ByVal objItem As ctlElementAttribute)
        Dim objStackPanel As StackPanel = GetAttributeListFromObject(objItem.objAttrib)
        If objStackPanel IsNot Nothing Then
            objStackPanel.Children.Remove(objItem)
        End If
        m_objItem.objAttribs.Remove(objItem.objAttrib)
    End Sub

    ''' <summary>
    ''' Maps an attribute type to its panel. Any other type gives Nothing, which the delete handler
    ''' checks before removing the row.
    ''' </summary>
    Private Function GetAttributeListFromObject(ByVal objAttrib As UDElement.clsElementAttribute) As StackPanel
        Select Case objAttrib.AttribType
            Case UDElement.eAttributeType.Properties
                Return AttrPropertiesList
            Case UDElement.eAttributeType.Goods
                Return AttrGoodsList
            Case UDElement.eAttributeType.Bads
                Return AttrBadsList
            Case UDElement.eAttributeType.General
                Return AttrGeneralList
        End Select
        Return Nothing
    End Function
#End Region

End Class
