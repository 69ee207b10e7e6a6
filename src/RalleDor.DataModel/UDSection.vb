' Models one section of a writing tree: its prose and notes as FlowDocuments, a main thought, a
' side-note thought, child sub-sections, and snapshot copies of itself. Word counts flow upward as
' deltas. The counter reports a new total, the section raises the difference, and each parent
' subscribed through SubSectionWordCountChanged re-raises it toward the root. Tree edits (add,
' insert, move, copy, delete, promote, snapshot) change m_objSections or m_objSnapshots and then
' raise a change for "objChildren" so bound views rebuild. Text search walks the tree forward or
' backward across parents and siblings, and XMLWriteObject and ReadFromXML persist the same shape.
' Whenever a child is created, re-parented or loaded, its WordCountChanged must be hooked to the
' new parent, or its counts stop reaching that parent.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports RalleDor.Documents

Public Class UDSection
    Inherits UDObject

#Region " Word Count Support "
    ' Handles all word counting

    Private m_iWordCount As Integer     ' Internal non cumalitive wordcount

    ''' <summary>
    ''' The counter works on text passed to ScheduleWordCount and answers through its WordsCounted
    ''' event; WithEvents is what connects that event to WordCounted.
    ''' </summary>
    Private WithEvents m_objWordCounter As New clsWordCounter
    ''' <summary>
    ''' The argument is a change, not a total, so parents can add it to their own running figure;
    ''' for example, a count moving from 100 to 130 raises +30.
    ''' </summary>
    Public Event WordCountChanged(ByVal iChange As Integer)

    ''' <summary>
    ''' Nothing means the preview has not been built yet; txtProseStart fills it on first read, and
    ''' setting that property to Nothing forces a rebuild.
    ''' </summary>
    Private m_txtProseStart As String = Nothing ' Used to cache prose start

    ''' <summary>
    ''' The delta must be taken against the old m_iWordCount before it is overwritten; for example,
    ''' stored 120 and new count 100 raises -20 and then stores 100.
    ''' </summary>
    Private Sub WordCounted(ByVal iCount) Handles m_objWordCounter.WordsCounted ' Handle new wordcount
        RaiseEvent WordCountChanged(iCount - m_iWordCount)
        m_iWordCount = iCount
    End Sub

    ''' <summary>
    ''' Only queues the text; WordCount stays the same until the counter raises WordsCounted.
    ''' </summary>
    Public Sub ScheduleWordCount(szText)
        m_objWordCounter.ScheduleWordCount(szText)
    End Sub

    ''' <summary>
    ''' Hooked to each child's WordCountChanged; re-raising the same delta passes it up level by
    ''' level without touching this section's own m_iWordCount.
    ''' </summary>
    Friend Sub SubSectionWordCountChanged(ByVal iChange As Integer)
        ' Used to pass on word counts
        RaiseEvent WordCountChanged(iChange)
    End Sub

#End Region

    Public Sub New()
        SetIcons()
    End Sub

    ''' <summary>
    ''' Every section this class creates goes through this constructor, but it does not subscribe to
    ''' word counts; the code that adds the child does that.
    ''' </summary>
    Public Sub New(szName As String, objParent As UDObject)
        m_objParent = objParent
        txtName = szName
        SetIcons()
    End Sub

    ''' <summary>
    ''' isSnapShot is False during construction, so constructors always pick the section icons; the
    ''' isSnapShot setter calls this again to switch to the snapshot pair.
    ''' </summary>
    Private Sub SetIcons()
        If isSnapShot Then
            txtTreeIcon = "/Classes/UDWriting/Snapshots/snapshot48.png"
            txtTreeIconSelected = "/Classes/UDWriting/Snapshots/snapshot_selected48.png"
        Else
            txtTreeIcon = "/Classes/UDWriting/Sections/section48.png"
            txtTreeIconSelected = "/Classes/UDWriting/Sections/section_selected48.png"
        End If
    End Sub

    Public Overrides ReadOnly Property txtType As String
        Get
            Return "Section"
        End Get
    End Property

    ''' <summary>
    ''' Converts through RTF on every get and set; a set replaces objFDProse with a new
    ''' FlowDocument, so references to the old document no longer see the section's prose.
    ''' </summary>
    Public Property txtRTFProse As String
        Get
            Return FlowDocumentAsRTF(objFDProse)
        End Get
        Set(value As String)
            objFDProse = RTFAsFlowDocument(value)
        End Set
    End Property

    Public ReadOnly Property WordCount As Integer
        Get
            Return m_iWordCount
        End Get
    End Property

#Region "Properties"

    ''' <summary>
    ''' Recursive total of this section's own count plus each sub-section's WordCountAll, with
    ''' snapshots left out; for example, own 200 with children totalling 50 and 40 gives 290.
    ''' </summary>
    Public ReadOnly Property WordCountAll As Integer
        Get
            Dim iCount As Integer = m_iWordCount
            Dim objSub As UDSection
            For Each objSub In m_objSections
                iCount += objSub.WordCountAll
            Next
            Return iCount
        End Get
    End Property

    ''' <summary>
    ''' Builds a preview of the prose's start once and then returns the cached text; changing
    ''' objFDProse does not clear this cache anywhere in this class.
    ''' </summary>
    Public Property txtProseStart As String
        Get
            If m_txtProseStart Is Nothing Then
                ' Lets cache prose start
                Dim objTextStart As TextPointer = objFDProse.ContentStart
                ' GetPositionAtOffset counts symbols, which include element boundaries as well as
                ' characters, and returns Nothing when 512 passes the end of a short document,
                ' hence the fallback to ContentEnd.
                Dim objTextEnd As TextPointer = objTextStart.GetPositionAtOffset(512)
                If objTextEnd Is Nothing Then objTextEnd = objFDProse.ContentEnd
                Dim objRange As New TextRange(objTextStart, objTextEnd)
                m_txtProseStart = objRange.Text
                If m_txtProseStart = "" Then m_txtProseStart = "[No prose written yet!]"
                ' The range text can contain paragraph breaks that were not counted as symbols, so
                ' it is clipped again to keep the preview at most 512 characters.
                If m_txtProseStart.Length > 512 Then m_txtProseStart = m_txtProseStart.Substring(0, 512)
            End If
            Return m_txtProseStart
        End Get
        Set(value As String)
            m_txtProseStart = value
        End Set
    End Property


    Public Property txtRTFNotes As String
        Get
            Return FlowDocumentAsRTF(objFDNotes)
        End Get
        Set(value As String)
            objFDNotes = RTFAsFlowDocument(value)
        End Set
    End Property

#End Region

#Region " Section Properties "

    ''' <summary>
    ''' Starts with an empty name; AddSectionThoughtsToFlatCollection later copies the section name
    ''' onto it.
    ''' </summary>
    Private m_objThought As New UDThought("", Me)
    Public Overrides Property objThought As UDThought
        Set(value As UDThought)
            m_objThought = value
        End Set
        Get
            Return m_objThought
        End Get
    End Property

    ''' <summary>
    ''' Only these children count toward WordCountAll and are visited by search, replace and
    ''' promotion; snapshots are kept apart in m_objSnapshots.
    ''' </summary>
    Private m_objSections As New ObservableCollection(Of UDSection)
    Public Property objSections As ObservableCollection(Of UDSection)
        Get
            Return m_objSections
        End Get
        Set(value As ObservableCollection(Of UDSection))
            m_objSections = value
        End Set
    End Property

    ''' <summary>
    ''' Public field that gets reassigned by txtRTFProse, snapshot reinstatement, cropping, section
    ''' creation and promotion targets, so do not hold on to an old reference.
    ''' </summary>
    Public objFDProse As New FlowDocument

    Public Property IsPublishIncluded As Boolean

    ''' <summary>
    ''' Serialised inside the Prose element, apart from the main thought, and promotion does not
    ''' move it.
    ''' </summary>
    Public objSideNoteThought As New UDThought("SideNotes", Me)
    Public objFDNotes As New FlowDocument

#End Region
    ''' <summary>
    ''' Expands this section and its direct children only; grandchildren keep their current state.
    ''' </summary>
    Public Sub ExpandAll()
        IsExpanded = True
        Dim objSection As UDSection
        For Each objSection In m_objSections
            objSection.IsExpanded = True
        Next
    End Sub

    ''' <summary>
    ''' Collapses direct children and then this section; deeper levels are left as they are.
    ''' </summary>
    Public Sub CollapseAll()
        Dim objSection As UDSection
        For Each objSection In m_objSections
            objSection.IsExpanded = False
        Next
        IsExpanded = False
    End Sub

    ''' <summary>
    ''' Builds a new collection on every read, with snapshots first and then sub-sections, so a
    ''' bound tree lists snapshots at the top. Edits to the returned collection do not change the
    ''' section; callers raise "objChildren" to make bindings read it again.
    ''' </summary>
    Public ReadOnly Property objChildren As ObservableCollection(Of Object)
        Get
            Dim objReturn As New ObservableCollection(Of Object)
            Dim objSection As UDSection
            For Each objSection In m_objSnapshots
                objReturn.Add(objSection)
            Next
            For Each objSection In m_objSections
                objReturn.Add(objSection)
            Next
            Return objReturn
        End Get
    End Property

    ''' <summary>
    ''' Appends at the end, then swaps in the given prose; the default name "New Sub Section" is
    ''' kept.
    ''' </summary>
    Public Function AddNewSubSection(objFDP As FlowDocument) As UDSection
        Dim newSubSection As UDSection = AddNewSubSection(-1)
        newSubSection.objFDProse = objFDP
        Return newSubSection
    End Function

    ''' <summary>
    ''' -1 appends; any other value goes straight to Insert and must lie between 0 and Count.
    ''' Attaching the word-count handler here covers every child created through this method.
    ''' </summary>
    Public Function AddNewSubSection(Optional ByVal iInsertBeforeIndex As Integer = -1) As UDSection
        Dim newSubSection As New UDSection("New Sub Section", Me)
        AddHandler newSubSection.WordCountChanged, AddressOf SubSectionWordCountChanged
        If iInsertBeforeIndex = -1 Then
            m_objSections.Add(newSubSection)
        Else
            m_objSections.Insert(iInsertBeforeIndex, newSubSection)
        End If
        NotifyPropertyChanged("objChildren")
        Return newSubSection
    End Function

