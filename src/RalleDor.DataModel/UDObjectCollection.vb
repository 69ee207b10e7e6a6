''' <summary>
''' Extends the base tree node with an observable list of children, which a tree view can bind to
''' directly. Children are added as folders of this collection's own child type, deleted after the
''' user confirms, reordered in place, or inserted as clones of elements from elsewhere. Every
''' change to the list is followed by an objChildren notification, and moves notify IsSelected again
''' on the moved item so its selection display is refreshed. Cloned items get this collection as
''' their parent, so their objDocument lookups and any later deletion go through it.
''' </summary>
Public MustInherit Class UDObjectCollection
    Inherits UDObject

    Public Enum eChildType
        Folder
        Thought
        Character
        Place
        Thing
        Event_
        Twist
        Milepost
        Other
    End Enum
    Public Property ChildType() As eChildType

    Friend Function GetChildTypeString(Optional ByVal objChildType As eChildType = eChildType.Folder) As String
        ' Folder, which is also the default, means "use my own ChildType". Example: with ChildType
        ' = Place, calling this with no argument returns "Place".
        If objChildType = eChildType.Folder Then objChildType = Me.ChildType
        Select Case objChildType
            Case eChildType.Folder : Return "Folder"
            Case eChildType.Thought : Return "Thought"
            Case eChildType.Character : Return "Character"
            Case eChildType.Place : Return "Place"
            Case eChildType.Thing : Return "Thing"
            Case eChildType.Event_ : Return "Event"
            Case eChildType.Twist : Return "Twist"
            Case eChildType.Milepost : Return "Milepost"
            Case Else : Return "Other"
        End Select
    End Function

    ' --- Children ---
    Private m_objChildren As New ObjectModel.ObservableCollection(Of UDObject)
    Public Property objChildren() As ObjectModel.ObservableCollection(Of UDObject)
        Get
            Return m_objChildren
        End Get
        Set(ByVal value As ObjectModel.ObservableCollection(Of UDObject))
            m_objChildren = value
        End Set
    End Property

    Friend Sub AddFolder()
        ' The new folder takes this collection's ChildType, and selecting it afterwards expands
        ' the path to it and makes it the document's selected object.
        Dim objFolder As New UDFolder(Me, ChildType)
        objChildren.Add(objFolder)

        NotifyPropertyChanged("objChildren")

        objFolder.IsSelected = True
    End Sub
    Public Sub DeleteChild(ByVal objChild As Object)
        ' Only a Yes answer deletes; No and Cancel both leave the children unchanged.
        If ProductMessageBox("Your are about to delete the " & GetUDObjectType(objChild) & " '" & objChild.txtName & "' and all its contents." & vbCrLf & vbCrLf & _
                       "Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor") <> MsgBoxResult.Yes Then Exit Sub

        m_objChildren.Remove(objChild)
        NotifyPropertyChanged("objChildren")
    End Sub

    Public Sub ExpandAll()
        ' Only this node's own IsExpanded flag is changed; children keep their own state.
        IsExpanded = True
    End Sub

    Public Sub CollapseAll()
        IsExpanded = False
    End Sub

    Public Function MoveChild(ByVal objSelected As UDElement, ByVal objBefore As UDElement) As Object
        ' Both items must already be children of this collection, otherwise False is returned and
        ' nothing moves.
        If Not objChildren.Contains(objBefore) Or Not objChildren.Contains(objSelected) Then Return False

        ' ObservableCollection.Move takes the old index and the new index. Example: with children
        ' [A, B, C], moving C before A calls Move(2, 0), which gives [C, A, B].
        objChildren.Move(objChildren.IndexOf(objSelected), objChildren.IndexOf(objBefore))
        NotifyPropertyChanged("objChildren")

        objSelected.NotifyPropertyChanged("IsSelected")
        Return True
    End Function

    Public Function CopyObjectBefore(ByVal objSelected As UDElement, ByVal objBefore As UDElement) As Object
        ' objSelected may come from another collection; only the target position has to be in this
        ' list, and both items must have exactly the same runtime type.
        If Not objChildren.Contains(objBefore) Then Return False

        '*Check if it's the same objects.
        If objSelected.GetType IsNot objBefore.GetType Then Return False

        '*Clone Object.
        Dim objClone As UDElement = CloneElementObject(objSelected)

        '*Add to objects...
        objChildren.Insert(objChildren.IndexOf(objBefore), objClone)
        objClone.objParent = Me

        '*Notify UI.
        NotifyPropertyChanged("objChildren")
        Return True
    End Function

    Public Function MoveObjectToEnd(ByVal objSelected As UDObject) As Object
        Try
            If m_objChildren.Contains(objSelected) Then
                ' An item that is already a child is moved to the last position, and no copy is
                ' made.
                m_objChildren.Move(m_objChildren.IndexOf(objSelected), m_objChildren.Count - 1)

                NotifyPropertyChanged("objChildren")

                objSelected.NotifyPropertyChanged("IsSelected")
                Return True
            End If

            '*Clone Object.
            Dim objClone As UDObject = CloneUDObject(objSelected)

            m_objChildren.Add(objClone)
            objClone.objParent = Me

            '*Expand.
            Me.IsExpanded = True
            NotifyPropertyChanged("objChildren")

            ' This node and its parent are both expanded, so the newly appended clone can be seen
            ' in the tree.
            objParent.IsExpanded = True
            objParent.NotifyPropertyChanged("objChildren")
            Return True
        Catch ex As Exception
            ' Any exception, including one from a missing parent, returns False. Changes made
            ' before the exception are not undone.
            Return False
        End Try
    End Function

End Class
