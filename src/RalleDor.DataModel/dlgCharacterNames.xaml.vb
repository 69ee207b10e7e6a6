' A window where the user builds a character name from generated first and last names, from a
' random lucky dip, or by typing. Each name side keeps a history of pages (lists of names) and a
' current page index. Next moves forward and creates a new random page when it passes the end, and
' Back revisits stored pages. Picking a list item stores that part and rebuilds the text box from
' both parts. Callers read SelectedName after the window closes.
Imports System.Windows
Imports System.Windows.Controls
Imports RalleDor.Dictionary

Public Class dlgCharacterNames : Inherits Window
    '//
    '//Properties
    '//
    Public ReadOnly Property SelectedName() As String
        Get
            ' Trim drops the stray space left when only one part is set, and returns an empty
            ' string after Cancel.
            Return Trim(txtName.Text)
        End Get
    End Property
    '//
    '//Names
    '//
    Private m_szFirstName As String = ""
    Private m_szLastName As String = ""
    '//
    '//Dictionary
    '//
    Private m_objNamesDict As New clsCharacterNameDictionary
    '//
    '//Name Generator Lists
    '//
    Private m_objFirstNames As New List(Of List(Of String))
    ''' <summary>
    ''' -1 means no page exists yet, so the first Next call moves to 0 and creates page one.
    ''' </summary>
    Private idxFirstNameList As Integer = -1
    '//
    Private m_objLastNames As New List(Of List(Of String))
    Private idxLastNameList As Integer = -1
    '//
    '//Main
    '//
    Sub New()
        InitializeComponent()
        Owner = Application.Current.MainWindow
        DataContext = Me
    End Sub
    '//
    Private Sub dlgCharacterNames_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' The Next handlers ignore sender and e, so calling them with Nothing fills both lists
        ' with a first page when the window opens.
        btFirstNameNext_Click(Nothing, Nothing)
        btLastNameNext_Click(Nothing, Nothing)
        txtName.Focus()
    End Sub
    '//
    Public ReadOnly Property Theme As clsTheme
        Get
            Return objTheme
        End Get
    End Property
    '//
    '//Name
    '//
    Private Sub btLuckyDip_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btLuckyDip.Click
        Dim szRand As String = m_objNamesDict.GetRandomName(clsCharacterNameDictionary.eNameType.Any)
        ' Only the first two space-separated pieces are used. A single-word result leaves the
        ' previous last name in place.
        Dim szNames() As String = Split(szRand, " ")
        '//
        m_szFirstName = szNames(0)
        If szNames.Length > 1 Then
            m_szLastName = szNames(1)
        End If
        '//
        txtName.Text = Trim(m_szFirstName & " " & m_szLastName)
    End Sub
    '//
    '//First Names
    '//
    Private Sub btFirstNameBack_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btFirstNameBack.Click
        idxFirstNameList -= 1
        ' This clamps the index at the first page, where Back is disabled below.
        If idxFirstNameList < 0 Then idxFirstNameList = 0
        SetListContents(lvFirstNames, m_objFirstNames(idxFirstNameList))
        '//
        If idxFirstNameList = 0 Then btFirstNameBack.IsEnabled = False
    End Sub
    '//
    Private Sub btFirstNameNext_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btFirstNameNext.Click
        idxFirstNameList += 1
        ' A page is only generated past the end of the history. For example, after Next, Next and
        ' Back the index is 0 and Count is 2, so the next Next moves to 1 and shows the stored
        ' page again.
        If idxFirstNameList >= m_objFirstNames.Count Then
            Dim objList As New List(Of String)
            ' Each first-name page holds ten names of the type chosen in cbFirstNameType.
            For i = 1 To 10
                objList.Add(GetFirstName())
            Next
            m_objFirstNames.Add(objList)
            SetListContents(lvFirstNames, objList)
        Else
            SetListContents(lvFirstNames, m_objFirstNames(idxFirstNameList))
        End If
        '//
        btFirstNameBack.IsEnabled = True
    End Sub
    '//
    Private Sub lvFirstNames_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lvFirstNames.SelectionChanged
        ' SelectedItem is Nothing when the list is cleared or has no selection, so paging can
        ' blank the chosen first name.
        m_szFirstName = lvFirstNames.SelectedItem
        txtName.Text = Trim(m_szFirstName & " " & m_szLastName)
    End Sub
    '//
    Private Function GetFirstName() As String
        Select Case cbFirstNameType.SelectedIndex
            Case 0 '//Male First Name
                Return m_objNamesDict.GetRandomName(clsCharacterNameDictionary.eNameType.MaleName)
            Case 1 '//Female First Name
                Return m_objNamesDict.GetRandomName(clsCharacterNameDictionary.eNameType.FemaleName)
            Case Else
                ' Any other type index adds empty strings to the page.
                Return ""
        End Select
    End Function
    '//
    '//Last Names
    '//
    Private Sub btLastNameBack_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btLastNameBack.Click
        idxLastNameList -= 1
        If idxLastNameList < 0 Then idxLastNameList = 0
        SetListContents(lvLastNames, m_objLastNames(idxLastNameList))
        '//
        If idxLastNameList = 0 Then btLastNameBack.IsEnabled = False
    End Sub
    '//
    Private Sub btLastNameNext_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btLastNameNext.Click
        idxLastNameList += 1
        If idxLastNameList >= m_objLastNames.Count Then
            Dim objList As New List(Of String)
            ' Last-name pages hold twelve names rather than ten.
            For i = 1 To 12
                objList.Add(m_objNamesDict.GetRandomName(clsCharacterNameDictionary.eNameType.LastName))
            Next
            m_objLastNames.Add(objList)
            SetListContents(lvLastNames, objList)
        Else
            SetListContents(lvLastNames, m_objLastNames(idxLastNameList))
        End If
        '//
        btLastNameBack.IsEnabled = True
    End Sub
    '//
    Private Sub lvLastNames_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles lvLastNames.SelectionChanged
        m_szLastName = lvLastNames.SelectedItem
        txtName.Text = Trim(m_szFirstName & " " & m_szLastName)
    End Sub
    '//
    Private Function GetLastName() As String
        Return m_objNamesDict.GetRandomName(clsCharacterNameDictionary.eNameType.LastName)
    End Function
    '//
    '//Utilities
    '//
    Private Sub SetListContents(ByVal objLV As ListView, ByVal objList As List(Of String))
        ' Clearing before filling makes each page replace the previous one instead of adding to
        ' it.
        objLV.Items.Clear()
        For Each szItem As String In objList
            objLV.Items.Add(szItem)
        Next
    End Sub
    '//
    '//Buttons
    '//
    Private Sub btCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        ' An empty text makes SelectedName return an empty string, which tells the caller the
        ' dialog was cancelled. Use keeps the text.
        txtName.Text = ""
        Close()
    End Sub
    '//
    Private Sub btUse_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btUse.Click
        Close()
    End Sub
End Class