#Region " SNAPSHOT SUPPORT "

    ''' <summary>
    ''' Setting the flag also reselects the tree icons through SetIcons.
    ''' </summary>
    Public Property isSnapShot As Boolean
        Get
            Return m_isSnapshot
        End Get
        Set(value As Boolean)
            m_isSnapshot = value
            SetIcons()
        End Set
    End Property
    Dim m_isSnapshot As Boolean

    ''' <summary>
    ''' Newest first, because TakeSnapshot inserts at index 0; snapshots are never hooked to this
    ''' section's word count.
    ''' </summary>
    Private m_objSnapshots As New List(Of UDSection)
    Public Property objSnapshots As List(Of UDSection)
        Get
            Return m_objSnapshots
        End Get
        Set(value As List(Of UDSection))
            m_objSnapshots = value
        End Set
    End Property

    ''' <summary>
    ''' A snapshot is a child UDSection flagged as a snapshot, holding cloned prose and notes and a
    ''' copied thought. Its name is the current time in a 12-hour format with no AM/PM marker.
    ''' </summary>
    Public Sub TakeSnapshot()
        Dim objSnapshot As New UDSection(Now.ToString("dd MMM yy - hh:mm"), Me)
        objSnapshot.isSnapShot = True
        objSnapshot.objFDProse = CloneFlowDocumentObject(Me.objFDProse)
        objSnapshot.objFDNotes = CloneFlowDocumentObject(Me.objFDNotes)
        ' The copied thought is named after the live section, not the snapshot, before its values
        ' are copied across.
        objSnapshot.objThought = New UDThought(txtName, objSnapshot)
        objSnapshot.objThought.CopyValuesFromAnother(objThought)

        m_objSnapshots.Insert(0, objSnapshot)
        NotifyPropertyChanged("objChildren")
    End Sub

    Public Sub DeleteAllSnapshots()
        m_objSnapshots.Clear()
        NotifyPropertyChanged("objChildren")
    End Sub

    ''' <summary>
    ''' Runs on the owning section with the chosen snapshot. A snapshot of the current content is
    ''' taken first, so reinstating can be undone; the old snapshot is then removed, leaving the new
    ''' one at index 0. m_iWordCount is not recounted here.
    ''' </summary>
    Public Sub ReinstateSnapshot(objSS As UDSection)
        TakeSnapshot()
        objFDProse = CloneFlowDocumentObject(objSS.objFDProse)
        objFDNotes = CloneFlowDocumentObject(objSS.objFDNotes)
        objThought = New UDThought(txtName, Me)
        objThought.CopyValuesFromAnother(objSS.objThought)

        m_objSnapshots.Remove(objSS)
        NotifyPropertyChanged("objChildren")
    End Sub

    ''' <summary>
    ''' Parameterless form used by the snapshot's context menu; it asks the owning section to do the
    ''' swap, and only a Yes answer proceeds (No and Cancel do nothing).
    ''' </summary>
    Public Sub ReinstateSnapshot()
        If ProductMessageBox("You are about to reinstate the content of the snapshot, taken on " & Me.txtName & ", back as your section. A snapshot of the current section content will automatically be taken." & vbNewLine & vbNewLine & "Are you sure you want to reinstate this snapshot?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
            objParent.ReinstateSnapshot(Me)
        End If
    End Sub

#End Region

    Public Overrides Function ToString() As String
        Return txtName
    End Function

    ''' <summary>
    ''' Snapshots get only reinstate and delete. Promote is offered only when the parent is a
    ''' section, because PromoteMe merges into a UDSection. Taking snapshots and creating
    ''' sub-sections are disabled when bRestricted is set, and Delete All Snapshots is enabled only
    ''' when at least one snapshot exists.
    ''' </summary>
    Public Overrides Function GetContextMenu() As ContextMenu
        Dim objReturn As New ContextMenu
        If isSnapShot Then
            objReturn.Items.Add(NewContextMenuItem("Reinstate Snapshot", AddressOf ReinstateSnapshot, True))
            objReturn.Items.Add(NewContextMenuItem("Delete Snapshot", AddressOf DeleteSnapshot, True))
        Else
            objReturn.Items.Add(NewContextMenuItem("Rename Section", AddressOf RenameMe, True))
            If TypeOf objParent Is UDSection Then
                objReturn.Items.Add(NewContextMenuItem("Promote Section", AddressOf PromoteAll, True))
            End If
            objReturn.Items.Add(New Separator)
            objReturn.Items.Add(NewContextMenuItem("Insert New Section Before", AddressOf InsertSectionBefore, True))
            objReturn.Items.Add(NewContextMenuItem("Add New Section After", AddressOf AddSectionAfter, True))
            objReturn.Items.Add(New Separator)
            objReturn.Items.Add(NewContextMenuItem("Take Snapshot", AddressOf TakeSnapshot, Not bRestricted))
            objReturn.Items.Add(NewContextMenuItem("Delete All Snapshots", AddressOf DeleteAllSnapshots, (m_objSnapshots.Count > 0)))
            objReturn.Items.Add(New Separator)
            objReturn.Items.Add(NewContextMenuItem("Create Sub-Section", AddressOf CreateSubSection, Not bRestricted))
            objReturn.Items.Add(New Separator)
            objReturn.Items.Add(NewContextMenuItem("Delete Section", AddressOf DeleteSection, True))
        End If
        Return objReturn
    End Function

#Region " Create Sections "

    ''' <summary>
    ''' Delegates to the parent because the parent owns the list that holds this section.
    ''' </summary>
    Public Sub InsertSectionBefore()
        objParent.CreateSectionRelative(Me, True)
    End Sub

    Public Sub AddSectionAfter()
        objParent.CreateSectionRelative(Me, False)
    End Sub

    ''' <summary>
    ''' Runs on the parent; if objCaller is not one of its sub-sections, nothing happens. Before
    ''' inserts at the caller's index and pushes it down. After inserts at index+1, or appends when
    ''' the caller is last; for example, with siblings A,B,C, After on B gives A,B,New,C. Without a
    ''' FlowDocument the user is asked to rename; otherwise the prose is used and the default name
    ''' kept.
    ''' </summary>
    Public Sub CreateSectionRelative(objCaller As UDSection, bBefore As Boolean, Optional objFDP As FlowDocument = Nothing)
        Dim iIndex As Integer = m_objSections.IndexOf(objCaller)
        If iIndex < 0 Then Return
        Dim objNewSect As UDSection = Nothing
        If bBefore Then
            objNewSect = AddNewSubSection(iIndex)
        Else
            If iIndex < m_objSections.Count - 1 Then
                objNewSect = AddNewSubSection(iIndex + 1)
            Else
                objNewSect = AddNewSubSection(-1)
            End If
        End If
        If objFDP Is Nothing Then
            If objNewSect IsNot Nothing Then objNewSect.RenameMe()
        Else
            objNewSect.objFDProse = objFDP
        End If
    End Sub

    ''' <summary>
    ''' Selects the new child before prompting the rename, so the rename applies to the visible,
    ''' selected item.
    ''' </summary>
    Public Sub CreateSubSection()
        Dim newSubSection As UDSection = AddNewSubSection(-1)
        If newSubSection Is Nothing Then Exit Sub
        newSubSection.IsSelected = True
        newSubSection.RenameMe()
    End Sub

#End Region

#Region " Promote Sections "

    ''' <summary>
    ''' Flow: confirm, merge into the parent through PromoteMe, warn on partial failure, or else
    ''' offer to delete the original through the parent's DeleteSubSection, which asks for
    ''' confirmation again.
    ''' </summary>
    Public Sub PromoteAll()
        If ProductMessageBox("You are about to promote this sub section and children into its parent section. This takes the contents of the sub section and appends them to the end of the parent section. If the sub section has any thoughts, these will be made into a free thought. Any notes will also be appended to the parents notes." & vbNewLine & vbNewLine & "Please Note: Promoting a sub section will NOT transfer any side notes or Snapshots from the sub section and they will be lost." & vbNewLine & vbNewLine & "Are you sure you want to promote this sub section?", MsgBoxStyle.YesNo, "RalleDor") = MsgBoxResult.Yes Then
            If Not PromoteMe(objParent) Then
                ProductMessageBox("Not all of this sub section could be promoted. Please check to ensure so you don't lose anything", MsgBoxStyle.OkOnly, "RalleDor")
            Else
                If ProductMessageBox("The sub section has been promoted successfully. Would you now like to remove the original sub section?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
                    objParent.DeleteSubSection(Me)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Appends prose and notes to the target, turns the thought into a free thought, then recurses
    ''' into each sub-section with the same target, so the whole subtree ends up in the target.
    ''' Every step runs even after an earlier one fails. The return value reflects only this
    ''' section's three steps, because the children's results are not checked.
    ''' </summary>
    Public Function PromoteMe(ByVal objTarget As UDSection) As Boolean
        ' Promotes this sub section into the parent object, returns true if successful
        Dim objFDH As New clsFlowDocumentHandler
        PromoteMe = True

        If Not objFDH.MergeFlowDocuments(objTarget.objFDProse, Me.objFDProse) Then
            PromoteMe = False
        End If

        If Not objFDH.MergeFlowDocuments(objTarget.objFDNotes, Me.objFDNotes) Then
            PromoteMe = False
        End If

        ' Copy over all my thoughts into the parent a free thought
        If Not objThought.ConvertToFreeThought() Then
            PromoteMe = False
        End If

        Dim objSub As UDSection
        For Each objSub In m_objSections
            objSub.PromoteMe(objTarget)
        Next

    End Function

#End Region

#Region " Delete Sections/Snapshots "

    ''' <summary>
    ''' Delegates to the parent, which owns the list and shows the confirmation.
    ''' </summary>
    Public Sub DeleteSection()
        objParent.DeleteSubSection(Me)
    End Sub

    ''' <summary>
    ''' Clears the target's own children before removing it from this list. No word-count delta is
    ''' raised, so ancestor running totals are not reduced here.
    ''' </summary>
    Public Sub DeleteSubSection(objSection As UDSection)
        If ProductMessageBox("Your are about to delete the section '" & objSection.txtName & "' and all subsections." & vbNewLine & vbNewLine & "Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
            objSection.objSections.Clear()
            m_objSections.Remove(objSection)
            NotifyPropertyChanged("objChildren")
        End If
    End Sub

    ''' <summary>
    ''' Used from the snapshot's own context menu; only Yes reaches the owning section's removal.
    ''' </summary>
    Public Sub DeleteSnapshot()
        If ProductMessageBox("You are about to delete the snapshot, taken on " & Me.txtName & "." & vbNewLine & vbNewLine & "Are you sure you want to delete this snapshot?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
            objParent.DeleteSnapshot(Me)
        End If
    End Sub

    ''' <summary>
    ''' Raises "objChildren" even when objSS was not in the list.
    ''' </summary>
    Public Sub DeleteSnapshot(objSS As UDSection)
        If m_objSnapshots.Contains(objSS) Then
            m_objSnapshots.Remove(objSS)
        End If
        NotifyPropertyChanged("objChildren")
    End Sub

#End Region

#Region " Flat Collection Support "

    ''' <summary>
    ''' Adds this section and its direct sub-sections only; deeper levels are not included.
    ''' </summary>
    Public Sub AddSectionsToFlatCollection(ByRef objCol As ObservableCollection(Of UDObject))
        objCol.Add(Me)
        Dim objSect As UDSection
        For Each objSect In m_objSections
            objCol.Add(objSect)
        Next
    End Sub

    ''' <summary>
    ''' The section's own thought is renamed to the section name before being added; sub-section
    ''' thoughts are added with whatever names they already have.
    ''' </summary>
    Public Sub AddSectionThoughtsToFlatCollection(ByRef objCol As ObservableCollection(Of UDObject))
        objThought.txtName = txtName
        objCol.Add(objThought)
        Dim objSect As UDSection
        For Each objSect In m_objSections
            objCol.Add(objSect.objThought)
        Next
    End Sub

    ''' <summary>
    ''' Forward order: this subtree, then each following sibling's subtree, then up to the parent's
    ''' next sibling, recursing. Backward order: earlier siblings' subtrees, then the parent's own
    ''' prose, then the parent's previous sibling. The result is the section at the level being
    ''' searched under which a match lies, not necessarily the deepest match. bCheckThis only lets
    ''' the first call skip this section's own prose.
    ''' </summary>
    Public Function GetNextWithTextPresent(szText As String, bBackward As Boolean, bCaseSensitive As Boolean, Optional ByVal bCheckThis As Boolean = True) As UDSection
        ' Searches drilling down for next object that contains the given text
        Dim objNext As UDSection = Nothing

        If Not bBackward Then
            ' Here we get the next object which has text, managing drilldown
            objNext = GetNextInSection(szText, bBackward, bCaseSensitive, bCheckThis)
            If objNext IsNot Nothing Then Return objNext
            ' Nothing further down, lets get next one on this level
            Dim objSameLevel As UDSection = GetNextInList(bBackward)

            ' Repeat the first process until all sections on the level have been checked
            While objSameLevel IsNot Nothing
                objNext = objSameLevel.GetNextInSection(szText, bBackward, bCaseSensitive)
                If objNext IsNot Nothing Then Return objNext
                objSameLevel = objSameLevel.GetNextInList(False)
            End While

            ' That level has been exhausted, lets look up a level unless it's the top one
            If TypeOf objParent Is UDSection Then
                ' Continuing through the parent's next sibling checks that sibling's own prose
                ' too, because bCheckThis defaults to True in the recursive call.
                objSameLevel = objParent.GetNextInList(False)
                ' If there is no next item up, thats us at the top and we return nothing
                If objSameLevel Is Nothing Then Return Nothing
                ' Recurse to try and get one on the next level up
                Return objSameLevel.GetNextWithTextPresent(szText, bBackward, bCaseSensitive)
            End If

        Else

            ' We go backwards here. We check the list first, then list with section themselves

            ' First, we go backwards in this list
            Dim objSameLevel As UDSection = GetNextInList(bBackward)
            ' Repeat the first process until all sections on the level have been checked
            While objSameLevel IsNot Nothing
                ' Here we check for text backwards
                objNext = objSameLevel.GetNextInSection(szText, bBackward, bCaseSensitive)
                If objNext IsNot Nothing Then Return objNext
                objSameLevel = objSameLevel.GetNextInList(bBackward)
            End While

            ' Thats exhausted, then we check ourself
            If TypeOf objParent Is UDSection Then
                ' Going backward, the parent is checked only after all of its children before this
                ' point, which mirrors the forward order.
                If objParent.CheckMeForContainsString(szText, bCaseSensitive) Then Return objParent

                ' Haven't found anything, recurse to try and get one on the next level up
                objSameLevel = objParent.GetNextInList(bBackward)
                ' If there is no next item up, thats us at the top and we return nothing
                If objSameLevel Is Nothing Then Return Nothing
                objNext = objSameLevel.GetNextInSection(szText, bBackward, bCaseSensitive)
                If objNext IsNot Nothing Then Return objNext
                ' A match directly inside objSameLevel has already been returned above; this call
                ' carries the search to its earlier siblings and further up.
                Return objSameLevel.GetNextWithTextPresent(szText, bBackward, bCaseSensitive)
            End If

        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Forward checks own prose and then children in order; backward checks children last to first
    ''' and then own prose. On a hit inside a child it returns that child rather than the deeper
    ''' section, and recursive calls always check their own prose.
    ''' </summary>
    Public Function GetNextInSection(szText As String, bBackward As Boolean, bCaseSensitive As Boolean, Optional ByVal bCheckThis As Boolean = True) As UDSection
        ' Searches drilling down for next object that contains the given text, within this section

        If Not bBackward Then

            ' We go forward here, check section, then drilldown

            If bCheckThis AndAlso CheckMeForContainsString(szText, bCaseSensitive) Then Return Me

            Dim objSect As UDSection
            For Each objSect In m_objSections
                Dim objNext As UDSection = objSect.GetNextInSection(szText, bBackward, bCaseSensitive)
                If objNext IsNot Nothing Then Return objSect
            Next

        Else

            ' We're going backwards, drill down, then check this one
            Dim i As Integer

            For i = m_objSections.Count - 1 To 0 Step -1
                Dim objNext As UDSection = m_objSections(i).GetNextInSection(szText, bBackward, bCaseSensitive)
                ' If found something in a section, we return the section we drilled into
                If objNext IsNot Nothing Then Return m_objSections(i)
            Next

            ' Now we check ourselves
            If bCheckThis AndAlso CheckMeForContainsString(szText, bCaseSensitive) Then Return Me

        End If

        Return Nothing ' Nothing found

    End Function

    ''' <summary>
    ''' Searches the whole prose text with a culture-sensitive comparison; an empty szText makes
    ''' IndexOf return 0, so it counts as found.
    ''' </summary>
    Public Function CheckMeForContainsString(szText As String, bCaseSensitive As Boolean) As Boolean
        ' Checks to see if sections prose contains the string provided
        Dim objRange As New TextRange(Me.objFDProse.ContentStart, Me.objFDProse.ContentEnd)
        Dim iCS As StringComparison = StringComparison.CurrentCultureIgnoreCase
        If bCaseSensitive Then iCS = StringComparison.CurrentCulture

        Dim iPos As Integer = objRange.Text.IndexOf(szText, 0, iCS)
        Return iPos >= 0
    End Function

    ''' <summary>
    ''' Looks up siblings in the parent's objSections. It returns Nothing at either end, or when
    ''' this section is not in that list, as for a snapshot, which lives in objSnapshots.
    ''' </summary>
    Public Function GetNextInList(bBackward As Boolean) As UDSection
        ' Gets either next in list forwards or backwards
        Dim objList = objParent.objSections
        Dim iMyIndex As Integer = objList.IndexOf(Me)
        If iMyIndex < 0 Then Return Nothing

        If Not bBackward Then
            ' Moving forwards, return next sibling if there is one
            If iMyIndex = (objList.Count - 1) Then Return Nothing
            Return objList(iMyIndex + 1)
        Else
            ' Moving backwards
            If iMyIndex = 0 Then Return Nothing
            Return objList(iMyIndex - 1)
        End If

    End Function

#End Region

#Region " Replace All "

    ''' <summary>
    ''' Returns the total replacements in this section's prose and every descendant sub-section;
    ''' notes and snapshots are not changed.
    ''' </summary>
    Public Function FindReplaceAll(szFind As String, szReplace As String, bCaseSensitive As Boolean) As Integer
        ' Calls on all sub sections/snapshots too...
        FindReplaceAll = FlowDocumentFindReplaceAll(objFDProse, szFind, szReplace, bCaseSensitive)

        Dim objSub As UDSection
        For Each objSub In m_objSections
            FindReplaceAll += objSub.FindReplaceAll(szFind, szReplace, bCaseSensitive)
        Next
    End Function

#End Region

#Region " Add Cropped Text "

    ''' <summary>
    ''' True adds the text as a child of this section. False adds it to the parent, where it is
    ''' appended at the end of the list, not next to this section. Any exception is swallowed and
    ''' reported as False.
    ''' </summary>
    Public Function AddCroppedSection(objFDP As FlowDocument, bSubsection As Boolean) As Boolean

        ' Called when we're adding a cropped section back into our writing form.
        Try
            If bSubsection Then
                AddCroppedAsSubSection(objFDP)
            Else
                objParent.AddCroppedAsSubSection(objFDP)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The FlowDocument is used as given, not cloned. The name becomes the text of the first block
    ''' longer than 3 characters; for example, blocks "Hi" then "Chapter One" give "Chapter One",
    ''' and if none qualifies the default name stays.
    ''' </summary>
    Public Function AddCroppedAsSubSection(objFDP As FlowDocument) As UDSection
        ' Called when we're adding a cropped section back into our writing form.

        Dim objSS As UDSection = AddNewSubSection()
        objSS.objFDProse = objFDP
        ' Try and use first line as name
        Dim objBlock As Block
        For Each objBlock In objFDP.Blocks
            Dim objRange As New TextRange(objBlock.ContentStart, objBlock.ContentEnd)
            Dim txtLine As String = objRange.Text
            If txtLine.Length > 3 Then
                objSS.txtName = txtLine
                Exit For
            End If
        Next

        Return objSS

    End Function

#End Region

#Region " Drag/Drop Support "

    ''' <summary>
    ''' This section is the drop target, and the dragged item lands before it in the parent's list.
    ''' Items from another document, or any forced copy, are cloned; otherwise they are moved.
    ''' </summary>
    Public Overrides Function MoveObjectBefore(objSelected As UDObject, Optional bForceCopy As Boolean = False)
        ' Does a drag/drop reorder of objects

        ' This step required to stop stack overflow
        If objSelected Is Me Then Return True

        If Not objSelected.objDocument Is Me.objDocument Or bForceCopy Then
            ' Called when we're copying an object between sub sections and writing forms
            Return objParent.CopyObjectBefore(objSelected, Me)
        End If

        Return objParent.MoveChild(objSelected, Me)

    End Function

    ''' <summary>
    ''' Runs on the parent of objBefore and fails if objBefore is not its child. A sibling is just
    ''' reordered. An item from elsewhere is unhooked from its old parent's word count (either kind
    ''' of parent), removed there, inserted before objBefore, re-parented and hooked here. The moved
    ''' section's existing count is not moved between the two parents' running totals.
    ''' </summary>
    Public Function MoveChild(objSelected As UDSection, objBefore As UDSection)

        If Not m_objSections.Contains(objBefore) Then Return False

        If m_objSections.Contains(objSelected) Then
            MoveBefore(m_objSections, objSelected, objBefore)
        Else
            ' First, we remove it from its current parent. May need to make a backup first?
            Dim objOldParent As UDSection = TryCast(objSelected.objParent, UDSection)
            If objOldParent IsNot Nothing Then RemoveHandler objSelected.WordCountChanged, AddressOf objOldParent.SubSectionWordCountChanged
            Dim objOldWriting As UDWriting = TryCast(objSelected.objParent, UDWriting)
            If objOldWriting IsNot Nothing Then RemoveHandler objSelected.WordCountChanged, AddressOf objOldWriting.SubSectionWordCountChanged
            objSelected.objParent.objSections.Remove(objSelected)
            objSelected.objParent.NotifyPropertyChanged("objChildren")
            ' Next, we insert it in our collection
            m_objSections.Insert(m_objSections.IndexOf(objBefore), objSelected)
            ' Last, we set the objParent
            objSelected.objParent = Me
            AddHandler objSelected.WordCountChanged, AddressOf SubSectionWordCountChanged
        End If

        NotifyPropertyChanged("objChildren")
        objSelected.NotifyPropertyChanged("IsSelected")
        Return True

    End Function

    ''' <summary>
    ''' Inserts a clone made by CloneSectionObject before objBefore, hooks its word count, then
    ''' moves the selection from the original to the copy.
    ''' </summary>
    Public Function CopyObjectBefore(objSelected As UDSection, objBefore As UDSection)

        If Not m_objSections.Contains(objBefore) Then Return False

        Dim objNew As UDSection = CloneSectionObject(objSelected)
        ' Next, we insert it in our collection
        m_objSections.Insert(m_objSections.IndexOf(objBefore), objNew)
        ' Last, we set the objParent
        objNew.objParent = Me
        AddHandler objNew.WordCountChanged, AddressOf SubSectionWordCountChanged

        ' Finally we set it selected
        NotifyPropertyChanged("objChildren")
        objSelected.IsSelected = False
        objNew.IsSelected = True
        objSelected.NotifyPropertyChanged("IsSelected")
        objNew.NotifyPropertyChanged("IsSelected")

        Return True

    End Function

#End Region

#Region " XML Read/Write "

    ''' <summary>
    ''' The element name follows isSnapShot, and ReadFromXML picks snapshots and sub-sections by
    ''' these names. Order: base attributes, Prose (WordCount attribute, RTF and side-note thought),
    ''' RTFNotes, main thought, Snapshots, then SubSections.
    ''' </summary>
    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)
        If isSnapShot Then
            objTX.WriteStartElement("Snapshot")
        Else
            objTX.WriteStartElement("Section")
        End If
        XMLWriteBaseObjectAttribs(objTX)

        ' Write prose to XML
        objTX.WriteStartElement("Prose")
        ' Saving the stored count lets loading restore WordCount without rerunning the counter.
        objTX.WriteAttributeString("WordCount", WordCount.ToString)
        objTX.WriteElementString("RTFProse", txtRTFProse)
        objSideNoteThought.XMLWriteObject(objTX)
        objTX.WriteEndElement()

        objTX.WriteElementString("RTFNotes", txtRTFNotes)

        m_objThought.XMLWriteObject(objTX)

        If m_objSnapshots.Count > 0 Then
            objTX.WriteStartElement("Snapshots")
            Dim objSS As UDSection
            For Each objSS In m_objSnapshots
                objSS.XMLWriteObject(objTX)
            Next
            objTX.WriteEndElement()
        End If

        If m_objSections.Count > 0 Then
            objTX.WriteStartElement("SubSections")
            Dim objChild As UDSection
            For Each objChild In m_objSections
                objChild.XMLWriteObject(objTX)
            Next
            objTX.WriteEndElement()
        End If

        objTX.WriteEndElement()
    End Sub

    ''' <summary>
    ''' A missing Prose element or WordCount attribute throws, and the catch turns that into False.
    ''' The count is stored straight into m_iWordCount without raising WordCountChanged. A child
    ''' that fails to read is skipped rather than failing this section.
    ''' </summary>
    Friend Overrides Function ReadFromXML(ByRef objNode As System.Xml.XmlNode) As Boolean

        Try
            If Not MyBase.ReadFromXML(objNode) Then Return False

            Dim objProse As Xml.XmlNode = objNode.SelectSingleNode("Prose")
            ' Relies on implicit conversion of the attribute string to Integer; a non-numeric
            ' value throws and ends the load as False.
            m_iWordCount = objProse.Attributes.Item("WordCount").Value

            ' SideNoteToughts...MUST read before main Thought, otherwise main Thought search
            ' will find object first
            Dim objNewNode As Xml.XmlNode = objProse.SelectSingleNode("RTFProse")
            If Not objNewNode Is Nothing Then
                txtRTFProse = objNewNode.InnerText
            End If
            objNewNode = objProse.SelectSingleNode("Thought")
            If Not objNewNode Is Nothing Then
                objSideNoteThought.ReadFromXML(objNewNode)
            End If

            objNewNode = objNode.SelectSingleNode("RTFNotes")
            If Not objNewNode Is Nothing Then
                txtRTFNotes = objNewNode.InnerText
            End If
            objNewNode = objNode.SelectSingleNode("Thought")
            If Not objNewNode Is Nothing Then
                m_objThought.ReadFromXML(objNewNode)
            End If

            objNewNode = objNode.SelectSingleNode("Snapshots")
            If Not objNewNode Is Nothing Then
                For Each objSSNode As Xml.XmlNode In objNewNode.ChildNodes
                    If objSSNode.Name = "Snapshot" Then
                        ' isSnapShot is set before reading so the snapshot gets its icons and
                        ' flag. Snapshots are not hooked to word counts.
                        Dim objSS As New UDSection("", Me)
                        objSS.isSnapShot = True
                        If objSS.ReadFromXML(objSSNode) Then
                            m_objSnapshots.Add(objSS)
                        End If
                    End If
                Next
            End If

            objNewNode = objNode.SelectSingleNode("SubSections")
            If Not objNewNode Is Nothing Then
                For Each objSectNode As Xml.XmlNode In objNewNode.ChildNodes
                    If objSectNode.Name = "Section" Then
                        Dim objSS As New UDSection("", Me)
                        ' Hooked before the child is read, so the child stays connected to this
                        ' section's word-count totals after loading.
                        AddHandler objSS.WordCountChanged, AddressOf SubSectionWordCountChanged
                        If objSS.ReadFromXML(objSectNode) Then
                            m_objSections.Add(objSS)
                        End If
                    End If
                Next
            End If


            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
