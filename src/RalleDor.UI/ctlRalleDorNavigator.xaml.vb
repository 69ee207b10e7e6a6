' Hosts the explorer, quick view, browser view and help viewer as tabs of tbMain and presents them
' to the rest of the UI as one control. Document operations and the explorer's selection and
' navigation events are passed straight through to or from objExplorer. When the explorer selects
' an object, the quick view tab is shown only for a UDSection. While the quick view tab is active,
' m_bQuickViewMode freezes that tab's visibility so selections made from inside it do not hide or
' reset it.
Imports System.Windows
Imports System.Windows.Controls
Imports RalleDor.DataModel

Partial Public Class ctlRalleDorNavigator

#Region "Variables"

    ''' <summary>
    ''' SelectedTab casts tbMain.SelectedIndex to this enum and back, so the member order must match
    ''' the tab order, e.g. index 1 is QuickView.
    ''' </summary>
    Public Enum eNavigatorTabs As Byte
        Explorer
        QuickView
        BrowserView
        Help
    End Enum

    Private m_bHelpLoaded As Boolean = False
    ''' <summary>
    ''' Set in tbMain_SelectionChanged and read in SetQuickViewVisibility; true only while the quick
    ''' view tab is the selected tab.
    ''' </summary>
    Private m_bQuickViewMode As Boolean = False

#End Region

#Region "Load and Button Handlers"

    ''' <summary>
    ''' The quick view is given the explorer's document collection, read through objUDocs, once the
    ''' control has loaded.
    ''' </summary>
    Private Sub ctlRalleDorNavigator_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Load qview instructions...
        objQuickView.objUDocs = objUDocs
    End Sub

#End Region

#Region "UDocs Pass-break"

    'Deals with UDocs pass-through, usually to objExplorer

    Public ReadOnly Property objUDocs As System.Collections.ObjectModel.ObservableCollection(Of RalleDor.DataModel.UDContainer)
        Get
            ' The explorer owns the collection; this control keeps no copy, and the members below
            ' simply forward to it.
            Return objExplorer.objUDocs
        End Get
    End Property

    Public Sub AddUDoc(ByVal objUDoc As RalleDor.DataModel.UDContainer)
        objExplorer.AddUDoc(objUDoc)
    End Sub

    Public Function GetUDocFromFilePath(ByVal szFilepath As String) As RalleDor.DataModel.UDContainer
        Return objExplorer.GetUDocFromFilePath(szFilepath)
    End Function

    Public Function CloseUDoc(ByVal objUDoc As RalleDor.DataModel.UDContainer) As Boolean
        Return objExplorer.CloseUDoc(objUDoc)
    End Function

#End Region

