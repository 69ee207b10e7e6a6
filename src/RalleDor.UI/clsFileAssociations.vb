Imports System.IO
Imports System.Windows.Media
Imports System.Windows.Media.Imaging

''' <summary>
''' Looks up what the system associates with a file.
''' </summary>
Public Class clsFileAssociations

    ''' <summary>
    ''' Returns the icon of the program that opens this kind of file, as an ImageSource, or
    ''' Nothing when the file has no icon that can be read.
    ''' </summary>
    Public Function GetExcutableIconForFile(ByVal szPath As String) As ImageSource
        Try
            Using objIcon As System.Drawing.Icon = System.Drawing.Icon.ExtractAssociatedIcon(szPath)
                If objIcon Is Nothing Then Return Nothing

                Using objBitmap As System.Drawing.Bitmap = objIcon.ToBitmap()
                    Dim objStream As New MemoryStream
                    objBitmap.Save(objStream, System.Drawing.Imaging.ImageFormat.Png)
                    objStream.Position = 0
                    Return BitmapFrame.Create(objStream, BitmapCreateOptions.None, BitmapCacheOption.OnLoad)
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
