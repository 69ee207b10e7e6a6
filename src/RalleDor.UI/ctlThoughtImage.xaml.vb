' Shows an imported picture on a canvas with a label and a hover comment, and opens the file in
' its default program when evoked. Editing happens in a properties panel: MenuPropertiesClicked
' swaps the icon for the panel, btBrowse_Click loads a preview into imgIconPreview, and btOK_Click
' or btCancel_Click commits or discards the edit and restores the icon view and its size. The
' placeholder constants fill empty edit boxes and are filtered out again on OK and when saving.
' The label and path are persisted through WriteXML and ReadXML, and ReadXML reloads the picture
' from disk.
Imports RalleDor.Documents
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Media
Public Class ctlThoughtImage : Inherits clsThoughtCanvasChild

    Private Const NO_LABEL As String = "Please provide a label"
    Private Const NO_COMMENT As String = "Please provide an optional comment that will be seen on moving your mouse over this image"

    Public Overrides Property objLabel As String
        Set(value As String)
            txtLabel.Content = value
        End Set
        Get
            objLabel = CStr(txtLabel.Content)
        End Get
    End Property
    Public Property objComment As String
        Set(value As String)
            ' The comment is kept only as the control's ToolTip, so it shows on mouse hover
            ' without separate storage.
            Me.ToolTip = value
        End Set
        Get
            objComment = CStr(Me.ToolTip)
        End Get
    End Property
    Private _objPath As String
    Public Property objPath As String
        Set(value As String)
            _objPath = value
        End Set
        Get
            objPath = _objPath
        End Get
    End Property

    Private Const NO_PATH As String = "Please use the browse button to locate the image you want to import"

    Public Property ImageSource() As ImageSource
        Get
            Return imgIcon.Source
        End Get
        Set(ByVal value As ImageSource)
            imgIcon.Source = value
        End Set
    End Property

    Public Sub New(ByVal objCanvas As Canvas)
        MyBase.New(objCanvas)

        ' This call is required by the designer.
        InitializeComponent()
        Me.ContextMenu = GetContextMenu(False, True)

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtImage)
        ' A new image child opens the file dialog at once; passing Nothing is harmless because the
        ' handler never reads sender or e.
        btBrowse_Click(Nothing, Nothing) 'Prompt to load
    End Sub
    Protected Overrides Sub Evoke()
        ' The file is opened only if it exists and decodes as an image whose codec claims its
        ' extension; Process.Start then opens it with the shell's default program.
        If objPath = NO_PATH Then Exit Sub
        If Not IsImageFile(objPath) Then Exit Sub
        System.Diagnostics.Process.Start(objPath)
    End Sub
    Private Function IsImageFile(ByVal szPath As String) As Boolean
        If String.IsNullOrEmpty(szPath) OrElse Not IO.File.Exists(szPath) Then Return False
        Try
            Using objStream As IO.FileStream = IO.File.OpenRead(szPath)
                ' BitmapDecoder picks the codec from the file content, not its name, so a PNG
                ' renamed to .jpg decodes as PNG and fails the extension match below; any decode
                ' error is caught and gives False.
                Dim objDecoder As Imaging.BitmapDecoder = Imaging.BitmapDecoder.Create(objStream, Imaging.BitmapCreateOptions.None, Imaging.BitmapCacheOption.None)
                Dim szExt As String = IO.Path.GetExtension(szPath)
                For Each szCodecExt As String In objDecoder.CodecInfo.FileExtensions.Split(","c)
                    If String.Equals(szCodecExt.Trim(), szExt, StringComparison.OrdinalIgnoreCase) Then Return True
                Next
            End Using
        Catch ex As Exception
        End Try
        Return False
    End Function
    Friend Overrides Sub MenuPropertiesClicked()
        ' This must run before the panel opens, because it saves the current ActualWidth and
        ' ActualHeight that ResetPropertiesSize restores on OK or Cancel.
        SetPropertiesSize()
        Mode = eMode.Properties
        objProperties.Visibility = Windows.Visibility.Visible
        objIcon.Visibility = Windows.Visibility.Hidden
        If objLabel <> "" Then
            txtLabelEdit.Text = objLabel
        Else
            txtLabelEdit.Text = NO_LABEL
        End If
        txtLabelEdit.SelectAll()
        If objComment <> "" Then
            txtCommentEdit.Text = objComment
        Else
            txtCommentEdit.Text = NO_COMMENT
        End If
        txtCommentEdit.SelectAll()

        If objPath <> "" Then
            txtPathEdit.Text = objPath
        Else
            txtPathEdit.Text = NO_PATH
        End If
        btBrowse.Focus()
    End Sub

    Private Sub txtLabelEdit_SelectionChanged(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtLabelEdit.SelectionChanged
        ' While the placeholder is shown, any click or caret move reselects all of it, so the
        ' first keystroke replaces the whole placeholder.
        If txtLabelEdit.Text = NO_LABEL And txtLabelEdit.SelectedText <> NO_LABEL Then txtLabelEdit.SelectAll()
    End Sub
    Private Sub txtCommentEdit_SelectionChanged(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles txtCommentEdit.SelectionChanged
        If txtCommentEdit.Text = NO_COMMENT And txtCommentEdit.SelectedText <> NO_COMMENT Then txtCommentEdit.SelectAll()
    End Sub

    Private Sub btCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        If Not TypeOf (objCanvas) Is clsGenericCanvas Then Exit Sub
        Dim objGenericCanvas As clsGenericCanvas = CType(objCanvas, clsGenericCanvas)
        ' An empty label means the image was never confirmed with OK, so cancelling removes the
        ' new child instead of leaving a blank one.
        If objLabel = "" Then
            objGenericCanvas.DeleteChild(Me)
            Exit Sub
        End If
        ' The previewed image is discarded; imgIcon keeps its earlier source.
        imgIconPreview.Visibility = Windows.Visibility.Collapsed
        txtPathEdit.Visibility = Windows.Visibility.Visible
        ResetPropertiesSize()
        objIcon.Visibility = Windows.Visibility.Visible
        objProperties.Visibility = Windows.Visibility.Collapsed
        Mode = eMode.Selected
    End Sub
    Private Sub btOK_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btOK.Click

        ' The placeholder counts as no label.
        If txtLabelEdit.Text = "" Or txtLabelEdit.Text = NO_LABEL Then
            ProductMessageBox("Please provide a label for this Image", MsgBoxStyle.OkOnly, "RalleDor")
            txtLabelEdit.Focus()
            Exit Sub
        End If
        ' With no file chosen yet, the browse dialog is reopened instead of accepting the
        ' placeholder path.
        If txtPathEdit.Text = NO_PATH Then
            ProductMessageBox("Please browse and select an image file to import.", MsgBoxStyle.OkOnly, "RalleDor")
            btBrowse_Click(Nothing, Nothing)
            Exit Sub
        End If

        objLabel = txtLabelEdit.Text
        ' The placeholder comment is not stored, so an existing tooltip stays unchanged.
        If txtCommentEdit.Text <> NO_COMMENT Then objComment = txtCommentEdit.Text

        objPath = txtPathEdit.Text
        ' The preview is visible only after a successful browse, so imgIcon takes a new image only
        ' then.
        If imgIconPreview.Visibility = Windows.Visibility.Visible Then imgIcon.Source = imgIconPreview.Source
        imgIconPreview.Visibility = Windows.Visibility.Collapsed
        txtPathEdit.Visibility = Windows.Visibility.Visible

        ResetPropertiesSize()
        objIcon.Visibility = Windows.Visibility.Visible
        objProperties.Visibility = Windows.Visibility.Collapsed
        Mode = eMode.Selected

    End Sub
    Private Sub btBrowse_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btBrowse.Click
        Dim objBrowser As clsBrowseForFile = New clsBrowseForFile
        Dim szFile As String = objBrowser.BrowseForImageFile("Import Image File", "")
        ' An empty result means the dialog was cancelled and nothing changes.
        If szFile = "" Then Exit Sub
        BusyIndicator.SetBusy(True)
        ' On failure the preview stays hidden and the path box keeps its old text; SetImageToPath
        ' has already warned the user.
        If Not SetImageToPath(imgIconPreview, szFile, True) Then
            BusyIndicator.SetBusy(False)
            Exit Sub
        End If
        imgIconPreview.Visibility = Windows.Visibility.Visible
        txtPathEdit.Visibility = Windows.Visibility.Hidden
        txtPathEdit.Text = szFile
        ' A label is derived from the file name, up to its first dot. For C:\pics\cat.png,
        ' InStrRev gives 8, Substring(8) gives cat.png, InStr finds the dot at 4, and Substring(0,
        ' 3) gives cat. A name with no dot makes Substring throw, which is caught, and the label
        ' keeps the full file name.
        If txtLabelEdit.Text = NO_LABEL Then
            Try
                Dim iPos As Integer = InStrRev(szFile, "\")
                txtLabelEdit.Text = szFile.Substring(iPos)
                iPos = InStr(txtLabelEdit.Text, ".")
                txtLabelEdit.Text = txtLabelEdit.Text.Substring(0, iPos - 1)
            Catch ex As Exception
            End Try
        End If
        BusyIndicator.SetBusy(False)
    End Sub
    Private Function SetImageToPath(ByVal objImg As System.Windows.Controls.Image, Optional ByVal szPath As String = "",
                                    Optional ByVal bWarn As Boolean = False) As Boolean
        ' An empty argument falls back to the stored objPath, as ReadXML relies on.
        If szPath = "" Then szPath = objPath
        If Not IO.File.Exists(szPath) Then
            ' A missing file shows the bundled broken-image picture and reports failure without a
            ' warning.
            objImg.Source = GetImageFromResource("/Thoughts/Children/Image/broken.png")
            Return False
        End If
        Dim objWPFImageHandler As clsWPFImageHandler = New clsWPFImageHandler
        Try
            objImg.Source = objWPFImageHandler.GetBitMapImageFromDiskFile(szPath, 300)
            ' A null source is turned into an exception so it takes the same warning path as a
            ' decode error.
            If objImg.Source Is Nothing Then Throw New System.Exception("File not valid.")
            Return True
        Catch ex As Exception
            If bWarn Then ProductMessageBox("The file " & szPath & " does not appear to be a valid image file and cannot be loaded", MsgBoxStyle.OkOnly, "RalleDor")
            Return False
        End Try
    End Function
    Private m_iWidth, m_iHeight As Integer
    Private Sub SetPropertiesSize()
        m_iWidth = CInt(ActualWidth) : m_iHeight = CInt(ActualHeight)
        ' The properties panel always uses a fixed 260 by 260 size, whatever the icon size was.
        Width = 260
        Height = 260
    End Sub
    Private Sub ResetPropertiesSize()
        Width = m_iWidth : Height = m_iHeight
    End Sub
    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        objXMLWriter.WriteStartElement("Image")
        ' The base class writes its own attributes inside the Image element before Name and Path.
        MyBase.WriteXML(objXMLWriter)
        objXMLWriter.WriteAttributeString("Name", CStr(txtLabel.Content))
        Dim szPath As String = ""
        ' The placeholder is never saved; it becomes an empty Path, which ReadXML then skips
        ' loading.
        If objPath <> NO_PATH Then szPath = objPath
        objXMLWriter.WriteAttributeString("Path", szPath)
        objXMLWriter.WriteEndElement()
    End Sub
    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        Try
            MyBase.ReadXML(objXMLNode)
            ' A missing Name or Path attribute makes GetNamedItem return Nothing and .Value throw;
            ' the catch ends loading, leaving whatever was read so far.
            txtLabel.Content = objXMLNode.Attributes.GetNamedItem("Name").Value
            objPath = objXMLNode.Attributes.GetNamedItem("Path").Value
            If objPath <> "" Then SetImageToPath(imgIcon)
        Catch ex As Exception
        End Try
    End Sub

End Class
