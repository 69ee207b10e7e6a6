''' <summary>
''' Opens the browse dialogs for an image file, any file or a folder. Each returns the chosen path,
''' or "" when the dialog is cancelled. An empty start folder opens in the folder last chosen, which
''' is kept in the settings txtLastImageFolder, txtLastAllFiles and txtLastFolder.
''' </summary>
Public Class clsBrowseForFile

    Public Function BrowseForImageFile(ByVal szTitle As String, ByVal szStartDir As String) As String
        Dim dlgOpen As New Microsoft.Win32.OpenFileDialog
        dlgOpen.Title = szTitle
        dlgOpen.Filter = "Image Files|*.png;*.jpg;*.jpeg;*.gif;*.bmp;*.tif;*.tiff|All Files|*.*"
        If szStartDir = "" Then szStartDir = My.Settings.txtLastImageFolder
        dlgOpen.InitialDirectory = szStartDir

        If dlgOpen.ShowDialog() <> True Then Return ""

        My.Settings.txtLastImageFolder = System.IO.Path.GetDirectoryName(dlgOpen.FileName)
        My.Settings.Save()
        Return dlgOpen.FileName
    End Function

    ''' <summary>
    ''' bRememberFolder keeps the chosen file's folder for the next browse; a browse inside a given
    ''' folder passes False so that folder does not replace the remembered one.
    ''' </summary>
    Public Function BrowseForAllFiles(ByVal szTitle As String, ByVal szStartDir As String, ByVal bRememberFolder As Boolean) As String
        Dim dlgOpen As New Microsoft.Win32.OpenFileDialog
        dlgOpen.Title = szTitle
        dlgOpen.Filter = "All Files|*.*"
        If szStartDir = "" Then szStartDir = My.Settings.txtLastAllFiles
        dlgOpen.InitialDirectory = szStartDir

        If dlgOpen.ShowDialog() <> True Then Return ""

        If bRememberFolder Then
            My.Settings.txtLastAllFiles = System.IO.Path.GetDirectoryName(dlgOpen.FileName)
            My.Settings.Save()
        End If
        Return dlgOpen.FileName
    End Function

    Public Function BrowseForFolder(ByVal szTitle As String, ByVal szStartDir As String) As String
        Dim dlgFolder As New System.Windows.Forms.FolderBrowserDialog
        dlgFolder.Description = szTitle
        If szStartDir = "" Then szStartDir = My.Settings.txtLastFolder
        dlgFolder.SelectedPath = szStartDir

        If dlgFolder.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return ""

        My.Settings.txtLastFolder = dlgFolder.SelectedPath
        My.Settings.Save()
        Return dlgFolder.SelectedPath
    End Function

End Class
