' Moves documents between the program and disk through file dialogs. Save writes a container and
' falls back to SaveAs when it has no path; SaveAs picks a path, then calls Save again. CrashSave
' writes a side copy, Load only picks a path, and ImportFile passes a chosen file to a format
' converter. The last folder used is kept in My.Settings (txtDefaultFolder for open and save,
' txtImportFolder for import), so the next dialog starts there.
Imports Microsoft.Win32

''' <summary>
''' Class to handle Loading and Saving UDocs to disk
''' </summary>
''' <remarks></remarks>
Public Class UDHandler

#Region " COMMON "
    Private Const DEFAULT_PROJECT_NAME As String = "New Document"

    Public Sub New()

    End Sub

    Public Function GetNewUDoc() As UDContainer
        Return New UDContainer(DEFAULT_PROJECT_NAME)
    End Function

    Public Function Save(ByRef objUDoc As DataModel.UDContainer, Optional ByVal bSaveAs As Boolean = False) As Boolean

        ' An empty path or a forced save-as goes through the dialog, which sets FilePath and
        ' re-enters here.
        If objUDoc.FilePath = "" Or bSaveAs Then Return Me.SaveAs(objUDoc)

        If System.IO.File.Exists(objUDoc.FilePath) Then
            ' The file exists, does it have any conflicting attributes?
            Dim objAttributes As System.IO.FileAttributes = System.IO.File.GetAttributes(objUDoc.FilePath)
            ' A read-only file is refused with a message and False before any write. A path with
            ' no file yet skips this check.
            If objAttributes And System.IO.FileAttributes.ReadOnly Then
                modMain.ProductMessageBox("The file '" & objUDoc.FilePath & "' is marked as read-only and cannot be overwritten. Please use the SaveAs option to save this as a new document to a different location.", MsgBoxStyle.OkOnly, "RalleDor")
                Return False
            End If
        End If

        Return objUDoc.SaveToFile()
    End Function

    Public Function SaveAs(ByRef objUDoc As DataModel.UDContainer) As Boolean
        Dim dlgSave As New Microsoft.Win32.SaveFileDialog
        dlgSave.DefaultExt = ""
        dlgSave.Filter = "RalleDor Extended Writing |*.few"
        dlgSave.Title = "Save Your Document As"
        dlgSave.OverwritePrompt = True
        dlgSave.ValidateNames = True

        If My.Settings.txtDefaultFolder <> "" Then
            dlgSave.InitialDirectory = My.Settings.txtDefaultFolder
        Else
            dlgSave.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        End If

        ' FileName starts empty, so this pre-fills the dialog with the document's current name.
        dlgSave.FileName &= objUDoc.txtName
        Dim bDlgResult As Boolean? = dlgSave.ShowDialog

        If bDlgResult Then
            ' Cool, we have a file name, let's save the info and do the save
            Dim iPathLength As Integer = InStrRev(dlgSave.FileName, "\")

            My.Settings.txtDefaultFolder = dlgSave.FileName.Substring(0, iPathLength - 1)
            My.Settings.Save()

            ' The name is the text before the first dot: Story.few gives Story, and My.Story.few
            ' gives My.
            Dim szFilePaths() As String = Split(dlgSave.FileName.Substring(iPathLength), ".")

            objUDoc.txtName = szFilePaths(0)
            objUDoc.FilePath = dlgSave.FileName

            ' FilePath is now set and bSaveAs defaults to False, so Save proceeds to the read-only
            ' check and the write.
            Return Me.Save(objUDoc)

        Else    ' User Cancelled, drop back to EH
            ' A cancel reports False, since nothing was saved.
            Return False
        End If

    End Function

    Public Function CrashSave(ByRef objUDoc As DataModel.UDContainer) As Boolean
        Dim szBasePath As String = objUDoc.FilePath
        ' Writes to the same path with .bak appended, e.g. Story.few.bak, without Save's read-only
        ' check. It then puts the original path back so later saves target the real file.
        objUDoc.FilePath &= ".bak"

        CrashSave = objUDoc.SaveToFile
        objUDoc.FilePath = szBasePath
    End Function

    Public Function Load(Optional ByVal szDocName As String = "", Optional ByVal bSavePath As Boolean = True) As DataModel.UDContainer
        ' Load the content stream
        Dim objUDoc As DataModel.UDContainer

        If szDocName = "" Then
            ' Get the file path from the load dialog
            Dim dlgLoad As New Microsoft.Win32.OpenFileDialog
            dlgLoad.DefaultExt = ""
            dlgLoad.Filter = "RalleDor Extended Writing |*.few"
            dlgLoad.Title = "Open RalleDor Document"
            dlgLoad.ValidateNames = True


            If My.Settings.txtDefaultFolder <> "" Then
                dlgLoad.InitialDirectory = My.Settings.txtDefaultFolder
            Else
                dlgLoad.InitialDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            End If


            Dim bDlgResult As Boolean? = dlgLoad.ShowDialog()

            If bDlgResult = True Then
                ' User selected a file, let's roll
                szDocName = dlgLoad.FileName
            End If

        End If

        ' Still empty means the dialog was cancelled, so Nothing is returned and no setting
        ' changes.
        If szDocName = "" Then Return Nothing


        If bSavePath Then
            ' Get and save the load path
            Dim iPathLength As Integer = InStrRev(szDocName, "\")

            My.Settings.txtDefaultFolder = szDocName.Substring(0, iPathLength - 1)
            My.Settings.Save()
        End If

        ' Only the path is stored on a new container; no file content is read here.
        objUDoc = New UDContainer
        objUDoc.FilePath = szDocName

        Return objUDoc
    End Function

    Public Function ImportFile(ByVal szFileDescription As String, ByVal szFileExtension As String) As DataModel.UDContainer

        Dim iPathLength As Integer

        ' Let's get a file to import from
        Dim dlgImport As New Microsoft.Win32.OpenFileDialog
        dlgImport.DefaultExt = szFileExtension
        ' szFileExtension doubles as default extension and filter pattern, so ("Rich Text",
        ' "*.rtf") gives the filter Rich Text|*.rtf.
        dlgImport.Filter = szFileDescription & "|" & szFileExtension
        dlgImport.Title = "Import " & szFileDescription
        dlgImport.ValidateNames = True
        dlgImport.InitialDirectory = My.Settings.txtImportFolder
        Dim bDlgResult As Boolean? = dlgImport.ShowDialog()

        If bDlgResult <> True Then Return Nothing

        Dim szFilePath As String = dlgImport.FileName

        ' Cool, we have a file name, let's save the info and do the save

        iPathLength = InStrRev(szFilePath, "\")

        My.Settings.txtImportFolder = szFilePath.Substring(0, iPathLength - 1)
        My.Settings.Save()

        ' Let's make sure we have the right kind of file
        Select Case szFileExtension

            Case "*.txt"

                Dim objDocConverterText As New clsDocConverterText
                Return objDocConverterText.ImportFromFile(szFilePath)

            Case "*.rtf"

                Dim objDocConverterRTF As New clsDocConverterRTF
                Return objDocConverterRTF.ImportFromFile(szFilePath)

            Case "*.docx"

                Dim objDocConverterDocx As New clsDocConverterDocx
                Return objDocConverterDocx.ImportFromFile(szFilePath)
            Case Else
                modMain.ProductMessageBox(szFileDescription & " is not supported", MsgBoxStyle.OkOnly, "RalleDor")
                Return Nothing
        End Select

    End Function
#End Region


End Class
