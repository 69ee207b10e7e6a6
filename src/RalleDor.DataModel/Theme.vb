' Holds the application's color theme: twelve named palettes are built once, and the chosen one is
' turned into colors, solid brushes and gradient brushes for data binding. A palette is chosen by
' setting a choice's Selected to True. That raises SelectRequest, which ChoiceSelectRequest
' handles by clearing the old choice, recomputing every property in SetChoice, raising
' ThemeChanged and saving the index to settings. The constructor restores the saved index through
' that same path, with ThemeChanged held back until it finishes. Intermediate shades are
' interpolated between each palette's VeryDark and VeryLight values.
Imports System.Windows.Media
Imports System.ComponentModel
Imports System.Collections.ObjectModel

Public Class clsTheme
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Private Sub NotifyPropertyChanged(ByVal info As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
    End Sub

    ''' <summary>
    ''' Stays True until the constructor's first selection has run, so restoring the saved theme
    ''' raises no ThemeChanged event.
    ''' </summary>
    Private m_isInitializing As Boolean = True

    Public Sub New()
        InitializeChoices()
        ' Setting Selected raises SelectRequest, so this one assignment fills every color and
        ' brush before the constructor returns. ThemeIndex must lie from 0 to 11, or the
        ' collection indexer throws.
        m_objChoices(My.Settings.ThemeIndex).Selected = True
        m_isInitializing = False

        objTheme = Me
    End Sub

    'Public RGB Values For Easy Reference
    Public Property ColorVeryDark As Color
    Public Property ColorDark As Color
    Public Property ColorMid As Color
    Public Property ColorLight As Color
    Public Property ColorVeryLight As Color

    'Color Brushes For DataBinding
    Public Property BrushVeryDark As Brush
    Public Property BrushDark As Brush
    Public Property BrushMid As Brush
    Public Property BrushLight As Brush
    Public Property BrushVeryLight As Brush

    'Alternative Brushes
    Public Property BrushPanel As Brush
    Public Property Brush1 As Brush
    Public Property Brush2 As Brush
    Public Property Brush3 As Brush
    Public Property Brush4 As Brush

    'Font Colors
    Public Property MainFontColor As Color
    Public Property SubFontColor1 As Color
    Public Property MainFontBrush As Brush
    Public Property SubFontBrush1 As Brush
    Public Property isDarkTheme As Boolean

    'Color Choices
    Public Class clsChoice
        Implements INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Private Sub NotifyPropertyChanged(ByVal info As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(info))
        End Sub

        ''' <summary>
        ''' Index is not set here; InitializeChoices numbers the choices after all of them are
        ''' added.
        ''' </summary>
        Public Sub New(Theme As clsTheme, Name As String, VeryDark As clsThemeRGB, VeryLight As clsThemeRGB, MainFont As Color, SubFont As Color, Optional DarkTheme As Boolean = False)
            Me.objTheme = Theme
            Me.txtName = Name
            Me.rgbVeryDark = VeryDark
            Me.rgbVeryLight = VeryLight
            Me.clrMainFont = MainFont
            Me.clrSubFont = SubFont
            Me.bDarkTheme = DarkTheme
        End Sub

        Public Index As Integer

        Public Property txtName As String
        Public rgbVeryDark As clsThemeRGB
        Public rgbVeryLight As clsThemeRGB
        Public clrMainFont As Color
        Public clrSubFont As Color
        Public bDarkTheme As Boolean
        Public WithEvents objTheme As clsTheme
        Public ReadOnly Property Theme As Object
            Get
                Return objTheme
            End Get
        End Property

        'Selection-Logic
        Private m_bSelected As Boolean
        ''' <summary>
        ''' Raised only when Selected is set to True, and handled by the enclosing clsTheme.
        ''' </summary>
        Public Event SelectRequest(objChoice As clsChoice)
        Public Property Selected As Boolean
            Get
                Return m_bSelected
            End Get
            Set(value As Boolean)
                ' The event is raised before the value is stored. The handler sets the previous
                ' choice to False, and when that is this same choice, the assignment below puts
                ' True back, so reselecting the current theme leaves it selected.
                If value = True Then RaiseEvent SelectRequest(Me)
                m_bSelected = value
                NotifyPropertyChanged("Selected")
            End Set
        End Property

        ''' <summary>
        ''' WPF lists without an item template display ToString, so each entry shows its name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return txtName
        End Function
    End Class

    Private m_objChoice As clsChoice = Nothing
    Private m_objChoices As New ObservableCollection(Of clsChoice)
    ''' <summary>
    ''' m_objChoice is assigned during construction, so this returns the position of the current
    ''' choice within objChoices.
    ''' </summary>
    Public ReadOnly Property idChoice As Integer
        Get
            Return m_objChoice.Index
        End Get
    End Property
    Public ReadOnly Property objChoices As ObservableCollection(Of clsChoice)
        Get
            Return m_objChoices
        End Get
    End Property

    ''' <summary>
    ''' The order of these Add calls fixes each choice's Index, and so which palette a saved
    ''' ThemeIndex restores; reordering them changes what existing settings load.
    ''' </summary>
    Private Sub InitializeChoices()
        m_objChoices.Add(New clsChoice(Me, "Metallic", New clsThemeRGB(164, 164, 164), New clsThemeRGB(200, 200, 200), Colors.Black, Color.FromRgb(128, 128, 128)))
        m_objChoices.Add(New clsChoice(Me, "Stone", New clsThemeRGB(50, 50, 50), New clsThemeRGB(90, 90, 90), Colors.White, Colors.LightGray, True))
        m_objChoices.Add(New clsChoice(Me, "Goth", New clsThemeRGB(140, 0, 0), New clsThemeRGB(0, 0, 0), Colors.White, Color.FromRgb(188, 164, 164), True))
        m_objChoices.Add(New clsChoice(Me, "Sunrise", New clsThemeRGB(215, 215, 0), New clsThemeRGB(255, 255, 192), Colors.Black, Color.FromRgb(143, 144, 38)))
        m_objChoices.Add(New clsChoice(Me, "Explosion", New clsThemeRGB(220, 100, 0), New clsThemeRGB(255, 255, 192), Colors.Black, Color.FromRgb(102, 46, 0)))
        m_objChoices.Add(New clsChoice(Me, "Red Rage", New clsThemeRGB(255, 0, 0), New clsThemeRGB(255, 220, 220), Colors.Black, Color.FromRgb(255, 240, 240)))
        m_objChoices.Add(New clsChoice(Me, "Pretty", New clsThemeRGB(254, 74, 184), New clsThemeRGB(255, 212, 215), Colors.Black, Color.FromRgb(178, 0, 101)))
        m_objChoices.Add(New clsChoice(Me, "Royal", New clsThemeRGB(13, 0, 130), New clsThemeRGB(142, 96, 187), Colors.White, Color.FromRgb(255, 200, 255), True))
        m_objChoices.Add(New clsChoice(Me, "Lagoon", New clsThemeRGB(16, 194, 220), New clsThemeRGB(174, 246, 249), Colors.Black, Color.FromRgb(17, 103, 113)))
        m_objChoices.Add(New clsChoice(Me, "Ocean", New clsThemeRGB(0, 0, 60), New clsThemeRGB(74, 74, 174), Colors.White, Color.FromRgb(173, 173, 218), True))
        m_objChoices.Add(New clsChoice(Me, "Spring", New clsThemeRGB(196, 210, 113), New clsThemeRGB(238, 242, 214), Colors.Black, Color.FromRgb(9, 62, 9)))
        m_objChoices.Add(New clsChoice(Me, "Wood", New clsThemeRGB(195, 70, 24), New clsThemeRGB(227, 193, 130), Color.FromRgb(195, 70, 24), Color.FromRgb(75, 35, 17)))

        Dim z As Integer = 0
        For Each objChoice As clsChoice In m_objChoices
            objChoice.Index = z
            AddHandler objChoice.SelectRequest, AddressOf ChoiceSelectRequest
            z += 1
        Next

    End Sub

    Public Event ThemeChanged()
    Private Sub ChoiceSelectRequest(objChoice As clsChoice)
        ' Setting False raises no SelectRequest, so clearing the old choice does not re-enter this
        ' handler.
        If Not m_objChoice Is Nothing Then m_objChoice.Selected = False
        SetChoice(objChoice)

        ' ThemeChanged fires after every color property holds the new palette but before
        ' m_objChoice is updated, so a handler reading idChoice still gets the previous index.
        If m_isInitializing = False Then
            RaiseEvent ThemeChanged()
        End If

        m_objChoice = objChoice
        ' Indexes run from 0 to 11, so the byte conversion cannot overflow. The setting is saved
        ' on every selection, including the one the constructor makes.
        My.Settings.ThemeIndex = CByte(objChoice.Index)
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Each brush is a new object followed by its own notification, so bound elements receive a
    ''' replacement rather than a modified brush.
    ''' </summary>
    Private Sub SetChoice(objChoice As clsChoice)
        'Public RGB Values For Easy Reference
        isDarkTheme = objChoice.bDarkTheme
        NotifyPropertyChanged("isDarkTheme")
        ColorVeryDark = objChoice.rgbVeryDark.ToColor()
        NotifyPropertyChanged("ColorVeryDark")
        ' Each channel starts at VeryDark and moves toward VeryLight by the given fraction. For
        ' Metallic red, 164 + (200 - 164) * 0.25 gives 173. For Goth red, where VeryLight is 0, it
        ' gives 140 + (0 - 140) * 0.25 = 105, so "Dark" stays nearer VeryDark.
        ColorDark = GetRangeColor(objChoice.rgbVeryDark, objChoice.rgbVeryLight, 0.25)
        NotifyPropertyChanged("ColorDark")
        ColorMid = GetRangeColor(objChoice.rgbVeryDark, objChoice.rgbVeryLight, 0.5)
        NotifyPropertyChanged("ColorMid")
        ColorLight = GetRangeColor(objChoice.rgbVeryDark, objChoice.rgbVeryLight, 0.75)
        NotifyPropertyChanged("ColorLight")
        ColorVeryLight = objChoice.rgbVeryLight.ToColor()
        NotifyPropertyChanged("ColorVeryLight")

        'Color Brushes For DataBinding
        BrushVeryDark = New SolidColorBrush(objChoice.rgbVeryDark.ToColor)
        NotifyPropertyChanged("BrushVeryDark")
        BrushDark = New SolidColorBrush(ColorDark)
        NotifyPropertyChanged("BrushDark")
        BrushMid = New SolidColorBrush(ColorMid)
        NotifyPropertyChanged("BrushMid")
        BrushLight = New SolidColorBrush(ColorLight)
        NotifyPropertyChanged("BrushLight")
        BrushVeryLight = New SolidColorBrush(objChoice.rgbVeryLight.ToColor)
        NotifyPropertyChanged("BrushVeryLight")

        ' With the angle form of LinearGradientBrush, 0 runs left to right and 90 runs top to
        ' bottom. The panel fades from white at the top to VeryLight at the bottom.
        BrushPanel = New LinearGradientBrush(Colors.White, objChoice.rgbVeryLight.ToColor, 90)
        NotifyPropertyChanged("BrushPanel")

        'Alternative Brushes
        Brush1 = New LinearGradientBrush(objChoice.rgbVeryLight.ToColor, objChoice.rgbVeryDark.ToColor, 0)
        NotifyPropertyChanged("Brush1")
        Brush2 = New LinearGradientBrush(objChoice.rgbVeryLight.ToColor, objChoice.rgbVeryDark.ToColor, 90)
        NotifyPropertyChanged("Brush2")
        Brush3 = New LinearGradientBrush(objChoice.rgbVeryDark.ToColor, objChoice.rgbVeryLight.ToColor, 0)
        NotifyPropertyChanged("Brush3")
        Brush4 = New LinearGradientBrush(objChoice.rgbVeryDark.ToColor, objChoice.rgbVeryLight.ToColor, 90)
        NotifyPropertyChanged("Brush4")

        'Font Colors
        MainFontColor = objChoice.clrMainFont
        NotifyPropertyChanged("MainFontColor")
        SubFontColor1 = objChoice.clrSubFont
        NotifyPropertyChanged("SubFontColor1")

        MainFontBrush = New SolidColorBrush(objChoice.clrMainFont)
        NotifyPropertyChanged("MainFontBrush")
        SubFontBrush1 = New SolidColorBrush(objChoice.clrSubFont)
        NotifyPropertyChanged("SubFontBrush1")
    End Sub

    ''' <summary>
    ''' Integer times Single gives a Single, and CInt rounds halves to the even number. For Pretty
    ''' red at 0.5, (255 - 254) * 0.5 + 254 = 254.5 becomes 254. With a fraction from 0 to 1, each
    ''' result lies between the two byte endpoints, so ToColor accepts it.
    ''' </summary>
    Private Function GetRangeColor(VeryDark As clsThemeRGB, VeryLight As clsThemeRGB, iMidRange As Single) As Color
        Dim nColor As New clsThemeRGB(0, 0, 0)

        nColor.Red = CInt(((VeryLight.Red - VeryDark.Red) * iMidRange) + VeryDark.Red)
        nColor.Green = CInt(((VeryLight.Green - VeryDark.Green) * iMidRange) + VeryDark.Green)
        nColor.Blue = CInt(((VeryLight.Blue - VeryDark.Blue) * iMidRange) + VeryDark.Blue)

        Return nColor.ToColor
    End Function

End Class

''' <summary>
''' Channels are stored as Integer, so out-of-range values can be assigned. ToColor then converts
''' them with CByte, which throws OverflowException for anything outside 0 to 255.
''' </summary>
Public Class clsThemeRGB
    Public Sub New(ByVal iRed As Integer, ByVal iGreen As Integer, ByVal iBlue As Integer)
        Red = iRed
        Green = iGreen
        Blue = iBlue
    End Sub

    Public Function ToColor() As Color
        Return Color.FromRgb(CByte(Red), CByte(Green), CByte(Blue))
    End Function

    Public Property Red As Integer
    Public Property Green As Integer
    Public Property Blue As Integer
End Class
