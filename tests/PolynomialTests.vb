Public Class PolynomialTests
    ' The zero and pole products of dlg_design_Chebyshev_2 (lines 711-739) for N = 2, ε = 1. By hand: zeros ±j√2 (twice), so
    ' Nume = (s²+2)²; poles ±a ± jb with a² = sinh²β/2, b² = cosh²β/2, so Den = s⁴ + 2(b²−a²)s² +
    ' (a²+b²)² = s⁴ + s² + (cosh 2β)²/4 = s⁴ + s² + 0.5 (cosh 2β = cosh asinh 1 = √2).
    <Fact>
    Public Sub Chebyshev2ZeroAndPoleProducts()
        Dim s As Polynomial = Polynomial.GetPolyomial("s"), c45 As Double = Math.Cos(Math.PI / 4)
        Dim Beta As Complex = Complex.opASinH(New Complex(1)) / New Complex(2)
        Dim z As Complex = Complex.one / (-Complex.i * Complex.opCos(New Complex(Math.PI / 4)))
        Dim a As Complex = Complex.opSinH(Beta) * c45, b As Complex = Complex.i * Complex.opCosH(Beta) * c45
        Dim Nume As Polynomial = ((s - New Polynomial(z)) * (s + New Polynomial(z))) ^ New Polynomial(2.0)
        Dim Den As New Polynomial(1)
        For Each p As Complex In {a + b, -a + b, a - b, -a - b}
            Den *= s - New Polynomial(p)
        Next
        Nume.Round()
        Den.Round()
        Assert.Equal("(s^4+4*s^2+4)/(s^4+s^2+0.5)", "(" & Nume.toStringPoly & ")/(" & Den.toStringPoly & ")")
    End Sub

    ' dlg_Bessel lines 607-636 for N = 3: q = 15 + 15s + 6s² + s³, then (q + s³)/(q − s³).
    <Fact>
    Public Sub BesselPolynomialAndSplit()
        ' The text dlg_Bessel builds for N = 3 (0! and 1! already written as 1).
        Dim sBessel As String = "(2*3-0)!*s^0/(2^(3-0)*1*(3-0)!)+(2*3-1)!*s^1/(2^(3-1)*1*(3-1)!)+" &
            "(2*3-2)!*s^2/(2^(3-2)*2!*(3-2)!)+(2*3-3)!*s^3/(2^(3-3)*3!*(3-3)!)"
        Dim q As Polynomial = Polynomial.parsePolynomial(sBessel)
        q.Round()
        Assert.Equal("s^3+6*s^2+15*s+15", q.toStringPoly)
        Dim Psig As Polynomial = Polynomial.GetPolyomial("s") ^ New Polynomial(CDbl(q.getDegree))
        Assert.Equal("(2*s^3+6*s^2+15*s+15)/(6*s^2+15*s+15)", "(" & (q + Psig).toStringPoly & ")/(" & (q - Psig).toStringPoly & ")")
    End Sub

    ' dlg_Bessel lines 695-704: the unfolded "+-" of vNum(0) is accepted, the text fed back is signed.
    <Fact>
    Public Sub DerivativeThroughMatrixParser()
        Dim js As VarsAndFns = Nothing
        Dim pe = matrixParser.parse("0.5*s^3+-1.5*s^2+7", "", js, -1, True)
        Assert.Equal("1.5*s^2-3*s", pe.ret.exprMtx.getVector(0).vPoly(0).opDerivative("s").toStringPoly)
    End Sub

    <Fact>
    Public Sub ParseRejectsDivisionByPolynomial()
        Assert.Throws(Of ArgumentException)(Function() Polynomial.parsePolynomial("1/(s+1)"))
    End Sub

    ' dlg_Match L-section check on Complex: 50 Ω to 200 Ω at 20 MHz matches.
    <Fact>
    Public Sub MatchCheckUsesComplex()
        Dim L, C As Double
        Assert.True(New dlg_Match().CalcularAdaptacionRedEnL(50, 200, 20000000.0, L, C))
    End Sub
End Class
