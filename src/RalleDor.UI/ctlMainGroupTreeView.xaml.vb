' Shows the open document containers as a WPF tree, tracks which object is selected in it, and
' lets the user reorder documents, sections, thoughts and story elements by drag and drop. The
' public objUDocs collection is bound as the tree's ItemsSource on first load; selecting an item
' flushes the previous object's data with CollectAllData, raises SelectedObjectChanged and records
' the new object and its document. A press on an item's header starts a drag only when that item
' is already the selected one, because every drag carries m_objSelected and uses
' m_objSelectedVisual as its source. The drop handlers then move m_objSelected through the data
' model with MoveObjectBefore or MoveObjectToEnd. The shared m_DragDropInProgress flag keeps a
' second drag from starting and stops drop handlers acting outside a drag this control began.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalleDor.Core
Imports RalleDor.DataModel
Imports RalleDor.CoreGen
Imports Ionic.Zip
Imports System.ComponentModel
Imports RalleDor.Dictionary
Imports RalleDor.DocumentsCore
Partial Public Class ctlMainGroupTreeView
    Inherits UserControl

    ''' <summary>
    ''' Document that owns the most recently selected object; set on every non-empty selection
    ''' change.
    ''' </summary>
    Private WithEvents m_objUDoc As UDContainer
    ''' <summary>
    ''' Currently selected tree object; it is the payload of every drag, the subject of every drop
    ''' and the source of the context menu.
    ''' </summary>
    Private WithEvents m_objSelected As UDObject
    ''' <summary>
    ''' Makes the Loaded work run once, since WPF can raise Loaded again when the control re-enters
    ''' the visual tree; it also stops the zoom slider's initial value being written back to
    ''' settings.
    ''' </summary>
    Private m_bLoaded As Boolean = False

    ''' <summary>
    ''' Bound directly as the tree's ItemsSource, so adding, removing or moving entries here changes
    ''' the tree; the newest document sits at index 0.
    ''' </summary>
    Public objUDocs As New ObservableCollection(Of UDContainer)

    Private Sub ctlDocumentTreeView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If m_bLoaded Then Exit Sub
        ' WPF refuses to set ItemsSource while Items still holds entries, so the collection is
        ' cleared first.
        tvDocument.Items.Clear()
        tvDocument.ItemsSource = objUDocs

        ' Both navigation buttons start with the disabled look; the host enables them later
        ' through SetBackEnabled and SetNextEnabled.
        SetBackEnabled(False)
        SetNextEnabled(False)
        ' Runs while m_bLoaded is still False, so sldZoom_ValueChanged ignores this value and does
        ' not save it again.
        sldZoom.Value = My.Settings.dExplorerZoom
        m_bLoaded = True
    End Sub

    Public Sub AddUDoc(objUDoc As UDContainer)

        ' A container that is already open is neither moved to the top nor reselected.
        If objUDocs.Contains(objUDoc) Then Exit Sub
        objUDocs.Insert(0, objUDoc)
        objUDoc.IsSelected = True
        Exit Sub

    End Sub


    ''' <summary>
    ''' Linear scan for the first container whose FilePath equals the given string; returns Nothing
    ''' when no open document matches, including when the collection is empty.
    ''' </summary>
    Public Function GetUDocFromFilePath(szFilepath As String) As UDContainer
        For Each objUDoc In objUDocs
            If objUDoc.FilePath = szFilepath Then
                Return objUDoc
            End If
        Next

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns False for Nothing or for a container that is not open; otherwise it only drops the
    ''' container from the bound collection and does nothing else with it.
    ''' </summary>
    Public Function CloseUDoc(objUDoc As UDContainer) As Boolean
        If objUDoc Is Nothing Then Return False
        If objUDocs.Contains(objUDoc) = False Then Return False
        objUDocs.Remove(objUDoc)

        Return True

    End Function

    Public Sub RefreshTree()
        For Each objDoc In objUDocs
            objDoc.RefreshTree()
        Next
    End Sub

    Public Event SelectedObjectChanged(ByVal objOld As UDObject, objNew As UDObject)

    ''' <summary>
    ''' When the new value is not a UDObject, the tree's SelectedItem is used instead. Any exception
    ''' thrown while handling the change is swallowed here.
    ''' </summary>
    Private Sub tvDocument_SelectedItemChanged(sender As Object, e As System.Windows.RoutedPropertyChangedEventArgs(Of Object)) Handles tvDocument.SelectedItemChanged
        Try
            Dim objNew As UDObject = TryCast(e.NewValue, UDObject)

            If objNew Is Nothing Then
                objNew = tvDocument.SelectedItem
            End If

            SelectedItemChanged(CType(e.OldValue, UDObject), objNew)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Order matters: the outgoing object's edits are collected first (or the tracked selection's
    ''' when no old value is given), then the new object is published. A Nothing selection clears
    ''' the tracked object and returns without raising SelectedObjectChanged. The busy indicator is
    ''' turned off on every exit path, including the Catch.
    ''' </summary>
    Sub SelectedItemChanged(objOld As UDObject, objNew As UDObject)
        Try
            BusyIndicator.SetBusy(True)
            If objOld IsNot Nothing Then
                objOld.CollectAllData()
            Else
                If m_objSelected IsNot Nothing Then
                    m_objSelected.CollectAllData()
                End If
            End If

            If objNew Is Nothing Then
                m_objSelected = objNew
                BusyIndicator.SetBusy(False)

                Exit Sub
            End If

            ' The context menu is rebuilt for each newly selected object, so the menu always
            ' matches the object type.
            tvDocument.ContextMenu = objNew.GetContextMenu

            ' Listeners receive both the old and the new object before the tracked fields are
            ' updated.
            RaiseEvent SelectedObjectChanged(objOld, objNew)
            m_objSelected = objNew
            m_objUDoc = objNew.objDocument
            ' Any selection inside a document marks that document as changed, even when nothing
            ' was edited.
            m_objUDoc.HasChanged = True

            BusyIndicator.SetBusy(False)

        Catch ex As Exception
            BusyIndicator.SetBusy(False)
        End Try

    End Sub

    ''' <summary>
    ''' Tree item container recorded when an item reports selection; every Start*Drag method passes
    ''' it to DoDragDrop as the drag source.
    ''' </summary>
    Private m_objSelectedVisual As TreeViewItem
    Private Sub tvDocument_TreeViewItemSelected(sender As Object, e As RoutedEventArgs)
        m_objSelectedVisual = e.OriginalSource
    End Sub

    ''' <summary>
    ''' The search always starts at tvDocument, whatever TreeView is passed.
    ''' </summary>
    Public Function SetSelectedItem(treeView As System.Windows.Controls.TreeView, item As Object) As Boolean
        Return SetSelected(tvDocument, item)
    End Function


    ''' <summary>
    ''' Depth-first search through realized containers. ContainerFromItem returns Nothing for items
    ''' whose containers have not been generated, such as children of a collapsed branch, so those
    ''' branches are never found and the result is False.
    ''' </summary>
    Private Function SetSelected(parent As System.Windows.Controls.ItemsControl, child As Object) As Boolean


        If parent Is Nothing OrElse child Is Nothing Then
            Return False
        End If

        Dim childNode As TreeViewItem = TryCast(parent.ItemContainerGenerator.ContainerFromItem(child), TreeViewItem)

        If childNode IsNot Nothing Then
            childNode.Focus()
            ' Giving a TreeViewItem focus makes WPF select it; the return value reports whether
            ' that selection happened.
            Return childNode.IsSelected
        End If

        If parent.Items.Count > 0 Then
            For Each childItem As Object In TryCast(parent.Items, IEnumerable)
                ' For a nested target, each top-level container is searched in turn; an unrealized
                ' child yields Nothing here, and the recursive call returns False at its opening
                ' check.
                Dim parentItem As System.Windows.Controls.ItemsControl = TryCast(parent.ItemContainerGenerator.ContainerFromItem(childItem), System.Windows.Controls.ItemsControl)
                If SetSelected(parentItem, child) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function


    ''' <summary>
    ''' Expansion is delegated to each document container rather than done on the tree's visual
    ''' items.
    ''' </summary>
    Private Sub tbExpandAll_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles tbExpandAll.MouseLeftButtonDown
        For Each objDoc In objUDocs
            objDoc.ExpandAll()
        Next

    End Sub

    Private Sub tbCollapseAll_MouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles tbCollapseAll.MouseLeftButtonDown
        For Each objDoc In objUDocs
            objDoc.CollapseAll()
        Next

    End Sub

    ''' <summary>
    ''' Only top-level items resolve here; nested objects return Nothing because the tree's own
    ''' generator holds only the first level of containers.
    ''' </summary>
    Private Function GetTreeViewItemFromObject(obj As Object) As System.Windows.Controls.TreeViewItem

        Dim objTVI As System.Windows.Controls.TreeViewItem
        objTVI = tvDocument.ItemContainerGenerator.ContainerFromItem(obj)

        Return objTVI

    End Function

    ''' <summary>
    ''' One event serves both buttons: bBackward is True for Back and False for Next.
    ''' </summary>
    Public Event NavigateNext(bBackward As Boolean)
    Private Sub btNext_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btNext.Click
        RaiseEvent NavigateNext(False)
    End Sub

    Private Sub btBack_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btBack.Click
        RaiseEvent NavigateNext(True)
    End Sub


    ''' <summary>
    ''' Only the look, tooltip and cursor change; the button still raises NavigateNext when clicked,
    ''' so the host has to ignore clicks while it shows as disabled.
    ''' </summary>
    Public Sub SetNextEnabled(bEnabled As Boolean)
        If bEnabled Then
            btNext.Opacity = 1.0
            btNext.ToolTip = "Go Next"
            btNext.Cursor = Cursors.Hand
        Else
            btNext.Opacity = 0.4
            btNext.ToolTip = Nothing
            btNext.Cursor = Cursors.Arrow
        End If
    End Sub

    Public Sub SetBackEnabled(bEnabled As Boolean)
        If bEnabled Then
            btBack.Opacity = 1.0
            btBack.ToolTip = "Go Back"
            btBack.Cursor = Cursors.Hand

        Else
            btBack.Opacity = 0.4
            btBack.ToolTip = Nothing
            btBack.Cursor = Cursors.Arrow

        End If
    End Sub

    ''' <summary>
    ''' Every wheel event moves the zoom by a fixed 0.01, however large Delta is, and clamps at the
    ''' slider's limits. Example: at 0.995 with a maximum of 1.0, 1.005 is not below the maximum, so
    ''' the value becomes exactly 1.0. Marking the event handled keeps the tree from scrolling.
    ''' </summary>
    Private Sub tvDocument_MouseWheel(sender As Object, e As System.Windows.Input.MouseWheelEventArgs) Handles Me.MouseWheel
        Dim iFactor As Double = 1 / 100

        If e.Delta > 0 Then
            If sldZoom.Value + iFactor < sldZoom.Maximum Then
                sldZoom.Value += iFactor
            Else
                sldZoom.Value = sldZoom.Maximum
            End If

        Else
            If sldZoom.Value - iFactor > sldZoom.Minimum Then
                sldZoom.Value -= iFactor
            Else
                sldZoom.Value = sldZoom.Minimum
            End If
        End If

        e.Handled = True

    End Sub
    ''' <summary>
    ''' Zoom changes are saved to settings only after the first load has finished.
    ''' </summary>
    Private Sub sldZoom_ValueChanged(Value As Double) Handles sldZoom.ValueChanged
        If m_bLoaded = False Then Exit Sub

        My.Settings.dExplorerZoom = Value

    End Sub

    ''' <summary>
    ''' Children(1) of the header panel is taken to be the name TextBlock. A drag starts only when
    ''' the pressed header shows the selected object's name, so the first press on an item just
    ''' selects it and a later press drags it.
    ''' </summary>
    Private Sub TreeDocument_LeftMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If m_objSelected Is Nothing Then Exit Sub

        Dim objStackPanel As StackPanel
        Dim objTextBlock As TextBlock

        objStackPanel = TryCast(sender, StackPanel)
        If objStackPanel Is Nothing Then Exit Sub

        objTextBlock = objStackPanel.Children(1)
        If objTextBlock Is Nothing Then Exit Sub
        If objTextBlock.Text <> m_objSelected.txtName Then Exit Sub

        StartDocumentDrag()

    End Sub

    ''' <summary>
    ''' DoDragDrop blocks until the drop or cancel, so the flag is True for the whole drag. If an
    ''' exception skips the reset, the flag stays True until the control's MouseLeftButtonUp clears
    ''' it.
    ''' </summary>
    Private Sub StartDocumentDrag()
        Try
            Dim objData As DataObject

            If m_DragDropInProgress Then Exit Sub

            objData = New DataObject("TreeDocument", m_objSelected)
            m_DragDropInProgress = True
            DragDrop.DoDragDrop(m_objSelectedVisual, objData, DragDropEffects.Move)
            m_DragDropInProgress = False

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Cleared by the Drop handlers, by MouseLeftButtonUp on this control and when DoDragDrop returns.
    ''' </summary>
    Private m_DragDropInProgress As Boolean = False


    ''' <summary>
    ''' The dragged document takes the target's index. Example: with [A, B, C], dropping C on A
    ''' calls Move(2, 0) and gives [C, A, B]; dropping A on C calls Move(0, 2) and gives [B, C, A].
    ''' </summary>
    Private Sub TreeDocument_Drop(sender As Object, e As DragEventArgs)
        If m_DragDropInProgress = False Then Exit Sub
        If m_objSelected Is Nothing Then Exit Sub

        Dim objUDocTarget As UDContainer = TryCast(sender.DataContext, UDContainer)
        If objUDocTarget Is Nothing Then Exit Sub

        ' Both objects must be top-level documents in this control; a dragged object from inside a
        ' document is ignored.
        If objUDocs.Contains(m_objSelected) = False Or objUDocs.Contains(objUDocTarget) = False Then Exit Sub

        objUDocs.Move(objUDocs.IndexOf(m_objSelected), objUDocs.IndexOf(objUDocTarget))
        m_DragDropInProgress = False

        e.Handled = True
    End Sub


    ''' <summary>
    ''' The drop is accepted only when a container is dragged onto a container; otherwise the event
    ''' is left unhandled with its effects unchanged.
    ''' </summary>
    Private Sub TreeDocument_ItemDragOver(sender As Object, e As DragEventArgs)
        If TypeOf m_objSelected Is UDContainer = False Then Exit Sub

        Dim objDocument As UDContainer
        objDocument = TryCast(sender.DataContext, UDContainer)
        If objDocument Is Nothing Then Exit Sub

        e.Effects = DragDropEffects.Move

        e.Handled = True
    End Sub

    Private Sub TreeSection_LeftMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If m_objSelected Is Nothing Then Exit Sub

        Dim objStackPanel As StackPanel
        Dim objTextBlock As TextBlock

        objStackPanel = TryCast(sender, StackPanel)
        If objStackPanel Is Nothing Then Exit Sub

        objTextBlock = objStackPanel.Children(1)
        If objTextBlock Is Nothing Then Exit Sub
        If objTextBlock.Text <> m_objSelected.txtName Then Exit Sub

        StartSectionDrag()

    End Sub


    Private Sub StartSectionDrag()
        Try
            Dim objData As DataObject

            If m_DragDropInProgress Then Exit Sub

            objData = New DataObject("TreeSection", m_objSelected)
            m_DragDropInProgress = True
            DragDrop.DoDragDrop(m_objSelectedVisual, objData, DragDropEffects.Move)
            m_DragDropInProgress = False

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' A drop onto a section moves the dragged object through the target's MoveObjectBefore; a
    ''' target of any other type does nothing. The flag is cleared either way.
    ''' </summary>
    Private Sub TreeSection_Drop(sender As Object, e As DragEventArgs)
        If m_DragDropInProgress = False Then Exit Sub

        Dim objTargetSection As UDObject = TryCast(sender.DataContext, UDObject)
        Dim objOriginalSection As UDObject = m_objSelected


        If objTargetSection IsNot Nothing Then
            If TypeOf objTargetSection Is UDSection Then
                objTargetSection.MoveObjectBefore(m_objSelected, False)
            End If
        End If
        m_DragDropInProgress = False
    End Sub

    ''' <summary>
    ''' Every path sets Effects and marks the event handled, so a section header never passes the
    ''' drag-over event on to outer elements.
    ''' </summary>
    Private Sub TreeSection_ItemDragOver(sender As Object, e As DragEventArgs)
        If TypeOf m_objSelected Is UDSection = False Then
            e.Effects = DragDropEffects.None
        Else
            Dim objTargetSection As UDObject
            objTargetSection = TryCast(sender.DataContext, UDObject)
            If objTargetSection IsNot Nothing Then
                If TypeOf objTargetSection Is UDSection Then
                    e.Effects = DragDropEffects.Move
                Else
                    e.Effects = DragDropEffects.None
                End If
            Else
                e.Effects = DragDropEffects.None
            End If
        End If
        e.Handled = True
    End Sub
    ''' <summary>
    ''' Appends the dragged object to the end of the thoughts group; the flag is left for
    ''' StartThoughtDrag to clear when DoDragDrop returns.
    ''' </summary>
    Private Sub TreeThoughts_Drop(sender As Object, e As DragEventArgs)
        If m_DragDropInProgress = False Then Exit Sub
        If m_objSelected Is Nothing Then Exit Sub

        Dim objTargetThoughts As UDThoughts = TryCast(sender.DataContext, UDThoughts)
        If objTargetThoughts Is Nothing Then Exit Sub

        objTargetThoughts.MoveObjectToEnd(m_objSelected)

    End Sub

    ''' <summary>
    ''' Only the dragged object's type is checked here; the target is not inspected.
    ''' </summary>
    Private Sub TreeThoughts_ItemDragOver(sender As Object, e As DragEventArgs)
        If TypeOf m_objSelected Is UDThought = False Then
            e.Effects = DragDropEffects.None
        Else
            e.Effects = DragDropEffects.Move
        End If
        e.Handled = True
    End Sub

    Private Sub TreeThought_LeftMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If m_objSelected Is Nothing Then Exit Sub

        Dim objStackPanel As StackPanel
        Dim objTextBlock As TextBlock

        objStackPanel = TryCast(sender, StackPanel)
        If objStackPanel Is Nothing Then Exit Sub

        objTextBlock = objStackPanel.Children(1)
        If objTextBlock Is Nothing Then Exit Sub
        If objTextBlock.Text <> m_objSelected.txtName Then Exit Sub

        StartThoughtDrag()

    End Sub

    Private Sub StartThoughtDrag()
        Try
            Dim objData As DataObject

            If m_DragDropInProgress Then Exit Sub

            objData = New DataObject("TreeThought", m_objSelected)
            m_DragDropInProgress = True
            DragDrop.DoDragDrop(m_objSelectedVisual, objData, DragDropEffects.Move)
            m_DragDropInProgress = False

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Same pattern as a section drop, but the target has to be a UDThought.
    ''' </summary>
    Private Sub TreeThought_Drop(sender As Object, e As DragEventArgs)

        If m_DragDropInProgress = False Then Exit Sub

        Dim objTargetThought As UDObject = TryCast(sender.DataContext, UDObject)
        Dim objOriginalThought As UDObject = m_objSelected


        If objTargetThought IsNot Nothing Then
            If TypeOf objTargetThought Is UDThought Then
                objTargetThought.MoveObjectBefore(m_objSelected, False)
            End If
        End If
        m_DragDropInProgress = False

    End Sub

    Private Sub TreeThought_ItemDragOver(sender As Object, e As DragEventArgs)
        If TypeOf m_objSelected Is UDThought = False Then
            e.Effects = DragDropEffects.None
        Else
            Dim objTargetThought As UDObject
            objTargetThought = TryCast(sender.DataContext, UDObject)
            If objTargetThought IsNot Nothing Then
                If TypeOf objTargetThought Is UDThought Then
                    e.Effects = DragDropEffects.Move
                Else
                    e.Effects = DragDropEffects.None
                End If
            Else
                e.Effects = DragDropEffects.None

            End If
        End If
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Accepts a dragged UDElement over an elements root; otherwise the event stays unhandled.
    ''' </summary>
    Private Sub TreeElements_ItemDragOver(sender As Object, e As DragEventArgs)
        If m_objSelected Is Nothing Then Exit Sub
        If TypeOf m_objSelected Is UDElement = False Then Exit Sub

        Dim objUDElements As UDElements = TryCast(sender.DataContext, UDElements)
        If objUDElements Is Nothing Then Exit Sub

        e.Effects = DragDropEffects.Move
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Routes the dragged object by its concrete type to the matching sub-collection and appends it
    ''' there; the first matching type wins, and an unmatched type changes nothing.
    ''' </summary>
    Private Sub TreeElements_Drop(sender As Object, e As DragEventArgs)
        If m_DragDropInProgress = False Then Exit Sub
        If m_objSelected Is Nothing Then Exit Sub

        Dim objUDElements As UDElements = TryCast(sender.DataContext, UDElements)
        If TypeOf m_objSelected Is UDCharacter Then
            objUDElements.objCharacters.MoveObjectToEnd(m_objSelected)
            Exit Sub
        End If

        If TypeOf m_objSelected Is UDPlace Then
            objUDElements.objPlaces.MoveObjectToEnd(m_objSelected)
            Exit Sub
        End If

        If TypeOf m_objSelected Is UDThing Then
            objUDElements.objThings.MoveObjectToEnd(m_objSelected)
            Exit Sub
        End If

        If TypeOf m_objSelected Is UDEvent Then
            objUDElements.objEvents.MoveObjectToEnd(m_objSelected)
            Exit Sub
        End If

        If TypeOf m_objSelected Is UDTwist Then
            objUDElements.objTwists.MoveObjectToEnd(m_objSelected)
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Unlike the other drop handlers, this one does not check m_DragDropInProgress. It only moves
    ''' an object whose kind matches the group it was dropped on, such as a character onto the
    ''' characters group; any other pairing is ignored.
    ''' </summary>
    Private Sub TreeElementGroup_Drop(sender As Object, e As DragEventArgs)
        If m_objSelected Is Nothing Then Exit Sub

        Dim objUnderlyingGroup As UDObjectCollection

        objUnderlyingGroup = TryCast(sender.DataContext, UDObjectCollection)
        If objUnderlyingGroup Is Nothing Then Exit Sub

        If TypeOf objUnderlyingGroup Is UDCharacters And TypeOf m_objSelected Is UDCharacter Then objUnderlyingGroup.MoveObjectToEnd(m_objSelected) : Exit Sub
        If TypeOf objUnderlyingGroup Is UDPlaces And TypeOf m_objSelected Is UDPlace Then objUnderlyingGroup.MoveObjectToEnd(m_objSelected) : Exit Sub
        If TypeOf objUnderlyingGroup Is UDThings And TypeOf m_objSelected Is UDThing Then objUnderlyingGroup.MoveObjectToEnd(m_objSelected) : Exit Sub
        If TypeOf objUnderlyingGroup Is UDEvents And TypeOf m_objSelected Is UDEvent Then objUnderlyingGroup.MoveObjectToEnd(m_objSelected) : Exit Sub
        If TypeOf objUnderlyingGroup Is UDTwists And TypeOf m_objSelected Is UDTwist Then objUnderlyingGroup.MoveObjectToEnd(m_objSelected) : Exit Sub

    End Sub

    ''' <summary>
    ''' Appends the selected object to the given collection; a Nothing collection is ignored.
    ''' </summary>
    Private Sub TreeElementGroupDropProcess(objUnderlying As UDObjectCollection)
        If objUnderlying Is Nothing Then Exit Sub

        objUnderlying.MoveObjectToEnd(m_objSelected)

    End Sub

    ''' <summary>
    ''' A target that is not a UDObjectCollection gives Nothing, no TypeOf test matches, and Effects
    ''' becomes None.
    ''' </summary>
    Private Sub TreeElementGroup_ItemDragOver(sender As Object, e As DragEventArgs)
        If m_objSelected Is Nothing Then Exit Sub

        Dim objGroup As UDObject = TryCast(sender.DataContext, UDObjectCollection)
        If TypeOf objGroup Is UDCharacters And TypeOf m_objSelected Is UDCharacter Then
            e.Effects = DragDropEffects.Move
        ElseIf TypeOf objGroup Is UDPlaces And TypeOf m_objSelected Is UDPlace Then
            e.Effects = DragDropEffects.Move
        ElseIf TypeOf objGroup Is UDThings And TypeOf m_objSelected Is UDThing Then
            e.Effects = DragDropEffects.Move
        ElseIf TypeOf objGroup Is UDEvents And TypeOf m_objSelected Is UDEvent Then
            e.Effects = DragDropEffects.Move
        ElseIf TypeOf objGroup Is UDTwists And TypeOf m_objSelected Is UDTwist Then
            e.Effects = DragDropEffects.Move
        Else
            e.Effects = DragDropEffects.None
        End If

        e.Handled = True
    End Sub

    Private Sub TreeElement_LeftMouseDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs)
        If m_objSelected Is Nothing Then Exit Sub

        Dim objStackPanel As StackPanel
        Dim objTextBlock As TextBlock

        objStackPanel = TryCast(sender, StackPanel)
        If objStackPanel Is Nothing Then Exit Sub

        objTextBlock = objStackPanel.Children(1)
        If objTextBlock Is Nothing Then Exit Sub
        If objTextBlock.Text <> m_objSelected.txtName Then Exit Sub

        StartElementDrag()

    End Sub


    Private Sub StartElementDrag()
        Try
            Dim objData As DataObject
            Dim ev As DragDropEffects


            If m_DragDropInProgress Then Exit Sub

            ' The "TreeElement" format matches the pattern of the other drags, which use
            ' "TreeDocument", "TreeSection" and "TreeThought".
            objData = New DataObject("TreeElement", m_objSelected)
            m_DragDropInProgress = True
            ev = DragDrop.DoDragDrop(m_objSelectedVisual, objData, DragDropEffects.Move)
            m_DragDropInProgress = False
            ev = DragDropEffects.None


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The flag is cleared before any check, so later drop events from the same gesture are ignored
    ''' even when this one moves nothing. Dropping an element on itself, or on an element with the
    ''' same name, leaves the order unchanged.
    ''' </summary>
    Private Sub TreeElement_Drop(sender As Object, e As DragEventArgs)
        Dim objElement As UDElement
        Dim objSelectedElement As UDElement

        If m_DragDropInProgress = False Then Exit Sub

        m_DragDropInProgress = False

        objElement = TryCast(sender.DataContext, UDElement)
        If objElement Is Nothing Then Exit Sub

        objSelectedElement = TryCast(m_objSelected, UDElement)
        If objSelectedElement Is Nothing Then Exit Sub

        If objSelectedElement Is objElement Then Exit Sub
        If objSelectedElement.txtName = objElement.txtName Then Exit Sub

        objElement.MoveObjectBefore(m_objSelected, False)

    End Sub

    Private Sub TreeElement_ItemDragOver(sender As Object, e As DragEventArgs)
        Dim objSender As UDObject

        objSender = TryCast(sender.DataContext, UDObject)
        ' Move is allowed only when the runtime types are exactly equal, for example a character
        ' over a character; GetType compares exact types, so a subclass instance does not match
        ' its base.
        If objSender IsNot Nothing AndAlso m_objSelected IsNot Nothing AndAlso objSender.GetType Is m_objSelected.GetType Then
            e.Effects = DragDropEffects.Move
        Else
            e.Effects = DragDropEffects.None

        End If

        e.Handled = True
    End Sub

    ''' <summary>
    ''' Safety reset so the flag never outlives the mouse press, including after a drag that ended
    ''' in an exception.
    ''' </summary>
    Private Sub ctlMainGroupTreeView_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Me.MouseLeftButtonUp

        m_DragDropInProgress = False

    End Sub

    ''' <summary>
    ''' Shared handler for items that refuse every drop; it marks the event handled so outer
    ''' elements cannot accept it.
    ''' </summary>
    Private Sub NoDrop_ItemDragOver(sender As Object, e As DragEventArgs)
        e.Effects = DragDropEffects.None
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Preview runs before the menu opens. Right-clicking does not change the TreeView selection,
    ''' so the menu is built for the selected object, not necessarily the item under the pointer.
    ''' </summary>
    Private Sub tvDocument_PreviewMouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles tvDocument.PreviewMouseRightButtonDown
        If m_objSelected Is Nothing Then Exit Sub
        tvDocument.ContextMenu = m_objSelected.GetContextMenu()

        Exit Sub

    End Sub
End Class
