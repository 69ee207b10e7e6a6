Imports RalleDor.CoreGen
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Imports System.IO
''' <summary>The parent container for a RalleDor document.</summary>
Public Class UDContainer
    Inherits UDObject
    ''' <summary>Full path to file representing this RalleDor (sub)project.  When this string is set to "", it means this object has not been saved.  When set to "C:\Document Name.ralledordocument", it means this object was loaded from that file, or has been saved to that file, and can be saved again to that same location. </summary>
    Public Property FilePath As String
        Get
            Return m_szFilePath
        End Get
        Set(ByVal value As String)
            m_szFilePath = value
            NotifyPropertyChanged("FilePath")
        End Set
    End Property
    Dim m_szFilePath As String = ""
    ''' <summary>Whether this object has recent changes not yet saved.</summary>
    Public HasChanged As Boolean
    ''' <summary>Creates a new container.</summary>
    Public Sub New()
        Try
            ' If the font cannot be created, DefaultFontFamily stays Nothing. PrepareForSave then
            ' writes an empty font name.
            DefaultFontFamily = New FontFamily("Georgia")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>Creates a new container with the given name.</summary>
    ''' <param name="szDefaultName">Name to call this object.</param>
    Public Sub New(ByVal szDefaultName As String)
        ' The name is only filled in when it is still empty, so a name the base object already
        ' holds is kept.
        If txtName = "" Then
            txtName = szDefaultName
        End If
        Try
            DefaultFontFamily = New FontFamily("Georgia")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>Default font face for this document.</summary>
    Public DefaultFontFamily As FontFamily
    ''' <summary>Default font size for this document.</summary>
    Public DefaultFontSize As Double = 12
    ''' <summary>
    ''' Child groups are built as field initializers, so each receives this container before either
    ''' constructor body runs.
    ''' </summary>
    Private m_objWriting As New UDWriting(Me)
