''' <summary>
''' Holds the document's events under one tree node. AddChild fills it through a new-element dialog
''' seeded with a "New Event", and ReadAllFromXML rebuilds events from saved XML. Both append to
''' objChildren. The collection's own UDThought is loaded from a Thought node when one exists.
''' </summary>
Public Class UDEvents
    Inherits UDObjectCollection

    ''' <summary>
    ''' The collection-level thought is parented to this collection. ReadAllFromXML loads into
    ''' whatever instance this field holds when it runs.
    ''' </summary>
    Private m_objThought As New UDThought("Events", Me)

    Public Sub New()
        Me.txtTreeIcon = "/Classes/UDElements/UDEvents/events48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDEvents/events48.png"
    End Sub

    Public Sub New(ByVal objParent As UDElements)
        Me.m_objParent = objParent
        Me.txtName = "Events"

        Me.txtTreeIcon = "/Classes/UDElements/UDEvents/events48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDEvents/events48.png"
    End Sub

    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        ' In restricted mode no context menu is offered, so events cannot be added from the tree.
        If modMain.bRestricted Then Return Nothing
        Dim objContextMenu As New System.Windows.Controls.ContextMenu

        objContextMenu.Items.Add(modMain.NewContextMenuItem("Add New Event", AddressOf AddChild, True))

        Return objContextMenu
    End Function

    Public Overrides Function AddChild() As UDObject
        Return AddChild(True)
    End Function

    Public Overrides Function AddChild(ByVal bSelect As Boolean) As UDObject
        Dim objNewItem As UDElement
        Dim dlgNew As New dlgNewElement(New UDEvent("New Event", Me))
        dlgNew.ShowDialog()
        objNewItem = dlgNew.objItem
        ' Nothing from the dialog means no event was produced, and the collection is left
        ' unchanged.
        If objNewItem Is Nothing Then Return Nothing

        Me.objChildren.Add(objNewItem)
        ' With bSelect False the event is still added, but no change notice fires and selection is
        ' untouched.
        If bSelect Then
            Me.NotifyPropertyChanged("objChildren")
            objNewItem.IsSelected = True
        End If
        Return objNewItem
    End Function

    Public Overrides Property objThought() As UDThought
        Get
            Return Me.m_objThought
        End Get
        Set(ByVal value As UDThought)
            Me.m_objThought = value
        End Set
    End Property

    Friend Function ReadAllFromXML(ByVal objElementsNode As Xml.XmlNode) As Boolean

        Dim objWorkingNode As Xml.XmlNode
        Dim objThoughtNode As Xml.XmlNode

        objWorkingNode = objElementsNode.SelectSingleNode("Events")
        ' A missing Events or Items node counts as success with nothing loaded; every exit of this
        ' method returns True.
        If objWorkingNode Is Nothing Then Return True

        objThoughtNode = objWorkingNode.SelectSingleNode("Thought")
        If objThoughtNode IsNot Nothing Then
            Me.m_objThought.ReadFromXML(objThoughtNode)
        End If


        objWorkingNode = objWorkingNode.SelectSingleNode("Items")

        If objWorkingNode Is Nothing Then Return True

        Dim objEventNode As Xml.XmlNode
        Dim objNewEvent As UDEvent
        For Each objEventNode In objWorkingNode.ChildNodes
            ' Only children named Event are read. Other nodes are skipped, and an event whose own
            ' ReadFromXML returns False is dropped rather than added.
            If objEventNode.Name = "Event" Then
                objNewEvent = New UDEvent("", Me)
                If objNewEvent.ReadFromXML(objEventNode) Then Me.objChildren.Add(objNewEvent)
            End If

        Next

        Return True
    End Function

End Class
