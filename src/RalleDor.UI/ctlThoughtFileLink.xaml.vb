' Shows a file shortcut on a thought canvas as an icon with a label and a tooltip comment, and
' opens the file when the item is evoked. A new item shows a tip and opens the file dialog at
' once. The properties panel swaps the icon view for edit boxes, filling empty values with
' placeholder texts, and OK or Cancel restore the saved size and return to Selected mode. Browsing
' previews the file's associated icon and derives a default label from the file name. The label
' and path are saved as attributes of a FileLink element and read back, with the icon rebuilt from
' the path.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports RalleDor.DataModel
Imports RalleDor.CoreGen
Imports System.Xml

Partial Public Class ctlThoughtFileLink
    Inherits clsThoughtCanvasChild

#Region " Constructor and Overrides"

    ''' <summary>
    ''' Placeholder shown when the label is empty; btOK_Click treats this exact text the same as an
    ''' empty label.
    ''' </summary>
    Private Const NO_LABEL As String = "Please provide a label"
    ''' <summary>
    ''' Placeholder for an empty comment; btOK_Click does not copy it into the tooltip.
    ''' </summary>
    Private Const NO_COMMENT As String = "Please provide an optional comment that will be seen on moving your mouse over this file shortcut"

    Public Overrides Property objLabel As String
        Get
            Return Me.txtLabel.Content
        End Get
        Set(ByVal value As String)
            Me.txtLabel.Content = value
        End Set
    End Property

    Public Property objComment As String
        Get
            Return Me.ToolTip
        End Get
        Set(ByVal value As String)
            Me.ToolTip = value
        End Set
    End Property

    Private _objPath As String

    ''' <summary>
    ''' Placeholder for the path box; Evoke and WriteXML skip a path equal to it, and btOK_Click
    ''' will not close while it remains.
    ''' </summary>
    Const NO_PATH As String = "Please use the browse button to locate the file for the shortcut"
    Public Property objPath As String
        Get
            Return _objPath
        End Get
        Set(ByVal value As String)
            _objPath = value
        End Set
    End Property

    Public Property ImageSource As ImageSource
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
        Me.ContextMenu = Me.GetContextMenu(False, True)

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

#Region " With Focus "

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtFileLink)
        ' Opens the file dialog straight away so a new shortcut begins with a file; the handler
        ' uses neither argument, so Nothing is passed.
        Me.btBrowse_Click(Nothing, Nothing)
    End Sub

    Protected Overrides Sub Evoke()
        ' Hands the stored path to Process.Start, so the file is launched rather than read here.
        If objPath <> NO_PATH Then Process.Start(objPath)
    End Sub

#End Region

#Region " Properties "

    Friend Overrides Sub MenuPropertiesClicked()
        'Open a panel and allow user to input item data
        SetPropertiesSize()
        Me.Mode = clsThoughtCanvasChild.eMode.Properties
        Me.objProperties.Visibility = Windows.Visibility.Visible
        Me.objIcon.Visibility = Windows.Visibility.Hidden
        If Me.objLabel <> "" Then
            Me.txtLabelEdit.Text = Me.objLabel
        Else
            Me.txtLabelEdit.Text = NO_LABEL
        End If
        ' Selecting all lets the first keystroke replace the placeholder or the old label.
        Me.txtLabelEdit.SelectAll()

        If Me.objComment <> "" Then
            Me.txtCommentEdit.Text = Me.objComment
        Else
            Me.txtCommentEdit.Text = NO_COMMENT
        End If
        Me.txtCommentEdit.SelectAll()

        If Me.objPath <> "" Then
            Me.txtPathEdit.Text = Me.objPath
        Else
            Me.txtPathEdit.Text = NO_PATH
        End If
        Me.btBrowse.Focus()

    End Sub

    Private Sub txtLabelEdit_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtLabelEdit.SelectionChanged
        ' While the placeholder is shown, any caret move or partial selection reselects the whole
        ' text, so typing always replaces it; once the text differs, selection is left alone.
        If Me.txtLabelEdit.Text = NO_LABEL And Me.txtLabelEdit.SelectedText <> NO_LABEL Then Me.txtLabelEdit.SelectAll()
    End Sub

    Private Sub txtCommentEdit_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtCommentEdit.SelectionChanged
        If Me.txtCommentEdit.Text = NO_COMMENT And Me.txtCommentEdit.SelectedText <> NO_COMMENT Then Me.txtCommentEdit.SelectAll()
    End Sub


    Private Sub btCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        'If no file then delete
        If TypeOf objCanvas Is clsGenericCanvas Then
            Dim c As clsGenericCanvas = objCanvas
            ' An empty path means no file was ever accepted, for example when the first browse was
            ' cancelled, so cancelling removes the item instead of leaving an empty shortcut.
            If Me.objPath = "" Then
                c.DeleteChild(Me)
            Else
                Me.imgIconPreview.Visibility = Windows.Visibility.Hidden
                Me.txtPathEdit.Visibility = Windows.Visibility.Visible
                ResetPropertiesSize()
                Me.objIcon.Visibility = Windows.Visibility.Visible
                Me.objProperties.Visibility = Windows.Visibility.Hidden
                Me.Mode = clsThoughtCanvasChild.eMode.Selected
            End If
        End If
    End Sub

    Private Sub btOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btOK.Click
        ' A blank label or the untouched placeholder keeps the panel open and returns focus to the
        ' label box.
        If txtLabelEdit.Text = "" Or Me.txtLabelEdit.Text = NO_LABEL Then
            modMain.ProductMessageBox("Please provide a label for this file shortcut", MsgBoxStyle.OkOnly, "RalleDor")
            Me.txtLabelEdit.Focus()

            Return
        End If
        ' With no file chosen, the dialog is reopened instead of closing the panel.
        If Me.txtPathEdit.Text = NO_PATH Then
            modMain.ProductMessageBox("Please browse and select an file for this shortcut.", MsgBoxStyle.OkOnly, "RalleDor")
            Me.btBrowse_Click(Nothing, Nothing)
            Return
        End If
        Me.objLabel = Me.txtLabelEdit.Text
        ' When the comment still holds the placeholder, the tooltip keeps its previous value.
        If Me.txtCommentEdit.Text <> NO_COMMENT Then Me.objComment = Me.txtCommentEdit.Text
        Me.objPath = Me.txtPathEdit.Text
        ' The preview is visible only after a successful browse, so the icon changes only when a
        ' new file was picked.
        If Me.imgIconPreview.Visibility = Windows.Visibility.Visible Then imgIcon.Source = imgIconPreview.Source
        Me.imgIconPreview.Visibility = Windows.Visibility.Hidden
        Me.txtPathEdit.Visibility = Windows.Visibility.Visible

        Me.ResetPropertiesSize()
        Me.objIcon.Visibility = Windows.Visibility.Visible
        Me.objProperties.Visibility = Windows.Visibility.Hidden
        Me.Mode = clsThoughtCanvasChild.eMode.Selected
    End Sub

    Private Sub btBrowse_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btBrowse.Click
        Dim dlg As New clsBrowseForFile
        Dim objFileName As String = dlg.BrowseForAllFiles("Select file to shortcut", "", True)
        ' An empty result means the dialog was cancelled, and the panel is left as it was.
        If objFileName = "" Then Return
        BusyIndicator.SetBusy(True)

        ' On failure the preview is not shown and the path box keeps its old text.
        If SetIconToPath(imgIconPreview, objFileName, True) = False Then
            BusyIndicator.SetBusy(False)
            Return
        End If
        Me.imgIconPreview.Visibility = Windows.Visibility.Visible
        Me.txtPathEdit.Visibility = Windows.Visibility.Hidden
        Me.txtPathEdit.Text = objFileName
        If txtLabelEdit.Text = NO_LABEL Then
            Try
                Dim i As Integer
                ' For C:\Docs\report.final.pdf, InStrRev returns the 1-based position 8, so
                ' Substring(8) gives report.final.pdf; InStr then finds the dot at 7 and
                ' Substring(0, 6) gives report. With no dot InStr returns 0, Substring throws, and
                ' the full file name stays as the label.
                i = InStrRev(objFileName, "\")
                txtLabelEdit.Text = objFileName.Substring(i)
                i = InStr(txtLabelEdit.Text, ".")
                txtLabelEdit.Text = txtLabelEdit.Text.Substring(0, i - 1)
            Catch ex As Exception

            End Try
        End If
        BusyIndicator.SetBusy(False)
    End Sub

    Private Function SetIconToPath(ByVal objImg As Image, Optional ByVal szPath As String = "", Optional ByVal bWarn As Boolean = False) As Boolean
        ' An empty argument falls back to the stored path, as ReadXML relies on.
        If szPath = "" Then szPath = Me.objPath
        If IO.File.Exists(szPath) = False Then
            ' A missing file gets the broken-link image and reports failure.
            objImg.Source = modMain.GetImageFromResource("/Thoughts/Children/FileLink/broken.png")
            Return False
        End If
        Try
            Dim fa As New clsFileAssociations
            objImg.Source = fa.GetExcutableIconForFile(szPath)
            ' A file with no icon is turned into an exception so that it returns False like other
            ' errors.
            If objImg.Source Is Nothing Then Throw New Exception("File not valid.")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Size saved by SetPropertiesSize; held as Integer, so fractional actual sizes are rounded.
    ''' </summary>
    Private m_iWidth As Integer
    Private m_iHeight As Integer
    Private Sub SetPropertiesSize()
        m_iWidth = Me.ActualWidth
        m_iHeight = Me.ActualHeight

        Me.Width = 260
        Me.Height = 260
    End Sub

    Private Sub ResetPropertiesSize()
        Me.Width = m_iWidth
        Me.Height = m_iHeight
    End Sub

