' Displays a document container as a tab control, with a general tab, a thought tab, a help tab
' and a zoom slider, plus a panel listing the document's sections, thoughts and story elements.
' Setting objItem rebuilds everything: it selects the tab last recorded on the container, refills
' the panel and binds the thought editor. Clicking a thought in the panel raises ItemSelected to
' the host. For the container's own thought it also switches to the thought tab through a short
' timer that is marshalled onto the UI thread. The container asks for editor data and tab switches
' through its events, and tab changes are written back to it.
Imports RalleDor.DataModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading

Public Class ctlUDContainer
    Private Const THOUGHTTAB As Integer = 1

    ''' <summary>
    ''' WithEvents wires PushToObject and ActivateThoughtTab to whichever container is assigned
    ''' here.
    ''' </summary>
    Private WithEvents m_objItem As UDContainer
    ''' <summary>
    ''' Holds the characters, places, things, events and twists in that order, so that the thought
    ''' list and the element list are built from one snapshot.
    ''' </summary>
    Private m_objElementCache As New List(Of UDElement)

    Public Property objItem() As UDObject
        Get
            Return m_objItem
        End Get
        Set(value As UDObject)
            m_objItem = value
            Call BindControls()
        End Set
    End Property
    ''' <summary>
    ''' Restores the tab from bThoughtTabActive, which tbMain_SelectionChanged keeps up to date.
    ''' </summary>
    Private Sub BindControls()
        If m_objItem.bThoughtTabActive = True Then
            Call SetTabIndex(THOUGHTTAB)
        Else
            Call SetTabIndex(0)
        End If

        Call ShowDocumentElements()

        objThoughts.objThought = m_objItem.objThought
        objThoughts.Restricted = bRestricted

        tbTitle.Text = "Document - " & m_objItem.txtName
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub
    Private Sub ctlUDContainer_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        objThoughts.Theme = objTheme
    End Sub
    ''' <summary>
    ''' BuildElementCache must run before AddThoughts and AddElements, because both read the cache.
    ''' The Writing separator appears only when at least one top-level section exists.
    ''' </summary>
    Private Sub ShowDocumentElements()
        wpChildren.Children.Clear()

        With m_objItem
            If .objWriting.objSections.Count > 0 Then
                wpChildren.Children.Add(New ctlListViewSeparator("Writing"))

                For Each objSection As UDSection In .objWriting.objSections
                    AddSection(objSection)
                Next
            End If
        End With
        Call BuildElementCache(m_objItem.objElements)
        wpChildren.Children.Add(New ctlListViewSeparator("Thoughts"))
        Call AddThoughts()
        Call AddElements()
    End Sub
    ''' <summary>
    ''' Style flags are summed. For example, read-only and translucent give Normal + NoNameChange +
    ''' Translucent. Any non-zero bReadOnly, such as the -1 used for thoughts, blocks renaming.
    ''' </summary>
    Private Sub AddItemWithFlags(objItem As UDObject, bReadOnly As Integer, bTranslucent As Boolean, Optional szNameOverride As String = "")
        Dim I As ctlListViewItem
        Dim eStyle = ctlListViewItem.eStyle.Normal


        If bReadOnly <> 0 Then eStyle += ctlListViewItem.eStyle.NoNameChange
        If bTranslucent = True Then eStyle += ctlListViewItem.eStyle.Translucent

        I = New ctlListViewItem(objItem, eStyle, szNameOverride)
        ' ListItemItemSelected opens a thought's owner on its thought tab; the item must not also
        ' select the thought itself, which is no item of the tree.
        If TypeOf objItem Is UDThought Then I.IsSelectOnClick = False
        AddHandler I.ItemSelected, AddressOf ListItemItemSelected
        wpChildren.Children.Add(I)
    End Sub
    Private Sub AddSection(objSection As UDSection)
        ' Sections with no words are drawn translucent. Children follow their parent depth-first,
        ' so nesting order is kept.
        AddItemWithFlags(objSection, bReadOnly:=0, bTranslucent:=objSection.WordCount <= 0, szNameOverride:="")

        For Each objChild As UDSection In objSection.objSections
            AddSection(objChild)
        Next
    End Sub
    Private Sub AddThoughts()

        ' The four fixed thoughts keep their own names and cannot be renamed. Each is translucent
        ' while its canvas has no children.
        AddItemWithFlags(m_objItem.objThought, -1, m_objItem.objThought.CanvasChildrenCount <= 0)

        AddItemWithFlags(m_objItem.objWriting.objThought, -1, m_objItem.objWriting.objThought.CanvasChildrenCount <= 0)
        AddItemWithFlags(m_objItem.objElements.objThought, -1, m_objItem.objElements.objThought.CanvasChildrenCount <= 0)
        AddItemWithFlags(m_objItem.objProductivity.objThought, -1, m_objItem.objProductivity.objThought.CanvasChildrenCount <= 0)

        For Each objSection As UDSection In m_objItem.objWriting.objSections
            Call AddSectionThought(objSection)
        Next

        If m_objElementCache.Count > 0 Then
            For Each objElement As UDElement In m_objElementCache
                ' The element's name is passed as the override, so the thought is listed under the
                ' element it belongs to.
                AddItemWithFlags(objElement.objThought, 0, objElement.objThought.CanvasChildrenCount <= 0, objElement.txtName)
            Next
        End If

        For Each objThought As UDThought In m_objItem.objThoughts.objChildren
            ' These child thoughts get no ItemSelected handler and no read-only or translucent
            ' flag.
            wpChildren.Children.Add(New ctlListViewItem(objThought, ctlListViewItem.eStyle.Normal, ""))
        Next

    End Sub
    Private Sub AddSectionThought(objSection As UDSection)
        AddItemWithFlags(objSection.objThought, -1, objSection.objThought.CanvasChildrenCount <= 0, objSection.txtName)

        For Each objChild As UDSection In objSection.objSections
            AddSectionThought(objChild)
        Next
    End Sub
    ''' <summary>
    ''' The Elements separator is skipped when the cache is empty. Elements stay renamable and are
    ''' never translucent.
    ''' </summary>
    Private Sub AddElements()

        If m_objElementCache.Count > 0 Then
            wpChildren.Children.Add(New ctlListViewSeparator("Elements"))

            For Each objElement As UDElement In m_objElementCache
                AddItemWithFlags(objElement, 0, False)
            Next
        End If
    End Sub
    Private Sub BuildElementCache(objElements As UDElements)
        ' Clearing first keeps repeated rebinding from listing elements twice.
        m_objElementCache.Clear()

        For Each objElement As UDElement In objElements.objCharacters.objChildren
            m_objElementCache.Add(objElement)
        Next
        For Each objElement As UDElement In objElements.objPlaces.objChildren
            m_objElementCache.Add(objElement)
        Next
        For Each objElement As UDElement In objElements.objThings.objChildren
            m_objElementCache.Add(objElement)
        Next
        For Each objElement As UDElement In objElements.objEvents.objChildren
            m_objElementCache.Add(objElement)
        Next
        For Each objElement As UDElement In objElements.objTwists.objChildren
            m_objElementCache.Add(objElement)
        Next
    End Sub

    ''' <summary>
    ''' Runs when the container asks for data, so edits in the thought editor reach the thought
    ''' object before the container uses it.
    ''' </summary>
    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        objThoughts.SyncToThoughtObject()
    End Sub

    Public Event ItemSelected(objItem As UDObject)
    Private WithEvents m_objThisTabChangeTimer As Timers.Timer
    ''' <summary>
    ''' Only thoughts go to the host. When the thought belongs directly to a container, the thought
    ''' tab is selected about 100 ms later, after the ItemSelected handlers have returned.
    ''' </summary>
    Private Sub ListItemItemSelected(objItem As UDObject)
        If TypeOf (objItem) Is UDThought Then
            RaiseEvent ItemSelected(objItem)

            If TypeOf (objItem.objParent) Is UDContainer Then
                m_objThisTabChangeTimer = New Timers.Timer(100)
                m_objThisTabChangeTimer.Start()
            End If
        End If
    End Sub
    Private Delegate Sub m_objThisTabChangeTimer_ElapsedDelegate()
    ''' <summary>
    ''' A System.Timers.Timer raises Elapsed on a pool thread. In that case the handler re-queues
    ''' itself on the dispatcher, and that second run takes the first branch and switches the tab.
    ''' </summary>
    Private Sub m_objThisTabChangeTimer_Elapsed() Handles m_objThisTabChangeTimer.Elapsed
        'need to invoke the change on the main thread..
        m_objThisTabChangeTimer.Stop()
        If Dispatcher.Thread.ManagedThreadId = Thread.CurrentThread.ManagedThreadId Then
            Call ShowThoughtTab()
        Else
            Call Dispatcher.BeginInvoke(DispatcherPriority.Normal, New m_objThisTabChangeTimer_ElapsedDelegate(AddressOf m_objThisTabChangeTimer_Elapsed))
        End If
    End Sub
    Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
        m_objItem.SetChanged()
    End Sub

    Private Sub objThoughts_ThoughtRedirectRequest(objThought As DataModel.UDThought) Handles objThoughts.ThoughtRedirectRequest
        ' The redirected thought is passed to the host as if its list item had been clicked.
        RaiseEvent ItemSelected(objThought) 'send back up to the listviewitem that had initiated..
    End Sub

    Private m_bHelpLoaded As Boolean = False
    Public Event AddToHistory(objItem As UDObject)
    Private Sub tbMain_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        ' SelectionChanged is a routed event and also bubbles up from selectors inside the tabs.
        ' Checking Source keeps those from changing the tab state.
        If m_objItem Is Nothing Or e.Source IsNot tbMain Then Exit Sub

        m_objItem.bThoughtTabActive = tbMain.SelectedIndex = THOUGHTTAB
        If tbMain.SelectedIndex = 0 Then RaiseEvent AddToHistory(m_objItem)
        ' History gets the container for tab 0 and its thought for the thought tab. Other tabs add
        ' nothing.
        If tbMain.SelectedIndex = THOUGHTTAB Then RaiseEvent AddToHistory(m_objItem.objThought)

        If tbMain.SelectedItem Is tabHelp Then
            ' The help page is navigated only the first time its tab is shown for this control.
            If m_bHelpLoaded = True Then Exit Sub
            m_bHelpLoaded = True
            objHelp.Navigate(Application.Current.MainWindow, False, "", "")

        End If
    End Sub
    Public Sub SetTabIndex(ByVal TabIndex As Short)
        tbMain.SelectedIndex = TabIndex
    End Sub
    Public Sub ShowThoughtTab()
        Call SetTabIndex(THOUGHTTAB)
    End Sub
    Public Sub ActivateThoughtTab(Optional ByVal bActive As Boolean = True) Handles m_objItem.ActivateThoughtTabRequest
        If bActive = True Then
            Call SetTabIndex(THOUGHTTAB)
        Else
            Call SetTabIndex(0)
        End If
    End Sub

    Private Sub tabMain_MouseWheel(sender As Object, e As MouseWheelEventArgs) Handles tabMain.MouseWheel
        ' Each wheel notch moves the zoom by 0.025, whatever the size of Delta, and the value is
        ' clamped to the slider range. For example, 1.99 with Maximum 2.0 gives 2.015, which is
        ' not below the maximum, so the value is set to 2.0.
        Dim dblAmount As Double = 0.025
        If e.Delta > 0 Then
            If sldZoom.Value + dblAmount < sldZoom.Maximum Then
                sldZoom.Value = sldZoom.Value + dblAmount
            Else
                sldZoom.Value = sldZoom.Maximum
            End If
        Else
            If sldZoom.Value - dblAmount > sldZoom.Minimum Then
                sldZoom.Value = sldZoom.Value - dblAmount
            Else
                sldZoom.Value = sldZoom.Minimum
            End If
        End If
        ' Marking the event handled stops the wheel from also scrolling an ancestor.
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Leaves GotFocus unhandled so it keeps bubbling to the panel's ancestors.
    ''' </summary>
    Private Sub wpChildren_GotFocus(sender As Object, e As RoutedEventArgs) Handles wpChildren.GotFocus
        e.Handled = False
    End Sub

End Class
