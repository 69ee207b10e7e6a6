' Runs a modal dialog that collects a name, rich-text notes and optional attribute values for a
' new story element, then fills in the element the caller passed to the constructor. On load it
' places the window near the mouse, picks the type label from the element's runtime type, and
' loads a list of suggested attributes from an embedded text resource. Back and Next cycle through
' that list, and each key release stores the typed value on the suggestion being shown. Finish
' copies the name, the notes and every suggestion that has a value onto the element, and publishes
' it through objItem. Callers read objItem after ShowDialog, where Nothing means the user
' cancelled; UDCharacter is one element type that is created this way.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Public Class dlgNewElement
    'Used for creating new Characters, Places, Things, Events and Twists
    Public objItem As UDElement = Nothing
    ''' <summary>
    ''' This is the element being built, supplied by the caller; only Finish writes to it.
    ''' </summary>
    Private m_objItem As UDElement
    Private m_szType As String = ""
    Private m_objSuggestionElements As New List(Of UDElement.clsElementAttribute)
    ''' <summary>
    ''' Starting at -1 makes the first Next step land on index 0.
    ''' </summary>
    Private idxAttrib As Integer = -1
    ''' <summary>
    ''' This refers to the same object as the list entry, so text stored here by KeyUp is what
    ''' Finish later reads from m_objSuggestionElements.
    ''' </summary>
    Private objCurrentAttrib As UDElement.clsElementAttribute

    Public Sub New(ByVal objItem As UDElement)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        m_objItem = objItem

        Me.Owner = Application.Current.MainWindow
        ' Binding against the dialog itself lets the XAML reach properties such as Theme.
        Me.DataContext = Me
    End Sub

    Private Sub NewElement_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Closing fires for Cancel, for Finish and for the title-bar close; once Finish has set
        ' objItem, the prompt is skipped. Any answer other than Yes, including Cancel, keeps the
        ' dialog open.
        If objItem Is Nothing Then
            If modMain.ProductMessageBox("You are about to cancel adding this new " + m_szType + ". Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor Cancel " + m_szType) <> MsgBoxResult.Yes Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub NewElement_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        'Set position of dialog so that it appears below the mouse pos
        Dim objMousePoint As Point = Mouse.GetPosition(Application.Current.MainWindow)
        ' The mouse point is relative to the main window. For example, with an 800-high main
        ' window and a 300-high dialog, a mouse Y of 600 exceeds 500, so Top becomes 460; a mouse
        ' Y of 200 gives Top 200. Left is not clamped.
        If objMousePoint.Y > Application.Current.MainWindow.ActualHeight - Me.ActualHeight Then
            Me.Top = Application.Current.MainWindow.ActualHeight - Me.ActualHeight - 40
        Else
            Me.Top = objMousePoint.Y
        End If
        Me.Left = objMousePoint.X

        ' If the element matches none of the five types, m_szType stays empty and the title reads
        ' just "New ".
        If TypeOf (m_objItem) Is UDCharacter Then
            SetupForCharacter()
        ElseIf TypeOf (m_objItem) Is UDPlace Then
            SetupForPlace()
        ElseIf TypeOf (m_objItem) Is UDThing Then
            SetupForThing()
        ElseIf TypeOf (m_objItem) Is UDEvent Then
            SetupForEvent()
        ElseIf TypeOf (m_objItem) Is UDTwist Then
            SetupForTwist()
        End If
        Me.Title = "New " & m_szType
        imgType.Source() = m_objItem.imgTreeViewImage
        ' This must run after the type checks above, because the resource it loads depends on the
        ' same runtime type.
        CreateAttributeSuggestions()
        txtName.Focus()
    End Sub

    Private Sub SetupForCharacter()
        m_szType = "Character"
    End Sub

    Private Sub SetupForPlace()
        m_szType = "Place"
        ' Setting the width to zero collapses the header grid's third column, so only characters
        ' keep that column visible.
        grdHeader.ColumnDefinitions(2).Width = New GridLength(0)
    End Sub

    Private Sub SetupForThing()
        m_szType = "Thing"
        grdHeader.ColumnDefinitions(2).Width = New GridLength(0)
    End Sub

    Private Sub SetupForEvent()
        m_szType = "Event"
        grdHeader.ColumnDefinitions(2).Width = New GridLength(0)
    End Sub

    Private Sub SetupForTwist()
        m_szType = "Twist"
        grdHeader.ColumnDefinitions(2).Width = New GridLength(0)
    End Sub

    Public ReadOnly Property Theme As clsTheme
        Get
            Return objTheme
        End Get
    End Property

    Private Sub CreateAttributeSuggestions()
        'Create some hints for the character's attributes
        Dim szAttribSuggestions As String = ""
        If TypeOf (m_objItem) Is UDCharacter Then
            szAttribSuggestions = GetResourceContentsFromEntryAssembly("CharacterAttributeSuggestions.txt")
        ElseIf TypeOf (m_objItem) Is UDPlace Then
            szAttribSuggestions = GetResourceContentsFromEntryAssembly("PlaceAttributeSuggestions.txt")
        ElseIf TypeOf (m_objItem) Is UDThing Then
            szAttribSuggestions = GetResourceContentsFromEntryAssembly("ThingAttributeSuggestions.txt")
        ElseIf TypeOf (m_objItem) Is UDEvent Then
            szAttribSuggestions = GetResourceContentsFromEntryAssembly("EventAttributeSuggestions.txt")
        ElseIf TypeOf (m_objItem) Is UDTwist Then
            szAttribSuggestions = GetResourceContentsFromEntryAssembly("TwistAttributeSuggestions.txt")
        End If
        ' When the resource is empty, the list stays empty, the Next call below returns at once,
        ' and the attribute area stays blank.
        If szAttribSuggestions <> "" Then LoadSuggestionAttribGroup(szAttribSuggestions)
        ' The Next handler is called directly to show the first suggestion (index -1 becomes 0);
        ' it never reads its arguments, so Nothing is acceptable.
        btAttribNext_Click(Nothing, Nothing)
    End Sub

    Private Sub LoadSuggestionAttribGroup(ByVal szAttribSuggestions As String)
        Dim objLines() As String, objPair() As String
        Try
            ' Each non-empty CRLF-separated line has the form "number~key". The number is
            ' converted to eAttributeType, and the value starts empty.
            objLines = Split(szAttribSuggestions, vbCrLf)
            For Each strLine As String In objLines
                If strLine = "" Then Continue For
                objPair = Split(strLine, "~")
                ' A line with a non-numeric number or no "~" throws, which ends the loop;
                ' suggestions parsed before that line are kept and the rest are dropped.
                m_objSuggestionElements.Add(New UDElement.clsElementAttribute(CType(CInt(objPair(0)), UDElement.eAttributeType), objPair(1), ""))
            Next
        Catch ex As Exception
            'There is probably a corrupt entry in the lookup list of words - ignore
        End Try
    End Sub

    Private Sub btAttribNext_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btAttribNext.Click
        If m_objSuggestionElements.Count = 0 Then Exit Sub
        idxAttrib += 1
        ' Moving forward wraps around: with 3 suggestions the index runs 0, 1, 2, 0.
        If idxAttrib = m_objSuggestionElements.Count Then
            idxAttrib = 0
        End If
        objCurrentAttrib = m_objSuggestionElements(idxAttrib)
        SetUIToCurrentAttrib()
        txtAttribDesc.Focus()
    End Sub

    Private Sub btAttribBack_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btAttribBack.Click
        If m_objSuggestionElements.Count = 0 Then Exit Sub
        idxAttrib -= 1
        ' Moving back from index 0 wraps to Count - 1.
        If idxAttrib < 0 Then
            idxAttrib = m_objSuggestionElements.Count - 1
        End If
        objCurrentAttrib = m_objSuggestionElements(idxAttrib)
        SetUIToCurrentAttrib()
        txtAttribDesc.Focus()
    End Sub

    Private Sub SetUIToCurrentAttrib()
        ' Values stored on a suggestion reappear here when the user navigates back to it.
        tbAttrib.Text = objCurrentAttrib.txtKey
        txtAttribDesc.Text = objCurrentAttrib.txtValue
    End Sub

    Private Sub txtAttribDesc_KeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles txtAttribDesc.KeyUp
        ' This is Nothing when no suggestions were loaded.
        If objCurrentAttrib Is Nothing Then Exit Sub
        objCurrentAttrib.txtValue = txtAttribDesc.Text
    End Sub

    Private Sub btCancel_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        Me.Close()
    End Sub

    Private Sub btFinish_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btFinish.Click
        ' An empty name keeps the dialog open; a name made only of spaces is accepted.
        If txtName.Text = "" Then
            modMain.ProductMessageBox("Please give your new " + m_szType + " a name", MsgBoxStyle.OkOnly, "RalleDor")
            Exit Sub
        End If

        m_objItem.txtName = txtName.Text
        ' The notes are taken from the rich text box's document through CloneFlowDocumentObject.
        m_objItem.objFDNotes = CloneFlowDocumentObject(rtb.Document)
        ' Only suggestions that received a value are attached, and they are the same objects held
        ' in the suggestion list.
        For Each objAttrib As UDElement.clsElementAttribute In m_objSuggestionElements
            If objAttrib.txtValue.Length > 0 Then
                m_objItem.objAttribs.Add(objAttrib)
            End If
        Next

        ' objItem is set before Close so that the Closing handler does not ask for confirmation.
        objItem = m_objItem
        Me.Close()
    End Sub

    Private Sub btSuggestions_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles btSuggestions.Click
        Dim objDialog As New dlgCharacterNames
        objDialog.ShowDialog()
        Dim szSuggestion As String = objDialog.SelectedName
        ' If the name picker returns an empty selection, the name already typed is left unchanged.
        If szSuggestion <> "" Then
            txtName.Text = szSuggestion
        End If
    End Sub

