' Places a shortcut to a folder on a thought canvas and runs its edit-properties panel. A new
' shortcut shows a tip and opens the folder picker at once; the panel fills its fields from the
' label, tooltip and stored path, and OK validates them and writes them back. Cancel deletes the
' shortcut if it never had a label. The control is enlarged while the panel is open, and its
' earlier size is restored on OK or Cancel. Evoke lets the user pick a file under the stored
' folder and opens it through the shell, and WriteXML and ReadXML save and restore the label and
' path.
Imports System.Xml
Imports System.Windows.Controls
Imports System.Windows.Media


Partial Public Class ctlThoughtFolderLink

#Region "Declarations"
    ''' <summary>
    ''' The placeholder texts are also used as markers: the code compares field contents against
    ''' them to tell "nothing entered yet" from real input.
    ''' </summary>
    Private Const NO_LABEL As String = "Please provide a label"
    Private Const NO_COMMENT As String = "Please provide an optional comment that will be seen on moving your mouse over this folder shortcut"
    ''' <summary>
    ''' The path is kept only in this field; no visible control shows it outside the properties
    ''' panel.
    ''' </summary>
    Private _objPath As String
    Private Const NO_PATH As String = "Please use the browse button to locate the folder for your shortcut"
    ''' <summary>
    ''' These hold the size the control had before the properties panel enlarged it, so
    ''' ResetPropertiesSize can restore it.
    ''' </summary>
    Private m_iWidth As Integer
    Private m_iHeight As Integer
#End Region

#Region "Properties"
    Public Overrides Property objLabel As String
        Set(value As String)
            Me.txtLabel.content = value
        End Set
        Get
            Return (Me.txtLabel.Content)
        End Get
    End Property

    Public Property objComment As String
        Set(value As String)
            ' The comment is stored as the control's tooltip, so it appears when the mouse hovers
            ' over the shortcut.
            Me.ToolTip = value
        End Set
        Get
            Return (ToolTip)
        End Get
    End Property

    Public Property objPath As String
        Set(value As String)
            _objPath = value
        End Set
        Get
            Return (_objPath)
        End Get
    End Property

    Public Property ImageSource As System.Windows.Media.ImageSource
        Set(value As System.Windows.Media.ImageSource)
            Me.imgIcon.Source = value
        End Set
        Get
            Return (Me.imgIcon.source)
        End Get
    End Property
