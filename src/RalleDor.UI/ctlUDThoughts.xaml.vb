' Lists every thought of a document as clickable items. Setting objItem rebuilds the panel with
' the document's four group thoughts, then the thoughts of all sections and of all elements, then
' the free child thoughts and an Add New button. Clicking a listed group, section or element
' thought raises ThoughtSelected instead of selecting it. Tab changes are reported through
' AddToHistory, the help tab loads only once, and the mouse wheel on the overview tab steps the
' zoom slider.
Imports RalleDor.DataModel

Public Class ctlUDThoughts
  'Basics
  Inherits System.Windows.Controls.UserControl

  Private WithEvents m_objItem As UDObject
  ''' <summary>
  ''' Flat list of the document's elements, refilled by BuildElementThoughtsCache on each bind, so
  ''' the Elements Thoughts group can be left out when the list is empty.
  ''' </summary>
  Private m_objElementCache As New List(Of UDElement)
  Public Event ThoughtSelected(objThought As UDObject)
  Public Event AddToHistory(objItem As UDObject, TabIndex As Short)

  Dim m_bHelpLoaded As Boolean = False

  Public Property objItem As UDObject
    Get
      Return m_objItem
    End Get
    Set(ByVal value As UDObject)
      m_objItem = value
      BindControls()
    End Set
  End Property

  Private Sub BindControls()
    ' Selecting tab 0 from another tab raises SelectionChanged, which reports history itself;
    ' raising the event here as well would add a second entry.
    If tbMain.SelectedIndex <> 0 Then
      SetTabIndex(0)
    Else
      RaiseEvent AddToHistory(m_objItem, 0)
    End If

    ' objItem and its objDocument must not be Nothing, because both are read here without a check.
    tbTitle.Text = "Thoughts - " & m_objItem.objDocument.txtName

    wpChildren.Children.Clear()

    ' The bound item must be a UDThoughts; the assignment converts it at run time and fails
    ' otherwise.
    Dim objThoughts As UDThoughts = m_objItem
    Dim mcItem As ctlListViewItem

    'Add thoughts for each of the 4 points, if any
    wpChildren.Children.Add(New ctlListViewSeparator("Group Thoughts"))

    Dim objDoc As UDContainer = objItem.objDocument

    ' The four group thoughts are always listed and locked against renaming, even when they have
    ' no canvas children.
    AddItemWithFlags(objDoc.objThought, True)
    AddItemWithFlags(objDoc.objWriting.objThought, True)
    AddItemWithFlags(objDoc.objElements.objThought, True)
    AddItemWithFlags(objDoc.objProductivity.objThought, True)

    If objDoc.objWriting.objSections.Count > 0 Then 'Get all the thoughts on the sections
      wpChildren.Children.Add(New ctlListViewSeparator("Section Thoughts"))
      ' AddSectionThought walks each section tree depth first, so every subsection follows its
      ' parent.
      For Each objSection As UDSection In objDoc.objWriting.objSections
        AddSectionThought(objSection)
      Next
    End If

    'Append a list of all the thoughts on the elements to write
    BuildElementThoughtsCache(objDoc.objElements)
    If m_objElementCache.Count > 0 Then
      wpChildren.Children.Add(New ctlListViewSeparator("Elements Thoughts"))
      For Each objElement As UDElement In m_objElementCache
        AddItemWithFlags(objElement.objThought, True, objElement.txtName)
      Next
    End If

    wpChildren.Children.Add(New ctlListViewSeparator("Free Thoughts"))
    'Add all the child thoughts, in the form of list view item
    For Each objThought As UDThought In objThoughts.objChildren
      wpChildren.Children.Add(New ctlListViewItem(objThought, ctlListViewItem.eStyle.Normal, ""))
    Next

    'Add a + button for adding another thoughts
    mcItem = New ctlListViewItem("Add New", objThoughts)
    ' The button hands objThoughts back to the callback, so new thoughts become its children.
    AddHandler mcItem.AddItemSelected, AddressOf AddNewCallback
    wpChildren.Children.Add(mcItem)
  End Sub

  Private Sub AddNewCallback(m_objParentGroup As UDObject)
    Dim objNewThought As UDObject = m_objParentGroup.AddChild()
    ' Raising the change notice for objChildren on the shown item lets listeners of that property
    ' learn of the new child.
    m_objItem.NotifyPropertyChanged("objChildren")
  End Sub

  Private Sub AddItemWithFlags(ByVal objThought As UDThought, ByVal bReadOnly As Integer, Optional ByVal szNameOverride As String = "")
    Dim mcItem As ctlListViewItem

    Dim eStyle As ctlListViewItem.eStyle = Nothing
    eStyle = ctlListViewItem.eStyle.Normal   'Start from default
    ' bReadOnly is an Integer, so True arrives as -1 and any nonzero value adds NoNameChange.
    ' Styles are combined by adding their values, for example Normal + NoNameChange + Translucent
    ' for a read-only thought with no canvas children.
    If bReadOnly Then eStyle += ctlListViewItem.eStyle.NoNameChange
    ' A thought with no canvas children is also shown translucent.
    If objThought.CanvasChildrenCount <= 0 Then eStyle += ctlListViewItem.eStyle.Translucent

    mcItem = New ctlListViewItem(objThought, eStyle, szNameOverride)
    ' ThoughtSelected opens the owner on its thought tab; the item must not also select the
    ' thought itself, which is no item of the tree.
    mcItem.IsSelectOnClick = False
    AddHandler mcItem.ItemSelected, AddressOf ListItemItemSelected
    wpChildren.Children.Add(mcItem)
  End Sub

  Private Sub AddSectionThought(objSection As UDSection)
    Dim szSectionName As String = objSection.txtName
    AddItemWithFlags(objSection.objThought, True, szSectionName)

    For Each objChild As UDSection In objSection.objSections
      AddSectionThought(objChild)
    Next
  End Sub

  Private Sub BuildElementThoughtsCache(ByVal objElements As UDElements)
    ' Cleared first so that a rebind does not list elements twice; the order is characters,
    ' places, things, events, then twists.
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

  Private Sub ListItemItemSelected(ByVal objItem As UDObject)
    RaiseEvent ThoughtSelected(objItem)
  End Sub

  Private Sub tbMain_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
    ' Only selection changes of the tab control itself count; selection events bubbling up from
    ' nested controls are ignored.
    If m_objItem Is Nothing Or Not e.Source Is tbMain Then Return

    If tbMain.SelectedItem Is tabHelp Then  'Load the help
      If m_bHelpLoaded Then Return
      m_bHelpLoaded = True
      objHelp.Navigate(System.Windows.Application.Current.MainWindow, False, "", "")
    Else
      RaiseEvent AddToHistory(m_objItem, CType(tbMain.SelectedIndex, Int16))
    End If

  End Sub

  Public Sub SetTabIndex(ByVal TabIndex As Int16)
    tbMain.SelectedIndex = TabIndex
  End Sub

  ''' <summary>
  ''' The overview of all thoughts is on the first tab.
  ''' </summary>
  Public Sub ShowThoughtTab()
    SetTabIndex(0)
  End Sub

  Private Sub tabAllThoughts_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles tabAllThoughts.MouseWheel
    Dim iIncrement As Double = 0.05

    If e.Delta > 0 Then
      ' Each wheel event moves the zoom by 0.05 and clamps it at the slider ends. With a value of
      ' 1.98 and a maximum of 2.0, 2.03 is not below the maximum, so the value becomes 2.0. A zero
      ' delta counts as zooming out.
      If sldZoom.Value + iIncrement < sldZoom.Maximum Then
        sldZoom.Value = sldZoom.Value + iIncrement
      Else
        sldZoom.Value = sldZoom.Maximum
      End If
    Else
      If sldZoom.Value - iIncrement > sldZoom.Minimum Then
        sldZoom.Value = sldZoom.Value - iIncrement
      Else
        sldZoom.Value = sldZoom.Minimum
      End If
    End If

    ' Marked handled so that elements above the tab do not also act on the wheel.
    e.Handled = True
  End Sub
End Class
