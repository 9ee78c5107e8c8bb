Namespace WinDipoles
''' <summary>
''' Solution of one C_SistEcsLineales solve: valsCjo(i) is the value of the unknown nomVars(i).
''' valsCjo starts empty so that the solver allocates its own arrays on the first solve.
''' </summary>
Public Class C_SEL_ret
    Public valsCjo() As ComplexOld = {}
    Public nomVars() As Integer = {}
    Public nomVLd As Integer = -1     'id of the load-port unknown
    Public nomVSrc As Integer = -1    'id of the source-port unknown
    Public posVLd As Integer = -1
End Class
End Namespace
