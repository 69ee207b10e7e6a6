' Hosts the editor for one thought. A canvas holds the thought's items, a toolbar of images starts
' drag-and-drop of new canvas controls, and a side list shows the document's elements, which can
' be dragged onto the canvas as cards. Assigning objThought loads the canvas XML, the title, the
' document caption and the element list. SyncToThoughtObject copies the canvas state back onto the
' thought. Left-dragging on empty canvas pans the surrounding scroll viewer. Canvas changes and
' redirect requests are passed on to the host through events.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports RalleDor.DataModel

Public Class ctlThoughtEditor

    ''' <summary>
    ''' Declared WithEvents so ThemeChanged can refresh the element list's text colour. It is filled
    ''' from objTheme only when the control loads.
    ''' </summary>
    Private WithEvents m_objTheme As clsTheme
    Private m_objThought As UDThought
    Public Event HasChanged()

    Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub ctlThoughtEditor_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Calling the Graph image's click handler when the saved style is already Cork sets Cork
        ' again, hides the Graph image and shows the Cork image, so the toggle matches what the
        ' canvas paints.
        Me.m_objTheme = objTheme
        ' The canvas paints the saved style when it loads; the toggle shows the same style.
        If objCanvas.BackgroundStyle = clsGenericCanvas.eBackgroundStyle.Cork Then imgBackgroundGraph_MouseLeftButtonDown(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Set by the section editor on its Thoughts tab.
    ''' </summary>
    Public Property SectionTab As Boolean

    ''' <summary>
    ''' Passes the canvas's changes on to the editor's host, which marks the document changed.
    ''' </summary>
    Private Sub objCanvas_HasChanged() Handles objCanvas.HasChanged
        RaiseEvent HasChanged()
    End Sub

    Public Property ThoughtDocument As String
        Get
            Return tbDoc.Text
        End Get
        Set(value As String)
            ' Also used as the tooltip, so a caption too long for the box can still be read in
            ' full.
            tbDoc.Text = value
            tbDoc.ToolTip = value
        End Set
    End Property

    Public Property objThought As UDThought
        Get
            Return m_objThought
        End Get
        Set(value As UDThought)
            ' The value must not be Nothing, since its members are read directly below. The canvas
            ' gets the thought before its XML stream is set.
            m_objThought = value
            objCanvas.objThought = value
            objCanvas.CanvasXMLStream = m_objThought.CanvasXMLStream
            tbTitle.Text = m_objThought.txtName
            tbTitle.ToolTip = m_objThought.txtName

            'Document Linking
            Dim strDocCaption As String = m_objThought.objDocument.txtName
            ' Overwrites whatever ThoughtDocument held with the linked document's name.
            tbDoc.Text = strDocCaption
            tbDoc.ToolTip = strDocCaption

            ' Runs last because it reads m_objThought's document to build the element list.
            ShowElements()
        End Set
    End Property

    Public Sub SyncToThoughtObject()
        ' Until this runs, the thought keeps the stream it had when it was assigned. The canvas
        ' alone holds edits made since then.
        m_objThought.CanvasXMLStream = objCanvas.CanvasXMLStream
        m_objThought.CanvasChildrenCount = objCanvas.objCanvasChildren.Count
    End Sub

    ''' <summary>
    ''' Clicking the visible Graph image switches to Cork and swaps which toggle image is visible.
    ''' The Cork handler below does the reverse, so only one image shows at a time.
    ''' </summary>
    Private Sub imgBackgroundGraph_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgBackgroundGraph.MouseLeftButtonDown
        objCanvas.BackgroundStyle = clsGenericCanvas.eBackgroundStyle.Cork
        imgBackgroundGraph.Visibility = Windows.Visibility.Hidden
        imgBackgroundCork.Visibility = Windows.Visibility.Visible
        txtBackground.Text = "Cork"
    End Sub

    Private Sub imgBackgroundCork_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgBackgroundCork.MouseLeftButtonDown
        objCanvas.BackgroundStyle = clsGenericCanvas.eBackgroundStyle.Graph
        imgBackgroundCork.Visibility = Windows.Visibility.Hidden
        imgBackgroundGraph.Visibility = Windows.Visibility.Visible
        txtBackground.Text = "Graph"
    End Sub

    Private Sub StartDraggingControl(objControl As Object)
        ' Drop targets must look for the "ThoughtObject" format to get the new control. A fresh
        ' control is built for each press, so an abandoned drag leaves nothing behind.
        Dim objDrag As New DataObject("ThoughtObject", objControl)
        ' DoDragDrop does not return until the drop completes or is cancelled.
        DragDrop.DoDragDrop(objControl, objDrag, DragDropEffects.Move)
    End Sub

    Private Sub imgFreeLabel_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgFreeLabel.MouseLeftButtonDown
        StartDraggingControl(New ctlThoughtFreeLabel(objCanvas))
    End Sub

    Private Sub imgSticky_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgSticky.PreviewMouseLeftButtonDown
        StartDraggingControl(New ctlThoughtSticky(objCanvas))
    End Sub

    Private Sub imgIndexCard_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgIndexCard.PreviewMouseLeftButtonDown
        ' While bRestricted is set, a press on this tool and on the other dimmed tools below does
        ' nothing. Free labels, stickies and thought links stay available.
        If bRestricted Then Exit Sub
        StartDraggingControl(New ctlThoughtIndexCard(objCanvas))
    End Sub

    Private Sub imgIndexDeck_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgIndexDeck.PreviewMouseLeftButtonDown
        If bRestricted Then Exit Sub
        StartDraggingControl(New ctlThoughtIndexCardDeck(objCanvas, objCanvas.objThought))
    End Sub

    Private Sub imgImage_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgImage.PreviewMouseLeftButtonDown
        If bRestricted Then Exit Sub
        StartDraggingControl(New ctlThoughtImage(objCanvas))
    End Sub

    Private Sub imgWebpage_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgWebpage.PreviewMouseLeftButtonDown
        If bRestricted Then Exit Sub
        StartDraggingControl(New ctlThoughtWebpage(objCanvas))
    End Sub

    Private Sub imgFile_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgFile.PreviewMouseLeftButtonDown
        If bRestricted Then Exit Sub
        StartDraggingControl(New ctlThoughtFileLink(objCanvas))
    End Sub

    Private Sub imgFolder_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgFolder.PreviewMouseLeftButtonDown
        If bRestricted Then Exit Sub
        StartDraggingControl(New ctlThoughtFolderLink(objCanvas))
    End Sub

    Private Sub imgThoughtLink_PreviewMouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgThoughtLink.PreviewMouseLeftButtonDown
        StartDraggingControl(New ctlThoughtLink(objCanvas))
    End Sub

    Private Sub imgPrintExport_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles imgPrintExport.MouseLeftButtonDown
        ' Passes the canvas's live XML rather than the thought's stored stream, so the export
        ' includes edits not yet synced.
        Dim frm As New ThoughtExportDialog(objThought.txtName, ThoughtDocument, objCanvas.CanvasXMLStream)
        frm.ShowDialog()
    End Sub

    Public Property Theme As clsTheme
        Get
            Return objTheme
        End Get
        Set(value As clsTheme)
            objTheme = value
        End Set
    End Property

    Public WriteOnly Property Restricted As Boolean
        Set(value As Boolean)
            If value Then

                ' Used as the opacity of the image and its caption, which dims the tools that are
                ' not available.
                Const OP As Single = 0.5

                SetDragControl(imgIndexCard, txtIndexCard, OP, "Index cards can only be added in RalleDor Professional")
                SetDragControl(imgIndexDeck, txtIndexDeck, OP, "Index card decks can only be added in RalleDor Professional")
                SetDragControl(imgImage, txtImage, OP, "Images can only be added in RalleDor Professional")
                SetDragControl(imgWebpage, txtWebpage, OP, "Webpages can only be added in RalleDor Professional")
                SetDragControl(imgFile, txtFile, OP, "File shortcuts can only be added in RalleDor Professional")
                SetDragControl(imgFolder, txtFolder, OP, "Folder shortcuts can only be added in RalleDor Professional")

            Else

                SetDragControl(imgIndexCard, txtIndexCard, 1, "Left mouse press and drag to the canvas below to add an Index Card to your thoughts")
                SetDragControl(imgIndexDeck, txtIndexDeck, 1, "Left mouse press and drag to the canvas below to add an Index Card Deck to your thoughts")
                SetDragControl(imgImage, txtImage, 1, "Left mouse press and drag to the canvas below to add an Image to your thoughts")
                SetDragControl(imgWebpage, txtWebpage, 1, "Left mouse press and drag to the canvas below to add a Webpage to your thoughts")
                SetDragControl(imgFile, txtFile, 1, "Left mouse press and drag to the canvas below to add a File shortcut to your thoughts")
                SetDragControl(imgFolder, txtFolder, 1, "Left mouse press and drag to the canvas below to add a Folder Shortcut to your thoughts")

            End If

            ' Reruns so the element column is hidden or restored to match the restriction.
            ShowElements()

        End Set
    End Property

    Public WriteOnly Property DisableThoughtLinks As Boolean
        Set(value As Boolean)
            ' Only True has an effect. False leaves the link tool as it already is.
            If value Then SetDragControl(imgThoughtLink, txtThoughtLink, 0.5, "Links to other thoughts may be added later")
        End Set
    End Property

    Private Sub SetDragControl(img As Image, tb As TextBlock, o As Single, tt As String)
        img.Opacity = o
        img.ToolTip = tt
        tb.Opacity = o
        ' The cursor follows bRestricted at the time of the call, not the opacity passed in.
        If bRestricted Then
            img.Cursor = Cursors.No
        Else
            img.Cursor = Cursors.Hand
        End If
    End Sub

    'Canvas movement
    Private bCanvasMove As Boolean = False
    ''' <summary>
    ''' The last mouse position during a pan, measured against the scroll viewer. That frame does
    ''' not move as the content scrolls, so each step compares like with like.
    ''' </summary>
    Private ptMouseMove As Point

    Private Sub objCanvas_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles objCanvas.MouseLeftButtonDown
        objCanvas.Cursor = Cursors.ScrollAll
        bCanvasMove = True
        ' Pan starts here. Each MouseMove scrolls by the distance moved since this point.
        ptMouseMove = Mouse.GetPosition(svTV)
    End Sub

    Private Sub objCanvas_MouseLeftButtonUp(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles objCanvas.MouseLeftButtonUp
        objCanvas.Cursor = Cursors.Arrow
        bCanvasMove = False
    End Sub

    Private Sub objCanvas_MouseMove(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles objCanvas.MouseMove

        ' Stops unless a pan is active, the button is still down and the canvas is not dragging
        ' one of its own children. Or evaluates every part, but none of them has side effects.
        If Not bCanvasMove Or Not e.LeftButton() = Windows.Input.MouseButtonState.Pressed Or objCanvas.isDragInProgress Then Exit Sub

        Try

            Dim ptNewPos As Point
            ptNewPos = Mouse.GetPosition(svTV)

            ' The content follows the mouse. For example, with a horizontal offset of 100 and the
            ' mouse moving from X 50 to 70, the new offset is 100 - 70 + 50 = 80, so the view
            ' shifts 20 to the left.
            Dim dblHorzPos As Double = (svTV.HorizontalOffset - ptNewPos.X) + ptMouseMove.X
            Dim dblVertPos As Double = (svTV.VerticalOffset - ptNewPos.Y) + ptMouseMove.Y
            svTV.ScrollToHorizontalOffset(dblHorzPos)
            svTV.ScrollToVerticalOffset(dblVertPos)

            ' The anchor moves each step, so the next move scrolls only by the new difference.
            ptMouseMove = ptNewPos

        Catch ex As Exception

        End Try

    End Sub

    Private Sub objCanvas_MouseEnter(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles objCanvas.MouseEnter
        If e.LeftButton <> MouseButtonState.Pressed Then Exit Sub
        ' Coming back over the canvas with the button still held restarts panning from the current
        ' point. Both handlers ignore their arguments, so Nothing is passed.
        objCanvas_MouseLeftButtonDown(Nothing, Nothing)
    End Sub

    Private Sub objCanvas_MouseLeave(sender As System.Object, e As System.Windows.Input.MouseEventArgs) Handles objCanvas.MouseLeave
        If e.LeftButton <> MouseButtonState.Pressed Then Exit Sub
        ' Leaving the canvas with the button held ends the pan, so a release outside cannot leave
        ' it active.
        objCanvas_MouseLeftButtonUp(Nothing, Nothing)
    End Sub

    'Thought redirection
    Public Event ThoughtRedirectRequest(objThought As UDThought)
    ''' <summary>
    ''' Handles the canvas's request itself. A thought directly under UDThoughts is selected;
    ''' otherwise its parent is selected with its thought tab made active.
    ''' </summary>
    Public Sub RequestThoughtRedirect(objThought As UDThought) Handles objCanvas.ThoughtRedirectRequest
        'See if we need to do a tab change first
        If TypeOf objThought.objParent Is UDThoughts Then
            objThought.IsSelected = True
        Else
            objThought.objParent.bThoughtTabActive = True
            objThought.objParent.isSelected = True
        End If
    End Sub

    Private Sub ShowElements()

        'Clear out existing elements
        spElements.Children.Clear()

        ' Clearing happens first, so a thought set to Nothing leaves an empty list rather than
        ' stale items.
        If m_objThought Is Nothing Then Exit Sub

        'Get elements from binder
        Dim lstElements As List(Of UDElement) = m_objThought.objDocument.objElements.GetAllElements()

        ' When bRestricted is set or the document has no elements, the element column is shrunk to
        ' zero width and the list is hidden. Otherwise the column goes back to 120, wide enough
        ' for the 80-wide items added below.
        If bRestricted Or lstElements.Count <= 0 Then
            'Collapse the column and entire list if we have no elements
            SetVisibility(svElements, False, True)
            ' Column 1 is the element list's column; index 0 is assumed to hold the canvas.
            grdCanvas.ColumnDefinitions(1).Width = New GridLength(0)
            Exit Sub
        Else
            'Otherwise - restore
            grdCanvas.ColumnDefinitions(1).Width = New GridLength(120)
            SetVisibility(svElements, True, False)
        End If

        'Populate items for each element
        For Each objElement As UDElement In lstElements
            AddElement(objElement)
        Next

    End Sub

    Private Sub AddElement(objElement As UDElement)
        'Populate row data
        Dim objItem As ctlListViewItem = New ctlListViewItem(objElement, ctlListViewItem.eStyle.Normal, "")
        With objItem
            .IsEditLabel = False
            .IsSelectOnClick = False
            .Margin = New Thickness(0, 1, 2, 1)
            .Width = 80
            .Height = 100
            ' objTheme must be set before elements are listed, since its brush is read here.
            .txtTitle.Foreground = objTheme.MainFontBrush
            .ToolTip = "Drag onto canvas to include " & objElement.txtName
            AddHandler .ItemSelected, AddressOf objElement_ItemSelected
        End With
        spElements.Children.Add(objItem)
    End Sub

    Private Sub objElement_ItemSelected(objItem As UDObject)
        ' Each selection drags a new card that refers to the chosen element.
        StartDraggingControl(New ctlThoughtElementCard(objCanvas, objItem))
    End Sub

    Private Sub ThemeChanged() Handles m_objTheme.ThemeChanged
        'Apply the new theme to any elements in the list
        For Each objItem As ctlListViewItem In spElements.Children
            objItem.txtTitle.Foreground = objTheme.MainFontBrush
        Next
    End Sub

End Class
