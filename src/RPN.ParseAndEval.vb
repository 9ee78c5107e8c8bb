' Turns an infix expression, which may be laid out as a matrix with spaces and line breaks, into a
' postfix list of integer codes, then evaluates or partly folds that list over ComplexOld values.
' parse tokenizes with the shared regex and runs a shunting-yard pass that fills vOutput. It
' stores each number literal in vCjo at the position where it was output, and records variable
' names through AddVar. eval walks vOutput with a stack of slot indices and reads variables from
' the shared vVarsCjos, which must first hold a value for every index in vars. opReduce folds
' operations whose operands are all known and rewrites vOutput, vCjo and mc in place, so a later
' eval sees the folded values.
Namespace WinDipoles
Partial Public Class RPN
    ''' <summary>
    ''' Token matches in the order they are processed, including each inserted '*' and the matches
    ''' produced by substitution; parse trims it to imc entries at the end.
    ''' </summary>
    Private mc() As Text.RegularExpressions.Match
    Private imc As Integer
    ''' <summary>
    ''' Postfix codes. Each is a category (a multiple of clasifStep) plus a layout flag (0, 2500,
    ''' 5000 or 7500) plus an index below 2500. Operators are the plain codes 1 to 8 plus a flag.
    ''' </summary>
    Private vOutput() As Integer
    ''' <summary>
    ''' Distinct variable names in the order first seen; the low part of a var code indexes this
    ''' array and vVarsCjos.
    ''' </summary>
    Public vars() As String = {}
    Public ivar As Integer
    ''' <summary>
    ''' Literal values, indexed by the output position at which the number or 'i' was emitted.
    ''' </summary>
    Private vCjo() As ComplexOld = {}
    ''' <summary>
    ''' Original matches that were replaced by substitution text, in order of appearance.
    ''' </summary>
    Private vSubstitutedElem() As Text.RegularExpressions.Match = {}
    Private iSubstElem As Integer
    ''' <summary>
    ''' Shared by every instance; eval reads vVarsCjos(var index), so it must be assigned before
    ''' eval runs on any expression that has variables.
    ''' </summary>
    Public Shared vVarsCjos As ComplexOld() = Nothing




    'Tomado de https://en.wikipedia.org/wiki/Reverse_Polish_notation
    Public Shared Function parse(ByVal expression As String, ByVal bIgnoreWhiteSpace As Boolean) As RPN
        Dim RPNObj As New RPN()
        Dim i As Integer

        Try
            ' The num alternative has only optional parts, so it gives an empty match wherever
            ' nothing else matches, including at the end of the string; the loop stops at the
            ' first such match.
            Dim mcc As Text.RegularExpressions.MatchCollection = re.Matches(expression)
            Dim iVarsInStack As Integer = 0
            Dim c As Integer
            Dim iGroup As Integer
            Dim output As Integer = 0
            Dim nOutput As Integer = 0

            Dim tmpl As Integer

            ' Buffers are sized at twice the match count (plus one, since VB bounds are upper
            ' indices) because an implied '*' and substitution text add tokens that mcc does not
            ' contain.
            tmpl = mcc.Count * 2
            Dim vStack(tmpl) As Integer
            RPNObj.vOutput = New Integer(tmpl) {}

            RPNObj.vSubstitutedElem = New Text.RegularExpressions.Match(tmpl) {}
            RPNObj.mc = New Text.RegularExpressions.Match(tmpl) {}
            RPNObj.vCjo = New ComplexOld(tmpl) {}
            Dim tp, tp0 As vTipo
            ' tp0 is the type of the previous significant token; -1 means nothing has been read
            ' yet, which counts like a line start for unary signs.
            tp0 = -1
            Dim substituted As Boolean = False
            ' pendingAction is the layout flag added to the next operand's code. A space sets
            ' newColumn, a line break sets newRow or newMatrixOld, and each operand, function or
            ' constant resets it to operator (0).
            Dim pendingAction As outType = outType.[operator]
            Dim matchStr As String
            i = 0
            RPNObj.imc = 0
            ' mc is filled lazily: slot imc is taken from mcc only when no '*' or substituted
            ' match has already been placed there.
            RPNObj.mc(RPNObj.imc) = mcc.Item(i)
            pendingAction = outType.[operator]
            Do

                Dim tmpMc As Text.RegularExpressions.Match = RPNObj.mc(RPNObj.imc)
                matchStr = tmpMc.ToString
                If matchStr.Length = 0 Then Exit Do
                ' The first named group that captured text gives the token kind; tp is its offset
                ' from iIni, and this works only because vTipo lists the kinds in the same order
                ' as the pattern's groups.
                iGroup = iIni
                Do While tmpMc.Groups(iGroup).Length = 0
                    iGroup += 1
                Loop
                tp = iGroup - iIni

                If bIgnoreWhiteSpace Then
                    ' Skipped whitespace jumps past the tp0 update, so with bIgnoreWhiteSpace "2
                    ' -1" reads as 2-1. When spaces count, the same text gives two columns, 2 and
                    ' -1.
                    If tp = vTipo.space OrElse tp = vTipo.Cr Then GoTo siguiente
                End If
                Select Case tp
                    Case vTipo.[Operator]
                        ' o2 is the operator's 1-based position in sOptors: '-'=2, '+'=3, '*'=4,
                        ' '/'=5, '^'=6, '%'=7, '!'=8, '('=9, ')'=10.
                        Dim o2 As Integer = InStr(sOptors, matchStr)
                        ' A '-' at the start or after an operator, space or line break becomes
                        ' negation, code 1. For "2*-3" the output is 2 3 1 4, which is 2*(-3).
                        If o2 = 2 AndAlso (((tp0 = 0 AndAlso i > 0) OrElse (i = 0 OrElse tp0 = -1 OrElse tp0 = vTipo.Cr)) OrElse tp0 = vTipo.space) Then 'resta o negacion?
                            o2 = 1
                        ElseIf o2 = 3 AndAlso (((tp0 = 0 AndAlso i > 0) OrElse (i = 0 OrElse tp0 = -1 OrElse tp0 = vTipo.Cr)) OrElse tp0 = vTipo.space) Then 'positivo.
                            GoTo siguiente
                        ElseIf o2 >= 9 Then
                            If o2 = 9 Then
                                ' A '(' after a number or a ')' gets an implied '*', so "2(3)"
                                ' becomes 2*(3). The '*' goes into the next mc slot and i steps back, so
                                ' the same '(' is read again from mcc after it.
                                If (c = 10 AndAlso tp0 <> vTipo.space AndAlso tp0 <> vTipo.Cr) OrElse tp0 = vTipo.num Then
                                    Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches("*", pattern)
                                    RPNObj.mc(RPNObj.imc + 1) = mcc2.Item(0)
                                    i = i - 1
                                    GoTo continuar
                                End If
                                ' '(' is pushed as 90000 plus its mc slot, so code/10000 = 9 tells
                                ' it apart from operators (below 10000) and functions (10000 to
                                ' 19999).
                                vStack(iVarsInStack) = clasifStep * o2 + RPNObj.imc 'store without prior High bit
                                iVarsInStack += 1
                                c = o2
                                GoTo continuar
                            Else 'Right parenthesis found 
                                Dim Lp As Boolean = False
                                ' Every operator above the matching '(' moves to the output; if
                                ' the stack empties first, the parentheses are unbalanced.
                                While iVarsInStack > 0
                                    output = vStack(iVarsInStack - 1)
                                    If Math.Floor(output / 10000) = Math.Floor(outType.leftParenth / 10000) Then
                                        Lp = True
                                        Exit While
                                    Else
                                        RPNObj.vOutput(nOutput) = output
                                        nOutput += 1
                                        iVarsInStack -= 1 'pop.
                                    End If
                                End While
                                If Not Lp Then Throw New Exception("Error, missing matching parenthesis")
                                iVarsInStack -= 1        'remueve el parentesis izquierdo
                                'if the stack have a fn or wathever on top, put them on output
                                If iVarsInStack > 0 Then
                                    output = vStack(iVarsInStack - 1)
                                    If Math.Floor(output / 10000) = Math.Floor(outType.fn / 10000) Then
                                        RPNObj.vOutput(nOutput) = output  'put function on output
                                        nOutput += 1
                                        iVarsInStack -= 1
                                    End If
                                End If
                                c = o2
                                GoTo continuar
                            End If
                        End If
                        'se revisa precedencia o asociatividad ... no Parentesis
                        While iVarsInStack > 0
                            ' Mod 2500 strips the column flag, leaving the bare operator code for
                            ' the table lookups.
                            output = vStack(iVarsInStack - 1) Mod 2500
                            Dim pv As Boolean
                            ' Negation (o2 = 1) never pops anything, and popping stops at a '('
                            ' since its code is at least leftParenth.
                            If o2 > 1 AndAlso vStack(iVarsInStack - 1) < outType.leftParenth AndAlso isOperator(output) Then
                                If (op_left_assoc(o2) AndAlso op_preced(o2) <= op_preced(output)) OrElse (Not op_left_assoc(o2) AndAlso op_preced(o2) < op_preced(output)) OrElse (isOperator(o2) AndAlso (isFunction(output) OrElse isCustomFunc(output))) Then
                                    pv = True
                                Else
                                    pv = False
                                End If
                            Else
                                pv = False
                            End If

                            If pv Then
                                RPNObj.vOutput(nOutput) = vStack(iVarsInStack - 1)  'put operator on output
                                nOutput += 1
                                iVarsInStack -= 1
                            Else         'At this point we have a pending operator on the top of the Stack that is an Operator. o2 is a operator
                                Exit While
                            End If
                        End While
                        ' Operators keep only part of the layout flag: Mod 5000 maps newRow (5000)
                        ' to 0 and newMatrixOld (7500) to 2500, while newColumn stays 2500.
                        vStack(iVarsInStack) = o2 + (pendingAction Mod 5000)  'operator
                        iVarsInStack += 1
                        c = o2
                    Case vTipo.fn
                        ' A function name right after a number or 'i' gets an implied '*', as in
                        ' "2sin(x)".
                        If tp0 = vTipo.num OrElse tp0 = vTipo.img Then
                            Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches("*", pattern)
                            RPNObj.mc(RPNObj.imc + 1) = mcc2.Item(0)
                            i = i - 1               'reevaluate, it now matches * operator
                            GoTo continuar
                        End If
                        Dim ifn As Integer = Array.IndexOf(vFn, LCase(matchStr))
                        ' A function code is 10000 plus the name's index in vFn, with the name
                        ' lower-cased first so case does not matter.
                        vStack(iVarsInStack) = clasifStep + ifn
                        iVarsInStack += 1
                        pendingAction = outType.[operator]
                    Case vTipo.num   ' Resetear la preoperacion
                        ' A number after a ')' (c still 10, with no space or line break between)
                        ' or after 'i' gets an implied '*', as in "(2)3".
                        If (c = 10 AndAlso tp0 <> vTipo.space AndAlso tp0 <> vTipo.Cr) OrElse tp0 = vTipo.img Then
                            Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches("*", pattern)
                            RPNObj.mc(RPNObj.imc + 1) = mcc2.Item(0)
                            i = i - 1               'revalida teniendo en cuenta el *
                            GoTo continuar
                        End If
                        ' The number's code carries its own output position in the low part, and
                        ' its value goes to vCjo at that same position. "3+4" gives {20000, 20001,
                        ' 3}, with vCjo(0)=3 and vCjo(1)=4.
                        RPNObj.vOutput(nOutput) = outType.num + pendingAction + nOutput
                        RPNObj.vCjo(nOutput) = New ComplexOld(RPNObj.parseDbl(RPNObj.imc))
                        nOutput += 1
                        pendingAction = outType.[operator]
                    Case vTipo.img
                        If tp0 = vTipo.num Then
                            Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches("*", pattern)
                            RPNObj.mc(RPNObj.imc + 1) = mcc2.Item(0)
                            i = i - 1               'reevaluate, it now matches * operator
                            GoTo continuar
                        End If
                        ' 'i' is stored like a number, with the value (0,1) in its own vCjo slot.
                        RPNObj.vOutput(nOutput) = outType.img + pendingAction + nOutput
                        RPNObj.vCjo(nOutput) = (New ComplexOld(0, 1))
                        nOutput += 1
                        pendingAction = outType.[operator]
                    Case vTipo.var
                        If tp0 = vTipo.num Then
                            Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches("*", pattern)
                            RPNObj.mc(RPNObj.imc + 1) = mcc2.Item(0)
                            i = i - 1               'reevaluate, it now matches * operator
                            GoTo continuar
                        End If
                        ' A lone "e" is Euler's number; longer names that start with e stay
                        ' variables.
                        If matchStr.Length = 1 AndAlso matchStr = "e" Then GoTo esConstante
                        ' A var code is 40000 plus the flag plus the AddVar index, so repeated
                        ' names share one index.
                        RPNObj.vOutput(nOutput) = outType.var + pendingAction + RPNObj.AddVar(RPNObj.imc)
                        nOutput += 1
                        pendingAction = outType.[operator]
                    Case vTipo.Char2Subst
                        ' v2Substitute and vSubstituteBy are parallel arrays. The replacement text
                        ' is matched again and its non-empty matches go into the slots after imc,
                        ' so "⅞" becomes the five tokens ( 3 / 4 ) and these are read before the
                        ' next item of mcc.
                        Dim ich As Integer = Array.IndexOf(v2Substitute, matchStr)
                        matchStr = vSubstituteBy(ich)
                        RPNObj.vSubstitutedElem(RPNObj.iSubstElem) = tmpMc
                        substituted = True
                        Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches(matchStr, pattern)
                        RPNObj.iSubstElem += 1

                        For this = 0 To mcc2.Count - 1
                            If mcc2(this).ToString.Length > 0 Then
                                RPNObj.mc(RPNObj.imc + this + 1) = mcc2(this)
                            End If
                        Next
                    Case vTipo.Cr
                        ' A line break right after an operator starts a new matrix. Otherwise it
                        ' starts a new row, unless a new matrix is already pending.
                        If tp0 = vTipo.[Operator] Then pendingAction = outType.newMatrixOld
                        If pendingAction <> outType.newMatrixOld Then
                            pendingAction = outType.newRow
                        End If
                        If Not bIgnoreWhiteSpace Then
                            ' When whitespace counts, a line break or space flushes operators
                            ' (codes up to 7500) to the output and stops at a function or '('.
                            ' Each cell's postfix group is therefore complete before the next cell
                            ' begins.
                            While (iVarsInStack > 0 AndAlso vStack(iVarsInStack - 1) <= 7500)
                                RPNObj.vOutput(nOutput) = vStack(iVarsInStack - 1) 'grouping was removed var.
                                iVarsInStack -= 1 'pop.
                                nOutput += 1      'move pointer to output
                            End While
                        End If
                    Case vTipo.space
                        If Not bIgnoreWhiteSpace Then
                            While (iVarsInStack > 0 AndAlso vStack(iVarsInStack - 1) <= 7500)
                                RPNObj.vOutput(nOutput) = vStack(iVarsInStack - 1) 'grouping was removed var.
                                iVarsInStack -= 1 'pop.
                                nOutput += 1      'move pointer to output
                            End While
                        End If
                        ' The next operand's code carries the newColumn flag.
                        pendingAction = outType.newColumn
                    Case vTipo.cte
esConstante:
                        If tp0 = vTipo.num OrElse tp0 = vTipo.img Then
                            Dim mcc2 As Text.RegularExpressions.MatchCollection = Text.RegularExpressions.Regex.Matches("*", pattern)
                            RPNObj.mc(RPNObj.imc + 1) = mcc2.Item(0)
                            i = i - 1               'reevaluate, it now matches * operator
                            GoTo continuar
                        End If
                        ' A constant code is 110000 plus its index in vConst2 (0 for e, 1 for pi)
                        ' and has no layout flag.
                        Dim iconst As Integer = Array.IndexOf(vConst2, LCase(matchStr))
                        RPNObj.vOutput(nOutput) = outType.constant + iconst
                        nOutput += 1
                        pendingAction = outType.[operator]
                    Case Else
                End Select

continuar:
                ' Parentheses and substituted characters do not update tp0, so the token before
                ' them still decides unary
                ' signs and implied '*'. In "2*(-3)" the '-' still sees the '*' and becomes unary.
                If (tp <> 0 OrElse c < 9) AndAlso Not substituted Then tp0 = tp
                substituted = False
siguiente:
                ' Advance; if the next slot holds no inserted match, read the next item from mcc,
                ' and stop once mcc is used up.
                RPNObj.imc += 1
                If RPNObj.mc(RPNObj.imc) Is Nothing Then
                    i += 1
                    If i >= mcc.Count Then Exit Do
                    RPNObj.mc(RPNObj.imc) = mcc.Item(i)
                End If

            Loop
            ' Whatever is left on the stack goes to the output in pop order.
            While (iVarsInStack > 0)
                output = vStack(iVarsInStack - 1)
                RPNObj.vOutput(nOutput) = output
                iVarsInStack -= 1 'pop.
                nOutput += 1 'move pointer to output
            End While
            ' Trim the working buffers to the parts used; a count of zero leaves an empty array.
            ReDim Preserve RPNObj.vOutput(nOutput - 1)
            ReDim Preserve RPNObj.vSubstitutedElem(RPNObj.iSubstElem - 1)
            ReDim Preserve RPNObj.mc(RPNObj.imc - 1)
            ReDim Preserve RPNObj.vCjo(RPNObj.imc - 1)
        Catch ex As Exception
            Throw ex
        End Try

        Return RPNObj
    End Function

    ''' <summary>
    ''' Looks up the token text among the first ivar names with an exact, case-sensitive match,
    ''' appends it if absent, and returns its index. "x+y+x" gives 0, 1, 0.
    ''' </summary>
    Public Function AddVar(ByVal iMc As Integer) As Integer
        Try
            Dim vvar = mc(iMc).ToString
            Dim i = Array.IndexOf(vars, vvar, 0, ivar)
            If i = -1 Then
                ReDim Preserve vars(ivar)
                vars(ivar) = vvar : i = ivar : ivar += 1
            End If
            Return i
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Builds a text listing of vOutput for inspection. Each line shows the position, the raw code
    ''' and the category name, followed by the operator symbol, number value, function, constant or
    ''' variable name.
    ''' </summary>
    Public Function ToStringvOutput() As String
        Try
            Dim sum As String = ""
            Dim i As Integer
            For i = 0 To vOutput.Length - 1
                Dim myVect As Integer = vOutput(i)
                ' The category is the code rounded down to a multiple of 10000, which leaves 0 for
                ' every operator code.
                Dim Value As outType = 10000 * Math.Floor(vOutput(i) / 10000)
                sum = sum & vbCrLf & String.Format("{0:##0} {1} {2}", i, vOutput(i), Value.ToString)
                Select Case Value
                    Case outType.[operator]
                        Dim s2Mat = ""
                        Dim iOp = vOutput(i)
                        If iOp >= 7500 Then
                            iOp -= 7500 : s2Mat = " mtx."
                        ElseIf iOp >= 2500 Then
                            iOp -= 2500 : s2Mat = " c."
                        Else
                        End If
                        ' Code 1 is printed as ChgSign, because position 1 of sOptors is a space.
                        If iOp = 1 Then
                            sum = sum & " ChgSign() " & s2Mat
                        Else
                            sum = sum & " " & iOpToString(vOutput(i)) & " " & s2Mat
                        End If
                    Case outType.num
                        myVect -= outType.num
                        ' Removing the flag offset recovers the vCjo slot that parse stored the
                        ' value in.
                        Dim b = vOutput(i) - outType.num
                        Dim s2mat As String = ""
                        If b > 7500 Then
                            b -= 7500 : s2mat = " new mtx."
                        ElseIf b > 5000 Then
                            b -= 5000 : s2mat = " new row"
                        ElseIf b > 2500 Then
                            b -= 2500 : s2mat = " new col."
                        End If


                        sum = sum & "=" & vCjo(b).ToString & s2mat
                    Case outType.img
                    Case outType.fn
                        sum = sum & " " & vFn(myVect Mod 2500)
                    Case outType.constant
                        Select Case myVect Mod 2500
                            Case 0
                                sum = sum & " " & "e" & "=" & Math.E.ToString
                            Case 1
                                sum = sum & " " & "П" & "=" & Math.PI.ToString
                        End Select
                    Case outType.var
                        myVect -= outType.var
                        Dim iVar As Integer = myVect Mod 2500
                        If iVar < vars.Length Then
                            sum = sum & " " & vars(iVar)
                        End If
                End Select
            Next
            Return sum
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Evaluates the postfix list in one pass. It works on a copy of the values, so vCjo is left
    ''' unchanged, and returns the value made by the last entry; for a well-formed list that is the
    ''' whole expression.
    ''' </summary>
    Public Function eval() As ComplexOld
        Dim c As New ComplexOld()
        Try
            Dim carg As Integer = 0
            Dim vIndex(vOutput.Length - 1) As Integer
            Dim vIndexLen As Integer = 0
            Dim TmpIntA As Integer = 0
            Dim iVar As Integer = 0
            Dim i As Integer
            Dim o As Boolean = False
            ' The copy is extended by vOutput.Length slots, so constants and variables can use
            ' slot vCjo.Length + i without colliding with number slots.
            Dim vCjoClone(vCjo.Length - 1) As ComplexOld
            vCjoClone = DirectCast(vCjo.Clone, ComplexOld())
            ReDim Preserve vCjoClone(vCjo.Length + vOutput.Length - 1)

            For i = 0 To vOutput.Length - 1
                Dim myVect = vOutput(i)
                Dim value As outType = 10000 * Math.Floor(vOutput(i) / 10000)
                ' Category 0 is an operator and category 1 is a function; both consume operands
                ' from the stack.
                If value = 0 OrElse value = outType.fn Then
                    'Take action: operator, function, substitute var.
                    Dim op As Integer = vOutput(i)
                    Dim ocg As Integer = 1
                    If value = outType.[operator] Then
                        ' Layout flags mean nothing to evaluation and are stripped before the
                        ' operator code is used.
                        If op >= 7500 Then
                            op -= 7500
                        ElseIf op >= 2500 Then
                            op -= 2500
                        End If
                        ocg = op_arg_count(op)
                    ElseIf value = outType.fn Then
                        If op >= clasifStep Then op -= clasifStep 'funcion a la op con flag
                    End If
                    carg = ocg - 1


                    Dim a As New ComplexOld(), b As New ComplexOld()
                    ' For a binary operator, a is the second entry from the top and b is the top,
                    ' and one entry is popped. A unary operator or function reads the top without
                    ' popping, because its result goes back into the same slot.
                    If (ocg <= vIndexLen) Then
                        If ocg = 2 Then
                            a = vCjoClone(vIndex(vIndexLen - 2))
                            b = vCjoClone(vIndex(vIndexLen - 1))
                            vIndexLen -= 1
                        ElseIf ocg = 1 Then
                            a = vCjoClone(vIndex(vIndexLen - 1))
                        End If
                    Else
                        Throw New Exception("Error: missing an operand (or argument).")
                    End If

                    If value = outType.[operator] Then
                        Select Case op
                            Case 1
                                c = New ComplexOld(a)
                                c.opChgSgn()
                            Case 2
                                c = a - b
                            Case 3
                                c = a + b
                            Case 4
                                c = a * b
                            Case 5
                                c = a / b
                            Case 6
                                c = a ^ b
                            Case 7
                                c = a / 100
                            Case 8
                                c = New ComplexOld(1.0)
                                ' Multiplies a.Re, a.Re-1 and so on while the factor is at least
                                ' 1. For 5 that gives 120, for 3.5 it gives 3.5*2.5*1.5 = 13.125,
                                ' and below 1 the result is 1.
                                For rep As Double = a.Re To 1.0 Step -1
                                    c *= rep
                                Next
                        End Select
                    ElseIf value = outType.fn Then
                        Dim iFn As Integer = CInt(op Mod clasifStep)
                        Dim varParam As New ComplexOld()
                        If ocg > 0 Then varParam = a
                        ' Cases follow the vFn order. log and ln both give the natural log, and
                        ' sqrt and sqr both raise to 0.5.
                        Select Case iFn
                            Case 0
                                c = New ComplexOld(Math.Abs(varParam.Re), 0)
                            Case 1
                                c = ComplexOld.opLn(varParam) / Math.Log(2)
                            Case 2
                                c = New ComplexOld(Math.Atan((varParam.Re)), 0)
                            Case 3
                                c = ComplexOld.opCosH(varParam)
                            Case 4
                                c = New ComplexOld(Math.Acos((varParam.Re)), 0)
                            Case 5
                                c = ComplexOld.opLn(varParam) / Math.Log(10)
                            Case 6
                                c = ComplexOld.opLn(varParam)
                            Case 7
                                c = New ComplexOld(varParam.Re, 0)
                            Case 8
                                c = New ComplexOld(0, varParam.Im)
                            Case 9
                                c = New ComplexOld(varParam.opNorm(), 0)
                            Case 10
                                c = ComplexOld.opConj(varParam)
                            Case 11
                                c = ComplexOld.opSinH(varParam)
                            Case 12
                                c = New ComplexOld(Math.Asin(varParam.Re), 0)
                            Case 13
                                c = varParam ^ 0.5
                            Case 14
                                c = ComplexOld.opSinH(varParam) / ComplexOld.opCosH(varParam)
                            Case 15
                                c = ComplexOld.opSin(varParam) / ComplexOld.opCos(varParam)
                            Case 16
                                c = ComplexOld.opSin(varParam)
                            Case 17
                                c = ComplexOld.opCos(varParam)
                            Case 18
                                c = ComplexOld.opExp(varParam)
                            Case 19
                                c = New ComplexOld(1, 0) / ComplexOld.opCos(varParam)
                            Case 20
                                c = New ComplexOld(Math.Floor(varParam.Re), varParam.Im)
                            Case 21
                                c = New ComplexOld(Math.Round(varParam.Re), varParam.Im)
                            Case 22
                                c = varParam ^ 0.5
                            Case 23
                                c = ComplexOld.opLn(varParam)
                            Case 24
                                c = ComplexOld.opCos(varParam) / ComplexOld.opSin(varParam)
                            Case 25
                                c = 1 / ComplexOld.opSin(varParam)
                        End Select
                    End If
                    ' The result overwrites the slot now on top, which for a binary operator is
                    ' the first operand's slot. For "3+4", slots 0 and 1 are pushed, '+' pops one
                    ' and writes 7 into slot 0.
                    vCjoClone(vIndex(vIndexLen - 1)) = c


                ElseIf value = outType.constant Then
                    ' Constants take slot vCjo.Length + i, past the stored numbers.
                    Select Case vOutput(i) Mod clasifStep
                        Case 0 : c = New ComplexOld(Math.E, 0)
                        Case 1 : c = New ComplexOld(Math.PI, 0)
                    End Select
                    vCjoClone(vCjo.Length + i) = c
                    vIndex(vIndexLen) = vCjo.Length + i
                    vIndexLen += 1
                ElseIf value = outType.var Then
                    myVect -= value
                    ' The low part of the code, with the flag removed, indexes vVarsCjos.
                    c = vVarsCjos(CInt(myVect Mod 2500))
                    vCjoClone(vCjo.Length + i) = c
                    vIndex(vIndexLen) = vCjo.Length + i
                    vIndexLen += 1
                ElseIf value = outType.num Then
                    myVect -= value
                    ' The low part is the vCjo slot that parse assigned; the flag is discarded.
                    Dim ipos = CInt(myVect Mod 2500)
                    c = vCjoClone(ipos)
                    vIndex(vIndexLen) = ipos
                    vIndexLen += 1

                ElseIf value = outType.img Then
                    c = New ComplexOld(0, 1)
                    ' 'i' pushes its own slot, where parse already stored (0,1).
                    vIndex(vIndexLen) = (myVect - value) Mod 2500
                    vIndexLen += 1
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return c
    End Function

    ''' <summary>
    ''' Makes a pass like eval, but a vIndex entry of -1 marks a value that depends on a variable.
    ''' Operations on known values are computed and written back to vCjo, and the first operand's
    ''' entry becomes a num code pointing at the result; consumed entries are then removed from
    ''' vOutput. An entry's position i serves as its vCjo slot, so the list must still have the
    ''' positions that parse produced.
    ''' </summary>
    Public Sub opReduce()
        Dim c As New ComplexOld()
        Dim iA As Integer
        Try
            Dim carg As Integer = 0
            Dim vIndex(vOutput.Length - 1) As Integer
            Dim vIndexLen As Integer = 0
            Dim TmpIntA As Integer = 0
            Dim TmpIntB As Integer = 0
            Dim i As Integer
            Dim vCjoClone(vCjo.Length - 1) As ComplexOld
            ' Marks entries to drop when vOutput is compacted at the end.
            Dim vUsedOpNum(vOutput.Length - 1) As Boolean
            ' Set when any variable is read, and stays set for the rest of the pass.
            Dim varInStack As Boolean = False
            ' Code of the most recent binary operator that was either deferred or folded; -1 until
            ' one has been seen.
            Dim HighestOp As Integer = -1
            vCjoClone = DirectCast(vCjo.Clone, ComplexOld())

            For i = 0 To vOutput.Length - 1
                Dim myVect = vOutput(i)
                Dim value As outType = 10000 * Math.Floor(vOutput(i) / 10000)
                If value = 0 OrElse value = outType.fn Then
                    'Take action: operator, function, substitute var.
                    Dim op As Integer = vOutput(i)
                    Dim ocg As Integer = 1
                    If value = outType.[operator] Then
                        If op >= 7500 Then 'mandar a la op con flag
                            op -= 7500
                        ElseIf op >= 2500 Then
                            op -= 2500
                        End If
                        ocg = op_arg_count(op)
                    ElseIf value = outType.fn Then
                        If op >= clasifStep Then op -= clasifStep 'funcion a la op con flag
                    End If

                    carg = ocg - 1

                    Dim a As New ComplexOld(), b As New ComplexOld()
                    If (vIndexLen < 1) Then Throw New Exception("Error: missing an operand (or argument).")
                    Dim index As Integer = vIndex(vIndexLen - 1)
                    If (ocg <= vIndexLen) Then
                        If ocg = 2 Then
                            iA = vIndex(vIndexLen - 2)
                            ' If either operand depends on a variable, the operator stays in the
                            ' output and its result is marked -1.
                            If iA < 0 OrElse index < 0 Then 'la lista alguna variable?
                                HighestOp = op
                                vIndexLen -= 1
                                vIndex(vIndexLen - 1) = -1
                                Continue For
                            End If
                            ' Once a variable has appeared, a binary operator on known values is
                            ' kept if no binary operator has been recorded yet, or if its
                            ' precedence is below HighestOp's. In "x+2*3" the '*' meets HighestOp
                            ' = -1, so nothing is folded.
                            If varInStack Then 'first step of eval
                                If HighestOp = -1 Then
                                    vIndexLen -= 1
                                    vIndex(vIndexLen - 1) = -1
                                    Continue For 'op ni vars
                                ElseIf op_preced(op) < op_preced(HighestOp) Then
                                    HighestOp = op
                                    vIndexLen -= 1
                                    vIndex(vIndexLen - 1) = -1
                                    Continue For
                                End If
                            End If
                            a = vCjoClone(iA)
                            b = vCjoClone(index)
                            vIndexLen -= 1
                            HighestOp = op
                        ElseIf ocg = 1 Then
                            ' A function or unary operator applied to a variable-dependent value
                            ' stays in the output; the top remains -1.
                            If index < 0 Then Continue For 'function argument is a variable.
                            a = vCjoClone(index)
                            iA = index
                        Else : Throw New Exception("Function or operator with no operand?")
                        End If
                    Else
                        Throw New Exception("Error: missing an operand (or argument).")
                    End If

                    If value = outType.[operator] Then
                        Select Case op
                            Case 1
                                c = New ComplexOld(a)
                                c.opChgSgn()
                            Case 2
                                c = a - b
                            Case 3
                                c = a + b
                            Case 4
                                c = a * b
                            Case 5
                                c = a / b
                            Case 6
                                c = a ^ b
                            Case 7
                                c = a / 100
                            Case 8
                                c = New ComplexOld(1.0)
                                For rep As Double = a.Re To 1.0 Step -1
                                    c *= rep
                                Next
                        End Select


                    ElseIf value = outType.fn Then

                        Select Case vOutput(i) Mod clasifStep
                            Case 0
                                c = New ComplexOld(Math.Abs(a.Re), 0)
                            Case 1
                                c = ComplexOld.opLn(a) / Math.Log(2)
                            Case 2
                                c = New ComplexOld(Math.Atan((a.Re)), 0)
                            Case 3
                                c = ComplexOld.opCosH(a)
                            Case 4
                                c = New ComplexOld(Math.Acos((a.Re)), 0)
                            Case 5
                                c = ComplexOld.opLn(a) / Math.Log(10)
                            Case 6
                                c = ComplexOld.opLn(a)
                            Case 7
                                c = New ComplexOld(a.Re, 0)
                            Case 8
                                c = New ComplexOld(0, a.Im)
                            Case 9
                                c = New ComplexOld(a.opNorm(), 0)
                            Case 10
                                c = ComplexOld.opConj(a)
                            Case 11
                                c = ComplexOld.opSinH(a)
                            Case 12
                                c = New ComplexOld(Math.Asin(a.Re), 0)
                            Case 13
                                c = a ^ 0.5
                            Case 14
                                c = ComplexOld.opSinH(a) / ComplexOld.opCosH(a)
                            Case 15
                                c = ComplexOld.opSin(a) / ComplexOld.opCos(a)
                            Case 16
                                c = ComplexOld.opSin(a)
                            Case 17
                                c = ComplexOld.opCos(a)
                            Case 18
                                c = ComplexOld.opExp(a)
                            Case 19
                                c = New ComplexOld(1, 0) / ComplexOld.opCos(a)
                            Case 20
                                c.Re = Math.Floor(a.Re)
                            Case 21
                                c.Re = Math.Round(a.Re)
                            Case 22
                                c = a ^ 0.5
                            Case 23
                                c = ComplexOld.opLn(a)
                            Case 24
                                c = ComplexOld.opCos(a) / ComplexOld.opSin(a)
                            Case 25
                                c = 1 / ComplexOld.opSin(a)
                        End Select
                    End If

                    ' Folding "2*3+x", with codes {20000, 20001, 4, 40000, 3}, writes 6 into
                    ' vCjo(1) and makes entry 0 read 20001. Entries 1 and 2 are marked for
                    ' removal, leaving {20001, 40000, 3}.
                    vCjoClone(index) = c        ' / reemplazar el operando 2 por el re
                    vCjo(index) = c
                    If ocg = 2 Then
                        vIndex(vIndexLen - 1) = iA
                        vCjoClone(iA) = c
                        vUsedOpNum(index) = True    'Operador 2 Obsoleto (El resultado reemplazo este valor en el espacio de variables.)
                    End If
                    vOutput(iA) = outType.num + index          ' cambiar el op1 por un num
                    ' The first operand's match is replaced by a match of the result's real part,
                    ' so mc shows the folded value.
                    mc(iA) = re.Match(CStr(c.Re))
                    vUsedOpNum(i) = True

                ElseIf value = outType.constant Then
                    Select Case vOutput(i) Mod clasifStep
                        Case 0 : c = New ComplexOld(Math.E, 0)
                        Case 1 : c = New ComplexOld(Math.PI, 0)
                    End Select
                    ' A constant is stored at its own position and pushed as a known value.
                    vCjoClone(i) = c
                    vIndex(vIndexLen) = i
                    vIndexLen += 1
                ElseIf value = outType.var Then
                    varInStack = True
                    ' A variable pushes -1, so every operation that uses it is left in place.
                    vIndex(vIndexLen) = -1
                    vIndexLen += 1
                ElseIf value = outType.num Then
                    c = vCjoClone(i)
                    vIndex(vIndexLen) = i
                    vIndexLen += 1
                ElseIf value = outType.img Then
                    c = New ComplexOld(0, 1)
                    vIndex(vIndexLen) = i
                    vIndexLen += 1
                End If
            Next

            ' After the loop, i equals vOutput.Length, so this buffer can hold every entry.
            Dim tmpovOutput(i - 1) As Integer
            Dim tmpi As Integer = 0
            For i = 0 To vUsedOpNum.Length - 1
                ' Kept entries keep their order. Num codes carry their vCjo slot in the low part,
                ' so eval still finds their values after positions shift.
                If vUsedOpNum(i) = False Then
                    tmpovOutput(tmpi) = vOutput(i)
                    tmpi += 1
                End If
            Next
            ReDim Preserve tmpovOutput(tmpi - 1)
            vOutput = tmpovOutput
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Parses the token text with the en-US culture, so '.' is always the decimal point and ',' the
    ''' group separator whatever the machine's culture. Text that does not parse raises an exception
    ''' naming it.
    ''' </summary>
    Private Function parseDbl(ByVal i As Integer) As Double
        Dim v As Double
        If Double.TryParse(mc(i).Value, Globalization.NumberStyles.AllowLeadingWhite Or
                                                     Globalization.NumberStyles.AllowTrailingWhite Or
                                                     Globalization.NumberStyles.AllowLeadingSign Or
                                                     Globalization.NumberStyles.AllowTrailingSign Or
                                                     Globalization.NumberStyles.AllowDecimalPoint Or
                                                     Globalization.NumberStyles.AllowThousands Or
                                                     Globalization.NumberStyles.AllowExponent _
                        , us, v) Then
            Return v
        Else
            Dim hau As Boolean = True
            Throw New Exception("Can't parse " & mc(i).Value)
        End If
    End Function

End Class
End Namespace
