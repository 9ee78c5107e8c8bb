' Evaluates a formula symbolically by recursive descent over the tokens conforma produces:
' expresio handles + and -, terme handles * and /, expoFactorial handles !, % and ^, and factor
' reads numbers, variables, comma-separated vectors and precomputed values. NuevoVerbose first
' reduces each bracket group. It keeps the group's value in vExpr at the group's first inner
' token, rewrites that token as text, and then evaluates the whole row. The parse methods share a
' ByRef cursor, the bounds ini and fin, the token row vEqFactor and the flag retNecesitaAprox,
' which any level sets to stop and return early. Shared helpers reformat, divide and check
' formulas.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace WinDipoles
Public Class formulas2
    ''' <summary>
    ''' Fixed en-US culture for parsing and formatting numbers, so the decimal separator is "."
    ''' whatever the machine's culture is.
    ''' </summary>
    Private Shared us As System.Globalization.CultureInfo = New System.Globalization.CultureInfo("en-US", False)

    ''' <summary>
    ''' First error message per nID, shared by all instances. The catch blocks of expresio, terme,
    ''' expresioend and factor(String) store the first message for an nID here. Every later error
    ''' with that nID is rethrown with this stored text, so nID must lie between 0 and 9999.
    ''' </summary>
    Private Shared errMsg(9999) As String

    ''' <summary>
    ''' Variable names in slot order. A name's index here is the slot factor(String) sets to 1, and
    ''' AddVars only appends, so existing slots never move.
    ''' </summary>
    Private vars() As String
    Public eq As String
    Dim eqLw As String
    Private al As New ArrayList
    ''' <summary>
    ''' Rounding switch passed to sums and to formatting; the evaluating constructors copy it from
    ''' retRedondeix.
    ''' </summary>
    Public redondeix As Boolean
    ''' <summary>
    ''' The result when the formula evaluates to one expression. It stays Nothing for a vector
    ''' result or when symbolic work was abandoned, and NuevoVerbose then sets retNecesitaAprox.
    ''' </summary>
    Public ret As CExpresio
    ''' <summary>
    ''' All results of the final pass; more than one element means the formula was a comma-separated
    ''' vector.
    ''' </summary>
    Public retV() As CExpresio
    Public retEq As String
    ''' <summary>
    ''' Full text of the result from aStrTodo, always formatted without rounding.
    ''' </summary>
    Public retEqTodo As String
    Public retEqRounding As String
    ''' <summary>
    ''' HTML form of the result, filled by expresioend unless esUnNumero is set.
    ''' </summary>
    Public retHTML As String
    Public retSimple As String
    Public retSimple2 As String
    Public retSimpleHTML As String
    Public retResto As String
    Private irV As Integer = 0
    Public retVars As String()

    ''' <summary>
    ''' Set by NuevoVerbose to True when the final pass returns more than one element.
    ''' </summary>
    Public retIsVectorOld As Boolean = False
    Public retWasVectorOld As Boolean = False
    ''' <summary>
    ''' Filled by termePotencia's error path with one message in English, Spanish and Catalan.
    ''' </summary>
    Public err As String = ""

    Private Shared buscarV As String() = New String(2) {}

    ''' <summary>
    ''' Function names the patterns below recognise; "sec" appears twice. Every name in this list
    ''' has a case in both operar overloads.
    ''' </summary>
    Public Shared fns() As String = {"abs", "log2", "atan", "cosh", "acos", "log10", "log",
                                       "pi", "re", "im", "norm", "conj", "sinh", "asin",
                                      "sqrt", "tanh", "tan", "sin", "cos", "exp", "sec", "floor",
                                      "round",
                                       "sqr", "mod", "e", "ln", "cot", "csc", "sec"}
    ''' <summary>
    ''' Joins the names with "\()|(", giving "abs\()|(log2\()|..."; once patron wraps this in an
    ''' outer group, every name except the last becomes a "name(" alternative.
    ''' </summary>
    Public Shared sfns As String = String.Join("\()|(", fns)
    ''' <summary>
    ''' Plain alternation of the names, with no bracket required after them.
    ''' </summary>
    Public Shared sfns2 As String = String.Join("|", fns)
    ''' <summary>
    ''' Characters and sequences to normalise. It has 26 alternatives, the same count as the entries
    ''' of sustB, so each one can be paired with its replacement by position.
    ''' </summary>
    Public Shared buscar As String = "\t|÷|\–|\-\-|\+\-|\+\+|\xBC|\xBD|\xBE|\xB2|\xB3|\-\x2E|\x2B\x2E|ln\x28|\r|\n|\[|]|\{|}|\-|\u2212|\u00D7|·|\u03C0|:"
    Public Shared sustB() As String = {"", "/", "-", "+", "-", "+", "(1/4)", "(1/2)", "(3/4)", "^2", "^3",
                                        "-0.", "+0.", "log(", "", "", "(", ")", "(", ")", "-", "-", "*", "*", "(PI)", "/"}

    ''' <summary>
    ''' Polynomial series for exp, sin and cos, with tan, sinh and cosh defined from them. Each
    ''' entry has the form "name(x)=body" and entries are separated by ";".
    ''' </summary>
    Public Shared expFnAprox As String = "exp(x)=1+x+x^2/2+x^3/6+x^4/24+x^5/120+x^6/720;sin(x)=x-x^3/6+x^5/120-x^7/5040;cos(x)=1-x^2/2+x^4/24-x^6/720;tan(x)=sin(x)/cos(x);sinh(x)=(exp(x)-exp(-x))/2;cosh(x)=(exp(x)+exp(-x))/2;"
    ''' <summary>
    ''' Token pattern: a "name(" function opener, the constant e, an arithmetic operator or a
    ''' bracket.
    ''' </summary>
    Private Shared patron As String = "(" & sfns & "|e|\-|\+|\*|\/|\^|\%|\!|\)|\()"

    ''' <summary>
    ''' Offset set by the retCoef getter: coefficient k belongs to exponent k - retBase.
    ''' </summary>
    Public retBase As Integer
    Public retBaseDen As Integer
    Private VCoef() As complejos
    Private VCoefDen() As complejos

    ''' <summary>
    ''' Exponent limit. retCoef and retCoefDen clamp a term's exponent to it, and termePotencia
    ''' refuses a power when the term count times the exponent exceeds it.
    ''' </summary>
    Private Const sumaCoef As Integer = 200
    Private Const iniFn As Integer = 126

    'Flags internos
    Public retNecesitaAprox As Boolean
    Public retRedondeix As Boolean
    ''' <summary>
    ''' The first constructor sets at most one of these flags from its tipoUsoFormulas2 argument.
    ''' </summary>
    Public conformar As Boolean
    Public conformar2 As Boolean
    Public conformar3 As Boolean
    Public conformar4 As Boolean
    ''' <summary>
    ''' When set, expresioend stops after retEqTodo and leaves retHTML and puntoCjo unchanged.
    ''' </summary>
    Public esUnNumero As Boolean


    Public usaArroba As Boolean
    Public nivel As Integer = 0
    Public valorEnPtoCjo As Boolean
    Public usaUCase As Boolean
    ''' <summary>
    ''' When not Nothing, NuevoVerbose replaces every variable token with this value, and
    ''' expresioend then overwrites it with the numeric result.
    ''' </summary>
    Public puntoCjo As complejos = Nothing


    Private Shared sender0 As CSender = New CSender(0, False)
    Private sender1 As CSender
    Public Shared zero As PrecisOld = New PrecisOld(sender0, 0D)

    Private Shared lenfnsExtra As Integer

    ''' <summary>
    ''' Identifier passed to message lookups and helper constructors; it is also the index into
    ''' errMsg.
    ''' </summary>
    Public nID As Integer

#Region "variables tmp para la rutina expresio, sólo visibles desde las subrutinas del expresio"

    Private pat As String
    Private e1b() As String
    Private ie As Integer
    ''' <summary>
    ''' Token row the parse methods read. For each group, NuevoVerbose fills it with only that
    ''' group's tokens, and later with the whole reduced row.
    ''' </summary>
    Public vEqFactor() As String
    ''' <summary>
    ''' Precomputed results indexed by token position. NuevoVerbose stores each bracket group's
    ''' value at the group's first inner token, and factor returns it when the cursor reaches that
    ''' slot instead of parsing the token text.
    ''' </summary>
    Private vExpr(-1)() As CExpresio
    ''' <summary>
    ''' Token range of the current parse: the parse methods read tokens only while the cursor is
    ''' below fin.
    ''' </summary>
    Private ini As Integer
    Private fin As Integer
    ''' <summary>
    ''' Token list of the input. NuevoVerbose overwrites its vEqFactor entries as groups are
    ''' reduced.
    ''' </summary>
    Public cnf As conforma
    Public iC As Integer
    Private iClr As Integer
    Private esFinTrat As Boolean = False
#End Region


