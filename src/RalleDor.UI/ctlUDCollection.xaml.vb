' A WPF user control that displays one collection data object. Setting objItem chooses a title
' from the collection's runtime type, then fills the header, title text and image. It builds one
' list item per child, adds a trailing "Add New" item, and points the thought and help panes at
' matching resources. Thought edits mark the object changed, and the object's
' GiveMeYourDataRequest pulls pending thought text back. Tab switches raise AddToHistory, except
' for the help tab, which opens help instead.
Imports System.Windows
Imports System.Windows.Controls
Imports RalleDor.DataModel

Partial Public Class ctlUDCollection
    Inherits UserControl

#Region "Member Variables"
    ''' <summary>
    ''' Declared WithEvents so PushToObject handles GiveMeYourDataRequest; assigning a new object
    ''' through objItem moves that subscription to it.
    ''' </summary>
    Friend WithEvents m_objItem As UDObjectCollection

#End Region

#Region "Properties"
    Public Property objItem() As UDObjectCollection
        Get
            Return (m_objItem)
        End Get
        Set(ByVal value As UDObjectCollection)
            m_objItem = value
            ' Rebinds on every assignment, but assigning Nothing leaves the previous display in
            ' place because BindControls exits early.
            BindControls()
        End Set
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Bind our control to the data object.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub BindControls()

        If m_objItem Is Nothing Then
            Exit Sub
        End If

        ' A collection of any other type skips GenericBindingOps, so the header, list and help
        ' keep their old values, but the thought pane is still rebound.
        If TypeOf m_objItem Is UDCharacters Then
            GenericBindingOps("Characters")
        ElseIf TypeOf m_objItem Is UDPlaces Then
            GenericBindingOps("Places")
        ElseIf TypeOf m_objItem Is UDThings Then
            GenericBindingOps("Things")
        ElseIf TypeOf m_objItem Is UDEvents Then
            GenericBindingOps("Events")
        ElseIf TypeOf m_objItem Is UDTwists Then
            GenericBindingOps("Twists")
        End If

        objThoughts.objThought = m_objItem.objThought
        objThoughts.Restricted = bRestricted
    End Sub

    Private Sub GenericBindingOps(ByVal szTitle As String)
        tabMain.Header = szTitle
        tbTitle.Text = szTitle & " - " & m_objItem.objDocument.txtName
        imgTitle.Source = m_objItem.imgTreeViewImage

        AddElementGroup(m_objItem, szTitle)

        ' For example, "Places" yields the resource "places.rtf" and the web path
        ' "app/help/places.php".
        Dim szHelpBaseName As String = LCase(szTitle)
        objHelp.RTFResource = szHelpBaseName & ".rtf"
        objHelp.Webpath = "app/help/" & szHelpBaseName & ".php"
    End Sub

    Private Sub AddElementGroup(ByVal objList As UDObjectCollection, ByVal szTitle As String)
        Dim objElement As UDElement
        Dim objWrapper As ctlListViewItem

        ' Clearing first keeps repeated binds from stacking duplicate items.
        wpChildren.Children.Clear()

        If objList.objChildren.Count > 0 Then

            For Each objElement In objList.objChildren
                objWrapper = New ctlListViewItem(objElement, ctlListViewItem.eStyle.Normal, "")
                wpChildren.Children.Add(objWrapper)
            Next
        End If

        ' The Add New item is always appended last, even when the collection has no children.
        Dim addNewButton = New ctlListViewItem("Add New", objList)
        AddHandler addNewButton.AddItemSelected, AddressOf AddNewCallback
        wpChildren.Children.Add(addNewButton)
    End Sub

    Private Sub AddNewCallback(ByVal m_objParentGroup As UDObject)
        Dim objAdded = m_objParentGroup.AddChild()
        m_objItem.NotifyPropertyChanged("objChildren")
    End Sub

    ''' <summary>
    ''' Push any edited data into the data object.
    ''' </summary>
    ''' <remarks>Called when a user switches between tabs and data gets lost from fields
    ''' that were bound using explicit update model
    ''' </remarks>
    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        objThoughts.SyncToThoughtObject()
    End Sub

    Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
        m_objItem.SetChanged()
    End Sub
#End Region
    Public Event AddToHistory(ByVal objItem As UDObject, ByVal TabIndex As Short)

    Private Sub tbMain_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        ' SelectionChanged is a routed event, so the Source check ignores selection changes
        ' bubbling up from nested selectors inside the tabs.
        If m_objItem Is Nothing Or e.Source IsNot tbMain Then
            Exit Sub
        End If

        ' Selecting the help tab navigates the help pane and is never recorded in history.
        If tbMain.SelectedItem Is tabHelp Then
            objHelp.Navigate(Application.Current.MainWindow, False, "", "")
            Return
        End If

        RaiseEvent AddToHistory(m_objItem, CShort(tbMain.SelectedIndex))
    End Sub

    Public Sub SetTabIndex(ByVal TabIndex As Short)
        tbMain.SelectedIndex = TabIndex
    End Sub

    Public Sub ShowThoughtTab()
        SetTabIndex(1)
    End Sub

    Private Sub tabMain_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles tabMain.MouseWheel
        Const dblSnap As Double = 0.05

        ' Any positive delta moves by one fixed step, whatever its size, and the value is clamped.
        ' For example, at 1.98 with a maximum of 2, adding 0.05 would exceed it, so the value
        ' becomes exactly 2.
        If e.Delta > 0 Then
            If sldZoom.Value + dblSnap < sldZoom.Maximum Then
                sldZoom.Value = sldZoom.Value + dblSnap
            Else
                sldZoom.Value = sldZoom.Maximum
            End If
        Else
            If sldZoom.Value - dblSnap > sldZoom.Minimum Then
                sldZoom.Value = sldZoom.Value - dblSnap
            Else
                sldZoom.Value = sldZoom.Minimum
            End If

        End If

        ' Marking the event handled stops the wheel from also scrolling an enclosing element.
        e.Handled = True
    End Sub

End Class
