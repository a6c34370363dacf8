''' <summary>
''' Picture helpers of GalriTix (imported by ModFunctions.ProxyContextMenu as GalriTix.ModGraphics).
''' </summary>
Module ModGraphics

    ''' <summary>
    ''' Shrinks the picture at strPath in place to ShrinkFaktor percent of its width and height and
    ''' writes it back as JPEG (used on the map screenshot, ShrinkPic(file, 95)).
    ''' </summary>
    Public Sub ShrinkPic(ByVal strPath As String, ByVal ShrinkFaktor As Long)

        Dim bmpDest As System.Drawing.Bitmap

        ' The source is read completely before the file is written again, because a Bitmap opened
        ' from a file keeps that file locked.
        Using bmpSource As New System.Drawing.Bitmap(strPath)
            Dim intWidth As Integer = Math.Max(1, CInt(bmpSource.Width / 100 * ShrinkFaktor))
            Dim intHeight As Integer = Math.Max(1, CInt(bmpSource.Height / 100 * ShrinkFaktor))

            bmpDest = New System.Drawing.Bitmap(intWidth, intHeight)
            Using outGraph As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmpDest)
                outGraph.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic
                outGraph.DrawImage(bmpSource, 0, 0, intWidth, intHeight)
            End Using
        End Using

        Using bmpDest
            bmpDest.Save(strPath, System.Drawing.Imaging.ImageFormat.Jpeg)
        End Using

    End Sub

End Module
