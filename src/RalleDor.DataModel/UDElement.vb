Imports System.Windows.Documents
Imports System.Xml

''' <summary>
''' An element with a thought, RTF notes and a list of typed attributes, saved to and loaded from
''' XML.
''' </summary>
Public Class UDElement
    Inherits UDObject

#Region "Declarations and Properties"

    Public objFDProse As FlowDocument
    Public objFDNotes As FlowDocument                                                       'The RTF document that holds the element's fine notes
    Public objAttribs As Generic.List(Of clsElementAttribute)                               'The objAttribs of this element

    Private m_objThought As UDThought                                                       'The segregated thoughts about the element

    Public Event NameChanged(ByVal szName As String)

    'The title of the element might not be appropriate as a general name - for example "Mother", "Wolf"
    Public Overrides Property txtName() As String
        Get
            Return MyBase.txtName
        End Get
        Set(ByVal value As String)

            MyBase.txtName = value
            ' The thought always carries the element's name; m_objThought is created in New, so it
            ' is set before any name is.
            objThought.txtName = value
            RaiseEvent NameChanged(value)

        End Set
    End Property
    Public Property txtRTFNotes() As String

        Get
            ' The RTF is built from the notes document on each read.
            Return FlowDocumentAsRTF(objFDNotes)
        End Get
        Set(ByVal value As String)
            ' This replaces the notes document with a new instance, so references held to the old
            ' objFDNotes no longer point to the element's notes.
            objFDNotes = RTFAsFlowDocument(value)
        End Set

    End Property
    Public Overrides Property objThought() As UDThought

        Get
            Return m_objThought
        End Get
        Set(ByVal value As UDThought)
            m_objThought = value
        End Set

    End Property
    Public Sub New()
        m_objThought = New UDThought("", Me)
        objFDProse = New FlowDocument
        objFDNotes = New FlowDocument
        objAttribs = New Generic.List(Of clsElementAttribute)
    End Sub

#End Region

#Region "Structures and Classes"

    Public Class clsElementAttribute
        'This class is used to open the objAttribs of the element - it contains the info about each attribute

        'The type / group of attribute
        Public AttribType As UDElement.eAttributeType
        'The name of the attribute
        Public txtKey As String
        'The value of the attribute
        Public txtValue As String

        'Create new attribute data
        Public Sub New(ByVal Type As eAttributeType, Optional ByVal szKey As String = "", Optional ByVal szValue As String = "")
            AttribType = Type
            txtKey = szKey
            txtValue = szValue
        End Sub

        'Descriptor for display purposes
        Public Overrides Function ToString() As String

            Return txtKey

        End Function

    End Class

#End Region

#Region "Public Enumerations"

    Public Enum eAttributeType As Byte
        'The attribute is not required (for example, a horse has a 'code' attribute that is the register number
        ' - this is unique and distinctive but the majority of horses don't have this information. Attributes are page-based 
        'Useful to link to keyword-ban (for example, you don’t want to use the words ‘horse’  or ‘majestic’ in the same passage on the same page
        General
        'The attribute is required for that element - any elements of equivalent type should share these properties (for example, a class might all share the same draw properties)
        Properties
        'The attribute lists points in favour of the element
        Goods
        'The attribute lists points against the element
        Bads

    End Enum

#End Region

#Region "Public Methods"

    Public Overrides Function MoveObjectBefore(ByVal objSelected As UDObject, Optional ByVal bForceCopy As Boolean = False) As Object

        ' Moving an element before itself does nothing and reports success.
        If objSelected Is Me Then Return True

        ' Within the same document the element is moved; across documents, or when bForceCopy is
        ' set, it is copied.
        If objSelected.objDocument Is objDocument And bForceCopy = False Then
            Return objParent.MoveChild(objSelected, Me)
        Else
            Return objParent.CopyObjectBefore(objSelected, Me)
        End If

    End Function

#End Region

#Region "Friend / Private Methods"

    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)

        XMLWriteBaseObjectAttribs(objTX)
        'Write the Thought
        m_objThought.XMLWriteObject(objTX)
        objTX.WriteElementString("RTFNotes", txtRTFNotes)

        'Write the objAttribs data
        objTX.WriteStartElement("Attributes")
        For Each objAttrib As clsElementAttribute In objAttribs
            objTX.WriteStartElement("Attribute")
            ' The type is written as the enum member name, which ReadFromXML matches as text.
            ' Renaming a member stops older files from loading that type, and it falls back to
            ' General.
            objTX.WriteAttributeString("Type", objAttrib.AttribType.ToString)
            objTX.WriteAttributeString("Name", objAttrib.txtKey)
            objTX.WriteAttributeString("Value", objAttrib.txtValue)
            objTX.WriteEndElement()

        Next
        'End of objAttribs
        objTX.WriteEndElement()

    End Sub

    Friend Overrides Function ReadFromXML(ByRef objNode As XmlNode) As Boolean

        Dim objData As XmlNode = Nothing

        Try
            'Read the base object stuff
            MyBase.ReadFromXML(objNode)

            objData = objNode.SelectSingleNode("RTFNotes")
            ' Without an RTFNotes node, the current notes are kept.
            If Not objData Is Nothing Then txtRTFNotes = objData.InnerText

            'Read the thought
            objData = objNode.SelectSingleNode("Thought")
            If Not objData Is Nothing Then m_objThought.ReadFromXML(objData)

            'Read the attribs data
            objData = objNode.SelectSingleNode("Attributes")
            ' The list is cleared only after the earlier reads succeed. If one throws, False is
            ' returned with the attributes unchanged.
            objAttribs.Clear()

        Catch ex As Exception
            Return False
        End Try

        ' With no Attributes node, False is returned even though the notes and thought are loaded
        ' and the attributes are cleared.
        If objData Is Nothing Then Return False

        'Read the objAttribs
        For Each objAttribXML As XmlNode In objData.ChildNodes
            If objAttribXML.Name = "Attribute" Then
                Try
                    ' An Attribute missing its Type, Name or Value throws here and is skipped
                    ' without a message. Other child nodes are ignored.
                    Dim szType As String = objAttribXML.Attributes("Type").Value
                    Dim eType As eAttributeType = eAttributeType.General
                    If szType = "Properties" Then eType = eAttributeType.Properties
                    If szType = "Goods" Then eType = eAttributeType.Goods
                    If szType = "Bads" Then eType = eAttributeType.Bads
                    objAttribs.Add(New clsElementAttribute(eType, objAttribXML.Attributes("Name").Value, objAttribXML.Attributes("Value").Value))
                Catch ex As Exception
                End Try
            End If
        Next

        Return True

    End Function

#End Region

End Class