#Region "variables para el verbose"
    ''' <summary>
    ''' Current token row of the verbose trace. It is updated after each step, so the next step
    ''' starts from the reduced form.
    ''' </summary>
    Private Verb(-1) As String
    ''' <summary>
    ''' One row per step, taken before the reduction, with the span about to be reduced wrapped in
    ''' "&lt;&gt;" and "&lt;/&gt;".
    ''' </summary>
    Private Verb0(-1)() As String
    ''' <summary>
    ''' One row per step, taken after the reduction, with the span replaced by its result and
    ''' wrapped the same way.
    ''' </summary>
    Private Verb2(-1)() As String
    Public doVerbose As Boolean = False
    Public retVerb() As String = {}
    Public retVerb2() As String = {}

    ''' <summary>
    ''' Number of recorded steps. preVerbose copies the tokens into Verb only while this is 0.
    ''' </summary>
    Public iVerb As Integer = 0
#End Region

    Private eqOrig As String
    ''' <summary>
    ''' Parses the formula and collects its variables without evaluating it: ret stays Nothing and
    ''' retEq is the token list joined without separators. The variables passed in come first,
    ''' followed by those conforma finds, in order.
    ''' </summary>
    Public Sub New(nID As Integer, equacio As String, vars() As String, tipoUso As tipoUsoFormulas2)
        Select Case tipoUso
            Case tipoUsoFormulas2.usaArroba
                usaArroba = True
            Case tipoUsoFormulas2.conformar
                conformar = True
            Case tipoUsoFormulas2.conformar2
                conformar2 = True
            Case tipoUsoFormulas2.conformar3
                conformar3 = True
            Case tipoUsoFormulas2.conformar4
                conformar4 = True
        End Select


        ' AddVars needs a non-null array, so Nothing becomes empty.
        If vars Is Nothing Then
            vars = New String() {}
        End If
        AddVars(vars)

        Dim cnf As New conforma(Me, equacio)
        eq = cnf.retFormal
        vEqFactor = cnf.vEqFactor
        AddVars(cnf.retVars)

        retVars = Me.vars

        retEq = Join(vEqFactor, "")

    End Sub
    ''' <summary>
    ''' vars is still Nothing when this constructor runs, so NuevoVerbose starts from an empty
    ''' variable list.
    ''' </summary>
    Public Sub New(nID As Integer, equacio As String, retRedondeix As Boolean)
        Me.retRedondeix = retRedondeix
        redondeix = retRedondeix
        NuevoVerbose(nID, equacio, vars)
    End Sub
    Public Sub New(nID As Integer, equacio As String, vars() As String, retRedondeix As Boolean, doVerbose As Boolean)
        Me.retRedondeix = retRedondeix
        redondeix = retRedondeix
        Me.doVerbose = doVerbose
        NuevoVerbose(nID, equacio, vars)
    End Sub
    ''' <summary>
    ''' ctsDefs goes to conforma both for the formula and for any complex intermediate result text.
    ''' </summary>
    Public Sub New(nID As Integer, equacio As String, ctsDefs()() As String, retRedondeix As Boolean)
        Me.retRedondeix = retRedondeix
        redondeix = retRedondeix
        NuevoVerbose(nID, equacio, ctsDefs)
    End Sub
    ''' <summary>
    ''' Evaluates with every variable replaced by ptoCjo and rounding off; after the call, puntoCjo
    ''' holds the numeric result.
    ''' </summary>
    Public Sub New(nID As Integer, equacio As String, ptoCjo As complejos) 'punto conjugado
        Me.retRedondeix = False
        redondeix = False
        Me.puntoCjo = ptoCjo
        NuevoVerbose(nID, equacio, vars)
    End Sub
    ''' <summary>
    ''' Sets the variable list, then evaluates with no constant definitions.
    ''' </summary>
    Public Sub NuevoVerbose(nID As Integer, eq As String, vars() As String)
        Dim _ctsDefs(-1)() As String
        Me.vars = vars
        NuevoVerbose(nID, eq, _ctsDefs)
    End Sub
    ''' <summary>
    ''' Each bracket group is reduced first. Its inner tokens are copied into an otherwise empty
    ''' vEqFactor, so expresio, bounded by ini and fin, sees only that group. The result is kept in
    ''' vExpr, its text replaces the group's first inner token, and the group's other tokens are
    ''' blanked. Example: the tokens 2 * ( 3 + 4 ) with a group from 2 to 6 become 2, *, "", "(7)",
    ''' "", "", "". The final pass then reads 7 from vExpr(3).
    ''' </summary>
    Public Sub NuevoVerbose(nID As Integer, equacio As String, ctsDefs()() As String)
        Try
            eqOrig = equacio

            Me.nID = nID
            sender1 = New CSender(nID, False)
            If Me.vars Is Nothing Then
                vars = New String() {}
            End If
            Me.vars = vars


            cnf = New conforma(Me, equacio, ctsDefs)
            eq = cnf.retFormal
            Dim i As Integer
            ' Variable tokens become literal complex numbers, so the evaluation yields one value
            ' at the point puntoCjo.
            If Me.puntoCjo IsNot Nothing Then
                For i = 0 To cnf.vEqFactorType.Length - 1
                    If cnf.vEqFactorType(i) = enumvEqFactorType.var Then
                        cnf.vEqFactor(i) = puntoCjo.aStr(nID, False)
                        cnf.vEqFactorType(i) = enumvEqFactorType.iComplexOld
                    End If
                Next
            End If

            Me.retNecesitaAprox = False


            AddVars(cnf.retVars)

            ' One vExpr slot per token, so reduced groups can be looked up by position.
            ReDim vExpr(cnf.vEqFactor.Length - 1)

            For i = 0 To cnf.retVal1.Length - 1

                Me.ini = cnf.retVal1(i)
                Me.fin = cnf.retVal2(i)
                Dim esMenosUnario As Boolean = False
                ' A group written as "(-(...))" is a negated group. Its values are negated below,
                ' and the "-" token becomes "+" so the sign is not applied twice.
                If ini > 1 AndAlso cnf.vEqFactor(ini - 1) = "-" AndAlso cnf.vEqFactor(ini - 2) = "(" Then
                    esMenosUnario = True
                End If

                Dim iIni As Integer = ini
                If i = cnf.retVal1.Length - 1 Then
                    esFinTrat = True
                End If

                ' retVal1 and retVal2 hold the bracket positions. ini and fin are narrowed to the
                ' tokens between them, and iLoc, the first inner token, is where the group's
                ' result is stored.
                Dim iniLim As Integer = ini
                ini += 1
                Dim finLim As Integer = fin
                fin -= 1
                Dim iLoc As Integer = ini

                ' Only the group's own tokens are copied; every other slot stays Nothing, which
                ' the parse methods skip like an empty token.
                ReDim vEqFactor(cnf.vEqFactor.Length - 1)
                Array.Clear(vEqFactor, 0, vEqFactor.Length)
                Array.Copy(cnf.vEqFactor, ini, vEqFactor, ini, fin - ini + 1)

                Me.iC = Me.ini
                ' vExpr is grown when iLoc lies past its end.
                If iLoc >= vExpr.Length Then ReDim Preserve vExpr(iLoc)
                vExpr(iLoc) = Me.expresio(Me.iC)
                If esMenosUnario AndAlso vExpr(iLoc) IsNot Nothing Then
                    For j As Integer = 0 To vExpr(iLoc).Length - 1
                        If vExpr(iLoc)(j) IsNot Nothing Then vExpr(iLoc)(j).opChSgn()
                    Next
                    cnf.vEqFactor(iIni - 1) = "+"
                    vEqFactor(iIni - 1) = "+"
                    esMenosUnario = False
                End If

                ' Symbolic evaluation was abandoned inside the group, so the remaining groups and
                ' the final pass are skipped.
                If Me.retNecesitaAprox Then
                    Exit For
                End If

                ' The group's value, as bracketed text, replaces its first inner token;
                ' altresFuncions reads this text when the group is a function argument.
                Dim t2 As String = CExpresio.aStr2V(vExpr(iLoc), vars, False)
                If InStr(t2, "i") <> 0 AndAlso Len(t2) > 1 Then
                    Dim mcnf As New conforma(Me, t2, ctsDefs)
                    If mcnf.vEqFactor.Length > 2 Then
                        cnf.vEqFactor(iLoc) = "(" & t2 & ")"
                    Else
                        cnf.vEqFactor(iLoc) = "(" + t2 + ")"
                    End If
                Else
                    cnf.vEqFactor(iLoc) = "(" + t2 + ")"
                End If


                ' For a function argument, ini moves back to the token before the opening bracket,
                ' which is the function name. The updated tokens are copied into vEqFactor so that
                ' altresFuncions sees the argument text. Its result then replaces the name token,
                ' which becomes iLoc.
                If cnf.retIsFn(i) = 1 Then
                    ini -= 2
                    Array.Copy(cnf.vEqFactor, vEqFactor, cnf.vEqFactor.Length)
                    Dim i0 As Integer = ini
                    ReDim Preserve vExpr(ini)(0)
                    preVerbose(ini, fin)
                    vExpr(ini)(0) = Me.altresFuncions(i0)
                    cnf.vEqFactor(ini) = CExpresio.aStr2(vExpr(ini)(0), vars, False)
                    iLoc = ini
                    postVerbose(vExpr(ini)(0), ini, fin, "")
                End If


                ' Blanks every token of the group except iLoc, including the brackets and any
                ' function name. A value text longer than four characters that is wrapped in
                ' doubled brackets loses one pair, so "((x+1))" becomes "(x+1)".
                For j As Integer = Math.Min(ini, iniLim) To Math.Max(fin, finLim)
                    If j <> iLoc Then
                        cnf.vEqFactor(j) = ""
                    ElseIf cnf.vEqFactor(j).Length > 4 Then
                        Dim sef2 As String = cnf.vEqFactor(j)
                        If Mid(sef2, 1, 2) = "((" AndAlso Mid(sef2, Len(sef2) - 1) = "))" Then
                            cnf.vEqFactor(j) = Mid(sef2, 2, Len(sef2) - 2)
                        End If
                    End If
                Next

            Next


            ' Final pass over the whole row with fin at its full length; factor finds each reduced
            ' group in vExpr.
            ReDim vEqFactor(cnf.vEqFactor.Length - 1)
            Array.Copy(cnf.vEqFactor, vEqFactor, cnf.vEqFactor.Length)

            If Not Me.retNecesitaAprox Then
                Me.ini = 0
                Me.fin = vEqFactor.Length
                Me.iC = 0
                If vExpr(0) Is Nothing Then
                    Me.retV = Me.expresio(Me.iC)
                Else
                    Me.retV = Me.expresio(Me.iC)
                End If

                If Me.retNecesitaAprox Then
                    GoTo finCnf0
                End If

                ' cnf.vEqFactor is cleared and reused to hold the result text.
                Array.Clear(cnf.vEqFactor, 0, cnf.vEqFactor.Length)

                ' A single result is finished by expresioend, which sets retEq and the other text
                ' forms.
                If Me.retV.Length = 1 Then
                    retIsVectorOld = False
                    Me.ret = Me.retV(0)
                    cnf.vEqFactor(0) = CExpresio.aStr2(ret, ret.vars, False)
                    Me.expresioend(ret)
                Else
                    ' A vector result is written as "(", element, ",", ..., ")" and joined with
                    ' spaces. For three elements, slots 0 to 6 hold ( e0 , e1 , e2 ) and the array
                    ' is cut to 7 entries.
                    retIsVectorOld = True
                    cnf.vEqFactor(0) = "("
                    For i = 0 To Me.retV.Length - 2
                        cnf.vEqFactor(i * 2 + 1) = CExpresio.aStr2(Me.retV(i), retV(i).vars, False)
                        cnf.vEqFactor(i * 2 + 2) = ","
                    Next
                    cnf.vEqFactor(retV.Length * 2 - 1) = CExpresio.aStr2(retV(i), retV(i).vars, False)
                    cnf.vEqFactor(retV.Length * 2) = ")"
                    ReDim Preserve cnf.vEqFactor(Me.retV.Length * 2)

                    retEq = Join(cnf.vEqFactor, " ")
                End If

            End If


finCnf0:

            ' ret is still Nothing when the final pass was skipped or the result is a vector; both
            ' cases end with retNecesitaAprox set.
            If Me.ret Is Nothing Then
                Me.retNecesitaAprox = True 'para que compute con puntos
            End If
            vEqFactor = cnf.vEqFactor
            retVars = vars
        Catch ex As Exception
            ' Failures are logged and rethrown unchanged.
            dlg_Log.logfile(ex, "")
            Dim errStackTrace As String = ex.ToString
            Dim errMessage As String = errStackTrace

            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Additive level. It reads a term with terme, then, while the cursor is below fin, adds or
    ''' subtracts further terms element by element. iCg is ByRef, so the caller's cursor ends after
    ''' the last token read. Tokens are dispatched on their first character. Empty tokens are
    ''' skipped, and a token starting with "e", or any other unexpected token, raises an error
    ''' naming the token and its character code.
    ''' </summary>
    Public Function expresio(ByRef iCg As Integer) As CExpresio()
        Dim iniCg As Integer = iCg
        If iCg = 36 Then
            iniCg = iCg
        End If
        Dim ret(0) As CExpresio
        Try
            Dim e2(0) As CExpresio 'expresion de retorno

            ' Sums loop over the elements of the new term, so ret needs at least as many elements
            ' as each term that follows.
            ret = terme(iCg)
            If Me.retNecesitaAprox Then
                Return ret
            End If
            Dim aux As Boolean = False 'indica si se ha hecho alguna suma o resta

            While iCg < Me.fin

                ' CChar takes the token's first character; an empty or Nothing token gives
                ' ChrW(0), which the case below skips.
                Select Case CChar(vEqFactor(iCg))

                    Case "+"c
                        iCg += 1
                        Try
                            e2 = terme(iCg)
                            If Me.retNecesitaAprox Then
                                Return ret
                            End If
                        Catch ex As Exception
                            dlg_Log.logfile(ex, "")
                            If InStr(ex.Message, "(Err.") <> 0 Then
                                Throw ex
                            End If
                            Throw New Exception(messages.msg(nID, 2))
                        End Try
                        ' The step is recorded from iniCg, the start of this sum, to the current
                        ' cursor.
                        Me.preVerbose(iniCg, iCg)
                        For i As Integer = 0 To e2.Length - 1
                            ret(i).opSuma(e2(i), vars, redondeix)
                        Next

                        Me.postVerbose(ret(0), iniCg, iCg, "")
                        aux = True

                    Case "-"c
                        iCg += 1

                        Try
                            e2 = terme(iCg)
                            If Me.retNecesitaAprox Then
                                Return ret
                            End If

                        Catch ex As Exception
                            dlg_Log.logfile(ex, "")
                            If InStr(ex.Message, "(Err.") <> 0 Then
                                Throw New Exception(ex.Message)
                            End If
                            Throw New Exception(messages.msg(nID, 2))
                        End Try
                        Me.preVerbose(iniCg, iCg)

                        For i As Integer = 0 To e2.Length - 1
                            ' Subtraction is each element's negation followed by an addition.
                            e2(i).opChSgn()
                            ret(i).opSuma(e2(i), vars, redondeix)
                        Next
                        Me.postVerbose(ret(0), iniCg, iCg, "")

                        aux = True
                    Case "e"c
                        Throw New Exception(messages.msg(nID, 5) & "<br>" & messages.msg(nID, 7))
                    Case ChrW(0)
                        While iCg < Me.fin AndAlso vEqFactor(iCg) = ""
                            iCg += 1
                        End While
                    Case Else

                        Throw New Exception(messages.msg(nID, 5) & "<br>" &
                        Replace(Replace(messages.msg(nID, 15), "@@", vEqFactor(iCg)), "##", Asc(vEqFactor(iCg)).ToString))
                End Select

                If Me.retNecesitaAprox Then
                    Return ret
                End If
            End While


            Return ret

        Catch ex As Exception
            ' The error is rethrown as the message already cached in errMsg for this nID. If none
            ' is cached yet, this message is rethrown and becomes the cached one.
            dlg_Log.logfile(ex, "")

            Dim errMessage As String = ex.Message
            Dim algo As String = errMessage
            If Len(errMsg(nID)) <> 0 Then
                Throw New Exception(errMsg(nID))
            Else
                errMsg(nID) = errMessage
                Throw New Exception(errMessage)
            End If

        End Try

    End Function
    ''' <summary>
    ''' Records the state before reducing tokens iOld to iCur-1. It appends a row to both Verb0 and
    ''' Verb2, copied from Verb, and wraps the span in the Verb0 row with "&lt;&gt;" and
    ''' "&lt;/&gt;". Does nothing unless doVerbose is set, or after symbolic work was abandoned.
    ''' </summary>
    Public Sub preVerbose(ByVal iOld As Integer, ByVal iCur As Integer)

        If Not Me.doVerbose Then Exit Sub
        If Me.retNecesitaAprox Then Exit Sub
        ' The first step takes the current token list as its starting row.
        If iVerb = 0 Then
            ReDim Verb(cnf.vEqFactor.Length - 1)
            Array.Copy(cnf.vEqFactor, Verb, Verb.Length)
        End If

        ReDim Preserve Verb0(iVerb)
        ReDim Preserve Verb2(iVerb)
        ReDim Verb0(iVerb)(Verb.Length - 1)
        ReDim Verb2(iVerb)(Verb.Length - 1)
        Array.Copy(Verb, Verb0(iVerb), Verb.Length)
        Array.Copy(Verb, Verb2(iVerb), Verb.Length)

        Dim nAp As Integer = 0
        Dim nCe As Integer = 0
        For i = iOld To iCur - 1
            If Verb0(iVerb)(i) = "(" Then nAp += 1
            If Verb0(iVerb)(i) = ")" Then nCe += 1
        Next
        Verb0(iVerb)(iOld) = "<>" & Verb0(iVerb)(iOld)
        ' If the span opens more brackets than it closes, its end is pushed right until the counts
        ' balance. For example, a span "(", "2", "+" is extended past the next ")" before it is
        ' marked.
        While nAp > nCe
            If Verb0(iVerb)(iCur) = "(" Then nAp += 1
            If Verb0(iVerb)(iCur) = ")" Then nCe += 1
            iCur += 1
        End While
        Verb0(iVerb)(iCur - 1) &= "</>"
    End Sub

    ''' <summary>
    ''' Writes the result of the step begun by preVerbose into row Verb2(iVerb). Tokens after iOld
    ''' in the span are blanked, the result text goes at iOld, and extra closing brackets are
    ''' blanked until the counts balance. The row is copied into Verb for the next step, then
    ''' marked, and iVerb moves on. iOld is ByRef: when a negative result follows a "-" token, the
    ''' signs merge, and the caller's start index moves back to the "-" slot.
    ''' </summary>
    Public Sub postVerbose(R As CExpresio, ByRef iOld As Integer, ByVal iCur As Integer, Optional sExpresion As String = "")
        If Not Me.doVerbose Then Exit Sub

        If Me.retNecesitaAprox Then Exit Sub
        Dim nAp As Integer
        Dim nCe As Integer
        For i = iOld To iCur - 1
            If Verb2(iVerb)(i) = "(" Then nAp += 1
            If Verb2(iVerb)(i) = ")" Then nCe += 1
        Next

        For i = iOld + 1 To iCur - 1
            Verb2(iVerb)(i) = ""
        Next

        Dim sr As String = ""
        ' A supplied sExpresion, such as the product text of a factorial, is shown instead of the
        ' formatted result.
        If Len(sExpresion) <> 0 Then
            sr = sExpresion
        Else
            sr = CExpresio.aStr2(R, Me.vars, False, 2, redondeix)
        End If

        ' A non-numeric result with a sign after its first character is bracketed, so "x-1"
        ' becomes "(x-1)" and reads as one operand.
        If IsNumeric(sr) Then

        ElseIf Len(sr) > 1 AndAlso Regex.IsMatch(Mid(sr, 2), "[-+]") Then
            sr = "(" & sr & ")"
        End If
        ' Trace: tokens 5, -, "" with result "-3" at iOld=2. The nearest non-empty token to the
        ' left is "-", so slot 2 is cleared and "+3" is written into slot 1.
        If sr(0) = "-" Then
            Dim b As Integer = iOld - 1
            While b > 0 AndAlso Verb2(iVerb)(b) = ""
                b -= 1
            End While
            If b >= 0 AndAlso Verb2(iVerb)(b) = "-" Then
                sr = "+" & Mid(sr, 2)
                Verb2(iVerb)(iOld) = ""
                iOld = b

            End If
        End If
        Verb2(iVerb)(iOld) = sr
        While nAp > nCe
            If Verb2(iVerb)(iCur) = "(" Then nAp += 1
            If Verb2(iVerb)(iCur) = ")" Then nCe += 1
            Verb2(iVerb)(iCur) = ""
            iCur += 1
        End While
        ' Verb takes the unmarked reduced row, so the next step starts from it.
        Array.Copy(Verb2(iVerb), Verb, Verb.Length)


        Verb2(iVerb)(iOld) = "<>" & sr
        Verb2(iVerb)(iCur - 1) &= "</>"
        iVerb += 1
    End Sub

    ''' <summary>
    ''' Stores the final expression, gives it the current variable list, and fills retEq, retEqTodo
    ''' and retHTML from it.
    ''' </summary>
    Public Sub expresioend(ByVal ret As CExpresio)

        Try
            Me.ret = ret
            ret.vars = vars

            ' An expression with no factor list is turned into an explicit zero and formatted as
            ' "0"; the steps below are skipped.
            If ret.factor Is Nothing Then
                Dim fac As New CFactor(nID, vars)
                fac.coef = New complejos(0, 0)
                ret.factor = New ArrayList(1)
                ret.factor.Add(fac)
                retEq = "0"
                Exit Sub
            End If

            ' With no variables, a single term over a single term is collapsed: the numerator
            ' coefficient is divided by the denominator's, and the denominator coefficient is set
            ' to 1.
            If ret.den IsNot Nothing AndAlso ret.den.Count = 1 AndAlso ret.factor.Count = 1 Then
                If vars.Length = 0 Then
                    ret.factor(0).coef = complejos.opDiv(nID, ret.factor(0).coef, ret.den(0).coef)
                    ret.den(0).coef = New complejos(1, 0)
                End If
            End If

            ' Formatting with the extra arguments 2 and redondeix is tried first; if it throws,
            ' the plain form is used.
            Try
                retEq = CExpresio.aStr2(ret, vars, False, 2, redondeix)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                retEq = CExpresio.aStr2(ret, vars, False)
            End Try
            ' If rounding turned the value into "0", the unrounded text is used instead, so a
            ' small nonzero result does not show as zero.
            If redondeix AndAlso retEq = "0" Then retEq = CExpresio.aStr2(ret, vars, False, 2, False)
            retEqTodo = CExpresio.aStrTodo(ret, vars, False, 2, False)


            If ret.factor Is Nothing Then
                ret.factor = New ArrayList(1)
            End If
            If ret.factor.Count = 0 Then
                ret.factor.Add(New CFactor(nID, vars))
            End If

            If esUnNumero Then Exit Sub

            retHTML = CExpresio.aStr2(ret, vars, True, 2, False)

            ' In point mode, the first coefficient of the result becomes the new puntoCjo, or zero
            ' if it has none.
            If puntoCjo IsNot Nothing Then
                puntoCjo = ret.factor(0).coef
                If puntoCjo Is Nothing Then
                    puntoCjo = New complejos(0, 0)
                End If
            End If
            Exit Sub

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim errMessage As String = ex.Message
            Dim mm As String = errMessage
            If Len(errMsg(nID)) <> 0 Then
                Throw New Exception(errMsg(nID))
            Else
                errMsg(nID) = errMessage
                Throw New Exception(errMessage)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Splits text on its single "/" and rewrites "A+B/d" as "(A)*(d)+(B)". The numerator is cut at
    ''' its last "+" or "-" that is outside brackets and not an exponent sign. Returns "" when there
    ''' is not exactly one "/", when either side is empty, or when no such sign exists. Example:
    ''' "3x+5/2" gives "(3x)*(2)+(+5)". "2e-3/4" gives "" because its only sign belongs to the
    ''' exponent.
    ''' </summary>
    Public Shared Function obtEqEquivA_retSimple(retSimple As String) As String
        obtEqEquivA_retSimple = ""
        Dim ar() As String = Split(retSimple, "/")
        If ar.Length <> 2 OrElse ar(0) = "" OrElse ar(1) = "" Then Exit Function
        Dim dvsr As String = ar(1)

        Dim Num As String = ""
        Dim Den As String = ""
        Dim nPar As Integer = 0
        Dim nCerrarPar As Integer = 0
        Dim hayE As Boolean = False

        Dim j As Integer = ar(0).Length

        ' Scans right to left. j is a 1-based position, so ar(0)(j - 1) is the character at j. A
        ' sign counts only when every ")" seen so far to its right has been matched by a "(".
        While j > 0
                Select Case ar(0)(j - 1)
                    Case ")"
                        nCerrarPar += 1
                    Case "("
                        nPar += 1
                    Case "e", "E"
                        hayE = True
                    Case "+", "-"
                        ' A sign right after an "e" or "E" that follows a digit or "." belongs to an exponent and is skipped.
                        hayE = j > 2 AndAlso (ar(0)(j - 2) = "e"c OrElse ar(0)(j - 2) = "E"c) AndAlso (Char.IsDigit(ar(0)(j - 3)) OrElse ar(0)(j - 3) = "."c)
                        ' Num takes the text before the sign, and Den takes the sign and
                        ' everything after it.
                        If nCerrarPar = nPar AndAlso Not hayE Then
                            Num = Mid(ar(0), 1, j - 1)
                            Den = Mid(ar(0), j)

                            Exit While

                        ElseIf hayE Then
                            hayE = False
                        End If
                End Select
                j -= 1

        End While
        If Len(Num) <> 0 Then
            obtEqEquivA_retSimple = "(" & Num & ")*(" & dvsr & ")+(" & Den & ")"
        End If
    End Function


    ''' <summary>
    ''' Appends names not yet in vars, keeping existing slots. If vars is empty, it adopts newVars
    ''' itself, duplicates included. Otherwise each name is checked against the growing list, so a
    ''' repeated name is added once. newVars must not be Nothing.
    ''' </summary>
    Sub AddVars(ByVal newVars() As String)
        If newVars.Length = 0 Then Exit Sub
        If vars Is Nothing Then vars = {}
        If vars.Length = 0 Then
            vars = newVars
        Else
            For i As Integer = 0 To newVars.Length - 1
                If Array.IndexOf(Me.vars, newVars(i)) = -1 Then
                    ReDim Preserve vars(vars.Length)
                    vars(vars.Length - 1) = newVars(i)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Multiplicative level. It reads a power-level operand with expoFactorial, then folds in each
    ''' "*" or "/" operand. It stops at a token it does not handle and leaves the cursor there for
    ''' expresio. Returns Nothing as soon as retNecesitaAprox is set.
    ''' </summary>
    Public Function terme(ByRef iCg As Integer) As CExpresio()
        Dim iniCg As Integer = iCg

        Dim E1() As CExpresio = expoFactorial(iCg)
        If Me.retNecesitaAprox Then
            Return Nothing
        End If
        ' bVerb on the first element carries the verbose setting into its later operations.
        E1(0).bVerb = Me.doVerbose

        Dim E2() As CExpresio
        Dim aux As Boolean = False
        Dim auxDiv As Boolean = False

        Try
            While iCg < fin
                Select Case vEqFactor(iCg)


                    Case "*"

                        iCg += 1
                        Try
                            E2 = expoFactorial(iCg)
                            If Me.retNecesitaAprox Then
                                Return Nothing
                            End If
                        Catch ex As Exception
                            dlg_Log.logfile(ex, "")
                            If InStr(ex.Message, "(Err.") <> 0 Then
                                Throw New Exception(ex.Message)
                            End If
                            Throw New Exception(messages.msg(nID, 2))
                        End Try
                        ' Two scalars give a plain product, recorded as a verbose step using the
                        ' text the product leaves in sVerb.
                        If E1.Length + E2.Length = 2 Then


                            Dim bVbs As Boolean = Me.doVerbose
                            If bVbs Then Me.preVerbose(iniCg, iCg)

                            E1(0).opMult(E2(0), vars)

                            If bVbs Then Me.postVerbose(E1(0), iniCg, iCg, E1(0).sVerb)

                        ElseIf E1.Length = 1 OrElse E2.Length = 1 Then

                            For j As Integer = 0 To E2.Length * E1.Length - 1
                                If E1.Length = 1 Then
                                    E2(j).opMult(E1(0), vars)
                                Else
                                    E1(j).opMult(E2(0), vars)
                                End If
                            Next
                            If E2.Length > 1 Then
                                E1 = E2
                            End If

                        ElseIf E1.Length = E2.Length Then
                            'cada elemento matricial
                            Dim ret2(0) As CExpresio
                            ' Vectors of equal length give their dot product as one expression. A
                            ' zero is created and each pair's product is added to it, so
                            ' (1,2,3)*(4,5,6) gives 4+10+18 = 32.
                            ret2(0) = New CExpresio(nID, vars)
                            Dim f As New CFactor(nID, vars)
                            f.coef = New complejos(0, 0)
                            ret2(0).Agregar(f, False, redondeix)

                            For j As Integer = 0 To E2.Length - 1
                                E1(j).opMult(E2(j), vars)
                                ret2(0).opSuma(E1(j), vars, redondeix)
                            Next
                            E1 = ret2
                        Else
                            ' Vectors of different lengths, neither of length 1, are rejected.
                            Throw New Exception(messages.msg(nID, 5))
                        End If

                        aux = True


                    Case "/"
                        iCg += 1
                        Try
                            E2 = expoFactorial(iCg)
                            If Me.retNecesitaAprox Then
                                Return Nothing
                            End If
                            If Me.retNecesitaAprox Then
                                Return Nothing
                            End If
                        Catch ex As Exception
                            dlg_Log.logfile(ex, "")
                            If InStr(ex.Message, "(Err.") <> 0 Then
                                Throw New Exception(ex.Message)
                            End If
                            Throw New Exception(messages.msg(nID, 2))
                        End Try
                        Me.preVerbose(iniCg, iCg)
                        ' Division uses only the first element of each side.
                        E1(0).opDiv(E2(0), vars)
                        Me.postVerbose(E1(0), iniCg, iCg, "")

                        aux = True
                    Case ""
                        While iCg < fin AndAlso vEqFactor(iCg) = ""
                            iCg = iCg + 1
                        End While
                    ' A token that is just "e" here is rejected.
                    Case "e" '#7
                        Throw New Exception(messages.msg(nID, 5) & "<br>" &
                                            messages.msg(nID, 7))
                    Case Else
                        ' Any other token ends the term, and the cursor stays on it.
                        Exit While
                End Select
            End While


            Return E1
        Catch ex As Exception
            dlg_Log.logfile(ex, "")

            Dim errmessage As String = ex.Message
            Dim xx As String = errmessage
            If Len(errMsg(nID)) <> 0 Then
                Throw New Exception(errMsg(nID))
            Else
                errMsg(nID) = errmessage
                Throw New Exception(errmessage)
            End If
        End Try


    End Function

    ''' <summary>
    ''' Power level. It reads an operand with factor, then applies the postfix "!", "%" and "^"
    ''' until another token appears. A sign from leading "-" tokens is held as mustChSgn on each
    ''' element and applied only after the powers, so -2^2 gives -4, not 4. Returns Nothing once
    ''' retNecesitaAprox is set.
    ''' </summary>
    Public Function expoFactorial(ByRef iCg As Integer) As CExpresio()
        Dim E1() As CExpresio
        Dim iniCg As Integer = iCg
        If iCg <> 0 AndAlso cnf.vEqFactor(iCg - 1) = "(" Then
            E1 = factor(iCg)
        Else
            E1 = factor(iCg)
        End If
        If Me.retNecesitaAprox Then Return Nothing
        Dim E2() As CExpresio
        Dim aux2 As Boolean = False
        Dim aux As Boolean = False

        While iCg < fin
            Select Case vEqFactor(iCg)

                Case "!"
                    iCg += 1
                    Me.preVerbose(iniCg, iCg)

                    ' The factorial operand must be one term with a real part of at least 1, no
                    ' imaginary part and no variables; anything else raises an error that includes
                    ' the cursor position.
                    For i As Integer = 0 To E1(0).factor.Count - 1

                        If i > 0 OrElse E1(0).factor(i).coef.c(0) < 1 OrElse E1(0).factor(i).coef.c(1) Then
                            Throw New Exception(messages.msg(nID, 5) & " (pos.=" & iCg.ToString & ")")
                        End If


                        If E1(0).factor(i).exp IsNot Nothing Then
                            For j As Integer = 0 To E1(0).factor(i).exp.length - 1
                                If E1(0).factor(i).exp(j) Then
                                    Throw New Exception(messages.msg(nID, 5) & " (pos.=" & iCg.ToString & ")")
                                End If
                            Next
                        End If
                    Next


                    ' n! multiplies the coefficient by n-1, n-2 and so on down to 2, while s
                    ' collects the product text. For 4: 4*3 = 12, then 12*2 = 24, and s = "4*3*2".
                    ' A non-integer such as 3.5 is multiplied by 2.5 and 1.5 before the loop
                    ' stops, giving 13.125.
                    Dim n As Double = Math.Abs(E1(0).factor(0).coef.c(0))
                    Dim s As String = n.ToString(us)
                    While n - 1 > 1
                        n -= 1
                        E1(0).factor(0).coef.c(0) *= n
                        s &= "*" & n.ToString(us)
                    End While

                    ' Two verbose steps are recorded: one shows the product text, the next the
                    ' resulting value.
                    Me.postVerbose(E1(0), iniCg, iCg, s)
                    Me.preVerbose(iniCg, iCg)
                    Me.postVerbose(E1(0), iniCg, iCg, "")

                    aux = True
                Case "%"
                    iCg += 1
                    Try
                        E2 = factor(iCg)
                        Me.preVerbose(iniCg, iCg)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Throw ex
                    End Try
                    ' Modulo uses only the real parts of the first coefficients, so 7 % 3 gives 1;
                    ' only the left operand's first term changes.
                    If E1(0).factor.Count > 0 Then E1(0).factor(0).coef.c(0) = E1(0).factor(0).coef.c(0) Mod E2(0).factor(0).coef.c(0)
                    Me.postVerbose(E1(0), iniCg, iCg, "")
                Case "^"

                    iCg += 1
                    Try
                        E2 = factor(iCg)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        If InStr(ex.Message, "(Err.") <> 0 Then
                            Throw New Exception(ex.Message)
                        End If
                        Throw New Exception(messages.msg(nID, 2))
                    End Try
                    Me.preVerbose(iniCg, iCg)


                    If Me.retNecesitaAprox Then
                        Return Nothing
                    End If

                    ' A chain of "^" is folded into the first exponent by multiplication, so a^b^c
                    ' is computed as a^(b*c); for example, 2^3^2 gives 2^6 = 64.
                    While iCg < vEqFactor.Length AndAlso vEqFactor(iCg) = "^"
                        iCg += 1
                        Dim E3() As CExpresio = factor(iCg)
                        For i As Integer = 0 To E3.Length - 1
                            If E3(i).mustChSgn Then
                                E3(i).opChSgn()
                            End If
                        Next

                        E2(0).opMult(E3(0), vars)

                    End While


                    ' Two 3-element vectors give their cross product: each component is the
                    ' difference of two products of the other components, so (1,0,0)^(0,1,0) gives
                    ' (0,0,1).
                    If E1.Length = 3 AndAlso E2.Length = 3 Then
                        If E2(0).mustChSgn Then
                            For i As Integer = 0 To E2.Length - 1
                                E2(i).opChSgn()
                                E2(i).mustChSgn = 0
                            Next
                        End If
                        Dim ret2(2) As CExpresio
                        ret2(0) = New CExpresio(E1(1))
                        ret2(0).opMult(E2(2), vars)
                        Dim cexp As New CExpresio(E1(2))
                        cexp.opMult(E2(1), vars)
                        cexp.opChSgn()
                        ret2(0).opSuma(cexp, vars, redondeix)

                        ret2(1) = New CExpresio(E1(2))
                        ret2(1).opMult(E2(0), vars)
                        cexp = New CExpresio(E1(0))
                        cexp.opMult(E2(2), vars)
                        cexp.opChSgn()
                        ret2(1).opSuma(cexp, vars, redondeix)

                        ret2(2) = New CExpresio(E1(0))
                        ret2(2).opMult(E2(1), vars)
                        cexp = New CExpresio(E1(1))
                        cexp.opMult(E2(0), vars)
                        cexp.opChSgn()
                        ret2(2).opSuma(cexp, vars, redondeix)

                        E1 = ret2

                    Else
                        ' Scalar power: the base's pending sign is held back and restored on the
                        ' result, while the exponent's sign is applied first, so 2^-1 raises 2 to
                        ' -1.
                        Dim hayCambioSigno As Integer = 1
                        If E1(0).mustChSgn Then
                            hayCambioSigno = -1
                            E1(0).mustChSgn = 0
                        End If
                        If E2(0).mustChSgn Then
                            E2(0).opChSgn()
                            E2(0).mustChSgn = 0
                        End If

                        E1(0) = termePotencia(E1(0), E2(0))
                        If hayCambioSigno = -1 AndAlso E1(0) IsNot Nothing Then
                            E1(0).mustChSgn = -1
                        End If

                        If Me.retNecesitaAprox Then
                            Return Nothing

                        End If

                    End If
                    If Me.retNecesitaAprox Then
                        Return Nothing
                    End If


                    Me.postVerbose(E1(0), iniCg, iCg, "")
                    aux = True
                Case ""
                    While iCg < fin AndAlso vEqFactor(iCg) = ""
                        iCg += 1
                    End While
                Case "e" '#7
                    Throw New Exception(messages.msg(nID, 5) & "<br>" &
                                        messages.msg(nID, 7))
                Case Else
                    Exit While
            End Select
        End While

        ' Any sign still pending on an element is applied before returning.
        For i = 0 To E1.Length - 1
            If E1(i) IsNot Nothing AndAlso E1(i).mustChSgn Then
                E1(i).opChSgn()
                E1(i).mustChSgn = 0
            End If
        Next

        Return (E1)


    End Function

    ''' <summary>
    ''' Raises A to the constant power B and returns the modified A. Returns Nothing, with
    ''' retNecesitaAprox set, when the power cannot be formed symbolically. B must be a single term
    ''' without variables. A base without variables is raised directly as complex numbers. A
    ''' single-term base has its coefficient raised and its exponents multiplied. A multi-term base
    ''' is expanded by repeated multiplication when the exponent is whole.
    ''' </summary>
    Public Function termePotencia(A As CExpresio, B As CExpresio) As CExpresio
        Dim Expo As Double
        Try
            Dim i, j As Integer
            Dim A0, B0 As CExpresio
            ' A base with a denominator is first made into one expression by dividing its
            ' numerator list by its denominator list with opDiv2.
            If A.den IsNot Nothing AndAlso A.den.Count <> 0 Then
                Dim bVbs As Boolean = False
                If A.bVerb OrElse B.bVerb Then bVbs = True
                A0 = New CExpresio(nID, bVbs, A.factor, Nothing, vars)
                B0 = New CExpresio(nID, bVbs, A.den, Nothing, vars)


                A0.opDiv2(B0, vars)
                A = A0
            End If

            If B.factor Is Nothing OrElse A.factor Is Nothing Then ' La expression del grado es vacia o cero
                GoTo error1
            End If

            ' Exponent 0: a zero base is returned as it is, and anything else becomes the single
            ' term 1.
            Dim bb As String = CExpresio.aStr2(B, vars, False)
            If bb = "0" Then
                Dim aa As String = CExpresio.aStr2(A, vars, False)
                If aa = "0" Then '#9
                    Return A
                Else
                    Dim c As New CFactor(nID, vars)
                    c.coef = New complejos(1, 0)
                    Dim factor0 As New ArrayList(A.factor)
                    factor0 = New ArrayList(1)
                    factor0.Add(c)
                    A.factor = factor0
                    Return A
                End If
            End If

            ' An exponent with more than one term, or with any variable, goes to the error path.
            If B.factor.Count > 1 Then
                GoTo error1
            Else
                For i = 0 To B.factor.Count - 1
                    If B.factor(i).exp IsNot Nothing Then
                        For j = 0 To B.factor(i).exp.length - 1
                            If B.factor(i).exp(j) Then

                                GoTo error1 '#10
                            End If
                        Next

                    End If
                Next
            End If

            Dim HayFn As Boolean = False
            For i = 0 To A.factor.Count - 1
                If A.factor(i).exp IsNot Nothing Then
                    For j = 0 To A.factor(i).exp.length - 1
                        If A.factor(i).exp(j) Then HayFn = True
                    Next
                End If
            Next
            ' No variables in the base: a one-term base and a one-term exponent are combined by
            ' complex power, so 2^3 = 8. A base with no terms counts as zero and gives 0 for a
            ' real positive exponent. For a complex or non-positive exponent, symbolic work is
            ' abandoned instead.
            If Not HayFn Then
                If A.factor.Count = 1 AndAlso B.factor.Count = 1 Then
                    Dim c1C As complejos = A.factor(0).coef
                    Dim c2C As complejos = B.factor(0).coef
                    Dim c1c2C As complejos = complejos.opPower(nID, c1C, c2C)
                    A.factor.Clear()
                    Dim a1 As New CFactor(nID, vars)
                    a1.coef = c1c2C
                    A.factor.Add(a1)
                    GoTo finm3
                ElseIf A.factor.Count = 0 AndAlso B.factor.Count = 1 Then
                    Dim coefB As complejos = B.factor(0).coef
                    If coefB.C(1) <> 0 OrElse coefB.C(0) <= 0 Then
                        retNecesitaAprox = True
                        Return B
                    Else
                        Dim a1 As New CFactor(nID, vars)
                        a1.coef = New complejos(0, 0)
                        A.factor.Add(a1)
                        GoTo finm3
                    End If

                End If
            End If


            ' From here on, only the real part of the exponent is used.
            Expo = B.factor(0).coef.c(0)

            ' Expansion size guard: a base of 3 terms raised to the power 70 gives 210, which
            ' exceeds sumaCoef (200), so it is refused.
            If A.factor.Count * Expo > sumaCoef Then
                Throw New Exception(messages.msg(nID, 32))  'exponente demasiado grande
            End If


            If A.factor.Count = 0 Then
                Dim F As New CFactor(0, retVars)
                F.coef = New complejos(0, 0) '#1

                A.Agregar(F, False, redondeix)
            End If
            If Expo = 1 Then
                GoTo finm3
            End If

            ' A single term with variables is raised directly: the coefficient is raised to Expo
            ' and every exponent is multiplied by Expo, so (3x^2)^2 gives 9x^4.
            If A.factor.Count = 1 Then
                If A.factor(0).exp IsNot Nothing Then
                    Dim a1 As CFactor = A.factor(0)
                    a1.coef = complejos.opPower(nID, a1.coef, Expo)
                    For j = 0 To A.factor(0).exp.length - 1
                        A.factor(0).exp(j) *= Expo
                    Next
                    GoTo finm3
                End If
            End If


            ' A fractional exponent is accepted only for a single term without variables whose
            ' real coefficient is not negative.
            If Expo <> Math.Floor(Expo) Then
                For i = 0 To A.factor.Count - 1
                    If A.factor(i).exp IsNot Nothing Then
                        For j = 0 To A.factor(i).exp.length - 1
                            If A.factor(i).exp(j) Then
                                GoTo error1 '#28
                            End If
                        Next
                    End If
                Next
                If A.factor.Count <> 1 Then
                    GoTo error1
                End If

                If A.factor(0).coef.c(0).adouble < 0 Then
                    GoTo error1 '#22
                End If
            End If

            ' A single-term numerator with no denominator, or with a single-term denominator, has
            ' the coefficients and exponents of each part raised separately. A real coefficient is
            ' raised with ^, and the complex power is used only if that throws. The imaginary part
            ' of the result is rounded to 9 decimals.
            If Not ((A.den IsNot Nothing AndAlso A.den.Count <> 0) OrElse A.factor.Count <> 1) OrElse A.den IsNot Nothing AndAlso A.den.Count = 1 AndAlso A.factor.Count = 1 Then
                Dim F As CFactor = A.factor(0)
                If F.coef.modulo() = 0 Then Return A
                Dim c As complejos
                If A.factor(0).coef.c(1).adouble = 0 Then
                    Try
                        c = New complejos(CDbl(A.factor(0).coef.c(0).adouble) ^ Expo, 0)
                    Catch ex As Exception
                        c = complejos.opPower(nID, A.factor(0).coef, Expo)
                    End Try
                Else
                    c = complejos.opPower(nID, A.factor(0).coef, Expo)
                End If
                c.C(1) = Math.Round(c.C(1), 9)
                If A.factor(0).exp IsNot Nothing Then
                    For j = 0 To A.factor(0).exp.length - 1
                        A.factor(0).exp(j) = A.factor(0).exp(j) * Expo
                    Next
                End If
                A.factor(0).coef = c
                If A.den IsNot Nothing AndAlso A.den.Count = 1 Then
                    Dim c2 As complejos = complejos.opPower(nID, A.den(0).coef, Expo)

                    If A.den(0).exp IsNot Nothing Then
                        For j = 0 To A.den(0).exp.length - 1
                            A.den(0).exp(j) = A.den(0).exp(j) * Expo
                        Next
                    End If
                    A.den(0).coef = c2
                End If
            Else
                ' Multi-term case: mcd.obtRacional turns Expo into a ratio numR/denR, and a zero
                ' numR falls back to Expo/1. Symbolic work is abandoned when either part is below
                ' 1 in size or is not a whole number.
                Dim numR As Double
                Dim denR As Double
                mcd.obtRacional(Expo, numR, denR)
                If numR = 0 Then
                    numR = Expo
                    denR = 1
                End If


                Dim numF As ArrayList = New ArrayList(A.factor)
                Dim denF As ArrayList = New ArrayList(A.den)
                If Math.Abs(numR) < 1 OrElse Math.Abs(denR) < 1 Then
                    retNecesitaAprox = True
                    Return A
                End If

                If Math.Floor(numR) = numR AndAlso Math.Floor(denR) = denR Then


                    ' When both parts are non-negative, the numerator and denominator lists are
                    ' each multiplied out to the power numR.
                    If numR >= 0 AndAlso denR >= 0 Then
                        If numF IsNot Nothing Then
                            A.factor = termePotencia(numF, CInt(numR))
                        Else
                            A.factor = Nothing
                        End If
                        If denF IsNot Nothing Then
                            A.den = termePotencia(denF, CInt(numR))
                        Else
                            A.den = Nothing
                        End If
                    Else
                        ' A missing denominator is taken as 1 before the signed cases. These cases
                        ' use the signs of numR and denR to decide which raised list ends up above
                        ' the line.
                        If denF Is Nothing OrElse denF.Count = 0 Then
                            Dim cf As New CFactor(0, retVars)
                            cf.coef = New complejos(1, 0)
                            denF = New ArrayList(1)
                            denF.Add(cf)
                        End If

                        If numF Is Nothing OrElse denF Is Nothing Then
                            retNecesitaAprox = True
                        Else
                            If numR >= 0 AndAlso denR < 0 Then
                                A.factor = termePotencia(numF, CInt(numR))
                                A.den = termePotencia(denF, CInt(-denR))
                                A.factor = CExpresio.opMult2List(0, A.bVerb, A.factor, A.den, retVars, redondeix).facs
                                A.den = Nothing
                            ElseIf numR < 0 AndAlso denR > 0 Then
                                A.factor = termePotencia(numF, CInt(-numR))
                                A.den = termePotencia(denF, CInt(denR))

                                A.den = CExpresio.opMult2List(0, A.bVerb, A.den, A.factor, retVars, redondeix).facs

                                Dim cf As New CFactor(0, retVars)
                                cf.coef = New complejos(1, 0)
                                A.factor = New ArrayList(1)
                                A.factor.Add(cf)
                            ElseIf numR < 0 AndAlso denR < 0 Then
                                A.factor = termePotencia(denF, CInt(-denR))
                                A.den = termePotencia(numF, CInt(-numR))
                            Else
                                Throw New Exception(messages.msgs(-1))
                            End If
                        End If
                    End If
                Else
                    retNecesitaAprox = True
                    Return A
                End If
            End If

