' Shows and edits one UDProductivity item in three tabs: a word-count target with a progress graph
' (0), its thought (1) and zip backups (2). Assigning objItem binds every control from the item,
' and edits write back only after validation, redrawing the graph. The selected tab is kept in
' step with the item both ways: tab changes update bThoughtTabActive and raise AddToHistory, and
' the item's own events switch tabs. Backup actions build the zip path from the document name,
' append the saved document stream and refresh the listing. Restores from that listing are passed
' up through BackupRestored.
Imports System.IO
Imports System.Windows
Imports RalleDor.DataModel

''' <summary>
''' Interaction logic for ctlUDProductivity.xaml
''' </summary>
Partial Public Class ctlUDProductivity
    Const THOUGHTTAB As Integer = 1
    Const NO_TARGET = "[None]"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow whichever item was last assigned.
    ''' </summary>
    Private WithEvents m_objItem As UDProductivity
    Public Event AddToHistory(objItem As UDObject)

    ''' <summary>
    ''' The help page navigates only the first time its tab is shown in this control's lifetime.
    ''' </summary>
    Private m_bHelpLoaded As Boolean = False

    Public Property objItem() As UDProductivity
        Get
            Return m_objItem
        End Get
        Set(Value As UDProductivity)
            ' Value must not be Nothing, because BindControls reads its members straight away.
            m_objItem = Value
            BindControls()
        End Set
    End Property

    ''' <summary>
    ''' The tab is chosen first, so the SelectionChanged handler runs against the new item before
    ''' any field is filled in.
    ''' </summary>
    Private Sub BindControls()

        If m_objItem.bThoughtTabActive = True Then
            SetTabIndex(THOUGHTTAB)
        Else
            If m_objItem.bShowBackupPanel = True Then
                m_objItem.bShowBackupPanel = False ' This is a one-off request. We cannot set this until the item has been selected
                SetTabIndex(2)
            Else
                SetTabIndex(0)
            End If
        End If

        tbTitle.Text = "Progress - " & m_objItem.objDocument.txtName

        objThoughts.objThought = m_objItem.objThought
        objThoughts.Restricted = modMain.bRestricted

        If m_objItem.iTargetWordCount > 0 Then
            ' The target text must be set before CalculateTarget below, which reads it back from
            ' the box rather than from the item.
            txtTargetCount.Text = m_objItem.iTargetWordCount
        Else
            txtTargetCount.Text = NO_TARGET
        End If


        If m_objItem.dtTarget <> CDate(DEFAULT_DATE) Then  ' 1st Jan 2000 is flagged as "not set"
            dtTarget.SelectedDate = m_objItem.dtTarget
            ' With a count of 100 or more and a date at least a day ahead, this stores the same
            ' values again and calls SetChanged. A past date stays on screen but is not stored.
            CalculateTarget()
        Else
            dtTarget.SelectedDate = Nothing
        End If
        DrawGraph()

        SetupForBackupFile()

    End Sub

    Friend Sub PushToObject() Handles m_objItem.GiveMeYourDataRequest
        objThoughts.SyncToThoughtObject()
    End Sub

    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        ' SelectionChanged bubbles up from selectors inside the tabs, so only changes raised by
        ' tbMain itself are handled.
        If m_objItem Is Nothing Or e.Source IsNot tbMain Then Exit Sub

        m_objItem.bThoughtTabActive = (tbMain.SelectedIndex = THOUGHTTAB)

        ' Only the progress tab and the thought tab add to history. The backup and help tabs do
        ' not.
        If tbMain.SelectedIndex = 0 Then
            RaiseEvent AddToHistory(m_objItem)
        End If

        If tbMain.SelectedIndex = THOUGHTTAB Then
            RaiseEvent AddToHistory(m_objItem.objThought)
        End If

        If Me.tbMain.SelectedItem Is Me.tabHelp Then
            If m_bHelpLoaded Then Exit Sub
            m_bHelpLoaded = True

            objHelp.Navigate(Application.Current.MainWindow, False, "", "")

        End If

    End Sub

    Public Sub SetTabIndex(ByVal TabIndex As Short)
        tbMain.SelectedIndex = TabIndex
    End Sub

    Public Sub ShowThoughtTab()
        SetTabIndex(THOUGHTTAB)
    End Sub

    Public Sub ShowBackupTab()
        SetTabIndex(2)
    End Sub

    Private Sub DrawGraph()

        ' Errors while drawing are ignored and leave the previous graph on screen.
        Try
            objWritingProgress.Draw(m_objItem.objDocument, True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub txtTargetCount_LostFocus(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtTargetCount.LostFocus

        Try
            ' An empty box or "[None]" clears the stored target and redraws. The check at the next
            ' line then ends the handler.
            If txtTargetCount.Text.Length <= 0 OrElse txtTargetCount.Text = NO_TARGET Then
                m_objItem.iTargetWordCount = 0
                txtTargetCount.Text = NO_TARGET
                DrawGraph()
            End If

            If txtTargetCount.Text = NO_TARGET Then Exit Sub

            ' Text such as "42" is raised to "100" with a message. Zero is left as typed. Text
            ' that is not a number or too large makes CInt throw, which the Catch below absorbs.
            If CInt(txtTargetCount.Text) < 100 Then
                If CInt(txtTargetCount.Text) <= 0 Then
                    Exit Sub
                End If
                modMain.ProductMessageBox("The minimum word count you can target is 100. To help this has been set to 100", MsgBoxStyle.OkOnly, "RalleDor")
                txtTargetCount.Text = 100
            End If

            CalculateTarget()

        Catch ex As Exception

        End Try

        ' Reached only when the Try block runs to its end or throws. The Exit Sub paths above
        ' leave e.Handled unset.
        e.Handled = True

    End Sub

    Private Sub btDraw_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btDraw.Click

        If txtTargetCount.Text <> "" AndAlso txtTargetCount.Text <> NO_TARGET Then
            Try
                ' Only OverflowException is caught here. KeyUp strips everything but digits, so a
                ' very long digit string is the failure expected.
                If CInt(txtTargetCount.Text) < 100 Then
                    modMain.ProductMessageBox("The minimum word count you can target is 100. To help this has been set to 100", MsgBoxStyle.OkOnly, "RalleDor")
                    txtTargetCount.Text = 100
                End If
            Catch ex As OverflowException
                modMain.ProductMessageBox("The number of words is too large", MsgBoxStyle.OkOnly, "RalleDor")
                txtTargetCount.Focus()
                Exit Sub
            End Try
            If CInt(txtTargetCount.Text) <= 0 Then Exit Sub
        Else
            modMain.ProductMessageBox("Please set the number of words", MsgBoxStyle.OkOnly, "RalleDor")
            txtTargetCount.Focus()
            Exit Sub
        End If

        If dtTarget.SelectedDate IsNot Nothing Then
            ' The date must be at least a full day past the current time. At 10:00 on Monday,
            ' Tuesday's date fails and Wednesday's passes.
            If dtTarget.SelectedDate < DateAdd(DateInterval.Day, 1, Now) Then
                modMain.ProductMessageBox("You must set a date of some time in the future. To help, this has been defaulted to 30 days from today.", MsgBoxStyle.OkOnly, "RalleDor")
                dtTarget.SelectedDate = DateAdd(DateInterval.Day, 30, Now)
            End If
        Else
            modMain.ProductMessageBox("Please set the date", MsgBoxStyle.OkOnly, "RalleDor")
            dtTarget.Focus()
            Exit Sub
        End If

        CalculateTarget()

    End Sub

    Private Sub CalculateTarget()

        ' Uses the same guards as btDraw but without messages, so an invalid entry leaves the item
        ' unchanged.
        If txtTargetCount.Text = "" OrElse txtTargetCount.Text = NO_TARGET OrElse CInt(txtTargetCount.Text) < 100 Then Exit Sub

        If dtTarget.SelectedDate Is Nothing OrElse dtTarget.SelectedDate < DateAdd(DateInterval.Day, 1, Now) Then
            Exit Sub
        End If

        m_objItem.SetChanged()
        m_objItem.iTargetWordCount = CInt(txtTargetCount.Text)
        m_objItem.dtTarget = dtTarget.SelectedDate

        DrawGraph()

    End Sub

    Private Sub tbClear_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btClear.Click

        ' Restores the "not set" values that BindControls checks: a zero count and DEFAULT_DATE.
        m_objItem.iTargetWordCount = 0
        m_objItem.dtTarget = CDate(DEFAULT_DATE)
        txtTargetCount.Text = ""
        dtTarget.SelectedDate = Nothing
        DrawGraph()

    End Sub

    Private Sub txtTargetCount_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtTargetCount.KeyUp

        Dim strNewText As String = ""
        Dim iOldSelection As Integer = txtTargetCount.SelectionStart

        ' Keeps only digits, so "1a2b" becomes "12" and the caret moves to the end.
        For Each cDigit As Char In txtTargetCount.Text
            If Char.IsDigit(cDigit) Then strNewText = strNewText + cDigit
        Next

        If strNewText = "" Then
            txtTargetCount.Text = NO_TARGET
            ' "[None]" is selected so that the next digit typed replaces it.
            txtTargetCount.SelectAll()
        Else
            txtTargetCount.Text = strNewText
            txtTargetCount.SelectionStart = txtTargetCount.Text.Length
        End If

    End Sub

    Private Sub btBackupZipLocation_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btBackupZipLocation.Click

        Dim objBrowse As New clsBrowseForFile
        Dim strFolder As String

        strFolder = objBrowse.BrowseForFolder("Select a folder for your zip file", "")
        ' An empty result means no folder was chosen, so the stored backup path is kept.
        If strFolder = "" Then Exit Sub

        m_objItem.SetChanged()
        ' The zip is named after the document, so two documents backed up to the same folder get
        ' separate zips only if their names differ.
        m_objItem.txtBackupFile = strFolder & "\" & m_objItem.objDocument.txtName & ".zip"

        SetupForBackupFile()

    End Sub

    Private Sub SetupForBackupFile()

        tbProductivityTitle.Text = "Backup/Restore " & m_objItem.objDocument.txtName
        ' Backup Now is enabled only when a backup path exists.
        If m_objItem.txtBackupFile = "" Then
            modMain.SetVisibility(txtBackupZipFile, False, True)
            btBackupNow.IsEnabled = False
        Else
            txtBackupZipFile.Text = m_objItem.txtBackupFile
            modMain.SetVisibility(txtBackupZipFile, True, False)
            btBackupNow.IsEnabled = True
            GetZipContents()
        End If

    End Sub

    Private Sub GetZipContents()
        ' A path that has been chosen but not yet written leaves the contents list as it was.
        If File.Exists(m_objItem.txtBackupFile) = False Then Exit Sub

        objBackupContents.SetList(m_objItem.txtBackupFile)
    End Sub

    Private Sub btBackupNow_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btBackupNow.Click

        ' Checks that the zip's folder exists, so a missing drive is reported before any write is
        ' attempted.
        If modZip.ZipDoesZipFileFolderExist(m_objItem.txtBackupFile) = False Then
            modMain.ProductMessageBox("Your backup file cannot be found. Do you need to connect a removable drive or memory stick?", MsgBoxStyle.OkOnly, "RalleDor")
            Exit Sub
        End If

        BusyIndicator.ShowBusyIndicator(True, "Backing up", Nothing)
        ' Adds the current in-memory save of the document to the zip, then relists its contents.
        modZip.ZipAddStreamToDocumentBackup(m_objItem.txtBackupFile, m_objItem.objDocument.SaveToMemoryStream)
        GetZipContents()
        BusyIndicator.ShowBusyIndicator(False, "", Nothing)
    End Sub

    Public Event BackupRestored(ByVal objUDC As UDContainer)

    Private Sub objBackupContents_BackupRestored(objUDC As UDContainer) Handles objBackupContents.BackupRestored
        RaiseEvent BackupRestored(objUDC)
    End Sub

    ''' <summary>
    ''' Clearing the request returns to the progress tab, even if the backup tab was showing.
    ''' </summary>
    Private Sub m_objItem_ActivateThoughtTabRequest(ByVal bActive As Boolean) Handles m_objItem.ActivateThoughtTabRequest
        If bActive Then
            Me.SetTabIndex(THOUGHTTAB)
        Else
            Me.SetTabIndex(0)
        End If
    End Sub

    Private Sub m_objItem_ShowBackupPanel() Handles m_objItem.ShowBackupPanel
        SetTabIndex(2)
    End Sub

End Class
