Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Loads bitmaps for the thought canvases: image resources of this assembly (the cork board) and
''' thumbnails of image files on disk (the image cards).
''' </summary>
Public Class clsWPFImageHandler

    ''' <summary>
    ''' Loads an image resource of this assembly. szPath is relative to the project root, with or
    ''' without a leading "/". A frozen bitmap can be shared by every canvas that paints it.
    ''' </summary>
    Public Function GetBitMapImageFromResourceFile(ByVal szPath As String, ByVal bFreeze As Boolean) As ImageSource
        Dim objImage As ImageSource = GetImageFromResource("/" & szPath.TrimStart("/"c))
        If bFreeze Then objImage.Freeze()
        Return objImage
    End Function

    ''' <summary>
    ''' Loads a thumbnail of an image file, decoded iDecodeWidth pixels wide (the height keeps the
    ''' aspect ratio). The file is read at once and not held open. A file that is no image throws.
    ''' </summary>
    Public Function GetBitMapImageFromDiskFile(ByVal szPath As String, ByVal iDecodeWidth As Integer) As BitmapImage
        Dim objImage As New BitmapImage
        objImage.BeginInit()
        objImage.UriSource = New Uri(IO.Path.GetFullPath(szPath), UriKind.Absolute)
        objImage.DecodePixelWidth = iDecodeWidth
        objImage.CacheOption = BitmapCacheOption.OnLoad
        objImage.EndInit()

        Return objImage
    End Function

End Class
