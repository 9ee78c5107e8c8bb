Imports System.Globalization

Namespace WinDipoles
''' <summary>
''' A complex value: C(0) is the real part and C(1) the imaginary part. The Shared operations
''' return new objects and leave their arguments alone, because coefficient objects are shared
''' between expressions; only opChgSgn and writes to C(i) change a value in place.
''' </summary>
Public Class complejos
    Private Shared us As New CultureInfo("en-US", False)
    ''' <summary>
    ''' Text output rounds each part to 10 significant digits while this is on, and parts below
    ''' 1E-10 of the larger one are printed as 0.
    ''' </summary>
    Public Shared redondeo As Boolean = True
    Public C(1) As Double
    ''' <summary>
    ''' When set, the next opMult result carries the product's text in sVerb.
    ''' </summary>
    Public bVerb As Boolean
    Public sVerb As String = ""

    Public Sub New(re As Double, im As Double)
        C(0) = re : C(1) = im
    End Sub
    ''' <summary>
    ''' Copy; Nothing gives 0.
    ''' </summary>
    Public Sub New(z As complejos)
        If z IsNot Nothing Then C(0) = z.C(0) : C(1) = z.C(1)
    End Sub
    ''' <summary>
    ''' Parses "3", "-2.5E-05", "i", "-2i", "(1.5-2i)" and the text aStr writes. Anything else, as
    ''' "x" or "2*x+1", throws.
    ''' </summary>
    Public Sub New(s As String)
        s = Replace(Replace(Replace(s, "(", ""), ")", ""), " ", "")
        If Not s.EndsWith("i") Then C(0) = Double.Parse(s, NumberStyles.Float, us) : Exit Sub
        s = Mid(s, 1, Len(s) - 1)
        ' The imaginary part starts at the last sign that is neither first nor after an exponent.
        Dim k As Integer = Len(s) - 1
        While k > 0 AndAlso Not ((s(k) = "+"c OrElse s(k) = "-"c) AndAlso Char.ToUpper(s(k - 1)) <> "E"c)
            k -= 1
        End While
        If k > 0 Then C(0) = Double.Parse(Left(s, k), NumberStyles.Float, us) : s = Mid(s, k + 1)
        If s = "" OrElse s = "+" OrElse s = "-" Then s &= "1"
        C(1) = Double.Parse(s, NumberStyles.Float, us)
    End Sub

    Public Function esCero() As Boolean
        Return C(0) = 0 AndAlso C(1) = 0
    End Function
    Public Function modulo() As Double
        Return Math.Sqrt(C(0) * C(0) + C(1) * C(1))
    End Function
    ''' <summary>
    ''' Squared modulus, |z|².
    ''' </summary>
    Public Function norm() As Double
        Return C(0) * C(0) + C(1) * C(1)
    End Function
    Public Sub opChgSgn()
        C(0) = -C(0) : C(1) = -C(1)
    End Sub

