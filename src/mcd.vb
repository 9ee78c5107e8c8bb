' Finds the greatest common divisor of sets of decimal numbers by scaling them to integers,
' factoring each over a table of primes up to 199 and keeping each prime's smallest exponent. fq
' and mcdPrecisOld first call obtMenor or obtMenorPrecisOld. Those routines rewrite the caller's
' array in place and leave the power-of-ten scale in the shared field mult, which is later used to
' divide the result back. Integer Euclid gcd, a small-prime fraction search and a divisor lister
' sit alongside.
Imports System.Math
Imports System.Numerics
Imports System.Globalization

Namespace WinDipoles
Public Class mcd

    Private Shared us As New System.Globalization.CultureInfo("en-US", False)
    ''' <summary>
    ''' Exponent vectors from factores line up with this table by index, so prime factors above 199
    ''' are not counted.
    ''' </summary>
    Private Shared primos() As Double = {2, 3, 5, 7, 11, 13, 17, 19, 23, 29, 31, 37, 41, 43, 47, 53, 59, 61, 67, 71, 73, 79, 83, 89, 97, 101, 103, 107, 109, 113, 127, 131, 137, 139, 149, 151, 157, 163, 167, 173, 179, 181, 191, 193, 197, 199}

    ''' <summary>
    ''' Fills NumsAProbar with the candidates 2 through 601 that divisores tests.
    ''' </summary>
    Shared Sub New()
        Const cant = 600
        ReDim NumsAProbar(cant - 1)

        Dim t As Integer

        For t = 0 To NumsAProbar.Length - 1
            NumsAProbar(t) = t + 2
        Next

    End Sub

    ''' <summary>
    ''' Set by the obtMenor routines and read right afterwards by fq and mcdPrecisOld, so the
    ''' obtMenor call must come before those reads.
    ''' </summary>
    Private Shared min, mult As Double
    Private Shared imin As Integer

    Public Shared Function factores(ByVal val As Double) As Double()
        Dim tot() As Double
        Dim v As Double
        Dim i As Integer
        v = Abs(val)
        ReDim tot(primos.Length - 1)
        For i = 0 To primos.Length - 1
            ' The val <> 0 test keeps zero, which every prime divides, from looping forever; zero
            ' yields all-zero exponents.
            While val <> 0 _
            AndAlso Floor(v / primos(i)) = v / primos(i)
                tot(i) += 1
                val /= primos(i)
                v /= primos(i)
            End While
        Next
        Return tot
    End Function

    Public Shared Function factoresPrecisOld(ByVal val As Double) As Double()
        Dim tot() As Double
        Dim v As Double
        Dim i As Integer

        v = val
        If Sign(v) = -1 Then v *= -1
        ReDim tot(primos.Length - 1)

        For i = 0 To primos.Length - 1
            While val <> 0 _
            AndAlso Floor(v / primos(i)) = v / primos(i)
                tot(i) += 1
                val /= primos(i)
                v /= primos(i)
            End While
        Next
        Return tot
    End Function

    ''' <summary>
    ''' Scales the array in place, factors each integer, combines the factors and divides by mult; a
    ''' result of exactly 1 comes back as 0. For {0.5, 1.5}, mult 10 gives {5, 15}, the common
    ''' factor is 5, and the result is 0.5.
    ''' </summary>
    Public Shared Function fq(ByVal db() As Double) As Double

        If Array.IndexOf(db, 1.0) > -1 Then Return 1
        If Array.IndexOf(db, -1.0) > -1 Then Return 1

        obtMenor(db)

        ' More than 14 decimal places gives up with 1.
        If mult > 100000000000000 Then Return 1
        If min = 0 Then Return 1

        Dim i As Integer
        Dim l()() As Double
        Dim c As Double

        l = Nothing

        For i = 0 To db.Length - 1

            ReDim Preserve l(i)
            l(i) = factores(db(i))

        Next

        c = mcdInterno(l)

        c /= mult

        If c = 1 Then c = 0

        Return c

    End Function

    ''' <summary>
    ''' First tries pr(0): if every other element is a whole multiple of it, pr(0) is returned, so
    ''' {2, 6, 10} gives 2. A ratio of extreme size or with up to three decimals falls through to
    ''' factoring; any other ratio returns 0.
    ''' </summary>
    Public Shared Function mcdPrecisOld(ByVal pr() As Double) As Double
        Dim i As Integer
        Dim mcdBajo As Double
        Dim FAC As Boolean

        mcdBajo = pr(0)
        FAC = True

        For i = 1 To pr.Length - 1
            Dim r As Double
            r = pr(i) / mcdBajo
            If Abs(r) > 10000000000 OrElse Abs(r) < 0.0000000001 Then
                FAC = False
                Exit For
            ElseIf Round(r) = r Then
            ElseIf Round(r * 1000) = r * 1000 Then
                FAC = False
                Exit For
            Else
                Return 0
            End If
        Next
        ' Every ratio to pr(0) was a whole number, so pr(0) is returned as the divisor.
        If FAC Then
            Return mcdBajo
        End If

        For i = 0 To pr.Length - 1
            If pr(i) = 1 OrElse pr(i) = -1 Then
                Return 1
            End If
        Next

        obtMenorPrecisOld(pr)

        If mult > 100000000000000 Then Return 1
        If min = 0 Then Return 1

        Dim l()() As Double
        Dim c As Double

        l = Nothing

        For i = 0 To pr.Length - 1
            ReDim Preserve l(i)
            l(i) = factoresPrecisOld(pr(i))
            If Round(pr(i), 5) <> pr(i) Then Return 1
        Next

        c = mcdInterno(l)

        c /= mult

        If c = 1 Then c = 0

        Return c

    End Function

    ''' <summary>
    ''' Multiplies each prime raised to its smallest exponent across all rows, giving the gcd over
    ''' the table's primes. Rows for 12 {2, 1, ...} and 18 {1, 2, ...} give 2 * 3 = 6.
    ''' </summary>
    Public Shared Function mcdInterno(ByVal a()() As Double) As Double
        Dim tot() As Double, val As Double, i As Integer, j As Integer

        ReDim tot(a.Length - 1)
        val = 1

        For j = 0 To a(0).Length - 1
            Dim m As Double
            m = a(0)(j)
            For i = 1 To a.Length - 1
                m = Math.Min(m, a(i)(j))
                ' Once the minimum reaches 0 no later row can lower it.
                If m = 0 Then Exit For
            Next
            If m <> 0 Then
                val = val * (primos(j) ^ m)
            End If
        Next
        Return val

    End Function

    ''' <summary>
    ''' j ends one below a value's decimal count: 0.25 first differs from Round(0.25, 1), so j = 1
    ''' and mult is 100. Whole numbers run the loop out to j = -1, giving 1. The largest power
    ''' across all values wins.
    ''' </summary>
    Public Shared Sub obtMenor(ByRef db() As Double)
        min = Double.MaxValue
        mult = 1

        Dim i, j As Integer, val As Double

        For i = 0 To db.Length - 1
            val = Abs(db(i))
            For j = 15 To 0 Step -1
                If Round(val, j) <> val Then Exit For
            Next

            If 10 ^ (j + 1) > mult Then mult = 10 ^ (j + 1)

        Next

        If mult <> 1 Then
            For i = 0 To db.Length - 1
                db(i) = Round(db(i) * mult)
            Next
        End If

        If min = Double.MaxValue Then min = 1
    End Sub

    Public Shared Sub obtMenorPrecisOld(ByRef db() As Double)
        min = Double.MaxValue
        mult = 1

        Dim i, j As Integer, val As Double

        For i = 0 To db.Length - 1
            val = db(i)
            If Sign(val) = -1 Then val *= -1
            For j = 15 To 0 Step -1
                If Round(val, j) <> val Then Exit For
            Next

            If 10 ^ (j + 1) > mult Then mult = 10 ^ (j + 1)

        Next

        If mult <> 1 Then
            For i = 0 To db.Length - 1
                db(i) = Round(db(i) * mult)
            Next
        End If

        If min = Double.MaxValue Then min = 1
    End Sub

    ''' <summary>
    ''' Takes the first prime p for which db * p rounded to 14 places equals its rounding to 4
    ''' places. For db = 1/3, p = 2 fails (0.66666666666667 vs 0.6667), but p = 3 gives 1, so num is
    ''' 1 and den is 3.
    ''' </summary>
    Public Shared Sub obtRacional(ByVal db As Double, ByVal num As Double, ByVal den As Double)
        num = db
        den = 1
        For i As Integer = 0 To primos.Length - 1
            Dim r As Double = Round(db * primos(i), 14)
            If r <> 0 AndAlso r = Round(db * primos(i), 4) Then
                num = r
                den = primos(i)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Euclid: gcd(12, 8) calls gcd(8, 4) then gcd(4, 0), returning 4; gcd(8, 12) swaps its
    ''' arguments through 8 Mod 12 = 8.
    ''' </summary>
    Shared Function gcd(big As Integer, small As Integer) As Integer
        If small = 0 OrElse big = small Then
            Return big
        End If
        Return gcd(small, big Mod small)
    End Function

    ''' <summary>
    ''' Each pass replaces the pair with (small, big Mod small) until small is 0, leaving the result
    ''' in big.
    ''' </summary>
    Shared Function gcdNotRecursive(big As Integer, small As Integer) As Integer
        If big = small Then  'both the same
            Return big
        End If
        Do While small <> 0 ' do each step
            Dim temp = big Mod small
            big = small
            small = temp
        Loop
        Return big   'last one with zero
    End Function

    Public Shared NumsAProbar() As Double = {}
    ''' <summary>
    ''' Lists the candidates that divide |val| exactly, except |val| itself, then adds |val| and 1
    ''' if missing, and sorts. Divisors above 601 other than |val| are missed. For example, 12 gives
    ''' {1, 2, 3, 4, 6, 12}.
    ''' </summary>
    Public Shared Function divisores(ByVal val As Double) As Double()
        Dim t As Integer
        Dim vabs As Double
        Dim dv() As Double
        Dim p = 0


        vabs = Abs(val)

        ' Two spare slots hold |val| and the added 1 even when every candidate divides, as for 0.
        dv = New Double(NumsAProbar.Length + 1) {}
        For t = 0 To NumsAProbar.Length - 1
            If Floor(vabs / NumsAProbar(t)) = vabs / NumsAProbar(t) Then
                If NumsAProbar(t) <> vabs Then
                    dv(p) = NumsAProbar(t)
                    p += 1
                End If
            End If
        Next
        dv(p) = vabs
        ReDim Preserve dv(p)
        If Array.IndexOf(dv, 1.0) = -1 Then
            ReDim Preserve dv(p + 1)
            dv(p + 1) = 1
        Else
            ReDim Preserve dv(p)
        End If
        Array.Sort(dv)
        Return dv
    End Function
End Class
End Namespace
