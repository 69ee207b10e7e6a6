' Reads a document saved as XML and builds new ones, with a shared counter for numbering written
' objects. clsFromXML loads XML from a file or memory stream, caches the root's Name,
' DefaultFontFamily, DefaultFontSize and oidVector, and keeps the Objects node so that its
' properties can return the Thought, Writing, FreeThoughts, Elements and Productivity subtrees
' once a load has succeeded. clsToXML opens a Document element in memory, nests the callers'
' Write* output inside it, and is finished by SaveToFile or GetMemoryStream.
Option Explicit On

Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Reflection

Public Class clsFromXML
    Private m_objXMLDoc As XmlDocument
    Private m_szFilePath As String = ""
    Private m_szName As String = ""
    Private m_szDefaultFontFamily As String = ""
    Private m_szDefaultFontSize As String = ""
    Private m_oidVector As Integer
    Private m_objRootNode As XmlNode
    Private m_objObjectsNode As XmlNode

    ReadOnly Property txtName() As String
        Get
            Return m_szName
        End Get
    End Property

    ReadOnly Property szDefaultFontFamily() As String
        Get
            Return m_szDefaultFontFamily
        End Get
    End Property

    ReadOnly Property szDefaultFontSize() As String
        Get
            Return m_szDefaultFontSize
        End Get
    End Property

    ReadOnly Property oidVector() As String
        Get
            Return m_oidVector
        End Get
    End Property

    Function LoadFromFile(szFilename As String) As Boolean
        Try
            Dim mXMLReader = New XmlTextReader(szFilename)
            If Not LoadFromXMLReader(mXMLReader) Then
                ' On success LoadFromXMLReader closes the reader itself. A failure can stop before
                ' that close, so the reader is closed here.
                mXMLReader.Close()
                Return False
            End If
            m_szFilePath = szFilename
            Return True
        Catch pEx As Exception
        End Try
        Return False
    End Function

    Function LoadFromMemoryStream(objMS As MemoryStream) As Boolean
        Try
            Dim mXMLReader = New XmlTextReader(objMS)
            If Not LoadFromXMLReader(mXMLReader) Then Return False
            Return True
        Catch pEx As Exception
        End Try
        Return False
    End Function
    Private Function LoadFromXMLReader(objXMLReader As XmlTextReader) As Boolean
        Try
            objXMLReader.WhitespaceHandling = WhitespaceHandling.None 'Let XMLReader ignore all whitespace when reading.
            ' Clearing the resolver on both reader and document stops the load from fetching any
            ' external DTD or entity the file names.
            objXMLReader.XmlResolver = Nothing
            m_objXMLDoc = New XmlDocument
            m_objXMLDoc.XmlResolver = Nothing
            m_objXMLDoc.Load(objXMLReader)
            objXMLReader.Close()
            m_objRootNode = m_objXMLDoc.DocumentElement
            ' SelectSingleNode returns Nothing for a missing child, so the InnerText call throws
            ' and the load returns False. Fields read before the missing one keep their new
            ' values. oidVector must also parse as an Integer.
            m_szName = m_objRootNode.SelectSingleNode("Name").InnerText
            m_szDefaultFontFamily = m_objRootNode.SelectSingleNode("DefaultFontFamily").InnerText
            m_szDefaultFontSize = m_objRootNode.SelectSingleNode("DefaultFontSize").InnerText
            m_oidVector = CType(m_objRootNode.SelectSingleNode("oidVector").InnerText, Integer)
            m_objObjectsNode = m_objRootNode.SelectSingleNode("Objects")
            Return True
        Catch pEx As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Queries the root on each read instead of using the cached name. It gives "" before any load,
    ''' because the Nothing root's exception is caught, and also when Name is absent.
    ''' </summary>
    Public ReadOnly Property DocumentName() As String
        Get
            Try
                Dim objNode = m_objRootNode.SelectSingleNode("Name")
                If objNode Is Nothing Then Return ""
                Return objNode.InnerText
            Catch pEx As Exception
            End Try
            Return ""
        End Get
    End Property

    Public ReadOnly Property DocumentPath() As String
        Get
            Return m_szFilePath
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing before a load, because the exception from the Nothing Objects node is
    ''' caught, and also when Objects has no such child.
    ''' </summary>
    Public ReadOnly Property objThoughtNode() As XmlNode
        Get
            Try
                Return m_objObjectsNode.SelectSingleNode("Thought")
            Catch pEx As Exception
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property objWritingNode() As XmlNode
        Get
            Try
                Return m_objObjectsNode.SelectSingleNode("Writing")
            Catch pEx As Exception
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property objFreeThoughtsNode() As XmlNode
        Get
            Try
                Return m_objObjectsNode.SelectSingleNode("FreeThoughts")
            Catch pEx As Exception
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property objElementsNode() As XmlNode
        Get
            Try
                Return m_objObjectsNode.SelectSingleNode("Elements")
            Catch pEx As Exception
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property objProductivityNode() As XmlNode
        Get
            Try
                Return m_objObjectsNode.SelectSingleNode("Productivity")
            Catch pEx As Exception
            End Try
            Return Nothing
        End Get
    End Property

