' Shows one writing item in a tabbed view: a list of its sections with an "Add New" entry, a
' thoughts editor, a help page, a compiled-prose review, and two charts. Assigning objItem
' rebuilds the view through BindControls, which also starts a 200 ms timer so that DrawGraphs
' draws the pie and progress charts after the bind, on the UI thread. The selected tab is stored
' back on the item so a later bind reopens it. Choosing the main tab or the thought tab raises
' AddToHistory.
Imports RalleDor.DataModel
Imports System.Windows.Media
Imports System.Windows.Documents

Public Class ctlUDWriting
    Inherits system.windows.controls.usercontrol

    Const THOUGHTTAB As Integer = 1

    ''' <summary>
    ''' WithEvents lets the Handles clauses below listen to the item's requests for data and for a
    ''' tab change.
    ''' </summary>
    Private WithEvents m_objItem As UDWriting
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new timer moves the Elapsed handler to it, and
    ''' assigning Nothing detaches it.
    ''' </summary>
    Private WithEvents m_objGraphTimer As Timers.Timer
    Public Event AddToHistory(ByVal objItem As UDObject)
    Private Delegate Sub m_objGraphTimer_ElapsedDelegate()
    ''' <summary>
    ''' Set once the help tab has navigated, so later visits to that tab reuse the loaded page.
    ''' </summary>
    Dim m_bHelpLoaded As Boolean = False

#Region "Base Object Stuff"

    Public Property objItem() As UDObject
        Set(ByVal value As UDObject)
            Me.m_objItem = value
            ' Rebind stuff
            BindControls()
        End Set
        Get
            Return Me.m_objItem
        End Get
    End Property

    Private Sub BindControls()

        If Me.m_objItem Is Nothing Then Exit Sub

        ' Start by showing the list of book texts
        If Me.m_objItem.bThoughtTabActive = True Then
            ' SetTabIndex changes SelectedIndex, so tbMain_SelectionChanged runs and can raise
            ' AddToHistory while the view is binding.
            SetTabIndex(THOUGHTTAB)
        Else
            Me.SetTabIndex(0)
        End If

        ' The list is rebuilt from scratch on each bind, and the "Add New" entry always comes
        ' last.
        Me.spWriting.Children.Clear()
        Dim objListItem As ctlListViewItem
        With Me.m_objItem
            For Each objSection As udsection In .objSections
                Dim objListViewItem As New ctlSectionListItem(objSection)
                objListViewItem.Foreground = New SolidColorBrush(Colors.Black)
                spWriting.Children.Add(objListViewItem)
            Next
            objListItem = New ctlListViewItem("Add New", Me.m_objItem)
            objListItem.HorizontalAlignment = Windows.HorizontalAlignment.Left
            AddHandler objListItem.AddItemSelected, AddressOf AddNewCallback
            spWriting.Children.Add(objListItem)
        End With

        Me.tbTitle.Text = "Writing - " & Me.m_objItem.objDocument.txtName

        Me.objThoughts.objThought = Me.m_objItem.objThought
        Me.objThoughts.Restricted = bRestricted

        ' Calculate graphs
        ' DrawGraphs may drop the field on the timer thread at any moment, so a copy is stopped.
        Dim objOldTimer As Timers.Timer = Me.m_objGraphTimer
        If objOldTimer IsNot Nothing Then
            objOldTimer.Stop()
            objOldTimer.Dispose()
        End If
        Me.m_objGraphTimer = New Timers.Timer(200)
        Me.m_objGraphTimer.Enabled = True
        Me.m_objGraphTimer.Start()

    End Sub

    Private Sub AddNewCallback(ByVal m_objParentGroup As UDObject)

        Dim objNewChild As udobject = m_objParentGroup.AddChild

        If objNewChild Is Nothing Then Exit Sub

        ' The property change is raised on the bound item, not on the parent that received the
        ' child.
        Me.m_objItem.NotifyPropertyChanged("objChildren")

        objNewChild.IsSelected = True

    End Sub

    ''' <summary>
    ''' Runs twice for each bind. The first call comes on the timer thread, disables and drops the
    ''' timer so it fires only once, and then queues itself on the dispatcher. The second call, on
    ''' the UI thread, does the drawing.
    ''' </summary>
    Private Sub DrawGraphs() Handles m_objGraphTimer.Elapsed

        If Me.m_objGraphTimer IsNot Nothing Then
            Me.m_objGraphTimer.Enabled = False
            Me.m_objGraphTimer = Nothing

        End If

        If Me.Dispatcher.Thread.ManagedThreadId = System.Threading.Thread.CurrentThread.ManagedThreadId Then
            BusyIndicator.SetBusy(True)
            With Me.m_objItem
                objWritingPie.Draw(.objSections, .objDocument.txtName, .WordCount)
            End With

            ' False is passed as bShowTarget, so the progress chart here shows only the actual
            ' line.
            Me.objWritingProgress.Draw(Me.m_objItem.objDocument, False)
            BusyIndicator.SetBusy(False)
        Else
            ' Must be on the UI thread if we are to Not encounter an exception
            Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.Normal, New m_objGraphTimer_ElapsedDelegate(AddressOf DrawGraphs))
        End If

    End Sub

    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        Me.objThoughts.SyncToThoughtObject()
    End Sub

    Private Sub objThoughts_HasChanged() Handles objThoughts.HasChanged
        m_objItem.SetChanged()
    End Sub

    Public WriteOnly Property Restricted() As Boolean
        Set(ByVal value As Boolean)
            BindControls()

        End Set
    End Property


