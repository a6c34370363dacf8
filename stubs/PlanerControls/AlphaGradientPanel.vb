' Stand-in for the third-party AlphaGradientPanel control (namespace System.Windows.Forms) with
' ColorWithAlpha, Corner and ImagePosition: a working panel that paints a rounded, optionally
' bordered area, optionally a vertical gradient, and an optional image, with the members the
' designers of 001_Planer set.
Imports System.Drawing.Drawing2D

Namespace System.Windows.Forms

    <Flags()>
    Public Enum Corner
        None = 0
        TopLeft = 1
        TopRight = 2
        BottomLeft = 4
        BottomRight = 8
    End Enum

    Public Enum ImagePosition
        TopLeft = 0
        TopRight = 1
        BottomLeft = 2
        BottomRight = 3
        Center = 4
    End Enum

    Public Class ColorWithAlpha
        Public Property Alpha As Integer = 255
        Public Property Color As Color = Color.White
        Public Property Parent As Control
    End Class

    Public Class AlphaGradientPanel
        Inherits Panel

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
        End Sub

        Public Property Border As Boolean = True
        Public Property BorderColor As Color = SystemColors.ActiveBorder
        Public Property ContentPadding As Padding
            Get
                Return Padding
            End Get
            Set(value As Padding)
                Padding = value
            End Set
        End Property
        Public Property CornerRadius As Integer = 20
        Public Property Corners As Corner = Corner.TopLeft Or Corner.TopRight Or Corner.BottomLeft Or Corner.BottomRight
        Public Property Rounded As Boolean = True
        Public Property Gradient As Boolean = True
        Public Property GradientMode As LinearGradientMode = LinearGradientMode.Vertical
        Public Property GradientOffset As Single = 1.0F
        Public Property GradientSize As Size
        Public Property GradientWrapMode As WrapMode = WrapMode.Tile
        Public Property Grayscale As Boolean
        Public Property Image As Image
        Public Property ImageAlpha As Integer = 75
        Public Property ImagePadding As Padding = New Padding(5)
        Public Property ImagePosition As ImagePosition = ImagePosition.BottomRight
        Public Property ImageSize As Size = New Size(48, 48)

        Private Function MakePath(r As Rectangle) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim d = Math.Max(Math.Min(CornerRadius * 2, Math.Min(r.Width, r.Height)), 1)
            If Not Rounded OrElse CornerRadius <= 0 Then
                path.AddRectangle(r)
                Return path
            End If
            If (Corners And Corner.TopLeft) <> 0 Then path.AddArc(r.X, r.Y, d, d, 180, 90) Else path.AddLine(r.X, r.Y, r.X, r.Y)
            If (Corners And Corner.TopRight) <> 0 Then path.AddArc(r.Right - d, r.Y, d, d, 270, 90) Else path.AddLine(r.Right, r.Y, r.Right, r.Y)
            If (Corners And Corner.BottomRight) <> 0 Then path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90) Else path.AddLine(r.Right, r.Bottom, r.Right, r.Bottom)
            If (Corners And Corner.BottomLeft) <> 0 Then path.AddArc(r.X, r.Bottom - d, d, d, 90, 90) Else path.AddLine(r.X, r.Bottom, r.X, r.Bottom)
            path.CloseFigure()
            Return path
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim r As New Rectangle(0, 0, Math.Max(Width - 1, 1), Math.Max(Height - 1, 1))
            Dim fill As Color = BackColor
            If fill.A = 0 AndAlso Parent IsNot Nothing Then fill = Parent.BackColor
            If fill.A = 0 Then fill = SystemColors.Control
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Using path = MakePath(r)
                If Gradient Then
                    ' This stub's gradient always runs from a lightened BackColor (or the parent's
                    ' or system colour when BackColor is fully transparent) to that colour, and
                    ' ColorWithAlpha values never feed it, unlike the real panel, whose gradient
                    ' is built from a collection of ColorWithAlpha colours.
                    Using b As New LinearGradientBrush(r, ControlPaint.Light(fill), fill, GradientMode)
                        e.Graphics.FillPath(b, path)
                    End Using
                Else
                    Using b As New SolidBrush(fill)
                        e.Graphics.FillPath(b, path)
                    End Using
                End If
                If Image IsNot Nothing Then
                    Dim s = ImageSize
                    Dim x As Integer, y As Integer
                    Select Case ImagePosition
                        Case ImagePosition.TopLeft : x = ImagePadding.Left : y = ImagePadding.Top
                        Case ImagePosition.TopRight : x = Width - s.Width - ImagePadding.Right : y = ImagePadding.Top
                        Case ImagePosition.BottomLeft : x = ImagePadding.Left : y = Height - s.Height - ImagePadding.Bottom
                        Case ImagePosition.BottomRight : x = Width - s.Width - ImagePadding.Right : y = Height - s.Height - ImagePadding.Bottom
                        Case Else : x = (Width - s.Width) \ 2 : y = (Height - s.Height) \ 2
                    End Select
                    Dim cm As New Imaging.ColorMatrix()
                    cm.Matrix33 = Math.Max(0, Math.Min(255, ImageAlpha)) / 255.0F
                    Using ia As New Imaging.ImageAttributes()
                        ia.SetColorMatrix(cm)
                        e.Graphics.DrawImage(Image, New Rectangle(x, y, s.Width, s.Height), 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, ia)
                    End Using
                End If
                If Border Then
                    Using p As New Pen(BorderColor)
                        e.Graphics.DrawPath(p, path)
                    End Using
                End If
            End Using
        End Sub
    End Class

End Namespace
