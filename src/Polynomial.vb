Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace WinDipoles
''' <summary>
''' Polynomial in one variable with Complex coefficients: cf(k) multiplies var^k. The leading
''' coefficient is kept non-zero (the zero polynomial is cf = {0}); a constant has var = "" and
''' combines with a polynomial in any variable.
''' </summary>
Public Class Polynomial
    ''' <summary>
    ''' Index k holds the coefficient of var^k. Operators, Round and opDerivative leave the leading
    ''' entry non-zero through trim, so (s^2+1)-(s^2) ends as {1}.
    ''' </summary>
    Public cf() As Complex
    Public var As String = ""
    Public Sub New(d As Double)
        cf = {New Complex(d)}
    End Sub
    Public Sub New(c As Complex)
        cf = {New Complex(c)}
    End Sub
    ''' <summary>
    ''' The copy gets its own array and a new Complex for each coefficient, so changing the copy's
    ''' cf leaves p's array as it was.
    ''' </summary>
    Public Sub New(p As Polynomial)
        var = p.var
        cf = New Complex(p.cf.Length - 1) {}
        For k As Integer = 0 To cf.Length - 1
            cf(k) = New Complex(p.cf(k))
        Next
    End Sub
    ''' <summary>
    ''' Takes the caller's array as its own without copying it, then trims it. Every caller passes
    ''' an array it has just built.
    ''' </summary>
    Private Sub New(cf() As Complex, var As String)
        Me.cf = cf
        Me.var = var
        trim()
    End Sub
    ''' <summary>
    ''' Walks n down from the top while the coefficient is exactly 0, but never below index 0, so
    ''' the zero polynomial stays {0}. For example, {1,2,0,0} becomes {1,2}.
    ''' </summary>
    Private Sub trim()
        Dim n As Integer = cf.Length - 1
        While n > 0 AndAlso cf(n).Real = 0 AndAlso cf(n).Imaginary = 0
            n -= 1
        End While
        ReDim Preserve cf(n)
        ' Once only a constant is left, the variable name is dropped, so s-s gives 0 with var ""
        ' and that result can then mix with a polynomial in any variable.
        If n = 0 Then var = ""
    End Sub
    ''' <summary>The polynomial "var" (degree 1, coefficient 1).</summary>
    Public Shared Function GetPolyomial(var As String) As Polynomial
        Return New Polynomial({New Complex(0.0), New Complex(1.0)}, var)
    End Function
    Public ReadOnly Property getDegree As Integer
        Get
            Return cf.Length - 1
        End Get
    End Property
    ''' <summary>
    ''' A constant on either side takes the other side's variable, and a shared name is kept. ("",
    ''' "s") and ("s", "") both give "s", while ("s", "z") throws.
    ''' </summary>
    Private Shared Function joinVar(a As Polynomial, b As Polynomial) As String
        If a.var = "" OrElse a.var = b.var Then Return b.var
        If b.var = "" Then Return a.var
        Throw New ArgumentException("Polynomials in different variables: " & a.var & ", " & b.var)
    End Function
    ''' <summary>
    ''' sg is +1 for addition and -1 for subtraction. Missing high coefficients of the shorter
    ''' operand count as 0.
    ''' </summary>
    Private Shared Function add(a As Polynomial, b As Polynomial, sg As Double) As Polynomial
        Dim r(Math.Max(a.cf.Length, b.cf.Length) - 1) As Complex
        For k As Integer = 0 To r.Length - 1
            r(k) = New Complex(0.0)
            If k < a.cf.Length Then r(k) = a.cf(k)
            If k < b.cf.Length Then r(k) += b.cf(k) * sg
        Next
        Return New Polynomial(r, joinVar(a, b))
    End Function
    Public Shared Operator +(a As Polynomial, b As Polynomial) As Polynomial
        Return add(a, b, 1)
    End Operator
    Public Shared Operator -(a As Polynomial, b As Polynomial) As Polynomial
        Return add(a, b, -1)
    End Operator
    Public Shared Operator *(a As Polynomial, b As Polynomial) As Polynomial
        ' The product has length a + b - 1, one more than the sum of the degrees. For (s+1)*(s-1)
        ' that is 3 entries, and the loop below gives {-1,0,1}.
        Dim r(a.cf.Length + b.cf.Length - 2) As Complex
        For k As Integer = 0 To r.Length - 1
            r(k) = New Complex(0.0)
        Next
        For j As Integer = 0 To a.cf.Length - 1
            For k As Integer = 0 To b.cf.Length - 1
                r(j + k) += a.cf(j) * b.cf(k)
            Next
        Next
        Return New Polynomial(r, joinVar(a, b))
    End Operator
    ''' <summary>The exponent must be a non-negative integer constant.</summary>
    Public Shared Operator ^(a As Polynomial, b As Polynomial) As Polynomial
        ' The loop starts from the constant 1, so any exponent of 0 gives 1. The result's variable
        ' comes from a through joinVar.
        Dim r As New Polynomial(1.0)
        For k As Integer = 1 To natural(b, "^")
            r *= a
        Next
        Return r
    End Operator
    ''' <summary>
    ''' Accepts only a constant whose imaginary part is 0 and whose real part is a non-negative
    ''' whole number. 3 passes, while 2.5, -1 and s throw.
    ''' </summary>
    Private Shared Function natural(p As Polynomial, op As String) As Integer
        Dim n As Double = p.cf(0).Real
        If p.cf.Length > 1 OrElse p.cf(0).Imaginary <> 0 OrElse n < 0 OrElse n <> Math.Floor(n) Then
            Throw New ArgumentException("'" & op & "' needs a non-negative integer, not " & p.toStringPoly)
        End If
        Return CInt(n)
    End Function
    ''' <summary>
    ''' Clears rounding residue: a part below 1e-10 of its coefficient's modulus (the imaginary part
    ''' left by a product of conjugate roots) becomes 0, the rest is rounded to 10 decimals.
    ''' </summary>
    Public Sub Round()
        For k As Integer = 0 To cf.Length - 1
            ' The cut-off is relative to each coefficient's size. For 2 + 1e-12i, m is about
            ' 2e-10, so the imaginary part becomes 0 and the real part stays 2.
            Dim m As Double = Math.Sqrt(cf(k).Real ^ 2 + cf(k).Imaginary ^ 2) * 0.0000000001
            cf(k) = New Complex(If(Math.Abs(cf(k).Real) < m, 0, Math.Round(cf(k).Real, 10)),
                                If(Math.Abs(cf(k).Imaginary) < m, 0, Math.Round(cf(k).Imaginary, 10)))
        Next
        trim()
    End Sub
    ''' <summary>
    ''' A different variable, or a constant, gives 0. For 3s^2+2s+1 = {1,2,3}, r becomes {2,6},
    ''' which is 6s+2.
    ''' </summary>
    Public Function opDerivative(var As String) As Polynomial
        If var <> Me.var OrElse cf.Length = 1 Then Return New Polynomial(0.0)
        Dim r(cf.Length - 2) As Complex
        For k As Integer = 1 To cf.Length - 1
            r(k - 1) = cf(k) * k
        Next
        Return New Polynomial(r, var)
    End Function
    ''' <summary>
    ''' Text that formulas2 parses back, highest power first: "2*s^3-0.5*s+15", "s^2+1", "0". A
    ''' complex coefficient prints as "(a+bi)".
    ''' </summary>
    Public Function toStringPoly() As String
        Dim us As CultureInfo = CultureInfo.InvariantCulture
        Dim s As String = ""
        For k As Integer = cf.Length - 1 To 0 Step -1
            Dim c As Complex = cf(k)
            ' Zero terms are skipped unless the polynomial is a single constant, which is how the
            ' zero polynomial prints as "0".
            If c.Real = 0 AndAlso c.Imaginary = 0 AndAlso cf.Length > 1 Then Continue For
            Dim t As String = c.Real.ToString(us)
            If c.Imaginary <> 0 Then t = Replace("(" & t & "+" & c.Imaginary.ToString(us) & "i)", "+-", "-")
            If k > 0 Then
                ' A coefficient of exactly 1 or -1 is left off before a power of var.
                ' {15,-0.5,0,2} in s prints as 2*s^3-0.5*s+15.
                If t = "1" Then
                    t = ""
                ElseIf t = "-1" Then
                    t = "-"
                Else
                    t &= "*"
                End If
                t &= var
                If k > 1 Then t &= "^" & k.ToString
            End If
            ' A "+" goes between terms unless the next term already starts with "-".
            If s <> "" AndAlso Left(t, 1) <> "-" Then s &= "+"
            s &= t
        Next
        Return s
    End Function

    ''' <summary>
    ''' Parses numbers (also "1.5E-05"), variable names, brackets, + - * / ^ and the factorial "!" of a
    ''' non-negative integer, e.g. "(2*3-0)!*s^0/(2^(3-0)*1*(3-0)!)" gives 15. It divides only by a
    ''' constant and raises only to non-negative integer constants; anything else throws.
    ''' </summary>
    Public Shared Function parsePolynomial(s As String) As Polynomial
        ' p is one cursor shared by reference down the chain pExpr (+ -), pTerm (* /), pUnary
        ' (sign, ! and ^) and pPrimary (brackets, numbers, names). Each level advances p past what
        ' it reads.
        s = Replace(s, " ", "")
        Dim p As Integer = 0
        Dim r As Polynomial = pExpr(s, p)
        ' Text the grammar cannot continue with throws here. There is no implied product, so "2s"
        ' fails at 's'.
        If p < s.Length Then Throw New ArgumentException("Unexpected '" & s(p) & "' in " & s)
        Return r
    End Function
    Private Shared Function pExpr(s As String, ByRef p As Integer) As Polynomial
        Dim r As Polynomial = pTerm(s, p)
        While p < s.Length AndAlso (s(p) = "+"c OrElse s(p) = "-"c)
            p += 1
            ' The loop folds terms from the left, so "8-3-2" gives (8-3)-2 = 3.
            If s(p - 1) = "+"c Then r += pTerm(s, p) Else r -= pTerm(s, p)
        End While
        Return r
    End Function
    Private Shared Function pTerm(s As String, ByRef p As Integer) As Polynomial
        Dim r As Polynomial = pUnary(s, p)
        While p < s.Length AndAlso (s(p) = "*"c OrElse s(p) = "/"c)
            p += 1
            If s(p - 1) = "*"c Then
                r *= pUnary(s, p)
            Else
                Dim d As Polynomial = pUnary(s, p)
                ' The divisor must be a constant. Each coefficient of r is divided by it, and r
                ' keeps its variable.
                If d.cf.Length > 1 Then Throw New ArgumentException("Division by a polynomial: " & s)
                Dim q(r.cf.Length - 1) As Complex
                For k As Integer = 0 To q.Length - 1
                    q(k) = r.cf(k) / d.cf(0)
                Next
                r = New Polynomial(q, r.var)
            End If
        End While
        Return r
    End Function
    ' A sign binds looser than "^" ("-s^2" is -(s^2)); "!" binds tighter.
    Private Shared Function pUnary(s As String, ByRef p As Integer) As Polynomial
        If p < s.Length AndAlso (s(p) = "-"c OrElse s(p) = "+"c) Then
            p += 1
            ' Negation is built as 0 minus the operand.
            If s(p - 1) = "-"c Then Return New Polynomial(0.0) - pUnary(s, p)
            Return pUnary(s, p)
        End If
        Dim r As Polynomial = pPrimary(s, p)
        While p < s.Length AndAlso s(p) = "!"c
            p += 1
            Dim f As Double = 1
            ' 0! and 1! give 1, and 3! gives 6. The result is a constant, so "3!!" gives 720,
            ' while "s!" throws in natural.
            For k As Integer = 2 To natural(r, "!")
                f *= k
            Next
            r = New Polynomial(f)
        End While
        ' The exponent is read by pUnary again, so "^" groups to the right: 2^3^2 gives 2^9 = 512.
        ' In "2^-1", -1 fails in natural.
        If p < s.Length AndAlso s(p) = "^"c Then
            p += 1
            r = r ^ pUnary(s, p)
        End If
        Return r
    End Function
    Private Shared Function pPrimary(s As String, ByRef p As Integer) As Polynomial
        If p < s.Length AndAlso s(p) = "("c Then
            p += 1
            Dim r As Polynomial = pExpr(s, p)
            If p >= s.Length OrElse s(p) <> ")"c Then Throw New ArgumentException("Missing ')' in " & s)
            p += 1
            Return r
        End If
        ' The match is either a number with an optional point and exponent, or a name. With
        ' IgnoreCase, "1.5e-05" is read as a number, but "2e" matches only "2".
        Dim m As Match = Regex.Match(s.Substring(p), "^((\d+\.?\d*|\.\d+)(E[+-]?\d+)?|[A-Za-z_]\w*)", RegexOptions.IgnoreCase)
        If Not m.Success Then Throw New ArgumentException("Number or variable expected at " & (p + 1).ToString & " in " & s)
        p += m.Length
        ' Each name becomes a degree-1 polynomial. Two different names in one sum or product throw
        ' in joinVar, e.g. "s*z".
        If Char.IsLetter(m.Value(0)) OrElse m.Value(0) = "_"c Then Return GetPolyomial(m.Value)
        ' The invariant culture makes "." the decimal point whatever the system culture is.
        Return New Polynomial(Double.Parse(m.Value, CultureInfo.InvariantCulture))
    End Function
End Class
End Namespace
