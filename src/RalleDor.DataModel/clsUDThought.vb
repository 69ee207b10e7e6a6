' Defines a single thought and the collection that holds the document's free thoughts. A thought
' keeps its canvas content as an XML document in a memory stream, along with a count of items on
' the canvas. Reading copies a Thought element's child nodes into a fresh stream, and writing
' copies that stream back under a new Thought element, but only when the count is positive. The
' collection adds thoughts, optionally through a naming dialog, and takes drag moves and pastes.
' MoveObjectBefore sends moves within one document to the parent's MoveChild and sends everything
' else, including forced pastes, to CopyObjectBefore.
Imports System.IO
Imports System.Windows.Controls
Imports System.Xml
''' <summary>
''' A thoughts canvas.
''' </summary>
Public Class UDThought : Inherits UDObject

    Public Sub New()
        txtTreeIcon = "/Classes/UDThoughts/thought48.png"
        txtTreeIconSelected = "/Classes/UDThoughts/thought48.png"
    End Sub

    Public Sub New(ByVal szName As String, ByVal objParent As UDObject)
        m_objParent = objParent
        txtName = szName
        txtTreeIcon = "/Classes/UDThoughts/thought48.png"
        txtTreeIconSelected = "/Classes/UDThoughts/thought48.png"

    End Sub

    Public Overrides ReadOnly Property txtType As String
        Get
            Return "Thought"
        End Get
    End Property

    Public Overrides Property txtName() As String
        Get

            ' An unnamed thought reports its parent's name instead of an empty one.
            If MyBase.txtName = "" Then

                Return objParent.txtName

            Else
                Return MyBase.txtName
            End If
        End Get
        Set(ByVal value As String)
            MyBase.txtName = value
        End Set
    End Property

    ''' <summary>
    ''' The number of items on the canvas. Zero means there is nothing to keep, and both
    ''' XMLWriteObject and ConvertToFreeThought skip such a thought.
    ''' </summary>
    Public Property CanvasChildrenCount As Integer = 0
    ''' <summary>
    ''' Holds the canvas as a whole XML document with a declaration. ReadFromXML builds it and
    ''' leaves its position at zero.
    ''' </summary>
    Public Property CanvasXMLStream As MemoryStream

    Public Overrides Function GetContextMenu() As ContextMenu

        Dim m As New ContextMenu

        m.Items.Add(NewContextMenuItem("Rename Thought", AddressOf RenameMe, True))
        m.Items.Add(New Separator)
        m.Items.Add(NewContextMenuItem("Delete Thought", AddressOf DeleteMe, True))
        m.Items.Add(New Separator)
        m.Items.Add(NewContextMenuItem("Copy Thought", AddressOf CopyMe, True))


        ' The paste item appears only when the shared copy buffer holds a thought, and the item's
        ' caption shows that thought's name.
        If m_objCopyPasteObject IsNot Nothing Then

            If TypeOf m_objCopyPasteObject Is UDThought Then

                m.Items.Add(NewContextMenuItem("Paste " & m_objCopyPasteObject.txtName, AddressOf PasteThought, True))

            End If

        End If


        Return m

    End Function

    Public Overrides Function ToString() As String
        Return txtName
    End Function

    ''' <summary>
    ''' The stream is a reference, so after this call both thoughts share one MemoryStream. The name
    ''' is read through the txtName getter, so an unnamed source passes on its parent's name.
    ''' </summary>
    Public Sub CopyValuesFromAnother(ByVal objSource As UDThought)
        Me.CanvasXMLStream = objSource.CanvasXMLStream
        Me.CanvasChildrenCount = objSource.CanvasChildrenCount
        Me.txtName = objSource.txtName
        Me.dtCreated = objSource.dtCreated

    End Sub

    ''' <summary>
    ''' Copies a canvas with children into a new free thought of the document, as hiving does; an
    ''' empty canvas adds nothing.
    ''' </summary>
    Public Function ConvertToFreeThought() As Boolean
        ' An empty canvas counts as success but adds no thought. Otherwise the new thought is
        ' added unselected and without the rename dialog, and then takes this thought's values.
        If CanvasChildrenCount <= 0 Then Return True
        Dim objNewThought As UDThought = objDocument.objThoughts.AddThought(txtName, False, False)
        If objNewThought Is Nothing Then Return False
        objNewThought.CopyValuesFromAnother(Me)
        Return True
    End Function

#Region "Copy/Paste functions"
    Public Sub PasteThought()
        ' Forcing the copy means a paste always inserts a clone before this thought, even when the
        ' source is in the same document or is this thought itself.
        Me.MoveObjectBefore(m_objCopyPasteObject, True)
    End Sub

    Public Overrides Function MoveObjectBefore(ByVal objSelected As UDObject, Optional ByVal bForceCopy As Boolean = False)

        '// No action if the object is trying to move itself or if they're both in the same document
        If (objSelected Is Me) And (bForceCopy = False) Then
            ' Dropping a thought onto itself does nothing and reports success.
            Return True

        '// Same documents
        ElseIf (objSelected.objDocument Is Me.objDocument) And (bForceCopy = False) Then
            ' Within one document the parent reorders the existing object. When the source is from
            ' another document, or the copy is forced, a clone is inserted instead.
            Return objParent.MoveChild(objSelected, Me)

        Else

            Return objParent.CopyObjectBefore(objSelected, Me)

        End If

    End Function
#End Region

#Region "XML"

    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)

        ' Thoughts with no canvas items are left out of the output, so they do not come back on
        ' the next load.
        If CanvasChildrenCount > 0 Then
            objTX.WriteStartElement("Thought")
            XMLWriteBaseObjectAttribs(objTX)

            objTX.WriteAttributeString("Children", CanvasChildrenCount)

            '// Output the memory stream here
            CanvasXMLStream.Position = 0
            ' Whitespace is skipped and MoveToContent steps past the XML declaration, so WriteNode
            ' copies only the root element and its contents into the Thought element.
            Dim objReader As New XmlTextReader(CanvasXMLStream)
            objReader.WhitespaceHandling = WhitespaceHandling.None
            objReader.MoveToContent()

            objTX.WriteNode(objReader)

            objTX.WriteEndElement()

            ' The stream is rewound so that the next save starts reading it from the beginning.
            CanvasXMLStream.Position = 0
        End If

    End Sub

    Friend Overrides Function ReadFromXML(ByRef objNode As XmlNode) As Boolean

        Try

            MyBase.ReadFromXML(objNode)

            ' Without a Children attribute the count keeps its current value, which is zero for a
            ' new thought, so this canvas would not be written back.
            If objNode.Attributes("Children") IsNot Nothing Then
                Me.CanvasChildrenCount = CInt(objNode.Attributes("Children").Value)
            End If

            Dim objSettings As New XmlWriterSettings
            objSettings.Indent = True

            Dim objStream As New MemoryStream
            Dim objWriter As XmlWriter = XmlWriter.Create(objStream, objSettings)


            objWriter.WriteStartDocument()

            '// We pipe back over the children nodes
            For Each objChildNode As XmlNode In objNode

                ' Each child node, including text nodes, is copied with its default attributes
                ' into the new document. The stream is then flushed and rewound before it replaces
                ' the earlier canvas stream.
                objWriter.WriteNode(objChildNode.CreateNavigator, True)

            Next

            objWriter.WriteEndDocument()
            objWriter.Flush()

            objStream.Position = 0

            CanvasXMLStream = objStream


            Return True
        Catch ex As Exception
            ' Any exception, including one from the base read, returns False and leaves
            ' CanvasXMLStream as it was; ReadAllFromXML then leaves this thought out.
            Return False
        End Try
    End Function

#End Region

End Class

''' <summary>
''' A collection of individual thought objects
''' </summary>
Public Class UDThoughts : Inherits UDObjectCollection

    Public Sub New()
        txtTreeIcon = "/Classes/UDThoughts/thoughts48.png"
        txtTreeIconSelected = "/Classes/UDThoughts/thoughts48.png"
        ChildType = eChildType.Thought
    End Sub

    Public Sub New(ByVal objParent As UDContainer)
        m_objParent = objParent
        txtName = "Thoughts"
        txtTreeIcon = "/Classes/UDThoughts/thoughts48.png"
        txtTreeIconSelected = "/Classes/UDThoughts/thoughts48.png"
        ChildType = eChildType.Thought

    End Sub

    Public Overrides Function GetContextMenu() As ContextMenu

        Dim m As New ContextMenu
        m.Items.Add(NewContextMenuItem("Add New Thought", AddressOf AddThought, True))

        Return m

    End Function

    Public Overrides Function AddChild() As UDObject
        Return AddThought()
    End Function

    Public Function AddThought()
        Return AddThought("New Thought", True, True)
    End Function

    ''' <summary>
    ''' The rename dialog is shown modally first. If it returns with its Tag still Nothing, the
    ''' thought is discarded and Nothing is returned. Otherwise the thought is appended, the
    ''' collection is expanded, and the new thought is selected when bSelect is set.
    ''' </summary>
    Public Function AddThought(ByVal szTitle As String, ByVal bSelect As Boolean, ByVal bRename As Boolean) As UDThought

        Dim objNewThought As New UDThought(szTitle, Me)
        If bRename = True Then
            Dim objDialog As New dlgObjectNameChange(objNewThought, False)
            objDialog.ShowDialog()
            If objDialog.Tag Is Nothing Then
                Return Nothing
            End If
        End If


        Me.objChildren.Add(objNewThought)

        IsExpanded = True
        NotifyPropertyChanged("objChildren")
        If bSelect Then
            objNewThought.IsSelected = True
        End If

        Return objNewThought
    End Function

    ''' <summary>
    ''' The collection has no thought of its own unless one is assigned here.
    ''' </summary>
    Private _objThought As UDThought
    Public Overrides Property objThought As UDThought
        Get
            Return _objThought
        End Get
        Set(value As UDThought)
            _objThought = value

        End Set
    End Property

    ''' <summary>
    ''' Returns False and changes nothing unless both thoughts are already children; MoveBefore does
    ''' the actual reordering of the children list.
    ''' </summary>
    Public Function MoveChild(ByVal objSelected As UDThought, ByVal objBefore As UDThought)

        '// No action if either the selected or moving item are not in our stable of children

        If (Me.objChildren.Contains(objBefore) = False) Or (Me.objChildren.Contains(objSelected) = False) Then

            Return False

        End If

        MoveBefore(Me.objChildren, objSelected, objBefore)

        NotifyPropertyChanged("objChildren")
        objSelected.NotifyPropertyChanged("IsSelected")

        Return True

    End Function

    Public Function CopyObjectBefore(ByVal objSelected As UDThought, ByVal objBefore As UDThought)

        If Me.objChildren.Contains(objBefore) = False Then

            Return False

        End If

        ' The clone is inserted at objBefore's index and pushes it down one place: with objBefore
        ' at index 2, the clone takes index 2 and objBefore moves to 3. The source need not belong
        ' to this collection, and selection passes from the source to the clone.
        Dim objNewThought As UDThought = CloneThoughtObject(objSelected)
        Me.objChildren.Insert(Me.objChildren.IndexOf(objBefore), objNewThought)
        objNewThought.objParent = Me

        NotifyPropertyChanged("objChildren")
        objSelected.IsSelected = False
        objNewThought.IsSelected = True
        objSelected.NotifyPropertyChanged("IsSelected")
        objNewThought.NotifyPropertyChanged("IsSelected")

        Return True

    End Function

#Region "XML"

    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)

        objTX.WriteStartElement("FreeThoughts")

        For Each objThought As UDThought In Me.objChildren
            ' Each thought decides for itself whether it is written, so empty canvases produce
            ' nothing inside FreeThoughts.
            objThought.XMLWriteObject(objTX)
        Next

        objTX.WriteEndElement()

    End Sub

    Friend Function ReadAllFromXML(ByRef objFX As clsFromXML) As Boolean

        Try
            '// Get root node
            Dim objNodeThoughts As XmlNode = objFX.objFreeThoughtsNode

            ' Only elements named Thought are read. A thought that fails to read is left out and
            ' the load goes on. An exception, such as one from a missing FreeThoughts node,
            ' returns False.
            For Each objNodeType As XmlNode In objNodeThoughts.ChildNodes
                If objNodeType.Name = "Thought" Then
                    Dim objThought As New UDThought("", Me)
                    If objThought.ReadFromXML(objNodeType) Then
                        Me.objChildren.Add(objThought)
                    End If
                End If
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

End Class
