Imports System.Globalization

Public Class FormulaTests
    Shared us As New CultureInfo("en-US")
    Shared e2 As Double = 10 ^ 0.1 - 1 ' epsilon² of a 1 dB ripple

    ' dlg_MultiplyDivide: the value must parse with NumberStyles.Number (no exponent).
    <Fact>
    Sub MultiplyDivideValue()
        Dim v As Double
        Assert.True(Double.TryParse(New formulas2(0, "9.0 / 0.7", False).retEq, NumberStyles.Number, us, v))
        Assert.Equal(9.0 / 0.7, v, 6)
    End Sub

    ' C_Eval4 (C_Label.vb) evaluates at x with conforma's groups: a function's value takes the
    ' place of its name and brackets, and the rest of the formula still counts.
    <Fact>
    Sub Eval4FunctionGroup()
        Dim v As complejos = New C_Eval4(New CSender(0, False), "2*sin(x+1)+1", False).eval(New complejos(0.5, 0))
        Assert.Equal(2 * Math.Sin(1.5) + 1, v.C(0), 10)
    End Sub

    ' CExpresio.opSuma: 1 + x takes the x term, and adding another x to the sum leaves x alone.
    <Fact>
    Sub SumLeavesAddendAlone()
        Dim a As CExpresio = New formulas2(0, "1", False).ret, b As CExpresio = New formulas2(0, "x", False).ret
        a.opSuma(b, b.vars, False)
        a.opSuma(New formulas2(0, "x", False).ret, b.vars, False)
        Assert.Equal("1+2*x", CExpresio.aStr2(a, b.vars, False))
        Assert.Equal("x", CExpresio.aStr2(b, b.vars, False))
    End Sub

    ' A comma list in brackets is a vector of its elements: (1,2,3)*(4,5,6) = 4+10+18.
    <Fact>
    Sub VectorOfNumbers()
        Assert.Equal("32", New formulas2(0, "(1,2,3)*(4,5,6)", False).retEq)
    End Sub

    ' Postfix operators of the scaling dialogs' formulas: "%" leaves the remainder of a division
    ' and "!" the factorial.
    <Theory>
    <InlineData("7%3", "1")>
    <InlineData("5!", "120")>
    Sub RemainderAndFactorial(eq As String, result As String)
        Assert.Equal(result, New formulas2(0, eq, False).retEq)
    End Sub

    ' Own nID per case: formulas2 keeps the first error text of each nID.
    <Theory>
    <InlineData(11, "9.0 / 0.7 *", "missing an operand")>
    <InlineData(12, "(9.0 / 0.7", "a closing parenthesis")>
    Sub ErrorMessages(nID As Integer, eq As String, text As String)
        Assert.Contains(text, Assert.Throws(Of Exception)(Function() New formulas2(nID, eq, False)).Message)
    End Sub

    ' Cutoff of a 1 dB Chebyshev N=3 at F1 = 1 MHz as dlg_Bessel looks for it: w = x/F1 has no sign
    ' change (Nothing), the retry with w = F1/x finds T3(w)² = 1/sqrt(1+eps²).
    <Fact>
    Sub CutoffBisection()
        Dim eq As String = "1/sqr(1+" & e2.ToString(us) & ")-(4*w^3-3*w)^2"
        Dim cs As New CSender(0, False)
        Assert.Null(New raicesdeFormulas2().busquedaDicotomica(cs, 1001000, 1200000, Replace(eq, "w", "(x/1001000)")))
        Dim z() As complejos = complejos.busquedaDicotomica(cs, 1001000, 1200000, Replace(eq, "w", "(1001000/x)"))
        Assert.Equal(1001000 / Math.Cos(Math.Acos((1 + e2) ^ -0.25) / 3), z(0).C(0), 2)
    End Sub

    ' dlg_design_Chebyshev_1 (getNumOrDen): numerator and denominator of the reflection ratio of
    ' 1+eps²·Tn(-i*s)², as text, factored through their roots. Double roots must print as equal
    ' factors and the one at 0 as "s"; the dialog keeps the factors without "-". redondeo starts
    ' True in a session.
    <Theory>
    <InlineData("4*w^3-3*w", "(s^2+0.75)|(s^2+0.75)|s|s", "(s+0.4941706)|(s^2+0.4941706s+0.9942046)")>
    <InlineData("64*w^7-112*w^5+56*w^3-7*w", "(s^2+0.1882551)|(s^2+0.1882551)|(s^2+0.6112605)|(s^2+0.6112605)|(s^2+0.9504844)|(s^2+0.9504844)|s|s",
                "(s+0.2054143)|(s^2+0.091418s+0.9926795)|(s^2+0.2561474s+0.6534555)|(s^2+0.3701438s+0.2304501)")>
    Sub ChebyshevFactors(tn As String, num As String, den As String)
        complejos.redondeo = True
        Dim t As String = "(1+" & e2.ToString(us) & "*(" & Replace(tn, "w", "(-i*s)") & ")^2)"
        Dim vf() As String = Split(New formulas2(0, "(" & t & "-1)/(" & t & ")", False).retEq, "/")
        Assert.Equal(num, factors(vf(0)))
        Assert.Equal(den, factors(vf(1)))
    End Sub
    Shared Function factors(e As String) As String
        Dim c() As complejos = New formulas2(0, e, False).retCoef.coef
        Dim sl()() As Double = {}
        complejos.solucionesComplejas(0, c.Select(Function(x) x.C(0) / c.Last.C(0)).ToArray, sl)
        Dim v() As String = Split(complejos.aStrPolinomio(sl, "s", True), "*")
        Return String.Join("|", v.Where(Function(x) InStr(x, "-") = 0).OrderBy(Function(x) x, StringComparer.Ordinal))
    End Function

    ' dlg_design_Chebyshev_1 ladder, N = 3, 1 dB: continued fraction of (d+n)/(d-(n)) through
    ' C_Division gives the prototype values 2.0236, 0.9941, 2.0236.
    <Fact>
    Sub ChebyshevLadder()
        Dim d As String = "(s^2+0.4941706s+0.9942046)*(s+0.4941706)", n As String = "(s^2+0.75)*s"
        Dim z As String = "(" & d & "+" & n & ")/(" & d & "-(" & n & "))"
        complejos.redondeo = False
        For Each g As Double In {2.0236, 0.9941, 2.0236}
            Dim f As New formulas2(0, z, False)
            Dim v() As String = Split(New C_Division(f, True, New CSender(0, True), f.ret.factor, f.ret.den).ret.sVerb(0), "+(")
            Assert.Equal(g, Double.Parse(Split(v(0), "*")(0), us), 4)
            Dim rd() As String = Split("(" & v(1), "/") ' divisor over remainder for the next pass
            z = rd(1) & "/" & rd(0)
        Next
    End Sub
End Class
