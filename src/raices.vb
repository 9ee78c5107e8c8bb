' Polynomial arithmetic on coefficient arrays where index i holds the coefficient of x^i, so the
' last element is the leading term. Values come from Horner's rule, division by (x - r) comes from
' synthetic (Ruffini) division, and roots of degree one and two come from closed formulas.
' raices2grado writes roots into caller-owned rows at a caller-owned counter and widens
' caller-owned bounds, so repeated calls accumulate their results. Other helpers make arrays
' monic, differentiate, multiply, sample a plotting range, enumerate position combinations and
' format text. Two IComparer classes order late-bound numbers by value or by magnitude.
Imports System.Globalization

Namespace WinDipoles
Public Class raices
    Private resultD As Double()

    Public redondeo As Boolean
    Public fn As String
    ''' <summary>
    ''' Used by the real-coefficient aStrPolinomio so numbers print with en-US separators on any
    ''' machine locale; the False argument disables user overrides.
    ''' </summary>
    Private Shared us As CultureInfo = New CultureInfo("en-US", False)
    ''' <summary>
    ''' polinomioEnComplejo declares a local array with this name, so it leaves this field
    ''' untouched.
    ''' </summary>
    Public Shared multr(2)() As Double 'para uso global, porque requiere mucha memoria
    Public Sub New(redondeo As Boolean)
        Me.redondeo = redondeo
    End Sub
    ''' <summary>
    ''' Divides the lower coefficients by the leading one in place, e.g. {2,4,2} becomes {1,2,1}; an
    ''' array whose leading coefficient is already 1 is returned at once.
    ''' </summary>
    Public Shared Sub opMonico(ByRef a() As Double) 'si leading coeff != 1
        Dim nx = a(a.Length - 1)
        If nx = 1.0 Then Exit Sub
        Dim j As Integer
        For j = 0 To a.Length - 2
            a(j) /= nx
        Next
        a(a.Length - 1) = 1
    End Sub

    ''' <summary>
    ''' rootsv = (roots[2][#raices]) del polinomio a
    ''' </summary>
    ''' <param name="a">coeficientes del polinomio</param>
    ''' <remarks></remarks>
    Sub solucionesComplejas(ByVal a() As ComplexOld, ByRef rootsv As Double()())
        ' Row 0 holds real parts and row 1 imaginary parts; both are trimmed to exactly nroot
        ' entries at outRoots, leaving them empty when no root was found.
        rootsv = {(New Double(9999) {}), (New Double(9999) {})}
        Dim noComputation As Boolean = False
        Dim nroot As Integer = 0

        If a.Length <= 1 Then GoTo outRoots 'grado <1: no hay soluciones

        ' A zero constant term means x = 0 is a root: the constant is dropped by reversing,
        ' trimming and reversing back, and 0+0i is recorded. {0,2,1} stores one zero root and
        ' leaves {2,1} for the linear case.
        Do While a(0).esCero 'nos aseguramos de que el primer coef != 0
            Array.Reverse(a)
            ReDim Preserve a(a.Length - 2)
            Array.Reverse(a)
            ReDim Preserve rootsv(0)(nroot) : ReDim Preserve rootsv(1)(nroot)
            rootsv(0)(nroot) = 0
            rootsv(1)(nroot) = 0
            nroot += 1
            If a.GetLength(0) < 2 Then GoTo outRoots
        Loop
        Dim dif As Double = 0.000000001
        If redondeo = False Then dif = 0.00000000001
        If a.Length > 3 Then
        ElseIf a.Length = 3 Then
            Dim noCubica As Boolean = False
            If Not noCubica Then
                Dim x1, x2 As ComplexOld
                ' Neither the discriminant b^2 - 4c nor the halving uses the leading coefficient,
                ' so a monic quadratic is expected; {6,-5,1} gives discriminant 1 and roots 3 and
                ' 2.
                Dim cuadB As ComplexOld = a(1) * a(1)
                Dim cuatroAC As ComplexOld = a(0) * 4
                Dim discriminante As ComplexOld = cuadB - cuatroAC
                Dim raizDisc As ComplexOld = discriminante ^ 0.5
                Dim menosB As New ComplexOld(a(1))
                menosB.opChgSgn()
                x1 = menosB + raizDisc
                x1 /= 2
                x2 = menosB - raizDisc
                x2 /= 2
                ' A clearly complex pair is rebuilt as an exact conjugate pair from the averaged
                ' real parts and imaginary magnitudes. x2 is stored first and takes +Im, so
                ' {5,2,1} yields -1+2i then -1-2i.
                If x1.Im > 0.001 Then
                    Dim Re As Double = (x2.Re + x1.Re) / 2
                    Dim Im As Double = (Math.Abs(x2.Im) + Math.Abs(x1.Im)) / 2
                    x2 = New ComplexOld(Re, Im)
                    x1 = New ComplexOld(Re, -Im)
                End If

                nroot += 1
                ReDim Preserve rootsv(0)(nroot - 1) : ReDim Preserve rootsv(1)(nroot - 1)
                rootsv(0)(nroot - 1) = x2.Re
                rootsv(1)(nroot - 1) = x2.Im
                nroot += 1
                ReDim Preserve rootsv(0)(nroot - 1) : ReDim Preserve rootsv(1)(nroot - 1)
                rootsv(0)(nroot - 1) = x1.Re
                rootsv(1)(nroot - 1) = x1.Im
            End If
        ElseIf a.Length = 2 Then
            Dim x3, x2 As ComplexOld
            x3 = New ComplexOld(a(0))
            x2 = New ComplexOld(a(1))
            ' a(0) + a(1)x = 0 gives x = -a(0)/a(1); {6,3} yields -2.
            Dim r2 = x3 / x2
            nroot += 1
            ReDim Preserve rootsv(0)(nroot - 1) : ReDim Preserve rootsv(1)(nroot - 1)
            rootsv(0)(nroot - 1) = -r2.Re
            rootsv(1)(nroot - 1) = -r2.Im
        ElseIf a.Length = 1 Then
            Dim x2 As ComplexOld
            x2 = New ComplexOld(0, 0)
            nroot += 1
            ReDim Preserve rootsv(0)(nroot - 1) : ReDim Preserve rootsv(1)(nroot - 1)
            rootsv(0)(nroot - 1) = -x2.Re
            rootsv(1)(nroot - 1) = -x2.Im
        End If
outRoots:
        ReDim Preserve rootsv(0)(nroot - 1) : ReDim Preserve rootsv(1)(nroot - 1)
    End Sub

    ''' <summary>
    ''' Solves b(2)x^2 + b(1)x + b(0) = 0 and returns an HTML line naming the roots. The roots go to
    ''' positions nroot and nroot+1, so the rows need room there, and nroot advances by 2. b(2) must
    ''' be nonzero because div is twice it.
    ''' </summary>
    Public Shared Function raices2grado(ByVal redondeix As Boolean, ByRef b() As Double, ByRef nroot As Integer,
                                         ByRef fmax As Double, ByRef fmin As Double, ByRef max As Double,
                                         ByRef min As Double, ByRef roots()() As Double) As String
        Dim det As Double = b(1) * b(1) - 4 * b(2) * b(0) '<0 no real roots
        Dim div As Double = b(2) * 2
        Dim Re As Double = -b(1) / div ' real
        Dim tmp As Double = det '    if (neg) then ? complex : real 
        Dim Im As Double
        Dim wrk As String

        Dim red0 As String = "<font color='red'>"
        Dim black As String = "</font><font color='black'>"
        Dim plusMinus As String = " &plusmn; "

        ' Real case: {6,-5,1} gives det = 1, div = 2, Re = 2.5 and tmp2 = 0.5, so the roots are 3
        ' and 2 and the text shows (2.5 ± 0.5).
        If tmp >= 0 Then
            Dim tmp2 As Double = Math.Sqrt(det) / div
            Dim r1 As Double = Re + tmp2
            Dim r2 As Double = Re - tmp2

            ' Rounding to two decimals affects the reported and stored roots and the rewrite of b;
            ' the extremes below recompute the half-width from det instead of using the rounded
            ' tmp2.
            If redondeix Then
                r1 = Math.Round(r1, 2)
                r2 = Math.Round(r2, 2)
                Re = Math.Round(Re, 2)
                tmp2 = Math.Round(tmp2, 2)
            End If
            wrk = "root/ra&iacute;z/arrel " + nroot.ToString + "= " & red0 & r1.ToString & black

            roots(0)(nroot) = r1
            nroot += 1
            wrk &= " root/ra&iacute;z/arrel " + nroot.ToString + "= " & red0 & r2.ToString & black

            wrk &= "    (" & "" & Re.ToString() & plusMinus & Math.Abs(tmp2).ToString() & ")" & "</font><br>"
            roots(0)(nroot) = r2
            nroot += 1

            'calcular max y min
            Dim tmp4 As Double = Re + Math.Sqrt(tmp) / div
            Dim tmp3 As Double = Re - Math.Sqrt(tmp) / div
            If Math.Max(tmp4, tmp3) > max Then max = Math.Max(tmp4, tmp3)
            If Math.Min(tmp4, tmp3) < min Then min = Math.Min(tmp4, tmp3)
            Dim f1 As Double = b(2) * tmp4 * tmp4 + b(1) * tmp4 + b(0)
            Dim f2 As Double = b(2) * tmp3 * tmp3 + b(1) * tmp3 + b(0)
            If Math.Max(f1, f2) > fmax Then fmax = Math.Max(f1, f2)
            If Math.Min(f1, f2) < fmin Then fmin = Math.Min(f1, f2)

            'rebajar grado:
            b(1) = -b(2) * (r1 + r2) : b(0) = b(2) * r1 * r2

            ' b(1) and b(0) were just rebuilt by Vieta from the possibly rounded roots, so the
            ' caller's array matches what was reported.
            Return wrk
        Else
            ' Complex case: the pair Re ± i|tmp2| is stored with +|tmp2| first. {5,2,1} gives det
            ' = -16, Re = -1 and tmp2 = 2, so the roots are -1+2i and -1-2i.
            Dim tmp2 As Double = Math.Sqrt(-det) / div
            If redondeix Then
                tmp2 = Math.Round(tmp2, 2)
            End If
            wrk = "roots/ra&iacute;ces/arrels " + nroot.ToString + " & " + (nroot + 1).ToString + " = " & red0 _
                & Re.ToString & plusMinus & "i * " & Math.Abs(tmp2).ToString() & "</font><br>"
            roots(0)(nroot) = Re
            roots(1)(nroot) = Math.Abs(tmp2)
            nroot += 1
            roots(0)(nroot) = Re
            roots(1)(nroot) = -Math.Abs(tmp2)
            nroot += 1

            'rebajar grado:
            b(1) = -b(2) * 2 * Re
            ' The sum 2Re and the product Re^2 + tmp2^2 restore b(1) = 2 and b(0) = 5 for {5,2,1};
            ' the sign of tmp2 cancels when squared.
            b(0) = b(2) * (Re * Re + tmp2 * tmp2)  'vieta, teorema'

            Return wrk
        End If
    End Function

    ''' <summary>
    ''' Advances pos to the next ascending list of distinct 1-based positions of "0" characters in
    ''' sr, returning False when none remain and otherwise replacing pos with a new array. Starting
    ''' from {0,0}, sr = "0010" yields {1,2}, {1,4}, {2,4}, then False.
    ''' </summary>
    Public Shared Function combinacionesRaices(ByVal sr As String, ByRef pos() As Integer) As Boolean
        Dim combina_len = pos.Length()
        Dim candaxes(combina_len - 1) As Integer
        Dim ckc As Integer
        pos(pos.Length() - 1) += 1
        For ckc = 0 To candaxes.Length - 1
reckeck:
            candaxes(ckc) = pos(ckc)
            If candaxes(ckc) = 0 Then candaxes(ckc) = 1
            If ckc <> 0 AndAlso candaxes(ckc) <= candaxes(ckc - 1) Then
                candaxes(ckc) = candaxes(ckc - 1) + 1
            End If
            If candaxes(ckc) > Len(sr) Then
                If ckc = 0 Then
                    Return False 'fin de las combinaciones
                Else
                    ' A slot that runs past the end of sr is reset and the previous slot is
                    ' advanced, then checking restarts from that slot.
                    pos(ckc) = 0 : ckc -= 1 : pos(ckc) += 1 : GoTo reckeck
                End If
            End If
            While sr(candaxes(ckc) - 1) <> "0"
                candaxes(ckc) += 1
                If candaxes(ckc) > Len(sr) Then
                    If ckc = 0 Then Return False
                    pos(ckc) = 0 : ckc -= 1 : pos(ckc) = candaxes(ckc) + 1 : GoTo reckeck
                End If
            End While

        Next

        pos = candaxes
        Return True
    End Function

    ''' <summary>
    ''' Evaluates polin at r1 by synthetic division. The quotient is built downward from the leading
    ''' coefficient, and the last step overwrites coef(0) with the remainder, which equals
    ''' polin(r1). {-6,11,-6,1} at 1 gives quotient {6,-5,1} and result 0, so 1 is a root.
    ''' </summary>
    Public Shared Function Ruffini(ByVal polin() As Double, ByVal r1 As Double) As Double
        Dim degree, ipol As Integer

        'se indexarán los arrays desde 0 a maxdegree incluyendo
        degree = polin.Length - 2
        '  coef(0) es el termino independiente 
        '  coef(degree) es el coeficiente del mayor orden x^degree '
        'coef es el vector de coeficiente del polinimio p.coef(0)+p.coef(1)*x+.....+p.coef(n)*x^grado

        'calcular coeficientes del polinomio cociente:
        Dim coef(degree) As Double
        Dim r As Double ' remainder 
        coef(degree) = polin(degree + 1)
        For ipol = degree To 1 Step -1
            r = r1 * coef(ipol)
            If ipol <> 0 Then coef(ipol - 1) = polin(ipol) + r
        Next
        coef(0) = polin(0) + r1 * coef(0)

        Ruffini = coef(0)

    End Function

    ''' <summary>
    ''' Returns the quotient of a divided by (x - r1), one degree lower and without the remainder;
    ''' {-6,11,-6,1} with 1 gives {6,-5,1}.
    ''' </summary>
    Public Shared Function Ruffini2(ByVal a() As Double, ByVal r1 As Double) As Double()
        Dim degree, ipol As Integer

        'se indexarán los arrays desde 0 a maxdegree incluyendo
        degree = a.Length - 2
        '  coef(0) es el termino independiente 
        '  coef(degree) es el coeficiente del mayor orden x^degree '
        'coef es el vector de coeficiente del polinimio p.coef(0)+p.coef(1)*x+.....+p.coef(n)*x^grado

        'calcular coeficientes del polinomio cociente:
        Dim coef(degree) As Double
        coef(degree) = a(degree + 1)
        Dim r As Double ' remainder 
        For ipol = degree To 0 Step -1
            r = r1 * coef(ipol)
            If ipol <> 0 Then
                coef(ipol - 1) = a(ipol) + r
            End If
        Next
        r += a(0)
        Ruffini2 = coef
    End Function


    ''' <summary>
    ''' divide el polinomio a entre (x - raiz) y ajusta los coeficientes del cociente
    ''' </summary>
    Public Shared Function RuffiniEsRaiz(ByVal a() As Double, ByVal raiz As Double) As Double()
        Dim degree, i_coef As Integer

        '*** SE INDEXARÁN LOS ARRAYS DESDE 0 A MAXDEGREE, INCLUENDO '
        'DICHAS POSICIONES '
        ' p.coef(0) = TÉRMINO INDEPENDIENTE '
        'TÉRMINO DE MAYOR ORDEN: p.coef(degree) * x ^degree
        'EL VECTOR DE COEFICIENTES DEL POLINOMIO ES p.coef(0)+p.coef(1)*x+.....+p.coef(n)*x^degree'
        'PRIMERA ITERACIÓN del bucle para el polinomio cociente:
        degree = a.Length - 2
        'ALMACENAMIENTO DE LOS COEFICIENTES TEMPORALES DEL BUCLE'
        Dim coef(degree) As Double
        'asignamos al coeficiente de mayor grado su valor original: '
        coef(degree) = a(degree + 1)
        Dim remainder As Double
        For i_coef = degree To 0 Step -1
            'SE RELLENA EN CADA ITERACIÓN UNA POSICIÓN DEL ARRAY '
            'DE COEFICIENTES: '
            'ES DECIR: EVALUAMOS EL RESTO Y LOS COEFICIENTES DEL CO-
            'CIENTE PARA CADA TÉRMINO CORRESPONDIENTE DE P(x): p.coef(i) * x^i/(x- r1)
            'remainder es la variable TEMPORAL que va acumulando el resto en su última iteración
            remainder = raiz * coef(i_coef)
            If i_coef <> 0 Then
                coef(i_coef - 1) = a(i_coef) + remainder
            End If
        Next
        remainder += a(0)

        degree = a.Length - 2
        remainder = -a(0)
        Dim resultados(degree) As Double
        Dim nResultados As Integer = 0
        i_coef = 0
        ' Up to two low quotient coefficients are averaged with values rebuilt from the low end:
        ' q0 with -a(0)/raiz, and q1 with (q0 - a(1))/raiz, so raiz must be nonzero. For an exact
        ' root both agree, and {-6,11,-6,1} with 1 keeps {6,-5,1}.
        Do
            If Not (i_coef < coef.Length) Then Exit Do
            coef(i_coef) = coef(i_coef) / 2 + 0.5 * remainder / raiz
            remainder = coef(i_coef) - a(i_coef + 1)
            i_coef += 1
        Loop While i_coef <= 1
        ' The leading quotient slot is forced to 1, which matches a monic a.
        coef(coef.Length - 1) = 1
        RuffiniEsRaiz = coef
    End Function

    ''' <summary>
    ''' devuelve {xmin, xmax, ymin, ymax} del polinomio entre sus raíces reales
    ''' </summary>
    Public Shared Function minmax(ByVal polinom() As Double, ByVal roots()() As Double) As Double()

        Dim ir As Integer
        Dim limites(3) As Double
        Dim rmin As Double = Double.MaxValue
        Dim rmax As Double = Double.MinValue
        Dim ymax As Double = Double.MinValue
        Dim ymin As Double = Double.MaxValue
        Dim ycoor, di, di2 As Double

        ' Only roots whose imaginary part is exactly 0 set the x range.
        For ir = 0 To roots(0).Length - 1
            If roots(1)(ir) = 0 Then
                ycoor = roots(0)(ir)
                If ycoor < rmin Then rmin = ycoor
                If ycoor > rmax Then rmax = ycoor
            End If
        Next ir

        di = rmin
        di2 = rmax
        ' A single real value r widens to [min(-4, r-1), max(4, r+1)], so 10 gives [-4, 11]. When
        ' there are no real roots, rmin stays above rmax and the range falls back to [-4, 4].
        If rmin = rmax Then
            rmin = Math.Min(-4, di - 1)
            rmax = Math.Max(4, di2 + 1)
        End If

        ' calcular maximo y minimo'
        If rmin > rmax Then
            rmax = 4
            rmin = -4
        End If

        ' About 101 evenly spaced samples set ymin and ymax, so extremes between samples go
        ' unseen; roots at 1 and 3 give dx = 0.02.
        Dim dx As Double = (rmax - rmin) / 100
        For x As Double = rmin To rmax Step dx
            Dim y As Double = polinomioEnPto(polinom, x)
            If y > ymax Then ymax = y
            If y < ymin Then ymin = y
        Next x

        limites(0) = rmin : limites(1) = rmax
        limites(2) = ymin : limites(3) = ymax
        Return limites

    End Function

    ''' <summary>
    ''' Horner's rule: {-6,11,-6,1} at x = 2 runs 1, -4, 3, 0. Infinite results are clamped to
    ''' ±Double.MaxValue so later comparisons stay finite.
    ''' </summary>
    Public Shared Function polinomioEnPto(ByVal a() As Double, ByVal x As Double) As Double
        Dim temp As Double = a(a.Length - 1)
        For i As Integer = a.Length - 2 To 0 Step -1
            temp = temp * x + a(i)
        Next i
        If Double.IsInfinity(temp) Then temp = Double.MaxValue * Math.Sign(temp)
        Return temp
    End Function


    Public Shared Function polinomioEnComplejo(ByVal a() As Double, ByVal x As ComplexOld) As ComplexOld
        'calcula polinomios en valores complejos:
        Dim temp As New ComplexOld(a(a.Length - 1), 0)
        Dim i As Integer

        Dim multr(a.Length - 1) As ComplexOld
        For i = 0 To multr.Length - 1
            multr(i) = New ComplexOld(a(i), 0)
        Next

        For i = a.Length - 2 To 0 Step -1
            temp *= x
            temp += multr(i)
        Next i

        Return temp

    End Function

    ''' <summary>
    ''' Makes coef monic in place and returns the old leading term in an. normed stays True only if
    ''' that term was already 1+0i, so {2,4,2} becomes {1,2,1} with normed False. The flags are only
    ''' ever cleared here, never set.
    ''' </summary>
    Public Shared Sub normalizarCoef(ByRef doRounding As Boolean, ByRef doUseGraph As Boolean,
    ByRef coef() As ComplexOld, ByRef redondeo As Boolean, ByRef an As ComplexOld, ByRef normed As Boolean)
        Dim j As Integer
        Dim degree As Integer = coef.Length - 1
        an = coef(degree)
        normed = True
        Dim nuncaRedondear As Boolean = redondeo
        If (an.Re <> 0) Then
            If (Math.Abs(an.Re) < 0.001) Then
                nuncaRedondear = False
            End If
        End If
        If (coef(degree).Re <> 1 OrElse coef(degree).Im <> 0) Then
            normed = False

            For j = 0 To degree - 1
                coef(j) = coef(j) / an
                If (coef(j).Im <> 0) Then
                    ' A normalised coefficient such as 5+1i, whose Im * 10^6 exceeds its real
                    ' part, turns doUseGraph off.
                    If (coef(j).Im * 1000000 > coef(j).Re) Then
                        doUseGraph = False
                    End If
                End If

                If (coef(j).Re <> 0) Then
                    ' A nonzero real part under 0.001 in magnitude clears both rounding flags;
                    ' 0.001 over a leading 2 gives 0.0005.
                    If (Math.Abs(coef(j).Re) < 0.001) Then
                        redondeo = False
                        doRounding = False
                    End If
                End If
            Next j
            coef(degree) = New ComplexOld(1, 0)
        Else
            For j = 0 To degree - 1
                If (coef(j).Im <> 0) Then
                    If (coef(j).Im * 1000000 > coef(j).Re) Then
                        doUseGraph = False
                    End If
                End If
            Next j
        End If

    End Sub


    ''' <summary>
    ''' Evaluates a complex polynomial by Horner's rule, then divides by x base times to give
    ''' P(x)/x^base; infinite parts are clamped to ±1e250.
    ''' </summary>
    Public Shared Function polinomioComplejoEnComplejo(ByVal a() As ComplexOld, ByVal x As ComplexOld, ByVal base As Integer) As ComplexOld
        Dim temp As New ComplexOld(a(a.Length - 1))
        Dim td, i As Integer
        Try
            For i = a.GetLength(0) - 2 To 0 Step -1
                temp *= x
                temp += a(i)
            Next i
            If base <> 0 Then
                Try
                    For td = 1 To base
                        temp /= x
                    Next
                Catch ex As Exception
                    Throw New Exception(messages.msg(0, 28))
                End Try
            End If
            If Double.IsInfinity(temp.Re) Then temp.Re = Math.Sign(temp.Re) * 1.0E+250
            If Double.IsInfinity(temp.Im) Then temp.Im = Math.Sign(temp.Im) * 1.0E+250

            Return temp
        Catch ex As Exception
            Dim s = ex.ToString
            Throw New Exception(s)
        End Try
    End Function

    ''' <summary>
    ''' Signed, weighted sum of differences times 100: a zero a(i) is weighted by Length - i, any
    ''' other by (Length - 1)/a(i). a = {2,4} and b = {1,4} give 50.
    ''' </summary>
    Public Shared Function dif(ByVal a() As Double, ByVal b() As Double) As Double
        Dim i As Integer
        Dim tmp As Double
        If a.Length <> b.Length Then Stop
        For i = a.Length - 1 To 0 Step -1
            If a(i) = 0 Then
                tmp += (a(i) - b(i)) * 100 * (a.Length - i)
            Else
                tmp += (a(i) - b(i)) * 100 * (a.Length - 1) / a(i)
            End If
        Next
        dif = tmp
    End Function

    ''' <summary>
    ''' Convolution: each a(i)*b(j) accumulates in slot i+j, so {1,1} times {-1,1} gives {-1,0,1}.
    ''' </summary>
    Public Shared Function opMult(ByVal a() As Double, ByVal b() As Double) As Double()
        Dim i, j As Integer
        Dim a_1 As Integer = a.Length - 1, b_1 As Integer = b.Length - 1
        Dim resultM(a_1 + b_1) As Double
        For i = 0 To a_1
            For j = 0 To b_1
                resultM(i + j) += a(i) * b(j)
            Next
        Next

        Return resultM
    End Function

    ''' <summary>
    ''' A coefficient of exactly 1 is printed only as the constant term, and a leading + is
    ''' stripped, so {-6,11,-6,1} becomes x^3-6x^2+11x-6.
    ''' </summary>
    Public Shared Function aStrPolinomio(ByVal db() As Double) As String
        Dim txt As String = ""
        Dim degree As Integer
        For degree = db.Length - 1 To 0 Step -1
            If db(degree) >= 0 AndAlso (db(degree) <> 1 OrElse degree = 0) Then
                txt &= "+" & db(degree).ToString(us)
            ElseIf db(degree) < 0 Then
                txt &= db(degree).ToString(us)

            End If
            If degree <> 0 Then txt &= "x"
            If degree > 1 Then txt &= "^" & (degree).ToString()
        Next
        If txt(0) = "+" Then
            txt = Mid(txt, 2)
        End If
        Return txt

    End Function

    ''' <summary>
    ''' Zero terms are skipped; "+-" folds to "-", a leading + is removed, and a leading "1x" loses
    ''' its 1 when more text follows.
    ''' </summary>
    Public Shared Function aStrPolinomio(ByVal db() As ComplexOld) As String
        Dim txt As String = ""
        Dim degree As Integer
        For degree = db.Length - 1 To 0 Step -1
            If db(degree).Re <> 0 OrElse db(degree).Im <> 0 Then
                txt &= "+" & db(degree).ToString()
                If degree <> 0 Then txt &= "x"
                If degree > 1 Then txt &= "^" & (degree).ToString()
            End If
        Next
        txt = Replace(txt, "+-", "-")
        If txt(0) = "+" Then txt = Mid(txt, 2)
        If Len(txt) > 2 AndAlso Mid(txt, 1, 2) = "1x" Then
            txt = Mid(txt, 2)
        End If
        Return txt

    End Function

    ''' <summary>
    ''' Row k holds the (k+1)-th derivative, each row one slot shorter than the last, ending with a
    ''' constant: {1,2,3} gives {2,6} then {6}.
    ''' </summary>
    Public Shared Function opDerivadasSucesivas(ByVal db() As ComplexOld) As ComplexOld()()
        Dim degree As Integer
        Dim i As Integer
        Dim der(db.Length - 2)() As ComplexOld
        der(0) = New ComplexOld(db.Length - 2) {}
        For degree = db.Length - 1 To 1 Step -1
            der(0)(degree - 1) = db(degree) * degree 'derivada
        Next
        For i = 1 To der.GetLength(0) - 1
            der(i) = New ComplexOld(der(i - 1).Length - 2) {}
            For degree = der(i - 1).Length - 1 To 1 Step -1
                der(i)(degree - 1) = der(i - 1)(degree) * degree
            Next
        Next
        opDerivadasSucesivas = der
    End Function

    ''' <summary>
    ''' derivada del polinomio
    ''' </summary>
    ''' <param name="db">coeficientes del polinomio</param>
    ''' <returns>derivada de db</returns>
    ''' <remarks></remarks>
    Public Shared Function opDerivada(ByVal db() As ComplexOld) As ComplexOld()
        Dim i As Integer
        Dim der As ComplexOld() = New ComplexOld(db.Length - 2) {}
        For i = db.Length - 1 To 1 Step -1
            der(i - 1) = db(i) * i
        Next
        Return der
    End Function

End Class

Public Class myComparer
    Implements IComparer

    ''' <summary>
    ''' Compares by late-bound subtraction; if the subtraction throws, the exception is swallowed
    ''' and the pair counts as equal.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim r As Integer
        Try
            r = Math.Sign(x - y)
        Catch ex As Exception
            Dim s = ex.ToString

        End Try
        Compare = r
    End Function

End Class

Public Class myComparerAbsolute
    Implements IComparer

    ''' <summary>
    ''' Orders by magnitude, so -5 sorts after 3.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim r As Integer
        Try
            r = Math.Sign(Math.Abs(x) - Math.Abs(y))
        Catch ex As Exception
            Dim s = ex.ToString

        End Try
        Compare = r
    End Function

End Class

End Namespace