finm3:

            Return A

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim ee As String = ex.ToString
            Dim ee2 As String = ee
            Throw New Exception(ex.Message)
        End Try
' Error path reached by GoTo: err is filled and retNecesitaAprox is set so that every calling
' level stops.
error1:
        err = "Found error in exponent."
        err &= "<br>Hallado error en exponente."
        err &= "<br>Trobat error en exponent."

        retNecesitaAprox = True 'se capa buscando solucion con puntos
        Return Nothing

    End Function
    ''' <summary>
    ''' Raises a sum of terms to a whole power by repeated multiplication with a fixed copy of the
    ''' original. exp 0 gives the single term 1, exp 1 returns A unchanged, and exp 3 multiplies
    ''' twice. A negative exp throws.
    ''' </summary>
    Public Function termePotencia(A As ArrayList, exp As Integer) As ArrayList
        If exp = 0 Then 'e^0 
            Dim c As New CFactor(nID, vars)
            c.coef = New complejos(1, 0)
            A = New ArrayList(1)
            A.Add(c)
        ElseIf exp > 0 Then
            Dim orig As New ArrayList(A)
            For i As Integer = 2 To exp
                A = CExpresio.opMult2List(nID, doVerbose, A, orig, vars, redondeix).facs
            Next
        Else
            Throw New Exception(messages.msgs(-1))

        End If
        Return (A)
    End Function
    ''' <summary>
    ''' Builds a dense coefficient array from the result, indexed by each term's value in exponent
    ''' slot 0, read through the CFactor default indexer. coef(k) holds the term with exponent k -
    ''' base, and base grows to fit the most negative exponent. Example: x^2, x^-1 and 5 give base 1
    ''' and [c(x^-1), 5, 0, c(x^2)]. Terms with equal exponents overwrite each other, and missing
    ''' ones become 0. Set stores base and array, but the next Get rebuilds both from ret.
    ''' </summary>
    Public Property retCoef() As retCoefs

        Get
            ReDim VCoef(0)
            Dim base As Integer = 0
            Dim rc As retCoefs = New retCoefs(base, VCoef)

            ' With no result, the array holds one Nothing entry and base is 0.
            If Me.ret Is Nothing Then Return rc
            If Me.ret.factor Is Nothing Then Return rc

            Dim nExp As Integer = Me.ret.factor.Count

            ReDim VCoef(nExp - 1)

            For i = 0 To Me.ret.factor.Count - 1

                Dim f As CFactor = Me.ret.factor(i)

                Dim ni As Integer = 0
                ' A term without an exponent array counts as exponent 0.
                If f.exp IsNot Nothing AndAlso f.exp.Length Then
                    ni = f(0)
                End If
                ' Exponents above sumaCoef are clamped to it.
                If ni > sumaCoef Then ni = sumaCoef

                ' A new most-negative exponent shifts every stored coefficient up by dif slots, so
                ' old entries keep their exponent under the new base.
                If ni + base < 0 Then
                    Dim dif As Integer = -(ni + base)
                    Dim auxCoef(VCoef.Length + dif - 1) As complejos
                    Array.Copy(VCoef, 0, auxCoef, dif, VCoef.Length)

                    VCoef = auxCoef

                    base = -ni
                Else
                    If ni + base >= VCoef.Length Then
                        ReDim Preserve VCoef(ni + base)
                    End If
                End If
                If f.coef Is Nothing Then


                    VCoef(ni + base) = New complejos(0, 0)
                Else

                    VCoef(ni + base) = New complejos(f.coef)
                End If

            Next

            If VCoef Is Nothing OrElse VCoef.Length = 0 Then ReDim VCoef(0)

            For i = 0 To VCoef.Length - 1
                If VCoef(i) Is Nothing Then VCoef(i) = New complejos(0, 0)
            Next
            ' Trailing zeros are trimmed from the top; index 0 is always kept.
            For i = VCoef.Length - 1 To 1 Step -1
                If VCoef(i) Is Nothing OrElse VCoef(i).esCero Then
                    ReDim Preserve VCoef(i - 1)
                Else
                    Exit For
                End If
            Next


            rc = New retCoefs(base, VCoef)
            Me.retBase = base
            Return rc
        End Get
        Set(value As retCoefs)
            Me.retBase = value.base
            Me.VCoef = value.coef
        End Set
    End Property


    ''' <summary>
    ''' Same layout as retCoef, for the denominator terms and without trimming. Returns the default
    ''' value (no array, base 0) when there is no denominator or the denominator is a single zero
    ''' coefficient.
    ''' </summary>
    Public Property retCoefDen() As retCoefs
        Get
            If Me.ret Is Nothing OrElse Me.ret.den Is Nothing OrElse Me.ret.den.Count = 0 Then
                Return New retCoefs
            End If

            Dim nExp As Integer = Me.ret.den.Count
            ReDim VCoefDen(nExp - 1)
            Dim rcd As retCoefs
            Dim baseD As Integer = 0
            For i = 0 To Me.ret.den.Count - 1

                Dim f As CFactor = Me.ret.den(i)

                Dim ni As Integer = 0
                If f.exp IsNot Nothing AndAlso f.exp.Length Then
                    ni = f(0)
                End If
                If ni > sumaCoef Then ni = sumaCoef
                If ni + baseD < 0 Then
                    Dim dif As Integer = -(ni + baseD)
                    Dim auxCoef(VCoefDen.Length + dif - 1) As complejos
                    Array.Copy(VCoefDen, 0, auxCoef, dif, VCoefDen.Length)
                    VCoefDen = auxCoef

                    baseD = -ni
                Else
                    If ni + baseD >= VCoefDen.Length Then
                        ReDim Preserve VCoefDen(ni + baseD)
                    End If
                End If
                VCoefDen(ni + baseD) = New complejos(f.coef)

            Next

            If VCoefDen Is Nothing OrElse VCoefDen.Length = 0 Then ReDim VCoefDen(0)

            For i = 0 To VCoefDen.Length - 1
                If VCoefDen(i) Is Nothing Then VCoefDen(i) = New complejos(0, 0)
            Next


            rcd = New retCoefs(baseD, VCoefDen)
            retBaseDen = baseD

            If VCoefDen IsNot Nothing AndAlso VCoefDen.Length = 1 Then
                If VCoefDen(0).modulo = 0 Then rcd = Nothing
            End If
            Return rcd

        End Get
        Set(value As retCoefs)
            Me.retBaseDen = value.base
            Me.VCoefDen = value.coef
        End Set
    End Property
    ''' <summary>
    ''' Dense coefficients plus the offset base: coef(k) belongs to exponent k - base.
    ''' </summary>
    Public Structure retCoefs
        Public coef() As complejos
        Public base As Integer
        Public Sub New(ByVal base As Integer, Coef() As complejos)
            Me.coef = Coef
            Me.base = base
        End Sub
    End Structure
