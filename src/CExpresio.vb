' Represents an expression as a sum of CFactor terms in a numerator list, over an optional sum of
' terms in a denominator list; an empty denominator stands for 1. Sums, products and quotients
' reduce to products of term lists in opMult2List, and like terms are merged by Agregar, so both
' lists stay collapsed as they are built. The same lists are turned into text by the aStr family,
' and into a complejos value by aCjo, given values for the named variables. Several operations
' modify the right-hand operand's lists as well as their own.
Option Explicit On
Imports System.Collections.Generic

Namespace WinDipoles
Public Class CExpresio 'una variable determinada puede tener varias expresiones en el producto
    Public f2 As formulas2 'nomès per a taula de variables no locals
    '------------------------
    Public factor As ArrayList 'parte numerador o totalidad con posible aviso de que indiquen: alrededor de paréntesis
    ''' <summary>
    ''' Denominator terms; an empty list means there is no denominator, and the arithmetic methods
    ''' test Count rather than Nothing, except opDiv2, which first replaces Nothing with an empty
    ''' list.
    ''' </summary>
    Public den As ArrayList
    ''' <summary>
    ''' Shared by reference with the constructor argument and with copies, so callers should not
    ''' change the array in place.
    ''' </summary>
    Public vars() As String 'Ídem que precedente, se inicializa a tamaño 0
    ''' <summary>
    ''' Cleared by opChSgn after it negates the numerator.
    ''' </summary>
    Public mustChSgn As Integer = 0 'es para que indique cun chengament de segno
    Public nID As Int32
    Dim type1 As formulaType 'logaritmo, polinom, función algébrica, función trigonométrica, derivada, etc., con formato máximo o desarrollado
    Public bVerb As Boolean = False 'no indica ab cadena de suma, empentra a (+...+...)
    Public sVerbFac As String = "" 'operacion verbosa.
    Public sVerbDen As String = ""
    ''' <summary>
    ''' Set by opSuma and passed on to opMult2List and Agregar by every later product or quotient on
    ''' this instance.
    ''' </summary>
    Public redondeix As Boolean = False
    Shared us As New Globalization.CultureInfo("en-US", False)
    Public Shared sacarFcomun As Boolean = True
    Shared sortEnUso As Boolean = False
    ''' <summary>
    ''' Takes nID from f2, keeps f2 for later use and replaces a Nothing variable array with an
    ''' empty one.
    ''' </summary>
    Sub New(f2 As formulas2, vars() As String) 'a fomula matemática or expresión cun todos ous products ou variables
        Me.f2 = f2
        Me.nID = f2.nID
        factor = New ArrayList(5) : den = New ArrayList(5)
        If vars Is Nothing Then vars = New String() {}
        Me.vars = vars
    End Sub
    Sub New(nID As Int32, vars() As String) 'a fomula matemática or expresión cun todos ous products ou variables
        Me.nID = nID
        factor = New ArrayList(5) : den = New ArrayList(5)
        If vars Is Nothing Then vars = New String() {}
        Me.vars = vars
    End Sub
    ''' <summary>
    ''' Builds new lists but adds the same CFactor objects, so changing a term's coefficient through
    ''' the copy also changes it in expr; f2, redondeix and mustChSgn are not copied.
    ''' </summary>
    Sub New(expr As CExpresio)
        nID = expr.nID
        factor = New ArrayList()
        For i As Integer = 0 To expr.factor.Count - 1
            factor.Add(expr.factor(i))
        Next
        den = New ArrayList()
        If expr.den IsNot Nothing Then
            For i As Integer = 0 To expr.den.Count - 1
                den.Add(expr.den(i))
            Next
        End If
        Me.vars = expr.vars : Me.bVerb = expr.bVerb : Me.sVerbFac = expr.sVerbFac : Me.sVerbDen = expr.sVerbDen
    End Sub
    ''' <summary>
    ''' Adopts the given lists as they are, with no copy, so later Agregar calls modify the caller's
    ''' lists; only den is defaulted to an empty list.
    ''' </summary>
    Sub New(nID As Int32, bVerb As Boolean, factor As ArrayList, den As ArrayList, vars() As String) 'a fomula matemática or expresión cun todos ous products ou variables
        Me.nID = nID : Me.factor = factor : Me.den = den
        If Me.den Is Nothing Then Me.den = New ArrayList
        Me.vars = vars : Me.bVerb = bVerb
    End Sub
    '-----------------------------------------------------------------type1------ojo
    Property type() As formulaType
        Get
            Dim i As formulaType
            Return i
        End Get
        Set(ByVal value As formulaType)

        End Set
    End Property

    '----------------------------------------------------------------------------opSuma
    Public Sub opSuma(B As CExpresio, vars() As String, redondeix As Boolean)
        ' Adds B by bringing both operands to a common denominator; in the mixed cases B.factor is
        ' overwritten with its scaled numerator.
        Me.redondeix = redondeix
        If B.den.Count + den.Count = 0 Then
            For i As Integer = 0 To B.factor.Count - 1
                Me.Agregar(B.factor(i), False, redondeix)
            Next

        ElseIf B.den.Count = 0 Then
            ' Case a/d + b: B's numerator becomes b*d and is merged into a, keeping d. Example:
            ' x/2 + 1 gives factor x+2 over den 2.
            B.factor = opMult2List(nID, bVerb, B.factor, den, vars, redondeix).facs
            factor = Agregar2(Me, B.factor, False, redondeix)

        ElseIf den.Count = 0 Then
            ' Case a + b/d: this numerator becomes a*d, then b is merged and d is copied. Example:
            ' 1 + x/2 gives (2+x)/2.
            factor = opMult2List(nID, bVerb, factor, B.den, vars, redondeix).facs
            factor = Agregar2(Me, B.factor, False, redondeix)
            den = New ArrayList(B.den)

        Else 'denominadores no vacíos.
            ' Denominators are compared by their rendered text, so equal denominators written in
            ' the same term order just add their numerators.
            If CExpresio.aStr(den, vars, False) = CExpresio.aStr(B.den, vars, False) Then
                factor = Agregar2(Me, B.factor, False, redondeix)
            Else
                ' Different denominators are cross-multiplied: (a*d2 + b*d1)/(d1*d2), with no
                ' common factor removed.
                factor = opMult2List(nID, bVerb, factor, B.den, vars, redondeix).facs
                B.factor = opMult2List(nID, bVerb, B.factor, den, vars, redondeix).facs
                factor = Agregar2(Me, B.factor, False, redondeix)
                den = opMult2List(nID, bVerb, den, B.den, vars, redondeix).facs
            End If
        End If
    End Sub

    '-----------------------------------------------------------------------------------
    Public Shared Function opSuma2(nID As Int32, A As ArrayList, B As ArrayList, vars() As String, redondeix As Boolean) As ArrayList
        ' Wraps A in a scratch expression so Agregar can merge B into it; A itself is the list
        ' that gets extended and returned.
        Dim d As New CExpresio(nID, vars)
        d.factor = A
        d.factor = Agregar2(d, B, False, redondeix)
        Return d.factor
    End Function

    '-----------------------------------------------------------------------------------
    Public Sub Agregar(fac As CFactor, enDenom As Boolean, redondeix As Boolean)
        ' Terms with a zero coefficient are dropped; a term with a Nothing coefficient passes this
        ' test but is not appended below.
        If fac.coef IsNot Nothing AndAlso fac.coef.esCero() Then Exit Sub
        Dim a As ArrayList
        If enDenom Then a = den Else a = factor
        For i As Integer = 0 To a.Count - 1 'factor no nulo
            ' A like term, as judged by CFactor.opIgual, absorbs fac by adding coefficients. The
            ' merged term stays in the list even if the sum is zero, and the text methods later
            ' skip it.
            If CType(a(i), CFactor).opIgual(fac) Then
                Dim f As CFactor = a(i) : f.coef = complejos.opSuma(f.coef, fac.coef) : Exit Sub
            End If
        Next
        ' A copy is appended, so the list never shares a term with the expression fac came from.
        If fac.coef IsNot Nothing AndAlso Not fac.coef.esCero Then a.Add(New CFactor(fac))
    End Sub

    ''' <summary>
    ''' Merges each term of B into A's numerator or denominator and returns that same list object.
    ''' </summary>
    Public Shared Function Agregar2(A As CExpresio, B As ArrayList, enDenom As Boolean, redondeix As Boolean) As ArrayList
        For i As Integer = 0 To B.Count - 1
            A.Agregar(B(i), enDenom, redondeix)
        Next
        Dim c As ArrayList
        If enDenom Then c = A.den Else c = A.factor
        Return c
    End Function

    '------------------------------------------------------------------------isNaN
    Public Function isNaN() As Boolean
        ' Only numerator terms are checked; Nothing entries are skipped.
        For i As Integer = 0 To factor.Count - 1
            Dim f As CFactor = CType(factor(i), CFactor)
            If f IsNot Nothing Then
                If f.isNaN() Then Return True
            End If
        Next
        Return False
    End Function

    '------------------------------------------------------------------------opChSgn
    Public Sub opChSgn()
        ' Negates both parts of each coefficient, c(0) and c(1), which flips the sign of the whole
        ' numerator and so of the expression.
        For i As Integer = 0 To factor.Count - 1
            If factor(i).coef IsNot Nothing Then
                factor(i).coef.c(0) = factor(i).coef.c(0) * (-1)
                factor(i).coef.c(1) = factor(i).coef.c(1) * (-1)
            End If
        Next
        mustChSgn = 0
    End Sub

    '-----------------------------------------------------------------------------
    Public Sub opMult(Bexpr As CExpresio, vars() As String)
        Dim r As C_retMult = opMult2List(nID, bVerb, factor, Bexpr.factor, vars, redondeix)
        factor = r.facs : sVerbFac = r.sVerb
        ' The product of counts is nonzero only when both operands have a denominator; those are
        ' then multiplied together.
        If den.Count * Bexpr.den.Count Then
            Dim r2 As C_retMult = opMult2List(nID, bVerb, den, Bexpr.den, vars, redondeix)
            den = r2.facs : sVerbDen = r2.sVerb
        ElseIf Bexpr.den.Count Then
            ' When only Bexpr has a denominator, this expression takes a copy of that list, with
            ' the same term objects, and its text.
            den = New ArrayList(Bexpr.den) : sVerbDen = Bexpr.aStr2(False)
        End If
    End Sub

    '---------------------------------------------------------------------------------------------------
    Public Shared Function opMult2List(nID As Int32, bVerb As Boolean, A As ArrayList, B As ArrayList, vars() As String, redondeix As Boolean) As C_retMult
        ' Scratch expression whose numerator collects the products, so like products merge as they
        ' are added.
        Dim CExpr As New CExpresio(nID, vars)
        CExpr.bVerb = bVerb
        Dim sVerb As String = ""
        ' The text form is only built when at least one list has two or more terms.
        If A.Count < 2 AndAlso B.Count < 2 Then bVerb = False 'ab pochas variables, no ten cherencia enxuiciar
        Dim bVerb2 As Boolean = bVerb
        For i As Integer = 0 To A.Count - 1
            For j As Integer = 0 To B.Count - 1
                ' Each product starts as a new CFactor built from A(i), so the terms of A are not
                ' changed by opMult.
                Dim A_B As New CFactor(nID, CType(A(i), CFactor), vars)
                Dim B_i As CFactor = B(j)
                ' A pair is skipped if either coefficient is Nothing or the product of their norms
                ' is zero, so zero terms never produce products.
                If A_B.coef IsNot Nothing AndAlso B_i.coef IsNot Nothing AndAlso A_B.coef.norm() * B_i.coef.norm() Then
                    A_B.bVerb = bVerb
                    A_B.opMult(B(j))
                    bVerb = False 'per a que nun entre en cada sumando de cada products
                    CExpr.Agregar(A_B, False, redondeix)
                    bVerb = bVerb2
                    If bVerb Then sVerb += "+" & A_B.sVerb
                End If
            Next
        Next
        Dim r As New C_retMult
        r.facs = CExpr.factor
        ' The text form is the sum of the products' own text with "+-" and "--" collapsed and the
        ' leading "+" removed; it is parenthesised only when more than one term remains.
        If bVerb AndAlso sVerb IsNot Nothing Then
            sVerb = Replace(sVerb, "+-", "-") : sVerb = Replace(sVerb, "--", "+")
            If sVerb IsNot Nothing AndAlso sVerb.Length AndAlso sVerb(0) = "+" Then sVerb = Mid(sVerb, 2)
            If r.facs.Count > 1 Then r.sVerb = "(" & sVerb & ")"
            If A.Count < 2 AndAlso B.Count < 2 Then r.sVerb = ""
        End If
        Return r
    End Function

    '-----------------------------------------------------------------------------------------------
    Public Sub opDiv(B As CExpresio, vars() As String)
        ' A divisor that renders as "0" is rejected with the message numbered 28.
        If B Is Nothing OrElse B.aStr2(False) = "0" Then Throw New Exception(messages.msg(nID, 28))
        ' Single term over single term with no denominators is handed to CFactor.opDiv2 directly.
        If den.Count + B.den.Count = 0 AndAlso B.factor.Count = 1 AndAlso factor.Count = 1 Then
            Me.factor(0) = CFactor.opDiv2(nID, Me.factor(0), B.factor(0))
        Else
            Dim i As Integer
            If B.den.Count = 0 Then 'té numerador
                ' Gives B an explicit denominator of 1, a term with no variables and coefficient
                ' 1, so the branches below can cross-multiply.
                B.den = New ArrayList(1) : i = B.factor(0).exp.length
                B.den.Add(New CFactor(nID, vars)) : B.den(0).coef = New complejos(1.0, 0.0)
            End If
            If den.Count = 0 Then
                ' For a/(b/1) the numerator becomes a*1 and the denominator becomes b. Example: x
                ' divided by x+1 gives factor x over den x+1.
                factor = opMult2List(Me.nID, bVerb, Me.factor, B.den, vars, redondeix).facs
                ' den takes a copy of B's numerator list.
                den = New ArrayList(B.factor)
            ElseIf B.den.Count = 0 Then
                den = opMult2List(Me.nID, bVerb, Me.den, B.factor, vars, redondeix).facs
            Else
                ' B.den.Count AndAlso Me.den.Count = la totalidad de los casos
                '  mixto (num/den) * (d2num/d2den)= Me.num*d2den/den*d2num
                factor = opMult2List(Me.nID, bVerb, Me.factor, B.den, vars, redondeix).facs
                ' For (a/d1)/(b/d2) the result is (a*d2)/(d1*b); an empty denominator or a single
                ' term with modulus 0 is rejected.
                den = opMult2List(Me.nID, bVerb, Me.den, B.factor, vars, redondeix).facs
                If den Is Nothing OrElse den.Count = 0 OrElse (den.Count = 1 AndAlso den(0).coef.modulo = 0) Then Throw New Exception(messages.msg(nID, 28))
            End If
            '-------------------------------------
            If den.Count = 1 AndAlso den(0).coef IsNot Nothing Then
                For i = 0 To den(0).exp.length - 1 'o den(0).exp.Count
                    If den(0).exp(i) Then Exit Sub 'factores no constantes
                Next
                For i = 0 To factor.Count - 1
                    factor(i).coef = complejos.opDiv(nID, factor(i).coef, den(0).coef)
                Next
                den.Clear()
            End If
        End If
    End Sub

    '-------------------------------------------------------------------
    ReadOnly Property sVerb() As String
        Get

            ' Joins the verbose numerator and denominator text: a denominator of "1" is dropped,
            ' "-1" negates the numerator, and anything else is appended as "/(...)".
            Dim s As String = sVerbFac
            If Len(sVerbDen) Then
                If sVerbDen = "1" Then
                ElseIf sVerbDen = "-1" Then
                    s = Replace("-" & s, "--", "+")
                Else
                    s += "/(" & sVerbDen & ")"
                End If
            End If
            Return s
        End Get
    End Property
    ''' <summary>
    ''' Same quotient as opDiv, but it first replaces Nothing denominator lists on both operands and
    ''' does not reject a divisor that renders as "0".
    ''' </summary>
    Public Sub opDiv2(B As CExpresio, vars() As String)
        If Me.den Is Nothing Then Me.den = New ArrayList
        If B.den Is Nothing Then B.den = New ArrayList
        If Me.den.Count + B.den.Count = 0 AndAlso B.factor.Count = 1 AndAlso Me.factor.Count = 1 Then
            Me.factor(0) = CFactor.opDiv2(nID, Me.factor(0), B.factor(0))
        Else
            Dim i As Integer
            If B.den Is Nothing OrElse B.den.Count = 0 Then
                B.den = New ArrayList(1) : i = B.factor(0).exp.length
                B.den.Add(New CFactor(nID, vars)) : B.den(0).coef = New complejos(1.0, 0.0)
            End If
            If Me.den.Count = 0 Then
                Me.factor = opMult2List(Me.nID, bVerb, Me.factor, B.den, vars, redondeix).facs
                Me.den = New ArrayList(B.factor)
            ElseIf B.den.Count = 0 Then
                Me.den = opMult2List(Me.nID, bVerb, Me.den, B.factor, vars, redondeix).facs
            Else
                ' B.den.Count AndAlso Me.den.Count = la totalidad de los casos
                '  mixto (num/den) * (d2num/d2den)= Me.num*d2den/den*d2num
                Me.factor = opMult2List(Me.nID, bVerb, Me.factor, B.den, vars, redondeix).facs
                Me.den = opMult2List(Me.nID, bVerb, Me.den, B.factor, vars, redondeix).facs
                If Me.den Is Nothing OrElse Me.den.Count = 0 OrElse (Me.den.Count = 1 AndAlso Me.den(0).coef.modulo = 0) Then Throw New Exception(messages.msg(nID, 28))
            End If
            '-------------------------------------
            If Me.den.Count = 1 AndAlso Me.den(0).coef IsNot Nothing Then
                For i = 0 To Me.den(0).exp.length - 1 'o den(0).exp.Count
                    If Me.den(0).exp(i) Then Exit Sub 'factores no constantes
                Next
                For i = 0 To Me.factor.Count - 1
                    Me.factor(i).coef = complejos.opDiv(nID, Me.factor(i).coef, Me.den(0).coef)
                Next
                Me.den.Clear()
            End If
        End If
    End Sub

    '-------------------------------------------------------------------------------------Remove
    Public Sub Remove(fac As CFactor)
        ' Removes only from the numerator, by ArrayList.Remove, which uses Equals on the terms.
        factor.Remove(fac)
    End Sub

    '-------------------------------------------------------------------------------------RemoveAt
    Public Sub RemoveAt(fac As CFactor, pos As Integer)
        factor.RemoveAt(pos)
    End Sub

    '------------------------------------------------------------------------------------aStr
    Public Shared Function aStr(fact As ArrayList, vars() As String, HTML As Boolean) As String
        ' Renders a term list as a sum. Example: terms "x" and "-2" give "+x+-2", then "x+-2",
        ' then "x-2". An empty or Nothing list gives "".
        Dim s As String = ""
        If fact IsNot Nothing Then
            If fact.Count = 0 Then Return s
            For i As Integer = 0 To fact.Count - 1
                Dim fac As CFactor = CType(fact(i), CFactor)
                s += "+" & fac.aStr(vars, HTML)
            Next
        End If
        If Len(s) AndAlso s(0) = "+" Then s = Mid(s, 2)
        s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        Return s
    End Function
    ''' <summary>
    ''' Evaluates the expression numerically: each term is its coefficient times the variable values
    ''' raised to their exponents, and the numerator is summed and then divided by the evaluated
    ''' denominator.
    ''' </summary>
    Public Shared Shadows Function aCjo(expr As CExpresio, vvarcjos As complejos(), nomVars() As String, Optional sInd As String = "") As complejos
        Dim Res As New complejos(0.0, 0.0)
        Try
            If expr.factor IsNot Nothing Then
                For i As Integer = 0 To expr.factor.Count - 1
                    Dim fac As CFactor = CType(expr.factor(i), CFactor)
                    Dim Fcjo As New complejos(fac.coef) ' 1 + 0 *i
                    For v As Integer = 0 To fac.vars.Length - 1
                        ' CInt rounds the exponent to the nearest integer, so the power applied is
                        ' always whole.
                        Dim vexpo As Integer = CInt(fac.exp1(v))
                        If vexpo = 0 Then Continue For ' elevado a 0
                        Dim k As Integer
                        ' Names of fewer than four characters are looked up as they are; longer
                        ' names are looked up with their last two characters removed.
                        If fac.vars(v).Length < 4 Then k = Array.IndexOf(nomVars, fac.vars(v)) Else k = Array.IndexOf(nomVars, Left(fac.vars(v), Len(fac.vars(v)) - 2))
                        If vexpo = 1 Then
                            Fcjo = complejos.opMult(Fcjo, vvarcjos(k))
                        ElseIf vexpo = -1 Then
                            Fcjo = complejos.opDiv(expr.nID, Fcjo, vvarcjos(k))
                        Else
                            Dim T As complejos = complejos.opPower(0, vvarcjos(k), vexpo)
                            Fcjo = complejos.opMult(Fcjo, T)
                        End If
                    Next
                    Res = complejos.opSuma(Res, Fcjo)
                Next
            End If
            If expr.den IsNot Nothing AndAlso expr.den.Count Then
                ' The denominator list is wrapped as the numerator of a temporary expression, so
                ' the same code evaluates it.
                Dim den As New CExpresio(0, False, expr.den, Nothing, expr.vars)
                Dim cden As complejos = CExpresio.aCjo(den, vvarcjos, nomVars, "")
                If cden.esCero() Then
                    ' A zero denominator yields the large real value 1.0E+50 instead of a
                    ' division.
                    Res = New complejos(1.0E+50, 0.0)
                Else
                    Res = complejos.opDiv(0, Res, cden)
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return Res
    End Function
    ''' <summary>
    ''' Evaluates with one complex value: each term is evaluated by CFactor.aCjo, and the numerator
    ''' sum is divided by the denominator sum, with no zero check.
    ''' </summary>
    Public Shared Shadows Function aCjo(expr As CExpresio, cjo As complejos) As complejos
        Dim i As Integer
        Dim Res As New complejos(0.0, 0.0)
        If expr.factor IsNot Nothing Then
            For i = 0 To expr.factor.Count - 1
                Dim fac As CFactor = CType(expr.factor(i), CFactor)
                Res = complejos.opSuma(Res, CFactor.aCjo(fac, cjo))
            Next
        End If
        If expr.den IsNot Nothing AndAlso expr.den.Count Then
            Dim Res2 As New complejos(0.0, 0.0)
            For i = 0 To expr.den.Count - 1
                Dim fac As CFactor = CType(expr.den(i), CFactor)
                Res2 = complejos.opSuma(Res2, CFactor.aCjo(fac, cjo))
            Next
            Res = complejos.opDiv(0, Res, Res2)
        End If
        Return Res
    End Function
    '---------------------------------------------------------------------------------------
    Public Shared Function aStrDecimal(fact As ArrayList, vars() As String, HTML As Boolean) As String
        ' Same joining and sign collapsing as aStr, but each term is written by
        ' CFactor.aStrDecimal.
        Dim s As String = ""
        If fact IsNot Nothing Then
            If fact.Count = 0 Then Return s
            For i As Integer = 0 To fact.Count - 1
                Dim fac As CFactor = CType(fact(i), CFactor)
                s += "+" & fac.aStrDecimal(vars, HTML, True)
            Next
        End If
        If Len(s) AndAlso s(0) = "+" Then s = Mid(s, 2)
        s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        Return s
    End Function

    '---------------------------------------------------------------------------------------
    Public Shared Function aStr2V(A() As CExpresio, vars() As String, HTML As Boolean) As String
        Dim n As Integer = A.Length
        ' A single expression is written with the given vars and HTML setting. Several are written
        ' as a tuple "(a,b,...)", each with its own vars and without HTML, and Nothing entries are
        ' skipped.
        If n = 1 Then
            Return CExpresio.aStr2(A(0), vars, HTML)
        Else
            Dim s As String = "("   'Tipo factor no puede cambiar el signo de cada producto
            For n = 0 To A.Length - 1
                If A(n) Is Nothing Then Continue For
                s += CExpresio.aStr2(A(n), A(n).vars, False) & ","
            Next
            ' Drops the last separator; if every entry was Nothing the result is "()".
            If s.EndsWith(",") Then s = s.Substring(0, s.Length - 1)
            Return s & ")"
        End If
    End Function

    '-----------------------------------------------------------------------------------
    Public Function aStr2(HTML As Boolean) As String
        Return aStr2(Me, vars, HTML)
    End Function
    Public Shared Function aStr2(A As CExpresio, vars() As String, HTML As Boolean) As String 'interempentra terminos num por den y vice.
        Return aStr2(A, vars, HTML, 2, False)
    End Function
    ''' <summary>
    ''' factDen_o_Todo selects the output: 0 gives the numerator only, 1 the denominator only, and
    ''' any other value gives the whole fraction. condecimal switches terms to aStrDecimal.
    ''' </summary>
    Public Shared Function aStr2(A As CExpresio, vars() As String, HTML As Boolean, factDen_o_Todo As Int32, condecimal As Boolean) As String 'interempentra terminos num por den y vice.
        Dim s As String = ""
        If factDen_o_Todo = 1 Then GoTo densu 'a densu
        ' An empty numerator renders as "0" at once, even when a denominator exists.
        If A.factor Is Nothing OrElse A.factor.Count = 0 Then Return "0"
        For i As Integer = 0 To A.factor.Count - 1
            Dim fac As CFactor = CType(A.factor(i), CFactor)
            ' Terms with a zero or Nothing coefficient are skipped, which hides merged terms that
            ' cancelled out.
            If fac.coef IsNot Nothing AndAlso Not fac.coef.esCero() Then
                If condecimal Then s += "+" & fac.aStrDecimal(vars, HTML, True) Else s += "+" & fac.aStr(vars, HTML)
            End If
        Next
        s = Replace(s, "--", "+") : s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        s = Replace(s, "+ +", "++")
        If factDen_o_Todo = 0 Then GoTo pasax 'a numeradur es sense denominadur

        Dim Factor2, fdat As CFactor
