Namespace WinDipoles
Public Class CFactor
    Public Shared us As New System.Globalization.CultureInfo("en-US", False)
    Public coef As complejos
    Public exp1(-1) As Object
    Public vars() As String
    Private lenvars As Integer
    Public nID As Integer 'indice del arreglo de variables fCtes
    ''' <summary>
    ''' Builds a factor with no coefficient yet and one exponent slot per variable name. A Nothing
    ''' name list becomes an empty list, so exp1 ends up as an empty array and never as Nothing.
    ''' </summary>
    Sub New(ByVal nId As Integer, ByVal vars() As String)
        Me.nId = nId
        If vars Is Nothing Then vars = New String() {}
        Me.vars = vars
        lenvars = vars.Length
        ReDim exp1(lenvars - 1)
    End Sub

    ''' <summary>
    ''' Copies another factor's exponents, sized to the length of the new name list. The coefficient
    ''' object is shared with the source rather than rebuilt, so an in-place change such as opChgSgn
    ''' on either factor shows in both. The source's own exponent array is also resized to that
    ''' length.
    ''' </summary>
    Sub New(ByVal nId As Integer, ByRef factor As CFactor, ByVal vars() As String)
        Me.nId = nId
        If vars Is Nothing Then vars = New String() {}
        coef = factor.coef
        Me.vars = vars
        lenvars = Math.Max(lenvars, vars.Length)
        bVerb = factor.bVerb
        sVerb = factor.sVerb
        If lenvars <> 0 Then
            ' This resizes the source factor's exponents as well, trimming or zero-padding them to
            ' the new length before they are copied.
            ReDim Preserve factor.exp1(lenvars - 1), Me.exp1(lenvars - 1)
            ReDim exp1(lenvars - 1)
            System.Array.Copy(factor.exp1, exp1, factor.exp1.Length)
        End If
    End Sub

    Sub New(ByVal fact As CFactor)
        copyFrom(fact)
    End Sub

    ''' <summary>
    ''' Unlike the second constructor, this builds a new coefficient from the source and copies the
    ''' exponent array, but it still shares the vars array with the source.
    ''' </summary>
    Private Sub copyFrom(ByVal fact As CFactor)
        Me.nId = fact.nId
        Me.isSort = fact.isSort
        Me.vars = fact.vars
        Me.lenvars = fact.lenvars
        Me.coef = New complejos(fact.coef)
        Me.bVerb = fact.bVerb
        Me.sVerb = fact.sVerb
        If fact.exp1.Length = 0 Then
        Else
            ReDim exp1(fact.exp1.Length - 1)
            System.Array.Copy(fact.exp1, exp1, exp1.Length)
        End If
    End Sub

    Public isSort As Boolean = False
    Public bVerb As Boolean = False
    Public sVerb As String = ""

    ''' <summary>
    ''' Multiplies this factor by B in place: coefficients are multiplied and exponents are added
    ''' position by position, so x^2 times x^3 gives x^5. B can be changed too: a Nothing
    ''' coefficient becomes zero, and a Nothing exponent array becomes a one-slot array.
    ''' </summary>
    Public Sub opMult(ByVal B As CFactor)

        If B.coef Is Nothing Then B.coef = New complejos(0.0, 0.0)
        If bVerb Then
            coef.bVerb = True
            Me.coef = (complejos.opMult(Me.coef, B.coef))
            Me.sVerb = Me.coef.sVerb


        Else
            Me.coef = complejos.opMult(Me.coef, B.coef)
        End If

        If Me.exp Is Nothing AndAlso B.exp Is Nothing Then
            Return
        ElseIf Me.exp Is Nothing Then
            Me.exp = New Object(0) {}
        ElseIf B.exp Is Nothing Then
            B.exp = New Object(0) {}
        End If


        ' Grows this factor's exponent array so that B's extra variables have a slot. Slots past
        ' B's length keep their own exponent.
        If Me.exp.Length < B.exp.Length Then ReDim Preserve Me.exp(B.exp.Length - 1)
        Dim i As Integer
        For i = 0 To Me.exp.Length - 1
            If i < B.exp.Length Then
                ' When verbose, each nonzero exponent of both operands is appended to sVerb as
                ' "*name" or "*name^n", which records the product as text.
                If bVerb Then
                    If Me.exp(i) Then
                        sVerb &= "*" & vars(i)
                        If Me.exp(i) <> 1 Then
                            sVerb &= "^" & Me.exp(i).ToString
                        End If
                    End If
                    If B.exp(i) Then
                        sVerb &= "*" & vars(i)
                        If B.exp(i) <> 1 Then
                            sVerb &= "^" & B.exp(i).ToString
                        End If
                    End If
                End If

                Me.exp(i) += B.exp(i)
            End If
        Next
        ' Tidies the verbose text. Leading "1*" pieces are stripped, inner "*1*" becomes "*", and
        ' a leading "-1*" becomes "-". For example, "1*x*1*y" becomes "x*y".
        If bVerb Then
            While Len(sVerb) > 2 AndAlso Mid(sVerb, 1, 2) = "1*"
                sVerb = Mid(sVerb, 3)
            End While
            While Len(sVerb) > 3 AndAlso InStr(sVerb, "*1*") <> 0
                sVerb = Replace(sVerb, "*1*", "*")
            End While
            If Len(sVerb) > 3 AndAlso Mid$(sVerb, 1, 3) = "-1*" Then sVerb = "-" & Mid(sVerb, 4)
        End If
    End Sub
    ''' <summary>
    ''' Returns True as soon as any exponent is nonzero, and False when all are zero or there are
    ''' none. Exponents must not be Nothing.
    ''' </summary>
    Public Function isNaN() As Boolean
        Dim i As Integer
        For i = 0 To Me.exp.Length - 1
            If Me.exp(i) <> 0 Then Return True
        Next
        Return False
    End Function

    Public Shared Function opResto(facA As CFactor, facB As CFactor, ByVal divisor As complejos) As CFactor
        Dim A As CFactor = New CFactor(facA)
        Return A
    End Function


    ''' <summary>
    ''' Negates the first element of coef.C in place. The coefficient may be shared with factors
    ''' built by the second constructor.
    ''' </summary>
    Public Sub opChgSgn()
        coef.C(0) *= -1
    End Sub

    Public Property exp() As Object
        Get
            Return exp1
        End Get
        Set(ByVal value As Object)
            exp1 = value
        End Set
    End Property


    Public Property exp(ByVal i As Integer) As Object
        Get
            Return exp1(i)
        End Get
        Set(ByVal value As Object)
            exp1(i) = value
        End Set
    End Property
    ''' <summary>
    ''' Exponent of variable i, so that a factor can be indexed: f(0), fact(i) = 1.
    ''' </summary>
    Default Public Property Item(ByVal i As Integer) As Object
        Get
            Return exp(i)
        End Get
        Set(ByVal value As Object)
            exp(i) = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a new product and leaves A's exponent array unchanged, because the constructor
    ''' copies it before opMult adds B's exponents.
    ''' </summary>
    Public Shared Function opMult2(ByVal nID As Integer, ByVal A As CFactor, ByVal B As CFactor) As CFactor
        Dim FactorC = New CFactor(nID, A, A.vars)
        FactorC.opMult(B)

        Return FactorC
    End Function

    ''' <summary>
    ''' Divides in place: the coefficient goes through complejos.opDiv and B's exponents are
    ''' subtracted, so x^3 / x gives x^2. Both exponent arrays must exist.
    ''' </summary>
    Public Sub opDiv(ByVal B As CFactor)
        Me.coef = (complejos.opDiv(nID, Me.coef, B.coef))
        If Me.exp.Length < B.exp.Length Then ReDim Preserve Me.exp(B.exp.Length - 1)
        Dim i As Integer
        For i = 0 To Me.exp.Length - 1
            If i < B.exp.Length Then
                Me.exp(i) -= B.exp(i)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Negates a copy of B's exponents and multiplies, so the exponents become A minus B. The
    ''' coefficient from that multiplication is then replaced by A.coef divided by B.coef.
    ''' </summary>
    Public Shared Function opDiv2(ByVal nID As Integer, ByVal A As CFactor, ByVal B As CFactor) As CFactor
        Dim C As CFactor = New CFactor(nID, A, A.vars)
        Dim D As CFactor = New CFactor(nID, B, B.vars)
        If D.exp IsNot Nothing Then
            Dim i As Integer
            For i = 0 To D.exp.Length - 1
                D.exp(i) *= -1
            Next
            C.opMult(D)
        End If
        C.coef = (complejos.opDiv(nID, A.coef, B.coef))
        Return C
    End Function

    ''' <summary>
    ''' Devuelve si los factores son iguales.
    ''' </summary>
    Public Function opIgual(ByVal B As CFactor) As Boolean
        ' Walks from the highest index down. A position that only the longer array has must hold
        ' zero, and that array is trimmed as the walk goes. So {2,0} against {2} returns True and
        ' leaves the first operand as {2}. Any exception is logged and then rethrown as a new
        ' exception carrying its text.
        Dim lenA, lenB, m, i As Integer
        Try

            If Me.exp Is Nothing AndAlso B.exp Is Nothing Then Return True
            If Me.exp IsNot Nothing Then lenA = Me.exp.Length
            If B.exp IsNot Nothing Then lenB = B.exp.Length
            m = Math.Max(lenA, lenB)
            For i = m - 1 To 0 Step -1
                If i < lenA AndAlso i < lenB Then
                    If Me.exp(i) <> B.exp(i) Then
                        Return False
                    End If
                Else
                    If i < lenA Then
                        If Me.exp(i) Then Return False
                        If i > 0 Then ReDim Preserve Me.exp(i - 1)
                    Else
                        If B.exp(i) Then Return False
                        If i > 0 Then ReDim Preserve B.exp(i - 1)
                    End If
                End If
            Next
            Return True
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim s As String = ex.ToString
            Throw New Exception(s)
        End Try
    End Function
    ''' <summary>
    ''' Same comparison and trimming as opIgual, but without the Nothing check and the error
    ''' logging, so both exponent arrays must exist.
    ''' </summary>
    Public Shared Function opIgual2(ByVal A As CFactor, ByVal B As CFactor) As Boolean
        Dim m, i As Integer
        m = Math.Max(A.exp.Length, B.exp.Length)
        For i = m - 1 To 0 Step -1
            If i < A.exp.Length AndAlso i < B.exp.Length Then
                If A.exp(i) <> B.exp(i) Then Return False
            Else
                If i < A.exp.Length Then
                    If A.exp(i) Then Return False
                    ReDim Preserve A.exp(i - 1)
                Else
                    If B.exp(i) Then Return False
                    ReDim Preserve B.exp(i - 1)
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Evaluates the factor at the complex value cjo, using only the first variable's exponent:
    ''' coef times cjo^N. For coef 3, exponent 2 and cjo 2, the result is 12. A Nothing coefficient
    ''' counts as zero, and CInt rounds a fractional exponent to an integer.
    ''' </summary>
    Public Shared Function aCjo(ByVal f As CFactor, ByVal cjo As complejos) As complejos
        Dim coef = f.coef
        If coef Is Nothing Then coef = New complejos(0.0, 0.0)
        If f.exp1 Is Nothing Then Return coef
        If f.exp1.Length = 0 Then Return coef

        Dim N = CInt(f.exp1(0))
        If N = 0 Then Return coef
        If N = 1 Then
            Return complejos.opMult(coef, cjo)
        End If
        Return complejos.opMult(coef, complejos.opPower(0, cjo, New complejos(N, 0)))
    End Function
    ''' <summary>
    ''' Formats a copy whose coefficient is 1, so only the variable part shows. This factor's
    ''' coefficient is left untouched, though its exponent array is resized by the constructor.
    ''' </summary>
    Public Function aStrDecimalSoloExponentes(ByVal vars() As String, ByVal HTML As Boolean, ByVal conDecimal As Boolean) As String
        Dim factor As CFactor
        factor = New CFactor(Me.nID, Me, Me.vars)
        factor.coef = New complejos(1.0, 0.0)
        Return factor.aStrDecimal(vars, HTML, conDecimal)
    End Function
    Public Function aStr(ByVal vars() As String, ByVal HTML As Boolean) As String
        Return aStrDecimal(vars, HTML, False)
    End Function

    ''' <summary>
    ''' A Nothing or zero coefficient returns "0" at once. In sort mode the coefficient text becomes
    ''' Chr(255) and every variable is written, even those with a zero exponent.
    ''' </summary>
    Public Function aStrDecimal(ByVal vars() As String, ByVal HTML As Boolean, ByVal conDecimal As Boolean) As String
        Dim sal As String = ""
        If coef Is Nothing OrElse coef.esCero Then
            sal = "0"
            Return sal
        Else
            If conDecimal Then
                sal = coef.aStrDecimal(Me.nID, True)
            Else
                sal = coef.aStr(Me.nID)
            End If
        End If

        If isSort Then sal = Chr(255)
        Dim i As Integer
        If Me.exp IsNot Nothing Then
            For i = 0 To Me.exp.Length - 1
                If Me.exp(i) OrElse isSort Then
                    If sal = "1" Then sal = ""
                    If Len(sal) Then sal &= "*"
                    If sal = "-1*" Then sal = "-"
                    sal &= vars(i)

                    ' Writes a sort key instead of a readable exponent: the sign of minus the
                    ' exponent, then 10000000 minus the exponent padded to eight digits. Exponent
                    ' 2 gives "-109999998", 0 gives "010000000" and -1 gives "110000001". Ordinal
                    ' comparison therefore puts higher exponents first.
                    If isSort Then
                        Dim r As String = Math.Sign(-Me.exp(i)).ToString
                        sal &= "^" & r & String.Format("{0:00000000}", CDbl(10000000.0 - Me.exp(i)))
                    Else
                        If Me.exp(i) <> 1 Then
                            If HTML Then
                                sal &= "<sup>" & CDbl(Me.exp(i)).ToString(us) & "</sup>"
                            Else
                                sal &= "^" & CDbl(Me.exp(i)).ToString(us)
                            End If
                        End If
                    End If
                End If
            Next i
        End If

        sal = Replace(sal, "+ +", "+")
        sal = Replace(sal, "++", "+")
        sal = Replace(sal, "+-", "-")
        ' Masks "^-1name" so that rewriting a leading "-1name" to "-name" does not alter an
        ' exponent of -1. The three-character prefix checks only match one-character names.
        For i = 0 To vars.Length - 1
            sal = Replace(sal, "^-1" & vars(i), "^-@@" & vars(i))
            If Len(sal) > 2 AndAlso Mid$(sal, 1, 3) = "-1" & vars(i) Then
                sal = Replace(sal, "-1" & vars(i), "-" & vars(i))
            End If
            If Len(sal) > 2 AndAlso Mid$(sal, 1, 3) = "+1" & vars(i) Then
                sal = Replace(sal, "-1" & vars(i), "-" & vars(i))
            End If

            sal = Replace(sal, "^-@@" & vars(i), "^-1" & vars(i))

            If Len(sal) >= 2 AndAlso Mid$(sal, 1, 2) = "1" & vars(i) Then
                sal = vars(i) & Mid(sal, 3)
            End If
        Next
        ' Final cleanup: a leading "0*" empties the result, and a leading "1*" or "-1*" is reduced
        ' to nothing or to "-".
        Dim s As String = sal
        If Len(s) > 2 AndAlso Mid$(s, 1, 2) = "0*" Then
            s = ""
        ElseIf Len(s) > 3 Then
            If Mid$(s, 1, 2) = "1*" Then
                s = Mid(s, 3)
            ElseIf Len(s) > 4 AndAlso Mid$(s, 1, 3) = "-1*" Then
                s = "-" & Mid$(s, 4)
            End If
        End If
        Return s
    End Function


    Public Function aStrTodo(ByVal vars() As String, ByVal HTML As Boolean) As String
        Return aStrTodo(vars, HTML, False)
    End Function

    ''' <summary>
    ''' Like aStrDecimal, but without sort mode and without "*" between the parts. A Nothing
    ''' coefficient gives an empty prefix, while a zero coefficient returns "0".
    ''' </summary>
    Public Function aStrTodo(ByVal vars() As String, ByVal HTML As Boolean, ByVal conDecimal As Boolean) As String
        Dim sal As String = ""
        If coef Is Nothing OrElse coef.esCero Then
            If coef IsNot Nothing AndAlso coef.esCero Then Return "0"
            sal = ""
        Else
            If conDecimal Then
                sal = coef.aStrTodo(Me.nID, True)
            Else : sal = coef.aStrTodo(Me.nID)
            End If
        End If

        Dim i As Integer
        If Me.exp IsNot Nothing Then
            For i = 0 To Me.exp.Length() - 1
                If Me.exp(i) Then
                    If sal = "1" Then sal = ""
                    sal &= vars(i)
                    If Me.exp(i) <> 1 Then
                        If HTML Then
                            sal &= "<sup>" & CDbl(Me.exp(i)).ToString(us) & "</sup>"
                        Else
                            sal &= "^" & CDbl(Me.exp(i)).ToString(us)
                        End If
                    End If
                End If
            Next i
        End If

        sal = Replace(sal, "+ +", "+")
        sal = Replace(sal, "++", "+")
        sal = Replace(sal, "+-", "-")
        For i = 0 To vars.Length - 1
            sal = Replace(sal, "^-1" & vars(i), "^-@@" & vars(i))
            If Len(sal) > 2 AndAlso Mid$(sal, 1, 3) = "-1" & vars(i) Then sal = Replace(sal, "-1" & vars(i), "-" & vars(i))
            If Len(sal) > 2 AndAlso Mid$(sal, 1, 3) = "+1" & vars(i) Then sal = Replace(sal, "-1" & vars(i), "-" & vars(i))
            sal = Replace(sal, "^-@@" & vars(i), "^-1" & vars(i))
            If Len(sal) >= 2 AndAlso Mid$(sal, 1, 2) = "1" & vars(i) Then sal = vars(i) & Mid(sal, 3)
        Next
        Dim s As String = sal
        ' Strips outer parentheses only when the text starts with "(" and its first ")" is the
        ' last character, so "(a+b)" becomes "a+b".
        If Len(s) > 2 Then If s(0) = "(" AndAlso InStr(s, ")") = Len(s) Then s = Mid$(s, 2, Len(s) - 2)
        Return s
    End Function
End Class
End Namespace
