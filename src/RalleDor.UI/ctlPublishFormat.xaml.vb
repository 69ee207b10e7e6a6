' Presents clickable tiles for choosing a publish format. Each click stores the chosen eFormatType
' and raises FormatChanged with that tile's label text. When bRestricted is True, the HTML and Web
' tiles are dimmed on load and their clicks are ignored. Tiles here cover PRINT, TEXT, RTF, HTML
' and WEB; DOCX and EPUB have no handler.
Imports System.Windows.Controls
Imports System.Windows.Input

''' <summary>
''' Interaction logic for ctlPublishFormat.xaml
''' </summary>

Partial Public Class ctlPublishFormat

    ''' <summary>
    ''' ctlPublishCompile imports this enum; of these values, it compiles only PRINT, RTF, TEXT,
    ''' HTML and WEB.
    ''' </summary>
    Public Enum eFormatType As UShort
        None = 0
        PRINT = 1
        TEXT = 2
        RTF = 3
        DOCX = 4
        HTML = 5
        WEB = 6
        EPUB = 7
    End Enum

    ''' <summary>
    ''' Declared without a type, so it returns the enum boxed as Object and callers must cast it
    ''' back.
    ''' </summary>
    Public ReadOnly Property FormatType()
        Get
            Return m_FormatType
        End Get
    End Property

    ''' <summary>
    ''' Stays None until a tile is clicked; separate from ctlPublishCompile's field of the same
    ''' name.
    ''' </summary>
    Dim m_FormatType As eFormatType

    Public Event FormatChanged(ByVal ft As eFormatType, ByVal txtLabel As String)

    Private Sub ctlPublishFormat_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Restriction is applied on Loaded, so the dimming reflects bRestricted at that moment.
        If bRestricted = True Then
            SetItemAsRestricted(grdWeb)
            SetItemAsRestricted(grdHTML)
        End If
    End Sub
    ''' <summary>
    ''' Only changes the look; the actual blocking happens by the early returns in the HTML and Web
    ''' handlers.
    ''' </summary>
    Private Sub SetItemAsRestricted(objGrd As Grid)
        objGrd.ToolTip = "Only available in RalleDor Professional"
        objGrd.Opacity = 0.5
        objGrd.Cursor = Cursors.Arrow
    End Sub

    Private Sub grdPrint_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdPrint.MouseLeftButtonDown
        m_FormatType = eFormatType.PRINT

        RaiseEvent FormatChanged(m_FormatType, lblPRINT.Text)
        ' Marking the click handled stops it from bubbling to parent elements.
        e.Handled = True
    End Sub

    Private Sub grdText_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdText.MouseLeftButtonDown
        m_FormatType = eFormatType.TEXT

        RaiseEvent FormatChanged(m_FormatType, lblTEXT.Text)
        e.Handled = True
    End Sub

    Private Sub grdRTF_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdRTF.MouseLeftButtonDown
        m_FormatType = eFormatType.RTF

        RaiseEvent FormatChanged(m_FormatType, lblRTF.Text)
        e.Handled = True
    End Sub

    Private Sub grdHTML_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdHTML.MouseLeftButtonDown
        ' Returns before setting e.Handled, so a restricted click leaves the format unchanged,
        ' raises nothing and keeps bubbling.
        If bRestricted = True Then Return
        m_FormatType = eFormatType.HTML

        RaiseEvent FormatChanged(m_FormatType, lblHTML.Text)
        e.Handled = True
    End Sub

    Private Sub grdWeb_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles grdWeb.MouseLeftButtonDown
        If bRestricted = True Then Return
        m_FormatType = eFormatType.WEB

        RaiseEvent FormatChanged(m_FormatType, lblWEB.Text)
        e.Handled = True
    End Sub


End Class