densu:
        If A.den IsNot Nothing AndAlso A.den.Count Then
            If A.den.Count = 1 Then
                ' A single denominator term with no coefficient is ignored and only the numerator
                ' is returned.
                fdat = A.den(0) : If fdat.coef Is Nothing Then GoTo pasax
            End If
            If Len(s) AndAlso s(0) = "+" Then s = Mid(s, 2)
            If Len(s) = 0 AndAlso factDen_o_Todo <> 1 Then GoTo pasax
            ' The numerator is parenthesised unless it is 1, -1 or 0. Example: num x+1 over den
            ' x-1 builds "(x+1)/(x+-1)", and the final replacements give "(x+1)/(x-1)".
            If s <> "1" AndAlso s <> "-1" AndAlso s <> "0" Then s = "(" & s & ")"
            '---------------
            Dim sD As String = ""
            For i As Integer = 0 To A.den.Count - 1
                Factor2 = CType(A.den(i), CFactor)
                If condecimal Then sD += "+" & Factor2.aStrDecimal(vars, HTML, True) Else sD += "+" & Factor2.aStr(vars, HTML)
            Next
            If Len(sD) AndAlso sD(0) = "+" Then sD = Mid(sD, 2)
            ' In denominator-only mode the numerator text is discarded; "1" as denominator is
            ' omitted and "-1" negates the numerator.
            If factDen_o_Todo = 1 Then
                s = sD
            ElseIf sD = "1" Then
            ElseIf sD = "-1" Then
                s = Replace("-" & s, "--", "+")
            Else
                s += "/(" & sD & ")"
            End If
        End If