End Class


Public Class UDCharacter
    Inherits UDElement

    ''' <summary>
    ''' Only the icons are set here; the name and parent are expected to be filled in afterwards,
    ''' for example by XML reading.
    ''' </summary>
    Public Sub New()
        'Required for xml deserialization
        MyBase.New()
        txtTreeIcon = "/Classes/UDElements/UDCharacters/character48.png"
        txtTreeIconSelected = "/Classes/UDElements/UDCharacters/character48.png"
    End Sub

    Public Sub New(szName As String, objParent As DataModel.UDObject)
        MyBase.New()
        ' The parent is assigned straight to the base class's field.
        m_objParent = objParent
        txtName = szName
        txtTreeIcon = "/Classes/UDElements/UDCharacters/character48.png"
        txtTreeIconSelected = "/Classes/UDElements/UDCharacters/character48.png"
    End Sub

    Public Overrides ReadOnly Property txtType As String
        Get
            Return "Character"
        End Get
    End Property

    Public Overrides Function GetContextMenu() As ContextMenu
        Dim objMenu As New ContextMenu
        ' RenameMe and DeleteMe are inherited from the base element classes.
        objMenu.Items.Add(NewContextMenuItem("Rename Character", AddressOf RenameMe, True))
        objMenu.Items.Add(New Separator())
        objMenu.Items.Add(NewContextMenuItem("Delete Character", AddressOf DeleteMe, True))
        Return objMenu
    End Function

End Class
