' A canvas for editing a thought rebuilds its right-click menu when it loads and again on every
' right-button press. Each menu item hands off to a base-canvas add method, to pasting from
' objThoughtCloner, or to hiving. Hiving moves everything on the canvas into a new Free Thought
' and leaves one link to it behind. Data is collected from both the owner and the thought before
' the copy is made and again after the canvas is replaced.
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.IO
Imports System.Windows
Imports RalleDor.DataModel

Public Class clsThoughtsEditor
    Inherits clsGenericCanvas
    Public Sub New()
        MyBase.New()
    End Sub
    Private Sub clsThoughtsEditor_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ContextMenu = GetContextMenu()
    End Sub
    ''' <summary>
    ''' The menu is rebuilt on the preview event, before it opens, so any change in bRestricted or
    ''' in the cloner since loading is reflected.
    ''' </summary>
    Private Sub clsThoughtsEditor_PreviewMouseRightButtonDown(sender As Object, e As Input.MouseButtonEventArgs) Handles Me.PreviewMouseRightButtonDown
        ContextMenu = GetContextMenu()
    End Sub
    ''' <summary>
    ''' Label and sticky notes are always enabled, while every other add item and the paste item are
    ''' disabled while bRestricted is set.
    ''' </summary>
    Public Function GetContextMenu() As ContextMenu
        Dim CM As New ContextMenu
        CM.Items.Add(NewContextMenuItem("Add New Label Note",
                                        Sub() AddNewLabel(),
                                        True, False))
        CM.Items.Add(NewContextMenuItem("Add New Sticky Note",
                                        Sub() AddNewSticky(),
                                        True, False))
        CM.Items.Add(NewContextMenuItem("Add New Index Card",
                                        Sub() AddNewIndexCard(),
                                        Not bRestricted, False))
        CM.Items.Add(NewContextMenuItem("Add New Card Deck",
                                        Sub() AddNewCardDeck(),
                                        Not bRestricted, False))
        CM.Items.Add(NewContextMenuItem("Add New Image",
                                        Sub() AddNewImage(),
                                        Not bRestricted, False))
        CM.Items.Add(NewContextMenuItem("Add New Webpage",
                                        Sub() AddNewWebpage(),
                                        Not bRestricted, False))
        CM.Items.Add(NewContextMenuItem("Add New File Link",
                                        Sub() AddNewFileLink(),
                                        Not bRestricted, False))
        CM.Items.Add(NewContextMenuItem("Add New Folder Link",
                                        Sub() AddNewFolderLink(),
                                        Not bRestricted, False))
        CM.Items.Add(NewContextMenuItem("Add New Thought Link",
                                        Sub() AddNewThoughtLink(),
                                        Not bRestricted, False))
        ' The paste item appears only when the cloner holds a serialised child, and its caption
        ' names that child's type.
        If objThoughtCloner.IsActive Then
            CM.Items.Add(New Separator)
            CM.Items.Add(NewContextMenuItem("Paste " & objThoughtCloner.ChildTypeString,
                                            Sub() PasteThoughtControl(),
                                            Not bRestricted, False))
        End If
        CM.Items.Add(New Separator)
        CM.Items.Add(NewContextMenuItem("Hive to a Free Thought",
                                            Sub() HiveToFreeThought(),
                                            True, False))
        Return CM
    End Function
    ''' <summary>
    ''' The canvas content is copied into a new Free Thought and replaced by one link to it. An
    ''' exception before the canvas is emptied puts the canvas back as it was, and either way the
    ''' failure is shown.
    ''' </summary>
    Private Sub HiveToFreeThought()
        Dim msg As String = "You about to hive the contents of this thoughts canvas to a new Free Thought." & vbCrLf & vbCrLf
        msg &= "This will move these contents to a thought canvas in a new Free Thought. " &
               "After moving the contents they will be removed from this canvas and replaced by a single Thoughts Link to the new Free Thought." & vbCrLf & vbCrLf
        msg &= "This is usually used when your canvas gets a bit cluttered or you find that it needs breaking down into sub thoughts. " &
               "Hiving a thoughts canvas cannot not be undone." & vbCrLf & vbCrLf
        msg &= "Are you sure you want to hive this thoughts canvas into a new Free Thought?"

        ' Any answer other than Yes, including Cancel, leaves the canvas untouched.
        If ProductMessageBox(msg, MsgBoxStyle.YesNoCancel, "RalleDor") <> MsgBoxResult.Yes Then Exit Sub

        ' The count is taken before the temporary link is added, so the catch block can find that
        ' link at index iChildren.
        Dim iChildren As Integer = objCanvasChildren.Count
        Dim bCleared As Boolean = False
        Try
            For Each objChild As clsThoughtCanvasChild In objCanvasChildren
                ' Children shift 80 right and 80 down to clear space for the link at (1,1); for
                ' example, a child at (10,20) moves to (90,100), and the catch block reverses
                ' this.
                objChild.Position = (New Point(objChild.Position.X + 80, objChild.Position.Y + 80))
            Next
            ' This link points back to the current thought, so the copied canvas in the new Free
            ' Thought carries a way back here.
            AddNewThoughtLink(objThought, New Point(1, 1))
            ' The owner's editor answers the owner's request, a free thought's editor the
            ' thought's own, so both are asked.
            objThought.objParent.CollectAllData()
            objThought.CollectAllData()

            Dim objThoughts As UDThoughts = objThought.objDocument.objThoughts
            Dim strName As String = "From " & objThought.objParent.txtName
            Dim objNewThought As UDThought = objThoughts.AddThought(strName, False, False)
            If objNewThought Is Nothing Then Exit Sub
            ' The copy is taken after the data is collected, so it includes the shifted children
            ' and the back-link; the name is set again afterwards so it keeps the "From" name
            ' whatever the copy carried over.
            objNewThought.CopyValuesFromAnother(objThought)
            objNewThought.txtName = strName

            ' Once the canvas is emptied it cannot be restored, and bCleared stops the catch block
            ' from shifting children that are gone.
            objCanvasChildren.Clear()
            bCleared = True
            AddNewThoughtLink(objNewThought, New Point(5, 5))
            ' Data is collected again so the owner and the thought store the canvas as the single
            ' new link.
            objThought.objParent.CollectAllData()
            objThought.CollectAllData()
        Catch ex As Exception
            If Not bCleared Then
                ' The temporary link is removed only if the count grew past the saved count, which
                ' shows it was added.
                If objCanvasChildren.Count > iChildren Then DeleteChild(objCanvasChildren(iChildren))
                For Each objChild As clsThoughtCanvasChild In objCanvasChildren
                    objChild.Position = New Point(objChild.Position.X - 80, objChild.Position.Y - 80)
                Next
            End If
            ProductMessageBox("The thoughts canvas could not be hived. " & ex.Message, MsgBoxStyle.OkOnly, "RalleDor")
        End Try
    End Sub
    ''' <summary>
    ''' The clone is placed at the cursor, marked as not belonging to a side-note canvas, and tied
    ''' to this editor's thought.
    ''' </summary>
    Public Overrides Sub PasteThoughtControl()
        If Not objThoughtCloner.IsActive Then Exit Sub

        AddChildControlAtCursor(objThoughtCloner.GetCanvasChild(Me, False, objThought), New Point, False, True)
    End Sub
End Class
