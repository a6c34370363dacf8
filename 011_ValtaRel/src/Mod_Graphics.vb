''' <summary>
''' Resizes an image file in place and rewrites it as JPEG at the same path. ShrinkPic scales both
''' sides by a percentage with high-quality bicubic sampling. ShrinkPic2 draws into exact target
''' dimensions with fast, low-quality settings, and only when the source is wider than the target
''' width. Both load the source, draw it into a new bitmap, release the source and then save over
''' the original file.
''' </summary>
Module Mod_Graphics
    Public Sub ShrinkPic(ByVal strPath As String, ByVal ShrinkFaktor As Long)
        ' Every runtime error is skipped and execution resumes at the next statement, so the
        ' caller gets no sign that the file was not resized.
        On Error Resume Next
        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim lngNewX As Long
        Dim lngNewY As Long
        Dim lngOldX As Long

        Using bmpSource As New Drawing.Bitmap(strPath)

            'Set Size

            lngNewX = CLng(bmpSource.Width / 100 * ShrinkFaktor)
            lngNewY = CLng(bmpSource.Height / 100 * ShrinkFaktor)

            'Shrink Pic

            If bmpSource.Width > lngOldX Then

                intWidth = CInt(lngNewX)
                intHeight = CInt(lngNewY)

                Using bmpDest As New Drawing.Bitmap(intWidth, intHeight)
                    Dim outGraph As Drawing.Graphics = Drawing.Graphics.FromImage(bmpDest)
                    outGraph.InterpolationMode = Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                    outGraph.DrawImage(bmpSource, New Drawing.Rectangle(0, 0, intWidth, intHeight), New Drawing.Rectangle(0, 0, bmpSource.Width, bmpSource.Height), Drawing.GraphicsUnit.Pixel)
                    outGraph.Dispose()
                    ' The source bitmap is released before saving because a Bitmap loaded from a
                    ' file keeps that file locked, and the save writes to the same path.
                    bmpSource.Dispose()
                    bmpDest.Save(strPath, Drawing.Imaging.ImageFormat.Jpeg)
                End Using
            End If

        End Using

    End Sub
    Public Sub ShrinkPic2(ByVal strPath As String, ByVal Width As Long, ByVal Height As Long)
        Dim intWidth As Integer
        Dim intHeight As Integer
        Dim lngOldX As Long

        Using bmpSource As New Drawing.Bitmap(strPath)

            'Set Size
            lngOldX = Width

            'Shrink Pic

            If bmpSource.Width > lngOldX Then

                ' Width and Height are used as given, so the aspect ratio is kept only if the
                ' caller passes matching values; a source no wider than Width is left untouched.
                intWidth = CInt(lngOldX)
                intHeight = CInt(Height)

                Using bmpDest As New Drawing.Bitmap(intWidth, intHeight)

                    Dim outGraph As Drawing.Graphics = Drawing.Graphics.FromImage(bmpDest)
                    outGraph.CompositingQuality = Drawing.Drawing2D.CompositingQuality.HighSpeed
                    outGraph.InterpolationMode = Drawing.Drawing2D.InterpolationMode.Low
                    outGraph.PixelOffsetMode = Drawing.Drawing2D.PixelOffsetMode.HighSpeed
                    outGraph.SmoothingMode = Drawing.Drawing2D.SmoothingMode.None

                    outGraph.DrawImage(bmpSource, New Drawing.Rectangle(0, 0, intWidth, intHeight), New Drawing.Rectangle(0, 0, bmpSource.Width, bmpSource.Height), Drawing.GraphicsUnit.Pixel)
                    outGraph.Dispose()
                    bmpSource.Dispose()

                    ' The output is written as JPEG whatever extension strPath carries.
                    bmpDest.Save(strPath, Drawing.Imaging.ImageFormat.Jpeg)
                    Return
                End Using

            End If

        End Using

    End Sub

End Module