#Region "simplificar"
    ''' <summary>
    ''' Divides the numerator terms of B by its denominator in the manner of polynomial long
    ''' division and returns the quotient. Resto receives the remainder as its numerator and the
    ''' reduced denominator. B.den must not be Nothing, and when it has terms B.factor needs at
    ''' least one. Example: (x^2+3x+2)/(x+1) gives the quotient terms x and then 2, with an empty
    ''' remainder.
    ''' </summary>
    Public Shared Function simplificar(nid As Integer, B As CExpresio, ByRef Resto As CExpresio, vars() As String) As CExpresio
        Dim iNum As Integer
        Dim iDen As Integer
        Dim i, j As Integer
        Resto = New CExpresio(nid, vars)

        ' With no denominator, B itself is returned and Resto stays an empty expression.
        If B.den.Count = 0 Then Return B

        For i = 0 To B.den.Count - 1
            If B.den(i).coef Is Nothing Then
                B.den(i).coef = New complejos(0, 0)
            End If
        Next

        Dim fac As CFactor
        Dim num As New ArrayList(B.factor.Count)
        For i = 0 To B.factor.Count - 1
            fac = B.factor(i)
            num.Add(New CFactor(nid, fac, vars))
        Next
        Dim den As New ArrayList(B.den.Count)
        For i = 0 To B.den.Count - 1
            fac = B.den(i)
            den.Add(New CFactor(nid, fac, vars))
        Next
        Dim numArrayList As New ArrayList(5)
        Dim ret As New CExpresio(nid, vars)

        Dim nvars(num(0).exp.length - 1) As Double

        ' Common powers of each variable are divided out of numerator and denominator first.
        simplifTerminosComunes(num, den)
        Dim maxGrado As Integer = -Integer.MaxValue

        For i = 0 To den.Count - 1
            Dim suma As Integer = 0
            For j = 0 To den(i).exp.Length - 1
                suma += den(i).exp(j)
            Next
            If suma > maxGrado Then
                maxGrado = suma
            End If
        Next


        ' Picks the leading denominator term: a term is taken when none of its exponents is below
        ' those of the last term taken, starting from all zeros, so for x+1 the pick is x.
        For i = 0 To den.Count - 1
            For j = 0 To nvars.Length - 1
                If den(i).exp(j) < nvars(j) Then
                    Exit For
                End If
            Next
            If j = nvars.Length Then 'todos los exponentes de den(i) > que las de den(a)
                For j = 0 To nvars.Length - 1
                    nvars(j) = den(i).exp(j)
                Next
                iDen = i
            End If
        Next
        For i = 0 To num.Count - 1
            numArrayList.Add(num(i))
        Next
        For i = numArrayList.Count - 1 To 0 Step -1
            Dim cf As complejos = numArrayList(i).coef
            If cf.norm() = 0 Then numArrayList.RemoveAt(i)
        Next
        ' Each round takes the numerator's leading term the same way and divides it by the
        ' denominator's leading term. The quotient term is added to the result, and quotient term
        ' times denominator is subtracted from the numerator, dropping zero terms. The loop stops
        ' when the numerator is empty, when its leading term has a smaller exponent than the
        ' denominator's in any variable, when a single term with some zero exponent is left, or
        ' after 1000 rounds.
        Dim cont1 As Integer = 0
        While nvars.Length <> 0
            ' ReDim without Preserve resets nvars to zeros at the same length for each round.
            ReDim nvars(nvars.Length - 1)
            For i = 0 To numArrayList.Count - 1
                For j = 0 To nvars.Length - 1
                    If numArrayList(i).exp(j) < nvars(j) Then
                        Exit For
                    End If
                Next

                If j = nvars.Length Then
                    For j = 0 To nvars.Length - 1
                        nvars(j) = numArrayList(i).exp(j)
                    Next
                    iNum = i
                End If
            Next


            For i = 0 To nvars.Length - 1
                If numArrayList.Count = 0 Then GoTo salir
                If numArrayList(iNum).exp(i) < den(iDen).exp(i) OrElse (numArrayList.Count = 1 AndAlso numArrayList(0).exp(i) = 0) Then
                    GoTo salir
                End If
            Next
            Dim cCoef As CFactor = CFactor.opDiv2(nid, CType(numArrayList(iNum), CFactor), CType(den(iDen), CFactor))

            ret.Agregar(cCoef, False, False)

            Dim cFact As New ArrayList(1)
            cFact.Add(cCoef)

            Dim newcFact As ArrayList = CExpresio.opMult2List(nid, False, den, cFact, vars, False).facs
            For i = 0 To newcFact.Count - 1
                ' Negating the product turns the sum below into a subtraction.
                newcFact(i).coef.c(0) *= -1
                newcFact(i).coef.c(1) *= -1
            Next
            numArrayList = CExpresio.opSuma2(nid, numArrayList, newcFact, vars, False)
            For i = numArrayList.Count - 1 To 0 Step -1
                If numArrayList(i).coef.norm = 0 Then
                    numArrayList.RemoveAt(i)
                End If
            Next
            cont1 += 1
            If cont1 > 1000 Then Exit While
            Dim maxGrado2 As Integer = -Integer.MaxValue
            For i = 0 To den.Count - 1
                Dim suma As Integer = 0
                For j = 0 To den(i).exp.Length - 1
                    suma += den(i).exp(j)
                Next
                If suma > maxGrado2 Then maxGrado2 = suma
            Next

            If maxGrado2 < maxGrado Then Exit While

            If den.Count = 1 AndAlso den(0).coef Is Nothing OrElse den(0).coef.norm = 0 Then Exit While
        End While


salir:
        Resto.factor = numArrayList
        Resto.den = den
        Return ret

    End Function
#End Region

    ''' <summary>
    ''' Text dump of a matrix of formulas: each cell is shown as (i,j) followed by its retEq or
    ''' Null, one row per line.
    ''' </summary>
    Public Shared Function aStrM(f2(,) As formulas2) As String
        Dim t As String = ""
        For i As Integer = 0 To f2.GetLength(0) - 1
            For j As Integer = 0 To f2.GetLength(1) - 1
                If f2(i, j) Is Nothing Then
                    t &= "  (" & i & "," & j & ")" & "Null"
                Else
                    t &= "  (" & i & "," & j & ")" & f2(i, j).retEq
                End If
            Next
            t &= vbCrLf
        Next
        Return t
    End Function

    ''' <summary>
    ''' Text dump of a vector of formulas: each entry is shown as (i) followed by its retEq or Null.
    ''' </summary>
    Public Shared Function aStrV(f2() As formulas2) As String
        Dim t As String = ""
        For i As Integer = 0 To f2.GetLength(0) - 1
            If f2(i) Is Nothing Then
                t &= "  (" & i & ")" & "Null"
            Else
                t &= "  (" & i & ")" & f2(i).retEq
            End If
        Next
        Return t
    End Function
    ''' <summary>
    ''' Removes spaces, then for each "((" replaces it and the next "))" with single brackets,
    ''' unless the text between them contains "(2)". Example: "((a+b))*c" becomes "(a+b)*c". The
    ''' search resumes two characters after the previous "((" position.
    ''' </summary>
    Public Shared Function suprParentesisDobles(e1 As String) As String
        Dim e3 As String = Replace(e1, " ", "")
        If e3 = "" Then
            Return e3
        End If
        Dim ini As Integer = InStr(e3, "((")
        Dim fin As Integer
        Dim e4 As String
        While ini <> 0
            fin = InStr(ini, e3, "))")
            If fin = 0 Then Exit While
            e4 = Mid(e3, ini + 2, fin - ini - 2)
            If InStr(e4, "(2)") = 0 Then
                e3 = Mid(e3, 1, ini) & e4 & Mid(e3, fin + 1)
            End If
            ini += 2
            ini = InStr(ini, e3, "((")
            If ini = 0 Then Exit While
        End While
        Return e3

    End Function
    ''' <summary>
    ''' For each variable, finds the smallest exponent across all numerator and denominator terms
    ''' and subtracts it from every term, so x^3+x^2 over x^2 becomes x+1 over x^0. Nothing changes
    ''' when every minimum is 0. num must have at least one term, because its first term sets the
    ''' number of variable slots.
    ''' </summary>
    Public Shared Sub simplifTerminosComunes(ByRef num As ArrayList, ByRef den As ArrayList)

        Dim nvars() As Double
        ReDim nvars(CInt(num(0).exp.length) - 1)

        Dim i, j As Integer
        For j = 0 To nvars.Length - 1
            nvars(j) = Double.MaxValue
        Next
        For i = 0 To den.Count - 1

            For j = 0 To nvars.Length - 1
                If den(i).exp(j) < nvars(j) Then
                    nvars(j) = den(i).exp(j)
                End If
            Next
        Next
        For i = 0 To num.Count - 1
            For j = 0 To nvars.Length - 1
                If num(i).exp(j) < nvars(j) Then
                    nvars(j) = num(i).exp(j)
                End If
            Next
        Next

        ' Exits when every minimum is zero; a nonzero Double counts as True in this test.
        For j = 0 To nvars.Length - 1
            If nvars(j) Then
                Exit For
            End If
        Next
        If j = nvars.Length Then Exit Sub


        For i = 0 To num.Count - 1
            For j = 0 To nvars.Length - 1
                num(i).exp(j) -= nvars(j)
            Next
        Next
        For i = 0 To den.Count - 1
            For j = 0 To nvars.Length - 1
                den(i).exp(j) -= nvars(j)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Reads one operand, or a comma-separated list of operands that becomes a vector, starting at
    ''' the cursor. A precomputed group in vExpr is used in place of the token text. Leading "-"
    ''' tokens set mustChSgn by parity and "+" tokens are dropped, so "- - 3" reads as 3. Running
    ''' past fin over empty tokens gives a zero expression.
    ''' </summary>
    Public Function factor(ByRef iCg As Integer) As CExpresio()

        Dim ret(-1) As CExpresio 'expresion de retorno

        Try
            ' Empty slots are skipped, but a blank slot that still holds a precomputed value in
            ' vExpr returns that value at once.
            While vEqFactor(iCg) Is Nothing OrElse vEqFactor(iCg) = ""
                If iCg < vExpr.Length AndAlso vExpr(iCg) IsNot Nothing Then
                    Return vExpr(iCg)
                End If
                iCg += 1

                If iCg >= fin Then

                    Dim fac1 As New CFactor(nID, vars)
                    fac1.coef = New complejos(0, 0)
                    Dim ex(0) As CExpresio
                    ex(0) = New CExpresio(nID, vars)
                    ex(0).Agregar(fac1, False, redondeix)
                    Return ex
                End If

            End While

            Dim fCg As String = Nothing
            For iFac = 0 To vEqFactor.Length - 1
                ReDim Preserve ret(iFac)

                While vEqFactor(iCg) Is Nothing OrElse vEqFactor(iCg) = ""
                    iCg += 1

                    If iCg >= fin Then
                        Dim fac1 As New CFactor(nID, vars)
                        fac1.coef = New complejos(0, 0)
                        Dim ex(0) As CExpresio
                        ex(0) = New CExpresio(nID, vars)
                        ex(0).Agregar(fac1, False, redondeix)
                        Return ex
                    End If
                End While

                Dim signo As Integer = 1
                While vEqFactor(iCg) = "-"
                    signo *= -1
                    iCg += 1
                End While
                While vEqFactor(iCg) = "+"
                    iCg += 1
                End While

                While iCg < fin AndAlso (vEqFactor(iCg) Is Nothing OrElse vEqFactor(iCg) = "")
                    iCg += 1
                End While

                ' A precomputed group replaces the whole result array; this is how a bracketed
                ' vector such as (1,2,3) arrives as several elements.
                If iCg < vExpr.Length AndAlso vExpr(iCg) IsNot Nothing Then
                    ret = vExpr(iCg)
                Else
                    fCg = vEqFactor(iCg)
                    ' Outside any bracket group (fin is then the whole length), a comma before a number
                    ' is read as a thousands separator, so 1,000 is 1000. Inside a group it separates
                    ' vector elements.
                    While iCg + 2 < fin AndAlso fin = vEqFactor.Length AndAlso vEqFactor(iCg + 1) = "," AndAlso Regex.IsMatch(vEqFactor(iCg + 2), "[0-9\.eE\+\-]")
                        iCg += 2
                        fCg &= vEqFactor(iCg)
                    End While
                    ' factor(String) parses the token text, which may include thousands groups
                    ' merged above.
                    ret(iFac) = factor(fCg)
                End If
                If signo = -1 Then
                    ret(iFac).mustChSgn = -1
                End If
                iCg += 1
                While iCg < fin AndAlso (vEqFactor(iCg) Is Nothing OrElse vEqFactor(iCg) = "")
                    iCg += 1
                End While

                ' A following "," continues with the next element; anything else ends the list
                ' with the cursor on that token.
                If iCg < fin AndAlso vEqFactor(iCg) = "," Then
                    iCg += 1
                Else

                    Exit For
                End If

            Next

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim errMessage As String = ex.Message
            Dim yy As String = errMessage
            Throw ex
        End Try
        Return ret

    End Function
    ''' <summary>
    ''' Turns one token into a single-term expression. Text containing "i" is parsed as a complex
    ''' number. A number with a leading "." or "-." gets a 0 inserted, so ".5" becomes "0.5". A name
    ''' found in vars becomes coefficient 1 with a 1 in that variable's slot. Anything else is
    ''' parsed with the current culture. Brackets in the text are ignored.
    ''' </summary>
    Public Function factor(e1 As String) As CExpresio

        Dim ret As New CExpresio(nID, vars)
        Dim fact As New CFactor(nID, vars)
        Dim n As Double
        Dim senderF As New CSender(nID, False)

        Try
            If InStr(e1, "i") > 0 Then
                fact.coef = New complejos(e1)
                ret.Agregar(fact, False, redondeix)
            Else
                e1 = Replace(e1, "(", "")
                e1 = Replace(e1, ")", "")
                If e1(0) = "." Then
                    e1 = "0" & e1
                End If
                If Len(e1) > 2 AndAlso Mid(e1, 1, 2) = "-." Then
                    e1 = "-0." & Mid(e1, 3)
                End If
                If IsNumeric(e1) Then
                    n = Double.Parse(e1, us)
                Else
                    n = 1
                    ' Variable lookup uses the exact, case-sensitive name.
                    Dim i As Integer = Array.IndexOf(Me.vars, e1)
                    If i >= 0 Then
                        fact(i) = 1
                    Else
                        n = Double.Parse(e1)
                    End If

                End If

                fact.coef = New complejos(n, 0)

                ret.Agregar(fact, False, redondeix)
            End If

            Return ret

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim errMessage As String = ex.Message

            Dim z As String = errMessage

            If Len(errMsg(nID)) <> 0 Then
                Throw New Exception(errMsg(nID))
            Else
                errMsg(nID) = errMessage
                Throw New Exception(errMessage)
            End If

        End Try
    End Function
    ''' <summary>
    ''' Evaluates the function whose name is at the cursor, reading the argument token two places
    ''' later, which NuevoVerbose has already reduced to bracketed value text. hex2dec parses that
    ''' text as hexadecimal, so ff gives 255. e and pi take no argument, bin2dec always fails, and
    ''' every other name goes through operar. If the argument text does not parse, retNecesitaAprox
    ''' is set and the coefficient stays as created.
    ''' </summary>
    Private Function altresFuncions(ByRef iCg As Integer) As CExpresio

        Dim ret As New CExpresio(nID, vars)
        Dim fn As String = LCase(vEqFactor(iCg))
        Dim auxCmp As complejos = Nothing

        Dim f As New CFactor(nID, vars)

        If fn = "hex2dec" Then
            iCg += 2
            While vEqFactor(iCg) = ""
                iCg += 1
            End While
            Dim auxDec As Long
            Try
                ' The argument token itself loses its brackets in vEqFactor before parsing.
                vEqFactor(iCg) = Regex.Replace(vEqFactor(iCg), "(\(|\))", "")
                auxDec = Long.Parse(vEqFactor(iCg), NumberStyles.AllowHexSpecifier)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Throw New Exception("Fn error")
            End Try
            f.coef = New complejos(auxDec.ToString)
            iCg += 1

        ElseIf fn = "bin2dec" Then
            Throw New Exception("Fn error")

        ElseIf fn = "e" OrElse fn = "pi" Then 'en principio, cualquier constante

            f.coef = operar(fn, auxCmp)

            iCg += 1

        Else
            Try
                iCg += 2
                While vEqFactor(iCg) = ""
                    iCg += 1
                End While
                Dim signo As Integer = 1
                ' Each "-" before the argument flips its sign.
                While vEqFactor(iCg) = "-"
                    signo *= -1
                    iCg += 1
                End While
                vEqFactor(iCg) = Replace(vEqFactor(iCg), "(", "")
                vEqFactor(iCg) = Replace(vEqFactor(iCg), ")", "")
                auxCmp = New complejos(vEqFactor(iCg))
                If signo = -1 Then

                    auxCmp.opChgSgn()
                End If

                While vEqFactor(iCg) = ""
                    iCg += 1
                End While
                iCg += 1

                f.coef = operar(fn, auxCmp)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                retNecesitaAprox = True
            End Try
        End If

        ' The result is exactly one term holding the computed coefficient.
        ret.factor.Clear()

        ret.Agregar(f, False, redondeix)
        Return ret


    End Function
    ''' <summary>
    ''' Applies a named function to a complex value. abs, atan, asin, floor, round, sqr, sqrt, re,
    ''' im, e, pi, and acos of a real argument compute a Double that is returned with a zero
    ''' imaginary part. The other names build a complex result in ret2. e and pi ignore A, which may
    ''' then be Nothing. A name with no case returns 0.
    ''' </summary>
    Public Shared Function operar(operador As String, A As complejos) As complejos
        Dim B As Double
        If A IsNot Nothing Then B = A.C(0)
        Dim aux As Boolean = False
        Dim ret2 As complejos = Nothing
        Dim ret As Double = 0
        Dim int As Integer = 0
        Dim sender0 As CSender = New CSender(0, False)

        Select Case operador

            ' abs is the absolute value of the real part only.
            Case "abs"
                ret = A.C(0)
                If B < 0 Then ret *= -1
            Case "acos"
                ' Complex acos is computed as -i*ln(z + i*sqrt(1 - z^2)), with z^2 built without
                ' opMult when the real part is 0.
                If A.C(1) = 0 Then
                    ret = Math.Acos(B)
                Else
                    Dim z As New complejos(A.C(0), A.C(1))
                    Dim z2 As complejos
                    If A.C(0) = 0 Then
                        z2 = New complejos(0, -A.C(1) * A.C(1))
                    Else
                        z2 = complejos.opMult(z, z)
                    End If


                    Dim z3 As complejos = complejos.opResta(New complejos(1, 0), z2)
                    Dim z4 As complejos = complejos.opPower(sender0.nID, z3, 1 / 2)
                    Dim z5 As complejos = complejos.opMult(New complejos(0, 1), z4)
                    Dim z6 As complejos = complejos.opSuma(z, z5)
                    Dim z7 As complejos = complejos.opLn(sender0.nID, z6)
                    Dim z8 As complejos = complejos.opMult(New complejos(0, -1), z7)

                    ret2 = z8
                    aux = True
                End If
            Case "atan"
                ret = Math.Atan(B)
            Case "asin"
                ret = Math.Asin(B)

            Case "conj"
                ret2 = New complejos(A)
                ret2.C(1) *= -1
                aux = True

            Case "cos"
                ret2 = complejos.opCos(sender0.nID, A)
                aux = True
            Case "cosh"
                ret2 = complejos.opCosH(sender0.nID, A)
                aux = True


            Case "cot"
                Dim cos As complejos = complejos.opCos(sender0.nID, A)
                Dim sin As complejos = complejos.opSin(sender0.nID, A)
                ret2 = complejos.opDiv(sender0.nID, cos, sin)
                aux = True
            Case "csc"
                ret2 = complejos.opSin(sender0.nID, A)
                Dim c As New complejos(1, 0)
                ret2 = complejos.opDiv(sender0.nID, c, ret2)
                aux = True
            Case "e"
                ret = Math.E
            Case "exp"
                ret2 = complejos.opExp(sender0.nID, A)
                aux = True
            Case "floor"
                ret = Math.Floor(B)
            Case "im"
                ret = A.C(1)
            ' Logarithms are natural; log10 and log2 divide by ln 10 or ln 2, so log10(1000) = ln
            ' 1000 / ln 10 = 3. A real argument uses Math.Log, which gives NaN for a negative
            ' value.
            Case "log", "ln", "log10", "log2"
                If A.C(1) <> 0 Then
                    ret2 = complejos.opLn(sender0.nID, A)
                    aux = True
                Else
                    ret2 = New complejos(Math.Log(B), 0)
                    aux = True
                End If
                If operador = "log10" Then
                    ret2 = complejos.opDiv(int, ret2, New complejos(Math.Log(10), 0))
                ElseIf operador = "log2" Then
                    ret2 = complejos.opDiv(int, ret2, New complejos(Math.Log(2), 0))
                End If

            Case "mod"
                ret2 = New complejos(A.modulo(), 0)
                aux = True
            Case "norm"
                ret2 = New complejos(A.norm, 0)
                aux = True

            Case "pi"
                ret = Math.PI


            Case "round"
                ret = Math.Round(B)

            Case "re"
                ret = A.C(0)

            Case "sec"
                ret2 = complejos.opCos(sender0.nID, A)
                ret2 = complejos.opDiv(int, New complejos(1, 0), ret2)
                aux = True
            Case "sin"
                ret2 = complejos.opSin(sender0.nID, A)
                aux = True
            Case "sinh"
                ret2 = complejos.opSinH(sender0.nID, A)
                aux = True
            Case "sqr"
                ret = Math.Sqrt(B)
            Case "sqrt"
                ret = Math.Sqrt(B)
            Case "tan"
                Dim sin As complejos = complejos.opSin(sender0.nID, A)
                Dim cos As complejos = complejos.opCos(sender0.nID, A)
                ret2 = complejos.opDiv(sender0.nID, sin, cos)
                aux = True
            Case "tanh"
                Dim sinh As complejos = complejos.opSinH(sender0.nID, A)
                Dim cosh As complejos = complejos.opCosH(sender0.nID, A)
                ret2 = complejos.opDiv(sender0.nID, sinh, cosh)
                aux = True
        End Select


        ' aux marks a complex result already in ret2; otherwise the Double ret is wrapped as a
        ' complex number.
        If aux Then
        Else
            ret2 = New complejos(ret, 0)
        End If
        Return ret2
    End Function
    ''' <summary>
    ''' Same as the overload above, with nID passed to the division calls. Here acos uses the real
    ''' part only, and cot returns 1E+200 signed by the cosine's real part when the sine is zero,
    ''' instead of dividing.
    ''' </summary>
    Public Shared Function operar(nID As Integer, operador As String, A As complejos) As complejos
        Dim B As Double
        If A IsNot Nothing Then B = A.C(0)
        Dim aux As Boolean = False
        Dim ret2 As complejos = Nothing
        Dim ret As Double = 0
        Dim sender0 As CSender = New CSender(nID, False)

        Select Case operador

            Case "abs"
                ret = A.C(0)
                If B < 0 Then ret *= -1
            Case "acos"
                ret = Math.Acos(B)


            Case "atan"
                ret = Math.Atan(B)
            Case "asin"
                ret = Math.Asin(B)

            Case "conj"
                ret2 = New complejos(A)
                ret2.C(1) *= -1
                aux = True

            Case "cos"
                ret2 = complejos.opCos(sender0.nID, A)
                aux = True
            Case "cosh"
                ret2 = complejos.opCosH(sender0.nID, A)
                aux = True


            Case "cot"
                Dim cos As complejos = complejos.opCos(sender0.nID, A)
                Dim sin As complejos = complejos.opSin(sender0.nID, A)
                If sin.esCero Then
                    ret2 = New complejos(Math.Sign(cos.C(0)) * 1.0E+200, 0)
                Else
                    ret2 = complejos.opDiv(sender0.nID, cos, sin)
                End If

                aux = True
            Case "csc"
                ret2 = complejos.opSin(sender0.nID, A)
                Dim c As New complejos(1, 0)
                ret2 = complejos.opDiv(sender0.nID, c, ret2)
                aux = True
            Case "e"
                ret = Math.E
            Case "exp"
                ret2 = complejos.opExp(sender0.nID, A)
                aux = True
            Case "floor"
                ret = Math.Floor(B)
            Case "im"
                ret = A.C(1)
            Case "log", "ln", "log10", "log2"
                If A.C(1) <> 0 Then
                    ret2 = complejos.opLn(sender0.nID, A)
                    aux = True
                Else
                    ret2 = New complejos(Math.Log(B), 0)
                    aux = True
                End If
                If operador = "log10" Then
                    ret2 = complejos.opDiv(nID, ret2, New complejos(Math.Log(10), 0))
                ElseIf operador = "log2" Then
                    ret2 = complejos.opDiv(nID, ret2, New complejos(Math.Log(2), 0))
                End If

            Case "mod"
                ret2 = New complejos(A.modulo(), 0)
                aux = True
            Case "norm"
                ret2 = New complejos(A.norm, 0)
                aux = True

            Case "pi"
                ret = Math.PI


            Case "round"
                ret = Math.Round(B)

            Case "re"
                ret = A.C(0)

            Case "sec"
                ret2 = complejos.opCos(sender0.nID, A)
                ret2 = complejos.opDiv(nID, New complejos(1, 0), ret2)
                aux = True
            Case "sin"
                ret2 = complejos.opSin(sender0.nID, A)
                aux = True
            Case "sinh"
                ret2 = complejos.opSinH(sender0.nID, A)
                aux = True
            Case "sqr"
                ret = Math.Sqrt(B)
            Case "sqrt"
                ret = Math.Sqrt(B)
            Case "tan"
                Dim sin As complejos = complejos.opSin(sender0.nID, A)
                Dim cos As complejos = complejos.opCos(sender0.nID, A)
                ret2 = complejos.opDiv(sender0.nID, sin, cos)
                aux = True
            Case "tanh"
                Dim sinh As complejos = complejos.opSinH(sender0.nID, A)
                Dim cosh As complejos = complejos.opCosH(sender0.nID, A)
                ret2 = complejos.opDiv(sender0.nID, sinh, cosh)
                aux = True
        End Select


        If aux Then
        Else
            ret2 = New complejos(ret, 0)
        End If
        Return ret2
    End Function
    ''' <summary>
    ''' Reverse DNS lookup of an address given as text. IPAddress.Parse throws on malformed text,
    ''' and GetHostEntry queries the network.
    ''' </summary>
    Public Function getHostName(strIP As String) As String
        Dim ip As Net.IPAddress = Net.IPAddress.Parse(strIP)
        Dim iphe As Net.IPHostEntry = Net.Dns.GetHostEntry(ip)
        Return iphe.HostName()

    End Function
    ''' <summary>
    ''' Removes spaces and, when the text has no comma, strips outer brackets repeatedly while it is
    ''' longer than two characters, so "((x+1))" becomes "x+1". With a comma, as in the vector
    ''' "(1,2)", the brackets stay.
    ''' </summary>
    Public Shared Function delparentheses(e1 As String) As String
        e1 = Replace(e1, " ", "")
        If InStr(e1, ",") = 0 Then
            While e1.Length > 2 AndAlso Mid(e1, 1, 1) = "(" AndAlso Right(e1, 1) = ")"
                e1 = Mid(e1, 2, Len(e1) - 2)
            End While

        End If
        Return e1
    End Function
    ''' <summary>
    ''' Rewrites a formula in the variable x into JavaScript syntax. Powers of x become repeated
    ''' products, a digit before x gets "*", sqr and sqrt become pow(...,0.5), and function names
    ''' get the Math. prefix. Returns Nothing if any step throws.
    ''' </summary>
    Public Shared Function convertirAJS(e1 As String) As String
        Dim pCe As Integer
        Dim nPar As Integer
        Try
            e1 = Replace(e1, "<br>", "")
            e1 = Replace(e1, "<BR>", "")

            e1 = Replace(e1, "--", "+")
            e1 = Replace(e1, "^+", "^")
            Dim j As Integer
            Dim e As String = e1

            ' x^n is first written as xn; then each xn for n from 100 down to 2 is expanded into n
            ' factors, so x^3 becomes x*x*x. Going downward means x23 is handled before x2 could
            ' match its start.
            e = Replace(e, "x^", "x")
            Dim i As Integer = 100

            Dim aux As String
            Dim nexp As String

            Do

                If InStr(e, "x" & i.ToString(us)) > 0 Then

                    nexp = ""
                    For j = 1 To i
                        nexp += "x*"
                    Next
                    nexp = Mid(nexp, 1, Len(nexp) - 1)
                    e = Replace(e, "x" & i.ToString(us), nexp)

                End If
                i -= 1
            Loop Until i < 2

            i = 0

            Do

                ' A digit directly before x gets "*", so "3x" becomes "3*x".
                e = Replace(e, i.ToString(us) & "x", i.ToString(us) & "*x")
                i += 1
            Loop Until i > 9

            e = Replace(e, " ", "")
            e = Replace(e, ";", ",")
            If InStr(e, "sqr") Then


                ' Each pass replaces the first sqr or sqrt call. pAb is the bracket after the
                ' name, and the scan stops at the ")" that takes the depth below zero. The call
                ' becomes pow(argument,0.5), so "2*sqrt(x+1)" becomes "2*pow(x+1,0.5)". Passes
                ' repeat until no "sqr" remains.
                While True

                    Dim l As Integer = 0
                    aux = e
                    nexp = "sqr"
                    l = InStr(l + 1, e, "sqr")


                    If l = 0 Then Exit While
                    If Mid(e, l, 4) = "sqrt" Then
                        nexp = "sqrt"
                    End If

                    Dim pAb As Integer = InStr(l + 2, aux, "(")
                    Dim Stmp As Integer
                    nPar = 0
                    For i = pAb To aux.Length - 1

                        If aux(i) = "(" Then
                            nPar += 1
                        End If

                        If aux(i) = ")" Then
                            nPar -= 1
                            If nPar < 0 Then
                                pCe = i
                                Exit For
                            End If

                        End If
                    Next


                    Stmp = pCe + 1

                    Dim Fn As String = Mid(aux, pAb + 1, Stmp - pAb - 1)
                    Dim sAnt As String = ""
                    Dim sPost As String = ""

                    If l > 1 Then
                        sAnt = Left(aux, l - 1)
                    End If
                    If Stmp + 1 <= Len(aux) Then sPost = Mid(aux, Stmp + 1)
                    Dim Fn2 As String = sAnt & "pow(" & Fn & ",0.5)" & sPost


                    e = Fn2


            End While

            End If


            e = Replace(e, "abs", "Math.abs")

            e = Replace(e, "pow", "Math.pow")

            ' Names that contain a later search word first get a placeholder (atn, asn, acs, sih,
            ' coh, l10, l2), so the later "tan", "sin", "cos" and "log" replacements do not hit
            ' them; the placeholders are restored further down.
            e = Replace(e, "atan", "Math.atn")

            e = Replace(e, "asin", "Math.asn")

            e = Replace(e, "acos", "Math.acs")

            e = Replace(e, "sinh", "Math.sih")
            e = Replace(e, "cosh", "Math.coh")


            e = Replace(e, "sec", "Math.sec")

            e = Replace(e, "sin", "Math.sin")

            e = Replace(e, "cos", "Math.cos")

            e = Replace(e, "exp", "Math.exp")

            e = Replace(e, "tan", "Math.tan")

            e = Replace(e, "log10", "Math.l10")

            e = Replace(e, "log2", "Math.l2")
            e = Replace(e, "log", "Math.log")

            ' Both PI and pi become Math.PI.
            e = Replace(e, "PI", "Math.PI")

            e = Replace(e, "pi", "Math.PI")

            e = Replace(e, "floor", "Math.floor")

            e = Replace(e, "Math.atn", "Math.atan")

            e = Replace(e, "Math.asn", "Math.asin")

            e = Replace(e, "Math.acs", "Math.acos")

            e = Replace(e, "Math.sih", "Math.sinh")
            e = Replace(e, "Math.coh", "Math.cosh")

            e = Replace(e, "Math.l10", "Math.log10")
            e = Replace(e, "Math.l2", "Math.log2")
            e = Replace(e, "Math.Math", "Math")
            e = Replace(e, "math.Math", "Math")

            ' Adjacent brackets get an explicit "*".
            e = Replace(e, ")(", ")*(")
            Return e


        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim errStr As String = ex.ToString

        End Try
        convertirAJS = Nothing
    End Function
    ''' <summary>
    ''' Rewrites every "^" in e1 into a pow form and returns True when a non-integer exponent sits
    ''' on a base containing the first character of var. A whole exponent n becomes (1) for 0, the
    ''' base itself for 1 or -1, and pow(base,|n|) otherwise, wrapped as (1/(...)) when n is
    ''' negative. Other exponents become pow(base;exponent) with ";". Throws message 33 when a base
    ''' or exponent cannot be delimited.
    ''' </summary>
    Public Shared Function necesitaAprox(nID As Integer, ByRef e1 As String, var As String) As Boolean
        Dim i As Integer
        Dim nexp As Integer
        Dim nums As String = ",.0123456789"
        Dim aux As String
        Dim esNumero As Boolean
        Dim ret As Boolean = False
        Dim aux0 As String
        Dim aux3 As String
        Dim var0 As String
        Dim letras As String = "abcdefghijklmnopqrstuvwxyz"
        ' The loop body runs once; Continue For skips the rewrite when e1 has no "^".
        For f As Integer = 1 To 1
            var0 = var(0)
            aux = "^"
            Dim t() As String = Split(e1, aux)

            If t.Length <= 1 Then Continue For

            aux0 = e1
            Dim ini As Integer

            ini = InStr(aux0, "^")


            If ini <= 1 Then GoTo end0
            Dim santes As String


            ' Trace for "2*x^3": the backward scan stops at the single letter x, the forward scan
            ' takes the digit 3, and the text becomes "2*(pow(x,3))". A bracketed base such as
            ' "(x+1)" is taken whole by matching brackets, and a number such as 12.5 is collected
            ' character by character.
            Do While ini > 1

                santes = ""
                Dim nAbiertos As Integer = 0
                Dim nCerrados As Integer = 0
                Dim i3 As Integer = -1
                Dim i2 As Integer = ini - 1
                For i = ini - 1 To 1 Step -1
                    If aux0(i - 1) = ")" Then
                        nCerrados += 1
                        Continue For
                    End If
                    If nAbiertos = nCerrados AndAlso aux0(i - 1) = "(" Then
                        Exit For
                    End If
                    If aux0(i - 1) = "(" Then
                        nAbiertos += 1
                        If nAbiertos = nCerrados Then
                            i3 = i
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If nAbiertos = nCerrados AndAlso InStr(letras, aux0(i - 1)) <> 0 Then
                        i3 = i
                        Exit For
                    End If
                    If nAbiertos = nCerrados AndAlso InStr(nums, aux0(i - 1)) <> 0 Then
                        i3 = i

                    ElseIf nAbiertos = nCerrados Then
                        If i3 = -1 Then
                            i3 = i
                        End If
                        Exit For
                    End If

                Next

                If i3 < 1 OrElse i2 - i3 + 1 < 1 Then
                    GoTo end0
                End If

                ' A "-" right before the base is taken with it and later placed outside the pow
                ' form.
                If i3 > 1 AndAlso Mid(aux0, i3 - 1, 1) = "-" Then
                    i3 = i3 - 1
                End If
                santes = Mid(aux0, i3, i2 - i3 + 1)


                Dim sdespues As String = ""
                nAbiertos = 0
                nCerrados = 0
                Dim iExp As Integer = ini + 1
                Dim auxF As Integer
                For i = ini + 1 To Len(aux0)
                    If nAbiertos = nCerrados AndAlso aux0(i - 1) = ")" Then
                        Exit For
                    End If
                    If aux0(i - 1) = ")" Then
                        nCerrados += 1
                        If nAbiertos = nCerrados Then
                            auxF = i
                            Exit For
                        Else
                            Continue For
                        End If
                    End If
                    If aux0(i - 1) = "(" Then
                        nAbiertos += 1
                        Continue For
                    End If
                    If nAbiertos = nCerrados AndAlso InStr(letras, aux0(i - 1)) <> 0 Then
                        auxF = i
                        Exit For
                    End If
                    If nAbiertos = nCerrados AndAlso (InStr(nums, aux0(i - 1)) <> 0 OrElse (aux0(i - 1) = "-" AndAlso i = ini + 1)) Then
                        auxF = i
                    ElseIf nAbiertos = nCerrados Then
                        Exit For
                    End If
                Next
                If iExp < 1 OrElse auxF - iExp + 1 < 1 Then
                    GoTo end0
                End If


                sdespues = Mid(aux0, iExp, auxF - iExp + 1)
                esNumero = True

                Try
                    aux3 = sdespues
                    ' In a culture with a decimal comma, "12,5" parses as 12.5, so "." is changed
                    ' to "," before Integer.Parse reads the exponent.
                    If 12.5 = Double.Parse("12,5") Then
                        aux3 = Replace(aux3, ".", ",")
                    End If
                    nexp = Integer.Parse(aux3)
                Catch ex As Exception
                    ' A non-integer exponent leaves esNumero False, and it makes the result True
                    ' only if the base contains the first character of var.
                    dlg_Log.logfile(ex, "")
                    If InStr(LCase(santes), var0) <> 0 Then
                        ret = True
                    End If
                    esNumero = False
                End Try
                Dim sgn As String = ""

                If Len(santes) Then
                    If Mid(santes, 1, 1) = "-" Then
                        sgn = "-"
                        santes = Mid(santes, 2)
                    End If
                End If

                'sdespues contiene el exponente
                'santes contiene la base
                If esNumero Then
                    Dim av As Integer = Math.Abs(nexp)
                    Dim s3 As String
                    If nexp = 0 Then
                        s3 = "1"
                    ElseIf av = 1 Then
                        s3 = santes
                    Else
                        s3 = ""
                        s3 = "pow" & "(" & santes & "," & av.ToString & ")"
                    End If
                    If nexp < 0 Then
                        s3 = sgn & "(1/(" & s3 & "))"
                    Else
                        s3 = sgn & "(" & s3 & ")"
                    End If
                    Dim eauxt As String
                    If i3 = 1 Then
                        eauxt = s3

                    Else
                        eauxt = Mid(aux0, 1, i3 - 1) & s3
                    End If
                    ' The text after the exponent is appended, and the search restarts at the next
                    ' "^" in the rewritten text.
                    If auxF + 1 <= Len(aux0) Then eauxt = eauxt & Mid(aux0, auxF + 1)
                    aux0 = eauxt

                Else
                    Dim eauxt As String
                    If i3 = 1 Then
                        eauxt = "pow(" & santes & ";" & sdespues & ")"

                    Else
                        eauxt = Mid(aux0, 1, i3 - 1) & "pow(" & santes & ";" & sdespues & ")"
                    End If
                    If auxF + 1 <= Len(aux0) Then eauxt = eauxt & Mid(aux0, auxF + 1)
                    aux0 = eauxt
                End If


                ini = InStr(aux0, "^")
            Loop
            e1 = aux0
        Next

        ' Implicit products after a digit get "*": "2x" becomes "2*x" and "3(" becomes "3*(".
        For i = 0 To 9
            e1 = Replace(e1, i.ToString(us) & "x", i.ToString(us) & "*x")
            e1 = Replace(e1, i.ToString(us) & "(", i.ToString(us) & "*(")
        Next


        Return ret
