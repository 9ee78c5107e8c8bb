' Turns a text formula into a postfix (reverse Polish) list of integer codes and evaluates it over
' complex numbers. One regex, built in setParams, splits the text into tokens by named group.
' parse walks those matches with a shunting-yard stack and inserts implicit products and
' substituted characters as it goes; it fills vOutput, vCjo (literal values by output position),
' mc (token matches) and vars. eval runs a value stack over vOutput and reads variable values from
' the shared vVarsCjos, while opReduce folds the variable-free parts and compacts vOutput and vCjo
' in place. Each code packs a category in multiples of 10000, an optional layout marker of 2500,
' 5000 or 7500 (set after spaces and line breaks), and an index.
Imports System.Globalization
Imports System.Numerics
Imports System.Runtime.CompilerServices
Imports System.Text.RegularExpressions
Imports WinDipoles
Namespace WinDipoles
''' <summary>
''' parse fills an instance from text; the shared members hold the tokenizer regex that every parse
''' uses, so calling setParams changes tokenizing for all later parses.
''' </summary>
Public Class ASTold
    ''' <summary>
    ''' Width of one code category: code \ 10000 gives the outType category, and the remainder holds
    ''' a layout marker plus an index. Example: 40503 is a variable (category 4) with no marker and
    ''' index 503.
    ''' </summary>
    Public Const clasifStep As Integer = 10000
    ''' <summary>
    ''' Operator codes are the 1-based positions InStr returns in this string: 2 '-', 3 '+', 4 '*',
    ''' 5 '/', 6 '^', 7 '%', 8 '!', 9 '(', 10 ')'; slot 1, the space, is reused for unary minus.
    ''' op_preced, op_arg_count and the Case numbers in eval all rely on this order.
    ''' </summary>
    Public Const sOptors As String = " -+*/^%!()"
    ''' <summary>
    ''' Token matches in processing order, including the implicit '*' tokens and the pieces of
    ''' substituted characters that parse inserts; number and imaginary-unit codes carry an index
    ''' into this array.
    ''' </summary>
    Public mc() As Match ' expression matches
    Public imc As Integer ' match count
    ''' <summary>
    ''' Postfix code list written by parse, read by eval and rewritten by opReduce.
    ''' </summary>
    Private vOutput() As Integer ' Postfix output
    ''' <summary>
    ''' Distinct variable names in first-seen order; a variable code's index points here, and
    ''' vVarsCjos must be filled in the same order before eval.
    ''' </summary>
    Public vars() As String = New String() {} ' Variables on Postfix output
    Public ivar As Integer ' variables count
    ''' <summary>
    ''' Indexed by output position, not by match index: parse stores a number or i at the same idx
    ''' it writes to vOutput.
    ''' </summary>
    Public vCjo() As ComplexOld = New ComplexOld() {} ' Complex objects for each element of vOutput
    ''' <summary>
    ''' Original matches of characters replaced through v2Substitute; iSubstElem counts them.
    ''' </summary>
    Public vSubstitutedElem() As Match = New Match() {}
    Public iSubstElem As Integer
    ''' <summary>
    ''' Text of the imaginary unit, replaceable through setParams.
    ''' </summary>
    Private Shared sI As String = "i"
    ''' <summary>
    ''' Paired by index with vSubstituteBy. Each replacement is tokenized again and spliced into mc,
    ''' so one replacement can become several tokens; '(3/4)' becomes five.
    ''' </summary>
    Private Shared v2Substitute() As String = {"÷", "–", "〖", "〗", "[", "]", ChrW(6), "П", ":", "⅞", "{", "}"}
    Private Shared vSubstituteBy() As String = {"/", "-", "(", ")", "(", ")", "-", "PI", "/", "(3/4)", "(", ")"}
    ''' <summary>
    ''' A name's position is its function code: parse pushes 10000 plus this index and eval selects
    ''' the operation by the same index, so this order and the Case numbers in eval and opReduce
    ''' must change together. Longer names precede their prefixes (log2 and log10 before log, cosh
    ''' before cos, sinh before sin, sqrt before sqr) because regex alternation takes the first
    ''' alternative that matches.
    ''' </summary>
    Private Shared vFn() As String = New String() {"abs", "log2", "atan", "cosh", "acos", "log10", "log", "re", "im", "norm", "conj", "sinh", "asin", "sqrt", "tanh", "tan", "sin", "cos", "exp", "sec", "floor", "round", "sqr", "ln", "cot", "csc"}
    ''' <summary>
    ''' The constant group only matches pi; e arrives as a variable token and parse redirects it.
    ''' </summary>
    Shared vConst() As String = {"pi"}
    ''' <summary>
    ''' Lookup table for constant codes: e is 0 and pi is 1, the values that eval, opReduce and
    ''' ToStringvOutput switch on.
    ''' </summary>
    Shared vConst2() As String = {"e", "pi"}
    Shared sConst As String = Join(vConst, "|")
    Shared sPatternChars2Substitute, sPatternSpace As String
    Shared sPatternRet As String
    Shared sPaternImg, sPatternVar, sPatternOperator, sPatternNumber, sPatternConst, sPatternFn As String
    Public Shared us As New CultureInfo("en-US")
    Public Shared pattern As String
    Public Shared re As Regex
    Public Shared iIni As Integer
    Public Shared grupos() As String
    ''' <summary>
    ''' Runs before the class is first used, so re, pattern and iIni are ready when parse is called.
    ''' </summary>
    Shared Sub New()
        setParams() ' Set the patterns and regular expressions fields
    End Sub
    ''' <summary>
    ''' Rebuilds the shared tokenizer. sImag replaces the imaginary-unit text, and userFn names join
    ''' the function alternation, so they are read as function tokens even though vFn has no entry
    ''' for them.
    ''' </summary>
    Public Shared Sub setParams(Optional sImag As String = "i", Optional userFn() As String = Nothing)
        Dim sFnList As String = Join(vFn, "|")
        If userFn IsNot Nothing Then sFnList = sFnList + "|" + Join(userFn, "|")
        sPatternOperator = "(?<op>[-+*/\^\!\%\(\)])"
        sPatternSpace = "(?<space>[\u0020\t\v\f]+)"
        sPatternRet = "(?<CR>(\r?\n)+)"
        ' Each character is escaped so that metacharacters such as '[' and '{' match literally.
        sPatternChars2Substitute = "(?<chars2Subst>" +
                                   Join(Array.ConvertAll(Of String, String)(v2Substitute, Function(s As String) Regex.Escape(s)), "|") +
                                   ")"
        ' (?i) lets function names match in any case, such as SIN; parse lowercases the text
        ' before the vFn lookup.
        sPatternFn = "((?i)(?<fn>" + sFnList + "))"
        sPatternConst = "((?i)(?<cte>" + sConst + "))"
        ' Every part is optional, so this group can match an empty string; parse treats the first
        ' empty match as the end of input. The exponent may have whitespace after e or E.
        sPatternNumber = "(?<num>(\d+)?([.]\d+)?([eE](\s+)?[-+]?\d+)?)"
        sPatternVar = "(?<var>[a-zA-Z_]+(\w+)?)"
        sI = sImag
        ' Matches the imaginary-unit text only when it does not begin a function name and is not
        ' followed by a letter or underscore, so 'i' alone is imaginary while 'ix' falls to the
        ' variable group.
        sPaternImg = "(?<img>(?!(?i:" + sFnList + "))" + sI + "(?![a-zA-Z_]))"

        ' This order sets both which alternative wins and the numbering of the named groups. It
        ' must match vTipo, since parse derives the token type as group number minus iIni. fn,
        ' constants and img come before var so that names such as sin, pi or i are not taken as
        ' variables.
        Dim vPats() As String = New String() {sPatternOperator, sPatternSpace, sPatternRet, sPaternImg,
            sPatternChars2Substitute, sPatternFn, sPatternConst, sPatternVar, sPatternNumber}
        ' pattern is kept so parse can tokenize inserted text with the same group numbering as the
        ' input.
        pattern = "(" + Join(vPats, "|") + ")"
        re = New Regex(pattern, RegexOptions.Multiline)
        ' GetGroupNames lists the numbered (unnamed) groups first and then the named ones in order
        ' of appearance, with each array position equal to the group number.
        grupos = re.GetGroupNames
        Dim iG As Integer
        Dim vSubst() As String = New String() {}
        Dim nSubst As Integer = 0
        iIni = 0
        ' Stops at the first named group, so iIni is the group number of op and every later named
        ' group sits at iIni plus its vTipo value.
        For iG = 0 To grupos.Length - 1
            If Not IsNumeric(grupos(iG)) Then
                Exit For
            End If
        Next
        iIni = iG
    End Sub
    ''' <summary>
    ''' Categories for codes. The three values below 10000 are layout markers added to a code rather
    ''' than categories of their own; parentheses appear on the parse stack as 90000 plus a match
    ''' index.
    ''' </summary>
    Enum outType
        opertor = 0 * 10000
        newColumn = 2500
        newRow = 5000
        newMatrixOld = 7500
        fn = 1 * 10000
        num = 2 * 10000
        img = 3 * 10000
        var = 4 * 10000
        char2subst = 5 * 10000
        leftParenth = 9 * 10000
        rightParenth = 10 * 10000
        constant = 11 * 10000
    End Enum
    ''' <summary>
    ''' Token type from the regex: the offset of the matched named group from iIni, so the order
    ''' must equal vPats in setParams.
    ''' </summary>
    Enum vTipo
        Opertor = 0
        space = 1
        Cr = 2
        img = 3
        Char2Subst = 4
        fn = 5
        cte = 6
        var = 7
        num = 8
    End Enum
    Public Shared Function op_preced(ByVal c As Integer) As Integer
        ' Indexed by operator code: unary minus 4, '-' and '+' 2, '*' and '/' 3, '^' and '!' 5,
        ' '%' 0. Codes outside 0 to 8, such as the parentheses, fail the lookup and raise the
        ' exception below.
        Dim PREC As Integer() = {-1, 4, 2, 2, 3, 3, 5, 0, 5}
        Try
            Return PREC(c)
        Catch ex As Exception
            Throw New Exception("Unknown operator.")
        End Try
    End Function

    Public Shared Function iOpToString(ByVal c As Integer) As Char
        ' Mod 2500 strips a column or matrix marker before indexing, so 2502 and 7502 both give
        ' '-'. Code 1 maps to the space, which is why ToStringvOutput prints unary minus by name.
        Return sOptors.Chars(c Mod 2500 - 1)
    End Function
    ''' <summary>
    ''' Used in the popping test in parse: '-', '+', '*' and '/' are left-associative, while unary
    ''' minus, '^', '%' and '!' are right-associative.
    ''' </summary>
    Public Shared Function op_left_assoc(ByVal c As Integer) As Boolean
        Select Case c
            Case 1
                Return False
            Case Is < 6 ' Case "-", "+", "*", "/"
                Return True
            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Number of operands eval and opReduce take from the value stack: one for unary minus, '%' and
    ''' '!', two for the binary operators.
    ''' </summary>
    Public Shared Function op_arg_count(ByVal op As Integer) As Integer
        Dim nArg As Integer() = {-1, 1, 2, 2, 2, 2, 2, 1, 1}
        Try
            Return nArg(op)
        Catch ex As Exception
            Throw New Exception("Unknown operator. Can't obtain arguments count.")
        End Try
    End Function
    ''' <summary>
    ''' True for codes from 10000 to 19999.
    ''' </summary>
    Public Shared Function isFunction(ByVal c As Integer) As Boolean
        Return Math.Floor(c / clasifStep) = outType.fn / clasifStep
    End Function
    ''' <summary>
    ''' The match may occur anywhere in c, so a string that merely contains a letter passes.
    ''' </summary>
    Public Shared Function isVariable(ByVal c As String) As Boolean
        Return Regex.Match(c, sPatternVar).Success
    End Function
    ''' <summary>
    ''' Any code below 10000, including operators that carry a layout marker.
    ''' </summary>
    Public Shared Function isOperator(ByVal c As Integer) As Boolean
        Return c < clasifStep
    End Function
    ''' <summary>
    ''' Always False, so the custom-function part of the popping test in parse never applies.
    ''' </summary>
    Public Shared Function isCustomFunc(ByVal c As Integer) As Boolean
        Return False
    End Function
    ''' <summary>
    ''' Shunting-yard pass. Values go straight to vOutput; operators, functions and left parentheses
    ''' wait on the stack until precedence, a closing parenthesis, a space, a line break or the end
    ''' of input moves them out. The loop reads mc(imc), and only when that slot is empty does it
    ''' copy the next input match into it, so tokens inserted ahead of imc run before the input
    ''' resumes.
    ''' </summary>
    Public Shared Function parse(ByVal expression As String) As ASTold
        Dim ast As New ASTold
        Try
            Dim inputMatches As MatchCollection = ASTold.re.Matches(expression)
            Dim sp, c, iTmp, idx, iGr As Integer
            Const pg As Integer = 10000
            Dim stack() As Integer
            Dim stk As Integer
            ' The buffers hold twice the match count plus one, leaving room for inserted '*'
            ' tokens and substitution pieces.
            Dim nMcVar As Integer = inputMatches.Count * 2
            ' Reservedw twice + 1 stack and output buffer
            Dim nobuf As Integer = nMcVar
            ReDim stack(nobuf)
            ReDim ast.vOutput(nobuf)
            ReDim ast.vSubstitutedElem(nobuf)
            ReDim ast.mc(nobuf) ' Resize or create mc 
            ReDim ast.vCjo(nobuf)
            sp = 0
            stk = 0
            idx = 0

            ' ppr is the vTipo of the last token that counts as context, -1 before any; unary
            ' signs and implicit products depend on it.
            Dim ppr As vTipo = -1 ' Type of the previous element
            Dim Tipo As vTipo
            Dim bSubstRep As Boolean = False
            ' util is the layout marker (column, row or matrix) added to the next value written;
            ' after each value it goes back to 0.
            Dim util As outType = outType.opertor
            Dim lastOp As Integer ' Last operator index in sOptors
            c = 0 ' Start positions counter at initial match
            ast.imc = 0
            ' The number group can match empty text, so the regex yields at least the final empty
            ' match and inputMatches(0) exists even for an empty expression.
            ast.mc(ast.imc) = inputMatches(c)
            util = outType.opertor
            Do
                With ast.mc(ast.imc)
                    Dim s As String = .ToString()
                    If s.Length = 0 Then
                        Exit Do ' A blank match signals the end of expression
                    End If

                    ' Exactly one named alternative matched; the first non-empty named group from
                    ' iIni gives the token type.
                    iGr = iIni
                    Do While (.Groups(iGr).Length = 0)
                        iGr = iGr + 1
                    Loop
                    Tipo = iGr - iIni
                    Select Case Tipo
                        Case vTipo.Opertor
                            ' j is the 1-based position in sOptors; '*' gives 4.
                            Dim j As Integer = InStr(sOptors, s)
                            ' A '-' becomes unary (code 1) at the start of input or after a line
                            ' break, a space or another operator. In '2 -3' the space makes it a
                            ' sign, so the line holds the two columns 2 and -3, while '2-3' is a
                            ' subtraction.
                            If j = 2 AndAlso (
                               (ppr = vTipo.Opertor AndAlso c > 0) OrElse
                               Not ((c <> 0) AndAlso (ppr <> -1) AndAlso (ppr <> vTipo.Cr)
                               ) OrElse
                               (ppr = vTipo.space)) Then j = 1
                            ' A '+' in the same positions is dropped: the jump to lNxt skips the
                            ' ppr update, so the sign leaves no trace.
                            If j = 3 AndAlso (
                               (ppr = vTipo.Opertor AndAlso c > 0) OrElse
                               Not ((c <> 0) AndAlso (ppr <> -1) AndAlso (ppr <> vTipo.Cr)
                               ) OrElse
                               (ppr = vTipo.space)) Then GoTo lNxt
                            ' Parentheses (9 and 10) bypass the precedence rules.
                            If j >= 9 Then
                                If j = 9 Then ' Opening parenthesis, or implicit product as in (a)(b)
                                    ' Right after ')' with no space or line break between, or
                                    ' right after a number, the parenthesis is multiplied: 2(x)
                                    ' reads as 2*(x).
                                    If (lastOp = 10 AndAlso ppr <> vTipo.space AndAlso ppr <> vTipo.Cr) OrElse
                                        (ppr = vTipo.num) Then
                                        ' Tokenizing '*' with the same pattern yields a match with
                                        ' the same group layout. It goes in the slot after the
                                        ' current one and c steps back, so after '*' is handled
                                        ' the next empty slot reloads inputMatches(c) and this
                                        ' token is read again; the first copy stays in mc without
                                        ' output.
                                        Dim insMc As MatchCollection = Regex.Matches("*", pattern)
                                        ast.mc(ast.imc + 1) = insMc(0)
                                        c = c - 1
                                        GoTo lSteps
                                    Else
                                        ' Stored as 90000 plus its match index; every stack value
                                        ' of 90000 or more is a parenthesis, which the operator
                                        ' loop and the closing search rely on.
                                        stack(sp) = clasifStep * j + ast.imc
                                        sp = sp + 1
                                    End If
                                    lastOp = j
                                Else ' closing parenthesis -> Pop matching left parenth from the stack
                                    ' Pops operators to the output until the nearest left
                                    ' parenthesis (category 9); reaching an empty stack first
                                    ' means the ')' has no partner.
                                    Dim bMatchedLftOp As Boolean = False
                                    Do While sp > 0
                                        stk = stack(sp - 1)
                                        If Math.Floor(stk / pg) = Math.Floor(outType.leftParenth / pg) Then
                                            bMatchedLftOp = True
                                            Exit Do
                                        Else
                                            ast.vOutput(idx) = stk
                                            idx = idx + 1
                                        End If
                                        sp = sp - 1
                                    Loop
                                    If Not bMatchedLftOp Then
                                        Throw New Exception("Error, missing matching parenthesis")
                                    End If
                                    ' Drops the left parenthesis itself. A function code just
                                    ' below it means the parentheses held its argument, so the
                                    ' function goes out now: sin(x) outputs x and then sin.
                                    sp = sp - 1
                                    If sp > 0 Then
                                        stk = stack(sp - 1)
                                        If Math.Floor(stk / pg) = 1 Then ' fn?
                                            ast.vOutput(idx) = stk
                                            idx = idx + 1
                                            sp = sp - 1
                                        End If
                                    End If
                                    lastOp = j
                                End If
                            Else
                                ' While the top is an operator (below 90000) that binds at least
                                ' as tightly, it moves to the output; Mod 2500 strips its column
                                ' marker first. Example: in 2-3+4 the '+' pops '-', giving 2 3 - 4
                                ' +. An incoming unary minus pops nothing, so 2*-3 gives 2 3 neg
                                ' *.
                                Do While (sp > 0)
                                    stk = stack(sp - 1) Mod 2500
                                    If (j > 1) AndAlso (stack(sp - 1) < 90000) AndAlso isOperator(stk) AndAlso
                                        ((op_left_assoc(j) AndAlso (op_preced(j) <= op_preced(stk))) OrElse
                                         ((Not op_left_assoc(j)) AndAlso (op_preced(j) < op_preced(stk))) OrElse
                                         (isOperator(j) AndAlso (isFunction(stk) OrElse isCustomFunc(stk)))) Then
                                        ast.vOutput(idx) = stack(sp - 1)
                                        idx = idx + 1
                                        sp = sp - 1
                                    Else
                                        Exit Do
                                    End If
                                Loop
                                ' Mod binds tighter than +, so only the column part of util
                                ' survives: markers 2500 and 7500 add 2500, while 0 and 5000 add
                                ' nothing. Example: a unary '-' after a space is pushed as 2501.
                                stack(sp) = j + CType(util, Integer) Mod 5000
                                sp = sp + 1
                                lastOp = j
                            End If
                        Case vTipo.fn
                            ' A function name right after a number or i is multiplied, as in
                            ' 2sin(x); the '*' is inserted with the same deferral as for '('.
                            If (ppr = vTipo.num) OrElse (ppr = vTipo.img) Then
                                Dim insMc As MatchCollection = Regex.Matches("*", pattern)
                                ast.mc(ast.imc + 1) = insMc(0)
                                c = c - 1
                                GoTo lSteps
                            End If
                            ' Case-insensitive lookup in vFn; the position becomes the function
                            ' code, pushed as 10000 plus that index.
                            iTmp = Array.IndexOf(vFn, LCase(s))
                            stack(sp) = clasifStep + iTmp
                            sp = sp + 1
                            util = outType.opertor
                        Case vTipo.num
                            ' A number right after ')' with no separator, or right after i, gets
                            ' an implicit '*'.
                            If (lastOp = 10 AndAlso ppr <> vTipo.space AndAlso ppr <> vTipo.Cr) OrElse
                                                   (ppr = vTipo.img) Then
                                Dim insMc As MatchCollection = Regex.Matches("*", pattern)
                                ast.mc(ast.imc + 1) = insMc(0)
                                c = c - 1
                                GoTo lSteps
                            End If
                            ' The code keeps the match index imc so ToStringvOutput can show the
                            ' original text, while the value goes to vCjo at the output position.
                            ast.vOutput(idx) = outType.num + util + ast.imc
                            ast.vCjo(idx) = New ComplexOld(ast.parseDbl(ast.imc))
                            idx = idx + 1
                            util = outType.opertor
                        Case vTipo.img ' img
                            ' 2i becomes 2*i.
                            If ppr = vTipo.num Then
                                Dim insMc As MatchCollection = Regex.Matches("*", pattern)
                                ast.mc(ast.imc + 1) = insMc(0)
                                c = c - 1
                                GoTo lSteps
                            End If
                            ast.vOutput(idx) = outType.img + util + ast.imc
                            ast.vCjo(idx) = New ComplexOld(0, 1)
                            idx = idx + 1
                            util = outType.opertor
                        Case vTipo.var ' variable
                            ' Only a preceding number triggers the implicit product here, as in
                            ' 2x.
                            If ((ppr = vTipo.num)
                                ) Then
                                Dim insMc As MatchCollection = Regex.Matches("*", pattern)
                                ast.mc(ast.imc + 1) = insMc(0)
                                c = c - 1
                                GoTo lSteps
                            End If
                            ' A lone 'e' is Euler's number: since the constant group only knows
                            ' pi, e arrives as a variable and jumps into the constant branch.
                            If (s.Length = 1) AndAlso (s = "e") Then
                                GoTo lCte
                            End If

                            ' The index comes from AddVar, so every occurrence of one name shares
                            ' a single index, unlike numbers, which use imc.
                            ast.vOutput(idx) = outType.var + util + ast.AddVar(ast.imc)
                            idx = idx + 1
                            util = outType.opertor

                        Case vTipo.Char2Subst
                            ' The replacement text sits at the same position in vSubstituteBy.
                            Dim iChar As Integer = Array.IndexOf(v2Substitute, s)
                            s = vSubstituteBy(iChar)
                            ' The original match is kept; only the replacement tokens produce
                            ' output.
                            ast.vSubstitutedElem(ast.iSubstElem) = ast.mc(ast.imc)
                            bSubstRep = True
                            ' Tokenizes the replacement and places its non-empty matches right
                            ' after the current slot so they run next; '⅞' inserts '(', '3', '/',
                            ' '4', ')'.
                            Dim insMc As MatchCollection = Regex.Matches(s, pattern)
                            Dim iIns As Integer
                            With ast
                                .iSubstElem += 1
                                For iIns = 0 To insMc.Count - 1
                                    If insMc(iIns).ToString.Length > 0 Then
                                        .mc(.imc + iIns + 1) = insMc(iIns)
                                    End If
                                Next
                            End With
                        ' A line break after an operator starts a new matrix; otherwise it starts
                        ' a new row unless a new matrix is already pending.
                        Case vTipo.Cr
                            If ppr = vTipo.Opertor Then
                                util = outType.newMatrixOld
                            Else

                                If util <> outType.newMatrixOld Then util = outType.newRow
                            End If
                            ' Flushes pending operators (codes up to 7500) to finish the row's
                            ' last element; functions and parentheses stay on the stack.
                            Do While (sp > 0) AndAlso (stack(sp - 1) <= 7500)
                                ast.vOutput(idx) = stack(sp - 1)
                                sp = sp - 1
                                idx = idx + 1
                            Loop
                        Case vTipo.space
                            ' The same flush for a space, which then marks the next value as a new
                            ' column: in '1+2 3' the output is 1 2 + before 3 arrives.
                            Do While (sp > 0) AndAlso (stack(sp - 1) <= 7500)
                                ast.vOutput(idx) = stack(sp - 1)
                                sp = sp - 1
                                idx = idx + 1
                            Loop
                            util = outType.newColumn
                        Case vTipo.cte
lCte:
                            If (ppr = vTipo.num) OrElse (ppr = vTipo.img) Then
                                Dim insMc As MatchCollection = Regex.Matches("*", pattern)
                                ast.mc(ast.imc + 1) = insMc(0)
                                c = c - 1
                                GoTo lSteps
                            End If
                            ' Index in vConst2: e is 0 and pi is 1; the code carries no layout
                            ' marker and no match index.
                            Dim iCte As Integer = Array.IndexOf(vConst2, LCase(s))
                            ast.vOutput(idx) = outType.constant + iCte
                            idx = idx + 1
                            util = outType.opertor
                    End Select
                End With
lSteps:
                If Not bSubstRep Then
                    bSubstRep = False
                    ' Parentheses and substituted characters do not update ppr, so the token
                    ' before them decides unary minus and implicit products.
                    If Tipo <> vTipo.Opertor OrElse lastOp < 9 Then
                        ppr = Tipo
                    End If
                Else
                    bSubstRep = False
                End If
' Unary plus lands here directly, so it changes neither ppr nor lastOp.
lNxt:
                ' Next match
                ast.imc += 1
                ' An empty slot means no inserted token is waiting, so the next input match is
                ' copied in; the loop ends when the input runs out.
                If ast.mc(ast.imc) Is Nothing Then
                    c += 1
                    If c >= inputMatches.Count Then Exit Do
                    ast.mc(ast.imc) = inputMatches(c)
                End If

            Loop

            ' Remaining stack entries go out in reverse push order.
            Do While (sp > 0)
                stk = stack(sp - 1)
                ast.vOutput(idx) = stk
                idx = idx + 1
                sp = sp - 1
            Loop
            ' Trims each buffer to its used length. vCjo is cut at the match count imc, which is
            ' never below the output count because each mc slot yields at most one output entry.
            ReDim Preserve ast.vOutput(0 To idx - 1)
            ReDim Preserve ast.vSubstitutedElem(0 To ast.iSubstElem - 1)
            ReDim Preserve ast.mc(0 To ast.imc - 1)
            ReDim Preserve ast.vCjo(0 To ast.imc - 1)

        Catch ex As Exception
            Throw ex
        End Try
        Return ast

    End Function ' Parse
    ''' <summary>
    ''' Store variables names In Me.vars and returns its indexref Me.vars 
    ''' </summary>
    ''' <param name="iMc"></param>
    ''' <returns>Returns the index of ast.vars having the name of variable</returns>
    ''' <remarks></remarks>

    Function AddVar(ByVal iMc As Integer) As Integer
        ' Searches only the first ivar names, so a repeated name returns its earlier index and a
        ' new one grows vars by one. Example: in x+y*x, x gets 0, y gets 1 and the second x gets
        ' 0.
        Dim res As Integer
        Try
            Dim sVar As String = mc(iMc).ToString
            Dim iFound As Integer = Array.IndexOf(vars, sVar, 0, ivar)
            If iFound = -1 Then
                ReDim Preserve vars(0 To ivar)
                vars(ivar) = sVar
                res = ivar
                ivar += 1
            Else
                res = iFound
            End If
        Catch ex As Exception
            Throw New Exception("Error while trying to add a new variable.")
        End Try
        Return res
    End Function
    ''' <summary>
    ''' Reads the match text with en-US rules, so '.' is the decimal point whatever the current
    ''' culture; text that fails to parse raises an exception naming it.
    ''' </summary>
    Private Function parseDbl(ByVal i As Integer) As Double
        Dim res As Double
        If Double.TryParse(
            mc(i).Value,
            NumberStyles.AllowLeadingWhite Or
                NumberStyles.AllowTrailingWhite Or
                NumberStyles.AllowLeadingSign Or
                NumberStyles.AllowTrailingSign Or
                NumberStyles.AllowDecimalPoint Or
                NumberStyles.AllowThousands Or
                NumberStyles.AllowExponent, us, res) Then
            Return res
        Else
            Throw New Exception("Can't parse " + mc(i).Value)
        End If
    End Function
    ''' <summary>
    ''' Writes one line per output entry: its raw code and category name, then the operator symbol,
    ''' number text, function, constant or variable name. Any exception ends the loop, and the text
    ''' built so far is returned.
    ''' </summary>
    Public Function ToStringvOutput() As String
        Dim s As String = ""
        Try
            For i As Integer = 0 To vOutput.Length - 1
                Dim j As Integer = vOutput(i)
                ' Whole multiples of 10000 recover the category; 22503 gives num.
                Dim type As outType = 10000 * Math.Floor(vOutput(i) / 10000)
                s = s + vbCrLf + String.Format("{0} {1}", vOutput(i), type.ToString)
                Select Case type
                    Case outType.opertor
                        Dim sMtx = "", c As Integer = vOutput(i)
                        ' Operators carry at most one marker: 7500 is shown as mtx. and 2500 as c.
                        If c >= 7500 Then
                            c -= 7500
                            sMtx = " mtx." ' mtx a matriz
                        ElseIf c >= 2500 Then
                            c -= 2500
                            sMtx = " c." ' Operador que liga columnas
                        End If
                        If c = 1 Then
                            s = s + " ChgSign() " + sMtx
                        Else
                            s = s + " " + CStr(iOpToString(vOutput(i))) + " " + sMtx
                        End If
                        Continue For
                    Case outType.num
                        j -= 2 * 10000
                        Dim e As Integer = vOutput(i) - 2 * 10000
                        Dim sNxt = "" ' Siguiente elemento de la matriz
                        ' After 20000 is removed, the remainder above a marker is the match index
                        ' whose text is shown.
                        If e > 7500 Then
                            e -= 7500
                            sNxt = " new mtx."
                        ElseIf e > 5000 Then
                            e -= 5000
                            sNxt = " new row"
                        ElseIf e > 2500 Then
                            e -= 2500
                            sNxt = " new col."
                        End If
                        s = s + "=" + mc(e).Value + sNxt
                    Case outType.img
                        Continue For
                    Case outType.fn
                        ' Mod 2500 on 10000+k leaves k, the position of the name in vFn.
                        s = s + " " + vFn(j Mod 2500)
                    Case outType.constant
                        ' 0 is e and 1 is pi, in vConst2 order.
                        Select Case j Mod 2500
                            Case = 0
                                s = s + " e=" + Math.E.ToString
                            Case = 1
                                s = s + " П=" + Math.PI.ToString
                        End Select
                    Case outType.var
                        j -= 4 * 10000
                        Dim idxV As Integer = j Mod 2500
                        ' Indices beyond vars are skipped, not printed.
                        If idxV < vars.Length Then
                            s = s + " " + vars(idxV)
                        End If
                    Case Else
                        Continue For
                End Select
            Next
        Catch ex As Exception

        End Try
        Return s
    End Function
    ''' <summary>
    ''' Variable values for eval, indexed like vars. They are shared by all instances and must be
    ''' set before evaluating expressions that contain variables.
    ''' </summary>
    Public Shared vVarsCjos() As ComplexOld = Nothing

    ''' <summary>
    ''' Runs the postfix list on a stack of output positions. Operands are read from a copy of vCjo,
    ''' and each result overwrites the slot of the entry left on top, so vCjo stays as parse or
    ''' opReduce left it. The result is whatever eval last held, which for one well-formed formula
    ''' is its value. Example: for 2 3 - the stack holds positions 0 and 1; a = 2, b = 3, and -1 is
    ''' written to position 0.
    ''' </summary>
    Public Function eval() As ComplexOld
        eval = New ComplexOld
        Dim ex As Exception
        Dim c As Integer = 0
        Dim vStack() As Integer

        Try

            Dim idx, stk, ini, top As Integer
            Dim bnegv As Boolean = False
            ' Sized to the output length, the most values that can be pending at once.
            ReDim vStack(0 To vOutput.Length - 1)
            idx = 0
            top = 0
            ini = 0
            Dim j As Integer
            bnegv = False
            Dim vcjoTmp() As ComplexOld = New ComplexOld(0 To vCjo.Length - 1) {}
            Array.Copy(vCjo, vcjoTmp, vCjo.Length)
            For j = 0 To vOutput.Length - 1
                Dim iarg As Integer = vOutput(j)
                ' The category comes from the multiples of 10000; markers and indices sit in the
                ' remainder.
                Dim tipo As outType = 10000 * Math.Floor(vOutput(j) / 10000)
                If tipo = outType.opertor OrElse tipo = outType.fn Then
                    Dim iop As Integer = vOutput(j)
                    Dim args As Integer = 1 ' Obtener el número de argumentos para vOutput(j)
                    If tipo = outType.opertor Then
                        ' Operators drop their layout marker to get the plain code 1 to 8 for
                        ' op_arg_count and the Case below.
                        If iop >= 7500 Then
                            iop -= 7500
                        ElseIf iop >= 2500 Then
                            iop -= 2500
                        End If
                        args = ASTold.op_arg_count(iop)
                    ElseIf tipo = outType.fn Then
                        ' Functions always take one argument.
                        If Not (iop < 10000) Then iop -= 10000
                    End If
                    c = args - 1
                    Dim a, b As New ComplexOld ' reserva una instancia, no un placeHolder porque tiene un constructor new
                    ' The stack must hold at least args entries. With two, a is the left operand
                    ' (pushed first) and b the right one, and one entry is removed so the result
                    ' takes the left one's place.
                    If args <= idx Then
                        If args = 2 Then
                            a = vcjoTmp(vStack(idx - 2))
                            b = vcjoTmp(vStack(idx - 1))
                            idx -= 1
                        ElseIf args = 1 Then
                            a = (vcjoTmp(vStack(idx - 1)))
                        End If

                    Else
                        Throw New Exception("Error: missing an operand (or argument).")
                    End If
                    Select Case tipo
                        Case outType.opertor
                            'NOTA: alternativa para obtener el signo inverso podría ser copiar el vector y ese elemento was negativo
                            Select Case iop
                                Case 1
                                    eval = New ComplexOld(a)
                                    eval.opChgSgn()
                                Case 2
                                    eval = a - b
                                Case 3
                                    eval = a + b
                                Case 4
                                    eval = a * b
                                Case 5
                                    eval = a / b
                                Case 6
                                    eval = a ^ b
                                Case 7
                                    eval = a / 100
                                Case 8
                                    eval = New ComplexOld(1)
                                    ' Factorial as a descending product from the real part: 4
                                    ' gives 4*3*2*1 = 24, 3.5 gives 3.5*2.5*1.5, and anything
                                    ' below 1 gives 1.
                                    For i As Double = a.Re To 1 Step -1
                                        eval *= i
                                    Next


                            End Select
                        Case outType.fn
                            ' The Case numbers follow vFn order: 6 is log (natural), 23 is ln, and
                            ' both 13 (sqrt) and 22 (sqr) take a square root.
                            iop = iarg Mod 2500 ' iop contiene el indice a la funcion a ejecutar
                            Select Case iop
                                Case 0
                                    ' abs, atan, acos and asin use only the real part and return a
                                    ' real value.
                                    eval = New ComplexOld(Math.Abs(a.Re), 0)
                                Case 1
                                    eval = ComplexOld.opLn(a) / Math.Log(2)
                                Case 2
                                    eval = New ComplexOld(Math.Atan(a.Re), 0)
                                Case 3
                                    eval = ComplexOld.opCosH(a)
                                Case 4
                                    eval = New ComplexOld(Math.Acos(a.Re), 0)
                                Case 5
                                    eval = ComplexOld.opLn(a) / Math.Log(10)
                                Case 6
                                    eval = ComplexOld.opLn(a)
                                Case 7
                                    eval = New ComplexOld(a.Re, 0)
                                Case 8
                                    ' im returns the imaginary part as a purely imaginary value,
                                    ' not as a real number.
                                    eval = New ComplexOld(0, a.Im)
                                Case 9
                                    eval = New ComplexOld(a.opNorm, 0)
                                Case 10
                                    eval = ComplexOld.opConj(a)
                                Case 11
                                    eval = ComplexOld.opSinH(a)
                                Case 12
                                    eval = New ComplexOld(Math.Asin(a.Re), 0)
                                Case 13
                                    eval = a ^ (1 / 2)
                                Case 14
                                    eval = ComplexOld.opSinH(a) / ComplexOld.opCosH(a)
                                Case 15
                                    eval = ComplexOld.opSin(a) / ComplexOld.opCos(a)
                                Case 16
                                    eval = ComplexOld.opSin(a)
                                Case 17
                                    eval = ComplexOld.opCos(a)
                                Case 18
                                    eval = ComplexOld.opExp(a)
                                Case 19
                                    'Does not exist the secant, it is c(x)=1/cos(x)
                                    eval = New ComplexOld(1, 0) / ComplexOld.opCos(a)
                                Case 20
                                    ' floor and round act on the real part and keep the imaginary
                                    ' part.
                                    eval = New ComplexOld(Math.Floor(a.Re), a.Im)
                                Case 21
                                    eval = New ComplexOld(Math.Round(a.Re), a.Im)
                                Case 22
                                    eval = a ^ (1 / 2)
                                Case 23
                                    eval = ComplexOld.opLn(a)
                                Case 24
                                    eval = ComplexOld.opCos(a) / ComplexOld.opSin(a)
                                Case 25
                                    eval = 1 / ComplexOld.opSin(a)
                            End Select
                    End Select
                    ' The result takes the slot of the entry now on top, so later operators read
                    ' it through the same stack entry.
                    vcjoTmp(vStack(idx - 1)) = eval
                ElseIf tipo = outType.constant Then
                    Select Case iarg Mod 2500
                        Case = 0
                            eval = New ComplexOld(Math.E, 0)
                        Case = 1
                            eval = New ComplexOld(Math.PI, 0)
                    End Select
                    ' Constants and variables write their value into the copy at their own output
                    ' position before being pushed.
                    vcjoTmp(j) = eval
                    vStack(idx) = j
                    idx += 1
                ElseIf tipo = outType.var Then

                    iarg -= 4 * 10000
                    ' Strips 40000, then Mod 2500 removes any layout marker, leaving the vars
                    ' index.
                    eval = ASTold.vVarsCjos(iarg Mod 2500)

                    vcjoTmp(j) = eval
                    vStack(idx) = j
                    idx += 1
                ElseIf tipo = outType.num Then
                    eval = vcjoTmp(j)
                    vStack(idx) = j
                    idx += 1
                ElseIf tipo = outType.img Then
                    eval = New ComplexOld(0, 1)
                    vStack(idx) = j
                    idx += 1
                End If

            Next
        Catch ex
            Throw ex
        End Try

    End Function
    ''' <summary>
    ''' Folds each operator or function whose operands are all numbers or constants, leaving parts
    ''' that involve a variable for eval. It repeats eval's walk, but a variable pushes -1, and an
    ''' operator that touches -1 yields -1 and stays in the output. Example: for x 2 3 * + the '*'
    ''' sees 2 and 3, writes 6 as a num at the '3' position and marks '2' and '*' used, so
    ''' compaction leaves x 6 +.
    ''' </summary>
    Public Sub opReduce()
        Dim eval As New ComplexOld
        Dim c As Integer = 0
        Dim vStack() As Integer

        Try

            Dim idx, stk, ini, top As Integer
            Dim bHasNegvar As Boolean = False
            ReDim vStack(0 To vOutput.Length - 1)
            idx = 0
            top = 0
            ini = 0
            Dim j As Integer
            Dim iCjoB As Integer
            bHasNegvar = False
            Dim vcjoTmp() As ComplexOld = New ComplexOld(0 To vCjo.Length - 1) {}
            ' Marks output entries absorbed into a folded result.
            Dim vbUsed(0 To vOutput.Length - 1) As Boolean
            Array.Copy(vCjo, vcjoTmp, vCjo.Length)
            For j = 0 To vOutput.Length - 1
                Dim iarg As Integer = vOutput(j)
                Dim tipo As outType = 10000 * Math.Floor(vOutput(j) / 10000)
                If tipo = outType.opertor OrElse tipo = outType.fn Then
                    Dim iop As Integer = vOutput(j)
                    Dim args As Integer = 1 ' Get the radix Of vOutput(j)
                    If tipo = outType.opertor Then
                        If iop >= 7500 Then
                            iop -= 7500
                        ElseIf iop >= 2500 Then
                            iop -= 2500
                        End If
                        args = ASTold.op_arg_count(iop)
                    ElseIf tipo = outType.fn Then
                        If Not (iop < 10000) Then iop -= 10000
                    End If
                    c = args - 1
                    Dim a, b As New ComplexOld
                    If idx < 1 Then
                        Throw New Exception("Error: missing an operand (or argument).")
                    End If
                    ' Check if Is number Or variable
                    Dim iCjoA As Integer = vStack(idx - 1)
                    If args <= idx Then
                        If args = 2 Then
                            iCjoB = vStack(idx - 2)

                            ' -1 marks a variable operand. The operator is left in the output
                            ' unchanged and its two operands give way to one -1 entry.
                            If (iCjoB = -1) OrElse (iCjoA = -1) Then
                                idx -= 1
                                vStack(idx - 1) = -1
                                Continue For
                            Else
                                a = vcjoTmp(iCjoB)
                                b = vcjoTmp(iCjoA)
                                idx -= 1
                            End If
                        ElseIf args = 1 Then
                            ' A unary operator or function applied to a variable result stays as
                            ' it is, and the -1 remains on top.
                            If (iCjoA = -1) Then
                                Continue For
                            End If
                            a = vcjoTmp(iCjoA)
                        Else
                            Throw New Exception("Function or operator with no operand?")
                        End If

                    Else
                        Throw New Exception("Error: missing an operand (or argument).")
                    End If
                    Select Case tipo
                        Case outType.opertor
                            'NOTA: alternativa para obtener el signo inverso podría ser copiar el vector y ese elemento was negativo
                            Select Case iop
                                Case 1
                                    eval = New ComplexOld(a)
                                    eval.opChgSgn()
                                Case 2
                                    eval = a - b
                                Case 3
                                    eval = a + b
                                Case 4
                                    eval = a * b
                                Case 5
                                    eval = a / b
                                Case 6
                                    eval = a ^ b
                                Case 7
                                    eval = a / 100
                                Case 8
                                    eval = New ComplexOld(1)
                                    For dFact As Double = a.Re To 1 Step -1
                                        eval *= dFact
                                    Next

                            End Select
                        Case outType.fn
                            iop = iarg Mod 2500 ' iop contiene el indice a la funcion a ejecutar
                            Dim ev As New ComplexOld
                            ev = a
                            Select Case iop
                                Case 0
                                    eval = New ComplexOld(Math.Abs(ev.Re), 0)
                                Case 1
                                    eval = ComplexOld.opLn(ev) / Math.Log(2)
                                Case 2
                                    eval = New ComplexOld(Math.Atan(ev.Re), 0)
                                Case 3
                                    eval = ComplexOld.opCosH(ev)
                                Case 4
                                    eval = New ComplexOld(Math.Acos(ev.Re), 0)
                                Case 5
                                    eval = ComplexOld.opLn(ev) / Math.Log(10)
                                Case 6
                                    eval = ComplexOld.opLn(ev)
                                Case 7
                                    eval = New ComplexOld(ev.Re, 0)
                                Case 8
                                    eval = New ComplexOld(0, ev.Im)
                                Case 9
                                    eval = New ComplexOld(ev.opNorm, 0)
                                Case 10
                                    eval = ComplexOld.opConj(ev)
                                Case 11
                                    eval = ComplexOld.opSinH(ev)
                                Case 12
                                    eval = New ComplexOld(Math.Asin(ev.Re), 0)
                                Case 13
                                    eval = ev ^ (1 / 2)
                                Case 14
                                    eval = ComplexOld.opSinH(ev) / ComplexOld.opCosH(ev)
                                Case 15
                                    eval = ComplexOld.opSin(ev) / ComplexOld.opCos(ev)
                                Case 16
                                    eval = ComplexOld.opSin(ev)
                                Case 17
                                    eval = ComplexOld.opCos(ev)
                                Case 18
                                    eval = ComplexOld.opExp(ev)
                                Case 19
                                    'Does not exist the secant, it is c(x)=1/cos(x)
                                    eval = New ComplexOld(1, 0) / ComplexOld.opCos(ev)
                                Case 20
                                    eval.Re = Math.Floor(ev.Re)
                                Case 21
                                    eval.Re = Math.Round(ev.Re)
                                Case 22
                                    eval = ev ^ (1 / 2)
                                Case 23
                                    eval = ComplexOld.opLn(ev)
                                Case 24
                                    eval = ComplexOld.opCos(ev) / ComplexOld.opSin(ev)
                                Case 25
                                    eval = 1 / ComplexOld.opSin(ev)
                            End Select
                    End Select
                    ' The result replaces the right (top) operand, both in the working copy and in
                    ' vCjo, so compaction carries it along.
                    vcjoTmp(iCjoA) = eval
                    Me.vCjo(iCjoA) = eval
                    If args = 2 Then
                        vStack(idx - 1) = iCjoA
                        vbUsed(iCjoB) = True
                    End If
                    ' That entry becomes a plain number code at the same position, without any
                    ' layout marker.
                    Me.vOutput(iCjoA) = outType.num + iCjoA ' Replace num by reduced cjo
                    ' mc at that position is refilled by tokenizing the real part as text, which
                    ' ToStringvOutput reads.
                    Me.mc(iCjoA) = re.Match(eval.Re)
                    ' The operator itself is absorbed, and for two operands so is the left one,
                    ' marked just above.
                    vbUsed(j) = True
                ElseIf tipo = outType.constant Then
                    Select Case iarg Mod 2500
                        Case = 0
                            eval = New ComplexOld(Math.E, 0)
                        Case = 1
                            eval = New ComplexOld(Math.PI, 0)
                    End Select
                    vcjoTmp(j) = eval
                    vStack(idx) = j
                    idx += 1
                ElseIf tipo = outType.var Then
                    ' -1 marks a value that depends on a variable.
                    vStack(idx) = -1
                    idx += 1
                ElseIf tipo = outType.num Then
                    eval = vcjoTmp(j)
                    vStack(idx) = j
                    idx += 1
                ElseIf tipo = outType.img Then
                    eval = New ComplexOld(0, 1)
                    vStack(idx) = j
                    idx += 1
                End If

            Next
            ' After the loop j equals vOutput.Length, so there is room for every entry.
            Dim vNewoutput(0 To j - 1) As Integer
            Dim i As Integer = 0
            For j = 0 To vbUsed.Length - 1
                If Not vbUsed(j) Then
                    vNewoutput(i) = vOutput(j)
                    ' eval reads each value at its entry's position, so the values move with them.
                    Me.vCjo(i) = Me.vCjo(j)
                    i += 1
                End If
            Next

            ' Only the output is trimmed to the i kept entries; vCjo keeps its length, and its
            ' slots past i keep their old values.
            ReDim Preserve vNewoutput(0 To i - 1)
            Me.vOutput = vNewoutput
        Catch ex As Exception
            Throw ex
        End Try

    End Sub
End Class
End Namespace
