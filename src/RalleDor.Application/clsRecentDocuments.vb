' Keeps the list of recently used documents, read from one delimited settings string in the
' constructor and shown to a WPF menu as an observable collection. Initialize asks listeners to
' reopen the entries flagged as open and drops any they could not open. Each entry's IsOpenBound
' toggle is passed up as a FileOpenRequest or FileCloseRequest event, while save, open and close
' notifications update or insert entries. The bound menu only sees membership changes after
' RefreshCollection swaps in a new collection, which most changing methods call.
Imports RalleDor.DataModel
Imports RalleDor.UI

Public Class clsRecentDocuments
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
    End Sub

    Private m_objRecentDocuments As New List(Of clsRecentDocument)

    Public Sub New()
        RecentDocumentsString = My.Settings.txtRecentDocuments
    End Sub
    ''' <summary>
    ''' A listener must set bOpened to True by reference. With no handler attached it stays False,
    ''' so every flagged entry is removed. Removal here skips the refresh, so the menu collection is
    ''' not rebuilt by this method.
    ''' </summary>
    Public Sub Initialize()
        Call BusyIndicator.ShowBusyIndicator(True, "Opening Documents", Nothing)
        Dim bOpened As Boolean
        ' ToArray takes a snapshot, so an entry that fails to open can be removed from the list
        ' without the next one being skipped.
        For Each objRD As clsRecentDocument In m_objRecentDocuments.ToArray
            bOpened = False
            If objRD.isOpen Then
                RaiseEvent FileInitialOpenRequest(objRD.FilePath, bOpened)
                If Not bOpened Then RemoveFromList(objRD.FilePath, False)
            End If
        Next
        Call BusyIndicator.ShowBusyIndicator(False, "", Nothing)
    End Sub

    Private _objList As System.Collections.ObjectModel.ObservableCollection(Of clsRecentDocument)

    Public Property objList As System.Collections.ObjectModel.ObservableCollection(Of clsRecentDocument)
        Get
            Return _objList
        End Get
        Set(value As System.Collections.ObjectModel.ObservableCollection(Of clsRecentDocument))
            _objList = value
        End Set
    End Property

    Private Const RECENT_DOCUMENTS_LIMIT As Integer = 20

    ''' <summary>
    ''' Builds a fresh collection each time instead of editing the old one. The objList setter
    ''' raises no PropertyChanged, so only the menu's ItemsSource, reassigned here, is updated
    ''' directly.
    ''' </summary>
    Private Sub RefreshCollection()
        Dim objNewList As New System.Collections.ObjectModel.ObservableCollection(Of clsRecentDocument)
        For Each objRD In m_objRecentDocuments
            objNewList.Add(objRD)
        Next
        objList = objNewList

        If objMenuItem IsNot Nothing Then objMenuItem.ItemsSource = objList
    End Sub

    ''' <summary>
    ''' Entries with an empty name or path are left out. Each saved entry ends with "~|", so two
    ''' entries give "A¬|date¬|1~|B¬|date¬|0~|". The trailing separator yields an empty last element
    ''' on Split, which the setter skips.
    ''' </summary>
    Public Property RecentDocumentsString As String
        Get
            Dim szRD As String = ""
            For Each objRD In m_objRecentDocuments
                If objRD.FileName = "" Or objRD.FilePath = "" Then
                Else
                    szRD += objRD.ComponentString & "~|"
                End If
            Next
            Return szRD
        End Get
        Set(value As String)
            ' Parsed entries are appended to the existing list, not swapped in. Any exception,
            ' such as a date that will not convert, ends parsing silently, but entries added
            ' before it are kept.
            Try
                Dim szDocs() As String = Split(value, "~|")

                For Each szDoc As String In szDocs
                    If szDoc = ""
                    Else
                        Dim objRD As New clsRecentDocument(szDoc)
                        If objRD.FileName = "" Or objRD.FilePath = "" Then
                        Else
                            AddHandler objRD.FileOpenRequest, AddressOf RecentDocumentFileOpenRequest
                            AddHandler objRD.FileCloseRequest, AddressOf RecentDocumentFileCloseRequest
                            m_objRecentDocuments.Add(objRD)
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' One list entry. IsOpenBound is the two-way binding point, and isOpen is the state the owner
    ''' sets.
    ''' </summary>
    Class clsRecentDocument
        Implements System.ComponentModel.INotifyPropertyChanged

        Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        Private Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(info))
        End Sub

        ''' <summary>
        ''' Format is path, LastModified and an open flag of 1 or 0, joined by "¬|". The date uses
        ''' the current culture's ToString and is converted back implicitly when read.
        ''' </summary>
        Public Property ComponentString As String
            Get
                Dim szComponents As String = FilePath & "¬|" & LastModified.ToString & "¬|"

                If m_isOpen Then Return szComponents & "1" Else Return szComponents & "0"
            End Get
            Set(value As String)
                Dim aszComponents() As String = Split(value, "¬|")
                FilePath = aszComponents(0)

                ' InStrRev gives the 1-based position of the last backslash, which is the 0-based
                ' index of the next character. For "C:\docs\a.few" it returns 8, and Substring(8)
                ' is "a.few". With no backslash it returns 0, and the whole path is kept.
                FileName = FilePath.Substring(InStrRev(FilePath, "\"))

                If aszComponents.Count > 1 Then LastModified = aszComponents(1)
                If aszComponents.Count > 2 Then
                    ' Only a flag above zero marks the entry open. A missing flag leaves it
                    ' closed.
                    If CInt(aszComponents(2)) > 0 Then
                        isOpen = True
                    End If
                End If
            End Set
        End Property

        Public Property FileName As String
        Public Property FilePath As String
        Public LastModified As DateTime
        Public Event FileOpenRequest(objSender As clsRecentDocument)
        Public Event FileCloseRequest(objSender As clsRecentDocument)

        Property isOpen As Boolean
            Get
                Return m_isOpen
            End Get
            Set(value As Boolean)
                m_isOpen = value
                ' Raises the change under IsOpenBound, because that is the property the UI binds
                ' to.
                NotifyPropertyChanged("IsOpenBound")
            End Set
        End Property

        Private Property m_isOpen As Boolean

        ''' <summary>
        ''' Setting this does not change m_isOpen. It only asks the owner to open or close the file.
        ''' The checkbox shows the new state once DocumentOpened or DocumentClosed sets isOpen.
        ''' </summary>
        Property IsOpenBound() As Boolean
            Get
                Return m_isOpen
            End Get
            Set(value As Boolean)
                If value = True Then
                    RaiseEvent FileOpenRequest(Me)
                Else
                    RaiseEvent FileCloseRequest(Me)
                End If

            End Set
        End Property

        Sub New(ByVal szComponents As String)
            ComponentString = szComponents
        End Sub

        ReadOnly Property Theme As clsTheme
            Get
                Return UI.modMain.objTheme
            End Get
        End Property
    End Class

    ''' <summary>
    ''' bOpened is passed by reference so a handler can report success back to Initialize.
    ''' </summary>
    Public Event FileInitialOpenRequest(ByVal szFilename As String, ByRef bOpened As Boolean)
    Public Event FileOpenRequest(objSender As clsRecentDocument, ByVal bTestExists As Boolean)

    Public Sub RecentDocumentFileOpenRequest(objSender As clsRecentDocument)
        ' Requests from entries always ask the receiver to check that the file exists.
        RaiseEvent FileOpenRequest(objSender, True)
    End Sub
    Public Event FileCloseRequest(ByVal objSender As clsRecentDocument)
    Public Sub RecentDocumentFileCloseRequest(objSender As clsRecentDocument)
        RaiseEvent FileCloseRequest(objSender)
    End Sub

    Public Sub DocumentSaved(ByVal objUDoc As UDContainer)
        Dim objRD As clsRecentDocument = GetAddToRecentDocuments(objUDoc)
        objRD.LastModified = Now

        ' Sorts newest first. The menu collection is not refreshed, so it keeps its previous order
        ' until the next refresh.
        Call m_objRecentDocuments.Sort(Function(x As clsRecentDocument, y As clsRecentDocument) y.LastModified.CompareTo(x.LastModified))
    End Sub
    Public Sub DocumentOpened(ByVal objUDoc As UDContainer)
        Dim objRD As clsRecentDocument = GetAddToRecentDocuments(objUDoc)
        ' A newly created entry already carries the open flag. This line matters for existing
        ' entries.
        objRD.isOpen = True
    End Sub
    Public Sub DocumentClosed(ByVal objUDoc As UDContainer)
        Dim objRD As clsRecentDocument = GetAddToRecentDocuments(objUDoc)
        objRD.isOpen = False
    End Sub
    Public Sub DocumentClosed(ByVal objRD As clsRecentDocument)
        objRD.isOpen = False
    End Sub

    ''' <summary>
    ''' Removes recent document if it exists 
    ''' </summary>
    Sub RemoveFromList(ByVal szFilePath As String, Optional ByVal bRefreshList As Boolean = True)
        Dim objRD As clsRecentDocument = Nothing

        For Each objItem In m_objRecentDocuments
            ' Matching ignores case and stops at the first hit. GetAddToRecentDocuments and
            ' SetAllClosed compare paths with case.
            If LCase(objItem.FilePath) = LCase(szFilePath) Then
                objRD = objItem
                Exit For
            End If
        Next

        If objRD Is Nothing Then Exit Sub

        m_objRecentDocuments.Remove(objRD)
        If bRefreshList Then RefreshCollection()
    End Sub

    Sub SetAllClosed(Optional szFilePathOmit = "")
        ' No refresh is needed, because each entry raises its own change notification through
        ' isOpen.
        For Each objRD In m_objRecentDocuments
            If objRD.FilePath <> szFilePathOmit Then
                objRD.isOpen = False
            End If
        Next
    End Sub
    Sub RemoveAllClosed()
        ' Iterates a snapshot so entries can be removed from the live list during the loop.
        For Each objRD In m_objRecentDocuments.ToArray
            If Not objRD.isOpen Then m_objRecentDocuments.Remove(objRD)
        Next
        RefreshCollection()
    End Sub

    Public Property objMenuItem As System.Windows.Controls.MenuItem
        Get
            Return _objMenuItem
        End Get
        Set(value As System.Windows.Controls.MenuItem)
            _objMenuItem = value
        End Set
    End Property
    Private _objMenuItem As System.Windows.Controls.MenuItem
    Public Sub BindToMenuItem(ByVal objMI As System.Windows.Controls.MenuItem)
        ' The menu is stored first so the refresh can assign the current list to it.
        objMenuItem = objMI
        RefreshCollection()
    End Sub

    Private Function GetAddToRecentDocuments(ByVal objUDoc As UDContainer) As clsRecentDocument
        For Each objRD In m_objRecentDocuments
            ' Path comparison is exact and case-sensitive, so paths differing only in case create
            ' separate entries.
            If objRD.FilePath = objUDoc.FilePath Then
                GetAddToRecentDocuments = objRD
                Exit Function
            End If
        Next
        Dim objNRD As New clsRecentDocument(objUDoc.FilePath & "¬|" & Now.ToString & "¬|1")
        AddHandler objNRD.FileOpenRequest, AddressOf RecentDocumentFileOpenRequest
        AddHandler objNRD.FileCloseRequest, AddressOf RecentDocumentFileCloseRequest
        ' New entries go to the front with the current time and the open flag. When the count
        ' passes 20, the tail is cut. With 21 entries, RemoveRange(20, 1) drops the last one.
        m_objRecentDocuments.Insert(0, objNRD)
        If m_objRecentDocuments.Count > RECENT_DOCUMENTS_LIMIT Then
            Call m_objRecentDocuments.RemoveRange(RECENT_DOCUMENTS_LIMIT, m_objRecentDocuments.Count - RECENT_DOCUMENTS_LIMIT)
        End If
        Call RefreshCollection()
        Return objNRD
    End Function

End Class
