Imports RalleDor.ExtensionMethods
Imports System.IO
Imports System.Windows.Markup
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Effects
Imports System.Windows.Media.Imaging
Imports System.Printing

Imports Microsoft.Win32
Imports System.Windows
Imports RalleDor.DataModel

Public Class ThoughtExportDialog
    Inherits Window


    Private m_CanvasXMLStream As MemoryStream
    Private m_objMainAppWindow As Object '-. Since this is a dialog, we must how on the MainWindow as the owner
    '********************************
    '*** ThoughtExportDialog INIT ***
    Public Sub New(ByVal szThoughtTitle As String, ByVal szDocTitle As String, ByVal CanvasXMLStream As MemoryStream)
        InitializeComponent()
        ' Binding to itself lets the XAML read the Theme property.
        Me.DataContext = Me 'AutoBind Theme

        'Prep the viewer with the Thought
        m_CanvasXMLStream = CanvasXMLStream

        'Load the subtitle
        txtTitle.Text = szThoughtTitle
        txtDoc.Text = szDocTitle
    End Sub

    'Overrides
    Private Sub ThoughtExportDialog_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'Keep a reference to the Main window
        m_objMainAppWindow = Application.Current.MainWindow
        ' Print and Save both finish through btCancel_Click, which puts the saved main window back
        ' before closing.
        Application.Current.MainWindow = Me

        '----
        objViewer.CanvasXMLStream = m_CanvasXMLStream
    End Sub

    ''' <summary>
    ''' Prints out the Thought to the printer
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btPrint_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btPrint.Click
        'Create the Print Dialog
        Dim objDialog As New PrintDialog
        objDialog.PrintTicket = objDialog.PrintQueue.DefaultPrintTicket
        ' Landscape is set before the dialog is shown, so it opens with that choice, which suits
        ' the 800 x 600 panel being wider than tall.
        objDialog.PrintTicket.PageOrientation = Printing.PageOrientation.Landscape

        'Show the Print Dialog and (if possible) Print
        If objDialog.ShowDialog() <> True Then
            Exit Sub
        End If

        '----------------------
        Dim imgPrint As New Image
        imgPrint.Source = GetCanvasAsImage(spMain)
        imgPrint.Margin = New Thickness(15)


        ' Measuring against the printable area, including the 15 margin, makes the image scale to
        ' fit the page rather than print at full size.
        imgPrint.Measure(New Size(objDialog.PrintableAreaWidth, objDialog.PrintableAreaHeight))
        imgPrint.Arrange(New Rect(New Point(0, 0), imgPrint.DesiredSize))

        objDialog.PrintVisual(imgPrint, "RalleDor Thoughts")

        '---------------------------------
        btCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Exports the PNG to file specified by the user
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btSave_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btSave.Click
        'Our output path
        Dim szPath As String = ""

        'Create a matching File Dialog
        Dim objDialog As New Microsoft.Win32.SaveFileDialog()
        objDialog.DefaultExt = "*.png"
        objDialog.Filter = "PNG Image File |*.png"
        objDialog.Title = "Save Your Thought"
        objDialog.OverwritePrompt = True
        objDialog.ValidateNames = True


        'Do we have a default path?
        objDialog.InitialDirectory = My.Settings.txtDefaultThoughtsExportDirectory
        If My.Settings.txtDefaultThoughtsExportDirectory <> "" Then
            ' Only a remembered folder is put into FileName; an empty setting leaves the dialog's
            ' own starting folder.
            objDialog.FileName = objDialog.InitialDirectory & "\"
        End If

        'Show the File Dialog
        If objDialog.ShowDialog() <> True Then
            Exit Sub
        End If

        'Save the last used Directory
        Dim intIndex As Integer
        intIndex = InStrRev(objDialog.FileName, "\")
        ' InStrRev is 1-based, so intIndex - 1 is the length up to the last backslash.
        ' "C:\Out\a.png" gives 7, and Substring(0, 6) keeps "C:\Out".
        My.Settings.txtDefaultThoughtsExportDirectory = objDialog.FileName.Substring(0, intIndex - 1)
        My.Settings.Save()

        '----------

        szPath = objDialog.FileName

        '-----------
        Using objFS As New FileStream(szPath, FileMode.Create)
            'Save the image to file
            Dim pngEncoder As New PngBitmapEncoder
            ' The snapshot is taken again here, so it shows the panel as it is at save time,
            ' titles included.
            pngEncoder.Frames.Add(BitmapFrame.Create(GetCanvasAsImage(spMain)))
            pngEncoder.Save(objFS)
        End Using

        'Finish
        btCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Closes this dialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btCancel.Click
        'Restore the Main App Window
        Application.Current.MainWindow = m_objMainAppWindow

        '-----------------------
        Me.Close()
    End Sub

    ''' <summary>
    ''' Closing by the title bar also puts the main window back.
    ''' </summary>
    Private Sub ThoughtExportDialog_Closed(sender As Object, e As System.EventArgs) Handles Me.Closed
        Application.Current.MainWindow = m_objMainAppWindow
    End Sub

    ''' <summary>
    ''' Generates the image from the specified Canvas
    ''' </summary>
    ''' <param name="surface"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCanvasAsImage(ByVal surface As StackPanel) As ImageSource
        'Workaround to avoid layout issues in Canvas
        Dim transform As Transform = surface.LayoutTransform
        ' The transform is cleared so the bitmap uses the panel's plain size, and it is put back
        ' once rendering ends.
        surface.LayoutTransform = Nothing

        ' This uses the panel's set Width and Height, 800 x 600 in the XAML, so at 96 DPI the
        ' bitmap is 800 x 600 pixels.
        Dim size As New Size(surface.Width, surface.Height)
        surface.Measure(size)
        surface.Arrange(New Rect(size))

        'Render the surface
        Dim bitmap As New RenderTargetBitmap(CInt(size.Width), CInt(size.Height), 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(surface)

        'Reset the transform
        surface.LayoutTransform = transform

        Return bitmap
    End Function

    'Export Code
    Public Sub ExportToPng(ByVal path As Uri, ByVal surface As Canvas)
        ' A missing path returns before the surface's transform is touched.
        If path Is Nothing Then
            Return
        End If

        'Workaround to avoid layout issues in Canvas
        Dim transform As Transform = surface.LayoutTransform
        surface.LayoutTransform = Nothing

        Dim size As New Size(surface.Width, surface.Height)
        surface.Measure(size)
        surface.Arrange(New Rect(size))

        'Render the surface
        Dim bitmap As New RenderTargetBitmap(CInt(size.Width), CInt(size.Height), 96, 96, PixelFormats.Pbgra32)
        bitmap.Render(surface)

        'Save the image
        Using m_objFS As New FileStream(path.LocalPath, FileMode.Create)
            Dim pngEncoder As New PngBitmapEncoder()
            pngEncoder.Frames.Add(BitmapFrame.Create(bitmap))
            pngEncoder.Save(m_objFS)
        End Using

        'Reset the transform
        surface.LayoutTransform = transform
    End Sub

    'Themes
    Public ReadOnly Property Theme() As clsTheme
        Get
            Return objTheme
        End Get
    End Property
End Class
