' Defines the base node of a document tree: each node has a name, an ID, a status, timestamps, a
' parent link, and selection and expansion state that a bound tree view follows through
' INotifyPropertyChanged. The root is the node with no parent, and objDocument walks parent links
' up to it, so IDs, the selected object and the changed flag are all stored on that root. Many
' actions only raise an event for listeners to handle, such as showing properties, gathering data
' or switching the thought tab. XML support writes the shared attributes and reads them back,
' treating the 1/1/2000 date as "not set".
Imports System.ComponentModel

Imports RalleDor.Styles

Public Class UDObject
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Public Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    Public Enum eStatus
        InProgess
        Draft
        Completed
    End Enum

    Public Overridable ReadOnly Property txtType() As String
        Get
            Return "Object"
        End Get
    End Property

    Public Overridable Property txtName() As String
        Get
            Return m_txtName
        End Get
        Set(ByVal value As String)
            m_txtName = value
            NotifyPropertyChanged("txtName")
        End Set
    End Property

    Private m_txtName As String
    ''' <summary>
    ''' Example: a 30-character name shortens to its first 21 characters plus "...", which is 24
    ''' characters; a name of 24 characters or fewer is returned unchanged, and so is Nothing.
    ''' </summary>
    Private Const SHORTENED_NAME_LENGTH = 24
    Public ReadOnly Property txtNameShortened() As String
        Get
            If m_txtName Is Nothing OrElse m_txtName.Length <= SHORTENED_NAME_LENGTH Then Return m_txtName
            Return m_txtName.Substring(0, SHORTENED_NAME_LENGTH - 3) & "..."
        End Get
    End Property

    Private m_oid As Integer
    Public ReadOnly Property oid() As Integer
        Get
            ' The ID is assigned lazily: the first read of a zero or negative value fetches a new
            ' one from the root document, and later reads reuse it.
            If m_oid <= 0 Then m_oid = objDocument.GetOID
            Return m_oid
        End Get
    End Property

    Public Property Status() As eStatus

    Public Property dtCreated() As DateTime = Now

    ''' <summary>
    ''' 1/1/2000 marks a date as unset, and XMLWriteBaseObjectAttribs skips any date equal to it;
    ''' dtCreated starts at the creation time instead, so it is normally written.
    ''' </summary>
    Public Property dtModified() As DateTime = #1/1/2000#

    Public Property dtDraft() As DateTime = #1/1/2000#

    Public Property dtCompleted() As DateTime = #1/1/2000#

    Private m_bSelected As Boolean
    Public Property IsSelected() As Boolean
        Get
            Return m_bSelected
        End Get
        Set(ByVal value As Boolean)
            m_bSelected = value
            ' Selecting a node also records it as the document's selected object and expands every
            ' ancestor, so the tree can show it; deselecting only clears the flag.
            If value Then
                objDocument.objSelectedObject = Me
                ExpandPathToMe()
            End If
            ' The tree icon depends on m_bSelected, so bindings are told to fetch it again.
            NotifyPropertyChanged("imgTreeViewImage")
            NotifyPropertyChanged("IsSelected")
        End Set
    End Property
    Private m_bExpanded As Boolean
    Public Property IsExpanded() As Boolean
        Get
            Return m_bExpanded
        End Get
        Set(ByVal value As Boolean)
            m_bExpanded = value
            NotifyPropertyChanged("IsExpanded")
        End Set
    End Property
    Public Sub ExpandPathToMe()
        'Expand Path To Me.....

        '*Check what needs to be expanded.
        Dim _objTo As UDObject
        ' Ancestors are collected from the direct parent up to the root, then expanded from the
        ' root downward (the list is walked backwards), so each parent is open before its child is
        ' expanded.
        Dim _lstToExpand As New List(Of UDObject)
        _objTo = m_objParent
        While _objTo IsNot Nothing
            _lstToExpand.Add(_objTo)
            _objTo = _objTo.m_objParent
        End While

        '*Expand them....
        For iTmp As Integer = _lstToExpand.Count - 1 To 0 Step -1
            _lstToExpand(iTmp).IsExpanded = True
        Next

        '*Expand Me too!
        If Not m_bExpanded Then
            IsExpanded = True
        End If
    End Sub


    Friend m_objParent As Object
    Public Property objParent() As Object
        Get
            Return m_objParent
        End Get
        Set(ByVal value As Object)
            m_objParent = value
        End Set
    End Property

    Public ReadOnly Property objDocument() As UDContainer
        Get
            ' A node with no parent is the root and acts as the document itself; any other node
            ' asks its parent, so the call climbs the chain until it reaches the root.
            If m_objParent Is Nothing Then Return Me
            Return m_objParent.objDocument
        End Get
    End Property

    Friend txtTreeIcon As String = "/Classes/UDContainer/container48.png"
    Friend txtTreeIconSelected As String = "/Classes/UDContainer/container_selected48.png"
    Public ReadOnly Property imgTreeViewImage() As System.Windows.Media.ImageSource
        Get
            If m_bSelected Then Return modMain.GetImageFromResource(txtTreeIconSelected)
            Return modMain.GetImageFromResource(txtTreeIcon)
        End Get
    End Property

    Public Event ShowPropertiesRequest()
    Public Sub ShowProperties()
        RaiseEvent ShowPropertiesRequest()
    End Sub

    Public Event GiveMeYourDataRequest()
    Public Sub CollectAllData()
        ' Listeners are asked to push their edits into this object first, and only then is the
        ' modified time stamped.
        RaiseEvent GiveMeYourDataRequest()

        '*Set modified timestamp
        Me.dtModified = Now
    End Sub

    Friend Sub DeleteMe()
        ' Removal is delegated to the parent's DeleteChild, which asks the user to confirm before
        ' removing anything.
        Me.objParent.DeleteChild(Me)
    End Sub

    Public Event Renamed()
    Friend Sub NotifyRenamed()
        RaiseEvent Renamed()
    End Sub

    Public Overridable Function AddChild() As UDObject
        Return Nothing
    End Function

    Public Overridable Function AddChild(ByVal bSelect As Boolean) As UDObject
        Return Nothing
    End Function

    Public Sub SetChanged()
        objDocument.HasChanged = True
    End Sub

    ' --- Theme & Font Stuff ---
    Private WithEvents m_objTheme As clsTheme
    Public ReadOnly Property MainFontBrush() As System.Windows.Media.Brush
        Get
            ' Storing the theme in the WithEvents field hooks its ThemeChanged event, so Theme
            ' stays Nothing until this brush has been read at least once.
            m_objTheme = objTheme
            Return objTheme.MainFontBrush
        End Get
    End Property
    Public Sub ThemeChanged() Handles m_objTheme.ThemeChanged
        ' Bindings read MainFontBrush again and get the new theme's brush.
        NotifyPropertyChanged("MainFontBrush")
    End Sub
    Public ReadOnly Property Theme() As Object
        Get
            Return m_objTheme
        End Get
    End Property

    '--- Rename & Properties ---
    Public Overridable Sub RenameMe()
        Dim objDlg As New dlgObjectNameChange(Me, True)

        '*Show Dialog to change the name.
        objDlg.ShowDialog()

        '*If successfull, a Tag has been set
        If objDlg.Tag Is Nothing Then Exit Sub

        '*Update UI
        NotifyPropertyChanged("txtName")
    End Sub

    Private _objThought As UDThought
    Public Overridable Property objThought() As UDThought
        Get
            Return _objThought
        End Get
        Set(ByVal value As UDThought)
            _objThought = value
        End Set
    End Property

    Public Event ActivateThoughtTabRequest(ByVal bActive As Boolean)
    Public Sub ActivateThoughtTab(ByVal bActive As Boolean)
        ' The flag is stored before the event is raised, so handlers that read bThoughtTabActive
        ' already see the new value.
        bThoughtTabActive = bActive

        RaiseEvent ActivateThoughtTabRequest(bActive)
    End Sub
    Public Property bThoughtTabActive() As Boolean = False

    Public Overridable Function MoveObjectBefore(ByVal objSelected As RalleDor.DataModel.UDObject, Optional ByVal bForceCopy As Boolean = False) As Object
        Return False
    End Function

    Public Sub CopyMe()
        ' Only a reference to this node is kept as the pending copy/paste source; nothing is
        ' cloned at this point.
        m_objCopyPasteObject = Me
    End Sub

    Public Overridable Function GetContextMenu() As System.Windows.Controls.ContextMenu
        Return Nothing
    End Function

