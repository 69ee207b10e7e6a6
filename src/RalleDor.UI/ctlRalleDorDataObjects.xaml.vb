' Hosts one editor control per kind of UDObject and shows only the one that fits the assigned
' item. Setting objItem hides the current editor, picks a new one by the item's run-time type,
' hands it the item and makes it visible. Reading objItem asks that editor for its item. History
' and backup events from the editors are re-raised as this control's own events. Selecting a
' thought sets a one-shot flag and selects the thought or its owner, and the flag makes the next
' editor that is shown open on its thought tab.
Imports RalleDor.DataModel
Imports RalleDor.UI.ctlUDContainer
Imports RalleDor.UI.ctlUDThought
Imports RalleDor.UI.ctlUDElements
Imports RalleDor.UI.ctlUDElement
Imports System.Windows.Controls

Public Class ctlRalleDorDataObjects

    ''' <summary>
    ''' Typed as Object, so calls such as objItem, ShowThoughtTab and SetTabIndex are bound at run
    ''' time. It is Nothing when no item is set or when the item's type has no editor.
    ''' </summary>
    Private m_objSelectedControl As Object
    ''' <summary>
    ''' Set by objThoughtsRedirect. The next SetToObject that finds an editor clears it and opens
    ''' that editor's thought tab.
    ''' </summary>
    Private m_bThoughtTabOverride As Boolean

    Public Property objItem As UDObject
        Get

            Return UnderlyingItem()

        End Get
        Set(ByVal value As UDObject)

            ' The old editor is hidden first, so it does not stay visible next to the new one or
            ' stay shown when the new value is Nothing or unsupported.
            ReleaseObject()
            SetToObject(value)

        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing when no editor is selected, so after assigning an unsupported type the
    ''' getter gives Nothing, not the value that was assigned.
    ''' </summary>
    Private Function UnderlyingItem() As UDObject

        If m_objSelectedControl IsNot Nothing Then

            Return m_objSelectedControl.objItem

        End If

        Return Nothing

    End Function

    Private Sub ReleaseObject()

        If m_objSelectedControl IsNot Nothing Then

            m_objSelectedControl.Visibility = Visibility.Hidden

        End If

    End Sub

    Private Sub SetToObject(ByVal obj As Object)

        If obj Is Nothing Then

            m_objSelectedControl = Nothing
            Exit Sub

        End If

        m_objSelectedControl = GetControlFromObject(obj)

        ' With an unsupported type nothing is shown and the override flag stays set for a later
        ' item.
        If m_objSelectedControl Is Nothing Then

            Exit Sub

        End If

        m_objSelectedControl.objItem = obj

        m_objSelectedControl.Visibility = Visibility.Visible

        If m_bThoughtTabOverride Then
            m_bThoughtTabOverride = False
            m_objSelectedControl.ShowThoughtTab()
        End If

    End Sub

    ''' <summary>
    ''' TypeOf also matches derived types, so if these types inherit from one another, the first
    ''' branch that fits wins.
    ''' </summary>
    Private Function GetControlFromObject(ByVal obj As Object) As Object

        If TypeOf obj Is UDContainer Then

            Return objUDContainer

        ElseIf TypeOf obj Is UDWriting Then

            Return objUDWriting

        ElseIf TypeOf obj Is UDSection Then

            Return objUDSection

        ElseIf TypeOf obj Is UDThoughts Then

            Return objUDThoughts

        ElseIf TypeOf obj Is UDThought Then

            Return objUDThought

        ElseIf TypeOf obj Is UDElements Then

            Return objUDElements

        ElseIf TypeOf obj Is UDElement Then

            Return objUDElement

        ElseIf TypeOf obj Is UDProductivity Then

            Return objUDProductivity

        ElseIf TypeOf obj Is UDObjectCollection Then

            Return objObjectCollectionPanel

        Else

            Return Nothing

        End If

    End Function

    Public Event AddToHistory(ByVal objItem As UDObject)
    ''' <summary>
    ''' Needs a selected editor, because m_objSelectedControl is used without a Nothing check.
    ''' </summary>
    Public Sub SetTabIndex(ByVal TabIndex As Short)

        m_objSelectedControl.SetTabIndex(TabIndex)

    End Sub

    Private Sub objUDContainer_AddToHistory(ByVal objUnderlyingItem As UDObject) Handles objUDContainer.AddToHistory
        RaiseEvent AddToHistory(objUnderlyingItem)
    End Sub

    Private Sub objUDWriting_AddToHistory(ByVal objItem As UDObject) Handles objUDWriting.AddToHistory
        RaiseEvent AddToHistory(objItem)
    End Sub

    Private Sub objUDSection_AddToHistory(ByVal objItem As UDObject) Handles objUDSection.AddToHistory
        RaiseEvent AddToHistory(objItem)
    End Sub

    Private Sub objUDElements_AddToHistory(ByVal objItem As UDObject) Handles objUDElements.AddToHistory
        RaiseEvent AddToHistory(objItem)
    End Sub

    Private Sub objUDElement_AddToHistory(ByVal objItem As UDObject) Handles objUDElement.AddToHistory
        RaiseEvent AddToHistory(objItem)
    End Sub

    Private Sub objUDProductivity_AddToHistory(ByVal objItem As UDObject) Handles objUDProductivity.AddToHistory
        RaiseEvent AddToHistory(objItem)
    End Sub

    ''' <summary>
    ''' These editors also pass their tab index, which history does not keep.
    ''' </summary>
    Private Sub objTabbedEditor_AddToHistory(ByVal objItem As UDObject, ByVal TabIndex As Short) Handles objObjectCollectionPanel.AddToHistory, objUDThoughts.AddToHistory, objUDThought.AddToHistory
        RaiseEvent AddToHistory(objItem)
    End Sub

    Private Sub objUDContainer_ItemSelected(ByVal objItem As UDObject) Handles objUDContainer.ItemSelected

        ' Only thoughts react here. A thought directly under a container stays in the container
        ' editor and switches to its thought tab, and any other thought goes through
        ' objThoughtsRedirect.
        If TypeOf objItem Is UDThought Then

            If TypeOf objItem.objParent Is UDContainer Then

                objUDContainer.ShowThoughtTab()

            Else

                objThoughtsRedirect(objItem)

            End If

        End If

    End Sub

    Private Sub objUDThoughts_ThoughtSelected(ByVal objThought As UDThought) Handles objUDThoughts.ThoughtSelected

        objThoughtsRedirect(objThought)

    End Sub

    Private Sub objUDThought_ThoughtSelected(ByVal objThought As UDThought) Handles objUDThought.ThoughtSelected

        objThoughtsRedirect(objThought)

    End Sub

    ''' <summary>
    ''' The flag is set before selection changes, so an item change that follows sees it. A thought
    ''' inside a UDThoughts list is selected itself, and a thought under any other parent, such as a
    ''' UDElement, has its parent selected instead.
    ''' </summary>
    Private Sub objThoughtsRedirect(ByVal objThought As UDThought)

        m_bThoughtTabOverride = True

        Dim objReal As UDObject = objThought.objParent

        If TypeOf objReal Is UDThoughts Then

            objThought.IsSelected = True

        Else

            objReal.IsSelected = True

        End If

    End Sub

    Public Event BackupRestored(ByVal objUDC As UDContainer)
    ''' <summary>
    ''' Passed straight through from the productivity editor to this control's listeners.
    ''' </summary>
    Private Sub objUDProductivity_BackupRestored(ByVal objUDC As UDContainer) Handles objUDProductivity.BackupRestored
        RaiseEvent BackupRestored(objUDC)
    End Sub

    Public Sub ShowBackup()

        objUDProductivity.ShowBackupTab()

    End Sub

    ''' <summary>
    ''' Sets the same value on every editor. For some editors it goes to their objThoughts member,
    ''' not to the editor itself.
    ''' </summary>
    Public WriteOnly Property Restricted As Boolean
        Set(ByVal value As Boolean)

            objUDContainer.objThoughts.Restricted = value
            objUDWriting.Restricted = value
            objUDSection.Restricted = value
            objUDThought.objThoughts.Restricted = value
            objUDElements.objThoughts.Restricted = value
            objUDElement.Restricted = value
            objUDProductivity.objThoughts.Restricted = value

        End Set
    End Property

    Public Sub ActivateThoughtTabOnSelected(ByVal bActive As Boolean)

        ' Any exception from the late-bound call is swallowed, so an editor without
        ' ActivateThoughtTab fails silently.
        Try
            If m_objSelectedControl IsNot Nothing Then
                m_objSelectedControl.ActivateThoughtTab(bActive)
            End If
        Catch ex As Exception
        End Try

    End Sub
    
End Class
