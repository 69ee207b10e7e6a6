' Groups a story's five element collections (characters, places, things, events and twists) under
' one tree node, each collection with its own thought. The tree sees only the collections that are
' non-empty, so every successful add raises a change notification to make the tree rebuild its
' child list. New elements come from each collection's AddChild, which for characters runs
' dlgNewElement and keeps the result only if the user finished the dialog. Saving writes an
' Elements node holding its thought and then one plural node per non-empty collection, each with
' its own thought and an Items list. Loading finds those same nodes by name, so the order in which
' they were written does not matter.
Imports System.Windows.Controls
Imports System.Xml

Public Class UDElements
    Inherits UDObject

    ''' <summary>
    ''' These field initializers run in both constructors and give every collection this node as its
    ''' parent.
    ''' </summary>
    Public objCharacters As UDCharacters = New UDCharacters(Me)
    Public objPlaces As UDPlaces = New UDPlaces(Me)
    Public objThings As UDThings = New UDThings(Me)
    Public objEvents As UDEvents = New UDEvents(Me)
    Public objTwists As UDTwists = New UDTwists(Me)

    Private m_objThought As New UDThought("Elements", Me)

    Public Sub New()
        'Required for xml deserialization
        MyBase.New()
        txtTreeIcon = "/Classes/UDElements/elements48.png"
        txtTreeIconSelected = "/Classes/UDElements/elements48.png"
    End Sub

    Public Sub New(objParent As DataModel.UDContainer)
        MyBase.New()
        m_objParent = objParent
        txtName = "Elements"
        txtTreeIcon = "/Classes/UDElements/elements48.png"
        txtTreeIconSelected = "/Classes/UDElements/elements48.png"
    End Sub

    ''' <summary>
    ''' The list is rebuilt on every read, in the fixed order Characters, Places, Things, Events,
    ''' Twists, and empty collections are left out. For example, a story with only one place yields
    ''' a list holding just objPlaces, which is why adders raise a notification for "objChildren".
    ''' </summary>
    Public ReadOnly Property objChildren As System.Collections.ObjectModel.ObservableCollection(Of UDObjectCollection)
        Get
            Dim objElementsList As New System.Collections.ObjectModel.ObservableCollection(Of UDObjectCollection)
            If objCharacters.objChildren.Count > 0 Then
                objElementsList.Add(objCharacters)
            End If
            If objPlaces.objChildren.Count > 0 Then
                objElementsList.Add(objPlaces)
            End If
            If objThings.objChildren.Count > 0 Then
                objElementsList.Add(objThings)
            End If
            If objEvents.objChildren.Count > 0 Then
                objElementsList.Add(objEvents)
            End If
            If objTwists.objChildren.Count > 0 Then
                objElementsList.Add(objTwists)
            End If
            Return objElementsList
        End Get
    End Property

    ''' <summary>
    ''' The children are flattened in the same fixed order; each child is converted to UDElement by
    ''' the For Each loop.
    ''' </summary>
    Public Function GetAllElements() As List(Of UDElement)
        Dim objList As New List(Of UDElement)
        For Each objChild As UDElement In objCharacters.objChildren
            objList.Add(objChild)
        Next
        For Each objChild As UDElement In objPlaces.objChildren
            objList.Add(objChild)
        Next
        For Each objChild As UDElement In objThings.objChildren
            objList.Add(objChild)
        Next
        For Each objChild As UDElement In objEvents.objChildren
            objList.Add(objChild)
        Next
        For Each objChild As UDElement In objTwists.objChildren
            objList.Add(objChild)
        Next
        Return objList
    End Function

    Public Overrides Property objThought As UDThought
        Get
            Return m_objThought
        End Get
        Set(value As UDThought)
            m_objThought = value
        End Set
    End Property

    Public Sub ExpandAll()
        ' Expanding sets this node's flag and then asks each collection to expand its own items.
        IsExpanded = True

        objCharacters.ExpandAll()
        objPlaces.ExpandAll()
        objThings.ExpandAll()
        objEvents.ExpandAll()
        objTwists.ExpandAll()
    End Sub

    Public Sub CollapseAll()
        ' Only this node's flag changes, so the collections keep their expanded state for the next
        ' time this node is opened.
        IsExpanded = False
        'Intermediate levels of hierarchy remain expanded
    End Sub

    Public Overrides Function GetContextMenu() As ContextMenu
        Dim objMenu As New ContextMenu
        objMenu.Items.Add(NewContextMenuItem("Add New Character", AddressOf AddNewCharacter, True))
        objMenu.Items.Add(NewContextMenuItem("Add New Place", AddressOf AddNewPlace, True))
        objMenu.Items.Add(NewContextMenuItem("Add New Thing", AddressOf AddNewThing, True))
        objMenu.Items.Add(NewContextMenuItem("Add New Event", AddressOf AddNewEvent, True))
        objMenu.Items.Add(NewContextMenuItem("Add New Twist", AddressOf AddNewTwist, True))

        Return objMenu
    End Function

    Public Function AddNewCharacter() As UDObject
        ' The collection's AddChild runs the new-element dialog and returns Nothing if it was
        ' cancelled.
        Dim objNewCharacter As UDObject = objCharacters.AddChild
        If objNewCharacter Is Nothing Then Return Nothing
        ' The notification is raised on this node as well, because a collection that was empty
        ' until now must join the objChildren list.
        NotifyPropertyChanged("objChildren")
        Return objNewCharacter
    End Function

    Public Function AddNewPlace() As UDObject
        Dim objNewPlace As UDObject = objPlaces.AddChild
        If objNewPlace Is Nothing Then Return Nothing
        NotifyPropertyChanged("objChildren")
        Return objNewPlace
    End Function

    Public Function AddNewThing() As UDObject
        Dim objNewThing As UDObject = objThings.AddChild
        If objNewThing Is Nothing Then Return Nothing
        NotifyPropertyChanged("objChildren")
        Return objNewThing
    End Function

    Public Function AddNewEvent() As UDObject
        Dim objNewEvent As UDObject = objEvents.AddChild
        If objNewEvent Is Nothing Then Return Nothing
        NotifyPropertyChanged("objChildren")
        Return objNewEvent
    End Function

    Public Function AddNewTwist() As UDObject
        Dim objNewTwist As UDObject = objTwists.AddChild
        If objNewTwist Is Nothing Then Return Nothing
        NotifyPropertyChanged("objChildren")
        Return objNewTwist
    End Function

    ''' <summary>
    ''' The write order here differs from the read order, which is harmless because reading looks
    ''' each collection up by node name.
    ''' </summary>
    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)
        objTX.WriteStartElement("Elements")
        m_objThought.XMLWriteObject(objTX)
        WriteCollection(objTX, "Character", objCharacters)
        WriteCollection(objTX, "Place", objPlaces)
        WriteCollection(objTX, "Event", objEvents)
        WriteCollection(objTX, "Thing", objThings)
        WriteCollection(objTX, "Twist", objTwists)
        objTX.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Appending "s" forms the plural node name, so "Character" becomes "Characters", the same name
    ''' UDCharacters.ReadAllFromXML looks for. An empty collection writes nothing at all, including
    ''' its thought.
    ''' </summary>
    Private Sub WriteCollection(ByVal objTX As clsToXML, ByVal szElementType As String, ByVal objCollection As UDObjectCollection)
        If objCollection.objChildren.Count > 0 Then
            objTX.WriteStartElement(szElementType & "s")
            objCollection.objThought.XMLWriteObject(objTX)
            ' Each child is wrapped in a singular-named node inside Items, and the child then
            ' writes its own content.
            objTX.WriteStartElement("Items")
            Dim objE As UDObject
            For Each objE In objCollection.objChildren
                objTX.WriteStartElement(szElementType)
                objE.XMLWriteObject(objTX)
                objTX.WriteEndElement()
            Next
            objTX.WriteEndElement()
            objTX.WriteEndElement()
        End If
    End Sub

    ''' <summary>
    ''' Any exception makes this return False, but collections already read before the failure keep
    ''' the entries they loaded.
    ''' </summary>
    Friend Function ReadAllFromXML(ByRef objFX As clsFromXML) As Boolean
        Try
            Dim objElementsNode As XmlNode = objFX.objElementsNode

            'Read thought for elements object
            Dim objThoughtNode As XmlNode = objElementsNode.SelectSingleNode("Thought")
            ' When the Thought node is absent, the thought keeps the value it was created with.
            If Not objThoughtNode Is Nothing Then
                m_objThought.ReadFromXML(objThoughtNode)
            End If

            ' Each collection finds its own plural node under Elements, and a missing node is
            ' treated as an empty collection.
            objCharacters.ReadAllFromXML(objElementsNode)
            objPlaces.ReadAllFromXML(objElementsNode)
            objThings.ReadAllFromXML(objElementsNode)
            objEvents.ReadAllFromXML(objElementsNode)
            objTwists.ReadAllFromXML(objElementsNode)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

