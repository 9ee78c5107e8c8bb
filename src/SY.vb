' Turns a text formula into an integer postfix program with a shunting-yard pass, and evaluates
' that program into PolyOld or MatrixOld values. The formula may hold numbers, the imaginary unit,
' variables, e and pi, named functions, operators, equations, and matrix layout given by
' separators, line breaks or pipes. A shared regular expression, built by the shared constructor
' and rebuilt by setParams, splits the text into tokens; each token's type is the number of the
' named group that matched. parse walks the tokens through a work buffer that can grow with
' implied "*" or "^" and with replacement tokens, and returns an SY whose vOutput codes, vMtx
' literal values and vars names the eval functions read. Variable values are bound with
' setVariable before evaluation; evalMatrixOld keeps its result in retMtx, which ToString prints.
' The regex, its group offset and the pattern strings are shared by every instance, so setParams
' changes how all later parses tokenize.
Option Explicit On
Imports System.Globalization
Imports System.Text
Imports System.Numerics
Imports System.Text.RegularExpressions

Namespace WinDipoles
    Public Class SY

        ''' <summary>
        ''' Each value is the regex group number of a named group, in the order setParams joins the
        ''' sub-patterns. Group 0 is the whole match, and groups 1 to 9 are the outer wrapper plus
        ''' the unnamed groups inside the CR, fn, cte, num and var sub-patterns, so mtxOptor lands
        ''' on 10 and unknown on 20. Token typing casts the first non-empty group number straight to
        ''' this enum, so adding, removing or reordering any capturing group in setParams shifts
        ''' every value.
        ''' </summary>
        Enum vTipo
            mtxOptor = 10
            [Operator] = 11
            space = 12
            Cr = 13
            img = 14
            Char2Subst = 15
            fn = 16
            cte = 17
            var = 18
            num = 19
            unknown = 20
        End Enum
        ''' <summary>
        ''' Fixed en-US culture, so parseDbl reads "." as the decimal point and "," as a thousands
        ''' separator whatever the machine culture is.
        ''' </summary>
        Public Shared us As New CultureInfo("en-US")
        ''' <summary>
        ''' Unit of the output-code categories in outType; codes below it are plain operators, and
        ''' each higher multiple is one operand or function category.
        ''' </summary>
        Public Const clasifStep = 10000
        ''' <summary>
        ''' Operator codes are 1-based InStr positions in this string: "-"=2, "+"=3, "*"=4, "/"=5,
        ''' "^"=6, "!"=8, "("=9, ")"=10. Code 1 (the space) is reused for unary minus, and InStr
        ''' returns the first "^", so lookup never yields 7. The precedence, associativity and
        ''' argument tables are indexed by these codes.
        ''' </summary>
        Public Const sOptors As String = " -+*/^^!()"
        ''' <summary>
        ''' LP, RP and fac are taken from sOptors, so they stay correct if the string is reordered
        ''' (here 9, 10 and 8).
        ''' </summary>
        Shared LP As Int32 = InStr(sOptors, "(")
        Shared RP As Int32 = InStr(sOptors, ")")
        Shared fac As Int32 = InStr(sOptors, "!")

        ''' <summary>
        ''' The shared constructor calls setParams with its default, so after class initialisation
        ''' the imaginary unit is "i", not this "j", until setParams is called with another symbol.
        ''' </summary>
        Public Shared sI As String = "j"
        ''' <summary>
        ''' Parallel to vSubstituteBy: a token equal to entry k is replaced by entry k of the other
        ''' array and then re-tokenized, e.g. "÷" becomes "/" and "%" becomes "mod". Both arrays
        ''' must keep the same length and order.
        ''' </summary>
        Shared v2Substitute As String() = New String() {"÷", "–", "〖", "〗", "[", "]", ChrW(6), "П", ":", "⅞", "{", "}", "%"}
        Shared vSubstituteBy As String() = New String() {"/", "-", "(", ")", "(", ")", "-", "PI", "/", "(3/4)", "(", ")", "mod"}

        Shared userFn As String() = Nothing

        ''' <summary>
        ''' VB string literals have no escape sequences, so these backslashes reach the regex
        ''' unchanged. Inside the character class the regex reads them as space, tab, vertical tab,
        ''' form feed and comma, all of which count as separators.
        ''' </summary>
        Public Shared sSpace As String = "\u0020\t\v\f\," ' '0x09-0x0D,0x20, implicit product
        ''' <summary>
        ''' Put inside a character class by setParams, so a run of dots can be tokenized as unknown.
        ''' </summary>
        Shared sUnknown As String = "."

        ''' <summary>
        ''' The index of a name here is its function code (10000 + index) and the case number used
        ''' by the eval functions, so new names belong at the end. Regex alternation takes the first
        ''' alternative that matches, which is why longer names come before their prefixes: log2 and
        ''' log10 before log, atan and tanh before tan, sqrt before sqr. Both "log" and "ln"
        ''' evaluate as natural log, and "sqr" as a square root.
        ''' </summary>
        Shared vFn As String() = New String() {"abs", "log2", "atan", "cosh", "acos", "log10", "log", "re", "im", "norm", "conj", "sinh", "asin", "sqrt", "tanh", "tan", "sin", "cos", "exp", "sec", "floor", "round", "sqr", "ln", "cot", "csc", "arg", "roots", "mod", "sign"}

        ''' <summary>
        ''' Index of "mod" in vFn (28), giving the function code 10028 that parse emits for the
        ''' infix modulo.
        ''' </summary>
        Shared posModFn As Integer = Array.IndexOf(vFn, "mod")

        ''' <summary>
        ''' Equals LP (9); a stack entry whose integer part of entry/10000 is 9 is a pushed "("
        ''' stored as 90000 + output position.
        ''' </summary>
        Shared LeftP As Int32 = CInt(4 + 5)
        ''' <summary>
        ''' Only "pi" goes into the regex constant group; "e" is tokenized as a variable and turned
        ''' into a constant inside parse.
        ''' </summary>
        Shared vConst As String() = New String() {"pi"}
        ''' <summary>
        ''' Index here is the constant code: e = 0 and pi = 1, emitted as 110000 and 110001.
        ''' </summary>
        Shared vConst2 As String() = New String() {"e", "pi"}
        Shared sConst As String = Join(vConst, "|")

        ''' <summary>
        ''' The full alternation, its compiled Regex and its group names are shared by all instances
        ''' and replaced as a set by setParams.
        ''' </summary>
        Shared pattern As String
        Shared re As Regex
        ''' <summary>
        ''' Number of the first named group in re; every type lookup starts its group scan here.
        ''' </summary>
        Shared iIni As Int32
        Shared grupos() As String

        ''' <summary>
        ''' Builds the default tokenizer (built-in functions, imaginary unit "i") before any shared
        ''' member is used.
        ''' </summary>
        Shared Sub New()
            setParams()

        End Sub
        Public Shared sPatternVar As String
        Public Shared sPatternRet As String
        Public Shared sPatternSpace As String
        Shared sPaternImg As String
        Shared sPatternOperator As String
        Shared sPatternNumber As String
        Shared sPatternUnknown As String
        Shared sPatternConst As String
        Shared sPatternFn As String
        Shared sPatternChars2Substitute As String
        Shared sPatternMatrixOldOperator As String

        ''' <summary>
        ''' Rebuilds every pattern string and the shared regex. User function names are added to the
        ''' fn alternation only, not to vFn, and sImag1 is inserted into the pattern as regex text.
        ''' Any SY parsed afterwards, by any caller, uses the new settings.
        ''' </summary>
        Public Shared Sub setParams(Optional ByVal userFn As String() = Nothing, Optional ByVal sImag1 As String = "i")
            sI = sImag1
            Dim sFunctions As String = Join(vFn, "|")
            If userFn Is Nothing = False Then
                sFunctions &= "|" & Join(userFn, "|")
            End If

            sPatternOperator = "(?<op>[-+*/\^\!\^\(\)])"
            ' Matches an operator directly followed by line breaks or pipes; it is tried before
            ' the plain operator, so "*" at the end of a line becomes a matrix-level operator.
            sPatternMatrixOldOperator = "(?<MtxOp>[-+*/\^\!\^\(\)][\r?\n|\|]+)"
            sPatternSpace = "(?<space>[" & sSpace & "]+)"
            ' Both line breaks and runs of "|" are row separators, which is what lets parse write
            ' a system of equations on one line joined by pipes.
            sPatternRet = "(?<CR>(\r?\n)+|\|+)"
            sPatternChars2Substitute = "(?<chars2Subst>" & Join(Array.ConvertAll(Of String, String)(v2Substitute, Function(x) Regex.Escape(x)), "|") & ")"
            sPatternFn = "((?i)(?<fn>" & sFunctions & "))"
            sPatternConst = "((?i)(?<cte>" & sConst & "))"
            ' A comma with exactly three digits after it is a thousands group, so "1,234" is one
            ' number while "1,23" is "1", a column separator and "23". Every part is optional, so
            ' this group can match an empty string; that yields the empty matches parse uses to
            ' find the end and unrecognized characters.
            sPatternNumber = "(?<num>(\d{1,3}\,\d{3}|\d+)?([.]\d+)?([eE](\s+)?[-+]?\d+)?)"
            ' Either an underscore-led name that may contain digits, or letters only; "x2" is
            ' therefore the variable "x" followed by the number "2".
            sPatternVar = "(?<var>(_[a-zA-Z_0-9]+|[a-zA-Z]+))"
            ' The negative lookahead stops the unit from matching where a function name starts, so
            ' "im(z)" is the im function. A lone "i" is the unit, while "xi" is one variable
            ' because the var group matches from "x".
            sPaternImg = "(?<img>(?!(?i:" & sFunctions & "))" & sI & ")"
            sPatternUnknown = "(?<unknown>[" & sUnknown & "]+)"
            ' Order matters because each position takes the first alternative that matches. The
            ' matrix operator comes before the operator, the unit before functions and names,
            ' functions before variables (so "cosa" is cos followed by "a"), and constants before
            ' variables (so "pi" is a constant). num sits near the end because it can match empty.
            Dim vpattern() As String = {sPatternMatrixOldOperator, sPatternOperator, sPatternSpace, sPatternRet, sPaternImg, sPatternChars2Substitute, sPatternFn, sPatternConst, sPatternVar, sPatternNumber, sPatternUnknown}

            pattern = "(" & Join(vpattern, "|") & ")"
            re = New Regex(pattern, RegexOptions.Multiline)
            ' GetGroupNames lists numbered groups first; the loop stops at the first non-numeric
            ' name, so i becomes the number of the first named group (10 with the built-in lists).
            grupos = re.GetGroupNames
            Dim i As Int32
            Dim grupos1(-1) As String
            Dim j As Int32 = 0
            iIni = 0
            For i = 0 To grupos.Length - 1
                If IsNumeric(grupos(i)) = False Then
                    Exit For
                End If
            Next
            iIni = i 'el primer elemento detectado
        End Sub

        ''' <summary>
        ''' Precedence per operator code: unary minus 4, "-" and "+" 2, "*" and "/" 3, "^" and "!"
        ''' 5, code 7 0. Parenthesis codes 9 and 10, or any code still carrying a layout flag, fall
        ''' outside the table and surface as message 1000.
        ''' </summary>
        Public Shared Function op_preced(ByVal c As Int32) As Int32
            Dim PREC As Int32() = {-1, 4, 2, 2, 3, 3, 5, 0, 5}
            Try

                Return PREC(c)
            Catch ex As Exception


                Throw New Exception(Msg.msg(1000, New String() {CStr(c)}, True, "en"))
            End Try

        End Function

        ''' <summary>
        ''' Drops the layout flag with Mod 2500 and reads the 0-based character, e.g. 5004 gives 4
        ''' and sOptors(3) = "*". Code 1 yields the space character, which is why ToStringvOutput
        ''' prints unary minus separately.
        ''' </summary>
        Public Shared Function iOpToString(ByVal c As Int32) As Char
            Return sOptors(c Mod 2500 - 1)
        End Function

        ''' <summary>
        ''' Unary minus and codes from 6 up ("^", "!", parentheses) group right to left, so "2^3^2"
        ''' stays 2 3 2 ^ ^; "-", "+", "*" and "/" group left to right.
        ''' </summary>
        Public Shared Function op_left_assoc(ByVal c As Int32) As Boolean
            Select Case c
                Case 1, Is >= 6
                    Return False
                Case Else
                    Return True
            End Select

        End Function
        ''' <summary>
        ''' Operand count per code: unary minus, 7 and "!" take one, codes 2 to 6 take two; any
        ''' other index raises message 1000.
        ''' </summary>
        Public Shared Function op_arg_count(ByVal op As Int32) As Int32

            Dim ARGC As Int32() = {-1, 1, 2, 2, 2, 2, 2, 1, 1}
            Try

                Return ARGC(op)
            Catch ex As Exception
                Throw New Exception(Msg.msg(1000, New Object() {op}, True, "en"))
            End Try

        End Function
        ''' <summary>
        ''' True for every code from 10000 to 19999, i.e. the fn category with any flag and payload.
        ''' </summary>
        Public Shared Function isFunction(ByVal c As Int32) As Boolean
            Return Math.Floor(c / clasifStep) = outType.fn / clasifStep
        End Function
        ''' <summary>
        ''' Tokenizes the whole string and accepts only one non-empty match, optionally followed by
        ''' the trailing empty match, whose first non-empty group is var. "x1" gives two tokens and
        ''' is rejected; "pi" and "sin" match other groups and are rejected too.
        ''' </summary>
        Public Shared Function isVariable(ByVal c As String) As Boolean
            Dim mc As MatchCollection = re.Matches(c)
            If mc.Count > 2 OrElse (mc.Count = 2 AndAlso mc(1).Value.Length <> 0) Then Return False
            Dim i As Int32
            For i = iIni To mc(0).Groups.Count - 1
                If mc(0).Groups(i).Length <> 0 Then Exit For
            Next
            Dim itype As vTipo = i
            If itype = vTipo.var Then Return True Else Return False
        End Function
        ''' <summary>
        ''' Plain operator codes, with or without a layout flag, are all below clasifStep.
        ''' </summary>
        Public Shared Function isOperator(ByVal c As Int32) As Boolean
            Return c < clasifStep
        End Function
        ''' <summary>
        ''' Returns False for every code, so only isFunction feeds the function clause of the
        ''' precedence test in parse.
        ''' </summary>
        Public Shared Function isCustomFunc(ByVal c As Int32) As Boolean
            Return False

        End Function
        ''' <summary>
        ''' IsNumeric is tried first; otherwise the same single-token test as isVariable is applied,
        ''' looking for the num group.
        ''' </summary>
        Public Shared Function isNum(ByVal c As String) As Boolean
            If IsNumeric(c) Then Return True
            Dim mc As MatchCollection = re.Matches(c)
            If mc.Count > 2 OrElse (mc.Count = 2 AndAlso mc(1).Value.Length <> 0) Then Return False

            Dim i As Int32
            For i = iIni To mc(0).Groups.Count - 1
                If mc(0).Groups(i).Length <> 0 Then Exit For
            Next
            Dim itype As vTipo = i
            If itype = vTipo.num Then Return True Else Return False
        End Function


        ''' <summary>
        ''' A vOutput code is category + layout flag + payload. The category is a multiple of 10000,
        ''' the flag is 0, 2500 (new column), 5000 (new row) or 7500 (new matrix), and the payload
        ''' is an index below 2500. Every category is a multiple of 2500, so code Mod 2500 yields
        ''' the payload. Example: 42501 is a var starting a new column with variable index 1.
        ''' </summary>
        Public Enum outType
            [operator] = 0
            [newColumn] = clasifStep \ 4
            [newRow] = clasifStep \ 2
            [newMatrixOld] = clasifStep * 3 \ 4
            fn = clasifStep * 1
            num = clasifStep * 2
            img = clasifStep * 3
            var = clasifStep * 4
            char2subst = clasifStep * 5
            MatrixOldOperator = clasifStep * 6
            leftParenth = clasifStep * 9
            rightParenth = clasifStep * 10
            constant = clasifStep * 11
        End Enum
        ''' <summary>
        ''' State of an infix mod during parse: none; fnMod when the left operand has been set aside
        ''' and the right operand is awaited; Arg2HasParenth when that right operand began with "(",
        ''' so the mod code is emitted at the matching ")".
        ''' </summary>
        Public Enum statusFnModulo
            none = 0
            fnMod = 1
            Arg2HasParenth = 2
        End Enum
        ''' <summary>
        ''' Work buffer of tokens: source matches plus inserted "*", "^" and substitution tokens,
        ''' read in order through imc.
        ''' </summary>
        Private mc() As Match
        Private imc As Int32
        ''' <summary>
        ''' Postfix program built by parse and read by the eval functions.
        ''' </summary>
        Private vOutput() As Int32
        ''' <summary>
        ''' Variable names in order of first appearance; the payload of a var code indexes this
        ''' array and vVarsMtx.
        ''' </summary>
        Public vars() As String = {}
        Public ivar As Int32
        ''' <summary>
        ''' Literal value for each num and img code, stored at the same index as the code in
        ''' vOutput.
        ''' </summary>
        Private vMtx() As MatrixOld = {}
        ''' <summary>
        ''' Original matches that were replaced through v2Substitute, counted by iSubstElem.
        ''' </summary>
        Private vSubstitutedElem() As Match = {}
        Private iSubstElem As Int32

        ''' <summary>
        ''' Builds an SY from the text. It first rewrites equations, then tokenizes with the shared
        ''' regex and runs a shunting-yard loop over the work buffer. Operands go straight to
        ''' vOutput and operators and functions wait on vStack. The loop also handles unary signs,
        ''' implied products, matrix layout flags and the infix mod. Any exception is re-raised as a
        ''' plain Exception carrying only its message.
        ''' </summary>
        Shared Function parse(ByVal expression As String, ByVal bIgnoreWhiteSpace As Boolean, ByVal bCheckParenth As Boolean) As SY

            ' This local is not mySY.imc: it holds the code of the last operator or parenthesis
            ' handled, so "imc = RP" means the previous token was ")" and "imc = 8" means "!".
            Dim imc As Int32
            Dim mySY As New SY
            Try
                If bCheckParenth Then
                End If

                Dim vAuxiA() As String
                Dim ia As Int32
                ' Only text containing "=" is rewritten; everything else is tokenized as given.
                If InStr(expression, "=") Then

                    ' Regex.Split also returns the text of captured groups, so separators appear
                    ' as extra entries; the Replace below empties them and the length checks drop
                    ' them.
                    vAuxiA = System.Text.RegularExpressions.Regex.Split(expression, sPatternRet)

                    If vAuxiA.Length > 1 Then

                        ' Several lines make this a system of equations, which changes how ")" and
                        ' the layout flags are handled later.
                        mySY.bIsSysOfEqs = True

                        expression = ""

                        For ia = 0 To vAuxiA.Length - 1
                            If Len(Trim(vAuxiA(ia))) Then

                                vAuxiA(ia) = System.Text.RegularExpressions.Regex.Replace(vAuxiA(ia), "[\r\n\|]+", "")
                                Dim vAuxiB() As String = Split(vAuxiA(ia), "=")
                                ' A line like "=5" has an empty left side, so the right side is
                                ' moved left and the line becomes "5".
                                If Trim(vAuxiB(0)).Length = 0 AndAlso vAuxiB.Length > 1 Then vAuxiB(0) = vAuxiB(1) : vAuxiB(1) = ""
                                If vAuxiB(0).Length Then
                                    If vAuxiB.Length > 1 AndAlso Trim(vAuxiB(1)).Length Then

                                        ' "x+y=3" becomes "x+y-(3)"; a right side of "0" adds
                                        ' nothing.
                                        If Trim(vAuxiB(1)) <> "0" Then
                                            vAuxiB(0) &= "-(" & Trim(vAuxiB(1)) & ")"
                                        End If
                                    End If
                                End If
                                ' Each equation ends with "|", which the tokenizer reads as a row
                                ' break, so "x+y=3" and "x-y=1" on two lines become
                                ' "x+y-(3)|x-y-(1)|", one row per equation.
                                If Len(Trim(vAuxiB(0))) Then expression &= Trim(vAuxiB(0)) & "|"


                            End If
                        Next

                    ElseIf expression.Chars(0) = "=" Then
                        ' A leading "=" is dropped when more than two characters remain, e.g.
                        ' "=2+3" becomes "2+3".
                        If expression.Length > 2 Then expression = Mid(expression, 2)
                    ElseIf expression.Chars(expression.Length - 1) = "=" Then
                        If expression.Length > 2 Then expression = Mid(expression, 1, expression.Length - 1)
                    Else
                        Dim vAuxi0() As String = Split(expression, "=")
                        ' A single equation is handed to roots as one expression, e.g. "x^2=4"
                        ' becomes "roots(x^2-(4))"; only the parts before and after the first "="
                        ' are used.
                        expression = "roots(" & vAuxi0(0) & "-(" & vAuxi0(1) & "))"

                    End If
                End If

                mySY.bIgnoreWhiteSpace = bIgnoreWhiteSpace

                Dim mc As MatchCollection = re.Matches(expression)

                Dim i, isp, isv, iout As Int32

                ' Room for twice the match count (VB bounds add one more) leaves space for
                ' inserted tokens and codes.
                Dim lenStack As Int32 = mc.Count * 2
                Dim vStack(lenStack) As Int32
                ReDim mySY.vOutput(lenStack)
                ReDim mySY.vSubstitutedElem(lenStack)
                ReDim mySY.mc(lenStack)
                ReDim mySY.vMtx(lenStack)
                ' -1 means no token yet, which counts as "start" for the unary sign rules.
                Dim prev As vTipo = -1
                Dim errorsemicolon As Boolean = False
                ' Layout flag added to the next operand or operator code; reset to operator (0)
                ' after each operand.
                Dim lastOp As outType = outType.operator
                Dim fnModulo As statusFnModulo = statusFnModulo.none


                ' vRelLeftP and vMod hold the mod's left operand (codes and values) while its
                ' right operand is parsed; vParenth records output positions at each "(" or
                ' operator.
                Dim vRelLeftP() As Int32 = Nothing

                Dim vMod(mySY.vMtx.Length - 1) As MatrixOld
                Dim vParenth(mc.Count - 1) As Int32
                Dim iParenth As Int32 = 0

                i = 0
                mySY.imc = 0
                ' The buffer starts with the first source match; the loop end pulls further source
                ' matches whenever the next buffer slot is empty.
                mySY.mc(mySY.imc) = mc.Item(i)
                lastOp = outType.operator
                Do While True
                    Dim m As Match = mySY.mc(mySY.imc)
                    Dim s As String = m.ToString
                    ' A zero-length match marks either the end of the text or a character no group
                    ' consumed (e.g. "#" or a lone "."); the latter is reported with message 1001.
                    If s.Length = 0 Then
                        If m.Index < expression.Length Then Throw New Exception(Msg.msg(1001, New String() {CStr(expression.Chars(m.Index))}, True, "en"))
                        Exit Do

                    End If
                    Dim itype As Int32
                    ' The first non-empty named group gives the token type; if none is non-empty,
                    ' itype ends at Groups.Count, which is no vTipo member and falls to Case Else.
                    For itype = iIni To m.Groups.Count - 1
                        If m.Groups(itype).Length <> 0 Then Exit For
                    Next
                    Dim itype1 As vTipo = itype
                    Dim bSkipUpdate As Boolean = False
                    Dim bConstant As Boolean = False
                    ' With bIgnoreWhiteSpace, spaces and line breaks are skipped without touching
                    ' prev or lastOp, so no layout flags are produced.
                    If bIgnoreWhiteSpace AndAlso (itype1 = vTipo.space OrElse itype1 = vTipo.Cr) Then

                    Else
                        ' After a separator or before a matrix operator, pending plain operators
                        ' (stack codes up to 7500) are flushed to the output with their flag
                        ' stripped, closing the previous element; stack codes of 7500 + op stay on
                        ' the stack.
                        If Not (bIgnoreWhiteSpace) AndAlso (prev = vTipo.space OrElse prev = vTipo.Cr OrElse itype1 = vTipo.mtxOptor) Then
                            While (isp > 0 AndAlso vStack(isp - 1) <= 7500)
                                mySY.vOutput(iout) = vStack(isp - 1) Mod 2500
                                isp -= 1 : iout += 1
                            End While
                        End If
                        Select Case itype1
                            Case vTipo.Operator, vTipo.mtxOptor
                                ' The operator code comes from the first character, which for a
                                ' matrix operator is the symbol before the line break.
                                Dim op As Int32 = InStr(sOptors, s.Chars(0))
                                Dim prev_lasOp As outType = lastOp
                                ' A second matrix operator in a row is treated as a plain
                                ' operator; otherwise the next code carries the new-matrix flag.
                                If itype1 = vTipo.mtxOptor Then
                                    If prev = vTipo.mtxOptor Then
                                        itype1 = vTipo.Operator : prev = vTipo.Operator
                                    Else
                                        lastOp = outType.newMatrixOld
                                    End If
                                Else
                                    If op < LP AndAlso prev = vTipo.Operator AndAlso (imc <= 2 OrElse imc < fac AndAlso op > 2) Then Throw New Exception(Msg.msg(1004, Nothing, True, "en"))

                                    lastOp = outType.operator
                                End If

                                ' "-" at the start or after an operator, matrix operator, line
                                ' break or separator is unary and becomes code 1, e.g. "-3" or
                                ' "2*-3".
                                If op = 2 AndAlso itype1 <> vTipo.mtxOptor AndAlso ((prev = vTipo.Operator AndAlso i > 0) OrElse i = 0 OrElse prev = -1 OrElse prev = vTipo.mtxOptor OrElse prev = vTipo.Cr OrElse prev = vTipo.space) Then
                                    op = 1
                                ElseIf op = 3 AndAlso itype1 <> vTipo.mtxOptor AndAlso ((prev = vTipo.Operator AndAlso imc <> RP AndAlso i > 0) OrElse i = 0 OrElse prev = -1 OrElse prev = vTipo.Cr OrElse prev = vTipo.space) Then
                                    bSkipUpdate = True
                                    Exit Select
                                ElseIf op = LP Then
                                    ' "(" after ")", a number or a variable implies a product: a
                                    ' "*" token goes into the next buffer slot and i is stepped
                                    ' back, so "2(x+1)" is read as "2*(x+1)" and "(" is fetched
                                    ' again.
                                    If (prev = vTipo.Operator AndAlso imc = RP) OrElse prev = vTipo.num OrElse prev = vTipo.var Then
                                        Dim mc1 As MatchCollection = Regex.Matches("*", pattern)
                                        mySY.mc(mySY.imc + 1) = mc1(0)
                                        i -= 1
                                        Exit Select
                                    Else
                                        If fnModulo Then fnModulo = statusFnModulo.Arg2HasParenth
                                        ' The output position is recorded for mod, and "(" is
                                        ' pushed as 90000 + that position.
                                        vParenth(iParenth) = iout : iParenth += 1
                                        vStack(isp) = clasifStep * op + iout : isp += 1

                                        imc = op
                                        Exit Select

                                    End If
                                ElseIf op > LP Then
                                    ' ")" right after an operator other than "!" or "(" is
                                    ' rejected, e.g. "(2+)".
                                    If prev = vTipo.Operator AndAlso imc < fac Then Throw New Exception(Msg.msg(1004, Nothing, True, "en"))
                                    Dim lbFoundLeftParenth As Boolean = False
                                    ' Operators are popped to the output until the matching "(" is
                                    ' on top.
                                    While isp > 0
                                        isv = vStack(isp - 1)
                                        If CDbl(Math.Floor(isv / 10000)) = LeftP Then lbFoundLeftParenth = True : Exit While

                                        mySY.vOutput(iout) = isv : iout += 1

                                        isp -= 1

                                    End While
                                    ' Discards the "(" itself.
                                    isp -= 1

                                    If isp > 0 Then
                                        isv = vStack(isp - 1)
                                        ' A function directly under "(" is emitted once its
                                        ' argument closes, so "sin(x)" yields x then sin; for
                                        ' systems of equations a matrix operator also pops the
                                        ' entry below.
                                        If CDbl(Math.Floor(isv / 10000)) = 1 OrElse (mySY.bIsSysOfEqs AndAlso itype1 = vTipo.mtxOptor) Then
                                            mySY.vOutput(iout) = isv : iout += 1
                                            isp -= 1

                                        End If
                                    End If
                                    'Rev 4.5 start 11.Mar.13
                                    If fnModulo Then

                                        ' Completes a mod whose right operand was parenthesized:
                                        ' the saved left operand follows the right one, and for
                                        ' Arg2HasParenth the mod code is appended too.
                                        Array.Copy(vRelLeftP, 0, mySY.vOutput, iout, vRelLeftP.Length)
                                        Array.Copy(vMod, 0, mySY.vMtx, iout, vRelLeftP.Length)
                                        iout += vRelLeftP.Length
                                        If fnModulo = statusFnModulo.Arg2HasParenth Then
                                            mySY.vOutput(iout) = clasifStep + posModFn : iout += 1
                                        End If
                                        fnModulo = statusFnModulo.none
                                    End If
                                    'Rev 4.5 end 11.Mar.13
                                    imc = op
                                    Exit Select

                                End If

                                While isp > 0
                                    isv = vStack(isp - 1)
                                    isv = isv Mod 2500

                                    ' Pops while the top is an operator with higher precedence, or
                                    ' equal precedence when the current one is left-associative,
                                    ' or when the top is a function. The "op > 1" guard stops
                                    ' unary minus from popping, and 90000+ entries are parentheses
                                    ' and stay. Example "2-3+4" gives 2 3 - 4 +.
                                    If (op > 1 AndAlso vStack(isp - 1) < 90000 AndAlso mySY.isOperator(isv) AndAlso ((op_left_assoc(op) AndAlso op_preced(op) <= op_preced(CInt(isv))) OrElse (Not (op_left_assoc(op)) AndAlso op_preced(op) < op_preced(isv)) OrElse (mySY.isOperator(op) AndAlso (mySY.isFunction(isv) OrElse mySY.isCustomFunc(isv))))) Then
                                        ' An operator that opens a new column or row pops nothing,
                                        ' leaving earlier operators on the stack.
                                        If lastOp > outType.operator AndAlso lastOp < outType.newMatrixOld Then Exit While
                                        mySY.vOutput(iout) = vStack(isp - 1) : iout += 1
                                        isp -= 1
                                    Else
                                        Exit While
                                    End If
                                End While
                                ' The operator is pushed with the current layout flag, e.g. 2504
                                ' for "*" after a column separator.
                                vParenth(iParenth) = iout : iParenth += 1
                                vStack(isp) = op + lastOp : isp += 1
                                imc = op
                                ' After unary minus the saved flag is restored, so in "1,-2" the
                                ' flag lands on the number 2 (22500 + position) and not on the
                                ' sign.
                                If op = 1 Then lastOp = prev_lasOp

                            Case vTipo.Char2Subst
                                ' The replacement text is tokenized and its non-empty matches are
                                ' placed after the current slot, to be read next; e.g. "%" becomes
                                ' the mod function.
                                Dim ifn As Int32 = Array.IndexOf(v2Substitute, s)
                                s = vSubstituteBy(ifn)
                                mySY.vSubstitutedElem(mySY.iSubstElem) = m
                                Dim mc1 As MatchCollection = System.Text.RegularExpressions.Regex.Matches(s, pattern)
                                mySY.iSubstElem += 1
                                For ia = 0 To mc1.Count - 1
                                    If mc1.Item(ia).ToString.Length > 0 Then

                                        mySY.mc(mySY.imc + ia + 1) = mc1.Item(ia)
                                    End If
                                Next

                            Case vTipo.fn
                                Dim ifn As Integer = Array.IndexOf(vFn, LCase(s))
                                ' Infix mod: unless a mod is already pending, vParenth is reset,
                                ' so everything emitted so far is cut from vOutput and vMtx into
                                ' vRelLeftP and vMod as the left operand, and the output rewinds
                                ' to its start.
                                If ifn = posModFn Then 'mod
                                    If fnModulo = statusFnModulo.fnMod Then
                                    Else
                                        iParenth = 0
                                    End If
                                    Dim lenaux As Int32 = iout
                                    Dim iIniParth As Int32 = 0
                                    If iParenth > 0 Then iIniParth = vParenth(iParenth - 1) : lenaux -= iIniParth
                                    ReDim vRelLeftP(lenaux - 1)
                                    ReDim vMod(lenaux - 1)
                                    Array.Copy(mySY.vOutput, iIniParth, vRelLeftP, 0, lenaux)
                                    Array.Copy(mySY.vMtx, iIniParth, vMod, 0, lenaux)
                                    iout = iIniParth
                                    fnModulo = statusFnModulo.fnMod
                                    iParenth = 0
                                ElseIf prev = vTipo.num OrElse prev = vTipo.img Then
                                    Dim mc1 As MatchCollection = Regex.Matches("*", pattern)
                                    mySY.mc(mySY.imc + 1) = mc1.Item(0)
                                    i -= 1
                                    Exit Select
                                End If
                                ' The function waits on the stack as 10000 + its vFn index until
                                ' its argument closes or the stack is flushed.
                                vStack(isp) = clasifStep + ifn : isp += 1
                                lastOp = outType.operator

                            Case vTipo.num
                                ' A number after ")" or the unit gets an implied "*", so "(2)3" is
                                ' "(2)*3".
                                If prev = vTipo.Operator AndAlso imc = RP OrElse prev = vTipo.img Then
                                    Dim mc1 As MatchCollection = Regex.Matches("*", pattern)
                                    mySY.mc(mySY.imc + 1) = mc1.Item(0)
                                    i -= 1
                                    Exit Select
                                ElseIf prev = vTipo.var Then
                                    Dim mc1 As MatchCollection = Regex.Matches("^", pattern)
                                    mySY.mc(mySY.imc + 1) = mc1.Item(0)
                                    i -= 1
                                    Exit Select

                                End If
                                ' The payload is the output position, and the parsed value goes
                                ' into vMtx at that same position; e.g. a first number "5" gives
                                ' 20000 with vMtx(0) = 5.
                                mySY.vOutput(iout) = 20000 + lastOp + iout
                                mySY.vMtx(iout) = New MatrixOld(mySY.parseDbl(mySY.imc))
                                iout += 1
                                lastOp = outType.operator

                                ' Completes a mod: the mod code and then the saved left operand
                                ' follow the right one. "7 mod 3" yields 3, mod, 7, and a second
                                ' mod comes off the stack at the end.
                                If fnModulo = statusFnModulo.fnMod Then
                                    mySY.vOutput(iout) = clasifStep + posModFn : iout += 1
                                    Array.Copy(vRelLeftP, 0, mySY.vOutput, iout, vRelLeftP.Length)
                                    Array.Copy(vMod, 0, mySY.vMtx, iout, vRelLeftP.Length)
                                    iout += vRelLeftP.Length
                                    fnModulo = statusFnModulo.none
                                End If

                            Case vTipo.img
                                ' "3i" (with the default unit) is read as "3*i".
                                If prev = vTipo.num Then
                                    Dim mc1 As MatchCollection = Regex.Matches("*", pattern)
                                    mySY.mc(mySY.imc + 1) = mc1.Item(0)
                                    i -= 1
                                    Exit Select
                                End If
                                ' The unit is stored like a number, with payload = output position
                                ' and value 0 + 1i in vMtx.
                                mySY.vOutput(iout) = 30000 + lastOp + iout
                                mySY.vMtx(iout) = New MatrixOld(0, 1)
                                iout += 1
                                lastOp = outType.operator

                            Case vTipo.var
                                ' A name after a number or after "!" implies a product, so "2x" is
                                ' "2*x".
                                If prev = vTipo.num OrElse (prev = vTipo.Operator AndAlso imc = 8) Then
                                    Dim mc1 As MatchCollection = Regex.Matches("*", pattern)
                                    mySY.mc(mySY.imc + 1) = mc1.Item(0)
                                    i -= 1
                                    Exit Select
                                End If
                                ' A bare "e" becomes the constant e rather than a variable.
                                If s.Length = 1 AndAlso s = "e" Then
                                    bConstant = True
                                    Exit Select
                                End If

                                ' The payload is the variable's index in vars; repeated names
                                ' reuse their first index.
                                mySY.vOutput(iout) = 40000 + lastOp + mySY.AddVar(mySY.imc) : iout += 1
                                lastOp = outType.operator
                                If fnModulo = statusFnModulo.fnMod Then
                                    mySY.vOutput(iout) = clasifStep + posModFn : iout += 1
                                    Array.Copy(vRelLeftP, 0, mySY.vOutput, iout, vRelLeftP.Length)
                                    Array.Copy(vMod, 0, mySY.vMtx, iout, vRelLeftP.Length)
                                    iout += vRelLeftP.Length
                                    fnModulo = statusFnModulo.none
                                End If


                            Case vTipo.Cr
                                ' A line break after an operator marks a new matrix; otherwise it
                                ' starts a new row unless a new-matrix flag is already pending.
                                If prev = vTipo.Operator Then
                                    lastOp = outType.newMatrixOld
                                ElseIf lastOp <> outType.newMatrixOld Then
                                    lastOp = outType.newRow

                                End If

                            Case vTipo.space
                                ' A single plain space is ignored; runs of spaces, tabs or commas
                                ' start a new column and count as a separator for the unary rules.
                                If s = " " Then
                                    bSkipUpdate = True
                                    Exit Select
                                End If
                                If Not bIgnoreWhiteSpace Then prev = vTipo.space
                                lastOp = outType.newColumn
                            Case vTipo.cte
                                bConstant = True

                            Case vTipo.unknown
                                ' Reports the offending character with message 1001.
                                Throw New Exception(Msg.msg(1001, New String() {CStr(expression.Chars(m.Index))}, True, "en"))

                            Case Else

                        End Select
                        'code for constants
                        If bConstant Then
                            ' e or pi right after a number or the unit implies a product, "2pi"
                            ' becoming "2*pi".
                            If prev = vTipo.num OrElse prev = vTipo.img Then
                                Dim mc1 As MatchCollection = Regex.Matches("*", pattern)
                                mySY.mc(mySY.imc + 1) = mc1.Item(0)
                                i -= 1
                            Else
                                Dim iNum As Int32 = Array.IndexOf(vConst2, LCase(s))
                                ' Constants are emitted as 110000 + vConst2 index without the
                                ' layout flag.
                                mySY.vOutput(iout) = 110000 + iNum : iout += 1
                                lastOp = outType.operator
                            End If
                        End If
                        ' Dropped unary plus and single spaces leave prev unchanged, so the token
                        ' before them still drives the unary and implied-product rules.
                        If Not bSkipUpdate Then
                            errorsemicolon = False
                            If itype1 <> 0 OrElse imc < LP Then prev = itype1
                        End If
                    End If
                    ' The next buffer slot may already hold an inserted token; otherwise the next
                    ' source match is copied in, and the loop ends when the source is exhausted.
                    mySY.imc += 1
                    If mySY.mc(mySY.imc) Is Nothing Then
                        i += 1
                        If i >= mc.Count Then Exit Do
                        mySY.mc(mySY.imc) = mc.Item(i)
                    End If
                Loop
                ' Remaining stack entries are emitted as they are, flags included, unlike the
                ' flush before separators.
                While isp > 0
                    isv = vStack(isp - 1)
                    mySY.vOutput(iout) = isv : iout += 1
                    isp -= 1
                End While
                ' Arrays are cut to their used length; an empty expression gives an empty vOutput.
                ReDim Preserve mySY.vOutput(iout - 1)
                ReDim Preserve mySY.vSubstitutedElem(mySY.iSubstElem - 1)
                ReDim Preserve mySY.mc(mySY.imc - 1)
                ReDim Preserve mySY.vMtx(mySY.imc - 1)

            Catch ex As Exception
                Throw New Exception(ex.Message)

            End Try
            Return mySY

        End Function
        ''' <summary>
        ''' Returns the index of the token text in the first ivar entries of vars, appending new
        ''' names. The comparison is case-sensitive, so "x" and "X" are separate variables. Any
        ''' failure is reported as message 1003.
        ''' </summary>
        Public Function AddVar(ByVal iMc As Int32) As Int32
            Dim s As String = Nothing
            Try
                s = mc(iMc).ToString
                Dim i As Int32 = Array.IndexOf(vars, s, 0, ivar)
                If i = -1 Then
                    ReDim Preserve vars(ivar)
                    vars(ivar) = s
                    AddVar = ivar
                    ivar += 1
                Else
                    AddVar = i
                End If
            Catch ex As Exception

                Throw New Exception(Msg.msg(1003, Nothing, True, "en"))
            End Try


        End Function
        ''' <summary>
        ''' Produces a readable listing of vOutput, one line per code with its position, raw value,
        ''' category name and decoded content, for inspecting what parse produced.
        ''' </summary>
        Function ToStringvOutput() As String
            Dim s As String = ""
            Dim i As Int32


            Try
                For i = 0 To vOutput.Length - 1
                    Dim iStack As Int32 = vOutput(i)
                    ' Rounding down to a multiple of 10000 gives the category, so layout flags
                    ' never show as the category name.
                    Dim iout As outType = CInt(10000 * Math.Floor(vOutput(i) / 10000))
                    s &= vbCrLf & String.Format("{0:##0} {1} {2}", i, vOutput(i), iout.ToString)

                    Select Case iout
                        Case outType.operator

                            Dim sc As String = ""
                            Dim iv = vOutput(i)
                            ' For operators, a flag of 7500 is shown as " mtx." and any flag from
                            ' 2500 up as " c.".
                            If iv >= clasifStep * 3 \ 4 Then
                                iv -= clasifStep * 3 \ 4 : sc = " mtx."
                            ElseIf iv >= clasifStep \ 4 Then
                                iv -= clasifStep \ 4 : sc = " c."

                            Else

                            End If
                            ' Code 1 is unary minus, shown as ChgSign() because its sOptors
                            ' character is a space.
                            If iv = 1 Then
                                s &= " ChgSign() " & sc
                            Else
                                s &= " " & iOpToString(vOutput(i)) & " " & sc

                            End If
                        ' Numbers show their value from vMtx and the flag as new matrix, new row
                        ' or new column.
                        Case outType.num
                            iStack -= CInt(outType.num)
                            Dim iv = vOutput(i) - CInt(outType.num)
                            ''rev 4.5 start 12.Mar.13
                            Dim sc As String = ""
                            If iv >= clasifStep * 3 \ 4 Then
                                iv -= clasifStep * 3 \ 4 : sc = " new mtx."
                            ElseIf iv >= clasifStep \ 2 Then
                                iv -= clasifStep \ 2 : sc = " new row"

                            ElseIf iv >= clasifStep \ 4 Then
                                iv -= clasifStep \ 4 : sc = " new col."
                            End If
                            ''rev 4.5 end 12.Mar.13

                            s &= "=" & vMtx(i).toStringMtx(vars) & sc

                        Case outType.img

                        Case outType.fn

                            ' Function names are looked up by the payload (code Mod 2500) in vFn.
                            s &= " " & vFn(iStack Mod 2500)

                        Case outType.constant
                            ' Constant payload 0 is e and 1 is pi, matching vConst2.
                            Select Case iStack Mod 2500
                                Case 0
                                    s &= " e=" & Math.E.ToString
                                Case 1
                                    s &= " П=" & Math.PI.ToString
                            End Select
                        Case outType.var
                            iStack -= CInt(outType.var)
                            Dim iv = vOutput(i) - CInt(outType.var)
                            Dim sc As String = ""
                            ''rev 4.5 start 12.Mar.13

                            If iv >= clasifStep * 3 \ 4 Then
                                iv -= clasifStep * 3 \ 4 : sc = " new mtx."
                            ElseIf iv >= clasifStep \ 2 Then
                                iv -= clasifStep \ 2 : sc = " new row"

                            ElseIf iv >= clasifStep \ 4 Then
                                iv -= clasifStep \ 4 : sc = " new col."
                            End If
                            ''rev 4.5 end 12.Mar.13
                            Dim iv0 As Int32 = iStack Mod 2500
                            ' Variable names are printed only when the payload is inside vars.
                            If iv0 < vars.Length Then s &= " " & vars(iv0) & " " & sc

                    End Select
                Next

            Catch ex As Exception
                Throw New Exception(Msg.msg(1003, Nothing, True, "en"))

            End Try
            Return s

        End Function


        ''' <summary>
        ''' Evaluates vOutput as a single polynomial. vStack holds output positions rather than
        ''' values, and vectempPolyOld(position) holds the value at that position. Operator codes go
        ''' to op_arg_count unmodified, so this path expects codes without layout flags.
        ''' </summary>
        Function evalPolyOld() As PolyOld

            Dim psFirst As New PolyOld

            Try
                Dim i As Int32
                Dim nopers As Int32 = 0
                Dim vStack(vOutput.Length - 1) As Int32
                Dim iVar, isp As Int32
                Dim chgsgn As Boolean
                Dim dbMod As Double = 0
                ' One working value per output position, seeded from vMtx where parse stored a
                ' literal.
                Dim vectempPolyOld(vMtx.Length - 1) As PolyOld

                For i = 0 To vOutput.Length - 1
                    If i < vMtx.Length AndAlso vMtx(i) Is Nothing = False Then vectempPolyOld(i) = New PolyOld(vMtx(i).vVect(0).vPoly(0))
                    Dim iStack As Int32 = vOutput(i)
                    ' Category of the code: 0 is an operator and 10000 a function; both consume
                    ' stack entries.
                    Dim iout As outType = CInt(clasifStep * Math.Floor(vOutput(i) / clasifStep))
                    If iout = 0 OrElse iout = outType.fn Then
                        Dim iop As Int32 = vOutput(i)
                        Dim iargs As Int32 = 1
                        If iout = outType.operator Then
                            iargs = op_arg_count(iop)
                        ElseIf iout = outType.fn Then
                            If iop >= clasifStep Then iop -= clasifStep
                        End If
                        nopers = iargs - 1
                        Dim psArg1 As New PolyOld, psArg2 As New PolyOld
                        ' A binary operator takes the positions at the two top entries and drops
                        ' one; its result is later written into the left operand's slot, which
                        ' stays on the stack.
                        If iargs <= isp Then
                            If iargs = 2 Then
                                psArg1 = vectempPolyOld(vStack(isp - 2))
                                psArg2 = vectempPolyOld(vStack(isp - 1))
                                isp -= 1

                            ElseIf iargs = 1 Then
                                psArg1 = (vectempPolyOld(vStack(isp - 1)))

                            End If
                            ' The current modulus, if any, travels with the first argument into
                            ' the PolyOld operations.
                            psArg1.dbModuloInOperations = dbMod
                        Else
                            Throw New Exception("Error: missing an operand (or argument).")
                        End If

                        If iout = outType.operator Then
                            Select Case iop
                                Case 1
                                    psFirst = New PolyOld(psArg1)
                                    psFirst.opChgSgn()

                                Case 2 'resta
                                    psFirst = psArg1 - psArg2
                                Case 3   'suma
                                    psFirst = psArg1 + psArg2
                                Case 4 'producto
                                    psFirst = psArg1 * psArg2

                                Case 5 'division
                                    psFirst = psArg1 / psArg2

                                Case 6 'exponenciacion
                                    psFirst = PolyOld.op_Exponent(psArg1, psArg2)

                                Case 8 'factorial
                                    ' Multiplies from the real part down to 1 in steps of one: 4
                                    ' gives 4·3·2·1 = 24, and 3.5 gives 3.5·2.5·1.5 = 13.125.
                                    Dim d1 As Double = 1
                                    Dim InterPhase As Double = psArg1.cf(0).Re
                                    For Phase As Double = InterPhase To 1 Step -1
                                        d1 *= Phase
                                    Next
                                    psFirst = New PolyOld(d1)

                            End Select
                        ElseIf iout = outType.fn Then
                            Dim ifn As Int32 = iStack
                            Dim cj1 As ComplexOld = psArg1.cf(0)
                            Dim cj2 As New ComplexOld(0)
                            Dim fGotcontinue As Boolean = False
                            Select Case ifn
                                Case 0 : cj2.Re = Math.Abs(cj1.Re) : cj2.Im = 0
                                Case 1 : cj2 = ComplexOld.opLn(cj1) / Math.Log(2) 'LOG2
                                Case 2 : cj2.Re = Math.Atan(cj1.Re) : cj2.Im = 0
                                Case 3 : cj2 = ComplexOld.opCosH(cj1) ' cosh
                                Case 4 : cj2.Re = Math.Acos(cj1.Re) : cj2.Im = 0 'acos
                                Case 5 : cj2 = ComplexOld.opLn(cj1) / Math.Log(10) 'log10,
                                Case 6 : cj2 = ComplexOld.opLn(cj1)  'ln,
                                Case 7 : cj2.Re = cj1.Re : cj2.Im = 0 'RE
                                Case 8 : cj2.Im = cj1.Im : cj2.Re = 0 'Im,
                                Case 9 : cj2.Re = cj1.opNorm : cj2.Im = 0
                                Case 10 : cj2 = ComplexOld.opConj(cj1)
                                Case 11 : cj2 = ComplexOld.opSinH(cj1)
                                Case 12 : cj2.Re = Math.Asin(cj1.Re) : cj2.Im = 0
                                Case 13 : cj2 = ComplexOld.op_Exponent(cj1, 0.5)
                                Case 14 : cj2 = ComplexOld.opSinH(cj1) / ComplexOld.opCosH(cj1)
                                Case 15 : cj2 = ComplexOld.opSin(cj1) / ComplexOld.opCos(cj1)
                                Case 16 : cj2 = ComplexOld.opSin(cj1)

                                Case 17 : cj2 = ComplexOld.opCos(cj1)
                                Case 18 : cj2 = ComplexOld.opExp(cj1)
                                Case 19 : cj2 = (New ComplexOld(1, 0) / (ComplexOld.opCos(cj1)))
                                Case 20 : cj2.Re = Math.Floor(cj1.Re)
                                Case 21 : cj2.Re = Math.Round(cj1.Re)

                                Case 22 : cj2 = ComplexOld.op_Exponent(cj1, 0.5)
                                Case 23 : cj2 = ComplexOld.opLn(cj1)
                                Case 24 : cj2 = ComplexOld.opCos(cj1) / ComplexOld.opSin(cj1)
                                Case 25 : cj2 = 1.0# / (ComplexOld.opSin(cj1))
                                Case 26 : cj2.Re = Math.Atan2(cj1.Im, cj1.Re)

                                Case 28  'modulo
                                    If dbMod = 0.0# Then

                                        dbMod = cj1.Re : cj2.Re = dbMod
                                    Else
                                        dbMod = 0
                                        psFirst = New PolyOld(psArg1)
                                        fGotcontinue = True

                                    End If
                            End Select
                            If fGotcontinue = False Then psFirst = New PolyOld(cj2)
                        End If
                        ' The result replaces the value in the slot named by the stack top, so
                        ' later operators find it there.
                        vectempPolyOld(vStack(isp - 1)) = psFirst

                    ElseIf iout = outType.constant Then ''Pi,...
                        Select Case iStack
                            Case 0
                                vectempPolyOld(i) = New PolyOld(Math.E, 0)
                            Case 1
                                vectempPolyOld(i) = New PolyOld(Math.PI, 0)
                        End Select
                        vStack(isp) = i : isp += 1
                    ElseIf iout = outType.var Then

                        ' A bound value from setVariable is used when present; otherwise
                        ' PolyOld.GetPolyomial supplies the polynomial for that variable index.
                        iStack -= clasifStep * 4
                        If iStack < vVarsMtx.Length AndAlso vVarsMtx(iStack) Is Nothing = False Then vectempPolyOld(i) = New PolyOld(vVarsMtx(iStack).vVect(0).vPoly(0)) _
                          Else vectempPolyOld(i) = PolyOld.GetPolyomial(iStack)
                        psFirst = vectempPolyOld(i)

                        vStack(isp) = i : isp += 1
                    ElseIf iout = outType.num Then
                        iStack -= clasifStep * 2

                        ' The payload of a number code is its own output position, where the
                        ' literal was seeded.
                        iVar = iStack
                        psFirst = vectempPolyOld(iVar)
                        vStack(isp) = iVar : isp += 1
                    ElseIf iout = outType.img Then
                        vectempPolyOld(i) = New PolyOld(0, 1)
                        vStack(isp) = i : isp += 1
                    End If
                Next

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try

            Return psFirst
        End Function


        ''' <summary>
        ''' Evaluates vOutput into a matrix. retMtx is the matrix being built, and iRow and iCol
        ''' give the current cell. Operand codes with layout flags move that cell, and operands
        ''' without flags are pushed as output positions on vStack. Operators either work on the
        ''' current cell or replace retMtx entirely. The final retMtx is returned and kept for
        ''' ToString.
        ''' </summary>
        Function evalMatrixOld() As MatrixOld

            Try
                retMtx = New MatrixOld(0.0#)
                Dim i As Int32
                Dim vStack(vOutput.Length - 1) As Int32
                Dim isp As Int32
                Dim chgsgn As Boolean
                Dim dbMod As Double = 0
                Dim iRow, iCol As Int32
                iRow = 0 : iCol = 0
                Dim VectempMatrix(vMtx.Length - 1) As MatrixOld
                ' Working values start as the literals parse stored, one per output position.
                Array.Copy(Me.vMtx, VectempMatrix, vMtx.Length)
                Dim flNewOp As Boolean = False

                For i = 0 To vOutput.Length - 1

                    Dim iStack As Int32 = vOutput(i)
                    Dim iout As outType = CInt(clasifStep * Math.Floor(vOutput(i) / clasifStep))
                    ' A remainder of 2500 or more above the category base means the code carries a
                    ' layout flag.
                    flNewOp = CBool(IIf(iStack - iout >= clasifStep \ 4, True, False))
                    ' Only operands move the cell, since the operator category is 0. A new matrix
                    ' resets to (0,0), a new row appends a row and returns to column 0, and a new
                    ' column appends a cell to the current row. "1,2|3,4" builds [[1,2],[3,4]]
                    ' this way.
                    If flNewOp AndAlso iout Then
                        If iStack - iout >= clasifStep * 3 \ 4 Then
                            iRow = 0 : iCol = 0
                            retMtx = New MatrixOld(0)
                        ElseIf iStack - iout >= clasifStep \ 2 Then
                            iRow += 1 : iCol = 0
                            ReDim Preserve retMtx.vVect(iRow)
                            retMtx.vVect(iRow) = New VectorOld(0)
                        Else
                            iCol += 1
                            ReDim Preserve retMtx.vVect(iRow).vPoly(iCol)
                            retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(0)

                        End If

                    End If


                    If iout = 0 OrElse iout = outType.fn Then 'cjo,fn unitary operator
                        Dim iop As Int32 = vOutput(i)
                        Dim iargs As Int32 = 1
                        If iout = outType.operator Then
                            ' Mod 2500 strips the flag so the code indexes the operator tables.
                            iop = iop Mod 2500
                            iargs = op_arg_count(iop)
                        ElseIf iout = outType.fn Then   'function (log ,.., sin , cos , etc)
                            If iop >= clasifStep Then iop -= clasifStep
                        End If
                        Dim psArg1 As New MatrixOld, psArg2 As New MatrixOld
                        ' Needs as many stack entries as the operator takes operands; otherwise
                        ' the evaluation stops with a missing-operand error.
                        If iargs <= isp Then
                            If iargs = 2 Then
                                psArg1 = VectempMatrix(vStack(isp - 2))
                                psArg2 = VectempMatrix(vStack(isp - 1))
                                isp -= 1

                            ElseIf iargs = 1 Then
                                psArg1 = (VectempMatrix(vStack(isp - 1)))

                            End If
                            psArg1.dbModuloInOperations = dbMod
                        Else
                            Throw New Exception("Error: missing an operand (or argument).")

                        End If



                        If iout = outType.operator Then
                            Dim psRes As MatrixOld = Nothing
                            ' An operator flagged with nothing or a new column (code up to 5000)
                            ' works on the current cell of its first argument; row- or
                            ' matrix-flagged operators use the whole matrices.
                            If iStack <= clasifStep \ 2 Then psArg1 = New MatrixOld(psArg1.vVect(iRow).vPoly(iCol))


                            Select Case iop
                                Case 1
                                    psRes = -psArg1

                                Case 2 'resta
                                    psRes = psArg1 - psArg2
                                Case 3   'suma
                                    psRes = psArg1 + psArg2

                                Case 4 'producto
                                    psRes = psArg1 * psArg2

                                Case 5 'division
                                    psRes = psArg1 / psArg2

                                Case 6 'exponenciacion
                                    psRes = MatrixOld.op_Exponent(psArg1, psArg2)

                                Case 8 'factorial
                                    psRes = New MatrixOld(1)
                                    Dim dbInter As Double = psArg1.vVect(0).vPoly(0).cf(0).Re
                                    ' Multiplies the running product by the real part while it is
                                    ' above 1: 4 gives 24, and 3.5 gives 3.5·2.5·1.5 = 13.125.
                                    Do While dbInter > 1
                                        psRes.vVect(0).vPoly(0).cf(0) *= dbInter
                                        dbInter -= 1
                                    Loop

                            End Select
                            ' A cell result is written into the current cell of retMtx; a
                            ' whole-matrix result replaces retMtx.
                            If iStack <= clasifStep \ 2 Then
                                retMtx.vVect(iRow).vPoly(iCol) = psRes.vVect(0).vPoly(0)
                            Else
                                retMtx = psRes
                            End If

                        ElseIf iout = outType.fn Then
                            Dim ifn As Int32 = iop Mod 2500
                            ' Functions act on the first coefficient of the first element of their
                            ' argument.
                            Dim cj1 As ComplexOld = psArg1.vVect(0).vPoly(0).cf(0)
                            Dim cj2 As New ComplexOld(0)
                            Dim fGotContinue As Boolean = False
                            ' Case numbers are vFn positions: 0 abs, 1 log2, 2 atan, 3 cosh, 4
                            ' acos, 5 log10, 6 log, 7 re, 8 im, 9 norm, 10 conj, 11 sinh, 12 asin,
                            ' 13 sqrt, 14 tanh, 15 tan, 16 sin, 17 cos, 18 exp, 19 sec, 20 floor,
                            ' 21 round, 22 sqr, 23 ln, 24 cot, 25 csc, 26 arg, 27 roots, 28 mod,
                            ' 29 sign. abs, atan, acos, asin, floor, round and sign use only the
                            ' real part.
                            Select Case ifn
                                Case 0 : cj2.Re = Math.Abs(cj1.Re)
                                Case 1 : cj2 = ComplexOld.opLn(cj1) / Math.Log(2) 'LOG2
                                Case 2 : cj2.Re = Math.Atan(cj1.Re)
                                Case 3 : cj2 = ComplexOld.opCosH(cj1) ' cosh
                                Case 4 : cj2.Re = Math.Acos(cj1.Re) 'acos
                                Case 5 : cj2 = ComplexOld.opLn(cj1) / Math.Log(10) 'log10,
                                Case 6 : cj2 = ComplexOld.opLn(cj1)  'ln,
                                Case 7 : cj2.Re = cj1.Re 'RE
                                Case 8 : cj2.Im = cj1.Im 'Im,
                                Case 9 : cj2.Re = cj1.opNorm
                                Case 10 : cj2 = ComplexOld.opConj(cj1)
                                Case 11 : cj2 = ComplexOld.opSinH(cj1)
                                Case 12 : cj2.Re = Math.Asin(cj1.Re)
                                Case 13 : cj2 = ComplexOld.op_Exponent(cj1, 0.5)
                                Case 14 : cj2 = ComplexOld.opSinH(cj1) / ComplexOld.opCosH(cj1)
                                Case 15 : cj2 = ComplexOld.opSin(cj1) / ComplexOld.opCos(cj1)
                                Case 16 : cj2 = ComplexOld.opSin(cj1)
                                Case 17 : cj2 = ComplexOld.opCos(cj1)
                                Case 18 : cj2 = ComplexOld.opExp(cj1)
                                Case 19 : cj2 = 1.0# / ComplexOld.opCos(cj1)

                                Case 20 : cj2.Re = Math.Floor(cj1.Re)
                                Case 21 : cj2.Re = Math.Round(cj1.Re)
                                Case 22 : cj2 = ComplexOld.op_Exponent(cj1, 0.5)

                                Case 23 : cj2 = ComplexOld.opLn(cj1)
                                Case 24 : cj2 = ComplexOld.opCos(cj1) / ComplexOld.opSin(cj1)
                                Case 25 : cj2 = 1.0# / ComplexOld.opSin(cj1)
                                Case 26 : cj2.Re = Math.Atan2(cj1.Im, cj1.Re)

                                Case 27 'ROOTS
                                    ' roots hands the first row of its argument to FunctionsOld,
                                    ' and the matrix it returns becomes the result.
                                    retMtx = FunctionsOld.opRoots_DurandKernelOld(psArg1.vVect(0))
                                    fGotContinue = True

                                Case 28  'modulo
                                    ' For "7 mod 3" the program is 3, mod, 7, mod. The first mod
                                    ' stores 3 as the modulus, 7 is then tagged with it through
                                    ' dbModuloInOperations, and the second mod clears the modulus
                                    ' and passes the row of 7 on.
                                    If dbMod = 0 Then
                                        dbMod = cj1.Re
                                        cj2.Re = dbMod
                                    Else
                                        dbMod = 0
                                        retMtx.vVect(0) = psArg1.vVect(0)
                                        fGotContinue = True
                                    End If
                                Case 29
                                    ' Math.Sign of the real part, giving -1, 0 or 1.
                                    cj2 = New ComplexOld(Math.Sign(cj1.Re))

                            End Select
                            If fGotContinue = False Then
                                retMtx = New MatrixOld(cj2)
                            End If
                        End If
                        ' The result overwrites the slot named by the stack top, so a following
                        ' operator reads it from there.
                        VectempMatrix(vStack(isp - 1)) = retMtx

                    ElseIf iout = outType.constant Then ''Pi,...

                        Select Case iStack Mod 2500
                            Case 0
                                If flNewOp Then
                                    VectempMatrix(i).setRowAndCol(iRow, iCol)
                                    VectempMatrix(i).vVect(iRow).vPoly(iCol) = (New MatrixOld(Math.E, 0)).vVect(0).vPoly(0)
                                    vStack(isp) = i : isp += 1
                                Else
                                    VectempMatrix(i) = New MatrixOld(Math.E, 0)
                                End If
                                vStack(isp) = i : isp += 1
                            Case 1
                                If flNewOp Then
                                    VectempMatrix(i).setRowAndCol(iRow, iCol)
                                    VectempMatrix(i).vVect(iRow).vPoly(iCol) = (New MatrixOld(Math.PI, 0)).vVect(0).vPoly(0)
                                    vStack(isp) = i : isp += 1
                                Else
                                    VectempMatrix(i) = New MatrixOld(Math.PI, 0)
                                End If
                                vStack(isp) = i : isp += 1

                        End Select

                    Else
                        ' Variables use the bound value from vVarsMtx when one exists, or the
                        ' polynomial from PolyOld.GetPolyomial otherwise. A flagged variable is
                        ' written into the current cell, and an unflagged one becomes a matrix of
                        ' its own.
                        If iout = outType.var Then
                            iStack -= clasifStep * 4

                            Dim iVarIndex As Int32 = iStack Mod 2500
                            If iVarIndex < vVarsMtx.Length = False OrElse vVarsMtx(iVarIndex) Is Nothing Then
                                If flNewOp Then
                                    VectempMatrix(i) = retMtx : retMtx.setRowAndCol(iRow, iCol)
                                    retMtx.vVect(iRow).vPoly(iCol) = PolyOld.GetPolyomial(iVarIndex)
                                Else


                                    VectempMatrix(i) = New MatrixOld(PolyOld.GetPolyomial(iVarIndex))

                                End If

                            Else


                                ' A bound variable is placed into the cell only when flagged as a
                                ' new column (remainder below 5000); otherwise its whole matrix is
                                ' used.
                                If flNewOp AndAlso iStack < clasifStep \ 2 Then
                                    VectempMatrix(i) = retMtx : retMtx.setRowAndCol(iRow, iCol)
                                    retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(vVarsMtx(iVarIndex).vVect(0).vPoly(0))
                                Else
                                    VectempMatrix(i) = New MatrixOld(vVarsMtx(iVarIndex))
                                End If

                            End If

                            ' The slot and retMtx now refer to the same object, so later in-place
                            ' cell writes to retMtx also show through this slot.
                            retMtx = VectempMatrix(i)
                        ElseIf iout = outType.num Then
                            iStack -= clasifStep * 2
                            ' A flagged number fills the current cell of retMtx; an unflagged one
                            ' starts retMtx afresh from its literal.
                            If flNewOp Then
                                VectempMatrix(i).setRowAndCol(iRow, iCol)
                                retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(VectempMatrix(i).vVect(0).vPoly(0))
                            Else
                                retMtx = New MatrixOld(VectempMatrix(i))

                            End If

                        ElseIf iout = outType.img Then
                            iStack -= clasifStep * 3

                            ' The unit is handled like a number with value 0 + 1i.
                            If flNewOp Then
                                VectempMatrix(i).setRowAndCol(iRow, iCol)
                                retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(0.0#, 1.0#)
                            Else
                                retMtx = New MatrixOld(0.0#, 1.0#)
                            End If

                        End If

                        vStack(isp) = i
                        ' Operands without a flag, or that start a new matrix, are pushed; those
                        ' opening a column or row are only written into retMtx, and their stack
                        ' entry is overwritten by the next push (20003 is pushed, 22503 is not).
                        If iStack >= clasifStep * 3 \ 4 OrElse iStack <= clasifStep \ 4 Then isp += 1
                        VectempMatrix(i) = retMtx
                    End If
                Next

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return retMtx
        End Function

        ''' <summary>
        ''' Same evaluation scheme as evalMatrixOld, with changes for systems of equations and
        ''' augmented layouts. For a system every operand counts as flagged, and a new-matrix flag
        ''' does not reset retMtx. flAugment records that the layout has moved, and after that each
        ''' cell-level operator drops one more stack entry.
        ''' </summary>
        Function evalbad() As MatrixOld

            Try
                retMtx = New MatrixOld(0.0#)
                Dim i As Int32
                Dim vStack(vOutput.Length - 1) As Int32
                Dim isp As Int32
                Dim chgsgn As Boolean
                Dim dbMod As Double = 0
                Dim iRow, iCol As Int32
                iRow = 0 : iCol = 0
                Dim VectempMatrix(vMtx.Length - 1) As MatrixOld
                Array.Copy(Me.vMtx, VectempMatrix, vMtx.Length)
                Dim flNewOp As Boolean = False
                Dim flAugment As Boolean = False

                For i = 0 To vOutput.Length - 1

                    Dim iStack As Int32 = vOutput(i)
                    Dim iout As outType = CInt(clasifStep * Math.Floor(vOutput(i) / clasifStep))
                    flNewOp = CBool(IIf(iStack - iout >= clasifStep \ 4, True, False))
                    ' Systems of equations treat every code as flagged, so each operand goes into
                    ' the current cell of the rows built from "|".
                    If bIsSysOfEqs Then flNewOp = True


                    If flNewOp AndAlso iout Then
                        If iStack - iout >= clasifStep * 3 \ 4 AndAlso bIsSysOfEqs = False Then
                            iRow = 0 : iCol = 0
                            retMtx = New MatrixOld(0)
                            flAugment = True


                        ElseIf iStack - iout >= clasifStep \ 2 Then
                            iRow += 1 : iCol = 0
                            ReDim Preserve retMtx.vVect(iRow)
                            retMtx.vVect(iRow) = New VectorOld(0)
                            flAugment = True
                        ElseIf iStack - iout >= clasifStep \ 4 Then
                            iCol += 1
                            ReDim Preserve retMtx.vVect(iRow).vPoly(iCol)
                            retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(0)
                            flAugment = True

                        End If

                    End If


                    If iout = 0 OrElse iout = outType.fn Then 'cjo,fn unitary operator
                        Dim iop As Int32 = vOutput(i)
                        Dim iargs As Int32 = 1
                        If iout = outType.operator Then
                            iop = iop Mod 2500
                            iargs = op_arg_count(iop)
                        ElseIf iout = outType.fn Then   'function (log ,.., sin , cos , etc)
                            If iop >= clasifStep Then iop -= clasifStep
                        End If
                        Dim psArg1 As New MatrixOld, psArg2 As New MatrixOld
                        If iargs <= isp Then
                            If iargs = 2 Then
                                psArg1 = VectempMatrix(vStack(isp - 2))
                                psArg2 = VectempMatrix(vStack(isp - 1))
                                isp -= 1

                            ElseIf iargs = 1 Then
                                psArg1 = (VectempMatrix(vStack(isp - 1)))

                            End If
                            psArg1.dbModuloInOperations = dbMod
                        Else
                            Throw New Exception("Error: missing an operand (or argument).")

                        End If



                        If iout = outType.operator Then
                            Dim psRes As MatrixOld = Nothing
                            If iStack <= clasifStep \ 2 Then psArg1 = New MatrixOld(psArg1.vVect(iRow).vPoly(iCol))


                            Select Case iop
                                Case 1
                                    psRes = -psArg1

                                Case 2 'resta
                                    psRes = psArg1 - psArg2
                                Case 3   'suma
                                    psRes = psArg1 + psArg2
                                Case 4 'producto
                                    psRes = psArg1 * psArg2

                                Case 5 'division
                                    psRes = psArg1 / psArg2

                                Case 6 'exponenciacion
                                    psRes = MatrixOld.op_Exponent(psArg1, psArg2)

                                Case 8 'factorial
                                    psRes = New MatrixOld(1)
                                    Dim dbInter As Double = psArg1.vVect(0).vPoly(0).cf(0).Re
                                    Do While dbInter > 1
                                        psRes.vVect(0).vPoly(0).cf(0) *= dbInter
                                        dbInter -= 1
                                    Loop

                            End Select
                            ' Here only codes below 5000 work cell-wise, and the cell is sized
                            ' with setRowAndCol before it is written.
                            If iStack < clasifStep \ 2 Then
                                retMtx.setRowAndCol(CInt(iRow), CInt(iCol))
                                retMtx.vVect(iRow).vPoly(iCol) = psRes.vVect(0).vPoly(0)
                                ' Once the layout has moved, the operand entry left by the cell
                                ' write is dropped as well.
                                If flAugment Then isp -= 1
                            Else
                                retMtx = psRes
                            End If

                        ElseIf iout = outType.fn Then
                            Dim ifn As Int32 = iop Mod 2500
                            Dim cj1 As ComplexOld = psArg1.vVect(0).vPoly(0).cf(0)
                            Dim cj2 As New ComplexOld(0)
                            Dim fGotContinue As Boolean = False
                            Select Case ifn
                                Case 0 : cj2.Re = Math.Abs(cj1.Re)
                                Case 1 : cj2 = ComplexOld.opLn(cj1) / Math.Log(2) 'LOG2
                                Case 2 : cj2.Re = Math.Atan(cj1.Re)
                                Case 3 : cj2 = ComplexOld.opCosH(cj1) ' cosh
                                Case 4 : cj2.Re = Math.Acos(cj1.Re) 'acos
                                Case 5 : cj2 = ComplexOld.opLn(cj1) / Math.Log(10) 'log10,
                                Case 6 : cj2 = ComplexOld.opLn(cj1)  'ln,
                                Case 7 : cj2.Re = cj1.Re 'RE
                                Case 8 : cj2.Im = cj1.Im 'Im,
                                Case 9 : cj2.Re = cj1.opNorm
                                Case 10 : cj2 = ComplexOld.opConj(cj1)
                                Case 11 : cj2 = ComplexOld.opSinH(cj1)
                                Case 12 : cj2.Re = Math.Asin(cj1.Re)
                                Case 13 : cj2 = ComplexOld.op_Exponent(cj1, 0.5)
                                Case 14 : cj2 = ComplexOld.opSinH(cj1) / ComplexOld.opCosH(cj1)
                                Case 15 : cj2 = ComplexOld.opSin(cj1) / ComplexOld.opCos(cj1)
                                Case 16 : cj2 = ComplexOld.opSin(cj1)
                                Case 17 : cj2 = ComplexOld.opCos(cj1)
                                Case 18 : cj2 = ComplexOld.opExp(cj1)
                                Case 19 : cj2 = 1.0# / ComplexOld.opCos(cj1)

                                Case 20 : cj2.Re = Math.Floor(cj1.Re)
                                Case 21 : cj2.Re = Math.Round(cj1.Re)
                                Case 22 : cj2 = ComplexOld.op_Exponent(cj1, 0.5)

                                Case 23 : cj2 = ComplexOld.opLn(cj1)
                                Case 24 : cj2 = ComplexOld.opCos(cj1) / ComplexOld.opSin(cj1)
                                Case 25 : cj2 = 1.0# / ComplexOld.opSin(cj1)
                                Case 26 : cj2.Re = Math.Atan2(cj1.Im, cj1.Re)

                                Case 27 'ROOTS
                                    retMtx = FunctionsOld.opRoots_DurandKernelOld(psArg1.vVect(0))
                                    fGotContinue = True

                                Case 28  'modulo
                                    If dbMod = 0 Then
                                        dbMod = cj1.Re
                                        cj2.Re = dbMod
                                    Else
                                        dbMod = 0
                                        retMtx.vVect(0) = psArg1.vVect(0)
                                        fGotContinue = True
                                    End If
                                Case 29
                                    cj2 = New ComplexOld(Math.Sign(cj1.Re))

                            End Select
                            If fGotContinue = False Then
                                retMtx = New MatrixOld(cj2)
                            End If
                        End If
                        VectempMatrix(vStack(isp - 1)) = New MatrixOld(retMtx)

                    ElseIf iout = outType.constant Then ''Pi,...

                        Select Case iStack Mod 2500
                            Case 0
                                If flNewOp Then
                                    VectempMatrix(i).setRowAndCol(iRow, iCol)
                                    VectempMatrix(i).vVect(iRow).vPoly(iCol) = (New MatrixOld(Math.E, 0)).vVect(0).vPoly(0)
                                    vStack(isp) = i : isp += 1
                                Else
                                    VectempMatrix(i) = New MatrixOld(Math.E, 0)
                                End If

                                vStack(isp) = i : isp += 1
                            Case 1
                                If flNewOp Then

                                    VectempMatrix(i).setRowAndCol(iRow, iCol)
                                    VectempMatrix(i).vVect(iRow).vPoly(iCol) = (New MatrixOld(Math.PI, 0)).vVect(0).vPoly(0)
                                    vStack(isp) = i : isp += 1
                                Else
                                    VectempMatrix(i) = New MatrixOld(Math.PI, 0)
                                End If

                                vStack(isp) = i : isp += 1

                        End Select

                        ' The constant's slot becomes the current result.
                        retMtx = VectempMatrix(i)
                    Else
                        If iout = outType.var Then
                            iStack -= clasifStep * 4

                            Dim iVarIndex As Int32 = iStack Mod 2500
                            ' Unbound variables become their GetPolyomial polynomial, either in
                            ' the current cell or as a new matrix that also becomes retMtx.
                            If iVarIndex < vVarsMtx.Length = False OrElse vVarsMtx(iVarIndex) Is Nothing Then
                                If flNewOp Then
                                    VectempMatrix(i) = retMtx : retMtx.setRowAndCol(iRow, iCol)
                                    VectempMatrix(i).vVect(iRow).vPoly(iCol) = (PolyOld.GetPolyomial(iVarIndex))
                                    retMtx = VectempMatrix(i)
                                Else


                                    VectempMatrix(i) = New MatrixOld(PolyOld.GetPolyomial(iVarIndex))
                                    retMtx = New MatrixOld(VectempMatrix(i))
                                End If

                            Else


                                ' A bound variable flagged as a new column fills the current cell;
                                ' otherwise its whole matrix becomes the slot and the result.
                                If flNewOp AndAlso iStack < clasifStep \ 2 Then
                                    retMtx.setRowAndCol(iRow, iCol)
                                    retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(vVarsMtx(iVarIndex).vVect(0).vPoly(0))
                                    VectempMatrix(i) = retMtx
                                Else
                                    VectempMatrix(i) = New MatrixOld(vVarsMtx(iVarIndex))
                                    retMtx = New MatrixOld(VectempMatrix(i))

                                End If

                            End If

                        ElseIf iout = outType.num Then
                            iStack -= clasifStep * 2
                            ' The number's cell or matrix is stored back into its slot so
                            ' operators find it there.
                            If flNewOp Then
                                retMtx.setRowAndCol(CInt(iRow), CInt(iCol))
                                retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(VectempMatrix(i).vVect(0).vPoly(0))
                            Else
                                retMtx = New MatrixOld(VectempMatrix(i))

                            End If
                            VectempMatrix(i) = retMtx

                        ElseIf iout = outType.img Then
                            iStack -= clasifStep * 3

                            If flNewOp Then
                                retMtx.vVect(iRow).vPoly(iCol) = New PolyOld(0.0#, 1.0#)
                            Else
                                retMtx = New MatrixOld(0.0#, 1.0#)
                            End If
                            VectempMatrix(i) = retMtx

                        End If

                        vStack(isp) = i
                        ' Same push rule as evalMatrixOld: unflagged or new-matrix operands are
                        ' pushed, and column and row operands are not.
                        If iStack >= clasifStep * 3 \ 4 OrElse iStack <= clasifStep \ 4 Then isp += 1
                    End If
                Next

            Catch ex As Exception
                Throw New Exception(ex.Message)
            End Try
            Return retMtx
        End Function

        ''' <summary>
        ''' Evaluates the matrix, applies opReduceComonExponents to its first polynomial, prints
        ''' that polynomial with the current variable names and parses the text again. vOutput and
        ''' vMtx are replaced by the new parse, and the evaluated matrix is returned.
        ''' </summary>
        Function opReduce() As MatrixOld

            Dim msol As MatrixOld = evalMatrixOld()
            msol.vVect(0).vPoly(0).opReduceComonExponents()
            Dim mysy As SY = parse(msol.vVect(0).vPoly(0).toStrPoly(vars), Me.bIgnoreWhiteSpace, False)
            Me.vOutput = mysy.vOutput
            Me.vMtx = mysy.vMtx
            Return msol

        End Function


        ''' <summary>
        ''' Prints the last result of evalMatrixOld or evalbad; retMtx stays Nothing until one of
        ''' them has run.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return retMtx.toStringMtx(vars)
        End Function

        ''' <summary>
        ''' Parses the token at buffer index i with the en-US culture, so "1,234" gives 1234 and
        ''' "2.5e3" gives 2500; a token it cannot read raises "Can't parse" followed by the text.
        ''' </summary>
        Private Function parseDbl(ByVal i As Int32) As Double
            Dim d As Double
            Dim ok As Boolean = Double.TryParse(mc(i).Value,
                    NumberStyles.AllowLeadingWhite Or NumberStyles.AllowTrailingWhite Or NumberStyles.AllowLeadingSign Or NumberStyles.AllowTrailingSign _
                                            Or NumberStyles.AllowDecimalPoint Or NumberStyles.AllowThousands Or NumberStyles.AllowExponent, us, d)
            If ok = True Then Return d
            Dim excepc As Boolean = True
            Throw New Exception("Can't parse " & mc(i).Value)
        End Function

        ''' <summary>
        ''' Bound values by variable index, parallel to vars; it grows only as far as the highest
        ''' index set.
        ''' </summary>
        Public vVarsMtx() As MatrixOld = {}
        ''' <summary>
        ''' Result of the last matrix evaluation, also the matrix that cell-level layout writes into
        ''' during evaluation.
        ''' </summary>
        Private retMtx As MatrixOld
        ''' <summary>
        ''' Saved from parse so opReduce can re-parse with the same whitespace rule.
        ''' </summary>
        Dim bIgnoreWhiteSpace As Boolean

        ''' <summary>
        ''' Binds a matrix to a variable already found by parse; the array grows to reach the name's
        ''' index. Returns False when the name is not in vars (the comparison is case-sensitive).
        ''' </summary>
        Public Function setVariable(ByVal sVar As String, ByVal valMtx As MatrixOld) As Boolean
            Dim i As Integer = Array.IndexOf(vars, sVar)
            If i > -1 Then
                If vVarsMtx.Length <= i Then
                    ReDim Preserve vVarsMtx(i)
                End If
                vVarsMtx(i) = New MatrixOld(valMtx)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Same as the matrix overload, wrapping the complex value in a MatrixOld.
        ''' </summary>
        Public Function setVariable(ByVal sVar As String, ByVal valCjo As ComplexOld) As Boolean
            Dim i As Integer = Array.IndexOf(vars, sVar)
            If i > -1 Then
                If vVarsMtx.Length <= i Then
                    ReDim Preserve vVarsMtx(i)
                End If
                vVarsMtx(i) = New MatrixOld(valCjo)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Parses the text with MatrixOld.parse and binds the result; any exception, including a
        ''' parse failure, yields False.
        ''' </summary>
        Public Function setVariable(ByVal sVar As String, ByVal strValue As String) As Boolean
            Try
                Dim coincide As Boolean = True
                Dim retOrd As MatrixOld = MatrixOld.parse(strValue, Nothing, Nothing)
                Return setVariable(sVar, retOrd)

            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Set by parse when "=" text held more than one line; evalbad and the ")" handling read
        ''' it.
        ''' </summary>
        Dim bIsSysOfEqs As Boolean
    End Class
End Namespace