#End Region

    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged

        ' SelectionChanged also bubbles up from selectors inside the tabs, so only events raised
        ' by tbMain itself are handled.
        If Me.m_objItem Is Nothing Or e.Source IsNot tbMain Then Exit Sub

        ' Stored on the item so BindControls reopens the same tab.
        Me.m_objItem.bThoughtTabActive = tbMain.SelectedIndex = THOUGHTTAB

        If tbMain.SelectedIndex = 0 Then
            RaiseEvent AddToHistory(Me.m_objItem)
        End If

        If tbMain.SelectedIndex = THOUGHTTAB Then
            RaiseEvent AddToHistory(Me.m_objItem.objThought)
        End If

        If tbMain.SelectedItem Is tabHelp Then
            If m_bHelpLoaded Then Exit Sub
            m_bHelpLoaded = True
            Me.objHelp.Navigate(windows.application.current.mainwindow, False, "", "")
            Exit Sub
        End If

    End Sub

    Public Sub SetTabIndex(ByVal TabIndex As Int16)

        tbMain.SelectedIndex = TabIndex

    End Sub

    Sub ShowThoughtTab()
        Me.SetTabIndex(THOUGHTTAB)
    End Sub

    ''' <summary>
    ''' The prose is compiled again on every click on the review tab header. If the result is
    ''' Nothing, the review keeps its earlier content.
    ''' </summary>
    Private Sub tbReview_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles tbReview.PreviewMouseLeftButtonDown

        BusyIndicator.ShowBusyIndicator(True, "Compiling", Nothing)
        Dim objFD As FlowDocument = Me.m_objItem.GetCompleteProse(False, False)
        BusyIndicator.ShowBusyIndicator(False, "", Nothing)
        If objFD Is Nothing Then Exit Sub
        Me.objReview.SetDetails("Complete Prose", Me.m_objItem.objDocument.txtName, objFD)

    End Sub

    Private Sub m_objItem_ActivateThoughtTabRequest(bActive As Boolean) Handles m_objItem.ActivateThoughtTabRequest
        If bActive Then
            Me.SetTabIndex(THOUGHTTAB)
        Else
            Me.SetTabIndex(0)
        End If
    End Sub

    ''' <summary>
    ''' Each wheel notch moves the zoom by 0.05 and clamps it to the slider range. For example, 1.98
    ''' with a maximum of 2.0 gives 2.03, which fails the test, so the value is set to 2.0. A Delta
    ''' of zero takes the zoom-out branch.
    ''' </summary>
    Private Sub tabMain_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Input.MouseWheelEventArgs) Handles tabMain.MouseWheel

        Const dStepSize As Double = 0.05
        ' Zoom in or out
        If e.Delta > 0 Then
            If Me.sldZoom.Value + dStepSize < Me.sldZoom.Maximum Then
                Me.sldZoom.Value = Me.sldZoom.Value + dStepSize
            Else
                Me.sldZoom.Value = Me.sldZoom.Maximum
            End If
        Else
            If Me.sldZoom.Value - dStepSize > Me.sldZoom.Minimum Then
                Me.sldZoom.Value = Me.sldZoom.Value - dStepSize
            Else
                Me.sldZoom.Value = Me.sldZoom.Minimum
            End If
        End If

        ' Marking the event handled stops the wheel from also scrolling the parent.
        e.Handled = True

    End Sub

End Class
