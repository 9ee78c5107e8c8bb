' Stores a number as a Decimal mantissa times a Long power of ten divided by a Double divisor, so
' values far outside Double's range can still be added, multiplied, divided and printed. Numbers
' enter through the string constructor: the Double and Decimal constructors format with en-US and
' reuse it. The string constructor and most arithmetic end in actualiza, which folds an unsuitable
' divisor into the mantissa and normalizes the mantissa by shifting the exponent. Addition aligns
' exponents in Decimal when both divisors are 1 and otherwise goes through Double; division keeps
' a small integer divisor in den instead of dividing. Comparison and most display go through
' aDouble, and the shared redondeo flag decides whether the parameterless formatters round to
' three decimals.
Imports System.Globalization

Namespace WinDipoles
    Public Class PrecisOld
        ' a number is expressed as dec*1e[exp]/den
        ' dec is a decimal
        ' exp is an exponent (integer)
        ' den is a double

        Public Shared redondeo As Boolean
        ''' <summary>
        ''' Mantissa; after actualiza it is either zero or has an absolute value in [1, 10).
        ''' </summary>
        Private dec As Decimal
        ''' <summary>
        ''' Power of ten applied to dec; actualiza resets it to 0 whenever dec is zero.
        ''' </summary>
        Private exp As Long
        ''' <summary>
        ''' Divisor; actualiza keeps it only when it is a nonzero integer under 1000 in magnitude,
        ''' otherwise it is divided into dec and set back to 1.
        ''' </summary>
        Public den As Double = 1.0
        ''' <summary>
        ''' Carried into numbers built during arithmetic; a zero receiver in opSuma and opSuma's
        ''' Double path both adopt opB's sender.
        ''' </summary>
        Public sender As CSender

        ''' <summary>
        ''' The first six entries are the constants named by strSingulares at the same index; the
        ''' integers 3 to 19 after them are tried as denominators by aStrFraccion.
        ''' </summary>
        Public Shared primos() As Double = {Math.PI, Math.Exp(1), Math.Sqrt(2), Math.Sqrt(3), Math.Sqrt(7), Math.Sqrt(11),
            3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16, 17, 18, 19}
        Public Shared strSingulares() As String = {"PI", "exp(1)", "sqr(2)", "sqr(3)", "sqr(7)", "sqr(11)"}

        ''' <summary>
        ''' en-US gives a '.' decimal separator, which the string constructor's parsing and every
        ''' formatter below depend on.
        ''' </summary>
        Shared us As New CultureInfo("en-US", False)

        Shared edb As String = "{0:0.000000000000000E000}"
        Shared edec As String = "{0:0.000000000000000000000000000E000}"


        Sub New()

        End Sub
        ''' <summary>
        ''' Copies all four fields, so later arithmetic on the copy leaves opB's mantissa, exponent
        ''' and divisor as they were.
        ''' </summary>
        Sub New(ByVal opB As PrecisOld) ' constructor de copia
            CopyFrom(opB)
        End Sub
        Sub CopyFrom(ByVal opB As PrecisOld)
            sender = opB.sender
            dec = opB.dec
            exp = opB.exp
            den = opB.den
        End Sub
        ''' <summary>
        ''' Builds its own sender from nID with False as the second argument, then parses db through
        ''' the sender overload.
        ''' </summary>
        Sub New(ByVal nID As Integer, ByVal db As Double)
            sender = New CSender(nID, False)
            Dim opB As New PrecisOld(sender, db)
            CopyFrom(opB)
        End Sub
        ''' <summary>
        ''' Goes through the Double's en-US text, so 1E+20 reaches the parser as mantissa 1 and
        ''' exponent +20; text the parser rejects is rethrown as a plain Exception that carries only
        ''' the message.
        ''' </summary>
        Sub New(ByVal sender As CSender, ByVal db As Double)
            Try
                Dim num As New PrecisOld(sender, db.ToString(us))
                CopyFrom(num)

            Catch obe As Exception

                Dim s As String = obe.ToString
                Dim t As String = s
                Throw New Exception(obe.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Same route as the Double overload; the Decimal's full digits are parsed back without
        ''' passing through Double.
        ''' </summary>
        Sub New(ByVal sender As CSender, ByVal dec As Decimal)
            Try
                Dim num As New PrecisOld(sender, dec.ToString(us))
                CopyFrom(num)

            Catch obe As Exception

                Dim s As String = obe.ToString
                Dim t As String = s
                Throw New Exception(obe.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Accepts an optional outer pair of parentheses, a leading '.' or '-.', and an optional e
        ''' exponent: "(-.5e3)" becomes "-0.5e3", giving dec -0.5 and exp 3, which actualiza turns
        ''' into dec -5 and exp 2.
        ''' </summary>
        Sub New(ByVal sender As CSender, ByVal e1 As String) ' se lo toma como un decimal
            Try
                Me.sender = sender
                ' Drops the first and last characters, taking the last one to be the closing
                ' parenthesis.
                If Len(e1) > 2 AndAlso e1.Chars(0) = "(" Then
                    e1 = Mid(e1, 2, Len(e1) - 2) ' quito los paréntesis
                End If
                If Len(e1) AndAlso e1.Chars(0) = "." Then
                    e1 = "0" + e1
                End If
                If Len(e1) > 2 Then
                    If Mid(e1, 1, 2) = "-." Then
                        e1 = "-0." + Mid(e1, 3)
                    End If
                End If

                e1 = LCase(e1)
                ' Appending e0 makes Split always yield a mantissa part and an exponent part.
                If InStr(e1, "e") = 0 Then
                    e1 = e1 + "e0"
                End If
                Dim parte() As String = Split(e1, "e")
                dec = Decimal.Parse(parte(0), us)
                ' Integer.Parse accepts a leading sign, so "+20" from Double text parses as 20.
                exp = Integer.Parse(parte(1))
                actualiza()
            Catch obe As Exception
                Throw New Exception(obe.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Exponents beyond 200 or below -200 are applied as 1e200 or 1e-200 times the remaining
        ''' power, keeping each factor inside Double's range before multiplying; the product can
        ''' still overflow to infinity or underflow to zero.
        ''' </summary>
        Function aDouble() As Double ' se puede llamar si anteriormente no se hizo overflow
            Dim tope As Decimal = dec
            Try
                If esCero() Then
                    Return 0.0

                End If
                If exp > 200 Then
                    Return CDbl(dec) * 1.0E+200 * (10.0 ^ (exp - 200)) / den ' da inf esto?


                End If
                If exp < -200 Then
                    Return CDbl(dec) * 1.0E-200 * (10.0 ^ (exp + 200)) / den ' me pregunto si no me conviene siempre


                End If
                ' Only exp equal to 200 or -200 gets here, because the branches above return for
                ' every other exponent.
                Dim N As Integer = CInt(exp)


                If -200 < exp AndAlso exp < 200 Then ' no sé a qué número deberíamos ponerle

                    Return CDbl(dec) * (10.0 ^ exp) / den

                End If

                ' Scales a Decimal copy by tens until the next step would pass 28 significant
                ' digits, then returns the Double formula; with a normalized dec that happens
                ' after about 28 steps, long before N reaches zero.
                Do While N <> 0
                    If N > 0 Then
                        If Math.Abs(tope) * 10.0 > 1.0E+28 Then ' 28 es el máx. nro. de cifras significativas
                            Return CDbl(dec) * (10.0 ^ exp) / den ' una mejora sin precisión
                        End If
                        tope = tope * 10 ' va portando 10 a la exp
                        N -= 1
                        Continue Do
                    End If
                    If Math.Abs(tope) / 10.0 < 1.0E-28 Then
                        Return CDbl(dec) * (10.0 ^ exp) / den ' una mejora sin precisión
                    End If
                    tope = tope / 10
                    N += 1
                Loop

            Catch pro As Exception
                Try

                    Return CDbl(dec) * (10.0 ^ exp) / den
                Catch obe As Exception
                    Throw New Exception(obe.Message)
                End Try

            End Try
            Return CDbl(tope)


        End Function
        ''' <summary>
        ''' The exponent never changes the sign, so dec and den alone decide it.
        ''' </summary>
        Public ReadOnly Property sgn As Integer
            Get
                Return Math.Sign(CDbl(dec) / den)

            End Get
        End Property
        Function aDecimal() As Decimal
            Return dec
        End Function
        ''' <summary>
        ''' Zero is decided by dec alone; actualiza gives every zero exp 0.
        ''' </summary>
        Function esCero() As Boolean ' no testea den pues siempre es 1
            If dec = 0D Then Return True
            Return False
        End Function
        Public ReadOnly Property num() As Decimal
            Get
                Return dec

            End Get
        End Property
        ''' <summary>
        ''' nID is not used; the instance's Double value goes through the shared formatter with the
        ''' shared redondeo flag.
        ''' </summary>
        Function aStrFraccion(nID As Integer, usarparentesis As Boolean) As String ' opA debe estar en double
            Return aStrFraccion(aDouble(), redondeo, usarparentesis)

        End Function
        ''' <summary>
        ''' Doubles whose en-US text is under 11 characters are returned as they are. With redondeix
        ''' set, longer non-integers that are not exact at three places are matched first against a
        ''' fraction n/k for k from 3 to 19. They are then matched against multiples and fractions
        ''' of the six named constants, and a three-decimal rounding is the fallback.
        ''' </summary>
        Shared Function aStrFraccion(db As Double, redondeix As Boolean, usarParentesis As Boolean) As String
            Dim s As String = db.ToString(us)

            If Len(s) < 11 Then GoTo L1

            s = ""
            If Not redondeix Then GoTo L0 ' vi la escuadra en el mapaGrafico() creo que bien

            Dim dbaux As Double
            dbaux = db
            If db = Math.Round(db) Then
                GoTo L0

            End If

            ' A value already equal to its three-decimal rounding needs no fraction form; both
            ' sides use the current culture, so the comparison is consistent.
            If db.ToString = Math.Round(db, 3).ToString Then
                GoTo L0

            End If

            Dim n As Integer
            Dim k, Limx, exponente As Integer
            Dim valabs, test As Double


            k = strSingulares.Length
            Limx = primos.Length - 1
            ' Tries each integer multiplier: 0.333333333333 times 3 rounds at 10 places to 1,
            ' which equals its 3-place rounding, so the result is (1/3), because 1/3 itself is not
            ' exact at 3 places.
            For n = k To Limx

                valabs = Math.Round(db * primos(n), 14)
                If redondeix Then
                    valabs = Math.Round(valabs, 10)

                End If
                ' A product that rounds to zero at 10 places means db is negligible, so "0" is
                ' returned.
                If valabs = 0.0 Then
                    s = "0"
                    GoTo L1

                End If
                If valabs = Math.Round(db * primos(n), 3) Then

                    test = primos(n)
                    If n >= strSingulares.Length Then
                        ' A quotient that is exact at three places is written plainly:
                        ' 2.50000000001 times 3 rounds to 7.5, and 7.5/3 gives 2.5.
                        If valabs / test = Math.Round(valabs / test, 3) Then
                            s = (valabs / test).ToString(us)

                        Else
                            s = "(" + valabs.ToString(us) + "/" + test.ToString(us) + ")"

                        End If
                    Else
                        s = "(" + valabs.ToString(us) + "/" + strSingulares(n) + ")"
                    End If
                    GoTo L1


                End If '    'de lo anterior
            Next
            ' Then tests the six named constants: |db| within 1e-5 of the constant, of the
            ' constant divided or multiplied by 1 to 7, or of 1 to 7 divided by the constant.
            For n = 0 To strSingulares.Length - 1
                valabs = Math.Abs(primos(n) - Math.Abs(db))
                If valabs < 0.00001 Then
                    s = ""
                    If db < 0 Then
                        s = s + "-"

                    End If
                    s = s + strSingulares(n)
                    GoTo L1


                End If
                For exponente = 1 To 7
                    ' |db| times exponente near the constant means db is the constant over
                    ' exponente; 1.5707963 with exponente 2 yields (PI/2), and a negative db puts
                    ' the minus sign inside the parentheses.
                    valabs = Math.Abs(Math.Abs(db) * exponente - primos(n))

                    If valabs < 0.00001 Then
                        s = ""
                        If exponente > 1 Then
                            s = "("
                        End If

                        If db < 0 Then
                            s += "-"
                        End If
                        If exponente = 1 Then
                            s = s + strSingulares(n)
                        Else
                            s = s + strSingulares(n) + "/" + exponente.ToString(us) + ")"
                        End If

                        GoTo L1


                    End If
                    ' |db| near exponente times the constant, written as (k*name).
                    valabs = Math.Abs(Math.Abs(db) / exponente - primos(n))


                    If valabs < 0.00001 Then
                        s = ""
                        If exponente > 1 Then
                            s = "("

                        End If
                        If db < 0 Then
                            s += "-"


                        End If
                        If exponente = 1 Then
                            s = s + strSingulares(n)


                        Else
                            s = s + exponente.ToString(us) + "*" + strSingulares(n) + ")"

                        End If

                        GoTo L1


                    End If

                    ' |db| times the constant near exponente, written as (k/name).
                    valabs = Math.Abs(Math.Abs(db) * primos(n) - exponente)


                    If valabs < 0.00001 Then
                        s = ""
                        s = "("


                        If db < 0 Then
                            s += "-"
                        End If

                        s = s + exponente.ToString(us) + "/" + strSingulares(n) + ")"
                        GoTo L1 '    'de lo anterior


                    End If


                Next


            Next
            db = dbaux

' Reached by the early exits and when nothing matched. With redondeix, magnitudes within 1e-7 of
' pi print as PI, magnitudes under 0.001 use two-decimal scientific notation, and other values
' round to three decimals. Without redondeix, the full en-US text is kept.
L0:         ' Salida del mapaGrafico
            If redondeix Then
                If Math.Abs(db) > 0.001 Then
                    If Math.Abs(Math.Abs(db) - Math.PI) < 0.0000001 Then
                        If db < 0 Then
                            s = "-"
                        End If
                        s = "PI"
                    Else
                        s = Math.Round(db, 3).ToString(us)
                    End If

                ElseIf Math.Abs(db) < 0.001 Then
                    ' For example 0.000123 gives 1.23e-004.
                    s = db.ToString("e2", us)

                Else
                    s = Math.Round(db, 3).ToString(us)

                End If

            Else ' mostrar todo
                s = db.ToString(us)


            End If
' Unless the caller wants parentheses, one enclosing pair is stripped, so (1/3) becomes 1/3; text
' containing ")(" is left alone because its first and last parentheses belong to different groups.
L1:

            If Not usarParentesis AndAlso InStr(s, ")(") = 0 Then ' para evitar el default que necesita ()
                If Len(s) > 3 Then
                    If s.Chars(0) = "(" AndAlso s.Chars(Len(s) - 1) = ")" Then
                        s = Mid(s, 2, Len(s) - 2) ' quito los paréntesis
                    End If
                End If

            End If

            Return s

        End Function
        ''' <summary>
        ''' Only the magnitude is formatted, so the sign is dropped.
        ''' </summary>
        Function aStrTodo() As String

            Return aStr(Math.Abs(aDouble()), redondeo)

        End Function
        ''' <summary>
        ''' With redondeix, magnitudes above 0.001 round to three decimals, while smaller ones keep
        ''' full precision instead of collapsing to 0.
        ''' </summary>
        Shared Function aStr(db As Double, redondeix As Boolean) As String
            Dim s As String

            If redondeix Then

                If Math.Abs(db) > 0.001 Then
                    s = Math.Round(db, 3).ToString(us)

                Else
                    s = db.ToString(us)

                End If
            Else ' no redondeo
                s = db.ToString(us)


            End If

            Return s

        End Function

        ''' <summary>
        ''' The parameter hides the shared redondeo field. When rounding, an infinite Double falls
        ''' back to the Decimal mantissa rounded to three places. Magnitudes above 0.001 round to
        ''' three decimals, and tiny values use a two-decimal mantissa, such as 1.23e-4.
        ''' </summary>
        Function aStr(redondeo As Boolean) As String
            Dim usaExp As Boolean = False
            If usaExp Then
                Dim mante As String = (CDbl(dec) * 10 ^ exp).ToString(us)
                Dim den1 As String = den.ToString(us)

                If den1 = "-1" Then
                    mante = "-" + mante
                    mante = Replace(mante, "--", "")                  ' para valores como -(-27)


                ElseIf den1 <> "1" Then
                    mante = mante + "/" + den1


                End If

                Return mante
            Else
                Dim s As String
                If redondeo Then
                    Dim dbabs As Double = aDouble()
                    If Double.IsInfinity(aDouble()) Then
                        Return String.Format(us, "{0}", Math.Round(aDecimal(), 3))

                    ElseIf Math.Abs(dbabs - Math.Round(dbabs, 3)) >= 0.001 OrElse Math.Abs(dbabs) > 0.001 Then

                        Return Math.Round(dbabs, 3).ToString(us)

                    End If
                    s = String.Format(us, "{0:0.00e0}", dbabs)
                    Return s
                End If
                Return aDouble.ToString(us)
            End If
        End Function
        ''' <summary>
        ''' Snaps values that agree with their four-decimal rounding once rounded to 7 to 12 places,
        ''' so 0.99999999999 becomes 1 at n = 10; the shared redondeo flag then decides the final
        ''' rounding.
        ''' </summary>
        Shared Function aStr(db As Double) As String  ' como caso especial usa varables globales que pueden no estar setteadas
            Dim s As String
            Dim dbaux As Double
            dbaux = db

            If db <> Math.Round(db) Then
                If db.ToString <> Math.Round(db).ToString Then
                    For n As Integer = 12 To 7 Step -1 'creo que a esto lo hice para simplificar 12/12 a 1
                        ' The nonzero test stops values below 1e-12 from being snapped to 0.
                        If Math.Round(db, n) <> 0 AndAlso Math.Round(db, n) = Math.Round(db, 4) Then
                            dbaux = Math.Round(db, 4)
                            GoTo L0


                        End If
                    Next
                End If
            End If
L0:         ' Salida del mapaGrafico
            If redondeo Then
                s = Math.Round(dbaux, 3).ToString(us)
            Else
                s = dbaux.ToString(us)
            End If


            Return s

        End Function
        Function aStr() As String  ' como caso especial usa varables globales que pueden no estar setteadas
            Return aStr(redondeo)

        End Function
        ''' <summary>
        ''' When rounding, values within 0.001 of their three-decimal rounding return that rounding
        ''' and others use E3 notation; an infinite Double falls back to the rounded Decimal
        ''' mantissa.
        ''' </summary>
        Function aStrOLD(redondeo As Boolean) As String  ' acá podríamos evitar el redoneo si fuera posible

            If redondeo Then
                Dim dbabs As Double = aDouble
                If Double.IsInfinity(aDouble()) Then
                    Return String.Format(us, "{0}", Math.Round((dec), 3))
                End If
                If Math.Abs(dbabs - Math.Round(dbabs, 3)) < 0.001 Then
                    Return Math.Round(dbabs, 3).ToString(us)
                End If
                Dim s As String = dbabs.ToString("E3", us)
                Return s

            Else
                Return aDouble().ToString(us)

            End If


        End Function
        ''' <summary>
        ''' The value formatted is CDbl(dec)/den, with aDouble as the fallback if that expression
        ''' throws; the output is en-US text without trailing zeros or a trailing point.
        ''' </summary>
        Function aStrDecimal() As String ' uso esta para current y sender

            Dim db As New Object
            Dim s As String
            Dim n As Integer

            Try
                db = CDbl(dec) / den
            Catch ex As Exception ' =======llamada desde corriente.numdecimalen
                db = aDouble()

            End Try
            ' Snaps values that are integers at 12 places, so 2.9999999999999 becomes 3.
            If Math.Round(db) = Math.Round(db, 12) Then
                db = Math.Round(db, 12)
            End If


            s = String.Format(us, "{0}", db)
            n = s.Length - 1
            ' Zeros are trimmed only from fixed-point text, because in exponential text they would
            ' belong to the exponent.
            If InStr(s, ".") Then ' it's a decimal
                If InStr(UCase(s), "E") = 0 Then ' no exponential
                    ' verify if last digits are 0
                    Do While n > 1 AndAlso s.Chars(n) = "0"
                        ' Mid(s, 1, n) keeps the first n characters, dropping the zero at index n.
                        s = Mid(s, 1, n)
                        n = n - 1
                    Loop


                End If


            End If
            If s.Chars(Len(s) - 1) = "." Then
                s = Mid(s, 1, Len(s) - 1) ' quito punto final.


            End If

            Return s

        End Function

        ''' <summary>
        ''' Signs are compared first, so -3 against 0 gives -1 without any subtraction; only values
        ''' of the same sign are compared through aDouble.
        ''' </summary>
        Function opCompara(opB As PrecisOld) As Integer

            Dim s As Integer = Math.Sign(sgn - opB.sgn)
            If s Then
                Return s

            End If
            Return Math.Sign(aDouble() - opB.aDouble())


        End Function
        ''' <summary>
        ''' When rounding, same-sign values above 0.001 in magnitude compare by their three-decimal
        ''' roundings, so 1.0004 and 1.0001 are equal; if either is at most 0.001, the exact
        ''' difference decides.
        ''' </summary>
        Function opCompara(opB As PrecisOld, redondeo As Boolean) As Integer
            If redondeo Then
                Dim s As Integer = Math.Sign(sgn - opB.sgn)
                If s Then
                    Return s

                End If
                If Math.Abs(aDouble()) <= 0.001 OrElse Math.Abs(opB.aDouble()) <= 0.001 Then
                    Return Math.Sign(aDouble() - opB.aDouble())
                End If
                Return Math.Sign(Math.Round(aDouble(), 3) - Math.Round(opB.aDouble(), 3))


            End If
            Return opCompara(opB)
        End Function
        Sub opSuma(opB As PrecisOld)
            Try

                If opB.esCero Then
                    Return

                End If
                ' A zero receiver takes opB's sender along with its value.
                If esCero() Then
                    CopyFrom(opB)
                    Return

                End If
                Dim n As Long

                ' Any divisor other than 1 sends the sum through Double as (a*db + b*da)/(da*db),
                ' so Decimal precision is lost and opB's sender is used.
                If den <> 1 OrElse opB.den <> 1 Then  ' algún racional puede andar por aqui
                    Dim dbA, dbB, dem As Double
                    dbA = CDbl(dec) * (10 ^ exp)
                    dbB = CDbl(opB.dec) * (10 ^ opB.exp)
                    dem = den * opB.den


                    Dim sop As New PrecisOld(opB.sender, ((dbA * opB.den) + (dbB * den)) / dem)
                    CopyFrom(sop)

                    Return

                End If
                ' n is how far the receiver's exponent exceeds opB's, and opB is rescaled to the
                ' receiver's exponent before adding. A gap of 25 or more puts the smaller operand
                ' below Decimal's 28-digit precision. In that case the larger operand is kept: opB
                ' is copied when n is -25 or less, and the receiver is left as it is when n is 25
                ' or more.
                n = exp - opB.exp
                ' For 5e0 plus 3e2, n is -2 and val is 300, so dec becomes 305 and actualiza gives
                ' 3.05e2.
                If n < 0 AndAlso n > -25 Then
                    ' Decimal.greater_than 28 digits of precision.
                    Dim val As Decimal = opB.dec
                    If n Then
                        val = val * CDec(10 ^ -n)
                    End If
                    dec = dec + val

                ElseIf n >= 0 AndAlso n < 25 Then

                    Dim val As Decimal = opB.dec
                    If n Then
                        val = val / CDec(10 ^ n)
                    End If
                    dec = dec + val


                ElseIf n < 0 Then
                    CopyFrom(opB)


                End If
                actualiza()

            Catch pro As Exception

                Dim s As String = pro.ToString
                Dim t As String = s
                Throw pro
            End Try

        End Sub
        ''' <summary>
        ''' Works on a copy so opA is left unchanged.
        ''' </summary>
        Shared Function opSuma(opA As PrecisOld, opB As PrecisOld) As PrecisOld
            Dim s As New PrecisOld(opA)
            s.opSuma(opB)
            Return s

        End Function
        ''' <summary>
        ''' Negates a copy of opB and adds it, so neither operand changes.
        ''' </summary>
        Shared Function opResta(opA As PrecisOld, opB As PrecisOld) As PrecisOld
            Dim s As New PrecisOld(opA)
            Dim t As New PrecisOld(opB)
            t.opChgSgn()
            s.opSuma(t)
            Return s

        End Function
        ''' <summary>
        ''' With both mantissas in [1, 10) the product is below 100; actualiza renormalizes it and
        ''' may fold the combined divisor into dec.
        ''' </summary>
        Sub opMult(opB As PrecisOld)
            Try
                dec *= opB.dec
                exp += opB.exp
                den *= opB.den
                actualiza()
            Catch pro As Exception

                Dim s As String = pro.ToString
                Dim t As String = s
                Throw pro
            End Try
        End Sub
        Shared Function opMult(opA As PrecisOld, opB As PrecisOld) As PrecisOld
            Dim s As New PrecisOld(opA)
            s.opMult(opB)
            Return s

        End Function
        Sub opMult(db As Double)
            Try
                Dim opB As New PrecisOld(sender, db)
                opMult(opB)
            Catch obe As Exception

                Dim s As String = obe.ToString
                Dim t As String = s
                Throw New Exception(obe.Message)
            End Try
        End Sub
        Shared Function opMult(opA As PrecisOld, db As Double) As PrecisOld
            Dim s As New PrecisOld(opA)
            s.opMult(db)
            Return s

        End Function
        ''' <summary>
        ''' A zero divisor throws before anything changes, and a zero receiver stays zero.
        ''' </summary>
        Sub opDiv(nID As Integer, opB As PrecisOld)

            If opB.dec = 0 Then
                Throw New Exception(messages.msg(nID, 28))

            End If
            Try
                If esCero() Then
                    Return
                End If
                Dim db2 As Double = opB.aDouble
                ' An integer divisor whose product with den stays between 1e-6 and 1e6 in
                ' magnitude is kept in den, so 1 divided by 3 becomes dec 1, den 3 without
                ' rounding; actualiza does not run on this path.
                If Math.Round(db2) = db2 AndAlso Math.Abs(db2 * den) < 1000000.0 AndAlso Math.Abs(db2 * den) > 0.000001 Then
                    den *= db2
                Else
                    ' Otherwise the receiver is divided by opB.dec/opB.den and the exponents are
                    ' subtracted: 6e10 / 2e7 is not kept in den because 2e7 exceeds 1e6, giving
                    ' dec 3, exp 3.
                    dec /= opB.dec
                    dec *= CDec(opB.den)
                    exp -= opB.exp
                    actualiza()


                End If

            Catch pro As Exception

                Dim s As String = pro.ToString
                Dim t As String = s
                Throw pro
            End Try
        End Sub
        Shared Function opDiv(nID As Integer, opA As PrecisOld, opB As PrecisOld) As PrecisOld
            Dim s As New PrecisOld(opA)
            s.opDiv(nID, opB)
            Return s


        End Function
        Sub opDiv(nID As Integer, db As Double)

            Try
                Dim opB As New PrecisOld(sender, db)
                opDiv(nID, opB)
            Catch obe As Exception

                Dim s As String = obe.ToString
                Dim t As String = s
                Throw New Exception(obe.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Negation touches only dec, so normalization and den are unaffected.
        ''' </summary>
        Sub opChgSgn()
            dec *= -1D

        End Sub
        ''' <summary>
        ''' Remainder through Double; VB Mod on Doubles keeps the dividend's sign, so -7 Mod 3 is
        ''' -1.
        ''' </summary>
        Shared Function opMod(opA As PrecisOld, opB As PrecisOld) As Double
            Return opA.aDouble() Mod opB.aDouble()

        End Function
        ''' <summary>
        ''' Raises the value through Double first. When that result cannot be built, for instance
        ''' because an infinite power's text fails Decimal parsing, the mantissa part
        ''' (dec/den)^exponente and the exponent part exp*exponente are combined separately.
        ''' Failures in the second attempt propagate.
        ''' </summary>
        Shared Function opPow(nID As Integer, opB As PrecisOld, exponente As Double) As PrecisOld ' opB.den debería ser 1
            Try
                Try
                    Dim ptotal As New PrecisOld(opB.sender, (opB.aDouble() ^ exponente))
                    Return ptotal
                Catch powerob As Exception ' condificion de frontera que nos sirve
                    Dim trash As CSender = New CSender(nID, redondeo)
                    Dim ptotal As New PrecisOld(opB.sender, (CDbl(opB.dec) / opB.den) ^ exponente)
                    ' For 5e400 squared, aDouble is infinite, so the first attempt fails; here
                    ' (5/1)^2 gives 2.5e1, exponex is 800 with no fraction, and the result is
                    ' 2.5e801.
                    Dim exponex As Double = (opB.exp * exponente)
                    Dim intA As Integer = Math.Floor(exponex)
                    Dim decimalPart As Double = exponex - intA
                    ' A fractional exponent such as 200.5 leaves 10^0.5, about 3.162, in the
                    ' mantissa, and actualiza then renormalizes it.
                    ptotal.dec *= 10.0 ^ decimalPart
                    ptotal.exp += intA
                    ptotal.actualiza()
                    Return ptotal


                End Try
            Catch pro As Exception

                Dim s As String = pro.ToString
                Dim t As String = s
                Throw pro
            End Try
        End Function

        ''' <summary>
        ''' Restores the invariants the other methods assume. den stays only when it is an integer
        ''' whose square lies between 1e-6 and 1e6, that is, a nonzero integer under 1000. Otherwise
        ''' den is divided into dec, which is a Double division here, so only Double precision
        ''' survives. dec is then shifted into [1, 10) by powers of ten.
        ''' </summary>
        Private Sub actualiza()
            Dim denAux As Double = den
            If Math.Round(denAux) = denAux AndAlso Math.Abs(denAux * den) < 1000000 AndAlso Math.Abs(denAux * den) > 0.000001 Then
                ' no hacer este proceso

            Else
                ' do this
                dec = dec / den
                den = 1
            End If
            ' Zero cannot be normalized and would keep the second loop running forever; resetting
            ' exp makes every zero look the same.
            If dec = 0 Then ' no ocurre overflow
                exp = 0

                Return
            End If
            ' 305 becomes 3.05 with exp raised by 2, and 0.05 becomes 5 with exp lowered by 2.
            Do While Math.Abs(dec) >= 10D
                dec /= 10D
                exp += 1
            Loop
            Do While Math.Abs(dec) < 1D
                dec *= 10D
                exp -= 1
            Loop
            Return

        End Sub
    End Class
End Namespace