pasax:
        ' An empty result, such as mode 1 with no denominator, becomes "0".
        If Len(s) = 0 Then s = "0" Else If s(0) = "+" Then s = Mid(s, 2)
        s = Replace(s, "- -", "+") : s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        s = Replace(s, "+ +", "+")
        Return s
    End Function
    Public Function aStr3(HTML As Boolean, bNumerador As Boolean, condecimal As Boolean) As String 'interempentra terminos num por den y vice.
        Dim s As String = ""
        Dim targ As ArrayList
        ' Renders one side only, chosen by bNumerador, with no parentheses or division; an empty
        ' or Nothing side gives "0".
        If bNumerador Then targ = factor Else targ = den
        If targ Is Nothing OrElse targ.Count = 0 Then Return "0"
        For i As Integer = 0 To targ.Count - 1
            Dim fac As CFactor = CType(targ(i), CFactor)
            If fac.coef IsNot Nothing AndAlso Not fac.coef.esCero() Then
                If condecimal Then s += "+" & fac.aStrDecimal(vars, HTML, True) Else s += "+" & fac.aStr(vars, HTML)
            End If
        Next
        s = Replace(s, "--", "+") : s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        s = Replace(s, "+ +", "++")
        If Len(s) = 0 Then s = "0" Else If s(0) = "+" Then s = Mid(s, 2)
        s = Replace(s, "- -", "+") : s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        s = Replace(s, "+ +", "+")
        Return s
    End Function

    'To make invisible divisions
    Public Shared Function aStrTodo(A As CExpresio, vars() As String, HTML As Boolean) As String
        Return aStrTodo(A, vars, HTML, 2, False)
    End Function 'interempentra terminos num por den y vice.
    ''' <summary>
    ''' Like aStr2, but terms are written with CFactor.aStrTodo. Any denominator is always written
    ''' as "(num)/(den)", even when it is 1 or -1.
    ''' </summary>
    Public Shared Function aStrTodo(A As CExpresio, vars() As String, HTML As Boolean, factDen_o_Todo As Int32, condecimal As Boolean) As String 'interempentra terminos num por den y vice.
        Dim s As String = ""
        If factDen_o_Todo = 1 Then GoTo densu
        ' Unlike aStr2, an empty numerator continues as "0", so a denominator still gives
        ' "(0)/(...)".
        If A.factor Is Nothing OrElse A.factor.Count = 0 Then
            s = "0"
        Else
            For i As Integer = 0 To A.factor.Count - 1
                Dim fac As CFactor = CType(A.factor(i), CFactor)
                If fac.coef IsNot Nothing AndAlso Not fac.coef.esCero() Then
                    If condecimal Then s += "+" & fac.aStrTodo(vars, HTML, True) Else s += "+" & fac.aStrTodo(vars, HTML)
                End If
            Next
            s = Replace(s, "--", "+") : s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
            s = Replace(s, "+ +", "++")
        End If
        If factDen_o_Todo = 0 Then GoTo pasax

        Dim Factor2, fdat As CFactor
