' Holds the shared tokenizer and code tables that parse, eval and opReduce rely on. The shared
' constructor calls setParams, which joins one named group per token kind into a single regex and
' records iIni, the group number of the first named group. parse uses iIni to turn a match's first
' non-empty named group into a vTipo value. Operator codes are positions in sOptors, and
' op_preced, op_arg_count and op_left_assoc are indexed by those codes.
Namespace WinDipoles
Partial Public Class RPN

    ''' <summary>
    ''' Width of one code category: code / 10000, rounded down, gives the category.
    ''' </summary>
    Public Const clasifStep = 10000
    ''' <summary>
    ''' The 1-based position of a character is its operator code. Position 1 is a space, and parse
    ''' reuses that code for negation.
    ''' </summary>
    Public Const sOptors = " -+*/^%!()"
    ''' <summary>
    ''' Categories are multiples of 10000. The values 2500, 5000 and 7500 are layout flags added to
    ''' an item's code, and the part below 2500 is an index.
    ''' </summary>
    Public Enum outType
        [operator] = 0
        newColumn = 2500
        newRow = 5000
        newMatrixOld = 7500
        fn = 10000
        num = 20000
        img = 30000
        var = 40000
        char2subst = 50000
        leftParenth = 90000
        rightParenth = 100000
        constant = 110000
    End Enum
    ''' <summary>
    ''' The order must match the order of named groups in the joined pattern, since parse takes the
    ''' group offset from iIni as this value.
    ''' </summary>
    Public Enum vTipo
        [Operator]
        space
        Cr
        img
        Char2Subst
        fn
        cte
        var
        num
    End Enum


    'determinar error por coma decimal, con dataset en text y error al cargar.
    Public Shared us As New Globalization.CultureInfo("en-US", False)


    Private Shared sI As String = "i"
    ''' <summary>
    ''' Parallel to vSubstituteBy: the character at an index here is replaced by the text at the
    ''' same index there.
    ''' </summary>
    Private Shared v2Substitute() As String = {"÷", "–", "〖", "〗", "[", "]", ChrW(6), "П", ":", "⅞", "{", "}"}
    Private Shared vSubstituteBy() As String = {"/", "-", "(", ")", "(", ")", "-", "PI", "/", "(3/4)", "(", ")"}
    Private Shared sPatternChars2Substitute As String

    Private Shared userFn() As String = Nothing
    Private Shared sSpace As String = "\u0020\t\v\f"
    Private Shared sPatternSpace As String
    Private Shared sPatternRet As String

    ''' <summary>
    ''' A function's code is its index here, and the Select cases in eval and opReduce follow this
    ''' order.
    ''' </summary>
    Private Shared vFn() As String = {"abs", "log2", "atan", "cosh", "acos", "log10",
            "log", "re", "im", "norm", "conj", "sinh", "asin",
            "sqrt", "tanh", "tan", "sin", "cos", "exp", "sec", "floor", "round",
            "sqr", "ln", "cot", "csc"}
    'cot(x) <- cos/sin   csc(x) <- 1/sin(x)
    Private Shared vConst() As String = {"pi"}
    Private Shared vConst2() As String = {"e", "pi"}
    ''' <summary>
    ''' Only "pi" is matched by the cte group; "e" is read as a variable and redirected to a
    ''' constant by parse.
    ''' </summary>
    Private Shared sConst As String = Join(vConst, "|")
    Private Shared sPaternImg As String
    Private Shared sPatternVar As String
    Private Shared sPatternOperator As String
    Private Shared sPatternNumber As String
    Private Shared sPatternConst As String

    Private Shared sPatternFn As String
    Private Shared pattern As String
    Private Shared re As System.Text.RegularExpressions.Regex
    Private Shared iIni As Integer
    Private Shared grupos() As String

    Public Sub New()
    End Sub
    Shared Sub New()
        setParams()
    End Sub
    ''' <summary>
    ''' Rebuilds the shared regex and affects every instance. It can add extra function names and
    ''' change the text used for the imaginary unit.
    ''' </summary>
    Public Shared Sub setParams(Optional ByVal userFn() As String = Nothing, Optional ByVal sImag1 As String = "i")
        Dim sPatternUserFn As String = Join(vFn, "|")
        If Not userFn Is Nothing Then
            sPatternUserFn = sPatternUserFn & "|" & Join(userFn, "|")
        End If
        sPatternOperator = "(?<op>[-+*/\^\!\%\(\)])"
        sPatternSpace = "(?<space>[" & sSpace & "]+)"
        sPatternRet = "(?<CR>(\r?\n)+)"
        sPatternChars2Substitute = "(?<chars2Subst>" & Join(Array.ConvertAll(Of String, String)(v2Substitute, Function(s As String) System.Text.RegularExpressions.Regex.Escape(s)), "|") & ")"

        sPatternFn = "((?i)(?<fn>" & sPatternUserFn & "))"
        sPatternConst = "((?i)(?<cte>" & RPN.sConst & "))"
        ' Every part is optional, so this group can match empty text, and parse treats an empty
        ' match as the end of input.
        sPatternNumber = "(?<num>(\d+)?([.]\d+)?([eE](\s+)?[-+]?\d+)?)"
        sPatternVar = "(?<var>[a-zA-Z_]+(\w+)?)" 'vars can be one char length.
        sI = sImag1
        ' The imaginary symbol matches only when it does not start a function name and is not
        ' followed by a letter or underscore.
        sPaternImg = "(?<img>(?!(?i:" & sPatternUserFn & "))" & sI & "(?![a-zA-Z_]))"
        'eliminando el espacio como break, esto obviaria espacios en cadenas.
        Dim vp = New String() {sPatternOperator, sPatternSpace, sPatternRet, sPaternImg, sPatternChars2Substitute, sPatternFn, sPatternConst, sPatternVar, sPatternNumber}
        pattern = "(" & Join(vp, "|") & ")"
        re = New System.Text.RegularExpressions.Regex(pattern, Text.RegularExpressions.RegexOptions.Multiline)

        grupos = re.GetGroupNames


        Dim i As Integer
        Dim tmpstr(-1) As String
        Dim glen As Integer = 0
        iIni = 0
        ' .NET numbers unnamed groups before named ones and GetGroupNames lists names in
        ' group-number order, so the first non-numeric name marks where the named groups start.
        For i = 0 To grupos.Length - 1
            If Not IsNumeric(grupos(i)) Then
                Exit For
            End If
        Next
        iIni = i
    End Sub

    ''' <summary>
    ''' A higher value binds tighter, and the index is the operator code. An unknown code raises
    ''' "Unknown operator.".
    ''' </summary>
    Public Shared Function op_preced(ByVal c As Integer) As Integer
        'https://en.wikipedia.org/wiki/Operators_in_C_and_C%2B%2B#Operator_precedence
        'valor mas alto, primera evaluacion.
        Dim OpPrecedence() As Integer = {-1, 4, 2, 2, 3, 3, 5, 0, 5}
        Try
            Return OpPrecedence(c)
        Catch ex As Exception
            Throw New Exception("Unknown operator.")
        End Try

    End Function


    Public Shared Function iOpToString(ByVal c As Integer) As Char
        ' Mod 2500 strips the column flag, so 2504 and 4 both give '*'.
        Return sOptors.Chars((c Mod 2500) - 1)
    End Function
    Public Shared Function op_left_assoc(ByVal c As Integer) As Boolean
        ' Negation (1), '^' (6), '%' (7) and '!' (8) are treated as right-associative.
        If c = 1 OrElse c >= 6 Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Negation, '%' and '!' take one operand; codes 2 to 6 take two.
    ''' </summary>
    Public Shared Function op_arg_count(ByVal op As Integer) As Integer
        'An array is assigned: a value of one monad type, 
        'two of a dyad, otherwise return Exception unknown operator.
        Dim opCount() As Integer = {-1, 1, 2, 2, 2, 2, 2, 1, 1}
        Try
            Return opCount(op)
        Catch ex As Exception
            Throw New Exception("Unknown operator. Can't obtain arguments count.")
        End Try

    End Function
    Public Shared Function isFunction(ByVal c As Integer) As Boolean
        Return Math.Floor(c / clasifStep) = outType.fn / clasifStep
    End Function

    ''' <summary>
    ''' The match is not anchored, so any text that contains a letter or underscore qualifies, for
    ''' example "2x".
    ''' </summary>
    Public Shared Function isVariable(ByVal c As String) As Boolean
        Return System.Text.RegularExpressions.Regex.Match(c, sPatternVar).Success
    End Function


    Public Shared Function isOperator(ByVal c As Integer) As Boolean
        ' Any code below 10000 counts, including those carrying a layout flag.
        Return c < clasifStep
    End Function

    Public Shared Function isCustomFunc(ByVal c As Integer) As Boolean
        ' Returns False for every code.
        Return False
    End Function

End Class
End Namespace
