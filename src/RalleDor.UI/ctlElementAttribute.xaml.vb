' A WPF row control for editing one key/value attribute object. On load it copies the object's key
' and value into two text boxes, and on each key release it writes the edited box's text back to
' the object. A row can start as a suggestion, with a grey key and no delete image, or as an
' add-new placeholder showing fixed key text. A key press in either box calls SetValidated, which
' shows the delete image and raises Validated. Deleting asks the user to confirm, then raises
' DeleteMe so the owner can remove the row.
Imports System.Windows
Imports System.Windows.Media
Imports RalleDor.DataModel.UDElement

Partial Public Class ctlElementAttribute

#Region "Constructors"

    Public ReadOnly Property objAttrib() As clsElementAttribute
        Get
            Return m_objAttrib
        End Get
    End Property
    Private m_objAttrib As clsElementAttribute

    Public ReadOnly Property IsSuggestion() As Boolean
        Get
            Return m_IsSuggestion
        End Get
    End Property
    Private m_IsSuggestion As Boolean = False

    Public Property IsAddNew() As Boolean
        Get
            Return m_IsAddNew
        End Get
        Set(ByVal value As Boolean)
            m_IsAddNew = value
        End Set
    End Property
    Private m_IsAddNew As Boolean = False
    Private Const ADDNEWKEY As String = "[New Attribute]"

    Public ReadOnly Property IsValidated() As Boolean
        Get
            ' True only when the row is neither a suggestion nor an add-new placeholder.
            Return Not m_IsSuggestion And Not m_IsAddNew
        End Get
    End Property

    ''' <summary>
    ''' We need to force initialisation of all the controls here
    ''' </summary>
    Public Sub New(ByVal objAttrib As clsElementAttribute, ByVal IsSuggestion As Boolean, Optional ByVal IsAddNew As Boolean = False)
        MyBase.New()
        InitializeComponent()
        m_objAttrib = objAttrib
        m_IsSuggestion = IsSuggestion
        m_IsAddNew = IsAddNew
    End Sub

    Private Sub ctlElementAttribute_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        txtKey.Text = m_objAttrib.txtKey
        txtValue.Text = m_objAttrib.txtValue
        If m_IsSuggestion Then
            txtKey.Foreground = New SolidColorBrush(Colors.DarkGray)
            Call SetVisibility(imgDelete, False, False)
        End If
        If m_IsAddNew Then
            ' For an add-new row, the placeholder replaces whatever key text was just loaded from
            ' the object.
            txtKey.Text = ADDNEWKEY
            txtKey.FontStyle = FontStyles.Normal
            Call SetVisibility(imgDelete, False, False)
        End If
        ' The shared restricted flag disables both boxes whatever kind of row this is.
        txtKey.IsEnabled = Not RalleDor.UI.bRestricted
        txtValue.IsEnabled = Not RalleDor.UI.bRestricted
    End Sub

#End Region

#Region "Events"

    Public Event DeleteMe(ByVal objItem As ctlElementAttribute)
    Private Sub imgDelete_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles imgDelete.MouseLeftButtonDown
        If ProductMessageBox("Your are about to delete the attribute '" & txtKey.Text & "'. Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor Delete Attribute") = MsgBoxResult.Yes Then
            RaiseEvent DeleteMe(Me)
        End If
    End Sub

    Private Sub txtKey_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtKey.SelectionChanged
        ' While the placeholder is still shown, a selection of fewer than two characters is
        ' widened to all of it, so the first typed character replaces the placeholder.
        If m_IsAddNew And txtKey.SelectedText.Length < 2 And txtKey.Text = ADDNEWKEY Then
            txtKey.SelectAll()
            e.Handled = True
        End If
    End Sub

    Private Sub txtKey_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtKey.KeyDown
        ' SetValidated clears the suggestion flag, so a suggestion is validated once. An add-new
        ' row keeps its flag, so this runs again on every key press.
        If Not IsValidated Then
            Call SetValidated()
        End If
    End Sub

    Private Sub txtKey_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtKey.KeyUp
        ' This writes to the current m_objAttrib, which for a former suggestion is the object
        ' rebuilt in SetValidated.
        m_objAttrib.txtKey = txtKey.Text
    End Sub

    Private Sub txtValue_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtValue.KeyDown
        If Not IsValidated Then
            Call SetValidated()
        End If
    End Sub

    Private Sub txtValue_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles txtValue.KeyUp
        m_objAttrib.txtValue = txtValue.Text
    End Sub

    Public Event Validated(ByVal objItem As ctlElementAttribute)
    Private Sub SetValidated()
        Call SetVisibility(imgDelete, True, False)
        txtKey.Foreground = New SolidColorBrush(Colors.Black)
        If m_IsSuggestion Then 'If it was a suggestion, reconstruct it from a normal object
            ' A new object is built from the type and the current box texts, so owners should read
            ' objAttrib after Validated rather than keep the suggested object.
            m_objAttrib = New clsElementAttribute(m_objAttrib.AttribType, txtKey.Text, txtValue.Text)
            m_IsSuggestion = False
        End If
        If m_IsAddNew Then
            ' The italic key marks an add-new row that has received input, in contrast to the
            ' Normal style set on load.
            txtKey.FontStyle = FontStyles.Italic
        End If
        RaiseEvent Validated(Me)
    End Sub

#End Region

End Class