#Region "text"
    ''' <summary>
    ''' Plain en-US text without exponent: "3", "-0.5", "2i", "(1.5-2i)". bRound False skips the
    ''' rounding, for text that is parsed again as a value.
    ''' </summary>
    Public Function aStr(nID As Integer, Optional bRound As Boolean = True) As String
        Dim re As Double = C(0), im As Double = C(1)
        If bRound AndAlso redondeo Then
            Dim m As Double = Math.Max(Math.Abs(re), Math.Abs(im))
            re = redondear(re, m) : im = redondear(im, m)
        End If
        If im = 0 Then Return numStr(re)
        If re = 0 Then Return numStr(im) & "i"
        Return Replace("(" & numStr(re) & "+" & numStr(im) & "i)", "+-", "-")
    End Function
    Public Function aStrDecimal(nID As Integer, bRound As Boolean) As String
        Return aStr(nID, bRound)
    End Function
    ''' <summary>
    ''' All digits unless bRound is True.
    ''' </summary>
    Public Function aStrTodo(nID As Integer, Optional bRound As Boolean = False) As String
        Return aStr(nID, bRound)
    End Function
    Private Shared Function redondear(x As Double, m As Double) As Double
        If Math.Abs(x) < m * 0.0000000001 Then Return 0
        Return Double.Parse(x.ToString("G10", us), us)
    End Function
    ''' <summary>
    ''' Shortest round-trip text, with any exponent written out: 1.5E-05 gives "0.000015".
    ''' </summary>
    Private Shared Function numStr(x As Double) As String
        If x = 0 Then Return "0"
        Dim s As String = x.ToString("R", us)
        Dim k As Integer = s.IndexOf("E")
        If k < 0 Then Return s
        Dim sg As String = If(x < 0, "-", "")
        Dim m As String = Replace(Mid(s, 1, k), "-", "")
        Dim ip As Integer = If(m.IndexOf(".") < 0, m.Length, m.IndexOf(".")) + Integer.Parse(s.Substring(k + 1), us)
        m = Replace(m, ".", "")
        If ip <= 0 Then Return sg & "0." & New String("0"c, -ip) & m
        If ip >= m.Length Then Return sg & m & New String("0"c, ip - m.Length)
        Return sg & m.Substring(0, ip) & "." & m.Substring(ip)
    End Function
#End Region