#Region "XML"
    Friend Overridable Sub XMLWriteObject(ByRef objTX As clsToXML)
        '*Does nothing.
    End Sub

    Friend Sub XMLWriteBaseObjectAttribs(ByRef objTX As clsToXML)
        ' Status is written as its numeric enum value, and ReadFromXML reads it back with CInt.
        objTX.WriteAttributeString("oid", oid)
        If txtName <> "" Then objTX.WriteAttributeString("Name", txtName)
        objTX.WriteAttributeString("Status", Status)
        If dtCreated <> #1/1/2000# Then objTX.WriteAttributeString("Created", DateToXML(dtCreated))
        If dtModified <> #1/1/2000# Then objTX.WriteAttributeString("Modified", DateToXML(dtModified))
        If dtDraft <> #1/1/2000# Then objTX.WriteAttributeString("Draft", DateToXML(dtDraft))
        If dtCompleted <> #1/1/2000# Then objTX.WriteAttributeString("Completed", DateToXML(dtCompleted))
    End Sub

    Friend Overridable Function ReadFromXML(ByRef objNode As System.Xml.XmlNode) As Boolean
        Try
            ' A file without an oid gets a fresh ID from the document rather than a zero that
            ' would be replaced later.
            If objNode.Attributes.GetNamedItem("oid") Is Nothing Then
                m_oid = objDocument.GetOID
            Else
                m_oid = objNode.Attributes.GetNamedItem("oid").Value
            End If
            If Not objNode.Attributes.GetNamedItem("Name") Is Nothing Then txtName = objNode.Attributes.GetNamedItem("Name").Value
            If Not objNode.Attributes.GetNamedItem("Status") Is Nothing Then Status = CInt(objNode.Attributes.GetNamedItem("Status").Value)
            If Not objNode.Attributes.GetNamedItem("Created") Is Nothing Then dtCreated = DateFromXML(objNode.Attributes.GetNamedItem("Created").Value)
            If Not objNode.Attributes.GetNamedItem("Modified") Is Nothing Then dtModified = DateFromXML(objNode.Attributes.GetNamedItem("Modified").Value)
            If Not objNode.Attributes.GetNamedItem("Draft") Is Nothing Then dtDraft = DateFromXML(objNode.Attributes.GetNamedItem("Draft").Value)
            If Not objNode.Attributes.GetNamedItem("Completed") Is Nothing Then dtCompleted = DateFromXML(objNode.Attributes.GetNamedItem("Completed").Value)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

End Class
