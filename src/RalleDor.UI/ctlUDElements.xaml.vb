' Shows a UDElements object as tabs: one lists the five element groups, each followed by an "Add
' New" entry, one edits the object's thought, and one shows help. Assigning objItem rebuilds all
' of this. Tab changes are written back into bThoughtTabActive and reported through AddToHistory.
' The object can itself switch tabs, or ask for pending thought edits, through its events. The
' mouse wheel over the list tab drives the zoom slider.
Imports System.Windows
Imports RalleDor.DataModel

Public Class ctlUDElements
    ''' <summary>
    ''' Index of the thoughts tab; index 0 is the element list.
    ''' </summary>
    Private Const THOUGHTTAB As Integer = 1
    Private WithEvents m_objItem As UDElements
    Public Event AddToHistory(ByVal objItem As UDObject)
    Private m_bHelpLoaded As Boolean = False

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property objItem() As UDElements
        Get
            Return m_objItem
        End Get
        Set(ByVal value As UDElements)
            m_objItem = value
            ' BindControls dereferences the value at once, so assigning Nothing would throw.
            BindControls()
        End Set
    End Property

    Private Sub BindControls()
        If m_objItem.bThoughtTabActive Then
            ' If this changes the index, tbMain_SelectionChanged runs, writes the same flag back
            ' and raises AddToHistory for the chosen tab.
            SetTabIndex(THOUGHTTAB)
        Else
            SetTabIndex(0)
        End If
        tbTitle.Text = "Elements - " & m_objItem.objDocument.txtName

        wpChildren.Children.Clear()
        With m_objItem
            AddElementGroup(.objCharacters, "Characters")
            AddElementGroup(.objPlaces, "Places")
            AddElementGroup(.objThings, "Things")
            AddElementGroup(.objEvents, "Events")
            AddElementGroup(.objTwists, "Twists")
        End With
        objThoughts.objThought = m_objItem.objThought
        objThoughts.Restricted = modMain.bRestricted
    End Sub

    Private Sub AddElementGroup(ByVal objList As UDObjectCollection, ByVal szTitle As String)
        wpChildren.Children.Add(New ctlListViewSeparator(szTitle))
        Dim newElement As UDElement
        ' Each child is converted to UDElement, so a child of any other type would throw
        ' InvalidCastException.
        For Each newElement In objList.objChildren
            Dim itmChild As New ctlListViewItem(newElement, ctlListViewItem.eStyle.Normal, "")
            wpChildren.Children.Add(itmChild)
        Next
        Dim itmNew As New ctlListViewItem("Add New", objList)
        AddHandler itmNew.AddItemSelected, AddressOf AddNewCallback
        wpChildren.Children.Add(itmNew)
    End Sub


    ''' <summary>
    ''' Adds a child to the group, then signals objChildren changed on both the group and the whole
    ''' item so bound views refresh. The new child itself is not used here.
    ''' </summary>
    Private Sub AddNewCallback(ByVal m_objParentGroup As UDObject)
        Dim objNew As UDObject
        objNew = m_objParentGroup.AddChild()
        m_objParentGroup.NotifyPropertyChanged("objChildren")
        m_objItem.NotifyPropertyChanged("objChildren")
    End Sub

    ''' <summary>
    ''' Runs when the item asks for its data, flushing the thoughts editor into the thought object
    ''' before the caller reads it.
    ''' </summary>
    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        objThoughts.SyncToThoughtObject()
    End Sub

    Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
        m_objItem.SetChanged()
    End Sub

    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        ' SelectionChanged bubbles up from selectors nested inside the tabs, so only changes
        ' raised by tbMain itself are handled.
        If m_objItem Is Nothing Or e.Source IsNot tbMain Then Return
        m_objItem.bThoughtTabActive = (tbMain.SelectedIndex = THOUGHTTAB)
        If tbMain.SelectedIndex = 0 Then RaiseEvent AddToHistory(m_objItem)
        If tbMain.SelectedIndex = THOUGHTTAB Then RaiseEvent AddToHistory(m_objItem.objThought)

        If tbMain.SelectedItem Is tabHelp Then
            ' The help page is loaded lazily, on the first visit only.
            If m_bHelpLoaded Then Exit Sub
            m_bHelpLoaded = True
            objHelp.Navigate(Application.Current.MainWindow, False, "", "")
        End If
    End Sub

    Public Sub SetTabIndex(ByVal TabIndex As Short)
        tbMain.SelectedIndex = TabIndex
    End Sub

    Public Sub ShowThoughtTab()
        SetTabIndex(THOUGHTTAB)
    End Sub

    Private Sub m_objItem_ActivateThoughtTabRequest(ByVal bActive As Boolean) Handles m_objItem.ActivateThoughtTabRequest
        If bActive Then SetTabIndex(THOUGHTTAB) Else SetTabIndex(0)
    End Sub

    Private Sub tabExisting_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles tabExisting.MouseWheel
        ' Each wheel event moves the zoom by a fixed 0.05 whatever the delta, clamped to the
        ' slider range. For example, Value 0.98 with Maximum 1.0 gives 1.03, which is not below
        ' 1.0, so 1.0 is used. A delta of 0 zooms out.
        Dim nScrollStep As Double = 0.05
        Dim dblNewVal As Double
        If e.Delta > 0 Then
            If sldZoom.Value + nScrollStep < sldZoom.Maximum Then
                dblNewVal = sldZoom.Value + nScrollStep
            Else
                dblNewVal = sldZoom.Maximum
            End If
        Else
            If sldZoom.Value - nScrollStep > sldZoom.Minimum Then
                dblNewVal = sldZoom.Value - nScrollStep
            Else
                dblNewVal = sldZoom.Minimum
            End If
        End If
        sldZoom.Value = dblNewVal
        ' Marking the event handled keeps the wheel from also being passed on up the tree.
        e.Handled = True
    End Sub

End Class
