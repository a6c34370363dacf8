Imports System.Drawing.Drawing2D

Namespace Dotnetrix.Samples.VB

    ' <summary>
    ' A flat button whose corners named in RoundCorners are rounded.
    ' </summary>
    Public Class CustomButton
        Inherits Button

        ''' <summary>
        ''' None leaves the button rectangular, because SetShape then clears the Region.
        ''' </summary>
        Private m_RoundCorners As Corners = Corners.None

        Public Sub New()
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderSize = 0
        End Sub

        Public Property RoundCorners As Corners
            Get
                Return m_RoundCorners
            End Get
            Set(value As Corners)
                m_RoundCorners = value
                SetShape()
            End Set
        End Property

        Protected Overrides Sub OnSizeChanged(e As EventArgs)
            MyBase.OnSizeChanged(e)
            ' The Region is built from the current pixel size, so it must be rebuilt on every
            ' resize.
            SetShape()
        End Sub

        ' Cuts the named corners round (radius a quarter of the smaller side, at most 10 px).
        Private Sub SetShape()
            If m_RoundCorners = Corners.None OrElse Width < 4 OrElse Height < 4 Then
                Region = Nothing
                Return
            End If
            ' d is the arc diameter. The 40 × 28 button in CustomListEntry gives 28 \ 2 = 14, so
            ' its corners have radius 7.
            Dim d As Integer = Math.Max(2, Math.Min(20, Math.Min(Width, Height) \ 2))
            Dim path As New GraphicsPath()
            ' Corners are visited clockwise from top left. An unrounded corner adds a zero-length
            ' line at its point, so the connecting lines of the path still run through that
            ' corner.
            If (m_RoundCorners And Corners.TopLeft) <> 0 Then path.AddArc(0, 0, d, d, 180, 90) Else path.AddLine(0, 0, 0, 0)
            If (m_RoundCorners And Corners.TopRight) <> 0 Then path.AddArc(Width - d, 0, d, d, 270, 90) Else path.AddLine(Width, 0, Width, 0)
            If (m_RoundCorners And Corners.BottomRight) <> 0 Then path.AddArc(Width - d, Height - d, d, d, 0, 90) Else path.AddLine(Width, Height, Width, Height)
            If (m_RoundCorners And Corners.BottomLeft) <> 0 Then path.AddArc(0, Height - d, d, d, 90, 90) Else path.AddLine(0, Height, 0, Height)
            path.CloseFigure()
            ' The Region clips both painting and mouse clicks to the outline.
            Region = New Region(path)
        End Sub
    End Class

End Namespace
