' Base user control for items placed on a thought canvas, moving each item through the eMode
' states and showing the state as a drop shadow and cursor. Mouse handlers move it from Still to
' Over on hover, from Over or Selected to Dragging on a press, and from Dragging to Selected on
' release, and a double-click runs the overridable Evoke. A window-level Delete key starts a
' confirmed delete. Every Mode assignment raises ModeChanged, and the host canvas held in
' objCanvas decides which click rules apply and carries out deletion. Position and the Vectors XML
' attribute both go through Canvas.Left and Canvas.Top, so saved and loaded placement is the same
' value Position reports.
Imports RalleDor.DataModel
Imports System.Xml
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Public Class clsThoughtCanvasChild
    Inherits UserControl


    ''' <summary>
    ''' Still is the only value that reaches the Case Else branch of the Mode setter, so it alone
    ''' raises NotMySelected and gets the light grey shadow.
    ''' </summary>
    Public Enum eMode
        Still
        Over
        Dragging
        Selected
        Evoking
        Properties
        Deleting
    End Enum

    ''' <summary>
    ''' Held as Object; the host may be a clsGenericCanvas or a clsThoughtViewCanvas, and click and
    ''' delete code tests the type before casting, so any other host, or Nothing from the
    ''' parameterless constructor, makes presses and Delete do nothing.
    ''' </summary>
    Private _objCanvas As Object
    Friend Property objCanvas As Object
        Get
            Return _objCanvas
        End Get
        Set(value As Object)
            _objCanvas = value
        End Set
    End Property

    Public SideNoteCanvas As Boolean = False
    ''' <summary>
    ''' The tests run in order and the first match wins; any other subclass gets an empty string.
    ''' The text appears in the delete prompt and differs from the XML element names, e.g. Index
    ''' Card here against IndexCard in a saved file.
    ''' </summary>
    Public ReadOnly Property ChildType As String
        Get
            If TypeOf Me Is ctlThoughtFreeLabel Then Return "Label"
            If TypeOf Me Is ctlThoughtSticky Then Return "Sticky"
            If TypeOf Me Is ctlThoughtIndexCard Then Return "Index Card"
            If TypeOf Me Is ctlThoughtIndexCardDeck Then Return "Index Card Deck (and contents)"
            If TypeOf Me Is ctlThoughtImage Then Return "Image"
            If TypeOf Me Is ctlThoughtWebpage Then Return "Web Page"
            If TypeOf Me Is ctlThoughtFileLink Then Return "File Link"
            If TypeOf Me Is ctlThoughtFolderLink Then Return "Folder Link"
            If TypeOf Me Is ctlThoughtLink Then Return "Thought Link"

            Return ""
        End Get
    End Property

    ''' <summary>
    ''' The base getter returns an empty string and the setter discards the value, so subclasses
    ''' that carry text override both; MenuDeleteClicked reads it to name the item.
    ''' </summary>
    Public Overridable Property objLabel As String
        Get
            Return ""
        End Get
        Set(value As String)

        End Set
    End Property

    Public Sub New(CanvasObject As Object)

        MyBase.New()

        Me.objCanvas = CanvasObject
        Mode = eMode.Still

    End Sub
    Public Sub New()

        MyBase.New()

        Mode = eMode.Still


    End Sub

    ''' <summary>
    ''' Invoking an empty delegate at Render priority blocks until the dispatcher has run queued
    ''' work at that priority or higher, so pending layout and rendering changes appear before the
    ''' caller continues.
    ''' </summary>
    Public Sub Refresh()
        Me.Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Render, EmptyDelegate)

    End Sub

    Private m_objKeyWindow As Window

    Private Sub clsThoughtCanvasChild_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Try
            ' A child loaded again (re-parented or docked) first drops its old window's handler.
            clsThoughtCanvasChild_Unloaded(sender, e)
            ' The handler goes on the window so Delete reaches the child wherever focus sits
            ' inside that window; TestKey then acts only in Selected mode. If the lookup or hookup
            ' throws, the child has no Delete key handler.
            m_objKeyWindow = Window.GetWindow(Me)
            AddHandler m_objKeyWindow.KeyDown, New System.Windows.Input.KeyEventHandler(AddressOf TestKey)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Detaching here pairs with the Loaded handler, so a removed child no longer reacts to the
    ''' Delete key.
    ''' </summary>
    Private Sub clsThoughtCanvasChild_Unloaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Unloaded
        If m_objKeyWindow IsNot Nothing Then
            RemoveHandler m_objKeyWindow.KeyDown, AddressOf TestKey
            m_objKeyWindow = Nothing
        End If
    End Sub

#Region "Selection (Handlers)"
    Public Delegate Sub MySelectedEventHandler(obj As Object)
    Public Event MySelected As MySelectedEventHandler
    Public Delegate Sub NotMySelectedEventHandler(obj As Object)
    Public Event NotMySelected As NotMySelectedEventHandler

    Public Delegate Sub MoveMeByOffsetEventHandler(objPoint As Point)
    Public Event MoveMeByOffset As MoveMeByOffsetEventHandler

    Public Delegate Sub ModeChangedEventHandler(obj As clsThoughtCanvasChild)
    Public Event ModeChanged As ModeChangedEventHandler


    Private m_Mode As eMode = eMode.Still
    Private pInternalMousePreviousPosition As New Point
    Private m_MoveWithMouse As Boolean = False

    Public ReadOnly Property Theme As clsTheme
        Get
            Return objTheme
        End Get
    End Property

    ''' <summary>
    ''' Example: Over gives a hand cursor and a blue shadow at opacity 0.4, depth 10, blur 20; Still
    ''' gives a light grey shadow at opacity 0.8, depth 5, blur 3, with no cursor change.
    ''' </summary>
    Public Property Mode As eMode
        Get
            Return m_Mode
        End Get
        Set(value As eMode)
            m_Mode = value
            ' Dragging raises MySelected before its look is applied. ModeChanged follows every
            ' assignment, including one that repeats the current mode.
            Select Case value
                Case eMode.Over
                    SetModeAppearance(Cursors.Hand, Colors.Blue, 0.4, 10, 20)
                Case eMode.Dragging
                    RaiseEvent MySelected(Me)
                    SetModeAppearance(Cursors.ScrollAll, Colors.GreenYellow, 0.5, 10, 20)

                Case eMode.Selected
                    SetModeAppearance(Cursors.ScrollAll, Colors.GreenYellow, 1, 10, 20)
                Case eMode.Evoking
                    SetModeAppearance(Cursors.ScrollAll, Colors.Yellow, 1, 10, 20)
                Case eMode.Properties
                    SetModeAppearance(Cursors.ScrollAll, Colors.GreenYellow, 1, 10, 20)
                Case eMode.Deleting
                    SetModeAppearance(Cursors.ScrollAll, Colors.Red, 1, 10, 20)
                Case Else
                    RaiseEvent NotMySelected(Me)
                    SetModeAppearance(Nothing, Colors.LightGray, 0.8, 5, 3, 1)

            End Select
            RaiseEvent ModeChanged(Me)
        End Set
    End Property

    ''' <summary>
    ''' Each call builds a new DropShadowEffect that replaces any previous Effect; a Nothing cursor
    ''' leaves the mouse cursor as it is.
    ''' </summary>
    Friend Overridable Sub SetModeAppearance(objCursor As Cursor, objEffectColor As Color, fEffectOpacity As Single, iEffectShadowDepth As Integer, iEffectBlurRadius As Integer, Optional fOpacity As Single = 1)
        Me.Opacity = fOpacity
        Dim MyDropShadow As New System.Windows.Media.Effects.DropShadowEffect
        MyDropShadow.Color = objEffectColor
        MyDropShadow.BlurRadius = iEffectBlurRadius
        MyDropShadow.Opacity = fEffectOpacity
        MyDropShadow.ShadowDepth = iEffectShadowDepth
        Me.Effect = MyDropShadow
        If objCursor IsNot Nothing Then Mouse.SetCursor(objCursor)
    End Sub
    ''' <summary>
    ''' Only a child in Selected mode acts on Delete, and marking the event handled stops it from
    ''' routing further.
    ''' </summary>
    Private Sub TestKey(sender As Object, e As System.Windows.Input.KeyEventArgs)
        If Me.m_Mode = eMode.Selected AndAlso e.Key = Key.Delete Then
            Me.MenuDeleteClicked()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Docked children skip hover, and only Still moves to Over, so hovering over a Selected or
    ''' Dragging child keeps its mode.
    ''' </summary>
    Private Sub Base_MouseEnter(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseEnter
        If isDocked Then Exit Sub
        pInternalMousePreviousPosition = Mouse.GetPosition(Me)
        If Mode = eMode.Still Then Mode = eMode.Over

    End Sub

    Private Sub Base_MouseLeave(sender As Object, e As System.Windows.Input.MouseEventArgs) Handles Me.MouseLeave
        If isDocked Then Exit Sub
        If Mode = eMode.Over Then Mode = eMode.Still
    End Sub

    ''' <summary>
    ''' The host's type picks the rules: a generic canvas supports select, drag and open, while a
    ''' view canvas only opens on a double-click.
    ''' </summary>
    Private Sub PreviewMouseLeftButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.PreviewMouseLeftButtonDown
        If TypeOf objCanvas Is clsGenericCanvas Then
            GenericCanvasLeftMouseHandler(e.ClickCount)
        End If

        If TypeOf objCanvas Is clsThoughtViewCanvas Then
            ViewCanvasLeftMouseHandler(e.ClickCount)
        End If
    End Sub

    Private Sub GenericCanvasLeftMouseHandler(iClickCount As Integer)

        If Not TypeOf objCanvas Is clsGenericCanvas Then Exit Sub
        Dim objC As clsGenericCanvas = objCanvas

        ' Presses during a canvas drag or while docked change nothing.
        If objC.isDragInProgress Or isDocked Then Return


        ' A single press on a hovered or selected child starts Dragging, which raises MySelected;
        ' a press in any other mode is ignored.
        If iClickCount = 1 Then
            Select Case Mode
                Case eMode.Selected
                    Mode = eMode.Dragging
                Case eMode.Over

                    Mode = eMode.Dragging
                Case eMode.Dragging
            End Select

        ElseIf iClickCount > 1 Then
            ' A double-click is ignored while in Properties mode; otherwise Evoke runs between
            ' Evoking and Selected, so the child stays selected afterwards.
            If Mode = eMode.Properties Then Exit Sub
            Mode = eMode.Evoking
            Evoke()
            Mode = eMode.Selected
        End If
    End Sub
    ''' <summary>
    ''' Unlike the generic canvas, no docking or drag check is made here, and the child returns to
    ''' Still after Evoke.
    ''' </summary>
    Private Sub ViewCanvasLeftMouseHandler(iClickCount As Integer)
        If iClickCount > 1 Then
            If Mode = eMode.Properties Then Exit Sub
            Mode = eMode.Evoking
            Evoke()
            Mode = eMode.Still
        End If
    End Sub
    ''' <summary>
    ''' Release turns Dragging into Selected; any other mode is kept.
    ''' </summary>
    Private Sub PreviewMouseLeftButtonUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles MyBase.PreviewMouseLeftButtonUp

        If isDocked Then Exit Sub

        Select Case Mode
            Case eMode.Dragging
                Mode = eMode.Selected
        End Select


    End Sub
