''' <summary>
''' Holds the document's things under one tree node. AddChild fills it through a new-element dialog
''' seeded with a "New Thing", and ReadAllFromXML rebuilds things from saved XML. Both append to
''' objChildren. The collection's own UDThought is loaded from a Thought node when one exists.
''' </summary>
Public Class UDThings
    Inherits UDObjectCollection

    Private m_objThought As New UDThought("Things", Me)

    Public Sub New()
        Me.txtTreeIcon = "/Classes/UDElements/UDThings/things48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDThings/things48.png"
        ' ChildType is set in both constructors, so it reads Thing whichever constructor built the
        ' collection.
        Me.ChildType = eChildType.Thing
    End Sub

    Public Sub New(ByVal objParent As UDElements)
        Me.m_objParent = objParent
        Me.txtName = "Things"
        Me.txtTreeIcon = "/Classes/UDElements/UDThings/things48.png"
        Me.txtTreeIconSelected = "/Classes/UDElements/UDThings/things48.png"
        Me.ChildType = eChildType.Thing
    End Sub

    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        ' In restricted mode no context menu is offered, so things cannot be added from the tree.
        If modMain.bRestricted Then Return Nothing
        Dim objContextMenu As New System.Windows.Controls.ContextMenu

        objContextMenu.Items.Add(modMain.NewContextMenuItem("Add New Thing", AddressOf AddChild, True))

        Return objContextMenu
    End Function

    Public Overrides Function AddChild() As UDObject
        Return AddChild(True)
    End Function

    Public Overrides Function AddChild(ByVal bSelect As Boolean) As UDObject
        Dim objNewItem As UDElement
        Dim dlgNew As New dlgNewElement(New UDThing("New Thing", Me))
        dlgNew.ShowDialog()
        objNewItem = dlgNew.objItem
        ' Nothing from the dialog means no thing was produced, and the collection is left
        ' unchanged.
        If objNewItem Is Nothing Then Return Nothing

        Me.objChildren.Add(objNewItem)
        ' With bSelect False the thing is still added, but no change notice fires and selection is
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

        objWorkingNode = objElementsNode.SelectSingleNode("Things")
        ' A missing Things or Items node counts as success with nothing loaded; every exit of this
        ' method returns True.
        If objWorkingNode Is Nothing Then Return True

        objThoughtNode = objWorkingNode.SelectSingleNode("Thought")
        If objThoughtNode IsNot Nothing Then
            Me.m_objThought.ReadFromXML(objThoughtNode)
        End If


        objWorkingNode = objWorkingNode.SelectSingleNode("Items")

        If objWorkingNode Is Nothing Then Return True

        Dim objThingNode As Xml.XmlNode
        Dim objNewThing As UDThing
        For Each objThingNode In objWorkingNode.ChildNodes
            ' Only children named Thing are read. Other nodes are skipped, and a thing whose own
            ' ReadFromXML returns False is dropped rather than added.
            If objThingNode.Name = "Thing" Then
                objNewThing = New UDThing("", Me)
                If objNewThing.ReadFromXML(objThingNode) Then Me.objChildren.Add(objNewThing)
            End If

        Next

        Return True
    End Function

End Class