#End Region

#Region " XML Serialize "

    ''' <summary>
    ''' The base class writes the shared attributes inside the FileLink element before Name and Path
    ''' are added.
    ''' </summary>
    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        'Write opening tag
        objXMLWriter.WriteStartElement("FileLink")
        'Write common attributes
        MyBase.WriteXML(objXMLWriter)

        'Write attributes
        objXMLWriter.WriteAttributeString("Name", Me.txtLabel.Content)
        Dim szPath As String = ""
        ' The path placeholder is stored as an empty string.
        If Me.objPath <> NO_PATH Then szPath = Me.objPath
        objXMLWriter.WriteAttributeString("Path", szPath)

        'Write close tag
        objXMLWriter.WriteEndElement()
    End Sub

    ''' <summary>
    ''' A missing attribute throws and is swallowed, so reading stops at that point and the
    ''' remaining values are left as they were.
    ''' </summary>
    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        'Read common attributes
        Try
            MyBase.ReadXML(objXMLNode)
            'Read attributes
            Me.txtLabel.Content = objXMLNode.Attributes.GetNamedItem("Name").Value
            Me.objPath = objXMLNode.Attributes.GetNamedItem("Path").Value
            ' An empty path skips the icon lookup; a path to a file that no longer exists shows
            ' the broken-link image.
            If Me.objPath <> "" Then SetIconToPath(Me.imgIcon, "", False)
        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class
