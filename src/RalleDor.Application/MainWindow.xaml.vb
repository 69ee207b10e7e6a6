Imports System.ComponentModel
Imports System.Windows
Imports RalleDor.DataModel
Imports RalleDor.UI

''' <summary>
''' The program's window: it hosts the explorer, sets the program's machinery going and carries the
''' document, view, trial and help commands.
''' </summary>
Class MainWindow

    Private Const WEBSITE As String = "http://www.product-site.example/"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Every model context menu reads the theme, so it is made before any document is shown.
        Dim objGlobalTheme As New clsTheme
        objExplorer.SetStatics(objGlobalTheme, WEBSITE)
        miTheme.ItemsSource = objGlobalTheme.objChoices
        AddHandler objExplorer.objExplorer.objUDocs.CollectionChanged, AddressOf objUDocs_CollectionChanged

    End Sub

    ''' <summary>
    ''' Runs once, after the window is first shown: the licence and crash dialogs take this window
    ''' as their owner, which WPF allows only then.
    ''' </summary>
    Private Sub MainWindow_ContentRendered(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ContentRendered
        objLicense = New clsLicense
        objExplorer.SetLicense(objLicense.LicenseCode)
        objExplorer.Restricted = objLicense.Restricted

        objUDocHandler = New UDHandler

        ' The restored document is opened once the recent list exists to record it.
        Dim szRestoredFile As String = modCrash.TestPostCrash()

        objRecentDocuments = New clsRecentDocuments
        AddHandler objRecentDocuments.FileInitialOpenRequest, AddressOf objRecentDocuments_FileInitialOpenRequest
        AddHandler objRecentDocuments.FileOpenRequest, AddressOf objRecentDocuments_FileOpenRequest
        AddHandler objRecentDocuments.FileCloseRequest, AddressOf objRecentDocuments_FileCloseRequest
        If szRestoredFile <> "" Then OpenDocument(szRestoredFile)
        objRecentDocuments.Initialize()
        objRecentDocuments.BindToMenuItem(miRecent)

        UI.modMain.RegisterCommands(Me)
        miCopyDOI.Command = UI.modMain.objCmdCopyDOI
    End Sub

    ''' <summary>
    ''' Offers to save every changed document, then keeps the recent list for the next start.
    ''' </summary>
    Private Sub MainWindow_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        For Each objUDoc As UDContainer In objExplorer.objUDocs
            If OfferSave(objUDoc) = False Then
                e.Cancel = True
                Exit Sub
            End If
        Next
        My.Settings.txtRecentDocuments = objRecentDocuments.RecentDocumentsString
    End Sub

    Private Sub objExplorer_SelectedObjectChanged(ByVal objOld As UDObject, ByVal objNew As UDObject) Handles objExplorer.SelectedObjectChanged
        If objNew Is Nothing Then objSelectedUDoc = Nothing Else objSelectedUDoc = objNew.objDocument
    End Sub

#Region "Documents"

    ''' <summary>
    ''' Answers the tree menu's save, publish and close of every document that joins the explorer,
    ''' whatever brought it in (a backup restore adds it there itself).
    ''' </summary>
    Private Sub objUDocs_CollectionChanged(ByVal sender As Object, ByVal e As Specialized.NotifyCollectionChangedEventArgs)
        If e.Action <> Specialized.NotifyCollectionChangedAction.Add Then Exit Sub
        For Each objUDoc As UDContainer In e.NewItems
            AddHandler objUDoc.SaveDocumentRequest, Sub() SaveDocument(objUDoc, False)
            AddHandler objUDoc.PublishDocumentRequest, Sub() PublishDocument(objUDoc)
            AddHandler objUDoc.CloseDocumentRequest, Sub() CloseDocument(objUDoc)
        Next
    End Sub

    ''' <summary>
    ''' Opens the document at szFilePath, or asks for one when it is "". A document already open is
    ''' selected instead. Returns True when the document is open afterwards.
    ''' </summary>
    Private Function OpenDocument(Optional ByVal szFilePath As String = "") As Boolean
        ' Only a file chosen in the dialog becomes the remembered folder.
        Dim objUDoc As UDContainer = objUDocHandler.Load(szFilePath, szFilePath = "")
        If objUDoc Is Nothing Then Return False

        If objExplorer.IsDocumentOpen(objUDoc.FilePath) Then
            objExplorer.GetUDocFromFilePath(objUDoc.FilePath).IsSelected = True
            Return True
        End If

        If objUDoc.LoadFromFile() = False Then
            ProductMessageBox("The document '" & objUDoc.FilePath & "' could not be opened.", MsgBoxStyle.OkOnly, "RalleDor")
            Return False
        End If

        objExplorer.AddUDoc(objUDoc)
        objRecentDocuments.DocumentOpened(objUDoc)
        Return True
    End Function

    Private Function SaveDocument(ByVal objUDoc As UDContainer, ByVal bSaveAs As Boolean) As Boolean
        Dim szOldFilePath As String = objUDoc.FilePath
        If objUDocHandler.Save(objUDoc, bSaveAs) = False Then Return False
        objRecentDocuments.DocumentSaved(objUDoc)
        ' After a Save As to another file, the old file is no longer open at the next start.
        If szOldFilePath <> "" And szOldFilePath <> objUDoc.FilePath Then
            For Each objRD As clsRecentDocuments.clsRecentDocument In objRecentDocuments.objList
                If objRD.FilePath = szOldFilePath Then objRecentDocuments.DocumentClosed(objRD)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False when the user cancels.
    ''' </summary>
    Private Function OfferSave(ByVal objUDoc As UDContainer) As Boolean
        ' The quick start guide is never offered for saving, as in Save All.
        If objUDoc.HasChanged = False Or objUDoc.FilePath = szQuickStartGuide Then Return True
        Select Case ProductMessageBox("Do you want to save the changes to '" & objUDoc.txtName & "'?", MsgBoxStyle.YesNoCancel, "RalleDor")
            Case MsgBoxResult.Yes
                Return SaveDocument(objUDoc, False)
            Case MsgBoxResult.No
                Return True
            Case Else
                Return False
        End Select
    End Function

    Private Function CloseDocument(ByVal objUDoc As UDContainer) As Boolean
        If OfferSave(objUDoc) = False Then Return False
        If objExplorer.CloseUDoc(objUDoc) = False Then Return False
        If objUDoc Is objSelectedUDoc Then
            objSelectedUDoc = Nothing
            objExplorer.SetNullDetail()
        End If
        If objUDoc.FilePath <> "" Then objRecentDocuments.DocumentClosed(objUDoc)
        Return True
    End Function

    Private Sub PublishDocument(ByVal objUDoc As UDContainer)
        Dim objDialog As New PublishMain(objUDoc)
        objDialog.ShowDialog()
    End Sub

    Private Sub ImportDocument(ByVal szFileDescription As String, ByVal szFileExtension As String)
        Dim objUDoc As UDContainer = objUDocHandler.ImportFile(szFileDescription, szFileExtension)
        If objUDoc IsNot Nothing Then objExplorer.AddUDoc(objUDoc)
    End Sub

#End Region

#Region "Recent documents"

    ''' <summary>
    ''' A document that was open when the program last closed; a missing file is dropped quietly.
    ''' </summary>
    Private Sub objRecentDocuments_FileInitialOpenRequest(ByVal szFilename As String, ByRef bOpened As Boolean)
        If IO.File.Exists(szFilename) Then bOpened = OpenDocument(szFilename)
    End Sub

    ''' <summary>
    ''' Ticking a recent document in the menu.
    ''' </summary>
    Private Sub objRecentDocuments_FileOpenRequest(ByVal objRD As clsRecentDocuments.clsRecentDocument, ByVal bTestExists As Boolean)
        If bTestExists And IO.File.Exists(objRD.FilePath) = False Then
            ProductMessageBox("The document '" & objRD.FilePath & "' no longer exists and is removed from your recent documents.", MsgBoxStyle.OkOnly, "RalleDor")
            objRecentDocuments.RemoveFromList(objRD.FilePath)
            Exit Sub
        End If
        If OpenDocument(objRD.FilePath) = False Then objRecentDocuments.DocumentClosed(objRD)
    End Sub

    ''' <summary>
    ''' Unticking a recent document in the menu.
    ''' </summary>
    Private Sub objRecentDocuments_FileCloseRequest(ByVal objRD As clsRecentDocuments.clsRecentDocument)
        Dim objUDoc As UDContainer = objExplorer.GetUDocFromFilePath(objRD.FilePath)
        If objUDoc Is Nothing Then
            objRecentDocuments.DocumentClosed(objRD)
        Else
            CloseDocument(objUDoc)
        End If
    End Sub

#End Region

#Region "File menu"

    Private Sub miNew_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miNew.Click
        objExplorer.AddUDoc(objUDocHandler.GetNewUDoc())
    End Sub

    Private Sub miNewNovelWizard_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miNewNovelWizard.Click
        Dim objDialog As New NewNovelWizard
        objDialog.ShowDialog()
        If objDialog.objUDoc IsNot Nothing Then objExplorer.AddUDoc(objDialog.objUDoc)
    End Sub

    Private Sub miOpen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miOpen.Click
        OpenDocument()
    End Sub

    Private Sub miSave_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miSave.Click
        If objSelectedUDoc Is Nothing Then Exit Sub
        SaveDocument(objSelectedUDoc, False)
    End Sub

    Private Sub miSaveAs_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miSaveAs.Click
        If objSelectedUDoc Is Nothing Then Exit Sub
        SaveDocument(objSelectedUDoc, True)
    End Sub

    Private Sub miSaveAll_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miSaveAll.Click
        Dim objDialog As New SaveAll(objExplorer.objUDocs)
        objDialog.ShowDialog()
    End Sub

    Private Sub miClose_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miClose.Click
        If objSelectedUDoc Is Nothing Then Exit Sub
        CloseDocument(objSelectedUDoc)
    End Sub

    Private Sub miImportText_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miImportText.Click
        ImportDocument("Text File", "*.txt")
    End Sub

    Private Sub miImportRTF_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miImportRTF.Click
        ImportDocument("Rich Text File", "*.rtf")
    End Sub

    Private Sub miImportWord_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miImportWord.Click
        ImportDocument("Word Document", "*.docx")
    End Sub

    Private Sub miPublish_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miPublish.Click
        If objSelectedUDoc Is Nothing Then Exit Sub
        PublishDocument(objSelectedUDoc)
    End Sub

    Private Sub miExit_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miExit.Click
        Me.Close()
    End Sub

#End Region

#Region "View menu"

    Private Sub miBrowseView_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miBrowseView.Click
        objExplorer.objExplorer.SelectedTab = ctlRalleDorNavigator.eNavigatorTabs.BrowserView
    End Sub

    ''' <summary>
    ''' Each palette is a menu item whose data is its clsTheme.clsChoice.
    ''' </summary>
    Private Sub miTheme_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miTheme.Click
        Dim objChoice As clsTheme.clsChoice = TryCast(CType(e.OriginalSource, FrameworkElement).DataContext, clsTheme.clsChoice)
        If objChoice IsNot Nothing Then objChoice.Selected = True
    End Sub

    Private Sub miSettings_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miSettings.Click
        Dim objDialog As New Settings(objRecentDocuments)
        objDialog.ShowDialog()
    End Sub

#End Region

#Region "Trial menu"

    Private Sub miTrialSwitch_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miTrialSwitch.Click
        Dim objDialog As New TrialSwitch(objLicense.TrialDaysLeft, objLicense.TrialDaysTotal)
        objDialog.ShowDialog()
        If CStr(objDialog.Tag) = "Changed" Then objExplorer.Restricted = objLicense.Restricted
    End Sub

    Private Sub miUpgrade_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miUpgrade.Click
        Dim objDialog As New TrialUpgrade
        objDialog.ShowDialog()
        If CStr(objDialog.Tag) = "Unlocked" Then objExplorer.Restricted = objLicense.Restricted
    End Sub

    Private Sub miManualUpgrade_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miManualUpgrade.Click
        Dim objDialog As New ManualUpgrade
        objDialog.ShowDialog()
        If CStr(objDialog.Tag) = "Unlocked" Then objExplorer.Restricted = objLicense.Restricted
    End Sub

#End Region

#Region "Help menu"

    Private Sub miHelp_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miHelp.Click
        objExplorer.objExplorer.SelectedTab = ctlRalleDorNavigator.eNavigatorTabs.Help
    End Sub

    Private Sub miQuickStartGuide_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miQuickStartGuide.Click
        OpenDocument(szQuickStartGuide)
    End Sub

    Private Sub miCheckVersion_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miCheckVersion.Click
        Dim objDialog As New CheckVersion
        objDialog.ShowDialog()
    End Sub

    Private Sub miAbout_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles miAbout.Click
        Dim objDialog As New About
        objDialog.ShowDialog()
    End Sub

#End Region

End Class
