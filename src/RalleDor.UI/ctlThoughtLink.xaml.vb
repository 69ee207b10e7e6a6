' Provides a canvas item that links to another thought in the same document, stored as the
' target's oid plus a lazily filled cached object. Evoke resolves the oid by scanning the
' document's thoughts. It then opens the target either in the document's quick view or through the
' canvas. MenuPropertiesClicked switches to an enlarged edit panel with placeholder texts and a
' list of candidate thoughts. OK commits the edits and Cancel backs out of them, both restoring
' the saved size. WriteXML and ReadXML persist only the label and the oid, so the cached thought
' is rebuilt on the next Evoke.
Option Explicit On

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports System.Xml
Imports RalleDor.CoreGen

Public Partial Class ctlThoughtLink
    Inherits clsThoughtCanvasChild

    ''' <summary>
    ''' Placeholder for the label box: OK refuses it as a label, and the selection handler keeps it
    ''' wholly selected so the first keystroke replaces it.
    ''' </summary>
    Private Const NO_LABEL As String = "Please provide a label"
    ''' <summary>
    ''' Placeholder for the comment box; OK leaves the tooltip untouched while the box still holds
    ''' exactly this text.
    ''' </summary>
    Private Const NO_COMMENT As String = "Please provide an optional comment that will be seen on moving your mouse over this weblink"

    Public Sub New(ByVal objCanvas As Canvas)
        MyBase.new(objCanvas)

        ' This call is required by the designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.ContextMenu = Me.GetContextMenu(True, True)
    End Sub

    ''' <summary>
    ''' Target id; 0 means no target has been confirmed yet, which Cancel treats as a fresh link to
    ''' delete.
    ''' </summary>
    Private _oidThought As Integer = 0
    ''' <summary>
    ''' Cached target, set by Evoke, the objThought setter or OK; it is never written to XML.
    ''' </summary>
    Private m_objThought As DataModel.UDThought = Nothing

    Friend Overrides Sub JustCreated()
        objTips.ShowTip(clsTips.eTip.ThoughtThoughtLink)
    End Sub

    Protected Overrides Sub Evoke()
        Try
            ' Ids of zero or below mean there is no target, so nothing opens.
            If oidThought <= 0 Then Exit Sub
            ' The first thought whose oid matches is cached; if none matches, the cache stays
            ' Nothing and the next check exits.
            If m_objThought Is Nothing Then
                For Each objThought As DataModel.UDThought In objSelectedItem.objDocument.objAllThoughts
                    If objThought.oid = oidThought Then
                        m_objThought = objThought
                        Exit For
                    End If
                Next
            End If
            If m_objThought Is Nothing Then Exit Sub

            ' On a side-note canvas the document shows the target in quick view; otherwise the
            ' hosting canvas navigates to it.
            If Me.SideNoteCanvas Then
                m_objThought.objDocument.RequestThoughtInQuickView(m_objThought)
            Else
                objCanvas.RequestThoughtRedirect(m_objThought)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Property objLabel() As String
        Get
            Return CStr(txtLabel.Content)
        End Get
        Set(ByVal value As String)
            Me.txtLabel.Content = value
        End Set
    End Property

    Public Property objComment() As String
        Get
            ' The comment lives in the control's ToolTip, so it appears on mouse-over.
            Return CStr(Me.ToolTip)
        End Get
        Set(ByVal value As String)
            Me.ToolTip = value
        End Set
    End Property

    Public Property oidThought() As Integer
        Get
            Return _oidThought
        End Get
        Set(ByVal value As Integer)
            _oidThought = value
        End Set
    End Property

    Public Property objThought() As DataModel.UDThought
        Get
            Return m_objThought
        End Get
        Set(ByVal value As DataModel.UDThought)
            ' Assigning a thought also overwrites the oid, sets the label to the thought's name
            ' and sets the tooltip to a fixed text.
            m_objThought = value
            Me.oidThought = value.oid

            objLabel = value.txtName
            objComment = "Hived Free Thought"
        End Set
    End Property

    Friend Overrides Sub MenuPropertiesClicked()
        ' Must run before the resize so the current size is saved for ResetPropertiesSize.
        SetPropertiesSize()

        Me.Mode = eMode.Properties
        Me.objProperties.Visibility = Windows.Visibility.Visible
        Me.objIcon.Visibility = Windows.Visibility.Hidden

        If Me.objLabel <> "" Then
            Me.txtLabelEdit.Text = objLabel
        Else
            Me.txtLabelEdit.Text = NO_LABEL
        End If
        Me.txtLabelEdit.SelectAll()

        If objComment <> "" Then
            Me.txtCommentEdit.Text = objComment
        Else
            Me.txtCommentEdit.Text = NO_COMMENT
        End If
        Me.txtCommentEdit.SelectAll()

        ' The list is filled only the first time; later openings reuse it, so thoughts added to
        ' the document afterwards are not offered.
        If Me.cbThoughts.Items.Count <= 0 Then
            Dim objSelected As DataModel.UDThought = Nothing
            For Each objThought As DataModel.UDThought In objSelectedItem.objDocument.objAllThoughts
                ' The canvas's own thought is left out, so a link cannot point at the thought it
                ' sits in.
                If objThought IsNot objCanvas.objThought Then
                    Me.cbThoughts.Items.Add(objThought)
                    If objThought.oid = oidThought Then objSelected = objThought
                End If
            Next
            Me.cbThoughts.SelectedItem = objSelected
        End If
        ' If no entry matches the oid, for example on a new link with oid 0, the first thought is
        ' preselected and OK will link to it.
        If Me.cbThoughts.SelectedItem Is Nothing And Me.cbThoughts.Items.Count > 0 Then Me.cbThoughts.SelectedIndex = 0
    End Sub

    Private Sub txtLabelEdit_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtLabelEdit.SelectionChanged
        ' While the placeholder is shown, any caret move or partial selection reselects it all.
        If Me.txtLabelEdit.Text = NO_LABEL And Me.txtLabelEdit.SelectedText <> NO_LABEL Then
            Me.txtLabelEdit.SelectAll()
        End If
    End Sub

    Private Sub txtCommentEdit_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtCommentEdit.SelectionChanged
        If Me.txtCommentEdit.Text = NO_COMMENT And Me.txtCommentEdit.SelectedText <> NO_COMMENT Then
            Me.txtCommentEdit.SelectAll()
        End If
    End Sub

    Private Sub cbThoughts_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbThoughts.SelectionChanged
        If Me.cbThoughts.SelectedItem Is Nothing Then Exit Sub
        ' Choosing a thought overwrites whatever was typed in the label box with that thought's
        ' name.
        Me.txtLabelEdit.Text = CStr(Me.cbThoughts.SelectedItem.txtName)
    End Sub

    Private Sub btCancel_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        If Not (TypeOf Me.objCanvas Is clsGenericCanvas) Then Exit Sub

        Dim objGenericCanvas As clsGenericCanvas = CType(Me.objCanvas, clsGenericCanvas)
        ' Cancel removes a link that was never confirmed, and otherwise only leaves edit mode.
        If Me.oidThought = 0 Then
            objGenericCanvas.DeleteChild(Me)
        Else
            ResetPropertiesSize()
            Me.objIcon.Visibility = Windows.Visibility.Visible
            Me.objProperties.Visibility = Windows.Visibility.Collapsed
            Me.Mode = eMode.Selected
        End If
    End Sub

    Private Sub btOK_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles btOK.Click
        If Me.txtLabelEdit.Text = "" Or Me.txtLabelEdit.Text = NO_LABEL Then
            ProductMessageBox("Please provide a label for this Weblink", MsgBoxStyle.OkOnly, "RalleDor")
            Me.txtLabelEdit.Focus()
            Exit Sub
        Else
            objLabel = Me.txtLabelEdit.Text
        End If
        ' An emptied comment box still differs from the placeholder, so it clears the tooltip.
        If Me.txtCommentEdit.Text <> NO_COMMENT Then
            Me.objComment = Me.txtCommentEdit.Text
        End If

        ' The selected thought replaces both the cache and the oid, so Evoke uses it without
        ' searching.
        If Me.cbThoughts.SelectedItem IsNot Nothing Then
            Me.m_objThought = CType(Me.cbThoughts.SelectedItem, DataModel.UDThought)
            Me.oidThought = Me.m_objThought.oid
        End If

        ResetPropertiesSize()
        Me.objIcon.Visibility = Windows.Visibility.Visible
        Me.objProperties.Visibility = Windows.Visibility.Collapsed
        Me.Mode = eMode.Selected
    End Sub

    Private m_iWidth As Integer
    Private m_iHeight As Integer

    Private Sub SetPropertiesSize()
        m_iWidth = CInt(Me.ActualWidth)
        m_iHeight = CInt(Me.ActualHeight)
        ' The saved actual size is restored later, and the fixed 260 by 180 size fits the edit
        ' panel.
        Me.Width = 260 : Me.Height = 180
    End Sub

    Private Sub ResetPropertiesSize()
        ' Relies on SetPropertiesSize having stored the size first.
        Me.Width = m_iWidth : Me.Height = m_iHeight
    End Sub

    Public Overrides Sub WriteXML(ByVal objXMLWriter As System.Xml.XmlWriter)
        'Write the start element
        objXMLWriter.WriteStartElement("ThoughtLink")
        ' Base attributes go on the ThoughtLink element before Name and oidThought; the comment is
        ' not written.
        MyBase.WriteXML(objXMLWriter)

        objXMLWriter.WriteAttributeString("Name", CStr(txtLabel.Content))
        objXMLWriter.WriteAttributeString("oidThought", CStr(Me.oidThought))

        'Write the end element
        objXMLWriter.WriteEndElement()
    End Sub

    Public Overrides Sub ReadXML(ByVal objXMLNode As System.Xml.XmlNode)
        Try
            MyBase.ReadXML(objXMLNode)

            txtLabel.Content = objXMLNode.Attributes.GetNamedItem("Name").Value
            ' oidThought is optional, so a missing attribute leaves the oid unchanged; any
            ' exception here is swallowed, leaving later values at their defaults.
            If Not objXMLNode.Attributes("oidThought") Is Nothing Then
                oidThought = CInt(objXMLNode.Attributes("oidThought").Value)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