#Region "----ChildObjects:"
    ''' <summary>The writing/narrative element of this container.</summary>
    Public ReadOnly Property objWriting As UDWriting
        Get
            Return m_objWriting
        End Get
    End Property
    Private m_objThoughts As New UDThoughts(Me)
    ''' <summary>Non-writing thoughts that could go into the writing part of the document later.</summary>
    Public ReadOnly Property objThoughts As UDThoughts
        Get
            Return m_objThoughts
        End Get
    End Property
    Private m_objThought As New UDThought("Document", Me)
    Public Overrides Property objThought As UDThought
        Get
            Return m_objThought
        End Get
        Set(ByVal value As UDThought)
            m_objThought = value
        End Set
    End Property
    Private m_objProductivity As New UDProductivity(Me)
    ''' <summary>Productivity journals, time-based notes, statistics, and backups for this project.</summary>
    Public ReadOnly Property objProductivity As UDProductivity
        Get
            Return m_objProductivity
        End Get
    End Property
    ''' <summary>Main groups that this object has for display in the treeview. (Writing, Thoughts, Elements, Productivity).</summary>
    Public ReadOnly Property objMainGroupChildren As ObservableCollection(Of Object)
        Get
            ' A new collection is built on every read, so the tree only sees changes when
            ' RefreshTree raises the property notification.
            Dim objTemp As New ObservableCollection(Of Object)
            objTemp.Add(m_objWriting)
            objTemp.Add(m_objThoughts)
            ' The Elements group is hidden only when the document is restricted and has no element
            ' collections. Otherwise it always shows.
            If m_objElements.objChildren.Count > 0 Or bRestricted = False Then
                objTemp.Add(m_objElements)
            End If
            objTemp.Add(m_objProductivity)
            Return objTemp
        End Get
    End Property
    ''' <summary>Returns a list (thought-pick list) of thoughts from everywhere in this project.</summary>
    Public ReadOnly Property objAllThoughts As List(Of UDThought)
        Get
            ' Rebuilt on every read. The order is container, writing, sections depth-first, loose
            ' thoughts, the elements group, then each collection followed by its elements, and
            ' productivity last.
            Dim objTemp As New List(Of UDThought)
            'container
            objTemp.Add(m_objThought)
            'writing
            objTemp.Add(m_objWriting.objThought)
            'sections
            For Each objSection As UDSection In m_objWriting.objSections
                AddSectionThoughtToList(objSection, objTemp)
            Next
            'thoughts
            For Each objThought As UDThought In m_objThoughts.objChildren
                objTemp.Add(objThought)
            Next
            'elements
            objTemp.Add(m_objElements.objThought)
            For Each objOC As UDObjectCollection In m_objElements.objChildren
                objTemp.Add(objOC.objThought)
                For Each objElement As UDElement In objOC.objChildren
                    objTemp.Add(objElement.objThought)
                Next
            Next
            'productivity
            objTemp.Add(m_objProductivity.objThought)
            Return objTemp
        End Get
    End Property
    ''' <summary>Adds the specified thought to the thought list.</summary>
    ''' <param name="objSection">The section object to add, and whose children will be recursively added.</param>
    ''' <param name="objList">The list to add the section's thought object to.</param>
    Private Sub AddSectionThoughtToList(ByVal objSection As UDSection, ByVal objList As List(Of UDThought))
        ' Pre-order: a section's thought comes before the thoughts of its subsections.
        objList.Add(objSection.objThought)
        For Each downSection As UDSection In objSection.objSections
            AddSectionThoughtToList(downSection, objList)
        Next
    End Sub
    Private m_objElements As New UDElements(Me)
    ''' <summary>Non-writing elements for this project - to be used in the writing.</summary>
    Public ReadOnly Property objElements As UDElements
        Get
            Return m_objElements
        End Get
    End Property
#End Region ' end childobjects
    Public Sub ExpandAll()
        IsExpanded = True
        m_objWriting.ExpandAll()
        m_objThoughts.ExpandAll()
        m_objElements.ExpandAll()
    End Sub
    Public Sub CollapseAll()
        ' The document node is selected before its children collapse, so the selection rests on
        ' the root, which stays visible.
        IsSelected = True
        m_objWriting.CollapseAll()
        m_objThoughts.CollapseAll()
        m_objElements.CollapseAll()
        ' The container collapses last, after all its groups.
        IsExpanded = False
    End Sub

#Region "---------------------------------------------INTERFACE-----------"
    Public Overrides Function GetContextMenu() As System.Windows.Controls.ContextMenu
        Dim objCM As New ContextMenu
        objCM.Items.Add(NewContextMenuItem("Rename Document", AddressOf RenameMe, True))
        objCM.Items.Add(New Separator)
        objCM.Items.Add(NewContextMenuItem("Save Document", AddressOf SaveDocument, True))
        objCM.Items.Add(NewContextMenuItem("Backup Document", AddressOf ShowDocumentBackup, True))
        objCM.Items.Add(New Separator)
        objCM.Items.Add(NewContextMenuItem("Publish Document", AddressOf PublishDocument, True))
        objCM.Items.Add(New Separator)
        objCM.Items.Add(NewContextMenuItem("Close Document", AddressOf CloseDocument, True))
        Return objCM
    End Function
    Public Overrides Sub RenameMe()
        MyBase.RenameMe()
        NotifyRenamed()
    End Sub
    Public Event SelectedObjectChange(ByRef objOld As Object, ByVal objNew As Object)
    ''' <summary>The document object most recently selected.</summary>
    Public objSelectedObject As UDObject
    ''' <summary>Native events do not prevent the mouse from doing its selection job, so we need them all to update appropriately.</summary>
    ''' <param name="objOldItem">The previously selected item.</param>
    ''' <param name="objNewItem">The newly selected item.</param>
    Public Sub TreeItemSelected(ByVal objOldItem As Object, ByVal objNewItem As Object)
        ' Re-selecting the current item does nothing. The old item is deselected before the new
        ' one is marked.
        If objNewItem IsNot objSelectedObject Then
            If objSelectedObject IsNot Nothing Then
                objSelectedObject.IsSelected = False
            End If
            objSelectedObject = objNewItem
            ' Passing Nothing clears the selection without raising SelectedObjectChange. The event
            ' passes the caller's objOldItem, not the previous objSelectedObject.
            If objSelectedObject IsNot Nothing Then
                objSelectedObject.IsSelected = True
                RaiseEvent SelectedObjectChange(objOldItem, objNewItem)
            End If
        End If
    End Sub
    ''' <summary>Generates a new flat collection containing every item in the container.</summary>
    Public ReadOnly Property objQuickViewItems As ObservableCollection(Of UDObject)
        Get
            ' Manuscript sections come first, then all thoughts. Elements follow by kind, each
            ' element directly followed by its own thought.
            Dim objQVI As New ObservableCollection(Of UDObject)
            m_objWriting.AddSectionsToFlatCollection(objQVI)
            objQVI.Add(m_objThought)
            objQVI.Add(m_objWriting.objThought)
            m_objWriting.AddSectionThoughtsToFlatCollection(objQVI)
            For Each objThought As UDThought In m_objThoughts.objChildren
                objQVI.Add(objThought)
            Next
            objQVI.Add(m_objElements.objThought)
            AddElementsToQuickViewList(objQVI, m_objElements.objCharacters)
            AddElementsToQuickViewList(objQVI, m_objElements.objPlaces)
            AddElementsToQuickViewList(objQVI, m_objElements.objThings)
            AddElementsToQuickViewList(objQVI, m_objElements.objEvents)
            AddElementsToQuickViewList(objQVI, m_objElements.objTwists)
            objQVI.Add(m_objProductivity.objThought)
            Return objQVI
        End Get
    End Property
    ''' <summary>Adds a list of document elements to the flat list used for the document quick-access pane.</summary>
    ''' <param name="objQVI">The target object for the collection.</param>
    ''' <param name="objCol">The collection of elements whose items are to be added.</param>
    Private Sub AddElementsToQuickViewList(ByRef objQVI As ObservableCollection(Of UDObject), ByVal objCol As UDObjectCollection)
        ' An empty collection adds nothing, not even its own thought.
        If objCol.objChildren.Count > 0 Then
            objQVI.Add(objCol.objThought)
            For Each objElem As UDElement In objCol.objChildren
                objQVI.Add(objElem)
                objQVI.Add(objElem.objThought)
            Next
        End If
    End Sub
    Private m_oidVector As Integer
    Friend Function GetOID()
        ' The counter is incremented before returning, so a fresh container hands out 1 first. It
        ' is saved as oidVector and restored on load, so ids continue after reopening instead of
        ' starting over.
        m_oidVector += 1
        Return m_oidVector
    End Function
    Public Event PublishDocumentRequest()
    Public Sub PublishDocument()
        RaiseEvent PublishDocumentRequest()
    End Sub
    Public Function SaveToFile()
        Dim objTX As clsToXML = PrepareForSave()
        If objTX Is Nothing Then
            Return False
        End If
        ' HasChanged is cleared only when the write succeeds. A failed save leaves the document
        ' marked as changed.
        Dim bTemp As Boolean = objTX.SaveToFile(FilePath)
        If bTemp = True Then
            HasChanged = False
        End If
        Return bTemp
    End Function
    Public Function SaveToMemoryStream() As MemoryStream
        Dim objTX As clsToXML = PrepareForSave()
        If objTX Is Nothing Then
            Return Nothing
        End If
        Return objTX.GetMemoryStream
    End Function
    Private Function PrepareForSave() As clsToXML
        ' The selected object collects its current data first, so the saved XML includes it.
        If objSelectedObject IsNot Nothing Then
            objSelectedObject.CollectAllData()
        End If
        Dim objTX As New clsToXML
        objTX.WriteElementString("Name", txtName)
        objTX.WriteElementString("Path", FilePath)
        Dim szTemp As String = ""
        ' A missing font is written as an empty string. LoadFromFile skips empty values on load
        ' and keeps the default.
        If DefaultFontFamily IsNot Nothing Then
            szTemp = DefaultFontFamily.Source
        End If
        objTX.WriteElementString("DefaultFontFamily", szTemp)
        objTX.WriteElementString("DefaultFontSize", DefaultFontSize)
        WriteAllXMLObjects(objTX)
        ' The id counter is written after the Objects block, so it is saved along with every
        ' object that used it.
        objTX.WriteElementString("oidVector", m_oidVector)
        Return objTX
    End Function
    Private Sub WriteAllXMLObjects(ByRef objTX As clsToXML)
        objTX.WriteStartElement("Objects")
        m_objThought.XMLWriteObject(objTX)
        m_objWriting.XMLWriteObject(objTX)
        m_objThoughts.XMLWriteObject(objTX)
        m_objElements.XMLWriteObject(objTX)
        m_objProductivity.XMLWriteObject(objTX)
        objTX.WriteEndElement()
    End Sub
    Public Function LoadFromFile() As Boolean
        Dim objFX As New clsFromXML
        Dim bTemp As Boolean = objFX.LoadFromFile(Me.FilePath)
        If bTemp = False Then
            Return bTemp
        End If
        txtName = objFX.txtName
        ' Empty or invalid font values are ignored and the current defaults are kept. Loading does
        ' not fail because of them.
        If objFX.szDefaultFontFamily <> "" Then
            Try
                DefaultFontFamily = New FontFamily(objFX.szDefaultFontFamily)
            Catch ex As Exception
            End Try
        End If
        If objFX.szDefaultFontSize <> "" Then
            Try
                DefaultFontSize = CDbl(objFX.szDefaultFontSize)
            Catch ex As Exception
            End Try
        End If
        ' Restoring the counter keeps GetOID from reissuing ids already stored in the file.
        m_oidVector = objFX.oidVector
        Return LoadStructure(objFX)
    End Function
    Public Function LoadFromMemoryStream(objMS As MemoryStream)
        Dim objFX As New clsFromXML
        Dim bTemp As Boolean = objFX.LoadFromMemoryStream(objMS)
        If bTemp = False Then
            Return bTemp
        End If
        ' Only the name, the id counter and the structure are read here. The font defaults keep
        ' their current values.
        txtName = objFX.txtName
        m_oidVector = objFX.oidVector
        Return LoadStructure(objFX)
    End Function
    Private Function LoadStructure(objFX As clsFromXML) As Boolean
        ' Any exception gives False, but groups read before the failure stay loaded. Nothing is
        ' rolled back.
        Try
            Dim xNode As System.Xml.XmlNode = objFX.objThoughtNode
            ' A document without a stored container thought keeps the default "Document" thought.
            If xNode IsNot Nothing Then
                m_objThought.ReadFromXML(xNode)
            End If
            m_objWriting.ReadAllFromXML(objFX)
            m_objThoughts.ReadAllFromXML(objFX)
            m_objElements.ReadAllFromXML(objFX)
            m_objProductivity.ReadAllFromXML(objFX)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Sub RefreshTree()
        ' Needed after a group changes visibility, for example when the first element collection
        ' appears in a restricted document.
        NotifyPropertyChanged("objMainGroupChildren")
    End Sub
    Public Event SaveDocumentRequest()
    Public Sub SaveDocument()
        RaiseEvent SaveDocumentRequest()
    End Sub
    Public Sub ShowDocumentBackup()
        objProductivity.EvokeBackupPanel()
    End Sub
    Public Event CloseDocumentRequest()
    Public Sub CloseDocument()
        RaiseEvent CloseDocumentRequest()
    End Sub
    Public Event ThoughtInQuickViewRequest(ByVal objThought As UDThought)
    Public Sub RequestThoughtInQuickView(ByVal objThought As UDThought)
        RaiseEvent ThoughtInQuickViewRequest(objThought)
    End Sub
#End Region
End Class
