Public Class PolynomialTests
    ' dlg_design_Chebyshev_2 lines 711-739 for N = 2, ε = 1. By hand: zeros ±j√2 (twice), so
    ' Nume = (s²+2)²; poles ±a ± jb with a² = sinh²β/2, b² = cosh²β/2, so Den = s⁴ + 2(b²−a²)s² +
    ' (a²+b²)² = s⁴ + s² + (cosh 2β)²/4 = s⁴ + s² + 0.5 (cosh 2β = cosh asinh 1 = √2).
    <Fact>
    Public Sub Chebyshev2ZeroAndPoleProducts()
        Dim N As Integer = 2, epsilon As Double = 1
        Dim Beta As Complex = Complex.opASinH(New Complex(1 / epsilon)) / New Complex(N)
        Dim arrH(2 * N - 1) As Complex, arrS(2 * N - 1) As Complex
        Dim Poli_s As Polynomial = Polynomial.GetPolyomial("s")
        Dim Nume As New Polynomial(1), Den As New Polynomial(1)
        For i As Integer = 1 To N
            Dim Num As New Complex(Math.PI * (2 * i - 1) / (2 * N))
            arrS(2 * i - 2) = Complex.one / (-Complex.i * Complex.opCos(Num))
            arrS(2 * i - 1) = -arrS(2 * i - 2)
            Nume *= (Poli_s - New Polynomial(arrS(2 * i - 1))) * (Poli_s - New Polynomial(arrS(2 * i - 2)))
            arrH(2 * i - 2) = Complex.opSinH(Beta) * Complex.opSin(Num)
            arrH(2 * i - 1) = -arrH(2 * i - 2)
            Dim aTerm As Complex = Complex.i * Complex.opCosH(Beta) * Complex.opCos(Num)
            arrH(2 * i - 2) += aTerm
            arrH(2 * i - 1) += aTerm
            Den *= (Poli_s - New Polynomial(arrH(2 * i - 2))) * (Poli_s - New Polynomial(arrH(2 * i - 1)))
        Next
        Nume.Round()
        Den.Round()
        Assert.Equal("(s^4+4*s^2+4)/(s^4+s^2+0.5)", "(" & Nume.toStringPoly & ")/(" & Den.toStringPoly & ")")
    End Sub

    ' dlg_Bessel lines 607-636 for N = 3: q = 15 + 15s + 6s² + s³, then (q + s³)/(q − s³).
    <Fact>
    Public Sub BesselPolynomialAndSplit()
        Dim N As Integer = 3, sBessel As String = ""
        For i As Integer = 0 To N
            If i Then sBessel &= "+"
            sBessel &= "(2*N-K)!*s^K/(2^(N-K)*K!*(N-K)!)"
            sBessel = Replace(sBessel, "K", i.ToString)
        Next
        sBessel = Replace(Replace(Replace(sBessel, "N", N.ToString), "0!", "1"), "1!", "1")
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
