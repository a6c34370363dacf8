' Test-only stand-in for the name that Mod_DBTransfer.vb (compiled into this project) touches beside those of the
' other stand-in files: 011's customer number.
Partial Public Module Mod_Funktionen
    Public lngActCustomerID As Long
End Module
