' Implements a colour picker as a combo box filled with named WPF colours, each item painted in
' its own colour and carrying a clsBrushInfo object as its content. The constructor builds the
' item list once, in display order. User picks flow through cb_SelectionChanged, which stores the
' brush, tints the combo and raises ColorSelected. Code that sets the Brush property instead
' selects the matching item with m_bUserMode cleared, so a programmatic selection never raises
' ColorSelected.
Imports System.Windows.Media.Animation
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Markup

Partial Public Class ctlBasicColorCombo
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Holds the brush last chosen or assigned, and it is kept even when no item matches it.
    ''' </summary>
    Private m_Brush As Brush
    ''' <summary>
    ''' False only while the Brush setter changes the selection, so cb_SelectionChanged can tell
    ''' code-driven changes from user picks.
    ''' </summary>
    Private m_bUserMode As Boolean = True

    Public Property Brush() As Brush
        Get
            Return (m_Brush)
        End Get
        Set(ByVal value As Brush)
            ' Any exception ends the scan and keeps whatever selection and background had been set
            ' up to that point.
            Try
                ' Clearing the selection raises SelectionChanged with no selected item, which the
                ' handler ignores. The gray background then stays as the "no match" look.
                cb.SelectedIndex = -1
                cb.Background = Windows.Media.Brushes.LightGray
                m_Brush = value

                For I = 0 To cb.Items.Count - 1
                    Dim c As clsBrushInfo = cb.Items(I).Content
                    ' Matching is by reference, so a different brush instance of the same colour
                    ' leaves the combo unselected and gray, though m_Brush still holds the value.
                    ' The loop does not stop at a match, so a later item holding the same instance
                    ' would end up selected.
                    If (System.Object.ReferenceEquals(c.objBrush, value)) Then
                        m_bUserMode = False
                        cb.SelectedIndex = I
                        m_Brush = value
                        ' Brush here reads back m_Brush, which is the value just assigned.
                        cb.Background = Brush
                        m_bUserMode = True


                    End If


                Next
            Catch ex As Exception : End Try
        End Set
    End Property


    ''' <summary>
    ''' Pairs a display name with the brush parsed from it. The object itself becomes the
    ''' ComboBoxItem content, so the selection handler can read the brush back from
    ''' cb.SelectedItem.Content.
    ''' </summary>
    Private Class clsBrushInfo
        Private m_Name As String
        Private m_objBrush As Brush
        Sub New(ByVal szName As String)
            m_Name = szName
            Dim bc As New BrushConverter
            ' Spaces are removed before parsing, so "Dark Slate Gray" is parsed as
            ' "DarkSlateGray". A name BrushConverter cannot parse throws here, and nothing catches
            ' it before the control's constructor.
            m_objBrush = bc.ConvertFromString(Replace(m_Name, " ", ""))
        End Sub

        Public Property Name() As String
            Get
                Return (m_Name)
            End Get
            Set(ByVal value As String)
                ' Changing the name later does not re-parse the brush or update an item already
                ' built.
                m_Name = value
            End Set
        End Property

        Public Property objBrush() As Brush
            Get
                Return (m_objBrush)
            End Get
            Set(ByVal value As Brush)
                m_objBrush = value
            End Set
        End Property

        ''' <summary>
        ''' Supplies the text the combo shows for the item, because the content is a plain object
        ''' and not a UI element.
        ''' </summary>
        Overrides Function ToString() As String
            Return (m_Name)
        End Function

        Function ToComboBoxItem() As ComboBoxItem
            Dim i As New ComboBoxItem
            ' The item's background acts as the colour swatch.
            i.Background = m_objBrush
            i.Content = Me
            i.ToolTip = m_Name
            Return (i)
        End Function


    End Class

    ''' <summary>
    ''' Raised only for a selection made in the combo, never when the Brush property is set.
    ''' </summary>
    Event ColorSelected(ByVal Brush As Brush)

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        ' InitializeComponent must run first, because it creates cb. Items appear in exactly the
        ' order of these calls, so the index the Brush setter selects follows this list.
        AddComboColorItem("Black")
        AddComboColorItem("Dark Slate Gray")
        AddComboColorItem("Slate Gray")
        AddComboColorItem("Light Slate Gray")
        AddComboColorItem("Dim Gray")
        AddComboColorItem("Gray")
        AddComboColorItem("Dark Gray")
        AddComboColorItem("Silver")
        AddComboColorItem("Light Gray")
        AddComboColorItem("Gainsboro")
        AddComboColorItem("White Smoke")
        AddComboColorItem("Snow")
        AddComboColorItem("White")
        AddComboColorItem("Ghost White")
        AddComboColorItem("Transparent")
        AddComboColorItem("Mint Cream")
        AddComboColorItem("Azure")
        AddComboColorItem("Honeydew")
        AddComboColorItem("Alice Blue")
        AddComboColorItem("Light Cyan")
        AddComboColorItem("Light Blue")
        AddComboColorItem("Powder Blue")
        AddComboColorItem("Pale Turquoise")
        AddComboColorItem("Sky Blue")
        AddComboColorItem("Light Sky Blue")
        AddComboColorItem("Light Steel Blue")
        AddComboColorItem("Steel Blue")
        AddComboColorItem("Midnight Blue")
        AddComboColorItem("Dark Blue")
        AddComboColorItem("Navy")
        AddComboColorItem("Medium Blue")
        AddComboColorItem("Blue")
        AddComboColorItem("Royal Blue")
        AddComboColorItem("Cornflower Blue")
        AddComboColorItem("Dodger Blue")
        AddComboColorItem("Deep Sky Blue")
        AddComboColorItem("Aqua")
        AddComboColorItem("Cyan")
        AddComboColorItem("Turquoise")
        AddComboColorItem("Medium Turquoise")
        AddComboColorItem("Dark Turquoise")
        AddComboColorItem("Light Sea Green")
        AddComboColorItem("Dark Cyan")
        AddComboColorItem("Teal")
        AddComboColorItem("Cadet Blue")
        AddComboColorItem("Aquamarine")
        AddComboColorItem("Medium Aquamarine")
        AddComboColorItem("Dark Sea Green")
        AddComboColorItem("Medium Sea Green")
        AddComboColorItem("Sea Green")
        AddComboColorItem("Dark Green")
        AddComboColorItem("Green")
        AddComboColorItem("Forest Green")
        AddComboColorItem("Lime Green")
        AddComboColorItem("Lime")
        AddComboColorItem("Lawn Green")
        AddComboColorItem("Chartreuse")
        AddComboColorItem("Green Yellow")
        AddComboColorItem("Spring Green")
        AddComboColorItem("Medium Spring Green")
        AddComboColorItem("Light Green")
        AddComboColorItem("Pale Green")
        AddComboColorItem("Yellow Green")
        AddComboColorItem("Olive Drab")
        AddComboColorItem("Dark Olive Green")
        AddComboColorItem("Olive")
        AddComboColorItem("Dark Khaki")
        AddComboColorItem("Khaki")
        AddComboColorItem("Pale Goldenrod")
        AddComboColorItem("LightYellow")
        AddComboColorItem("Light Goldenrod Yellow")
        AddComboColorItem("Lemon Chiffon")
        AddComboColorItem("Yellow")
        AddComboColorItem("Gold")
        AddComboColorItem("Goldenrod")
        AddComboColorItem("Dark Goldenrod")
        AddComboColorItem("Saddle Brown")
        AddComboColorItem("Sienna")
        AddComboColorItem("Rosy Brown")
        AddComboColorItem("Chocolate")
        AddComboColorItem("Sandy Brown")
        AddComboColorItem("Peru")
        AddComboColorItem("Burly Wood")
        AddComboColorItem("Tan")
        AddComboColorItem("Wheat")
        AddComboColorItem("Navajo White")
        AddComboColorItem("Moccasin")
        AddComboColorItem("Peach Puff")
        AddComboColorItem("Bisque")
        AddComboColorItem("Blanched Almond")
        AddComboColorItem("Papaya Whip")
        AddComboColorItem("Antique White")
        AddComboColorItem("Beige")
        AddComboColorItem("Cornsilk")
        AddComboColorItem("Linen")
        AddComboColorItem("OldLace")
        AddComboColorItem("Floral White")
        AddComboColorItem("Ivory")
        AddComboColorItem("Orange")
        AddComboColorItem("Dark Orange")
        AddComboColorItem("Coral")
        AddComboColorItem("Tomato")
        AddComboColorItem("Orange Red")
        AddComboColorItem("Red")
        AddComboColorItem("Crimson")
        AddComboColorItem("Firebrick")
        AddComboColorItem("Brown")
        AddComboColorItem("Dark Red")
        AddComboColorItem("Maroon")
        AddComboColorItem("Indian Red")
        AddComboColorItem("Light Coral")
        AddComboColorItem("Salmon")
        AddComboColorItem("Dark Salmon")
        AddComboColorItem("Light Salmon")
        AddComboColorItem("Light Pink")
        AddComboColorItem("Pink")
        AddComboColorItem("Misty Rose")
        AddComboColorItem("Sea Shell")
        AddComboColorItem("Pale Violet Red")
        AddComboColorItem("Hot Pink")
        AddComboColorItem("Deep Pink")
        AddComboColorItem("Medium Violet Red")
        AddComboColorItem("Dark Magenta")
        AddComboColorItem("Purple")
        AddComboColorItem("Fuchsia")
        AddComboColorItem("Magenta")
        AddComboColorItem("Lavender")
        AddComboColorItem("Lavender Blush")
        AddComboColorItem("Thistle")
        AddComboColorItem("Plum")
        AddComboColorItem("Violet")
        AddComboColorItem("Orchid")
        AddComboColorItem("Medium Orchid")
        AddComboColorItem("Dark Orchid")
        AddComboColorItem("Dark Violet")
        AddComboColorItem("Blue Violet")
        AddComboColorItem("Indigo")
        AddComboColorItem("Medium Purple")
        AddComboColorItem("Medium Slate Blue")
        AddComboColorItem("Slate Blue")
        AddComboColorItem("Dark Slate Blue")
    End Sub

    Private Sub AddComboColorItem(ByVal szName As String)
        Dim b As New clsBrushInfo(szName)
        ' Each call parses its name immediately, so the whole list is converted when the control
        ' is constructed.
        cb.Items.Add(b.ToComboBoxItem())
    End Sub

    Private Sub cb_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cb.SelectionChanged
        ' Skips the cleared selection that the Brush setter makes before it searches.
        If cb.SelectedItem Is Nothing Then Exit Sub
        If (m_bUserMode = False) Then Exit Sub

        Dim clrbrush As clsBrushInfo = cb.SelectedItem.Content
        m_Brush = clrbrush.objBrush
        cb.Background = m_Brush

        ' Passes the stored brush instance itself, the same one held by the item.
        RaiseEvent ColorSelected(m_Brush)

    End Sub




End Class
