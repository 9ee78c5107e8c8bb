' Represents a polynomial in integer-identified variables with complex coefficients, optionally
' extended by a rational tail PolyResto/PolyDivisor, so a value reads as main part plus remainder
' over divisor. Terms live in parallel arrays: cf(i) is the coefficient of term i and exp(i)(k) is
' the exponent of variable varIds(k) in that term. The arithmetic operators work on copies: they
' align both operands on the union of their variables and append terms. They then rely on
' opReduceComonExponents to merge like terms, drop zero coefficients and unused variables, apply
' the optional real modulus and fold or simplify the tail. Division repeatedly subtracts a
' leading-term quotient and leaves any non-zero remainder as the tail of the quotient. opDegree
' both selects that leading term and can reorder the term arrays, and evalCjo expects terms in
' descending exponent order.
Namespace WinDipoles
Public Class PolyOld

    'ESTADO CONSTANTE RELEVANTE
    Public cf() As ComplexOld = {}
    ''' <summary>
    ''' Row i holds one exponent per entry of varIds, in the same order; a pure constant may have no
    ''' rows at all, and code that compares or merges terms assumes every row has the same length.
    ''' </summary>
    Public exp()() As Integer = {}

    'ESTADO TEMPORAL
    Private varIds() As Integer = {}

    'LINEA RACIONAL: polyA/polyB, el segundo será otro polinomio.
    Public PolyResto As PolyOld = Nothing 'Dividendo resto
    ''' <summary>
    ''' When PolyResto is set the value is the main terms plus PolyResto divided by PolyDivisor; the
    ''' two are set and cleared together, and most code tests only PolyResto before using
    ''' PolyDivisor.
    ''' </summary>
    Public PolyDivisor As PolyOld = Nothing 'Divisor

    '--------------------------------------------------------
    'CONSTRUCTORES
    '---------------------------------------------------
    Public Sub New()
    End Sub
    ''' <summary>
    ''' A constant polynomial: one coefficient and no variables or exponent rows, which isComplexOld
    ''' reports as a pure number.
    ''' </summary>
    Public Sub New(Re As Double)
        ReDim Me.cf(0)
        Me.cf(0) = New ComplexOld(Re)
    End Sub
    Public Sub New(Re As Double, Im As Double)
        ReDim Me.cf(0)
        Me.cf(0) = New ComplexOld(Re, Im)
    End Sub
    ''' <summary>
    ''' Stores a new ComplexOld built from cjo rather than cjo itself.
    ''' </summary>
    Public Sub New(cjo As ComplexOld)
        ReDim Me.cf(0)
        Me.cf(0) = New ComplexOld(cjo)
    End Sub
    Public Sub New(polyA As PolyOld)
        copyToThis(polyA)
    End Sub
    ''' <summary>
    ''' Builds an independent copy with CopyFrom and adopts its arrays, so this instance shares no
    ''' exponent rows with polyA; methods that compute a new value use it to overwrite Me in place.
    ''' </summary>
    Public Sub copyToThis(polyA As PolyOld)
        Dim p As New PolyOld
        p = PolyOld.CopyFrom(polyA)
        Me.cf = p.cf
        Me.varIds = p.varIds
        Me.exp = p.exp
        Me.dbMod = p.dbMod
        Me.PolyResto = p.PolyResto
        Me.PolyDivisor = p.PolyDivisor
    End Sub

    ''' <summary>
    ''' Number of variables in the main part only; the tail's variables are not counted.
    ''' </summary>
    Public ReadOnly Property varlen() As Integer
        Get
            Return Me.varIds.Length
        End Get
    End Property

    '-----------------------------------------------------------------
    '   PROPIEDAD MODULARIDAD DEL PROCESAMIENTO DE POLINOMIOS
    ' dbMod = 0: sin modulo
    '-----------------------------------------------------------------
    Private dbMod As Double 'Modulo
    ''' <summary>
    ''' Real-part modulus, 0 meaning none. Values below 2 other than 0 are ignored without error, so
    ''' negatives and 1 are rejected. Every accepted assignment runs opReduceComonExponents, which
    ''' also merges like terms, and opSumaResta relies on that side effect.
    ''' </summary>
    Public Property dbModuloInOperations As Double
        Get
            Return dbMod
        End Get
        Set(value As Double)
            If value <> 0 AndAlso value < 2 Then Exit Property
            dbMod = value
            ' Runs even when the value is 0, so assigning 0 also normalises the term arrays.
            opReduceComonExponents()
        End Set
    End Property
    '--------------------------------------------------------
    '-----------OPERACIONES CON POLYNOMIALS------------------
    '--------------------------------------------------------

    '---------------------------------------------------------------
    '-------CONSTRUIR UN POLYNOMIAL DESDE UNA VARIABLE--------------
    '------------------------------------------------------------
    Public Shared Function GetPolyomial(ByVal iVar As Integer) As PolyOld
        ' Builds the monomial 1·v^1 for variable id iVar, e.g. iVar 3 gives varIds {3}, exp {{1}},
        ' cf {1}; division uses it and then overwrites the exponent.
        Dim p As New PolyOld
        Try
            p.varIds = {iVar}
            p.exp = {New Integer() {1}}
            p.cf = {New ComplexOld(1)}
        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Function

    '------------------------------------------------------------
    '--------------COPIAR-----------------------------------------
    '---------------------------------------------------------

    Shared Function CopyFrom(ByVal polyA As PolyOld) As PolyOld
        Dim p As New PolyOld

        Try
            ' Sizing with upper bound Length - 1 gives empty arrays for an empty source rather
            ' than Nothing.
            ReDim p.cf(0 To polyA.cf.Length - 1)
            ReDim p.exp(0 To polyA.exp.Length - 1)
            ReDim p.varIds(0 To polyA.varIds.Length - 1)

            If p.cf.Length <> 0 Then
                Array.Copy(polyA.cf, p.cf, polyA.cf.Length)
            End If

            If p.exp.Length <> 0 Then
                ' Each exponent row is allocated and copied separately, so the copy's rows can
                ' change without touching polyA's.
                For K As Integer = 0 To p.exp.Length - 1
                    ReDim Preserve p.exp(K)(0 To polyA.exp(K).Length - 1)
                    Array.Copy(polyA.exp(K), p.exp(K), polyA.exp(K).Length)
                Next
            End If
            If p.varIds.Length <> 0 Then
                Array.Copy(polyA.varIds, p.varIds, polyA.varIds.Length)
            End If

            ' dbMod is copied directly, bypassing the property setter and therefore without a
            ' reduction pass.
            p.dbMod = polyA.dbMod

            ' The divisor is copied only together with the remainder numerator.
            If polyA.PolyResto IsNot Nothing Then
                p.PolyResto = New PolyOld(polyA.PolyResto)
                p.PolyDivisor = New PolyOld(polyA.PolyDivisor)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Function

    '--------------------------------------------------------------
    '------------CAMBIO DE SIGNO-----------------------------------
    '--------------------------------------------------------

    Public Sub opChgSgn()
        Dim i As Integer
        Try
            ' Negates the main coefficients in place and then only the tail numerator, which
            ' negates the whole fraction while the divisor stays; unlike unary minus, no modulus
            ' is applied.
            For i = 0 To cf.Length - 1
                cf(i) = -cf(i)
            Next
            If PolyResto IsNot Nothing Then PolyResto.opChgSgn()
        Catch ex As Exception
        End Try
    End Sub

    '------------COMPLEJO CONJUGADO-----------------
    '------------------------------------------------------
    Public Shared Function opConjugate(Pa As PolyOld) As PolyOld
        ' Works on a copy; only the main coefficients have their imaginary parts negated.
        Dim Pb As New PolyOld(Pa)
        For i As Integer = 0 To Pb.cf.Length - 1
            Pb.cf(i) = New ComplexOld(Pb.cf(i).Re, -Pb.cf(i).Im)
        Next
        Return Pb
    End Function

    '*****************************************************************
    '---------------SUMA Y RESTA-------------------------------
    '-------------------------------------------------------
    Overloads Shared Operator +(polyA As PolyOld, polyB As PolyOld) As PolyOld
        ' Addition and subtraction share opSumaResta; the flag chooses whether polyB's
        ' coefficients and tail are added or negated.
        Return opSumaResta(True, polyA, polyB)
    End Operator

    Overloads Shared Operator -(polyA As PolyOld) As PolyOld
        ' Negates a copy; with a modulus each real part is brought back into [0, dbMod), e.g.
        ' dbMod 7 and coefficient 3 give -3, then -3 Mod 7 = -3, then 4. Imaginary parts get no
        ' reduction.
        Dim p As New PolyOld(polyA)

        Try
            For k As Integer = 0 To p.cf.Length - 1
                p.cf(k) = -p.cf(k)                      ' Cambio de signo

                If polyA.dbMod <> 0 Then               'Modular
                    p.cf(k).Re = p.cf(k).Re Mod polyA.dbMod
                    ' VB Mod keeps the sign of the dividend, so a negative remainder is lifted by
                    ' adding the modulus.
                    Do While p.cf(k).Re < 0
                        p.cf(k).Re += polyA.dbMod
                    Loop
                End If
            Next
            ' The tail numerator is negated through this same operator, using its own modulus.
            If p.PolyResto IsNot Nothing Then p.PolyResto = -p.PolyResto
        Catch ex As Exception
            Throw ex
        End Try

        Return p
    End Operator

    Overloads Shared Operator -(polyA As PolyOld, polyB As PolyOld) As PolyOld
        Return opSumaResta(False, polyA, polyB)
    End Operator

    ''' <summary>
    ''' Result terms are polyA's terms followed by polyB's, laid out over the union of their
    ''' variables; like terms are not merged here but by the reduction triggered near the end. A
    ''' constant polyB (no exponent rows) is instead added straight into an existing constant term.
    ''' </summary>
    Shared Function opSumaResta(bSumar As Boolean, ByVal polyA As PolyOld, ByVal polyB As PolyOld) As PolyOld
        Dim p As New PolyOld

        Try
            'Volumen de la union de variables
            Dim varues() As Integer = varUnion(polyA, polyB)

            ' When neither operand has variables varUnion returns one element, 0, so the result
            ' briefly carries a dummy variable with exponent 0 that the final reduction removes.
            ReDim p.varIds(0 To varues.Length - 1)
            Array.Copy(varues, p.varIds, varues.Length)

            '*****************
            '  LUGAR 'cf'
            ReDim p.cf(0 To polyA.cf.Length - 1) 'agranda la dimension cf
            '****************
            Dim NumSuma As Integer = 0 'Numero de terminos de p.cf

            ReDim p.exp(0 To polyA.cf.Length - 1) 'agranda la dimension exp


            For S As Integer = 0 To polyA.cf.Length - 1 'Sumando polyA

                ' polyA's variables come first in the union, so each exponent lands in the same
                ' column; idx caches the union position for each of polyA's variable positions.
                If polyA.exp.Length <> 0 Then
                    'Memoria auxiliar para optimizar la búsqueda de i en varues()= polyA.var
                    Dim idx() As Integer = {}

                    ReDim p.exp(S)(0 To varues.Length - 1)

                    For nv As Integer = 0 To polyA.exp(S).Length - 1 'Variable en [S] existente
                        If idx.Length <= nv Then
                            ReDim Preserve idx(0 To nv)
                            idx(nv) = Array.IndexOf(varues, polyA.varIds(nv))
                        End If
                        p.exp(S)(idx(nv)) = polyA.exp(S)(nv)
                    Next
                Else
                    ' polyA is a constant without exponent rows: a zero row is created, the search
                    ' below finds it at index 0, the coefficient is stored there and Exit For
                    ' leaves the S loop, skipping the copy after this If.
                    Dim eva_cf As Boolean = True 'si el exponente de polyA.cf() es 0
                    Dim j As Integer = 0 'Elemento de p.cf() con mismo exponente que polyA.cf(S)
                    Dim i As Integer


                    ReDim p.exp(0)(0 To varues.Length - 1) 'Creando dimensiones p.exp Caso Re polyA.exp.Len=0

                    For i = 0 To p.exp.Length - 1 'Buscando exponente igual en p.exp
                        For k As Integer = 0 To p.exp(S).Length - 1
                            If p.exp(i)(k) <> 0 Then
                                eva_cf = False
                                Exit For
                            End If
                        Next
                        If eva_cf Then Exit For
                        eva_cf = True
                    Next
                    If i < p.cf.Length Then
                        p.cf(i) = New ComplexOld(polyA.cf(S))
                        Exit For
                    Else
                        Throw New Exception(Msg.msg(1003, Nothing, True, "en"))
                    End If



                End If
                ' Copy of polyA's coefficient for term S, aligned with row S of p.exp.
                p.cf(S) = New ComplexOld(polyA.cf(S))
            Next

            For S As Integer = 0 To polyB.cf.Length - 1
                ' polyB with exponent rows: each term becomes a new row and coefficient, negated
                ' when subtracting; polyB's variables may sit anywhere in the union, so idx maps
                ' each of its positions to a union column.
                If polyB.exp.Length <> 0 Then
                    ReDim Preserve p.exp(0 To p.exp.Length)
                    ReDim Preserve p.exp(p.exp.Length - 1)(0 To varues.Length - 1)

                    'Memoria auxiliar para optimizar la búsqueda de i en varues()= polyB.var
                    Dim idx() As Integer = {}
                    Dim i As Integer
                    For nv As Integer = 0 To polyB.exp(S).Length - 1
                        If idx.Length <= nv Then
                            ReDim Preserve idx(0 To nv)
                            idx(nv) = Array.IndexOf(varues, polyB.varIds(nv))
                        End If
                        p.exp(p.exp.Length - 1)(idx(nv)) = polyB.exp(S)(nv)
                    Next

                    i = p.cf.Length
                    ReDim Preserve p.cf(0 To i)
                    If bSumar Then
                        p.cf(i) = New ComplexOld(polyB.cf(S))
                    Else
                        p.cf(i) = New ComplexOld(-polyB.cf(S))
                    End If
                Else
                    ' polyB is a constant: look for an all-zero row, i.e. an existing constant
                    ' term; eva_cf stays True only for such a row, and i ends at p.exp.Length when
                    ' none exists.
                    Dim eva_cf As Boolean = True 'si el exponente de polyB.cf() es 0
                    Dim i As Integer
                    For i = 0 To p.exp.Length - 1 'Buscando exponente igual en p.exp
                        For k As Integer = 0 To p.exp(S).Length - 1
                            If p.exp(i)(k) <> 0 Then
                                eva_cf = False
                                Exit For
                            End If
                        Next
                        If eva_cf Then Exit For
                        eva_cf = True
                    Next
                    ' A constant term exists, so polyB's value is added to or subtracted from it;
                    ' an empty slot gets a fresh copy instead.
                    If i < p.cf.Length Then
                        If bSumar Then
                            If p.cf(i) Is Nothing Then
                                p.cf(i) = New ComplexOld(polyB.cf(S))
                            Else
                                p.cf(i) += polyB.cf(S)
                            End If
                        Else
                            If p.cf(i) Is Nothing Then
                                p.cf(i) = New ComplexOld(-polyB.cf(S).Re, -polyB.cf(S).Im)
                            Else
                                p.cf(i) -= polyB.cf(S)
                            End If
                        End If
                        If i >= p.exp.Length Then
                            ReDim Preserve p.exp(0 To i)
                            ReDim Preserve p.exp(i)(0 To p.varIds.Length - 1)
                        End If
                    Else
                        ' No constant term: one is appended with a zero row, e.g. x + 3 turns cf
                        ' {1}, exp {{1}} into cf {1, 3}, exp {{1}, {0}}; only polyB.cf(0) is used
                        ' and Exit For ends the loop.
                        i = p.exp.Length


                        ReDim Preserve p.cf(0 To i)
                        ReDim Preserve p.exp(0 To i) 'Las dimensiones
                        ReDim Preserve p.exp(i)(0 To p.varIds.Length - 1)
                        If bSumar Then
                            p.cf(i) = polyB.cf(0)
                        Else
                            p.cf(i) = -polyB.cf(0)
                        End If
                        Exit For

                    End If
                End If
            Next

            ' polyA's modulus is always 0 or at least 2, so this assignment always runs
            ' opReduceComonExponents, merging the appended like terms and dropping zero terms and
            ' unused variables.
            p.dbModuloInOperations = polyA.dbMod

            ' A single tail is copied, negated when it is polyB's and the operation subtracts; two
            ' tails are combined as r/d ± s/e = (r·e ± s·d)/(d·e) without further simplification
            ' here.
            If polyA.PolyResto Is Nothing Then
                If polyB.PolyResto IsNot Nothing Then
                    If bSumar Then
                        p.PolyResto = New PolyOld(polyB.PolyResto)
                    Else
                        p.PolyResto = New PolyOld(-polyB.PolyResto)
                    End If
                    p.PolyDivisor = New PolyOld(polyB.PolyDivisor)
                End If

            ElseIf polyB.PolyResto Is Nothing Then
                If polyA.PolyResto IsNot Nothing Then
                    p.PolyResto = New PolyOld(polyA.PolyResto)
                    p.PolyDivisor = New PolyOld(polyA.PolyDivisor)
                End If
            Else
                Dim nu1 As PolyOld = polyA.PolyResto * polyB.PolyDivisor + If(bSumar, polyB.PolyResto, -polyB.PolyResto) * polyA.PolyDivisor
                Dim dvsr As PolyOld = polyA.PolyDivisor * polyB.PolyDivisor
                p.PolyResto = nu1
                p.PolyDivisor = dvsr
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Function
    'Multiplica polynomial por escalar
    Overloads Shared Operator *(db As Double, polyA As PolyOld) As PolyOld
        ' Scales the main coefficients and the tail numerator; the divisor is left alone so the
        ' fraction is scaled exactly once.
        Dim p As New PolyOld(polyA)
        Try
            For i As Integer = 0 To p.cf.Length - 1
                p.cf(i) *= db
            Next
            If p.PolyResto IsNot Nothing Then p.PolyResto = db * p.PolyResto
        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Operator
    Overloads Shared Operator *(polyA As PolyOld, db As Double) As PolyOld
        ' Same as the scalar-first form, for the other operand order.
        Dim p As New PolyOld(polyA)
        Try
            For i As Integer = 0 To p.cf.Length - 1
                p.cf(i) *= db
            Next
            If p.PolyResto IsNot Nothing Then p.PolyResto = p.PolyResto * db
        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Operator

    '-----MULTIPLICACION DE POLYNOMIALS:--------------------------
    '-----reduce exponentes comunes al final del calculo
    '------------------------------------------------------
    Overloads Shared Operator *(polyA As PolyOld, polyB As PolyOld) As PolyOld
        Dim q As New PolyOld
        Dim i As Integer, j As Integer

        Try

            ' Main parts are multiplied first, ignoring tails: with rows on both sides each pair
            ' (i, j) gives term k = i·lenB + j over the union of variables, its row being the two
            ' rows added column by column, e.g. x·y gives varIds {x, y} and row {1, 1}.
            If polyA.exp.Length <> 0 Then
                If polyB.exp.Length <> 0 Then
                    Dim vars() As Integer = varUnion(polyA, polyB)
                    ReDim q.varIds(0 To vars.Length - 1)
                    Array.Copy(vars, q.varIds, vars.Length)
                    Dim m As Integer = q.cf.Length
                    Dim k As Integer
                    ReDim q.cf(0 To polyA.exp.Length * polyB.exp.Length - 1)
                    ReDim q.exp(0 To polyA.exp.Length * polyB.exp.Length - 1)
                    For i = 0 To polyA.exp.Length - 1
                        For j = 0 To polyB.exp.Length - 1
                            ' The outer array is trimmed to k + 1 rows each time and reaches
                            ' lenA·lenB rows on the last pair; row k is allocated fresh with one
                            ' column per union variable.
                            ReDim Preserve q.exp(0 To k)
                            ReDim q.exp(k)(0 To vars.Length - 1)
                            ' Walks positions up to the longer of the two rows, translating each
                            ' side's position into a union column through its own varIds; zero
                            ' exponents are skipped.
                            For m = 0 To Math.Max(polyA.exp(i).Length - 1, polyB.exp(j).Length - 1)
                                If m < polyA.exp(i).Length Then
                                    Dim w As Integer = polyA.exp(i)(m)
                                    If w <> 0 Then
                                        Dim s As Integer = Array.IndexOf(vars, polyA.varIds(m))
                                        q.exp(k)(s) += w
                                    End If
                                End If
                                If m < polyB.exp(j).Length Then
                                    Dim w As Integer = polyB.exp(j)(m)
                                    If w <> 0 Then
                                        Dim s As Integer = Array.IndexOf(vars, polyB.varIds(m))
                                        q.exp(k)(s) += w
                                    End If
                                End If
                            Next
                            q.cf(k) = polyA.cf(i) * polyB.cf(j)
                            k += 1
                        Next
                        m += polyA.exp.Length
                    Next
                Else                                                 'polyB sin variables
                    ' polyB has no exponent rows, so it acts as the scalar polyB.cf(0) and polyA's
                    ' terms are copied with scaled coefficients.
                    ReDim q.cf(0 To polyA.cf.Length - 1), q.exp(0 To polyA.exp.Length - 1), q.varIds(0 To polyA.varIds.Length - 1)
                    Array.Copy(polyA.varIds, q.varIds, polyA.varIds.Length)

                    For i = 0 To polyA.cf.Length - 1
                        ReDim q.exp(i)(0 To polyA.exp(i).Length - 1)
                        Array.Copy(polyA.exp(i), q.exp(i), polyA.exp(i).Length)
                        q.cf(i) = polyA.cf(i) * polyB.cf(0)
                    Next
                End If

            ElseIf polyB.exp.Length <> 0 Then                           'polyA sin variables
                ' Mirror case: polyA acts as the scalar polyA.cf(0).
                ReDim q.cf(0 To polyB.cf.Length - 1), q.exp(0 To polyB.exp.Length - 1), q.varIds(0 To polyB.varIds.Length - 1)
                Array.Copy(polyB.varIds, q.varIds, polyB.varIds.Length)

                For i = 0 To polyB.cf.Length - 1
                    ReDim q.exp(i)(0 To polyB.exp(i).Length - 1)
                    Array.Copy(polyB.exp(i), q.exp(i), polyB.exp(i).Length)
                    q.cf(i) = polyA.cf(0) * polyB.cf(i)
                Next
            Else
                ' Both are constants: a single coefficient and no variables.
                q.cf = {polyA.cf(0) * polyB.cf(0)}
            End If

            'CF/Ex/(CF2/ex2+PolyResto2/PolyDivisor2)
            If polyA.PolyResto Is Nothing Then
                ' Tails follow (a + r/d)(b + s/e) = ab + a·s/e + b·r/d + r·s/(d·e); with only
                ' polyB's tail the result tail is that numerator times polyA, over polyB's
                ' divisor.
                If polyB.PolyResto IsNot Nothing Then
                    Dim p As New PolyOld(polyA) 'una copia de polyA en p sin PolyResto
                    p.PolyResto = Nothing
                    p.PolyDivisor = Nothing


                    Dim na As PolyOld = New PolyOld(polyB.PolyResto * p)
                    Dim dvs As PolyOld = New PolyOld(polyB.PolyDivisor)
                    q.PolyResto = na
                    q.PolyDivisor = dvs
                End If

            ElseIf polyB.PolyResto Is Nothing Then
                ' Only polyA has a tail: its numerator times polyB, over polyA's divisor.
                If polyA.PolyResto IsNot Nothing Then
                    q.PolyResto = polyA.PolyResto * polyB
                    q.PolyDivisor = polyA.PolyDivisor
                End If
            Else
                ' Both have tails: the three cross terms go through the division operator, which
                ' may turn each into a polynomial part plus a new tail, and are added to the main
                ' product.
                Dim Pa As New PolyOld(polyA) 'una copia de polyA sin PolyResto
                Pa.PolyResto = Nothing
                Pa.PolyDivisor = Nothing
                Dim Pa_nu As New PolyOld(polyA.PolyResto)
                Dim Pa_dvs As New PolyOld(polyA.PolyDivisor)
                Dim Pb As New PolyOld(polyB) 'una copia de polyB sin PolyResto
                Pb.PolyResto = Nothing
                Pb.PolyDivisor = Nothing
                Dim Pb_nu As New PolyOld(polyB.PolyResto)
                Dim Pb_dvs As New PolyOld(polyB.PolyDivisor)
                Dim f1, f2, f3 As PolyOld
                f1 = Pa * Pb_nu / Pb_dvs
                f2 = Pb * Pa_nu / Pa_dvs
                f3 = Pa_nu * Pb_nu / (Pa_dvs * Pb_dvs)

                q += (f1 + f2 + f3)

            End If

        Catch ex As Exception
            Throw ex
        End Try

        ' Pairwise products repeat rows, e.g. (x+1)(x+1) gives x², x, x, 1; the reduction merges
        ' them into x² + 2x + 1 and keeps term counts from growing over repeated products.
        q.opReduceComonExponents() 'Es conveniente hacerlo siempre para evitar el aumento
        Return q
    End Operator


    '-------------------------------------------------------
    '-----DIVISION DE POLYNOMIAL POR escalar-----------------
    '--------------------------------------------------------
    Overloads Shared Operator /(polyA As PolyOld, cf As ComplexOld) As PolyOld
        ' Divides a copy's coefficients and its tail numerator by a complex scalar; a zero scalar
        ' raises an exception before anything changes.
        Dim p As New PolyOld(polyA)
        Try
            If cf.esCero() Then Throw New Exception(Msg.msg(1005, Nothing, True, "en"))

            For i As Integer = 0 To p.cf.Length - 1
                p.cf(i) /= cf
            Next
            If p.PolyResto IsNot Nothing Then p.PolyResto = p.PolyResto / cf
        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Operator
    '-----------OPERACION PARA CALCULAR EL EXPONENTE MAXIMO------------------
    'calcula la suma maxima de exponentes de las variables y guarda el coef
    '--------------------------------------------------------
    Private Function opDegree1var(ByRef cf_N As ComplexOld) As Integer
        ' Returns the largest total degree (sum of a term's exponents) and sets cf_N to a copy of
        ' the first term reaching it. Ties keep the earlier term; if no term exceeds degree 0 the
        ' result is 0 and cf_N is left as passed in.
        Dim M_v As Integer = 0
        Try
            Dim i As Integer
            Dim e As Integer
            For i = 0 To exp.Length - 1
                Dim varM As Integer = 0
                For e = 0 To exp(i).Length - 1
                    varM += exp(i)(e)
                Next
                If varM > M_v Then
                    M_v = varM
                    cf_N = New ComplexOld(cf(i))
                End If
            Next
        Catch ex As Exception
            Throw ex
        End Try

        Return M_v

    End Function

    ''' <summary>
    ''' Selects a term for division and printing: returns its total degree, sets cf_N to a copy of
    ''' its coefficient and, with several variables, fills or updates expsDiff indexed by varsUnion.
    ''' It reorders cf and exp in place when varsUnion has one entry or bSortMultiVar is True.
    ''' </summary>
    Function opDegree(ByRef cf_N As ComplexOld, varsUnion() As Integer, ByRef expsDiff() As Integer,
                      Optional bSortMultiVar As Boolean = False) As Integer
        Dim M_v As Integer = 0

        Try
            'Las vars del denominador: varsUnion pueden ser sólo las del denominador
            ' o variables de entrada/salida.
            ' Los exponentes de las variables del denominador toman valores negativos
            ' cuando superen a los del numerador.
            If varsUnion Is Nothing Then varsUnion = varIds
            ' A polynomial without variables returns 0 and leaves cf_N untouched; opNormalize
            ' checks it for Nothing.
            If varIds.Length = 0 Then   ' no tiene polinomio, es un número
                M_v = 0
            Else
                Dim i As Integer, e As Integer
                ' Single variable: terms are sorted highest total degree first by sorting on
                ' negated degrees. The keys are copied because Array.Sort reorders its key array
                ' and two sorts are needed to carry both exp and cf. Array.Sort is not stable, so
                ' equal degrees may swap.
                If varsUnion.Length = 1 Then
                    ' SÓLO UNA VARIABLE
                    Dim m_expsv() As Integer = New Integer(0 To exp.Length - 1) {}

                    For i = 0 To exp.Length - 1                      ' Sumando los exponentes de las variables
                        Dim varM As Integer = 0
                        For e = 0 To exp(i).Length - 1
                            varM += exp(i)(e)
                        Next
                        If varM > M_v Then
                            M_v = varM
                            cf_N = New ComplexOld(cf(i))             '' Mayor exponente
                        End If
                        m_expsv(i) = -varM    '' Lista grados para ordenar los terminos
                    Next

                    '' ordenando terminos en orden decreciente
                    If m_expsv.Length > 1 Then
                        Dim m_expsv2(0 To m_expsv.Length - 1) As Integer

                        Array.Copy(m_expsv, m_expsv2, m_expsv2.Length)
                        Array.Sort(m_expsv, exp)
                        Array.Sort(m_expsv2, cf)
                    End If

                    '' varsUnion tiene que estar ordenada
                ElseIf varsUnion.Length > 1 Then

                    ' Several variables: each term gets a Double key in base 200. The first digits
                    ' are 199 minus each exponent in varIds order, so for exponents 0 to 199 a
                    ' larger key means lexicographically smaller exponents. The following digits,
                    ' one per variable, only break ties.
                    Dim lncf As Integer = cf.Length
                    Dim dcm As Decimal = CDec(varIds.Length)  'Numero de variables
                    Dim odnZ() As Double = New Double(0 To lncf - 1) {}
                    Dim idcs() As Integer = New Integer(0 To lncf - 1) {}
                    Dim ixCero As Integer = -1
                    ' N is the identity permutation over varsUnion positions, re-sorted per term
                    ' below.
                    Dim N() As Integer = New Integer(0 To varsUnion.Length - 1) {}  ' N índice para ordenar denominador
                    For e = 0 To N.Length - 1
                        N(e) = e
                    Next

                    ' With a caller-supplied expsDiff (the dividend term's exponents), ixCero is
                    ' the union position of its first largest entry; if no entry is above 0 it
                    ' stays -1.
                    If expsDiff IsNot Nothing Then
                        Dim maxN = 0
                        For e = 0 To expsDiff.Length - 1                    ' referencia el mayor exponente
                            If expsDiff(e) > maxN Then
                                maxN = expsDiff(e)
                                ixCero = e
                            End If
                        Next
                    End If

                    For i = 0 To lncf - 1   '' recorre cf

                        '' Ordenando terminos
                        Dim exps2() As Integer = New Integer(0 To exp(i).Length - 1) {}
                        Array.Copy(exp(i), exps2, exp(i).Length)
                        Dim N2() As Integer = New Integer(0 To N.Length - 1) {}
                        Array.Copy(N, N2, N.Length)
                        ' N2 becomes the variable positions ordered by this term's exponents,
                        ' smallest first.
                        Array.Sort(exps2, N2) 'Es decir, las variables de la cadena

                        Dim max As Integer = CInt(dcm - 1)
                        For e = 0 To max
                            odnZ(i) = odnZ(i) * 200 + (199 - exp(i)(e)) ' primer término
                        Next
                        max = CInt(dcm - 1)
                        For e = 0 To max ' Termino de varsUnion
                            Dim N3 As Integer = Array.IndexOf(varsUnion, varIds(e))
                            ' The variable at ixCero gets the constant tie digit varsUnion.Length
                            ' + 1 in every term, so only the other variables' N2 digits separate
                            ' tied terms.
                            If N3 = ixCero Then
                                odnZ(i) = odnZ(i) * 200 + varsUnion.Length + 1
                            Else
                                odnZ(i) = odnZ(i) * 200 + N2(e)
                            End If
                        Next
                        idcs(i) = i
                    Next

                    ' With bSortMultiVar the term arrays themselves are sorted by ascending key,
                    ' which puts larger leading exponents first; odnZ is copied for each sort
                    ' because Array.Sort reorders its keys.
                    If bSortMultiVar Then
                        'Ordenar los terminos para alcanzar la convergencia al polinomio original
                        Dim valT3(0 To odnZ.Length - 1) As Double
                        Array.Copy(odnZ, valT3, valT3.Length)
                        Array.Sort(valT3, cf)
                        Array.Copy(odnZ, valT3, valT3.Length)
                        Array.Sort(valT3, exp)
                    End If

                    ' i0 is the original position of the term with the largest key.
                    Array.Sort(odnZ, idcs)
                    Dim i0 As Integer = idcs(idcs.Length - 1)

                    ' Without an incoming expsDiff, the selected term's exponents are written into
                    ' a new array over varsUnion. With one, they are subtracted from it and
                    ' clamped at 0, giving the quotient monomial's exponents. E.g. dividend term
                    ' x²y over {x, y} gives {2, 1}, and a divisor term x turns it into {1, 1},
                    ' i.e. x·y.
                    Dim diffSel = False
                    If expsDiff Is Nothing Then
                        ReDim expsDiff(0 To varsUnion.Length - 1)
                    Else
                        diffSel = True
                    End If

                    For e = 0 To exp(i0).Length - 1
                        Dim j = Array.IndexOf(varsUnion, varIds(e))
                        If Not diffSel Then
                            expsDiff(j) = exp(i0)(e)
                        Else
                            expsDiff(j) -= exp(i0)(e)
                            If expsDiff(j) < 0 Then expsDiff(j) = 0
                        End If

                        ' The returned degree is the selected term's total degree.
                        M_v += exp(i0)(e)
                    Next
                    cf_N = New ComplexOld(cf(i0))
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return M_v
    End Function

    '------------------------------------------------------------------------------
    '************ DIVISION DE POLYNOMIOS**************************************************
    '-----------------------------------------------------------------------------
    Overloads Shared Operator /(polyA As PolyOld, polyB As PolyOld) As PolyOld
        ' A divisor without variables reduces to dividing by its first coefficient.
        If polyB.isComplexOld Then
            Return New PolyOld(polyA / polyB.cf(0))
        End If

        Dim Q As New PolyOld(0)

        ' Both have tails: (a + r/d)/(b + s/e) is rewritten as e(ad + r)/(d(be + s)), a quotient
        ' of plain polynomials, and the operator recurses on it.
        If polyA.PolyResto IsNot Nothing AndAlso polyB.PolyResto IsNot Nothing Then

            Dim Pa As New PolyOld(polyA) 'una copia del numerador sin PolyResto
            Pa.PolyResto = Nothing
            Pa.PolyDivisor = Nothing
            Dim Pa_nu As New PolyOld(polyA.PolyResto)
            Dim Pa_dvs As New PolyOld(polyA.PolyDivisor)
            Dim Pb As New PolyOld(polyB) 'una copia del denominador sin PolyResto
            Pb.PolyResto = Nothing
            Pb.PolyDivisor = Nothing
            Dim Pb_nu As New PolyOld(polyB.PolyResto)
            Dim Pb_dvs As New PolyOld(polyB.PolyDivisor)
            Q = Pb_dvs * (Pa * Pa_dvs + Pa_nu) / (Pa_dvs * (Pb * Pb_dvs + Pb_nu))
            Q.opReduceComonExponents()
            Return Q

        ElseIf polyA.PolyResto IsNot Nothing Then

            ' Only the dividend has a tail: (ad + r)/(d·b).
            Dim Pa As New PolyOld(polyA)
            Pa.PolyResto = Nothing
            Pa.PolyDivisor = Nothing
            Dim Pa_nu As New PolyOld(polyA.PolyResto)
            Dim Pa_dvs As New PolyOld(polyA.PolyDivisor)
            Dim Pb As New PolyOld(polyB) 'una copia del denominador sin PolyResto
            Pb.PolyResto = Nothing
            Pb.PolyDivisor = Nothing
            Q = (Pa * Pa_dvs + Pa_nu) / (Pa_dvs * Pb)
            Q.opReduceComonExponents()
            Return Q

        ElseIf polyB.PolyResto IsNot Nothing Then

            ' Only the divisor has a tail: a·e/(be + s).
            Dim Pa As New PolyOld(polyA)
            Dim Pb As New PolyOld(polyB)
            Pb.PolyResto = Nothing
            Pb.PolyDivisor = Nothing
            Dim Pb_nu As New PolyOld(polyB.PolyResto)
            Dim Pb_dvs As New PolyOld(polyB.PolyDivisor)

            Q = Pa * Pb_dvs / (Pb * Pb_dvs + Pb_nu)
            Q.opReduceComonExponents()
            Return Q

        Else
            Try
                '-----------------------------------------------------------------------
                ' POLYNOMIOS
                '-----------------------------------------------------
                Dim varu() As Integer = varUnion(polyA, polyB)
                Dim Pa As New PolyOld(polyA)
                Dim Q_copy As New PolyOld(0)
                Dim cfA_Lead As ComplexOld = Nothing, cfB_Lead As ComplexOld = Nothing
                Dim degA, degB As Integer
                ' j holds the total degree of the previous multi-variable quotient term; 10000
                ' keeps the first pass from failing the growth check.
                Dim j = 10000
                If varu.Length = 1 Then

                    ' Single shared variable: ordinary long division. E.g. (x² + 3x + 2)/(x + 1)
                    ' adds x to Q and leaves 2x + 2 in Pa, then adds 2 and leaves 0. The loop
                    ' stops once Pa's degree falls below polyB's.
                    Do
                        degA = Pa.opDegree1var(cfA_Lead)
                        degB = polyB.opDegree1var(cfB_Lead)

                        If degA < degB Then Exit Do

                        Dim qM As New PolyOld(cfA_Lead / cfB_Lead)
                        Dim nVar = GetPolyomial(polyB.varIds(0))

                        ' The quotient monomial's exponent is the degree gap; with a gap of 0 the
                        ' reduction inside *= drops the variable and leaves a constant.
                        nVar.exp(0)(0) = degA - degB
                        qM *= nVar
                        Q += qM
                        Dim p As PolyOld = qM * polyB
                        ' The product takes the dividend's modulus, so its coefficients are
                        ' reduced before the subtraction.
                        If polyA.dbMod <> 0 Then p.dbModuloInOperations = polyA.dbMod
                        Pa -= p
                    Loop
                    Q_copy = Q

                    ' Pa counts as zero when it has no coefficients, or its first coefficient is
                    ' zero with no rows or a single one-column zero row; otherwise Pa over a copy
                    ' of polyB becomes the tail. Q_copy is the same object as Q, so the tail lands
                    ' on the returned Q.
                    If Pa.cf.Length = 0 OrElse (Pa.cf(0).esCero AndAlso
                    (Pa.exp.Length = 0 OrElse (Pa.exp.Length = 1 AndAlso Pa.exp(0).Length = 1 AndAlso Pa.exp(0)(0) = 0))) Then
                        Q_copy.PolyResto = Nothing
                        Q_copy.PolyDivisor = Nothing
                    Else
                        Q_copy.PolyResto = Pa
                        Q_copy.PolyDivisor = New PolyOld(polyB)
                    End If
                Else
                    ' Several variables: each pass selects a dividend term and a divisor term
                    ' through opDegree and subtracts their monomial quotient times polyB.
                    Do
                        Dim cfA_MV_vars() As Integer = varUnion(Pa, polyB)
                        ' Stops dividing when the variables have nothing in common
                        If cfA_MV_vars.Length = Pa.varIds.Length + polyB.varIds.Length Then
                            Exit Do
                        End If
                        If cfA_MV_vars.Length > 1 Then
                            '' Es necesario que cfA_Lead/cfB_Lead mantengan sus terminos

                            Dim cfA_MV_expsDiff() As Integer = Nothing
                            ' The first call fills cfA_MV_expsDiff with the dividend term's
                            ' exponents and the second subtracts the divisor term's, leaving the
                            ' quotient monomial's exponents; with bSortMultiVar False and a union
                            ' above one variable neither call reorders terms.
                            degA = Pa.opDegree(cfA_Lead, cfA_MV_vars, cfA_MV_expsDiff, False)
                            degB = polyB.opDegree(cfB_Lead, cfA_MV_vars, cfA_MV_expsDiff, False)
                            ' Stops dividing when the divisor degree exceeds the dividend degree
                            If degA < degB Then
                                Exit Do
                            End If
                            Dim PolyNumerMult As New PolyOld(cfA_Lead / cfB_Lead)
                            Dim nV As New PolyOld(1)
                            ' nV is the monomial 1 over the whole union with the computed
                            ' exponents; variables with exponent 0 are dropped by the reduction
                            ' inside *=.
                            nV.varIds = New Integer(0 To cfA_MV_vars.Length - 1) {}
                            Array.Copy(cfA_MV_vars, nV.varIds, cfA_MV_vars.Length)


                            nV.exp = New Integer(0)() {}
                            nV.exp(0) = New Integer(0 To cfA_MV_expsDiff.Length - 1) {} 'Las dimensiones de exp tienen que copiarse
                            Array.Copy(cfA_MV_expsDiff, nV.exp(0), cfA_MV_expsDiff.Length)
                            PolyNumerMult *= nV
                            Dim qTerm As PolyOld = PolyNumerMult

                            Dim cfT_Lead As ComplexOld = Nothing
                            ' degT, the quotient term's total degree, is compared with the
                            ' previous pass's value in j.
                            Dim degT As Integer = qTerm.opDegree(cfT_Lead, qTerm.varIds, Nothing)
                            Q += PolyNumerMult
                            Dim PProduct As PolyOld = PolyNumerMult * polyB
                            Dim PaAntiguo As New PolyOld(Pa)
                            Pa -= PProduct

                            ' If the quotient term's degree rose above the previous one and the
                            ' subtraction left Pa with more terms than before, Pa is restored and
                            ' the loop ends with it as remainder.
                            If degT > j AndAlso Pa.cf.Length > PaAntiguo.cf.Length Then
                                Pa = PaAntiguo
                                Exit Do
                            Else
                                j = degT
                            End If
                        Else
                            ' The union has shrunk to one variable, so the division goes through
                            ' the single-variable path, and its quotient, which may carry a tail,
                            ' is added to Q.
                            Dim qPart As PolyOld = Pa / polyB
                            Q += qPart
                            Dim prd As PolyOld = qPart * polyB
                            Pa -= prd
                        End If
                    Loop While Pa.isComplexOld OrElse Not Pa.cf(0).esCero

                    ' The loop above repeats while Pa is constant or has a non-zero first
                    ' coefficient, and a constant Pa then leaves through the shared-variable test;
                    ' the remainder is handled as in the single-variable case.
                    Q_copy = Q
                    If Pa.cf.Length = 0 OrElse (Pa.cf(0).esCero AndAlso
                    (Pa.exp.Length = 0 OrElse (Pa.exp.Length = 1 AndAlso Pa.exp(0).Length = 1 AndAlso Pa.exp(0)(0) = 0))) Then
                        Q_copy.PolyResto = Nothing
                        Q_copy.PolyDivisor = Nothing
                    Else
                        Q_copy.PolyResto = Pa
                        Q_copy.PolyDivisor = New PolyOld(polyB)
                    End If

                End If

            Catch ex As Exception
                Throw ex
            End Try
        End If

        Return Q
    End Operator
    ''' <summary>
    '''The union of vars from polyA and polyB
    ''' </summary>
    ''' <param name="polyA"></param>
    ''' <param name="polyB"></param>
    ''' <returns></returns>
    Shared Function varUnion(ByVal polyA As PolyOld, ByVal polyB As PolyOld) As Integer()

        ' polyA's ids come first in their order, then polyB's ids not yet present, e.g. {0, 2} and
        ' {2, 1} give {0, 2, 1}; when neither has variables the result is the one-element array
        ' {0}, not an empty one.
        Dim varsu() As Integer = {}

        Try
            Dim lenA As Integer = polyA.varIds.Length
            Dim lenP As Integer

            If polyA.varIds.Length <> 0 Then
                ReDim varsu(0 To lenA - 1)
                Array.Copy(polyA.varIds, varsu, lenA)
                For i As Integer = 0 To polyB.varIds.Length - 1
                    ' The search covers the ids added so far, so an id repeated in polyB is added
                    ' once.
                    lenP = Array.IndexOf(varsu, polyB.varIds(i), 0, lenA)
                    If lenP = -1 Then
                        ReDim Preserve varsu(0 To lenA)
                        varsu(lenA) = polyB.varIds(i)
                        lenA += 1
                    End If
                Next
            ElseIf polyB.varIds.Length <> 0 Then
                ReDim varsu(0 To polyB.varIds.Length - 1)
                Array.Copy(polyB.varIds, varsu, varsu.Length)
            Else
                ReDim varsu(0 To 0)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return varsu
    End Function
    '----------------------------------------------------
    '----------------normalizar los polynomiales-------------
    '--------------------------------------------------------
    Shared Function opNormalize(ByVal polyA As PolyOld) As PolyOld
        ' Divides a copy's coefficients by the coefficient opDegree selects, so that term's
        ' coefficient becomes 1; for a single variable opDegree also sorts the copy's terms by
        ' descending degree.
        Dim p As New PolyOld(polyA)
        Dim j As Integer
        Try

            Dim cf_N As ComplexOld = Nothing
            p.opDegree(cf_N, p.varIds, Nothing)
            ' With no selected coefficient (no variables, or every term of degree 0) cf(0) is
            ' used, or 1 when cf(0) is zero, which skips the division.
            If cf_N Is Nothing Then cf_N = If(p.cf(0).esCero, New ComplexOld(1), New ComplexOld(p.cf(0)))
            If cf_N.Re <> 1 OrElse cf_N.Im <> 0 Then
                For j = 0 To p.cf.Length - 1
                    p.cf(j) /= cf_N
                Next
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return p
    End Function

    '----------------------------------------------------------------
    '----Escalar de los Coeficientes y EXPONENTES COMUNES --------------
    '------------------Corrige el valor de la suma de coeficientes------------------------------------
    '------con numero de similares------------------------------------------
    '-----------------------------------------------------------------
    Sub opReduceComonExponents()
        Try
            ' ix2(j) = i + 1 marks term j as a duplicate of the earlier term i; 0 means unmarked,
            ' hence the +1 offset for index 0. Rows are compared position by position over row i's
            ' length.
            Dim ix2(0 To exp.Length - 1) As Integer
            'Reduce el número de sumandos por exponentes comunes
            If exp.Length > 1 Then
                Dim rd As Boolean = False
                For i As Integer = 0 To exp.Length - 1
                    If ix2(i) = 0 Then
                        For j As Integer = i + 1 To exp.Length - 1

                            If ix2(j) = 0 Then
                                Dim c As Integer
                                For c = 0 To exp(i).Length - 1

                                    If exp(i)(c) <> exp(j)(c) Then Exit For

                                Next
                                If c >= exp(i).Length Then
                                    ix2(j) = i + 1

                                    rd = True
                                End If
                            End If
                        Next
                    End If
                Next

                If rd Then
                    ' Copy cf
                    For j As Integer = ix2.Length - 1 To 0 Step -1
                        If ix2(j) <> 0 Then

                            cf(ix2(j) - 1) += cf(j)

                            For k As Integer = j To exp.Length - 2
                                cf(k) = cf(k + 1)
                                exp(k) = exp(k + 1)
                            Next

                            ReDim Preserve cf(0 To cf.Length - 2)
                            ReDim Preserve exp(0 To exp.Length - 2)
                            ReDim Preserve ix2(0 To cf.Length - 1)
                        End If
                    Next
                End If

                ' ix2(0) is never marked and survives the shrinking, so this test passes whenever
                ' the block runs; zero-coefficient terms are then removed from the end. The block
                ' needs more than one term, so a lone zero term stays.
                If ix2.Length = 0 OrElse Array.IndexOf(ix2, 0) > -1 Then  ' Eliminar terminos con coeficiente cero
                    For i As Integer = cf.Length - 1 To 0 Step -1
                        If cf(i).esCero Then
                            For k As Integer = i To exp.Length - 2
                                cf(k) = cf(k + 1)
                                exp(k) = exp(k + 1)
                            Next

                            ReDim Preserve cf(0 To cf.Length - 2)
                            ReDim Preserve exp(0 To exp.Length - 2)
                            ReDim Preserve ix2(0 To cf.Length - 1)
                        End If
                    Next
                End If
            End If

            '----------------------------------------------------------------
            '--cero multiplicador-----------------------------------------
            '----------------------------------------------------------------
            For i As Integer = varIds.Length - 1 To 0 Step -1
                ' Variables with exponent 0 in every term are removed, last first so removals
                ' don't shift unvisited columns; each row loses that column and varIds that id.
                ' With no terms every variable counts as unused and varIds is emptied, and the
                ' dummy id 0 opSumaResta adds for two constants disappears here.
                Dim j As Integer
                For j = 0 To exp.Length - 1                    'variable con exponente 0 en todos los terminos
                    If exp(j)(i) <> 0 Then Exit For
                Next
                If j = exp.Length Then

                    For j = 0 To exp.Length - 1
                        If i + 1 < exp(j).Length Then
                            Array.Copy(exp(j), i + 1, exp(j), i, exp(j).Length - i - 1)
                        End If
                        ReDim Preserve exp(j)(0 To exp(j).Length - 2)
                    Next
                    If exp.Length > 0 Then
                        If i + 1 < varIds.Length Then
                            Array.Copy(varIds, i + 1, varIds, i, varIds.Length - i - 1)
                        End If
                        ReDim Preserve varIds(0 To varIds.Length - 2)
                    Else
                        varIds = New Integer() {}
                    End If
                End If
            Next
            '*****************************************************************
            ' REDUCCION DE COEFICIENTES
            '*****************************************************************
            If dbMod <> 0 Then
                ' Real parts are reduced into [0, dbMod) in place; imaginary parts are left as
                ' they are.
                For i As Integer = 0 To cf.Length - 1
                    cf(i).Re = cf(i).Re Mod dbMod
                    Do While cf(i).Re < 0
                        cf(i).Re += dbMod
                    Loop
                Next
            End If

            '**********************************************************
            '   SUPRESION DEL DIVIDENDO RESTO
            '*********************************************************
            If PolyResto IsNot Nothing Then

                ' A tail over the constant 1 is added into the main part and cleared; the sum
                ' re-enters this method on a tail-free copy, so the recursion ends.
                If PolyDivisor.isComplexOld AndAlso
                    PolyDivisor.cf(0).Im = 0 AndAlso PolyDivisor.cf(0).Re = 1 Then
                    Dim p As New PolyOld(Me)
                    p.PolyResto = Nothing
                    p.PolyDivisor = Nothing
                    p += PolyResto
                    copyToThis(p)
                    PolyResto = Nothing 'La suma, llama opReduceComon..., no es infinita
                    PolyDivisor = Nothing
                Else
                    ' Otherwise the tail is divided out: a constant quotient, or one with a
                    ' non-zero first coefficient, is added to a tail-free copy, and copyToThis
                    ' takes that sum with the division's remainder as its tail. Any other quotient
                    ' leaves the tail unchanged.
                    Dim p_rato As PolyOld = PolyResto / PolyDivisor
                    If p_rato.isComplexOld OrElse Not p_rato.cf(0).esCero Then
                        Dim pQ As New PolyOld(Me)
                        pQ.PolyResto = Nothing
                        pQ.PolyDivisor = Nothing
                        pQ += p_rato
                        copyToThis(pQ)          ' La división puede hacer que aparezcan los dos miembros
                    End If
                End If
            End If

            ' An empty coefficient list, left when every zero term was removed, becomes the single
            ' coefficient 0 so cf(0) stays valid for callers.
            If cf.Length = 0 Then
                ReDim cf(0 To 0)
                cf(0) = New ComplexOld(0)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub


    '----------------POTENCIAS------------------------

    Overloads Shared Operator ^(polyA As PolyOld, polyB As PolyOld) As PolyOld
        ' Both operands constant: delegates to the ^ of their first coefficients.
        If polyA.varIds.Length + polyB.varIds.Length = 0 Then
            Return New PolyOld(polyA.cf(0) ^ polyB.cf(0))
        End If

        Dim p As New PolyOld(polyA)
        Try
            ' Otherwise the exponent must be constant, real and whole with magnitude at most 100;
            ' each failed check raises its own exception.
            If polyB.varIds.Length = 0 Then

                ' ((a + b*C) ^ b) = (a + b*C)*.....*(a + b*C)
                Dim exp As ComplexOld = polyB.cf(0)
                If exp.Im = 0 Then
                    If exp.Re = Math.Floor(exp.Re) Then
                        Dim j As Integer
                        ' A real part outside the Integer range makes CInt raise an overflow
                        ' before the magnitude check.
                        Dim i = CInt(exp.Re)
                        If Math.Abs(i) > 100 Then
                            Throw New Exception(Msg.msg(1007, Nothing, True, "en"))
                        End If

                        ' n > 0 multiplies the copy n - 1 more times, e.g. n = 3 gives (p·p)·p; n
                        ' = 0 gives 1; n < 0 divides 1 by polyA |n| times, so the result can carry
                        ' a tail.
                        If i > 0 Then                   'mult
                            For j = 2 To i
                                p *= polyA
                            Next     ' polynomial multiplications
                        ElseIf i = 0 Then
                            p = New PolyOld(1)
                        Else
                            p = New PolyOld(1)
                            For j = 1 To -i
                                p /= polyA
                            Next    ' polynomial divisions
                        End If
                    Else
                        Throw New Exception(Msg.msg(1009, Nothing, True, "en"))
                    End If
                Else
                    Throw New Exception(Msg.msg(1008, Nothing, True, "en"))
                End If
            Else    'Polynomial en exponente
                Throw New Exception(Msg.msg(1010, Nothing, True, "en"))
            End If
        Catch ex As Exception
            Throw ex
        End Try

        Return p
    End Operator

    '------------------------------------------------------------------
    '----------------EVALUAR-------------------------------------------
    '-------------------------------------------------------------
    Function evalCjo(x As ComplexOld) As ComplexOld
        Dim m As ComplexOld
        Try
            ' Horner-style evaluation for one variable with terms in descending exponent order:
            ' between terms the accumulator is multiplied by x once per unit of exponent drop, and
            ' the last exponent is applied at the end. E.g. 2x² + 3x: m = 2, times x gives 2x,
            ' plus 3, times x gives 2x² + 3x.
            m = New ComplexOld(cf(0))
            ' A polynomial without variables starts at exponent 0, so a single-coefficient
            ' constant evaluates to that coefficient.
            Dim eva As Integer = If(varIds.Length = 0, 0, exp(0)(varIds.Length - 1))
            Dim eva_1 As Integer = eva
            Dim j As Integer
            For j = 1 To cf.Length - 1
                eva_1 = exp(j)(0)
                Do While eva > eva_1
                    m *= x
                    eva -= 1
                Loop
                m += cf(j)
            Next
            Do While eva_1 > 0
                m *= x
                eva_1 -= 1
            Loop
            ' A tail adds r(x)/d(x), each evaluated recursively.
            If PolyResto IsNot Nothing Then
                Dim r As ComplexOld = PolyResto.evalCjo(x)
                Dim d As ComplexOld = PolyDivisor.evalCjo(x)
                m += r / d
            End If

        Catch ex As Exception
            Throw ex
        End Try
        Return m
    End Function

    ''' <summary>
    ''' Multiplies the whole value by the divisor: a + r/d becomes a·d + r, e.g. x + 1/x becomes x²
    ''' + 1; without a tail nothing changes.
    ''' </summary>
    Sub multByPolyDivisor()
        If PolyResto Is Nothing Then Exit Sub
        Dim p As New PolyOld(Me)
        p.PolyResto = Nothing
        p.PolyDivisor = Nothing
        p *= PolyDivisor
        p += PolyResto
        copyToThis(p)
    End Sub
    ''' <summary>
    ''' True when no variables occur in the main part and, with a tail, in its numerator and
    ''' divisor; a tail made of constants still counts as a number.
    ''' </summary>
    Function isComplexOld() As Boolean
        If PolyResto Is Nothing Then
            If varIds.Length = 0 Then Return True Else Return False
        Else
            If varIds.Length + PolyResto.varIds.Length + PolyDivisor.varIds.Length > 0 Then Return False
            Return True
        End If
    End Function
    ''' <summary>
    ''' Constants and single-variable polynomials give False. With a tail, a main part and numerator
    ''' both without variables are checked first, because varUnion would return {0} for them.
    ''' Otherwise two or more union variables, or a divisor variable outside the union, give True.
    ''' </summary>
    Function IsMultiVar() As Boolean
        If Not Me.isComplexOld() Then
            If PolyResto Is Nothing Then
                If Me.varIds.Length < 2 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Dim vars() As Integer = varUnion(Me, PolyResto)
                If Me.varIds.Length + PolyResto.varIds.Length = 0 Then Return Me.PolyDivisor.varIds.Length > 1
                If vars.Length > 1 Then Return True
                If Me.PolyDivisor.varIds.Length > 1 OrElse (Me.PolyDivisor.varIds.Length = 1 AndAlso Array.IndexOf(vars, Me.PolyDivisor.varIds(0)) = -1) Then Return True
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Returns the internal varIds array itself, so changes made through it alter this polynomial.
    ''' </summary>
    Public ReadOnly Property var As Integer()
        Get
            Return varIds
        End Get
    End Property
    '-----------------------------------------------------------
    '---- IMPRESION en PANTALLA-----------------------------------------
    '--------------------------------------------
    Public ReadOnly Property toStringPoly As Object
        Get
            Return toStrPoly()
        End Get
    End Property

    '-----------------------------------------------------------
    '---- IMPRESION en PANTALLA-----------------------------------------
    '--------------------------------------------
    Public Function toStrPoly(Optional sVars() As String = Nothing) As String
        Dim s As String = ""

        Try

            Dim i As Integer, j As Integer

            Dim cmplx As ComplexOld = Nothing
            ' opDegree with bSortMultiVar True reorders this polynomial's own cf and exp, highest
            ' exponents first, so printing changes the term order.
            opDegree(cmplx, Me.varIds, Nothing, True)

            '***********************
            'Impresión de variables con su exponente
            '***********************
            For i = 0 To cf.Length - 1
                '***********************
                'Impresión de coeficientes
                '***********************
                Dim s_copy As String = cf(i).ToString()
                '*************************************
                'SELECCION DE VARIABLES Y EXPONENTES
                '************************************
                If i < exp.Length Then
                    For j = 0 To exp(i).Length - 1
                        Dim varP As String = "" 'Parte de variables del polynomial
                        Dim exp_ As Integer = Me.exp(i)(j) 'exponente de la variable: a^exp_
                        If exp_ >= 1 Then  ' solo con exponentes positivos
                            Dim nV_j As Integer = -1
                            ' Names come from sVars indexed by variable id when available,
                            ' otherwise letters from A up, so id 0 prints A and id 2 prints C.
                            If j < varIds.Length Then nV_j = varIds(j) 'numero de variable j=0, nV=1, Ej: a, j+1=> nv+1=b, ..

                            If sVars IsNot Nothing AndAlso nV_j <> -1 AndAlso nV_j < sVars.Length Then
                                varP += sVars(nV_j)
                            Else
                                varP += Chr(65 + nV_j)
                            End If

                            If exp_ > 1 Then varP += "^" + exp_.ToString  'caso exp_=1 -->no pone ^1
                            ' A coefficient of 1 or -1 is replaced by the variable part and later
                            ' variables are joined with *, e.g. coefficient -1 with exponents 2
                            ' and 1 on ids 0 and 1 prints -A^2*B; exponent 1 prints no ^1.
                            If s_copy = "1" AndAlso Len(varP) Then
                                s_copy = varP
                            ElseIf s_copy = "-1" AndAlso Len(varP) Then
                                s_copy = "-" + varP
                            ElseIf Len(varP) Then
                                s_copy += "*" + varP
                            End If

                        End If
                    Next
                End If
                ' Terms are joined with +; a following negative coefficient yields +-, which the
                ' final Replace turns into -.
                s += s_copy
                s_copy = ""
                If i < cf.Length - 1 Then s += "+"
            Next
            '**************************************
            '--Los factores del dividendo------------
            '*********************************
            If Not PolyResto Is Nothing Then
                Dim pe_copy As String = PolyResto.toStrPoly(sVars)
                ' A tail prints as numerator/divisor and a numerator of 0 is omitted; the
                ' numerator gets parentheses if, ignoring a leading minus, it contains + or -.
                If pe_copy <> "0" AndAlso PolyDivisor IsNot Nothing Then
                    Dim PEol As Integer = PolyResto.varIds.Length
                    Dim PDol As Integer = PolyDivisor.varIds.Length
                    Dim Pe_strPa As String = IIf(pe_copy(0) = "-", Mid(pe_copy, 2), pe_copy)
                    If Text.RegularExpressions.Regex.IsMatch(Pe_strPa, "[-+]") Then pe_copy = "(" + pe_copy + ")"
                    Dim Pd_copy As String = PolyDivisor.toStrPoly(sVars)
                    ' The divisor gets parentheses when both SY checks reject its text and,
                    ' ignoring a leading minus, it contains +, - or *.
                    If Not SY.isNum(Pd_copy) AndAlso Not SY.isVariable(Pd_copy) Then
                        Dim Pd_strPa As String = IIf(Pd_copy(0) = "-", Mid(Pd_copy, 2), Pd_copy)
                        If Text.RegularExpressions.Regex.IsMatch(Pd_strPa, "[-+*]") Then Pd_copy = "(" + Pd_copy + ")"
                    End If

                    pe_copy += "/" + Pd_copy

                    ' A main part of 0 is dropped, so 0 plus A/B prints as A/B and 0 plus -A/B
                    ' prints as -A/B.
                    If pe_copy(0) = "-" Then s += pe_copy Else s += "+" + pe_copy
                    If Left(s, 2) = "0+" Then s = Mid(s, 3)
                    If Left(s, 2) = "0-" Then s = Mid(s, 2)

                End If
            End If

            '********************************
            ' '+-'-->'-'
            '*********************************
            s = Replace(s, "+-", "-")
        Catch ex As Exception
            Throw ex
        End Try
        Return s
    End Function

End Class
End Namespace
