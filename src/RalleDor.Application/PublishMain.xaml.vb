' Runs a four-tab publishing wizard for one document container. The user picks a format, then
' includes, and the wizard then compiles and saves or prints. The chosen format arrives through
' the FormatChanged event, is stored, and is copied into the compile control. Every tab change
' updates m_Tab, which the Next and Back handlers read to decide where to move. The compile
' control reports its output through CompileSuccess, and ProcessCompilation then writes that
' output to a path from GetSavePath, which also remembers the chosen folder in the user settings.
Imports RalleDor.UI

Public Class PublishMain

    ''' <summary>
    ''' Values match tab indexes in tbMain, so SelectedIndex converts straight to this enum and
    ''' Items(3) is the Compile tab.
    ''' </summary>
    Private Enum eTabs As Byte
        Format = 0
        Includes = 1
        Sectioning = 2
        Compile = 3
    End Enum

    ''' <summary>
    ''' Set only by the container-taking constructor and needed by Loaded, which hands it to the
    ''' includes and compile controls.
    ''' </summary>
    Private m_objUDC As DataModel.UDContainer
    Private m_Tab As eTabs = eTabs.Format
    ''' <summary>
    ''' Stays at its default until objFormat raises FormatChanged; both navigation handlers and
    ''' ProcessCompilation branch on it.
    ''' </summary>
    Private m_FormatType As ctlPublishFormat.eFormatType
    ''' <summary>
    ''' Holds whatever CompileSuccess delivered: it is written out as text for TEXT and RTF, and
    ''' cast to the HTML converter type for HTML and WEB.
    ''' </summary>
    Private m_objCompiledResult As Object

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal objUDC As DataModel.UDContainer)

        ' This call is required by the designer.
        InitializeComponent()
        ' Binding to the window itself lets the XAML reach the Theme property.
        DataContext = Me
        Owner = System.Windows.Application.Current.MainWindow
        m_objUDC = objUDC

    End Sub

    Private Sub PublishMain_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        txtTitle.Text = m_objUDC.txtName
        objIncludes.objUDC = m_objUDC
        objCompile.objUDC = m_objUDC
    End Sub

    Public ReadOnly Property Theme() As DataModel.clsTheme
        Get
            Return objTheme
        End Get
    End Property

    ''' <summary>
    ''' Next reads m_Tab, which SelectionChanged keeps in step with the selected tab. On Compile it
    ''' closes the window only when ProcessCompilation reports a saved file. From Includes it jumps
    ''' to index 3, passing over Sectioning. From any other tab it reveals and selects the following
    ''' one, e.g. Format (0) moves to Includes (1).
    ''' </summary>
    Private Sub btNext_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btNext.Click
        Select Case m_Tab
            Case eTabs.Compile
                'Compile here
                If ProcessCompilation() Then
                    Me.Close()
                End If
            Case eTabs.Includes
                'Skip sectioning here for now because we don't have that option implemented yet
                Select Case m_FormatType
                    Case ctlPublishFormat.eFormatType.PRINT
                        SetVisibility(tbMain.Items(3), True, False)
                        tbMain.SelectedIndex = 3
                    Case ctlPublishFormat.eFormatType.TEXT
                        SetVisibility(tbMain.Items(3), True, False)
                        tbMain.SelectedIndex = 3
                    Case ctlPublishFormat.eFormatType.RTF
                        SetVisibility(tbMain.Items(3), True, False)
                        tbMain.SelectedIndex = 3
                    Case Else
                        SetVisibility(tbMain.Items(3), True, False)
                        tbMain.SelectedIndex = 3
                End Select
            Case Else
                ' The next tab is revealed before it is selected, since the tabs after Format are
                ' hidden whenever the Format tab is shown.
                SetVisibility(tbMain.Items(tbMain.SelectedIndex + 1), True, False)
                tbMain.SelectedIndex += 1
        End Select
    End Sub

    ''' <summary>
    ''' Back mirrors Next. On Format it closes the window without publishing. On Compile it returns
    ''' to Includes (index 1), so Sectioning is passed over again. Elsewhere it selects the previous
    ''' index.
    ''' </summary>
    Private Sub btBack_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btBack.Click
        Select Case m_Tab
            Case eTabs.Format
                Me.Close()
            Case eTabs.Compile
                'Skip sectioning here for now because we don't have that option implemented yet
                Select Case m_FormatType
                    Case ctlPublishFormat.eFormatType.PRINT
                        tbMain.SelectedIndex = 1
                    Case ctlPublishFormat.eFormatType.TEXT
                        tbMain.SelectedIndex = 1
                    Case ctlPublishFormat.eFormatType.RTF
                        tbMain.SelectedIndex = 1
                    Case Else
                        tbMain.SelectedIndex = 1
                End Select
            Case Else
                tbMain.SelectedIndex -= 1
        End Select
    End Sub

    ''' <summary>
    ''' Tab changes made in code by Next, Back and FormatChanged also pass through here, so m_Tab
    ''' follows SelectedIndex for the button handlers.
    ''' </summary>
    Private Sub tbMain_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles tbMain.SelectionChanged
        'What we do here depends on the tab change.
        m_Tab = CType(tbMain.SelectedIndex, eTabs)
        Select Case m_Tab
            Case eTabs.Format
                ' Empty Next text hides btNext, so moving on from this tab goes through a new
                ' format choice in FormatChanged. The three later tabs are hidden so the steps
                ' must be taken again.
                SetButtonText("Not Now", "Cancel publishing for now", "", "")
                SetVisibility(tbMain.Items(1), False, True)
                SetVisibility(tbMain.Items(2), False, True)
                SetVisibility(tbMain.Items(3), False, True)
            Case eTabs.Includes
                ' Only the Next tooltip differs by format; a format with no case here leaves the
                ' buttons as they were.
                Select Case m_FormatType
                    Case ctlPublishFormat.eFormatType.PRINT
                        SetButtonText("<< Back", "Change the format for publishing", "Next >>", "Go ahead to compile your document for printing")
                        Exit Select
                    Case ctlPublishFormat.eFormatType.TEXT
                        SetButtonText("<< Back", "Change the format for publishing", "Next >>", "Go ahead to compile your document for text file export")
                        Exit Select
                    Case ctlPublishFormat.eFormatType.RTF
                        SetButtonText("<< Back", "Change the format for publishing", "Next >>", "Go ahead to compile your document")
                    Case ctlPublishFormat.eFormatType.HTML
                        SetButtonText("<< Back", "Change the format for publishing", "Next >>", "Go ahead to compile your document")
                        Exit Select
                    Case ctlPublishFormat.eFormatType.WEB
                        SetButtonText("<< Back", "Change the format for publishing", "Next >>", "Go ahead to compile your document")
                        Exit Select
                    Case ctlPublishFormat.eFormatType.EPUB
                        SetButtonText("<< Back", "Change the format for publishing", "Next >>", "Go ahead to compile your document")
                End Select
            ' Sectioning changes no buttons.
            Case eTabs.Sectioning
            Case eTabs.Compile
                'Clear the next button
                objCompile.FormatType = m_FormatType
                objCompile.objUDC = m_objUDC
                SetVisibility(btNext, False, True)
        End Select
    End Sub

    ''' <summary>
    ''' An empty text for either button hides it and skips setting its text and tooltip; otherwise
    ''' the button gets both and is shown. For example, SetButtonText("Not Now", ..., "", "") shows
    ''' Back and hides Next.
    ''' </summary>
    Private Sub SetButtonText(ByVal szBackText As String, ByVal szBackTT As String, ByVal szNextText As String, ByVal szNextTT As String)
        If szBackText = "" Then
            SetVisibility(btBack, False, True)
        Else
            btBack.Text = szBackText
            btBack.ToolTip = szBackTT
            SetVisibility(btBack, True, False)
        End If
        If szNextText = "" Then
            SetVisibility(btNext, False, True)
        Else
            btNext.Text = szNextText
            btNext.ToolTip = szNextTT
            SetVisibility(btNext, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Stores the choice, forwards it to the compile control and shows the label as the window
    ''' title. It then reveals and selects the Includes tab, which fires SelectionChanged to set up
    ''' the buttons.
    ''' </summary>
    Private Sub objFormat_FormatChanged(ByVal ft As ctlPublishFormat.eFormatType, ByVal txtLabel As String) Handles objFormat.FormatChanged
        m_FormatType = ft
        objCompile.FormatType = ft
        Me.Title = txtLabel
        SetVisibility(tbMain.Items(1), True, False)
        tbMain.Items(1).isSelected = True
        tbMain.Items(1).Focus()
    End Sub

    ''' <summary>
    ''' Keeps the result for ProcessCompilation and relabels Next, which the Compile tab had hidden:
    ''' Print for PRINT, Save for every other format.
    ''' </summary>
    Private Sub objCompile_CompileSuccess(ByVal objResult As Object) Handles objCompile.CompileSuccess
        m_objCompiledResult = objResult
        Select Case m_FormatType
            Case ctlPublishFormat.eFormatType.PRINT
                btNext.Text = "Print"
            Case Else
                btNext.Text = "Save"
        End Select
        SetVisibility(btNext, True, False)
    End Sub

    ''' <summary>
    ''' This returns True only when a file was written, which lets the wizard close. Print, a
    ''' cancelled save dialog and any format without a case here (such as EPUB) return False, so
    ''' the window stays open.
    ''' </summary>
    Private Function ProcessCompilation() As Boolean
        Select Case m_FormatType
            Case ctlPublishFormat.eFormatType.PRINT
                'The xps viewer will take care of the printing
                objCompile.PrintFromViewer()
                ' Returning False keeps the wizard open after printing.
                Return False
            Case ctlPublishFormat.eFormatType.TEXT
                Dim szFilePath As String = GetSavePath("txt", "Text File", "Select the text file name")
                If szFilePath = "" Then
                    Return False
                Else
                    'Save the text in m_objCompiledResult as a text file
                    System.IO.File.WriteAllText(szFilePath, m_objCompiledResult)
                    ' Only Yes opens the file with the program associated with its extension. No
                    ' and Cancel both still reach Return True, so the wizard closes.
                    If UI.modMain.ProductMessageBox("Do you want to open your published text file with its default program, now?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
                        System.Diagnostics.Process.Start(szFilePath)
                    End If
                End If
                Return True
            Case ctlPublishFormat.eFormatType.RTF
                Dim szFilePath As String = GetSavePath("rtf", "Rich Text File", "Select the RTF file name")
                If szFilePath = "" Then
                    Return False
                Else
                    'Save the text in m_objCompiledResult as an RTF file
                    System.IO.File.WriteAllText(szFilePath, m_objCompiledResult)
                    If UI.modMain.ProductMessageBox("Do you want to open your published rich text file with its default program, now?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
                        System.Diagnostics.Process.Start(szFilePath)
                    End If
                End If
                Return True
            Case ctlPublishFormat.eFormatType.HTML
                Dim szFilePath As String = GetSavePath("html", "Web page", "Select the HTML file name")
                If szFilePath = "" Then
                    Return False
                Else
                    'Save the text in m_objCompiledResult as a web page
                    Dim objConversion As RalleDor.Documents.clsFlowDocumentHandler.clsHTMLConverter = m_objCompiledResult
                    objConversion.SaveHTMLToFile(szFilePath)
                    If UI.modMain.ProductMessageBox("Do you want to open your published web page in your browser?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
                        System.Diagnostics.Process.Start(szFilePath)
                    End If
                End If
                Return True
            Case ctlPublishFormat.eFormatType.WEB
                Dim szFilePath As String = GetSavePath("zip", "Zipped Web Assembly", "Select the zip file name")
                If szFilePath = "" Then
                    Return False
                Else
                    'Save the text in m_objCompiledResult as a web assembly
                    Dim objConversion As RalleDor.Documents.clsFlowDocumentHandler.clsHTMLConverter = m_objCompiledResult
                    objConversion.SaveAllAsZipFile(szFilePath)
                    If UI.modMain.ProductMessageBox("Do you want to open your published web assembly zip file?", MsgBoxStyle.YesNoCancel, "RalleDor") = MsgBoxResult.Yes Then
                        System.Diagnostics.Process.Start(szFilePath)
                    End If
                End If
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns the chosen full path, or an empty string when the dialog is cancelled, which callers
    ''' treat as not saving. The folder of a chosen file is stored as the next initial directory.
    ''' </summary>
    Public Function GetSavePath(ByVal szExt As String, ByVal szDesc As String, ByVal szTitle As String) As String
        Dim dlgSave As New Microsoft.Win32.SaveFileDialog
        With dlgSave
            .DefaultExt = szExt
            ' The filter pairs the description with the extension, e.g. "Text File |*.txt" for
            ' szDesc "Text File" and szExt "txt".
            .Filter = szDesc & " |*." & szExt
            .Title = szTitle
            .OverwritePrompt = True
            .ValidateNames = True
            If My.Settings.txtExportDirectory <> "" Then
                'My.Settings.txtExportDirectory is in the format "C:\Directory1\SubDirectory2",
                'While InitialDirectory was acceping the format "C:\Directory1\SubDirectory2\"
                .InitialDirectory = My.Settings.txtExportDirectory
            Else
                ' With no remembered folder, the dialog starts in the user's documents folder.
                .InitialDirectory = Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)
            End If
            ' ShowDialog returns a nullable Boolean, and only an explicit True counts as a chosen
            ' file.
            If .ShowDialog = True Then
                ' InStrRev gives the 1-based position of the last backslash, so a Substring of one
                ' less keeps the folder without its trailing slash. For "C:\Docs\book.txt" the
                ' position is 8 and the stored folder is "C:\Docs".
                Dim intPosition As Integer = InStrRev(.FileName, "\")
                My.Settings.txtExportDirectory = .FileName.Substring(0, intPosition - 1)
                My.Settings.Save()
                Return .FileName
            Else
                Return ""
            End If
        End With
    End Function

End Class
