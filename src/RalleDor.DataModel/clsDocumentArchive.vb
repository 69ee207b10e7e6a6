Option Explicit On
Option Strict On

Imports System.IO

''' <summary>
''' Keeps the latest serialized versions of each document in one binary archive file.
''' </summary>
Public Class clsDocumentArchive
    Private m_objSerializedArchive As clsSerializedArchive            ' the currently loaded document archive file in cycle 

    ''' <summary>
    ''' The full system path to the document archive file to cycle
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Property SerializedArchiveFile As String
        Get
            Return ""
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>
    ''' Load or create the file serialized archive. Return false ONLY if an actual file I/O problem occurs reading.
    ''' </summary>
    ''' <returns></returns>
    Public Function LoadSerializedArchive() As Boolean
        Dim objFile As New CoreGen.clsFile
        ' A missing file gives a new empty archive and is not a failure. Only a read that
        ' yields Nothing returns False.
        If File.Exists(SerializedArchiveFile) Then
            m_objSerializedArchive = CType(objFile.ReadBinaryObjectFile(SerializedArchiveFile), clsSerializedArchive)
            If m_objSerializedArchive Is Nothing Then Return False
        Else
            m_objSerializedArchive = New clsSerializedArchive
        End If
        Return True
    End Function

    ''' <summary>
    ''' Save the active archive to the loaded current system file. Return false if there is a file I/O error writing.
    ''' </summary>
    ''' <returns></returns>
    Public Function SaveSerializedArchive() As Boolean
        Dim objFile As New CoreGen.clsFile
        ' m_objSerializedArchive is set only by LoadSerializedArchive, directly or through
        ' AddDocumentImage.
        Return objFile.WriteBinaryObjectFile(SerializedArchiveFile, m_objSerializedArchive)
    End Function

    ''' <summary>
    ''' Serialize and register a document to the archives according to the settings.
    ''' Return false ONLY if there is a serializing problem or I/O error on the active archive file.
    ''' </summary>
    ''' <param name="objUDoc">The document to serialize and archive</param>
    ''' <returns></returns>
    Public Function AddDocumentImage(objUDoc As UDContainer) As Boolean
        ' The archive file is read only on the first add. Later adds change the in-memory
        ' archive, and those changes reach disk only through SaveSerializedArchive.
        If m_objSerializedArchive Is Nothing AndAlso Not LoadSerializedArchive() Then Return False            ' load last
        Return m_objSerializedArchive.AddDocumentImage(objUDoc)                     ' add this image to the documents stored
    End Function

    ''' <summary>
    ''' Each document's editing cycle is (by default) automatically archived and saved
    ''' at points in time based on the settings per user. This is a serialized object array.
    ''' </summary>
    Public Class clsSerializedArchive

        Public Sub New()
            m_objDocuments = New List(Of clsSerializedDocument)
        End Sub

        Private m_objDocuments As List(Of clsSerializedDocument)
        Public ReadOnly Property objDocuments As List(Of clsSerializedDocument)
            Get
                Return m_objDocuments
            End Get
        End Property

        ''' <summary>
        ''' Add a new version of the document to this archive, or create a new serialized document
        ''' occurrance within the archive if the document is not represented here. Return false if there
        ''' was an error serializing.
        ''' </summary>
        ''' <param name="objUDoc">The document to add to the serialization</param>
        ''' <returns></returns>
        Public Function AddDocumentImage(objUDoc As UDContainer) As Boolean
            Try
                Dim objActiveDoc As clsSerializedDocument = Nothing
                ' Documents are matched by an exact, case-sensitive FilePath comparison. The
                ' same file reached through a differently cased path gets a separate entry.
                For Each objDocInSerializer In m_objDocuments
                    If objDocInSerializer.FilePath = objUDoc.FilePath Then
                        objActiveDoc = objDocInSerializer
                        Exit For
                    End If
                Next
                If objActiveDoc Is Nothing Then                                     ' we don't have this document in here yet -- create new to track
                    objActiveDoc = New clsSerializedDocument(objUDoc.FilePath)      ' create a new doc which is NOT yet in the archive
                    ' New documents go to index 0, so the most recently added document comes
                    ' first.
                    m_objDocuments.Insert(0, objActiveDoc)                          ' add the new serialized document into the archive(s)
                End If
                If Not objActiveDoc.AddImage(objUDoc) Then
                    If objActiveDoc.objImages.Count = 0 Then m_objDocuments.Remove(objActiveDoc)
                    Return False
                End If
                Return True
            Catch pEx As Exception
            End Try
            Return False
        End Function
    End Class

    ''' <summary>
    ''' This class holds the serialized archives of a single document.
    ''' </summary>
    Public Class clsSerializedDocument
        ''' <summary>
        ''' At most this many images are kept per document.
        ''' </summary>
        Const IMAGES_LIMIT As Integer = 6

        Public Property FilePath As String          ' the system path to this document. THIS IS THE DEFINING IDENTIFIER of uniqueness.
        Public Sub New(szFilePath As String)
            m_objImages = New List(Of clsSerializedDocumentImage)
            FilePath = szFilePath
        End Sub

        Private m_objImages As List(Of clsSerializedDocumentImage)
        Public ReadOnly Property objImages As List(Of clsSerializedDocumentImage)
            Get
                Return m_objImages
            End Get
        End Property

        ''' <summary>
        ''' Add a document to the archives. Return false ONLY if there is an error serializing the object.
        ''' </summary>
        ''' <param name="objUDoc"></param>
        ''' <returns></returns>
        Public Function AddImage(objUDoc As UDContainer) As Boolean
            Try
                Dim objSerialize As New CoreGen.clsSerialise
                Dim abyData = objSerialize.SerialiseObject(objUDoc)
                ' A Nothing result goes to the Catch, so the method returns False and adds no
                ' image.
                If abyData Is Nothing Then Throw New Exception("Serialization Failed")
                ' Newest image at index 0. Anything past IMAGES_LIMIT is dropped, so a seventh
                ' add removes the oldest and leaves indexes 0 to 5.
                m_objImages.Insert(0, New clsSerializedDocumentImage(abyData))
                If m_objImages.Count > IMAGES_LIMIT Then
                    m_objImages.RemoveRange(IMAGES_LIMIT, m_objImages.Count - IMAGES_LIMIT)
                End If
                Return True
            Catch pEx As Exception
            End Try
            Return False
        End Function
    End Class

    Public Class clsSerializedDocumentImage
        Public Sub New(Data As Byte())
            ' Local time at capture.
            dtSaved = Now
            byData = Data
        End Sub

        Public Property dtSaved As DateTime     ' the time when this serialized image was taken
        Public Property byData As Byte()        ' the serialized UDContainer object data.
    End Class
End Class
