''' <summary>
''' A tree folder whose children are all created from its ChildType: the menu label and AddChild
''' both follow that setting, and a new subfolder inherits it. Unlike the element collections,
''' AddChild shows no dialog. It always adds the item, announces the change and selects the new
''' item.
''' </summary>
Public Class UDFolder
    Inherits UDObjectCollection

    Private m_objThought As New UDThought("Twists", Me)

    Public Sub New()
        Me.txtTreeIcon = "/Classes/UDFolders/folder48.png"
        Me.txtTreeIconSelected = "/Classes/UDFolders/folder48.png"
    End Sub

    ''' <summary>
    ''' objParent is typed Object, so a folder can sit under any parent the caller passes.
    ''' </summary>
    Public Sub New(ByVal objParent As Object, ByVal objChildType As eChildType)
        Me.m_objParent = objParent
        Me.txtName = "Folder"
        Me.ChildType = objChildType
        Me.txtTreeIcon = "/Classes/UDFolders/folder48.png"
        Me.txtTreeIconSelected = "/Classes/UDFolders/folder48.png"
    End Sub

    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        Dim objContextMenu As New System.Windows.Controls.ContextMenu

        ' The label follows the enum name; for example, ChildType Place gives "Add New Place".
        objContextMenu.Items.Add(modMain.NewContextMenuItem("Add New " & Me.ChildType.ToString, AddressOf AddChild, True))
        objContextMenu.Items.Add(modMain.NewContextMenuItem("Add New Folder", AddressOf AddFolder, True))
        objContextMenu.Items.Add(New System.Windows.Controls.Separator)
        objContextMenu.Items.Add(modMain.NewContextMenuItem("Delete Folder", AddressOf DeleteMe, True))

        Return objContextMenu
    End Function

    Public Overrides Function AddChild() As UDObject
        ' This plain UDObject is what gets added when ChildType matches none of the cases below,
        ' such as Twist.
        Dim objNewItem As New UDObject()

        Select Case Me.ChildType
            Case eChildType.Folder
                ' A subfolder keeps this folder's ChildType, so nested folders create the same
                ' kind of item.
                objNewItem = New UDFolder(Me, Me.ChildType)

            Case eChildType.Thought
                objNewItem = New UDThought("New Thought", Me)

            Case eChildType.Character
                objNewItem = New UDCharacter("New Character", Me)

            Case eChildType.Place
                objNewItem = New UDPlace("New Place", Me)

            Case eChildType.Thing
                objNewItem = New UDThing("New Thing", Me)

            Case eChildType.Milepost
                objNewItem = New UDMilepost("New Milepost", Me)
        End Select

        ' The change notice is raised before the new item is selected.
        Me.objChildren.Add(objNewItem)
        Me.NotifyPropertyChanged("objChildren")
        objNewItem.IsSelected = True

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

End Class
