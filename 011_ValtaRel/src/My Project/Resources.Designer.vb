' My.Resources of ValtaRel: the strongly typed access to My Project/Resources.resx.
Namespace My.Resources

    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("ValtaRel.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property SQLFillTempTable() As String
            Get
                Return ResourceManager.GetString("SQLFillTempTable", Culture)
            End Get
        End Property
    End Module
End Namespace
