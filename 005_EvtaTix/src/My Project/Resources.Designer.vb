'------------------------------------------------------------------------------
' My.Resources of EvtaTix: the arrow images of the drill-down bands (Resources.resx).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("EvtaTix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property arrow_down_white() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_down_white"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property arrow_up_white() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("arrow_up_white"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
