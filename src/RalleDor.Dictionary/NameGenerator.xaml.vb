' Shows a grid of random, distinct names that the user can click to pick one. The name pools are
' embedded text resources, which CheckDatabaseIsLoaded loads the first time GetNames needs them
' and then keeps. On Loaded the combo is filled according to NameTypeMask and a first batch is
' drawn. After that the combo sets NameType and the search button redraws. Each batch fills Rows ×
' Columns cells in row-major order with NameGeneratorItemControl instances. Clicking one raises
' ItemSelected with its text, and the close button raises CloseMeRequest for the host to handle.
Imports System.Reflection
Imports System.Collections.Generic
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Interaction logic for NameGenerator.xaml
''' </summary>
Partial Public Class NameGeneratorControl

    Public Event ItemSelected(ByVal szName As String)
    Public Event CloseMeRequest()

    ''' <summary>
    ''' The person types fit within bits 1, 2 and 4 (mask 7) and Place is 8, which is what lets
    ''' CheckDatabaseIsLoaded choose which files to load.
    ''' </summary>
    Public Enum enumNameType
        None = 0
        Person_Male_First = 1
        Person_Female_First = 2
        Person_Last = 4
        Person_Male_Full = 5
        Person_Female_Full = 6
        Place = 8
    End Enum
    Public Enum enumNameTypeMask As Byte
        Person = 0
        Places = 1
    End Enum

    ''' <summary>
    ''' Set only after every file of its group has loaded, so a failed load is tried again on the
    ''' next GetNames.
    ''' </summary>
    Private m_isPersonDBLoaded As Boolean = False
    Private m_isPlacesDBLoaded As Boolean = False
    Public m_NameType As enumNameType = enumNameType.None
    Public m_NameTypeMask As enumNameTypeMask = enumNameTypeMask.Person

    Private m_objFemaleFirstNames As List(Of String) = New List(Of String)
    Private m_objMaleFirstNames As List(Of String) = New List(Of String)
    Private m_objLastNames As List(Of String) = New List(Of String)
    Private m_objPlaces As List(Of String) = New List(Of String)
    Private m_objRand As Random = New Random

    Private m_objNamesList As List(Of String) = New List(Of String)
    Private m_iSelectedIndex As Integer

#Region "Properties"
#Region "Rows/Cols"
    Private m_iColumns As Integer
    Public Property Columns() As Integer
        Get
            Return m_iColumns
        End Get
        Set(ByVal value As Integer)
            ' A negative count becomes 1, but 0 is kept, which gives no columns and an ItemCount
            ' of 0. The definitions are rebuilt from scratch each time.
            If value < 0 Then value = 1
            m_iColumns = value
            grdNames.ColumnDefinitions.Clear()
            For i As Integer = 1 To m_iColumns
                grdNames.ColumnDefinitions.Add(CreateColumnDefinition())
            Next
        End Set
    End Property
    ''' <summary>
    ''' With the default -1 the width stays unset, so the grid's star sizing shares the space
    ''' evenly. Any value from 0 up sets a fixed width.
    ''' </summary>
    Private Function CreateColumnDefinition(Optional ByVal iWidth As Integer = -1) As ColumnDefinition
        Dim colDef As ColumnDefinition = New ColumnDefinition
        If iWidth > -1 Then colDef.Width = New GridLength(iWidth)
        Return colDef
    End Function
    Private m_iRows As Integer
    Public Property Rows() As Integer
        Get
            Return m_iRows
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then value = 1
            m_iRows = value
            grdNames.RowDefinitions.Clear()
            For i As Integer = 1 To m_iRows
                grdNames.RowDefinitions.Add(CreateRowDefinition())
            Next
        End Set
    End Property

    Private Function CreateRowDefinition(Optional ByVal iHeight As Integer = -1) As RowDefinition
        Dim rowDef As RowDefinition = New RowDefinition
        If iHeight > -1 Then rowDef.Height = New GridLength(iHeight)
        Return rowDef
    End Function
#End Region

    ''' <summary>
    ''' Returns the number of items in the control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ItemCount() As Integer
        Get
            ' Also the number of names GetNames tries to draw: 3 columns by 4 rows gives 12.
            Return m_iColumns * m_iRows
        End Get
    End Property

    ''' <summary>
    ''' Access to the currently selected index of the name generator
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectedIndex() As Integer
        Get
            Return m_iSelectedIndex
        End Get
    End Property

    ''' <summary>
    ''' Clear the list of past names
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
        ' Only empties the name list. The items already shown stay in the grid until the next
        ' GetNames.
        m_objNamesList.Clear()
    End Sub
    ''' <summary>
    ''' The type of data the control is to display
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property NameType() As enumNameType
        Get
            Return m_NameType
        End Get
        Set(ByVal value As enumNameType)
            m_NameType = value
        End Set
    End Property

    Public Property NameTypeMask() As enumNameTypeMask
        Get
            Return m_NameTypeMask
        End Get
        Set(ByVal value As enumNameTypeMask)
            m_NameTypeMask = value
        End Set
    End Property

    Public Property CancelButtonVisible() As Boolean
        Get
            Return Me.btClose.Visibility = Windows.Visibility.Visible
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                Me.btClose.Visibility = Windows.Visibility.Visible
            Else
                ' Hidden rather than Collapsed, so the button keeps its space in the layout.
                Me.btClose.Visibility = Windows.Visibility.Hidden
            End If
        End Set
    End Property
#End Region

    Private Sub NameGenerator_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Both steps run on every Loaded, so the combo reflects NameTypeMask as it stands at that
        ' moment.
        SetComboToNameTypeMask()
        GetNames()
    End Sub

    Private Sub SetComboToNameTypeMask()
        Me.cbTypeMask.Items.Clear()
        If m_NameTypeMask = enumNameTypeMask.Person Then
            AddMaskComboItem("Male first names", enumNameType.Person_Male_First)
            AddMaskComboItem("Female first names", enumNameType.Person_Female_First)
            AddMaskComboItem("Last names", enumNameType.Person_Last)
            AddMaskComboItem("Male full names", enumNameType.Person_Male_Full)
            AddMaskComboItem("Female full names", enumNameType.Person_Female_Full)
        ElseIf m_NameTypeMask = enumNameTypeMask.Places Then
            AddMaskComboItem("Place names", enumNameType.Place)
        End If
    End Sub

    Private Sub AddMaskComboItem(ByVal szText As String, ByVal InsertNameType As enumNameType)
        Dim itemComboBox As ComboBoxItem = New ComboBoxItem
        itemComboBox.Content = szText
        ' Uid is a string, so the enum is stored as its number in text, e.g. "5" for male full
        ' names. cbTypeMask_SelectionChanged converts it back.
        itemComboBox.Uid = InsertNameType
        Dim iIndex As Integer = cbTypeMask.Items.Add(itemComboBox)
        ' Preselects the entry that matches the current NameType. If none matches, nothing is
        ' selected.
        If InsertNameType = m_NameType Then cbTypeMask.SelectedIndex = iIndex
    End Sub

    Public Function GetNames() As Boolean
        Dim i As Integer
        Dim col As Integer
        Dim row As Integer
        Dim tryCount As Integer

        Dim iCount As Integer = ItemCount()

        ' If a file can't be read, the grid is left as it was and False is returned.
        If CheckDatabaseIsLoaded() = False Then Return False

        i = 0
        tryCount = 0
        m_objNamesList.Clear()

        ' Draws until iCount distinct names are found or 1000 draws have been made. The cap ends
        ' the loop when the pool is too small: Person_Last with 10 distinct names and 12 cells
        ' gives 10 items.
        Do While i < iCount And tryCount < 1000

            Dim szName As String = GetRandomName()

            If m_objNamesList.Contains(szName) = False Then
                m_objNamesList.Add(szName)
                i = i + 1
            End If

            tryCount = tryCount + 1

        Loop

        col = 0
        row = 0
        grdNames.Children.Clear()

        For Each szName In m_objNamesList
            Dim nameGeneratorNewItem As NameGeneratorItemControl = New NameGeneratorItemControl(szName)
            ' 0.7 is the value the item returns to on mouse leave, so new items start in their
            ' idle look.
            nameGeneratorNewItem.Opacity = 0.7
            nameGeneratorNewItem.ToolTip = "Click to use " & szName

            AddHandler nameGeneratorNewItem.MouseLeftButtonDown, AddressOf ItemSelectedCallback

            Me.grdNames.Children.Add(nameGeneratorNewItem)
            Grid.SetColumn(nameGeneratorNewItem, col)
            Grid.SetRow(nameGeneratorNewItem, row)
            ' Row-major placement: with 3 columns, names 0–2 go to row 0 and name 3 wraps to
            ' column 0 of row 1.
            col = col + 1
            If col = m_iColumns Then
                col = 0
                row = row + 1
            End If
        Next
        Return True
    End Function

    Private Function GetRandomName() As String
        Select Case m_NameType
            Case enumNameType.Person_Male_First
                Return RandomNameLookup(m_objMaleFirstNames)

            Case enumNameType.Person_Female_First
                Return RandomNameLookup(m_objFemaleFirstNames)

            Case enumNameType.Person_Last
                Return RandomNameLookup(m_objLastNames)

            Case enumNameType.Person_Male_Full
                Return RandomNameLookup(m_objMaleFirstNames) & " " & RandomNameLookup(m_objLastNames)

            Case enumNameType.Person_Female_Full
                Return RandomNameLookup(m_objFemaleFirstNames) & " " & RandomNameLookup(m_objLastNames)

            Case enumNameType.Place
                Return RandomNameLookup(m_objPlaces)

        End Select
        ' Reached for None, e.g. before any combo entry is chosen.
        Return ""
    End Function

    Private Function RandomNameLookup(ByVal col As List(Of String)) As String
        Dim szName As String = ""
        Try
            ' Next's upper bound is exclusive, so iPos runs from 0 to Count−1. An empty list gives
            ' Next(0, 0) = 0, indexing then throws, and the empty catch returns an empty string.
            Dim iPos As Integer = m_objRand.Next(0, col.Count)
            szName = col(iPos)
        Catch ex As Exception

        End Try
        Return szName
    End Function

    Private Sub ItemSelectedCallback(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim itemSelected As NameGeneratorItemControl = CType(sender, NameGeneratorItemControl)
        RaiseEvent ItemSelected(itemSelected.ItemName)
    End Sub

    Private Function CheckDatabaseIsLoaded() As Boolean
        ' 7 is the combined mask of all person types. Person_Male_Full (5) And 7 = 5 takes this
        ' branch, while Place (8) And 7 = 0 falls through. None (0) matches neither branch and
        ' returns True without loading anything.
        If (m_NameType And (enumNameType.Person_Male_First Or enumNameType.Person_Male_Full Or enumNameType.Person_Female_First Or enumNameType.Person_Female_Full Or enumNameType.Person_Last)) Then
            If m_isPersonDBLoaded = False Then
                ' Every person type loads all three lists, since full names need both a first and
                ' a last list.
                If _LoadDBFile("PersonMaleNames.txt", m_objMaleFirstNames) = False Then Return False
                If _LoadDBFile("PersonFemaleNames.txt", m_objFemaleFirstNames) = False Then Return False
                If _LoadDBFile("PersonLastNames.txt", m_objLastNames) = False Then Return False
                m_isPersonDBLoaded = True
            End If
        ElseIf (m_NameType And enumNameType.Place) Then
            If m_isPlacesDBLoaded = False Then
                If _LoadDBFile("Places.txt", m_objPlaces) = False Then Return False
                m_isPlacesDBLoaded = True
            End If
        End If
        Return True
    End Function

    Private Function _LoadDBFile(ByVal szFile As String, ByRef objCollection As List(Of String)) As Boolean
        Try
            Dim szLine As String
            ' Cleared first, so a reload replaces the entries rather than appending to them.
            objCollection.Clear()

            Dim assembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
            Dim szAsm As String = assembly.GetName.Name
            ' The resource name is the assembly's simple name, a dot and the file name, so each
            ' file must be embedded under that exact name. A missing resource gives Nothing and
            ' returns False.
            Dim stream As System.IO.Stream = assembly.GetManifestResourceStream(szAsm & "." & szFile)
            If stream IsNot Nothing Then
                Using objReader As System.IO.StreamReader = New System.IO.StreamReader(stream, System.Text.Encoding.UTF8)

                    While objReader.EndOfStream() = False
                        szLine = objReader.ReadLine()
                        szLine = Trim(szLine)
                        szLine = LCase(szLine)
                        ' Normalises case: "  sMITH " becomes "Smith". A blank line makes
                        ' Substring(0, 1) throw, and the catch then returns False with the lines
                        ' read so far left in the list.
                        szLine = UCase(szLine.Substring(0, 1)) & szLine.Substring(1)
                        objCollection.Add(szLine)
                    End While
                End Using

                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
        Return False
    End Function

    Private Sub btSearch_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btSearch.Click
        GetNames()
    End Sub

    Private Sub cbTypeMask_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbTypeMask.SelectionChanged
        ' Converts the Uid text back to enumNameType. The new type takes effect on the next
        ' GetNames, e.g. via the search button.
        Dim itemComboBox As ComboBoxItem = DirectCast(cbTypeMask.SelectedItem, ComboBoxItem)
        If itemComboBox Is Nothing = False Then
            m_NameType = itemComboBox.Uid
        End If
    End Sub

    Private Sub btClose_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles btClose.Click
        RaiseEvent CloseMeRequest()
    End Sub
End Class