end0:

        aux = messages.msg(nID, 33) 'Verifique la ecuacion

        Throw New Exception(aux)
    End Function
    ''' <summary>
    ''' Checks bracket balance, treating [ ] and { } as ( ). Other characters are blanked, and
    ''' passes pair each "(" with the next ")" after it and blank both, until a pass finds no pair.
    ''' The first leftover "(" is reported as unclosed (message 3), or else the first leftover ")"
    ''' as extra (message 4), with that character of the original text in a red span. Without
    ''' errormsg, the result is True when balanced and False otherwise. Example: "(a+b))" leaves the
    ''' ")" at position 6.
    ''' </summary>
    Public Shared Function testParentesis(nID As Integer, e0 As String, errormsg As Boolean) As Boolean
        Dim nP As Integer = -1

        Dim eSB As New StringBuilder(e0)

        Dim eSB0 As New StringBuilder(e0)

        Dim eSBTmp As String
        Try
            eSB.Replace("[", "(")
            eSB.Replace("{", "(")
            eSB.Replace("]", ")")
            eSB.Replace("}", ")")

            For nP = 0 To eSB.Length - 1

                If eSB(nP) <> "(" AndAlso eSB(nP) <> ")" Then
                    eSB(nP) = " "c
                End If
            Next

            Dim iniExp1 As String = "[^\(\)]"
            Dim cambio As Boolean = False
            Do
                nP = 0
                cambio = False
                While True
                    While nP < eSB.Length AndAlso eSB(nP) <> "("
                        nP += 1
                    End While
                    If nP + 1 >= eSB.Length Then
                        Exit While
                    End If

                    Dim i1 As Integer = nP + 1
                    While i1 < eSB.Length AndAlso eSB(i1) <> ")"
                        i1 += 1
                    End While
                    If i1 >= eSB.Length Then
                        Exit While
                    End If
                    eSB(nP) = " "c
                    eSB(i1) = " "c
                    nP = i1 + 1
                    cambio = True
                End While

            Loop While cambio

            eSBTmp = eSB.ToString
            nP = InStr(eSBTmp, "(")
            Dim iniParent As Integer = 0

            If nP = 0 Then
                iniParent = -InStr(eSBTmp, ")")
                nP = Math.Abs(iniParent)
            End If
            Dim aux2 As String = ""
            If nP <> 0 Then
                If nP > 1 Then aux2 = Mid(eSB0.ToString, 1, nP - 1)
                aux2 = aux2 & "<span style=""color:red"">" & Mid(eSB0.ToString, nP, 1) & "</span>"
                If nP + 1 < eSB0.Length Then
                    aux2 = aux2 & Mid(eSB0.ToString, nP + 1)
                End If
            End If
            ' nP is negated for a leftover ")", so its sign selects the message below.
            If nP = -iniParent Then nP = iniParent
            If nP > 0 AndAlso errormsg Then

                Throw New Exception("" & Replace(messages.msg(nID, 3), "@@", " ") & "<br />" & aux2)

            ElseIf nP < 0 AndAlso errormsg Then
                Throw New Exception(Replace(messages.msg(nID, 4), "@@", " ") & "<br />" & aux2)
            ElseIf nP <> 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim yy As String = ex.Message

            Throw New Exception(yy)
        Finally
        End Try

    End Function
    ''' <summary>
    ''' Same check and messages as testParentesis, done with regular expressions. Each "()" with its
    ''' surrounding blanks is overwritten by the same number of spaces, so positions still match the
    ''' original text for the red highlight.
    ''' </summary>
    Shared Function testParentesisOLDBO2(nID As Integer, e1 As String, errormsg As Boolean) As Boolean
        Dim nP As Integer = -1

        Dim e0 As String = e1

        Try


            e1 = Replace(e1, "[", "(")
            e1 = Replace(e1, "{", "(")
            e1 = Replace(e1, "]", ")")
            e1 = Replace(e1, "}", ")")

            Dim iniExp1 As String = "[^\(\)]"

            e1 = Regex.Replace(e1, iniExp1, " ")

            Dim dExp As String = "(\s*\(\s*\)\s*)"
            While Regex.IsMatch(e1, dExp)
                Dim i As System.Text.RegularExpressions.Match = Regex.Match(e1, dExp)
                Dim sAux As String = StrDup(i.Length, " ")
                Dim algo As String = ""
                If i.Index <> 0 Then algo = Mid(e1, 1, i.Index)
                algo &= sAux
                If i.Index + 1 + Len(sAux) <= e1.Length Then
                    algo &= Mid(e1, i.Index + 1 + Len(sAux))
                End If
                e1 = algo
            End While
            nP = InStr(e1, "(")
            Dim iniParent As Integer = 0

            If nP = 0 Then
                iniParent = -InStr(e1, ")")
                nP = Math.Abs(iniParent)
            End If
            Dim aux2 As String = ""
            If nP <> 0 Then
                If nP > 1 Then aux2 = Mid(e0, 1, nP - 1)
                aux2 = aux2 & "<span style=""color:red"">" & Mid(e0, nP, 1) & "</span>"
                If nP + 1 < e0.Length Then
                    aux2 = aux2 & Mid(e0, nP + 1)
                End If
            End If
            If nP = -iniParent Then nP = iniParent
            If nP > 0 AndAlso errormsg Then

                Throw New Exception("" & Replace(messages.msg(nID, 3), "@@", " ") & "<br />" & aux2)

            ElseIf nP < 0 AndAlso errormsg Then
                Throw New Exception(Replace(messages.msg(nID, 4), "@@", " ") & "<br />" & aux2)
            ElseIf nP <> 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim yy As String = ex.Message

            Throw New Exception(yy)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Counting version of the balance check. Non-bracket characters are removed, and "()" pairs
    ''' are deleted until none remain. The length of what is left goes into message 3, or into
    ''' message 4 when it starts with ")"; "((a)" leaves "(" and reports 1. The static counters are
    ''' reset on every call.
    ''' </summary>
    Shared Function testParentesisOldBO(nID As Integer, e1 As String, errormsg As Boolean) As Boolean
        Static estPar As Integer = -1
        Static estCerr As Integer = 0
        Static estAbierto As Integer = 0

        Try


            e1 = Replace(e1, "[", "(")
            e1 = Replace(e1, "{", "(")
            e1 = Replace(e1, "]", ")")
            e1 = Replace(e1, "}", ")")

            Dim iniExp1 As String = "[^\(\)]"

            e1 = Regex.Replace(e1, iniExp1, "")
            While InStr(e1, "()") <> 0
                e1 = Replace(e1, "()", "")
            End While
            Dim L1 As Integer = Len(e1)
            estPar = -1
            estCerr = 0
            estAbierto = 0


            If L1 <> 0 AndAlso e1(0) = ")" Then
                L1 = -L1
            End If
            If L1 > 0 AndAlso errormsg Then

                Throw New Exception(Replace(messages.msg(nID, 3), "@@", L1.ToString(us)))
            ElseIf L1 < 0 AndAlso errormsg Then
                Throw New Exception(Replace(messages.msg(nID, 4),
                                     "@@", (-L1).ToString(us)))
            ElseIf L1 <> 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim w As String = ex.Message

            Throw New Exception(w)
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Formats val with an explicit sign for use inside a sum. Text longer than two characters that
    ''' starts with "(", "(-" or "(+" loses its brackets, keeping a "-" sign; any other such text
    ''' gets a leading "+", after which "+-" collapses to "-". Example: 12.5 gives "+12.5" and -3.25
    ''' gives "-3.25". Text of two characters or fewer, such as that of 0 or 42, is returned without
    ''' a sign.
    ''' </summary>
    Public Shared Function aStrSinParentesis(val As Double) As String

        aStrSinParentesis = aStr(val)
        If Len(aStrSinParentesis) > 2 Then
            If Mid(aStrSinParentesis, 1, 2) = "(-" Then
                aStrSinParentesis = "-" & Mid(aStrSinParentesis, 3, Len(aStrSinParentesis) - 3)
            ElseIf Mid(aStrSinParentesis, 1, 2) = "(+" Then
                aStrSinParentesis = Mid(aStrSinParentesis, 3, Len(aStrSinParentesis) - 3)
            ElseIf Mid(aStrSinParentesis, 1, 1) = "(" Then
                aStrSinParentesis = Mid(aStrSinParentesis, 2, Len(aStrSinParentesis) - 2)
            Else
                aStrSinParentesis = "+" & aStrSinParentesis
            End If
        End If
        aStrSinParentesis = Replace(aStrSinParentesis, "+-", "-")
    End Function
    ''' <summary>
    ''' 0 gives "0"; any other value is formatted with the en-US culture, so the decimal separator
    ''' is ".".
    ''' </summary>
    Public Shared Function aStr(val As Double) As String

        If val = 0 Then Return "0"

        Dim es As String = val.ToString(us)

        If (val = Math.Round(val)) OrElse (val = Math.Round(val, 1)) Then
            Return es
        End If

        Return val.ToString(us)

    End Function
    ''' <summary>
    ''' Compares two texts ignoring spaces; letter case still counts.
    ''' </summary>
    Public Shared Function strIgual(e1 As String, e2 As String) As Boolean
        e1 = Replace(e1, " ", "")
        e2 = Replace(e2, " ", "")
        Return e1 = e2
    End Function

    ''' <summary>
    ''' Tries to give expr only non-negative integer exponents. Any non-integer exponent returns
    ''' False. With no negative exponent, the denominator is dropped and True is returned.
    ''' Otherwise, and only when usaIgual is True, every exponent in numerator and denominator is
    ''' raised by k, the largest negative magnitude found; x^2 + x^-1 with k = 1 becomes x^3 + x^0.
    ''' newFormula is set from expr before any change and again after each change.
    ''' </summary>
    Public Shared Function exponentesEnterosPositivos(expr As CExpresio, ByRef newFormula As String, usaIgual As Boolean) As Boolean

        newFormula = CExpresio.aStrTodo(expr, expr.vars, False)
        Dim i, j As Integer
        Dim minNumerador As Integer = 0
        Dim minDenominador As Integer = 0

        Dim hayDecimal As Boolean = False
        If expr.den IsNot Nothing AndAlso expr.den.Count <> 0 Then
            For i = 0 To expr.den.Count - 1
                For j = 0 To expr.den(i).exp.length - 1
                    If Math.Floor(expr.den(i).exp(j)) <> expr.den(i).exp(j) Then Return False
                    If expr.den(i).exp(j) < 0 Then
                        minDenominador = Math.Max(minDenominador, -expr.den(i).exp(j))
                        hayDecimal = True
                    End If
                Next
            Next
        End If

        For i = 0 To expr.factor.Count - 1
            If expr.factor(i).exp Is Nothing Then Continue For
            For j = 0 To expr.factor(i).exp.length - 1
                If Math.Floor(expr.factor(i).exp(j)) <> expr.factor(i).exp(j) Then Return False
                If expr.factor(i).exp(j) < 0 Then
                    minNumerador = Math.Max(minNumerador, -expr.factor(i).exp(j))
                    hayDecimal = True
                End If
            Next

        Next
        If Not hayDecimal Then
            expr.den = Nothing
            newFormula = CExpresio.aStrTodo(expr, expr.vars, False)
            Return True
        End If
        If Not usaIgual And hayDecimal Then
            Return False

        End If

        ' Numerator and denominator are shifted by the same k, which keeps their ratio. With no
        ' denominator, the whole expression is multiplied by each variable to the power k, which
        ' keeps its nonzero roots but not its value.
        For i = 0 To expr.factor.Count - 1
            If expr.factor(i).exp Is Nothing Then expr.factor(i).exp = New Double(0) {0}
            For j = 0 To expr.factor(i).exp.length - 1
                expr.factor(i).exp(j) += Math.Max(minNumerador, minDenominador)

            Next
        Next

        If expr.den IsNot Nothing AndAlso expr.den.Count <> 0 Then
            For i = 0 To expr.den.Count - 1

                If expr.den(i).exp Is Nothing Then expr.den(i).exp = New Object(0) {}
                For j = 0 To expr.den(i).exp.length - 1
                    expr.den(i).exp(j) += Math.Max(minNumerador, minDenominador)

                Next
            Next
        End If

        newFormula = CExpresio.aStrTodo(expr, expr.vars, False)

        Return True
    End Function

End Class
End Namespace
