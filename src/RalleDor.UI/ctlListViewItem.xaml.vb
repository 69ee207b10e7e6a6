' Shows one UDObject as a list entry with an image and a name box, writes name edits back to the
' object, and turns clicks on the image into selection or events. The first constructor wraps an
' existing item with a style and an optional label override. The second builds an "add new" entry
' for a parent group, with a fixed read-only label and the parent's image. Nothing is drawn until
' Loaded fills in the text and image and applies the style. A click on the image raises
' ItemSelected, then either selects the item or, for an add entry, raises AddItemSelected.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports RalleDor.DataModel

Partial Public Class ctlListViewItem

    Private m_objItem As UDObject
    Private m_Style As eStyle
    Private m_szNameOverride As String = ""
    ''' <summary>
    ''' Non-empty text here wins over the item's own name when Loaded fills the title.
    ''' </summary>
    Private m_objParentGroup As UDObject = Nothing
    ''' <summary>
    ''' Only the add-entry constructor sets this; otherwise Loaded takes the image from m_objItem.
    ''' </summary>
    Private m_imgSource As ImageSource = Nothing
    ''' <summary>
    ''' Checked by txtTitle_KeyUp before a typed name is copied into the item.
    ''' </summary>
    Private m_bEditLabel As Boolean = True
    Private m_bSelectOnClick As Boolean = True

    'Handles the case where this object represents 'new' behaviour, as in a new
    '  section to add to a collection.
    Public ReadOnly Property objParent() As UDObject
        Get
            Return m_objParentGroup
        End Get
    End Property
    Public Sub New(ByVal objItem As UDObject, _
                   Optional ByVal objStyle As eStyle = eStyle.Normal, _
                   Optional szNameOverride As String = "")
        InitializeComponent()

        m_objItem = objItem
        m_Style = objStyle
        m_szNameOverride = szNameOverride
    End Sub
    Public Sub New(szLabel As String, objParent As UDObject)
        InitializeComponent()

        ' m_objItem stays Nothing for this kind of entry, which is what sends a click to
        ' AddItemSelected.
        m_objParentGroup = objParent
        m_szNameOverride = szLabel
        m_imgSource = objParent.imgTreeViewImage
        m_Style = eStyle.NoNameChange
    End Sub
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Enum eStyle
        Normal = 0
        NoNameChange = 1 'Makes this field uneditable
        Translucent = 2
    End Enum

    Private Sub ctlListViewItem_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        If m_szNameOverride <> "" Then
            Me.txtTitle.Text = m_szNameOverride
        Else
            Me.txtTitle.Text = m_objItem.txtName
        End If

        If m_imgSource Is Nothing Then
            Me.imgType.Source = m_objItem.imgTreeViewImage
        Else
            Me.imgType.Source = m_imgSource
        End If

        ' Styles are tested as bits, so NoNameChange (1) and Translucent (2) can be combined: a
        ' style of 3 makes the title read-only and dims the entry, while Normal (0) changes
        ' neither.
        If (m_Style And eStyle.NoNameChange) Then
            Me.txtTitle.IsReadOnly = True
            Me.txtTitle.IsHitTestVisible = False
        End If
        If (m_Style And eStyle.Translucent) Then
            Me.imgType.Opacity = 0.6
            Me.txtTitle.FontWeight = FontWeights.Light
        End If
    End Sub

    Public Property IsEditLabel As Boolean
        Get
            Return m_bEditLabel
        End Get
        Set(value As Boolean)
            m_bEditLabel = value
            ' Takes effect at once on the text box, but Loaded still makes the title read-only for
            ' a NoNameChange style, whatever this holds.
            txtTitle.IsReadOnly = Not (value)
        End Set
    End Property

    Public Property IsSelectOnClick As Boolean
        Get
            Return m_bSelectOnClick
        End Get
        Set(value As Boolean)
            m_bSelectOnClick = value
        End Set
    End Property

    Private Sub txtTitle_KeyUp(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles txtTitle.KeyUp
        If Not (m_bEditLabel) Then Exit Sub 'No further action here

        ' Runs on every key release, so the item's name follows the box as the user types.
        m_objItem.txtName = Me.txtTitle.Text

    End Sub
    Public Event ItemSelected(ByVal objItem As UDObject)
    Public Event AddItemSelected(ByVal m_objParentGroup As UDObject)

    Private Sub imgType_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgType.MouseLeftButtonDown
        ' Raised before any checks, so handlers also get Nothing when this is an add entry.
        RaiseEvent ItemSelected(m_objItem)
        If m_objItem IsNot Nothing Then
            If TypeOf m_objItem Is UDThought Then
                Dim objContainer As UDObject = m_objItem.objParent

                ' UDThoughts is tested before UDContainer, so a UDThoughts parent always takes
                ' this branch. A thought directly inside a UDContainer is never selected here.
                If TypeOf (objContainer) Is UDThoughts Then
                    'Only select if we are allowed to select in this case
                    If m_bSelectOnClick Then m_objItem.IsSelected = True
                ElseIf (TypeOf (objContainer) Is UDContainer) Then
                    Exit Sub
                Else
                    If m_bSelectOnClick Then m_objItem.IsSelected = True
                End If


                Exit Sub
            Else
                If m_bSelectOnClick Then
                    m_objItem.IsSelected = True
                End If
            End If
        ElseIf m_objParentGroup IsNot Nothing Then
            ' Only an add entry reaches this, handing listeners the group that the new item
            ' belongs to.
            RaiseEvent AddItemSelected(m_objParentGroup)
        End If
    End Sub
End Class