#End Region

    ''' <summary>
    ''' The getter reads where the child stands now, so it also follows ReadXML, drags and
    ''' resizes, which set Canvas.Left and Canvas.Top directly.
    ''' </summary>
    Public Property Position As Point
        Get
            ' Canvas.GetLeft and GetTop return NaN when no position has been set.
            Return New Point(Canvas.GetLeft(Me), Canvas.GetTop(Me))
        End Get
        Set(value As Point)
            Canvas.SetLeft(Me, value.X)
            Canvas.SetTop(Me, value.Y)
        End Set
    End Property

#Region "Context Menus"
    ''' <summary>
    ''' The flags can leave out Open and Properties, while Delete is always added and Copy passes
    ''' Not bRestricted as its third argument.
    ''' </summary>
    Protected Function GetContextMenu(Optional bShowOpen As Boolean = True, Optional bProperties As Boolean = True) As ContextMenu
        Dim objCM As New ContextMenu

        If bShowOpen Then objCM.Items.Add(NewContextMenuItem("Open", AddressOf MenuOpenClicked, True, True))
        If bProperties Then objCM.Items.Add(NewContextMenuItem("Properties", AddressOf MenuPropertiesClicked, True, False))
        objCM.Items.Add(NewContextMenuItem("Delete", AddressOf MenuDeleteClicked, True, False))
        objCM.Items.Add(NewContextMenuItem("Copy", AddressOf MenuCopyClicked, Not bRestricted, False))
        Return objCM
    End Function

    Protected Sub MenuOpenClicked()
        Evoke()
    End Sub

    Protected Sub MenuCopyClicked()
        ' Hands this child to the shared cloner; a notes canvas then offers Paste for it on its
        ' next right-click.
        objThoughtCloner.SetCanvasChild(Me)
    End Sub

    Protected Sub MenuCutClicked()
        ApplicationCommands.Cut.Execute(Nothing, Me)
    End Sub

    Protected Sub MenuAddConnectorClicked()

    End Sub

    ''' <summary>
    ''' Only a generic-canvas host can delete. The child shows red while the prompt is open; any
    ''' answer but Yes, Cancel included, puts it back to Selected, and Yes leaves removal to the
    ''' canvas.
    ''' </summary>
    Protected Sub MenuDeleteClicked()

        If TypeOf objCanvas Is clsGenericCanvas Then

            Dim objC As clsGenericCanvas = objCanvas
            Mode = eMode.Deleting
            Dim strThoughtLabel As String = objLabel
            ' Labels over 16 characters are cut to 13 plus three dots, so a 20-character label
            ' shows as 16 characters, and one of exactly 16 is shown whole.
            If strThoughtLabel.Length > 16 Then strThoughtLabel = strThoughtLabel.Substring(0, 13) & "..."
            If ProductMessageBox("You are about to delete the " & ChildType & " '" & strThoughtLabel & "'. Are you sure?", MsgBoxStyle.YesNoCancel, "RalleDor") <> MsgBoxResult.Yes Then
                Mode = eMode.Selected
            Else
                objC.DeleteChild(Me)
            End If
        End If
    End Sub

    Friend Overridable Sub MenuPropertiesClicked1()

    End Sub

    Friend Overridable Sub MenuPropertiesClicked()
    End Sub


#End Region

    Friend Overridable Sub JustCreated()
    End Sub
    Protected Overridable Sub Evoke()
    End Sub

    Public Event ReleaseMeToDockRequest(objChild As clsThoughtCanvasChild)
    ''' <summary>
    ''' This event and UndockMe only notify; whoever handles them moves the child.
    ''' </summary>
    Friend Sub ReleaseMeToDock()
        RaiseEvent ReleaseMeToDockRequest(Me)
    End Sub
    Public Property objDockParent As clsThoughtCanvasChild

    ''' <summary>
    ''' A child counts as docked exactly while objDockParent is set; docked children ignore hover,
    ''' generic-canvas presses and releases.
    ''' </summary>
    Public ReadOnly Property isDocked As Boolean
        Get
            Return Not objDockParent Is Nothing
        End Get
    End Property

    Public objPreviousDockParent As Object

    Private Shared EmptyDelegate As Action = Sub()
                                             End Sub

    Public Event UndockMe(objChild As clsThoughtCanvasChild)
    Friend Sub RaiseUndockMe(objChild As clsThoughtCanvasChild)
        RaiseEvent UndockMe(objChild)
    End Sub

    Public Overridable Sub WriteXML(objXMLWriter As XmlWriter)
        ' Both sizes must be zero to skip saving; then a message is shown and no Vectors attribute
        ' is written.
        If Me.ActualWidth = 0 And Me.Width = 0 Then
            ProductMessageBox("Saved child thought with no width", MsgBoxStyle.OkOnly, "RalleDor")
        Else
            ' Vectors holds left,top,width,height, each size the larger of the set and the
            ' rendered value. For example, Left 10, Top 20, Width 0 with ActualWidth 120.5, and
            ' Height 80 give 10,20,120.5,80. The invariant culture writes a decimal point rather
            ' than a comma, which keeps the split intact.
            Dim strVectors As String = Canvas.GetLeft(Me).ToString(CultureInfo.InvariantCulture) & "," & Canvas.GetTop(Me).ToString(CultureInfo.InvariantCulture) & "," & Math.Max(Me.Width, Me.ActualWidth).ToString(CultureInfo.InvariantCulture) & "," & Math.Max(Me.Height, Me.ActualHeight).ToString(CultureInfo.InvariantCulture)
            objXMLWriter.WriteAttributeString("Vectors", strVectors)
        End If
    End Sub

    Public Overridable Sub ReadXML(objXMLNode As XmlNode)

        ' The fields are read back in the order WriteXML writes them.
        Dim strVectors As String = objXMLNode.Attributes.GetNamedItem("Vectors").Value
        Dim strVector As String() = strVectors.Split(",")
        ' Strings are parsed to Double with the invariant culture. A short or non-numeric list
        ' throws here and is ignored, keeping whatever was already applied.
        Try
            Canvas.SetLeft(Me, Double.Parse(strVector(0), CultureInfo.InvariantCulture))
            Canvas.SetTop(Me, Double.Parse(strVector(1), CultureInfo.InvariantCulture))
            Me.Width = Double.Parse(strVector(2), CultureInfo.InvariantCulture)
            Me.Height = Double.Parse(strVector(3), CultureInfo.InvariantCulture)
        Catch ex As Exception

        End Try
    End Sub

End Class
