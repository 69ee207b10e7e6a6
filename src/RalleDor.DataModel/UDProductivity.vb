' Holds the milepost collection together with a word-count target, a target date and a backup file
' path, and saves and restores them under one Productivity XML element. The embedded thought
' canvas is written first inside that element and read back from its Thought child. Writing and
' reading must therefore agree on the element names Thought, Target and Backup. Mileposts are
' created from the context menu through AddChild, which appends the new milepost, notifies the
' tree and selects it. EvokeBackupPanel either raises ShowBackupPanel at once or, when this object
' is not yet selected, records the request in bShowBackupPanel and selects it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Xml

Public Class UDProductivity : Inherits UDObjectCollection

    ''' <summary>
    ''' The thought is owned by this collection, which is set as its parent. It is saved and loaded
    ''' as part of this element.
    ''' </summary>
    Private m_objThought As New UDThought("Productivity", Me)

    '// Targets
    Public iTargetWordCount As Integer
    ''' <summary>
    ''' DEFAULT_DATE means no target date, and saving checks for that value.
    ''' </summary>
    Public dtTarget As Date = DEFAULT_DATE
    Public txtBackupFile As String = ""
    ''' <summary>
    ''' EvokeBackupPanel sets this when the panel is requested before this object is selected;
    ''' nothing in this class clears it.
    ''' </summary>
    Public bShowBackupPanel As Boolean = False
    Public Event ShowBackupPanel()

    ''' <summary>
    ''' This parameterless constructor leaves the parent and name unset and only sets the icons and
    ''' the child type.
    ''' </summary>
    Public Sub New()
        txtTreeIcon = "/Classes/UDProductivity/mileposts48.png"
        txtTreeIconSelected = "/Classes/UDProductivity/mileposts48.png"
        ChildType = eChildType.Milepost
    End Sub
    Public Sub New(ByVal objParent As UDContainer)
        m_objParent = objParent
        txtName = "Productivity"
        txtTreeIcon = "/Classes/UDProductivity/mileposts48.png"
        txtTreeIconSelected = "/Classes/UDProductivity/mileposts48.png"
        ChildType = eChildType.Milepost
    End Sub

    Public Overrides Property objThought As UDThought
        Get
            Return m_objThought
        End Get
        Set(value As UDThought)
            m_objThought = value
        End Set
    End Property

    Public Overrides Function GetContextMenu() As ContextMenu
        Dim m As New ContextMenu

        m.Items.Add(NewContextMenuItem("Add New Milepost", AddressOf AddChild, True))
        m.Items.Add(NewContextMenuItem("Add New Folder", AddressOf AddFolder, True))

        Return m
    End Function

    Public Overrides Function AddChild() As UDObject
        Dim objMilepost As New UDMilepost("New Milepost", Me)
        Me.objChildren.Add(objMilepost)


        ' The collection is notified before the new milepost is selected, so the tree already
        ' holds the item when the selection changes.
        NotifyPropertyChanged("objChildren")
        objMilepost.IsSelected = True


        Return objMilepost
    End Function

    Public Sub EvokeBackupPanel()
        If IsSelected = True Then
            RaiseEvent ShowBackupPanel()
        Else
            ' The request is recorded before selecting, so code that reacts to the selection can
            ' see that the panel is wanted.
            bShowBackupPanel = True
            IsSelected = True
        End If

    End Sub

#Region "XML"

    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)

        objTX.WriteStartElement("Productivity")

        '// Thought
        m_objThought.XMLWriteObject(objTX)

        '// Targets
        If (iTargetWordCount > 100) And (dtTarget <> CDate(DEFAULT_DATE)) Then

            ' A target is written only when the word count is over 100 and a date is set. For
            ' example, 80 words with a date, or 500 words with DEFAULT_DATE, writes no Target
            ' element, so that target is gone after reloading.
            objTX.WriteStartElement("Target")
            objTX.WriteAttributeString("WordCount", iTargetWordCount)
            objTX.WriteAttributeString("Date", DateToXML(dtTarget))
            objTX.WriteEndElement()
        End If
        ' An empty path means no backup file, so the Backup element is left out.
        If txtBackupFile <> "" Then
            objTX.WriteStartElement("Backup")
            objTX.WriteAttributeString("File", txtBackupFile)
            objTX.WriteEndElement()
        End If

        objTX.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Reads from the Productivity node that clsFromXML has already found. Missing Thought, Target
    ''' or Backup children are skipped. A Target or Backup element without its attribute, or a
    ''' non-numeric WordCount, throws, and the method returns False. Fields read before the failure
    ''' keep their new values, and later sections are skipped.
    ''' </summary>
    Friend Function ReadAllFromXML(ByRef objFX As clsFromXML) As Boolean
        Try
            '// Get root node
            Dim objNodeProductivity As XmlNode = objFX.objProductivityNode

            '// Thought
            Dim objNodeThought As XmlNode = objNodeProductivity.SelectSingleNode("Thought")
            If objNodeThought IsNot Nothing Then
                m_objThought.ReadFromXML(objNodeThought)
            End If

            '// Targets
            Dim objNodeGoals As XmlNode = objNodeProductivity.SelectSingleNode("Target")
            If objNodeGoals IsNot Nothing Then
                iTargetWordCount = CInt(objNodeGoals.Attributes("WordCount").Value)
                dtTarget = DateFromXML(objNodeGoals.Attributes("Date").Value)
            End If

            '// Backup file
            Dim objNodeBackup As XmlNode = objNodeProductivity.SelectSingleNode("Backup")
            If objNodeBackup IsNot Nothing Then

                txtBackupFile = objNodeBackup.Attributes("File").Value

            End If


            Return True


        Catch ex As Exception
            Return False
        End Try


    End Function

#End Region

End Class