#End Region

    Public Sub New(ByVal objCanvas As Canvas)
        MyBase.New(objCanvas)
        Me.InitializeComponent()
        Me.ContextMenu = Me.GetContextMenu(False, True)
    End Sub

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtFolderLink)
        ' Passing Nothing for both arguments runs the same handler as the Browse button.
        btBrowse_Click(Nothing, Nothing)
    End Sub

    Protected Overrides Sub Evoke()
        Dim objDialog As clsBrowseForFile
        Dim strPath As String

        If Me.objPath = NO_PATH Then
            Exit Sub
        End If


        objDialog = New clsBrowseForFile()

        ' The file dialog starts in the stored folder; an empty result means the user cancelled,
        ' and a chosen file is opened by the shell.
        strPath = objDialog.BrowseForAllFiles("Select a file to open", objPath, False)

        If strPath <> "" Then
            Process.Start(strPath)
        End If
    End Sub

    Friend Overrides Sub MenuPropertiesClicked()
        ' The size must be captured before the panel is shown, because the panel only fits once
        ' the control is enlarged.
        Me.SetPropertiesSize()
        Me.Mode = eMode.Properties

        Me.objProperties.Visibility = Windows.Visibility.Visible
        Me.objIcon.Visibility = Windows.Visibility.Hidden

        ' Empty values are replaced by placeholders, and SelectAll lets the first keystroke
        ' overwrite them.
        If Me.objLabel <> "" Then
            Me.txtLabelEdit.Text = Me.objLabel
        Else
            Me.txtLabelEdit.Text = Me.NO_LABEL
        End If
        Me.txtLabelEdit.SelectAll()

        If Me.objComment <> "" Then
            Me.txtCommentEdit.Text = Me.objComment
        Else
            Me.txtCommentEdit.Text = Me.NO_COMMENT
        End If
        Me.txtCommentEdit.SelectAll()

        If Me.objPath <> "" Then
            Me.txtPathEdit.Text = Me.objPath
        Else
            Me.txtPathEdit.Text = Me.NO_PATH
        End If

        Me.btBrowse.Focus()
    End Sub

    Private Sub txtLabelEdit_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtLabelEdit.SelectionChanged
        ' While the placeholder is still the whole text, any caret move or partial selection
        ' re-selects all of it, so typing always replaces the placeholder as a whole.
        If txtLabelEdit.Text = NO_LABEL And txtLabelEdit.SelectedText <> NO_LABEL Then
            txtLabelEdit.SelectAll()
        End If
    End Sub

    Private Sub txtCommentEdit_SelectionChanged(sender As Object, e As System.Windows.RoutedEventArgs) Handles txtCommentEdit.SelectionChanged
        If txtCommentEdit.Text = NO_COMMENT And txtCommentEdit.SelectedText <> NO_COMMENT Then
            txtCommentEdit.SelectAll()
        End If
    End Sub

    Private Sub btCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        If TypeOf objCanvas IsNot clsGenericCanvas Then
            Exit Sub
        End If

        Dim objThoughtCanvas As clsGenericCanvas
        objThoughtCanvas = CType(objCanvas, clsGenericCanvas)

        ' An empty label means OK was never accepted, because OK refuses to store an empty label.
        If Me.objLabel = "" Then
            'If there is no label, it is cancel after first creation of the object.  All data is then lost and the object will be deleted.
            objThoughtCanvas.DeleteChild(Me)
        Else
            Me.ResetPropertiesSize()
            Me.objIcon.Visibility = Windows.Visibility.Visible
            Me.objProperties.Visibility = Windows.Visibility.Hidden
            Me.Mode = clsThoughtCanvasChild.eMode.Selected
        End If
    End Sub

    Private Sub btOK_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btOK.Click
        ' The label is checked before the path; a missing path reopens the folder picker instead
        ' of just focusing a field.
        If Me.txtLabelEdit.Text = "" Or Me.txtLabelEdit.Text = NO_LABEL Then
            ProductMessageBox("Please provide a label for this folder shortcut", MsgBoxStyle.OkOnly, "RalleDor")
            Me.txtLabelEdit.Focus()
            Exit Sub
        End If
        If Me.txtPathEdit.Text = NO_PATH Then
            ProductMessageBox("Please browse and select a folder shortcut.", MsgBoxStyle.OkOnly, "RalleDor")
            Me.btBrowse_Click(Nothing, Nothing)
            Exit Sub
        End If

        Me.objLabel = Me.txtLabelEdit.Text
        ' If the comment placeholder is left unchanged, nothing is stored and the previous tooltip
        ' is kept.
        If Me.txtCommentEdit.Text <> NO_COMMENT Then
            Me.objComment = Me.txtCommentEdit.Text
        End If
        Me.objPath = Me.txtPathEdit.Text

        Me.ResetPropertiesSize()
        Me.objIcon.Visibility = Windows.Visibility.Visible
        Me.objProperties.Visibility = Windows.Visibility.Hidden
        Me.Mode = clsThoughtCanvasChild.eMode.Selected
    End Sub

    Private Sub btBrowse_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btBrowse.Click
        Dim objDialog As clsBrowseForFile
        Dim strPath As String
        Dim iIndex As Integer

        objDialog = New clsBrowseForFile()

        strPath = objDialog.BrowseForFolder("Select folder for the shortcut", "")
        If strPath = "" Then
            Exit Sub
        End If
        Me.txtPathEdit.Text = strPath
        If Me.txtLabelEdit.Text = NO_LABEL Then
            ' InStrRev gives the 1-based position of the last backslash, and Substring takes a
            ' 0-based index, so the label starts just after it. For "C:\Docs\Projects" it returns
            ' 8, and Substring(8) gives "Projects". With no backslash it returns 0 and the whole
            ' path is used.
            iIndex = InStrRev(strPath, "\")
            Me.txtLabelEdit.Text = strPath.Substring(iIndex)
        End If
    End Sub

    Private Sub SetPropertiesSize()
        Me.m_iWidth = CInt(Me.ActualWidth)
        Me.m_iHeight = CInt(Me.ActualHeight)
        ' The control has a fixed size while in properties mode; ResetPropertiesSize undoes this
        ' using the values saved above.
        Me.Width = 260
        Me.Height = 260
    End Sub

    Private Sub ResetPropertiesSize()
        Me.Width = Me.m_iWidth
        Me.Height = Me.m_iHeight
    End Sub

    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        objXMLWriter.WriteStartElement("FolderLink")

        MyBase.WriteXML(objXMLWriter)

        objXMLWriter.WriteAttributeString("Name", txtLabel.Content)
        Dim strPath As String = ""
        If Me.objPath <> NO_PATH Then
            strPath = objPath
        End If
        objXMLWriter.WriteAttributeString("Path", Me.objPath)
        objXMLWriter.WriteEndElement()
    End Sub

    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        Try
            MyBase.ReadXML(objXMLNode)
            ' Name must be present. If it is missing, the exception is caught and the path is left
            ' unread. Path is optional.
            Me.txtLabel.Content = objXMLNode.Attributes.GetNamedItem("Name").Value
            Dim objPathNode As System.Xml.XmlNode = objXMLNode.Attributes.GetNamedItem("Path")
            If objPathNode IsNot Nothing Then
                Me.objPath = objPathNode.Value
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