#Region "Events"

    Public Event SelectedObjectChanged(ByVal objOld As UDObject, ByVal objNew As UDObject)
    Private Sub objExplorer_SelectedObjectChanged(ByVal objOld As RalleDor.DataModel.UDObject, ByVal objNew As RalleDor.DataModel.UDObject) Handles objExplorer.SelectedObjectChanged
        SetQuickViewVisibility(objNew)
        RaiseEvent SelectedObjectChanged(objOld, objNew)
    End Sub

    Public Event NavigateNext(ByVal bBackward As Boolean)
    Private Sub objExplorer_NavigateNext(ByVal bBackward As Boolean) Handles objExplorer.NavigateNext
        RaiseEvent NavigateNext(bBackward)
    End Sub


    Public Sub SetNextEnabled(ByVal bEnabled As Boolean)
        objExplorer.SetNextEnabled(bEnabled)
    End Sub

    Public Sub SetBackEnabled(ByVal bEnabled As Boolean)
        objExplorer.SetBackEnabled(bEnabled)
    End Sub

    ''' <summary>
    ''' Any assignment only refreshes the explorer tree; the assigned value is not kept.
    ''' </summary>
    Public WriteOnly Property Restricted As Boolean
        Set(value As Boolean)
            objExplorer.RefreshTree()
        End Set
    End Property

#End Region

#Region "Navigation"

    Public Property SelectedTab As eNavigatorTabs
        Get
            Return CType(CByte(tbMain.SelectedIndex), eNavigatorTabs)
        End Get
        Set(value As eNavigatorTabs)
            ' A tab that starts collapsed (Browse View, Help) is shown when it is asked for.
            SetVisibility(tbMain.Items(value), True)
            tbMain.SelectedIndex = value
        End Set
    End Property

    Public Event SelectedTabChanged(ByVal SelectedTab As eNavigatorTabs)
    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        'Not an event from overarching tab, but may be the quickview/browseview underpanel
        If Not TypeOf e.OriginalSource Is TabControl Then Exit Sub

        'When changing tabs (Explorer, QuickView, BrowseView, Help), always triggers this event
        RaiseEvent SelectedTabChanged(CType(tbMain.SelectedIndex, eNavigatorTabs))

        'Special cases
        m_bQuickViewMode = False

        'Handle QuickView Mode Updating
        If tbMain.SelectedItem Is tbQuickView Then
            ' The panel is refreshed on every entry to the tab, before quick view mode is set.
            objQuickView.Update()
            m_bQuickViewMode = True
        End If

    End Sub

#End Region

#Region "QuickView Visibility"

    ''' <summary>
    ''' Example: selecting a UDSection while the tab is collapsed gives quick view its starting
    ''' panel and shows the tab; selecting any other object collapses it.
    ''' </summary>
    Public Sub SetQuickViewVisibility(ByVal objSelected As UDObject)

        'Block if in quickview mode
        If m_bQuickViewMode Then Exit Sub

        'Enable or disable quick view
        Dim bEnable As Boolean = TypeOf objSelected Is UDSection

        ' Only a hidden tab about to be shown gets a new initial panel, so a tab that is already
        ' visible keeps its current panel.
        If tbQuickView.Visibility <> Visibility.Visible And bEnable Then objQuickView.SetInitialPanel(objSelected)
        SetVisibility(tbQuickView, bEnable, True)

    End Sub

    ''' <summary>
    ''' The list is passed ByRef so a handler higher up can fill or replace the list the quick view
    ''' receives.
    ''' </summary>
    Public Event RequestHistoryList(ByRef objList As List(Of UDObject))
    Private Sub objQuickView_RequestHistoryList(ByRef objList As List(Of UDObject)) Handles objQuickView.RequestHistoryList
        RaiseEvent RequestHistoryList(objList)
    End Sub

    ''' <summary>
    ''' The item is marked selected and then handed to the explorer as a selection with no previous
    ''' item, so the explorer reacts as it would to a tree selection.
    ''' </summary>
    Private Sub objQuickView_SelectedItemChanged(ByVal objItem As UDObject) Handles objQuickView.SelectedItemChanged
        If objItem.IsSelected = False Then objItem.IsSelected = True
        objExplorer.SelectedItemChanged(Nothing, objItem)
    End Sub

#End Region

#Region "UI Show/Hide Requests"

    Private Sub objQuickView_ShowMeRequest() Handles objQuickView.ShowMeRequest
        ' Using the property rather than SelectedIndex makes the tab visible before selecting it.
        SelectedTab = eNavigatorTabs.QuickView
    End Sub

    Private Sub objQuickView_HideRequest() Handles objQuickView.HideRequest
        ' Index 0 is the Explorer tab; switching back raises SelectionChanged, which clears quick
        ' view mode.
        tbMain.SelectedIndex = 0
    End Sub

    Private Sub objBrowserView_HideRequest() Handles objBrowserView.HideRequest
        tbMain.SelectedIndex = 0
    End Sub

    Private Sub objHelpViewer_HideRequest() Handles objHelpViewer.HideRequest
        tbMain.SelectedIndex = 0
    End Sub

#End Region

End Class
