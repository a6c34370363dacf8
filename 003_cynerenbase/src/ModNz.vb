''' <summary>
''' Makes Nz reachable at namespace level, as cyneren.base.Nz(...) (011). It is Functions.Nz.
''' </summary>
Public Module ModNz
    Public Function Nz(Value As Object, Optional DefaultValue As Object = Nothing) As Object
        Return Functions.Nz(Value, DefaultValue)
    End Function
End Module
