' Bundles arrays of C_RLC, C_Resonance_Panel and C_Label objects with a C_extrasCircuito and
' integer w and h.
Namespace WinDipoles
Public Class C_Circuito_Ret
    Public rlc() As C_RLC
    Public vExtras As C_extrasCircuito
    Public w As Integer
    Public h As Integer
    Public vFres() As C_Resonance_Panel
    Public vLB() As C_Label
End Class
End Namespace
