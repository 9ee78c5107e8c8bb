Namespace WinDipoles
''' <summary>
''' Complex number as a reference type. Operators and shared functions return new objects and never
''' change their operands; only opChgSgn works in place.
''' </summary>
Public Class ComplexOld
    Public Re As Double
    Public Im As Double
    ''' <summary>
    ''' Gives 0+0i, which ^ returns for a zero base.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal re As Double, Optional ByVal im As Double = 0)
        Me.Re = re
        Me.Im = im
    End Sub
    Public Sub New(ByVal c As ComplexOld)
        Re = c.Re
        Im = c.Im
    End Sub
    Public Function esCero() As Boolean
        ' Exact comparison: -0.0 counts as zero, while any tiny nonzero part does not.
        Return Re = 0 AndAlso Im = 0
    End Function
    ''' <summary>|z|^2</summary>
    Public Function opNorm() As Double
        ' Squared modulus without a square root; the / operator uses it as its denominator.
        Return Re * Re + Im * Im
    End Function
    Public Function opModulo() As Double
        Return Math.Sqrt(Re * Re + Im * Im)
    End Function
    Public Sub opChgSgn()
        ' Changes this object, so every holder of the same reference sees the new sign.
        Re = -Re
        Im = -Im
    End Sub
    ''' <summary>Text as "a+jb"; with redondeo, 4 significant digits.</summary>
    Public Function aStrJ(ByVal redondeo As Boolean) As String
        ' G4 keeps four significant digits, e.g. 1234.567 gives 1235; both formats follow the
        ' current culture's decimal separator.
        Dim fmt As String = If(redondeo, "G4", "R")
        ' The sign comes from Im < 0, so (3, -4) gives 3-j4, and a negative zero imaginary part
        ' prints as +j0.
        Return Re.ToString(fmt) & If(Im < 0, "-j", "+j") & Math.Abs(Im).ToString(fmt)
    End Function
    Public Overrides Function ToString() As String
        Return "(" & Re.ToString("R") & If(Im < 0, "-", "+") & Math.Abs(Im).ToString("R") & "i)"
    End Function
    Public Shared Function opConj(ByVal a As ComplexOld) As ComplexOld
        Return New ComplexOld(a.Re, -a.Im)
    End Function
    Public Shared Function opLn(ByVal a As ComplexOld) As ComplexOld
        ' Principal logarithm: Atan2 keeps the angle between -π and π, so ln(-1) = (0, π); ln(0)
        ' has real part minus infinity.
        Return New ComplexOld(Math.Log(a.opModulo()), Math.Atan2(a.Im, a.Re))
    End Function
    Public Shared Function opExp(ByVal a As ComplexOld) As ComplexOld
        Dim m As Double = Math.Exp(a.Re)
        ' exp(x+iy) = e^x (cos y + i sin y); exp(iπ) gives -1 with an imaginary part near 1.2e-16
        ' from rounding.
        Return New ComplexOld(m * Math.Cos(a.Im), m * Math.Sin(a.Im))
    End Function
    Public Shared Function opSin(ByVal a As ComplexOld) As ComplexOld
        Return New ComplexOld(Math.Sin(a.Re) * Math.Cosh(a.Im), Math.Cos(a.Re) * Math.Sinh(a.Im))
    End Function
    Public Shared Function opCos(ByVal a As ComplexOld) As ComplexOld
        Return New ComplexOld(Math.Cos(a.Re) * Math.Cosh(a.Im), -Math.Sin(a.Re) * Math.Sinh(a.Im))
    End Function
    Public Shared Function opSinH(ByVal a As ComplexOld) As ComplexOld
        Return New ComplexOld(Math.Sinh(a.Re) * Math.Cos(a.Im), Math.Cosh(a.Re) * Math.Sin(a.Im))
    End Function
    Public Shared Function opCosH(ByVal a As ComplexOld) As ComplexOld
        Return New ComplexOld(Math.Cosh(a.Re) * Math.Cos(a.Im), Math.Sinh(a.Re) * Math.Sin(a.Im))
    End Function
    Public Shared Widening Operator CType(ByVal d As Double) As ComplexOld
        Return New ComplexOld(d)
    End Operator
    Public Shared Operator -(ByVal a As ComplexOld) As ComplexOld
        Return New ComplexOld(-a.Re, -a.Im)
    End Operator
    Public Shared Operator +(ByVal a As ComplexOld, ByVal b As ComplexOld) As ComplexOld
        Return New ComplexOld(a.Re + b.Re, a.Im + b.Im)
    End Operator
    Public Shared Operator -(ByVal a As ComplexOld, ByVal b As ComplexOld) As ComplexOld
        Return New ComplexOld(a.Re - b.Re, a.Im - b.Im)
    End Operator
    Public Shared Operator *(ByVal a As ComplexOld, ByVal b As ComplexOld) As ComplexOld
        Return New ComplexOld(a.Re * b.Re - a.Im * b.Im, a.Re * b.Im + a.Im * b.Re)
    End Operator
    Public Shared Operator /(ByVal a As ComplexOld, ByVal b As ComplexOld) As ComplexOld
        ' A zero divisor makes d = 0, so the parts come out infinite or NaN, with no exception.
        Dim d As Double = b.opNorm()
        Return New ComplexOld((a.Re * b.Re + a.Im * b.Im) / d, (a.Im * b.Re - a.Re * b.Im) / d)
    End Operator
    ''' <summary>Principal power exp(b*ln a); 0^0 = 1 and 0^b = 0.</summary>
    Public Shared Operator ^(ByVal a As ComplexOld, ByVal b As ComplexOld) As ComplexOld
        ' Tested before the base, so 0^0 gives 1.
        If b.esCero() Then Return New ComplexOld(1)
        ' A zero base with any nonzero exponent gives 0, even when the exponent's real part is
        ' negative.
        If a.esCero() Then Return New ComplexOld()
        ' e.g. i^i = exp(i·iπ/2) = exp(-π/2) ≈ 0.2079, a real result.
        Return opExp(b * opLn(a))
    End Operator
End Class
End Namespace