densu:
        If A.den IsNot Nothing AndAlso A.den.Count Then
            If A.den.Count = 1 Then
                fdat = A.den(0) : If fdat.coef Is Nothing Then GoTo pasax
            End If
            If Len(s) AndAlso s(0) = "+" Then s = Mid(s, 2)
            If Len(s) = 0 AndAlso factDen_o_Todo <> 1 Then GoTo pasax
            s = "(" & s & ")" & "/("
            '---------------
            Dim sD As String = ""
            For i As Integer = 0 To A.den.Count - 1
                Factor2 = CType(A.den(i), CFactor)
                If condecimal Then sD += "+" & Factor2.aStrTodo(vars, HTML, True) Else sD += "+" & Factor2.aStrTodo(vars, HTML)
            Next
            If Len(sD) AndAlso sD(0) = "+" Then sD = Mid(sD, 2)
            ' Mode 1 returns only the denominator text; otherwise the closing parenthesis
            ' completes the "/(" added above.
            If factDen_o_Todo = 1 Then s = sD Else s += sD & ")"
        End If
pasax:
        If Len(s) = 0 Then s = "0" Else If s(0) = "+" Then s = Mid(s, 2)
        s = Replace(s, "+-", "-") : s = Replace(s, "-+", "-") : s = Replace(s, "++", "+")
        s = Replace(s, "+ +", "+")
        Return s
    End Function
    '------------------------------------------------------------------------------------------opMultBO
    Public Shared Function opMultBO(v() As Double, vb() As Double) As Double() ' Estructura : reales
        Dim n As Integer = v.Length - 1       ' grado del numerador
        Dim db As Integer = vb.Length - 1     ' grado del denominador buscado - 1 (grado del divisor)
        Dim c(n + db) As Double      ' r(numerador)  = c(p(numerador) -1) = c(deg(p)) "+1 cof"   ' denominador db + 1
        Dim i, j, k, k1 As Integer    ' z es de 0 a deg(p) - deg(divisor seleccionado)
        Dim k2 As Double

        k1 = 0
        For i = 0 To n + db
            ' k1 is always 0 here, so each c(i) starts from zero.
            k2 = k1 : k1 = 0
            k = i : If k > n Then k = n
            For j = 0 To k
                For z As Integer = 0 To db
                    If j + z = i Then
                        Try
                            k2 += v(j) * vb(z)
                        Catch ex As Exception
                            ' A failed product is logged and left out of the sum rather than
                            ' stopping the multiplication.
                            dlg_Log.logfile(ex, "")
                        End Try
                    End If
                    If j > i AndAlso z > i Then Exit For
                    If z > i Then Exit For
                Next
            Next
            c(i) = k2
        Next
        Return c
    End Function

    ' si "bNumerator" indica numerador al efecto de la ordenación y si no ,el denominador
    Public Sub sortByExponent(Optional bNumerator As Boolean = True)
        ' put the higher exponent first.
        Dim l As ArrayList = IIf(bNumerator, factor, den)
