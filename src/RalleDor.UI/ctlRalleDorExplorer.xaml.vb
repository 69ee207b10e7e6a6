' Hosts a navigator tree (objExplorer) beside a detail pane (objDetailContainer) in a two-column
' grid. Document operations are passed through to the navigator. A selection in the navigator is
' copied into the detail pane, raised again to the host, and recorded in a back/forward history of
' at most 20 objects. Back and forward steps re-select the stored objects while a flag keeps those
' selections from being recorded again. The splitter width is saved in user settings separately
' for each navigator tab and restored when that tab is chosen.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports RalleDor.DataModel
Imports RalleDor.Documents

Public Class ctlRalleDorExplorer

    Public Event SelectedObjectChanged(ByVal objOld As UDObject, ByVal objNew As UDObject)

    Private Const HISTORY_MAXSIZE As Integer = 20
    ''' <summary>
    ''' Newest entry is at index 0; m_iHistoryPointer is the index of the entry now shown, so going
    ''' back raises it and going forward lowers it.
    ''' </summary>
    Private m_objHistory As New List(Of UDObject)
    Private m_iHistoryPointer As Integer = 0
    ''' <summary>
    ''' True while a history step re-selects items, so the SelectedObjectChanged it triggers does
    ''' not push that item onto the history.
    ''' </summary>
    Private m_bHistoryNavigate As Boolean

    Public ReadOnly Property objUDocs() As List(Of UDContainer)
        Get
            ' A new list is built on each call, so callers can change it without altering the
            ' navigator's own collection.
            Dim objList As New List(Of UDContainer)

            For Each objUDoc As UDContainer In objExplorer.objUDocs
                objList.Add(objUDoc)
            Next

            Return objList
        End Get
    End Property

    Public Property Restricted As Boolean
        Get
            Return bRestricted
        End Get
        Set(value As Boolean)
            ' The setting is pushed to both the detail pane and the navigator so the two stay in
            ' the same mode.
            bRestricted = value
            Dim objRC As New DataModel.clsRestrictedConveyor(value)
            objDetailContainer.Restricted = value
            objExplorer.Restricted = value
        End Set
    End Property

    Public Sub AddUDoc(objUDoc As UDContainer)
        objExplorer.AddUDoc(objUDoc)
    End Sub

    Public Function GetUDocFromFilePath(szFilepath As String) As UDContainer
        Return objExplorer.GetUDocFromFilePath(szFilepath)
    End Function

    Public Function CloseUDoc(objUDoc As UDContainer) As Boolean
        Return objExplorer.CloseUDoc(objUDoc)
    End Function

    Public Function IsDocumentOpen(szFilePath) As Boolean
        For Each objUDoc As UDContainer In objExplorer.objUDocs
            ' Paths are compared without regard to letter case, so "C:\A.x" and "c:\a.X" count as
            ' the same open document.
            If LCase(objUDoc.FilePath) = LCase(szFilePath) Then Return True
        Next
        Return False
    End Function

    Public Sub SetStatics(ByVal objGlobalTheme As clsTheme, ByVal szWebsite As String)
        objTheme = objGlobalTheme
        txtWebsite = szWebsite
    End Sub

    Public Sub SetLicense(ByVal szLicense As String)
        txtLicenseCode = szLicense
    End Sub

    Public Sub SetResetTips(bReset As Boolean)
        If bReset Then
            objTips.SetAllOff()
        Else
            objTips.SetAllOn()
        End If
        ' The tip change is written to user settings at once rather than waiting for the
        ' application to close.
        My.Settings.Save()
    End Sub

    Private Sub ctlRalleDorExplorer_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The explorer width is used on load whatever tab is active; other tabs get their widths
        ' only when SelectedTabChanged fires.
        grdMain.ColumnDefinitions(0).Width = New GridLength(My.Settings.iExplorerWidth)
    End Sub

    Private Sub objExplorer_SelectedObjectChanged(objOld As Object, objNew As Object) Handles objExplorer.SelectedObjectChanged
        objSelectedItem = objNew
        objDetailContainer.objItem = objNew

        RaiseEvent SelectedObjectChanged(objOld, objNew)

        ' With the thought tab active the thought is recorded instead of its owner, so stepping
        ' back later reopens that tab.
        If objNew.bThoughtTabActive Then
            AddToHistory(objNew.objThought)
        Else
            AddToHistory(objNew)
        End If
    End Sub

    Private Sub objDetailContainer_BackupRestored(objUDC As RalleDor.DataModel.UDContainer) Handles objDetailContainer.BackupRestored
        AddUDoc(objUDC)
    End Sub

    Private Sub AddToHistory(ByVal objItem As UDObject) Handles objDetailContainer.AddToHistory
        If m_bHistoryNavigate Then Exit Sub

        ' After going back, the entries ahead of the pointer are dropped before the new front
        ' entry is placed, so the item shown is at index 0.
        If m_iHistoryPointer > 0 Then
            m_objHistory.RemoveRange(0, m_iHistoryPointer)
            m_iHistoryPointer = 0
        End If

        ' A repeated item is moved to the front rather than listed twice.
        If m_objHistory.Contains(objItem) Then
            m_objHistory.Remove(objItem)
        End If

        m_objHistory.Insert(0, objItem)

        ' Entries past the 20th are trimmed from the oldest end.
        While m_objHistory.Count > HISTORY_MAXSIZE
            m_objHistory.RemoveAt(HISTORY_MAXSIZE)
        End While

        ' With one entry there is nothing to go back to, so Back stays as it was.
        If m_objHistory.Count > 1 Then
            objExplorer.SetBackEnabled(True)
        End If
    End Sub

    Private Sub TreeNavigateNext(bBackward As Boolean) Handles objExplorer.NavigateNext
        If bBackward Then
            ' Example: history [C,B,A] at pointer 0; Back moves to 1 and shows B, Back again moves
            ' to 2 and shows A and disables Back. Adding D then removes C and B, giving [D,A].
            m_iHistoryPointer += 1

            If m_iHistoryPointer < m_objHistory.Count Then
                Dim objItem As UDObject = m_objHistory(m_iHistoryPointer)
                m_bHistoryNavigate = True

                BusyIndicator.SetBusy(True)

                If objItem IsNot objSelectedItem Then
                    objItem.IsSelected = True
                End If

                ' A thought is stored in history in place of its parent when the thought tab was
                ' active, so restoring it selects the parent and reopens that tab. A free thought
                ' is a tree item of its own and is restored as one.
                If TypeOf objItem Is UDThought AndAlso Not TypeOf objItem.objParent Is UDThoughts Then
                    If objItem.objParent IsNot objSelectedItem Then
                        objItem.objParent.IsSelected = True
                    End If
                    objItem.objParent.ActivateThoughtTab(True)
                Else
                    If objItem IsNot objSelectedItem Then
                        objItem.IsSelected = True
                    End If
                    objItem.ActivateThoughtTab(False)
                End If

                BusyIndicator.SetBusy(False)

                objExplorer.SetNextEnabled(True)
                m_bHistoryNavigate = False
            Else
                ' Stepping past the oldest entry clamps the pointer back to the last index and
                ' selects nothing.
                m_iHistoryPointer = m_objHistory.Count - 1
            End If

            If m_iHistoryPointer >= m_objHistory.Count - 1 Then
                objExplorer.SetBackEnabled(False)
            End If

        Else
            ' Forward lowers the pointer toward the newest entry at index 0; going below 0 is
            ' clamped back to 0.
            m_iHistoryPointer -= 1

            If m_iHistoryPointer >= 0 Then
                Dim objItem As UDObject = m_objHistory(m_iHistoryPointer)
                m_bHistoryNavigate = True

                BusyIndicator.SetBusy(True)

                If objItem IsNot objSelectedItem Then
                    objItem.IsSelected = True
                End If

                If TypeOf objItem Is UDThought AndAlso Not TypeOf objItem.objParent Is UDThoughts Then
                    If objItem.objParent IsNot objSelectedItem Then
                        objItem.objParent.IsSelected = True
                    End If

                    objItem.objParent.ActivateThoughtTab(True)

                Else
                    If objItem IsNot objSelectedItem Then
                        objItem.IsSelected = True
                    End If
                    objItem.ActivateThoughtTab(False)
                End If

                BusyIndicator.SetBusy(False)

                objExplorer.SetBackEnabled(True)
                m_bHistoryNavigate = False
            Else
                m_iHistoryPointer = 0
            End If

            ' At index 0 the newest entry is shown, so there is nothing further forward.
            If m_iHistoryPointer = 0 Then
                objExplorer.SetNextEnabled(False)
            End If

        End If
    End Sub


    Private Sub grdSplitter_DragCompleted(sender As Object, e As System.Windows.Controls.Primitives.DragCompletedEventArgs) Handles grdSplitter.DragCompleted
        ' The width is stored under the active tab; any tab other than Explorer or BrowserView
        ' uses the QuickView setting.
        Select Case objExplorer.SelectedTab
            Case ctlRalleDorNavigator.eNavigatorTabs.Explorer
                My.Settings.iExplorerWidth = grdMain.ColumnDefinitions(0).Width.Value
            Case ctlRalleDorNavigator.eNavigatorTabs.BrowserView
                My.Settings.iBrowserViewWidth = CInt(grdMain.ColumnDefinitions(0).Width.Value)
            Case Else
                My.Settings.iQuickViewWidth = grdMain.ColumnDefinitions(0).Width.Value
        End Select
    End Sub

    Private Sub objExplorer_SelectedTabChanged(SelectedTab As ctlRalleDorNavigator.eNavigatorTabs) Handles objExplorer.SelectedTabChanged
        If SelectedTab = ctlRalleDorNavigator.eNavigatorTabs.Explorer Then
            ' Restores the width last saved for the newly chosen tab by grdSplitter_DragCompleted.
            grdMain.ColumnDefinitions(0).Width = New GridLength(My.Settings.iExplorerWidth)
        ElseIf SelectedTab = ctlRalleDorNavigator.eNavigatorTabs.BrowserView Then
            grdMain.ColumnDefinitions(0).Width = New GridLength(My.Settings.iBrowserViewWidth)
        Else
            grdMain.ColumnDefinitions(0).Width = New GridLength(My.Settings.iQuickViewWidth)
        End If
    End Sub

    Private Sub objExplorer_RequestHistoryList(ByRef objList As List(Of UDObject)) Handles objExplorer.RequestHistoryList
        ' The live history list itself is handed back, not a copy, so changes made through it
        ' affect the history this control keeps.
        objList = m_objHistory
    End Sub

    Public Sub SetNullDetail()
        ' Clears the detail pane without changing the navigator's selection or the history.
        objDetailContainer.objItem = Nothing
    End Sub

End Class
