' Holds the writing part of a project: a top-level thought and an ordered tree of sections, plus a
' running word count and a per-day history of that count. Each route here that adds a section to
' this writing subscribes to the section's WordCountChanged event (AddSection, MoveChild from
' another parent, CopyObjectBefore and XML loading). Those deltas feed SubSectionWordCountChanged,
' which updates WordCount and objWordCountHistory. After each change to the list it raises a
' change for objChildren, the tree-facing view of the same collection as objSections.
' GetCompleteProse walks the tree depth-first and merges each section's FlowDocument into one
' document through m_objFDH. XMLWriteObject and ReadAllFromXML write and read the same element
' layout.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Windows
Imports RalleDor.Documents
Public Class UDWriting
    Inherits UDObject

    ''' <summary>
    ''' The writing's own thought, created with the label "Writing" and this object as owner; XML
    ''' loading reads into this instance instead of replacing it.
    ''' </summary>
    Private m_objThought As New UDThought("Writing", Me)
    ''' <summary>
    ''' Top-level sections in display and document order; subsections live in each UDSection's own
    ''' objSections.
    ''' </summary>
    Private m_objSections As New ObservableCollection(Of UDSection)

    ''' <summary>
    ''' Sets only the tree icons; unlike the other constructor it leaves the parent and name unset.
    ''' </summary>
    Sub New()
        txtTreeIcon = "/Classes/UDWriting/writing48.png"
        txtTreeIconSelected = "/Classes/UDWriting/writing_selected48.png"
    End Sub

    Sub New(ByVal objParent As UDContainer)
        m_objParent = objParent
        txtName = "Writing"
        txtTreeIcon = "/Classes/UDWriting/writing48.png"
        txtTreeIconSelected = "/Classes/UDWriting/writing_selected48.png"
    End Sub

    Overrides Property objThought As UDThought
        Get
            Return m_objThought
        End Get
        Set(value As UDThought)
            m_objThought = value
        End Set
    End Property

    Public Property objSections As ObservableCollection(Of UDSection)
        Get
            Return m_objSections
        End Get
        Set(value As ObservableCollection(Of UDSection))
            m_objSections = value
        End Set
    End Property

#Region "Manipulate objSubsections"

    'Deleting a subsection
    Public Sub DeleteSubSection(objSection As UDSection)
        ' Only an explicit Yes deletes; No and Cancel both leave the tree unchanged. The
        ' subsection list is cleared before the section itself is removed from this writing.
        If ProductMessageBox("Your are about to delete the section '" & objSection.txtName & "' and all subsections." & vbNewLine & vbNewLine & "Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
            objSection.objSections.Clear()
            m_objSections.Remove(objSection)
            NotifyPropertyChanged("objChildren")
        End If
    End Sub

    ''' <summary>
    ''' Adds a placeholder-named section next to objCaller, which must be a top-level section of
    ''' this writing, otherwise nothing happens. With bBefore the new section takes objCaller's
    ''' index and pushes objCaller down. Otherwise it goes at index+1, or is appended when objCaller
    ''' is last. For example, sections A, B, C with caller C and bBefore False give A, B, C, New.
    ''' </summary>
    Public Sub CreateSectionRelative(objCaller As UDSection, bBefore As Boolean, Optional objFDP As Windows.Documents.FlowDocument = Nothing)
        Dim iIndex As Integer = m_objSections.IndexOf(objCaller)
        If iIndex < 0 Then Exit Sub

        Dim objSection As UDSection = Nothing
        If bBefore Then
            objSection = AddSection(New UDSection("New Section", Me), iIndex)
        Else
            If iIndex < m_objSections.Count - 1 Then
                objSection = AddSection(New UDSection("New Section", Me), iIndex + 1)
            Else
                objSection = AddSection(New UDSection("New Section", Me))
            End If
        End If

        ' AddSection already prompts for a name because of the placeholder, and returns Nothing if
        ' that prompt is cancelled, hence the Nothing checks. Without objFDP, RenameMe is then
        ' called on the new section; with it, the document becomes the section's prose.
        If objFDP Is Nothing Then
            'now popup box automatically
            If Not objSection Is Nothing Then objSection.RenameMe()
        Else
            'if a fdp was supplied then assume rename was considered already
            If Not objSection Is Nothing Then objSection.objFDProse = objFDP
        End If
    End Sub

    Public Property WordCount As Integer

    ''' <summary>
    ''' Receives the deltas raised by subscribed sections and keeps WordCount as a running total.
    ''' For example, 1000 plus a change of -40 gives 960, which then overwrites or appends today's
    ''' history entry.
    ''' </summary>
    Friend Sub SubSectionWordCountChanged(iChange As Integer)
        WordCount = WordCount + iChange
        objWordCountHistory.TouchWithCount(WordCount)
    End Sub

#End Region

    ''' <summary>
    ''' Same collection instance as objSections; this is the name raised in change notifications
    ''' after the list is altered.
    ''' </summary>
    Public ReadOnly Property objChildren As ObservableCollection(Of UDSection)
        Get
            Return m_objSections
        End Get
    End Property

    ''' <summary>
    ''' Expands this node before descending, whereas CollapseAll collapses the sections first and
    ''' this node last.
    ''' </summary>
    Public Sub ExpandAll()
        Me.IsExpanded = True
        For Each objSection In m_objSections
            objSection.ExpandAll()
        Next
    End Sub

    Public Sub CollapseAll()
        For Each objSection In m_objSections
            objSection.CollapseAll()
        Next
        Me.IsExpanded = False
    End Sub

#Region "TreeView"
    ''' <summary>
    ''' Offers a single entry, which adds a new section.
    ''' </summary>
    Public Overrides Function GetContextMenu() As Controls.ContextMenu
        Dim contextMenu As New Controls.ContextMenu
        contextMenu.Items.Add(NewContextMenuItem("Add New Section", AddressOf AddNewSection, True))
        Return contextMenu
    End Function

    ''' <summary>
    ''' Generic tree hook. The new section is not selected, and Nothing comes back if the name
    ''' prompt is cancelled.
    ''' </summary>
    Public Overrides Function AddChild() As UDObject
        Return AddNewSection()
    End Function

    Public Function AddNewSection() As UDSection
        ' Appends without selecting; the other overloads select the new section.
        Return AddSection(New UDSection("New Section", Me), -1, False)
    End Function

    Public Function AddNewSection(ByVal szName As String) As UDSection
        Return AddSection(New UDSection(szName, Me))
    End Function

    Public Function AddNewSection(ByVal szName As String, ByVal szRTF As String) As UDSection
        Dim objSection As New UDSection(szName, Me)
        objSection.txtRTFProse = szRTF
        Return AddSection(objSection)
    End Function

    Public Function AddNewSection(ByVal szName As String, objFD As Windows.Documents.FlowDocument) As UDSection
        Dim objSection As New UDSection(szName, Me)
        objSection.objFDProse = objFD
        Return AddSection(objSection)
    End Function

    Public Function AddSection(objSection As UDSection, Optional iInsertBeforeIndex As Integer = -1, Optional bSelect As Boolean = True) As UDSection

        'Prompt do define Name if it is""
        If objSection.txtName = "" Or objSection.txtName = "New Section" Then
            Dim dlgName As New dlgObjectNameChange(objSection, False)
            dlgName.ShowDialog()
            If dlgName.Tag Is Nothing Then Return Nothing
        End If

        'get word-count changes
        AddHandler objSection.WordCountChanged, AddressOf SubSectionWordCountChanged

        ' -1 appends; any other value goes to Insert, so it must lie between 0 and the current
        ' count or Insert throws. The word-count handler is attached before either branch.
        If iInsertBeforeIndex = -1 Then
            m_objSections.Add(objSection)
        Else
            m_objSections.Insert(iInsertBeforeIndex, objSection)
        End If
        NotifyPropertyChanged("objChildren")

        If bSelect Then objSection.IsSelected = True

        Return objSection
    End Function

    'Adds a flat list of sections into the provided collection
    Public Sub AddSectionsToFlatCollection(ByRef objCol As ObservableCollection(Of UDObject))
        ' Each top-level section appends itself and its descendants as UDSection implements it;
        ' objCol is filled in place.
        For Each objSection As UDSection In m_objSections
            objSection.AddSectionsToFlatCollection(objCol)
        Next
    End Sub

    'Adds a flat list of sections into the provided collection starting with Writing.Thoughts, then Writing.sections.thoughts and so on
    Public Sub AddSectionThoughtsToFlatCollection(ByRef objCol As ObservableCollection(Of UDObject))
        For Each objSection As UDSection In m_objSections
            objSection.AddSectionThoughtsToFlatCollection(objCol)
        Next
    End Sub
#End Region

    ''' <summary>
    ''' Total replacements across all top-level sections, as each UDSection reports them; 0 when
    ''' there are no sections.
    ''' </summary>
    Public Function FindReplaceAll(szFind As String, szReplace As String, bCaseSensitive As Boolean) As Integer
        Dim iCount As Integer = 0
        For Each objSection As UDSection In m_objSections
            iCount = iCount + objSection.FindReplaceAll(szFind, szReplace, bCaseSensitive)
        Next
        Return iCount
    End Function

    '#4 - Some checking on prose delegate way: complete writing
    Public Function GetCompleteProse(Optional bObserveInclusions As Boolean = False, Optional bIncludeSectionTitle As Boolean = False) As Windows.Documents.FlowDocument
        ' Merges every top-level section, in order, into one new document. Each section after the
        ' first (iSection > 0) is preceded by a page break; subsections never are. With
        ' bIncludeSectionTitle, each section gets a 16pt bold title paragraph of its name, and
        ' that choice is handed down to subsections. Merge failures are summed and reported in a
        ' single message box once the whole tree is done, and the partial document is still
        ' returned.
        Dim objFDAll As New Windows.Documents.FlowDocument

        Dim iError As Integer = 0
        For iSection As Integer = 0 To m_objSections.Count - 1

            Dim objParaTitle As System.Windows.Documents.Paragraph = Nothing
            If bIncludeSectionTitle Then
                objParaTitle = GetTitleParagraph(m_objSections.Item(iSection).txtName, 16.0F, FontWeights.Bold)
            End If

            iError = iError + GetCompleteProseRecurse(m_objSections.Item(iSection), objFDAll, (iSection > 0), objParaTitle, bObserveInclusions)
        Next
        If iError > 0 Then ProductMessageBox("A problem occurred compiling your document", MsgBoxStyle.OkOnly, "RalleDor")

        Return objFDAll
    End Function

    '#4 - Some checking on prose delegate way: complete writing
    Private Function GetCompleteProseRecurse(ByRef objSection As UDSection, ByRef objFDAll As System.Windows.Documents.FlowDocument _
                                             , bInsertPageBreakBefore As Boolean, Optional objParaTitle As System.Windows.Documents.Paragraph = Nothing _
                                             , Optional bObserveInclusions As Boolean = False) As Integer
        Dim iError As Integer = 0

        'Merge section into total flowDoc
        If (Not bObserveInclusions) Or (bObserveInclusions And objSection.IsPublishIncluded) Then
            If Not m_objFDH.MergeFlowDocuments(objFDAll, objSection.objFDProse, bInsertPageBreakBefore, objParaTitle) Then
                'Record failures
                iError = iError + 1
                ' Names of failed sections are appended to m_objMergeFailSectionList, which is a
                ' field, so entries persist beyond this call.
                m_objMergeFailSectionList.Add(objSection.txtName)
            End If
        End If

        'recurse into sub sections
        For Each objSubSection As UDSection In objSection.objSections

            Dim objParaTitleSS As System.Windows.Documents.Paragraph = Nothing
            ' A subsection title is built only when its parent received one, so within one call
            ' either every merged section is titled or none is.
            If Not objParaTitle Is Nothing Then
                objParaTitleSS = GetTitleParagraph(objSubSection.txtName, 16.0F, FontWeights.Bold)
            End If

            iError = iError + GetCompleteProseRecurse(objSubSection, objFDAll, False, objParaTitleSS, bObserveInclusions)
        Next

        Return iError
    End Function

    Private Function GetTitleParagraph(szTitle As String, iFontSize As Single, objFontWeight As Windows.FontWeight) As System.Windows.Documents.Paragraph
        Dim objPara As New System.Windows.Documents.Paragraph
        objPara.FontSize = iFontSize
        objPara.FontWeight = objFontWeight
        objPara.Inlines.Add(szTitle)
        Return objPara
    End Function

    Public Function AddCroppedAsSubSection(objFDP As System.Windows.Documents.FlowDocument) As UDSection
        Dim objSection As UDSection = AddNewSection()
        If objSection Is Nothing Then Return Nothing
        objSection.objFDProse = objFDP
        ' Takes the first block whose plain text is longer than three characters as the section
        ' name, overriding the name entered at the prompt. For example, blocks "Ch." and "Chapter
        ' One" give "Chapter One". If no block qualifies, the prompted name stays.
        For Each objB As System.Windows.Documents.Block In objFDP.Blocks
            Dim objRange As New System.Windows.Documents.TextRange(objB.ContentStart, objB.ContentEnd)
            Dim szText As String = objRange.Text
            If szText.Length > 3 Then
                objSection.txtName = szText
                Exit For
            End If
        Next
        Return objSection
    End Function

#Region "Move / Copy"
    Public Function MoveChild(objSelected As UDSection, objBefore As UDSection)
        ' objBefore must be a top-level section of this writing; otherwise this returns False and
        ' nothing changes.
        If Not m_objSections.Contains(objBefore) Then Return False

        If m_objSections.Contains(objSelected) Then
            'Move its childs position in the parents collection
            MoveBefore(m_objSections, objSelected, objBefore)
        Else
            'Remove from other parent, with its word-count hookup
            Dim objOldParent As UDSection = TryCast(objSelected.objParent, UDSection)
            ' From another parent, objSelected is unhooked from that parent's word count (only
            ' when the parent is a UDSection), removed and refreshed there, then inserted before
            ' objBefore, reparented and hooked to this writing's total. Reading the insert index
            ' after the removal is harmless, because the old parent's collection is not this one.
            If objOldParent IsNot Nothing Then RemoveHandler objSelected.WordCountChanged, AddressOf objOldParent.SubSectionWordCountChanged
            objSelected.objParent.objSections.Remove(objSelected)
            objSelected.objParent.NotifyPropertyChanged("objChildren")
            'Add to this collection to the positioned before
            m_objSections.Insert(m_objSections.IndexOf(objBefore), objSelected)
            objSelected.objParent = Me
            AddHandler objSelected.WordCountChanged, AddressOf SubSectionWordCountChanged
        End If

        NotifyPropertyChanged("objChildren")
        ' Raised so that bindings on the moved node's selection refresh after it changes position.
        objSelected.NotifyPropertyChanged("IsSelected")

        Return True
    End Function


    ''' <summary>
    ''' Inserts a copy of objSelected before objBefore and selects the copy
    ''' </summary>
    ''' <param name="objSelected">Item to be copied</param>
    ''' <param name="objBefore">Item before which the copy is inserted</param>
    ''' <returns>False if objBefore is not in this collection, otherwise true</returns>
    Public Function CopyObjectBefore(objSelected As UDSection, objBefore As UDSection)
        If Not m_objSections.Contains(objBefore) Then Return False

        ' The clone is what gets inserted, reparented and hooked to the word count; the original
        ' stays where it was and is deselected.
        Dim objNewSection As UDSection = modMain.CloneSectionObject(objSelected)
        'Add to this collection to the positioned before
        m_objSections.Insert(m_objSections.IndexOf(objBefore), objNewSection)
        objNewSection.objParent = Me

        'get word-count changes
        AddHandler objNewSection.WordCountChanged, AddressOf SubSectionWordCountChanged

        NotifyPropertyChanged("objChildren")
        objSelected.IsSelected = False
        objNewSection.IsSelected = True

        objSelected.NotifyPropertyChanged("IsSelected")
        objNewSection.NotifyPropertyChanged("IsSelected")

        Return True
    End Function

#End Region

#Region "Serialize to / from XML"
    ''' <summary>
    ''' Writes a Writing element containing the thought, a Sections list of each top-level section,
    ''' and a WordCount element with Current and History attributes; ReadAllFromXML expects this
    ''' same layout.
    ''' </summary>
    Friend Overrides Sub XMLWriteObject(ByRef objTX As clsToXML)
        objTX.WriteStartElement("Writing")

        m_objThought.XMLWriteObject(objTX)

        objTX.WriteStartElement("Sections")
        For Each objSection As UDSection In m_objSections
            objSection.XMLWriteObject(objTX)
        Next
        objTX.WriteEndElement()

        'Also writing the word counts and history
        objTX.WriteStartElement("WordCount")
        objTX.WriteAttributeString("Current", WordCount)
        ' Uses clsWordCountHistory.ToString, whose format FromString parses back.
        objTX.WriteAttributeString("History", objWordCountHistory.ToString)
        objTX.WriteEndElement()

        objTX.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Rebuilds from objFX.objWritingNode, adding to the existing sections rather than replacing
    ''' them. Any exception, for example from a missing Sections or WordCount node, returns False,
    ''' and sections read before the failure remain added.
    ''' </summary>
    Friend Function ReadAllFromXML(ByRef objFX As clsFromXML) As Boolean
        Try
            Dim objXNWriting As System.Xml.XmlNode = objFX.objWritingNode
            Dim objXN As System.Xml.XmlNode

            '-----Thought------
            objXN = objXNWriting.SelectSingleNode("Thought")
            If Not objXN Is Nothing Then m_objThought.ReadFromXML(objXN)

            '-----Sections-----
            Dim objXNSections As System.Xml.XmlNode = objXNWriting.SelectSingleNode("Sections")
            For Each objXNSection As System.Xml.XmlNode In objXNSections.ChildNodes
                ' Child nodes with other names are ignored. A section is added only when its own
                ' ReadFromXML reports success, though it is subscribed to word-count changes
                ' before that.
                If objXNSection.Name = "Section" Then

                    Dim objSection As New UDSection("", Me)

                    'get word-count changes
                    AddHandler objSection.WordCountChanged, AddressOf SubSectionWordCountChanged

                    'read from XML automatically adds in all sub-classes
                    If objSection.ReadFromXML(objXNSection) Then objSections.Add(objSection)

                End If
            Next

            '-----WordCount------
            objXN = objXNWriting.SelectSingleNode("WordCount")
            ' Current is converted implicitly from the attribute string; the parsed history is
            ' appended to any entries already present.
            WordCount = objXN.Attributes("Current").Value
            objWordCountHistory.FromString(objXN.Attributes("History").Value)

            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "History"

    ''' <summary>
    ''' Per-day record of the total word count, touched on every change reported by a subscribed
    ''' section.
    ''' </summary>
    Public objWordCountHistory As New clsWordCountHistory

    Public Class clsWordCountHistory
        Public objHistory As New List(Of clsWordCountHistoryItem)
        ''' <summary>
        ''' Now is reduced to its date by formatting and re-parsing. If the last entry has that
        ''' date, its count is overwritten; otherwise a new entry is appended. For example, counts
        ''' 500 and then 650 on one day leave a single entry of 650, and a change on the next day
        ''' adds a second entry.
        ''' </summary>
        Public Sub TouchWithCount(ByVal iCount As Integer)
            'make sure time has no after-time (same day)
            Dim dtToday As Date = CDate(Now.ToString("yyyy-MM-dd"))
            If objHistory.Count > 0 Then
                If objHistory(objHistory.Count - 1).dtWhen = dtToday Then
                    objHistory(objHistory.Count - 1).iCount = iCount
                    Exit Sub
                End If
            End If
            objHistory.Add(New clsWordCountHistoryItem(dtToday, iCount))
        End Sub
        ''' <summary>
        ''' Each entry becomes its date as eight digits (year, month, day), a comma, the count and a
        ''' semicolon, including after the last entry; an empty history gives an empty string.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim szResult As String = ""
            For Each objItem As clsWordCountHistoryItem In objHistory
                szResult = szResult & objItem.dtWhen.ToString("yyyyMMdd") & "," & objItem.iCount & ";"
            Next
            Return szResult
        End Function
        Public Sub FromString(ByVal szHistory As String)
            ' Splitting on ';' leaves an empty trailing piece from the final separator, which the
            ' empty check skips. Characters 0–3, 4–5 and 6–7 of the first field become year, month
            ' and day. Any entry that fails to parse or convert is silently dropped, and parsed
            ' entries are appended, not merged.
            Dim aHistoryItems() As String = Split(szHistory, ";")
            For Each objItem In aHistoryItems
                Dim aHistoryItem() As String = Split(objItem, ",")
                If objItem = "" Then
                    'I suppose this happens when FromString was called on an empty string - just ignore
                Else
                    Try
                        Dim dtWhen As New Date(aHistoryItem(0).Substring(0, 4), aHistoryItem(0).Substring(4, 2), aHistoryItem(0).Substring(6, 2))
                        objHistory.Add(New clsWordCountHistoryItem(dtWhen, aHistoryItem(1)))
                    Catch ex As Exception
                    End Try
                End If
            Next
        End Sub
        Public Class clsWordCountHistoryItem
            ''' <summary>
            ''' Starts at DEFAULT_DATE, but the only constructor overwrites both fields.
            ''' </summary>
            Public dtWhen As Date = DEFAULT_DATE
            Public iCount As Integer = 0
            Sub New(dWhen As Date, Count As Integer)
                dtWhen = dWhen
                iCount = Count
            End Sub
        End Class
    End Class

#End Region

#Region "Matching Section Name"
    Private m_objMergeFailSectionList As New List(Of String)
    Private m_objFDH As New clsFlowDocumentHandler
#End Region

End Class