up:
        Dim exp0(l.Count - 1) As Int32, f(l.Count - 1) As CFactor, cd As myComparer = New myComparer
        For i As Int32 = 0 To l.Count - 1
            Dim LfacI As CFactor = l(i)
            ' Zero-coefficient terms are removed, and the scan restarts from the top with arrays
            ' sized to the new count.
            If LfacI.coef.esCero Then
                l.RemoveAt(i) : GoTo up
            End If
            ' The sort key is the exponent of the first variable only; each term is replaced by a
            ' new copy, so references held elsewhere no longer point into the list.
            exp0(i) = LfacI.exp1(0) : f(i) = New CFactor(LfacI)
        Next
        If l.Count Then
            ' Sorting ascending by that exponent and reversing gives the highest exponent first;
            ' Array.Sort is not stable, so the order of equal keys is not fixed.
            Array.Sort(exp0, f) : Array.Reverse(f)

            l.Clear() : l.AddRange(f)
        Else
            l.Clear()
        End If
    End Sub

    '--------------------------------------------------------------
    Public Class myComparerFactor
        Implements IComparer
        Dim vars() As String
        Sub New(vars() As String)
            Me.vars = vars
        End Sub
        ''' <summary>
        ''' Orders terms by their text with the coefficient forced to 1, so terms with the same
        ''' variables and exponents compare equal whatever their coefficients.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim fact1 As CFactor = CType(x, CFactor)
                Dim fact2 As CFactor = CType(y, CFactor)
                Dim f1 As New CFactor(fact1.nID, fact1, vars) : f1.isSort = True : f1.coef = New complejos(1.0, 0.0)
                Dim f2 As New CFactor(fact2.nID, fact2, vars) : f2.isSort = True : f2.coef = New complejos(1.0, 0.0)
                ' Chr(255) is appended to both strings, so a term whose text is a prefix of
                ' another, such as x against x^2, sorts after it.
                Dim s1 As String = f1.aStr(vars, False) & Chr(255)
                Dim s2 As String = f2.aStr(vars, False) & Chr(255)
                ' With "^" turned into a space, which sorts before letters and digits, "x^2"
                ' becomes "x 2" and precedes "xy".
                s1 = Replace(s1, "^", " ")
                s2 = Replace(s2, "^", " ")
                If s1 > s2 Then Return 1
                If s1 < s2 Then Return -1
                Return 0 'iguales
            Catch ex As Exception
                ' After logging, the function returns the default 0, so a pair that fails to
                ' convert counts as equal.
                dlg_Log.logfile(ex, "")
            End Try
        End Function
    End Class

    '----------------------------------------------------------------------------
    Public Class myComparer
        Implements IComparer
        ''' <summary>
        ''' Compares Integer arrays element by element: Nothing sorts first, and when one array is a
        ''' prefix of the other, the shorter one sorts first.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Try
                Dim x1() As Integer = CType(x, Integer())
                Dim y1() As Integer = CType(y, Integer())
                If y1 Is Nothing Then Return 1
                If x1 Is Nothing Then Return -1
                Dim i As Integer
                For i = 0 To Math.Min(x1.Length, y1.Length) - 1
                    If x1(i) < y1(i) Then Return -1
                    If x1(i) > y1(i) Then Return 1
                Next
                If x1.Length < y1.Length Then Return -1
                If x1.Length > y1.Length Then Return 1
                Return 0 ' iguales
            Catch ex As Exception
                ' After logging, the default 0 is returned, so a failed comparison counts as
                ' equal.
                dlg_Log.logfile(ex, "")
            End Try
        End Function
    End Class
End Class

End Namespace