#Region "arithmetic"
    Public Shared Function opSuma(a As complejos, b As complejos) As complejos
        Dim r As New complejos(a)
        If b IsNot Nothing Then r.C(0) += b.C(0) : r.C(1) += b.C(1)
        Return r
    End Function
    Public Shared Function opResta(a As complejos, b As complejos) As complejos
        Return New complejos(a.C(0) - b.C(0), a.C(1) - b.C(1))
    End Function
    Public Shared Function opMult(a As complejos, b As complejos) As complejos
        Dim r As New complejos(a.C(0) * b.C(0) - a.C(1) * b.C(1), a.C(0) * b.C(1) + a.C(1) * b.C(0))
        If a.bVerb Then r.sVerb = a.aStr(0) & "*" & b.aStr(0)
        Return r
    End Function
    Public Shared Function opMultEscalar(k As Double, a As complejos) As complejos
        Return New complejos(k * a.C(0), k * a.C(1))
    End Function
    ''' <summary>
    ''' a/b; b = 0 throws E.division_by_zero.
    ''' </summary>
    Public Shared Function opDiv(nID As Integer, a As complejos, b As complejos) As complejos
        Dim d As Double = b.norm
        If d = 0 Then Throw New Exception(messages.msg(nID, E.division_by_zero))
        Return New complejos((a.C(0) * b.C(0) + a.C(1) * b.C(1)) / d, (a.C(1) * b.C(0) - a.C(0) * b.C(1)) / d)
    End Function
    Public Shared Operator /(a As complejos, b As complejos) As complejos
        Return opDiv(0, a, b)
    End Operator
    ''' <summary>
    ''' Principal value of a^b. A whole exponent multiplies exactly, so (-i)^3 = i; a real base
    ''' >= 0 with a real exponent gives a real result.
    ''' </summary>
    Public Shared Function opPower(nID As Integer, a As complejos, b As Double) As complejos
        If b = Math.Floor(b) AndAlso Math.Abs(b) <= 1024 Then
            Dim r As New complejos(1, 0), p As New complejos(a)
            Dim n As Integer = CInt(Math.Abs(b))
            While n > 0
                If n And 1 Then r = opMult(r, p)
                p = opMult(p, p) : n >>= 1
            End While
            If b < 0 Then r = opDiv(nID, New complejos(1, 0), r)
            Return r
        End If
        If a.C(1) = 0 AndAlso a.C(0) >= 0 Then Return New complejos(Math.Pow(a.C(0), b), 0)
        If a.esCero Then Return New complejos(0, 0)
        Return opExp(nID, opMultEscalar(b, opLn(nID, a)))
    End Function
    Public Shared Function opPower(nID As Integer, a As complejos, b As complejos) As complejos
        If b.C(1) = 0 Then Return opPower(nID, a, b.C(0))
        If a.esCero Then Return New complejos(0, 0)
        Return opExp(nID, opMult(b, opLn(nID, a)))
    End Function
#End Region

#Region "functions"
    Public Shared Function opSin(nID As Integer, a As complejos) As complejos
        Return New complejos(Math.Sin(a.C(0)) * Math.Cosh(a.C(1)), Math.Cos(a.C(0)) * Math.Sinh(a.C(1)))
    End Function
    Public Shared Function opCos(nID As Integer, a As complejos) As complejos
        Return New complejos(Math.Cos(a.C(0)) * Math.Cosh(a.C(1)), -Math.Sin(a.C(0)) * Math.Sinh(a.C(1)))
    End Function
    Public Shared Function opSinH(nID As Integer, a As complejos) As complejos
        Return New complejos(Math.Sinh(a.C(0)) * Math.Cos(a.C(1)), Math.Cosh(a.C(0)) * Math.Sin(a.C(1)))
    End Function
    Public Shared Function opCosH(nID As Integer, a As complejos) As complejos
        Return New complejos(Math.Cosh(a.C(0)) * Math.Cos(a.C(1)), Math.Sinh(a.C(0)) * Math.Sin(a.C(1)))
    End Function
    Public Shared Function opExp(nID As Integer, a As complejos) As complejos
        Dim m As Double = Math.Exp(a.C(0))
        Return New complejos(m * Math.Cos(a.C(1)), m * Math.Sin(a.C(1)))
    End Function
    ''' <summary>
    ''' Principal logarithm, ln|a| + i·arg(a); a -0 imaginary part (from a sign change) counts as
    ''' +0, so ln(-8) = ln 8 + πi.
    ''' </summary>
    Public Shared Function opLn(nID As Integer, a As complejos) As complejos
        Return New complejos(Math.Log(a.modulo), Math.Atan2(a.C(1) + 0.0, a.C(0)))
    End Function
#End Region

#Region "polynomials and roots"
    ''' <summary>
    ''' Roots of the polynomial coef(0) + coef(1)·s + ... (any leading coefficient), with
    ''' multiplicity and in no particular order: roots = {real parts, imaginary parts}.
    ''' </summary>
    Public Shared Sub solucionesComplejas(nID As Integer, coef() As Double, ByRef roots()() As Double)
        Dim c(coef.Length - 1) As complejos
        For i As Integer = 0 To coef.Length - 1
            c(i) = New complejos(coef(i), 0)
        Next
        solucionesComplejas(nID, c, roots)
    End Sub
    ''' <summary>
    ''' Same, complex coefficients. Aberth–Ehrlich iteration from points on a circle that holds
    ''' every root.
    ''' </summary>
    Public Shared Sub solucionesComplejas(nID As Integer, coef() As complejos, ByRef roots()() As Double)
        Dim n As Integer = coef.Length - 1
        While n > 0 AndAlso coef(n).esCero
            n -= 1
        End While
        roots = New Double()() {New Double(Math.Max(n, 0) - 1) {}, New Double(Math.Max(n, 0) - 1) {}}
        If n < 1 Then Exit Sub
        Dim a(n) As complejos, z(n - 1) As complejos, R As Double = 0
        For i As Integer = 0 To n
            a(i) = opDiv(nID, coef(i), coef(n))
            If i < n Then R = Math.Max(R, a(i).modulo)
        Next
        For k As Integer = 0 To n - 1
            Dim t As Double = 2 * Math.PI * k / n + 0.4
            z(k) = New complejos((1 + R) * Math.Cos(t), (1 + R) * Math.Sin(t))
        Next
        For it As Integer = 1 To 1000
            Dim dMax As Double = 0
            For k As Integer = 0 To n - 1
                Dim p As complejos = a(n), dp As New complejos(0, 0)
                For i As Integer = n - 1 To 0 Step -1
                    dp = opSuma(opMult(dp, z(k)), p)
                    p = opSuma(opMult(p, z(k)), a(i))
                Next
                If p.esCero Then Continue For
                Dim w As complejos = opDiv(nID, p, dp), sum As New complejos(0, 0)
                For j As Integer = 0 To n - 1
                    If j <> k Then sum = opSuma(sum, opDiv(nID, New complejos(1, 0), opResta(z(k), z(j))))
                Next
                Dim dz As complejos = opDiv(nID, w, opResta(New complejos(1, 0), opMult(w, sum)))
                z(k) = opResta(z(k), dz)
                dMax = Math.Max(dMax, dz.modulo / (1 + z(k).modulo))
            Next
            If dMax < 0.000000000000001 Then Exit For
        Next
        ' The copies of a multiple root spread by about the square root of the coefficients'
        ' error; the mean of such a cluster is accurate, so every copy takes it.
        For k As Integer = 0 To n - 1
            Dim m As New complejos(0, 0), cnt As Integer = 0
            For j As Integer = 0 To n - 1
                If opResta(z(j), z(k)).modulo < 0.0001 * (1 + z(k).modulo) Then m = opSuma(m, z(j)) : cnt += 1
            Next
            roots(0)(k) = m.C(0) / cnt : roots(1)(k) = m.C(1) / cnt
        Next
    End Sub
    ''' <summary>
    ''' The monic polynomial with these roots as factors joined by "*": a root at 0 gives "s", a
    ''' real root r "(s-r)", a conjugate pair a±bi "(s^2+&lt;-2a&gt;s+&lt;a²+b²&gt;)", without the s term
    ''' for a pair on the imaginary axis. No "*" inside a factor and no exponent notation;
    ''' redondeo rounds to 7 decimals, so equal roots give equal text.
    ''' </summary>
    Public Shared Function aStrPolinomio(roots()() As Double, var As String, redondeo As Boolean) As String
        Dim n As Integer = roots(0).Length, used(n - 1) As Boolean, s As String = ""
        For k As Integer = 0 To n - 1
            If used(k) Then Continue For
            used(k) = True
            Dim re As Double = roots(0)(k), im As Double = roots(1)(k), f As String, j As Integer = -1
            Dim esReal As Boolean = Math.Abs(im) <= 0.000001 * Math.Max(1, Math.Abs(re))
            ' The partner is the unused root nearest to the conjugate.
            For i As Integer = 0 To n - 1
                If Not esReal AndAlso Not used(i) AndAlso (j < 0 OrElse Math.Abs(roots(0)(i) - re) + Math.Abs(roots(1)(i) + im) <
                        Math.Abs(roots(0)(j) - re) + Math.Abs(roots(1)(j) + im)) Then j = i
            Next
            If esReal Then
                f = txtCoef(-re, redondeo)
                f = If(f = "0", var, "(" & var & "+" & f & ")")
            ElseIf j >= 0 AndAlso Math.Abs(roots(1)(j) + im) <= 0.001 * Math.Abs(im) Then
                used(j) = True
                re = (re + roots(0)(j)) / 2 : im = (im - roots(1)(j)) / 2
                Dim b As String = If(Math.Abs(re) < 0.00001 * Math.Abs(im), "0", txtCoef(-2 * re, redondeo))
                f = "(" & var & "^2+" & If(b = "0", "", b & var & "+") & txtCoef(re * re + im * im, redondeo) & ")"
            Else
                f = "(" & var & "+" & New complejos(-re, -im).aStr(0, False) & ")"
            End If
            s &= "*" & Replace(f, "+-", "-")
        Next
        Return Mid(s, 2)
    End Function
    Private Shared Function txtCoef(x As Double, redondeo As Boolean) As String
        If redondeo Then x = Math.Round(x, 7)
        Return numStr(x + 0.0)
    End Function

    ''' <summary>
    ''' Root of fn in x along [ini, fin] by bisection: {x, f(x)}, or Nothing when there is no sign
    ''' change, no convergence or the formula fails.
    ''' </summary>
    Public Shared Function busquedaDicotomica(sender As CSender, ini As Double, fin As Double, fn As String) As complejos()
        Try
            Return New raicesdeFormulas2().busquedaDicotomica(sender, ini, fin, fn)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Return Nothing
        End Try
    End Function
#End Region
End Class
End Namespace
