' Turns the Windows shell icon associated with a file into a frozen WPF BitmapImage, paired with
' the path it came from. GetWinIconWithPath extracts the icon, caches it as a PNG named after the
' file's extension in the given directory, and loads the image back from that PNG. When the icon
' is missing or a step throws, it returns the generic application system icon instead. Each
' builder decodes with OnLoad caching and freezes, so the result keeps no file or stream open.
Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Media.Imaging

Public Class DragAndDropImageWithPath
    Public Property Image As BitmapImage
    Public Property Path As String

    Public Shared Function GetWinIconWithPath(filePath As String, saveDirectory As String) As DragAndDropImageWithPath
        Try
            Using icon As Drawing.Icon = Drawing.Icon.ExtractAssociatedIcon(filePath)

            If icon Is Nothing Then
                Return CreateFallbackResult()
            End If

            Using bmp As Drawing.Bitmap = icon.ToBitmap()
                ' The extension becomes the cache key, so "report.pdf" maps to pdf.png and every
                ' file without an extension shares unknown.png.
                Dim extension As String = IO.Path.GetExtension(filePath).TrimStart("."c)
                If String.IsNullOrWhiteSpace(extension) Then extension = "unknown"

                Dim savePath As String = IO.Path.Combine(saveDirectory, extension & ".png")

                ' Nur speichern, wenn nicht vorhanden
                If Not File.Exists(savePath) Then
                    Try
                        ' An existing PNG is reused as is, so the first icon cached for an
                        ' extension is the one all later calls show.
                        bmp.Save(savePath, Imaging.ImageFormat.Png)
                    Catch
                        Return CreateFallbackResult()
                    End Try
                End If

                ' The image is reloaded from the saved PNG rather than built from bmp, so the
                ' returned Path names a real file on disk.
                Return CreateBitmapImageResult(savePath)
            End Using
            End Using
        Catch
            Return CreateFallbackResult()
        End Try
    End Function


    ''' <summary>
    ''' The Path here is a marker string, not a file on disk.
    ''' </summary>
    Private Shared Function CreateFallbackResult() As DragAndDropImageWithPath
        Using bmp As Drawing.Bitmap = Drawing.SystemIcons.Application.ToBitmap()
            Return CreateBitmapImageResultFromBitmap(bmp, "fallback:SystemIcons.Application")
        End Using
    End Function

    Private Shared Function CreateBitmapImageResult(imagePath As String) As DragAndDropImageWithPath
        Dim bmp As New BitmapImage()
        bmp.BeginInit()
        bmp.UriSource = New Uri(imagePath, UriKind.Absolute)
        ' OnLoad decodes the whole file during EndInit, so the PNG is not left locked after this
        ' method returns.
        bmp.CacheOption = BitmapCacheOption.OnLoad
        bmp.EndInit()
        bmp.Freeze()

        Return New DragAndDropImageWithPath With {
            .Image = bmp,
            .Path = imagePath
        }
    End Function


    Private Shared Function CreateBitmapImageResultFromBitmap(bmp As Bitmap, virtualPath As String) As DragAndDropImageWithPath
        Using ms As New MemoryStream()
            bmp.Save(ms, ImageFormat.Png)
            ' Rewinds the stream after writing so the decoder reads the PNG from the start.
            ms.Position = 0

            Dim bmpImage As New BitmapImage()
            bmpImage.BeginInit()
            bmpImage.StreamSource = ms
            bmpImage.CacheOption = BitmapCacheOption.OnLoad
            bmpImage.EndInit()
            bmpImage.Freeze()

            Return New DragAndDropImageWithPath With {
                .Image = bmpImage,
                .Path = virtualPath
            }
        End Using
    End Function

    ''' <summary>
    ''' Same stream conversion as CreateBitmapImageResultFromBitmap, but it returns only the image,
    ''' with no path.
    ''' </summary>
    Private Function ToBitmapImage(bmp As Bitmap) As BitmapImage
        Using stream As New MemoryStream()
            bmp.Save(stream, ImageFormat.Png)
            stream.Position = 0

            Dim bmpImage As New BitmapImage()
            bmpImage.BeginInit()
            bmpImage.StreamSource = stream
            bmpImage.CacheOption = BitmapCacheOption.OnLoad
            bmpImage.EndInit()
            bmpImage.Freeze()

            Return bmpImage
        End Using
    End Function
End Class