Public Class UDCharacters
    Inherits UDObjectCollection

    ''' <summary>
    ''' Because this thought is written only while the collection has children, it survives a save
    ''' only alongside at least one character.
    ''' </summary>
    Private m_objThought As New UDThought("Characters", Me)

    Public Sub New()
        'Required for serialization
        MyBase.New()
        txtTreeIcon = "/Classes/UDElements/UDCharacters/characters48.png"
        txtTreeIconSelected = "/Classes/UDElements/UDCharacters/characters48.png"
        ' Both constructors set ChildType, so an instance built for deserialization carries it
        ' too.
        ChildType = eChildType.Character
    End Sub

    Public Sub New(objParent As DataModel.UDElements)
        MyBase.New()
        m_objParent = objParent
        txtName = "Characters"
        txtTreeIcon = "/Classes/UDElements/UDCharacters/characters48.png"
        txtTreeIconSelected = "/Classes/UDElements/UDCharacters/characters48.png"
        ChildType = eChildType.Character
    End Sub

    Public Overrides Function GetContextMenu() As ContextMenu
        ' When bRestricted is set, no context menu is offered.
        If bRestricted Then Return Nothing
        Dim objMenu As New ContextMenu
        objMenu.Items.Add(NewContextMenuItem("Add New Character", AddressOf AddChild, True))
        Return objMenu
    End Function

    Public Overrides Function AddChild() As DataModel.UDObject
        Return AddChild(True)
    End Function

    Public Overrides Function AddChild(bSelect As Boolean) As UDObject
        ' The new character is given this collection as its parent before the dialog runs; Finish
        ' replaces its name, since an empty name is rejected.
        Dim objDialog As New dlgNewElement(New UDCharacter("New Character", Me))
        objDialog.ShowDialog()
        Dim objItem As UDElement = objDialog.objItem
        ' A cancelled dialog leaves objItem as Nothing, so the collection is left unchanged.
        If objItem Is Nothing Then Return Nothing
        objChildren.Add(objItem)
        ' With bSelect False the child is added without a change notification and without being
        ' selected.
        If bSelect Then
            NotifyPropertyChanged("objChildren")
            objItem.IsSelected = True
        End If
        Return objItem
    End Function

    Public Overrides Property objThought As UDThought
        Get
            Return m_objThought
        End Get
        Set(value As UDThought)
            m_objThought = value
        End Set
    End Property


    Friend Function ReadAllFromXML(ByVal objElementsNode As XmlNode) As Boolean
        Dim objCharsNode As XmlNode = objElementsNode.SelectSingleNode("Characters")
        ' A missing Characters node or Items node still counts as success and leaves the
        ' collection as it was.
        If objCharsNode Is Nothing Then Return True
        Dim objThoughtNode As XmlNode = objCharsNode.SelectSingleNode("Thought")
        If Not objThoughtNode Is Nothing Then
            m_objThought.ReadFromXML(objThoughtNode)
        End If
        objCharsNode = objCharsNode.SelectSingleNode("Items")
        If objCharsNode Is Nothing Then Return True
        Dim objElementNode As XmlNode
        Dim objCharacter As UDCharacter
        ' Child nodes with other names are skipped, and a character whose ReadFromXML returns
        ' False is not added.
        For Each objElementNode In objCharsNode.ChildNodes
            If objElementNode.Name = "Character" Then
                ' The parent is set before reading, so the character is already attached while its
                ' own data loads.
                objCharacter = New UDCharacter("", Me)
                If objCharacter.ReadFromXML(objElementNode) Then
                    objChildren.Add(objCharacter)
                End If
            End If
        Next
        Return True
    End Function

End Class
