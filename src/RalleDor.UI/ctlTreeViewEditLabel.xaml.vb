Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.ComponentModel

Partial Public Class ctlTreeViewEditLabel
    Implements System.ComponentModel.INotifyPropertyChanged

    Public Event PropertyChanged As PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Friend Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ' Using a DependencyProperty as the backing store for Text.  This enables animation, styling, binding, etc...
    Public Shared ReadOnly TextProperty As System.Windows.DependencyProperty = DependencyProperty.Register("Text", _
                                                                               GetType(String), GetType(ctlTreeViewEditLabel), _
                                                                               New FrameworkPropertyMetadata( _
                                                                                   Nothing, _
                                                                                   FrameworkPropertyMetadataOptions.Inherits, _
               New PropertyChangedCallback(AddressOf ctlTreeViewEditLabel.TextPropertyChangedHandler), Nothing))

    ''' <summary>
    ''' Every change to Text, including an inherited one, is copied into the displayed label.
    ''' </summary>
    Public Shared Sub TextPropertyChangedHandler(ByVal sender As DependencyObject, _
                                  ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj As ctlTreeViewEditLabel = CType(sender, ctlTreeViewEditLabel)
        obj.LabelText = CType(e.NewValue, String)
    End Sub

    ''' <summary>
    ''' Text only receives typed text when editing ends; until then it can differ from the entry
    ''' box.
    ''' </summary>
    Public Property Text() As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(ByVal value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property LabelText() As String
        Get
            Return Me.txtLabel.Text
        End Get
        Set(ByVal value As String)
            Me.txtLabel.Text = value
        End Set
    End Property


    ' Using a DependencyProperty as the backing store for IsEditing.  This enables animation, styling, binding, etc...
    Public Shared ReadOnly IsEditingProperty As System.Windows.DependencyProperty = DependencyProperty.Register("IsEditing", _
                                                                                    GetType(Boolean), GetType(ctlTreeViewEditLabel), _
                                                                                    New FrameworkPropertyMetadata( _
                                                                                        False, _
                                                                                        FrameworkPropertyMetadataOptions.Inherits, _
                           New PropertyChangedCallback(AddressOf ctlTreeViewEditLabel.IsEditingPropertyChangedHandler), Nothing))

    ''' <summary>
    ''' Entering edit mode swaps the label for the entry box. Leaving it copies the entry text to
    ''' the label and then to Text, so the edit reaches Text's bindings.
    ''' </summary>
    Public Shared Sub IsEditingPropertyChangedHandler(ByVal sender As DependencyObject, _
                              ByVal e As DependencyPropertyChangedEventArgs)
        Dim obj As ctlTreeViewEditLabel = CType(sender, ctlTreeViewEditLabel)

        If CType(e.NewValue, Boolean) = True Then
            ' Copied before the box is shown so it opens with the current label text.
            obj.txtEntry.Text = obj.txtLabel.Text
            obj.txtLabel.Visibility = Windows.Visibility.Collapsed
            ReverseScaleEntryBox(obj)
            obj.txtEntry.Visibility = Windows.Visibility.Visible
            ' Focusing fires txtEntry_GotFocus, which selects the whole text.
            obj.txtEntry.Focus()
        Else
            obj.txtLabel.Text = obj.txtEntry.Text
            ' Setting Text re-enters TextPropertyChangedHandler, which writes the same value into
            ' txtLabel again.
            obj.Text = obj.txtLabel.Text
            obj.txtEntry.Visibility = Windows.Visibility.Collapsed
            obj.txtLabel.Visibility = Windows.Visibility.Visible
        End If
    End Sub

    ''' <summary>
    ''' Scales the entry box by the inverse of the tree's horizontal factor M11 on both axes; e.g.
    ''' M11 = 1.5 gives ScaleTransform(1/1.5, 1/1.5). The tree's vertical scale and offsets are not used. Without a
    ''' TreeView ancestor the box keeps its transform.
    ''' </summary>
    Private Shared Sub ReverseScaleEntryBox(ByVal obj As ctlTreeViewEditLabel)
        Dim tv As TreeView
        Dim trans As System.Windows.Media.Transform

        tv = FindVisualParent(Of TreeView)(obj)
        If tv Is Nothing Then Exit Sub

        trans = tv.RenderTransform

        obj.txtEntry.RenderTransform = New System.Windows.Media.ScaleTransform( _
                                                                                  1 / trans.Value.M11, _
                                                                                  1 / trans.Value.M11 _
                                      )
        Beep()

    End Sub


    ''' <summary>
    ''' IsEditing is registered with Inherits, so setting it on an ancestor puts every descendant
    ''' label into edit mode at once.
    ''' </summary>
    Public Property IsEditing() As Boolean
        Get
            Return CBool(GetValue(IsEditingProperty))
        End Get
        Set(ByVal value As Boolean)
            SetValue(IsEditingProperty, value)
        End Set
    End Property
    Private bHasFocus As Boolean = False

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub txtEntry_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtEntry.GotFocus
        txtEntry.SelectAll()
    End Sub

    ''' <summary>
    ''' Losing focus ends editing, and that commits the typed text to Text.
    ''' </summary>
    Private Sub txtEntry_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles txtEntry.LostFocus
        IsEditing = False
    End Sub

    Private Sub txtEntry_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles txtEntry.KeyDown
    End Sub

    ''' <summary>
    ''' While editing, focus arriving at the control is passed on to the entry box.
    ''' </summary>
    Private Sub ctlTreeViewEditLabel_GotFocus(sender As Object, e As RoutedEventArgs) Handles Me.GotFocus
        bHasFocus = True
        If IsEditing Then
            txtEntry.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Runs on every caret move or selection change, so focus is reasserted throughout editing.
    ''' </summary>
    Private Sub txtEntry_SelectionChanged(sender As Object, e As RoutedEventArgs) Handles txtEntry.SelectionChanged
        ' When the TreeView Item's TextBox gains the focus be sure that the
        ' parent is identified as having the focus. Even though the textbox
        ' takes control of the keyboard (need to verify this assumption)
        ' FocusManager will see the container (TreeView Item) as having
        ' focus.

        ' Give the keyboard focus to the textbox
        Input.Keyboard.Focus(txtEntry)

        ' Set the FocusManager's FocusedElement to the TextBox. Setting the
        ' focus this way will hide the "TreeViewItem has focus" border as
        ' the border disappear when the item does not have the keyboard 
        ' focus where it can receive keyboard events.
        FocusManager.SetFocusedElement(Me, txtEntry)

    End Sub
End Class
