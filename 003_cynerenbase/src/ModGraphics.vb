' Resizes image files in place as JPEG and turns HTML color strings into RGB text. ShrinkPic
' decodes to a fixed pixel size, encodes into a temp file and then copies that over the original.
' ShrinkPicPercent first reads the original dimensions, then decodes at a fraction of them and
' writes straight over the source. GetHtmlColor formats a parsed color, and IsHexColor combines a
' pattern check with a parse attempt.
Imports System.Drawing
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Text.RegularExpressions

Module ModGraphics

    Public Sub ShrinkPic(ByVal strPath As String, ByVal Width As Long, ByVal Height As Long)

        Dim tmpPath As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".jpg")
        Dim decoder As BitmapImage
        Using fs As New FileStream(strPath, FileMode.Open, FileAccess.Read, FileShare.Read, 1024 * 1024, FileOptions.SequentialScan)
            decoder = New BitmapImage()
            decoder.BeginInit()
            ' OnLoad reads all pixels before the Using block closes the stream, so the frozen
            ' image stays usable afterwards.
            decoder.CacheOption = BitmapCacheOption.OnLoad
            decoder.CreateOptions = BitmapCreateOptions.IgnoreColorProfile
            decoder.StreamSource = fs
            ' With both width and height set, the image is scaled to exactly this size and the
            ' aspect ratio is not kept.
            decoder.DecodePixelWidth = Width
            decoder.DecodePixelHeight = Height
            decoder.EndInit()
            decoder.Freeze()
        End Using

        ' --- Encoden ---
        Dim enc As New JpegBitmapEncoder With {.QualityLevel = Math.Max(1, Math.Min(100, 75))}
        enc.Frames.Add(BitmapFrame.Create(decoder))

        ' --- Schreiben + Überschreiben ---
        Using fsOut As New FileStream(tmpPath, FileMode.Create, FileAccess.Write, FileShare.None, 1024 * 1024, FileOptions.SequentialScan)
            enc.Save(fsOut)
        End Using
        ' Encoding into a temp file first means the original is only replaced after the encoding
        ' has succeeded.
        File.Copy(tmpPath, strPath, True)
        Try
            File.Delete(tmpPath)
        Catch
        End Try

    End Sub

    Public Sub ShrinkPicPercent(ByVal strPath As String, Optional ByVal Percent As Long = 10)

        ' Originalgröße ermitteln
        Dim origWidth As Integer
        Dim origHeight As Integer
        Using fsIn As New FileStream(strPath, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim frame As BitmapFrame = BitmapDecoder.Create(fsIn, BitmapCreateOptions.None, BitmapCacheOption.None).Frames(0)
            origWidth = frame.PixelWidth
            origHeight = frame.PixelHeight
        End Using

        Dim bitmapImage As BitmapImage = New BitmapImage()
        bitmapImage.BeginInit()
        bitmapImage.UriSource = New Uri(strPath)
        ' The / operator divides as floating point, so 2000x1000 at Percent 10 becomes 200x100.
        bitmapImage.DecodePixelWidth = CInt(origWidth * (Percent / 100))
        bitmapImage.DecodePixelHeight = CInt(origHeight * (Percent / 100))
        ' OnLoad finishes reading the file at EndInit, which lets the same path be overwritten
        ' below.
        bitmapImage.CacheOption = BitmapCacheOption.OnLoad
        bitmapImage.EndInit()

        ' Encoder, um das Bild als Jpeg zu speichern
        Dim encoder As JpegBitmapEncoder = New JpegBitmapEncoder()
        encoder.Frames.Add(BitmapFrame.Create(bitmapImage))

        ' Originalbild überschreiben
        Using stream As FileStream = New FileStream(strPath, FileMode.Create)
            encoder.Save(stream)
        End Using

    End Sub

    Public Function GetHtmlColor(ByVal strHtml As String) As String

        Using br As SolidBrush = New SolidBrush(ColorTranslator.FromHtml(strHtml))

            ' For example, "#FF0000" gives "255;0;0".
            Return br.Color.R & ";" & br.Color.G & ";" & br.Color.B
        End Using

    End Function

    Function IsHexColor(ByVal value As String) As Boolean

        ' Accepts # followed by exactly 3, 6 or 8 hex digits.
        Dim matchPattern As String = "^#(?:[0-9a-fA-F]{3}){1,2}$|^#(?:[0-9a-fA-F]{8})$"

        If Not Regex.IsMatch(value, matchPattern) Then Return False

        Try

            ' The value is only parsed to test it; a thrown exception makes the result False.
            Dim c As Color = ColorTranslator.FromHtml(value)
            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

End Module
