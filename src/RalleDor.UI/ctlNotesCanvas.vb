' A canvas for side notes whose right-click menu adds sticky notes, index cards, decks, images,
' web pages, and file, folder and thought links at the cursor, and pastes whatever child the
' shared cloner holds. The menu is rebuilt on load and on each right-button press, so Paste
' appears only while the cloner is active. Each new child gets this canvas as its host, and
' thought links and pasted children are flagged as side-note children before they are added.
Imports System.Windows.Controls
Imports RalleDor.DataModel

Public Class ctlNotesCanvas
    Inherits clsGenericCanvas

    Public Sub New()
        MyBase.new()
        ' Set before any content is loaded, so thought links read into this canvas open in the
        ' quick view.
        SideNoteCanvas = True

    End Sub


    Private Sub ctlNotesCanvas_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.ContextMenu = GetContextMenu()
        SideNoteCanvas = True
    End Sub
 
    Public Sub Refresh()
        ContextMenu = GetContextMenu()
    End Sub

    ''' <summary>
    ''' A child copied on any canvas since the menu was built shows up as Paste on the next
    ''' right-click.
    ''' </summary>
    Private Sub ctlNotesCanvas_PreviewMouseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseRightButtonDown
        Refresh()
    End Sub
    ''' <summary>
    ''' Sticky notes and thought links pass True where the other entries pass Not bRestricted; Paste
    ''' is labelled with the cloner's type text.
    ''' </summary>
    Public Function GetContextMenu() As ContextMenu
        Dim objContext As New ContextMenu
        objContext.Items.Add(NewContextMenuItem("Add New Sticky Note", AddressOf AddNewSticky, True, False))
        objContext.Items.Add(NewContextMenuItem("Add New Index Card", AddressOf AddNewIndexCard, Not bRestricted, False))
        objContext.Items.Add(NewContextMenuItem("Add New Card Deck", AddressOf AddNewCardDeck, Not bRestricted, False))
        objContext.Items.Add(NewContextMenuItem("Add New Image", AddressOf AddNewImage, Not bRestricted, False))
        objContext.Items.Add(NewContextMenuItem("Add New Webpage", AddressOf AddNewWebpage, Not bRestricted, False))
        objContext.Items.Add(NewContextMenuItem("Add New File Link", AddressOf AddNewFileLink, Not bRestricted, False))
        objContext.Items.Add(NewContextMenuItem("Add New Folder Link", AddressOf AddNewFolderLink, Not bRestricted, False))
        objContext.Items.Add(NewContextMenuItem("Add New Thought Link", AddressOf AddNewThoughtLink, True, False))

        objContext.Items.Add(New Separator)
        If objThoughtCloner.IsActive Then objContext.Items.Add(NewContextMenuItem("Paste " & objThoughtCloner.ChildTypeString, AddressOf PasteThoughtControl, Not bRestricted, False))
        Return objContext
    End Function

    ''' <summary>
    ''' Does nothing when the cloner is inactive or yields no child, and marks the copy as a
    ''' side-note child before placing it; pasting passes True as the last argument, where new
    ''' children pass False.
    ''' </summary>
    Public Overrides Sub PasteThoughtControl()
        If Not objThoughtCloner.IsActive Then Exit Sub
        Dim objP As clsThoughtCanvasChild = objThoughtCloner.GetCanvasChild(Me, False, objThought)
        If objP Is Nothing Then Exit Sub
        objP.SideNoteCanvas = True
        AddChildControlAtCursor(objP, Nothing, True, True)
    End Sub

    Public Overrides Sub AddNewSticky()
        AddChildControlAtCursor(New ctlThoughtSticky(Me), Nothing, True, False)
    End Sub

    Public Overrides Sub AddNewIndexCard()
        AddChildControlAtCursor(New ctlThoughtIndexCard(Me), Nothing, True, False)
    End Sub

    ''' <summary>
    ''' The deck gets no thought here, unlike a deck read from XML through GetChildFromXMLNode.
    ''' </summary>
    Public Overrides Sub AddNewCardDeck()
        AddChildControlAtCursor(New ctlThoughtIndexCardDeck(Me, Nothing), Nothing, True, False)
    End Sub

    Public Overrides Sub AddNewImage()
        AddChildControlAtCursor(New ctlThoughtImage(Me), Nothing, True, False)
    End Sub

    Public Overrides Sub AddNewWebpage()
        AddChildControlAtCursor(New ctlThoughtWebpage(Me), Nothing, True, False)
    End Sub

    Public Overrides Sub AddNewFileLink()
        AddChildControlAtCursor(New ctlThoughtFileLink(Me), Nothing, True, False)
    End Sub

    Public Overrides Sub AddNewFolderLink()
        AddChildControlAtCursor(New ctlThoughtFolderLink(Me), Nothing, True, False)
    End Sub

    Public Overrides Sub AddNewThoughtLink()
        ' Flagged before adding, as pasted children are.
        Dim objNewChildThought As New ctlThoughtLink(Me)
        objNewChildThought.SideNoteCanvas = True
        AddChildControlAtCursor(objNewChildThought, Nothing, True, False)
    End Sub


End Class
