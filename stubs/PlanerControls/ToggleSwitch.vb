' Stand-in for JCS.ToggleSwitch (the ToggleSwitch control library): a working on/off switch
' with the members 001_Planer calls (Checked, CheckedChanged, UseAnimation, OnFont, OffFont,
' SetRenderer) and the metro renderer's six colours.
Imports System.Drawing.Drawing2D

Namespace JCS

    Public Class ToggleSwitch
        Inherits Control

        Private _checked As Boolean
        Private _renderer As ToggleSwitchMetroRenderer = New ToggleSwitchMetroRenderer()
        Private _hovered As Boolean
        Private _pressed As Boolean

        Public Event CheckedChanged As EventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
            Size = New Size(50, 19)
            BackColor = Color.Transparent
        End Sub

        Public Property Checked As Boolean
            Get
                Return _checked
            End Get
            Set(value As Boolean)
                If value <> _checked Then
                    _checked = value
                    Invalidate()
                    RaiseEvent CheckedChanged(Me, EventArgs.Empty)
                End If
            End Set
        End Property

        ''' <summary>
        ''' UseAnimation, OnFont and OffFont are stored but never read, so the knob jumps straight
        ''' across and no text is drawn. JCS ToggleSwitch slides the knob when UseAnimation is set.
        ''' </summary>
        Public Property UseAnimation As Boolean = True
        Public Property OnFont As Font = Control.DefaultFont
        Public Property OffFont As Font = Control.DefaultFont

        ''' <summary>
        ''' Only the metro renderer is accepted here, whereas JCS ToggleSwitch takes any
        ''' ToggleSwitchRendererBase.
        ''' </summary>
        Public Sub SetRenderer(renderer As ToggleSwitchMetroRenderer)
            _renderer = renderer
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseEnter(e As EventArgs)
            _hovered = True : Invalidate() : MyBase.OnMouseEnter(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            _hovered = False : _pressed = False : Invalidate() : MyBase.OnMouseLeave(e)
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            If e.Button = MouseButtons.Left Then _pressed = True : Invalidate()
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            If _pressed AndAlso e.Button = MouseButtons.Left Then
                _pressed = False
                Checked = Not Checked
            End If
            MyBase.OnMouseUp(e)
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim r = _renderer
            Dim back As Color
            If _checked Then
                back = If(_pressed, r.LeftSideColorPressed, If(_hovered, r.LeftSideColorHovered, r.LeftSideColor))
            Else
                back = If(_pressed, r.RightSideColorPressed, If(_hovered, r.RightSideColorHovered, r.RightSideColor))
            End If
            Dim w = Math.Max(ClientSize.Width - 1, 1), h = Math.Max(ClientSize.Height - 1, 1)
            Using b As New SolidBrush(back)
                e.Graphics.FillRectangle(b, 0, 0, w, h)
            End Using
            Dim knob = Math.Max(h - 3, 1)
            Dim x = If(_checked, w - knob - 2, 2)
            Using b As New SolidBrush(Color.White)
                e.Graphics.FillRectangle(b, x, 2, knob, knob)
            End Using
        End Sub
    End Class

    Public Class ToggleSwitchMetroRenderer
        Public Property LeftSideColor As Color = Color.FromArgb(0, 143, 215)
        Public Property LeftSideColorHovered As Color = Color.FromArgb(10, 173, 255)
        Public Property LeftSideColorPressed As Color = Color.FromArgb(41, 184, 255)
        Public Property RightSideColor As Color = Color.FromArgb(142, 142, 147)
        Public Property RightSideColorHovered As Color = Color.FromArgb(159, 159, 163)
        Public Property RightSideColorPressed As Color = Color.FromArgb(172, 172, 175)
    End Class

End Namespace