End Class

Module modToXML
    Private m_iObjectCounter As Integer = 0
    ''' <summary>
    ''' Every read adds one, so after ResetXMLIdGenerator successive reads return 1, 2, 3. The
    ''' counter is shared by all callers.
    ''' </summary>
    Public ReadOnly Property XMLIdGenerator() As Integer
        Get
            m_iObjectCounter += 1
            Return m_iObjectCounter
        End Get
    End Property
    Public Sub ResetXMLIdGenerator()
        m_iObjectCounter = 0
    End Sub
End Module

Friend Class clsToXML
    Private m_objMemStream As MemoryStream = Nothing
    Private m_objXMLWriter As XmlWriter = Nothing

    Public Sub New()
        Dim objSettings As New XmlWriterSettings
        objSettings.Indent = True
        m_objMemStream = New MemoryStream
        m_objXMLWriter = XmlWriter.Create(m_objMemStream, objSettings)
        m_objXMLWriter.WriteStartDocument()
        ' Document stays open for the callers' content. The three header children are written
        ' first in every output.
        m_objXMLWriter.WriteStartElement("Document")
        m_objXMLWriter.WriteElementString("Agent", "MS.NET")
        m_objXMLWriter.WriteElementString("Version", "1.0")
        m_objXMLWriter.WriteElementString("Schema", "FreeWrier Extended Writing (exd) document XML is an open standard produced by Examplesoft Inc")
    End Sub

    ''' <summary>
    ''' WriteEndDocument closes every open element, Document included. Dropping the writer makes a
    ''' second call do nothing, and the rewind lets the stream be read from the start.
    ''' </summary>
    Private Sub CloseWriter()
        If m_objXMLWriter Is Nothing Then Return
        m_objXMLWriter.WriteEndDocument()
        m_objXMLWriter.Flush()
        m_objXMLWriter = Nothing
        m_objMemStream.Position = 0
    End Sub

    Public Function SaveToFile(szFilename As String) As Boolean
        Try
            Call CloseWriter()
            Using objFileStream = File.Open(szFilename, FileMode.Create)
                ' MemoryStream.WriteTo copies the whole buffer whatever its Position, so this
                ' writes the full document. FileMode.Create overwrites any existing file.
                m_objMemStream.WriteTo(objFileStream)
                objFileStream.Flush()
                objFileStream.Close()
            End Using
            Return True
        Catch pEx As Exception
        End Try
        Return False
    End Function

    Public Function GetMemoryStream() As MemoryStream
        Call CloseWriter()
        Return m_objMemStream
    End Function

    Public Sub WriteStartElement(szElement As String)
        m_objXMLWriter.WriteStartElement(szElement)
    End Sub

    Public Sub WriteAttributeString(szAttribute As String, szString As String)
        m_objXMLWriter.WriteAttributeString(szAttribute, szString)
    End Sub

    Public Sub WriteElementString(szElement As String, szString As String)
        m_objXMLWriter.WriteElementString(szElement, szString)
    End Sub

    Public Sub WriteEndElement()
        m_objXMLWriter.WriteEndElement()
    End Sub

    Public Sub WriteNode(objXMLReader As XmlReader)
        ' Copies the reader's current node and its subtree into the output. True also copies
        ' default attributes.
        m_objXMLWriter.WriteNode(objXMLReader, True)
    End Sub
End Class
