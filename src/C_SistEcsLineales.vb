' Builds and solves a complex linear system A·x = b at one frequency, where matrix cells and
' right-hand terms are RPN expressions. The constructor stores the symbolic system and gathers the
' C and L components of vRLC(curCirc). GaussPivotTotalCjoMates6 evaluates each cell at angular
' frequency 2π·Fr. For cells that reference s2p, s3p or s4p components, it substitutes tabulated S
' values, Zo and w. It then runs Gaussian elimination with full pivoting, tracked through row and
' column permutation arrays, and back substitution writes the unknowns into ret in nomVars order.
' Static per-component caches keep the last frequency-sample position between calls on the same
' instance.
Imports WinDipoles.Windipoles
Namespace WinDipoles
Public Class C_SistEcsLineales
    ' subíndice2D:  A2
    Public nomVars() As Integer
    ''' <summary>
    ''' Identity permutation 0..100 that seeds the row and column permutations; a system with more
    ''' than 101 unknowns makes the Array.Copy in the solver throw.
    ''' </summary>
    Dim rows1() As Integer
    ''' <summary>
    ''' Symbolic coefficient matrix and right-hand side; a Nothing entry in either counts as zero
    ''' when evaluated.
    ''' </summary>
    Dim A2(,) As RPN
    Dim b2() As RPN
    Dim nomsvRLC() As String
    ''' <summary>
    ''' Parallel to nomsvRLC: iRLC(k) is the index in vRLC(curCirc) of the C or L component whose
    ''' name is nomsvRLC(k).
    ''' </summary>
    Dim iRLC() As Integer
    Dim nID As Integer = 0
    Dim valsf2() As RPN
    Dim rowsf2() As Integer
    Dim A2cpy(,) As ComplexOld
    Private Shared us As New System.Globalization.CultureInfo("en-US", False)
    Public Sub New(ByVal nomVars() As Integer, _
                   ByVal A(,) As RPN, ByVal b2() As RPN)
        Me.nomVars = nomVars
        A2 = A
        Me.b2 = b2
        ReDim rows1(100)
        For i = 0 To rows1.Length - 1
            rows1(i) = i
        Next

        ' carga variables RLC permitidas C o  L
        ReDim nomsvRLC(-1) : ReDim iRLC(-1)
        For n = 0 To vRLC(curCirc).Length - 1
            With vRLC(curCirc)(n)
                If .tipo = enum_RLC.C OrElse .tipo = enum_RLC.L Then
                    Dim ln = iRLC.Length
                    ' Both arrays grow together by one slot, so a given position always refers to
                    ' the same component.
                    ReDim Preserve iRLC(ln), nomsvRLC(ln)
                    iRLC(ln) = n

                    nomsvRLC(ln) = .name
                End If
            End With
        Next n
    End Sub

    ''' <summary>
    ''' Solves the system at frequency Fr. On return, ret.valsCjo holds one complex value per entry
    ''' of nomVars, in nomVars order, and ret.nomVars holds a copy of nomVars. Any failure is logged
    ''' with Fr and rethrown.
    ''' </summary>
    Public Sub GaussPivotTotalCjoMates6(ByVal Fr As Double, ByRef ret As C_SEL_ret)
        Dim n, i, j As Integer
        Dim puesto_j_EnBase As Boolean = False
        ' n variables n+1 ecuaciones
        ReDim Preserve b2(nomVars.Length - 1)
        Dim valsep2(b2.Length - 1) As ComplexOld '(-1)
        Dim valsf2(b2.Length - 1)() As ComplexOld '(-1)(-1)
        Dim cjo0 = New ComplexOld(0)
        ' Frequencies below 1 are clamped to 1, so w is at least 2π.
        If Fr < 1 Then Fr = 1
        Dim vsc() As ComplexOld = Nothing
        Try
            vsc = {New ComplexOld(2 * Math.PI * Fr)}
        Catch ex As Exception
            dlg_Log.logfile(ex, String.Format("Fr{0}", Fr))
        End Try
        ' Published before evaluation, so cells whose only variable is w are evaluated with 2π·Fr
        ' as their single variable value.
        RPN.vVarsCjos = vsc

        ' Static locals of an instance method persist across calls per instance; these arrays are
        ' indexed by component index in1, which must lie in 0..99.
        Static iMin(99) As Integer
        Static s2p(99) As C_S2P
        Static nVarsS2P(99)() As String
        Static vcjoS2P() As ComplexOld = New ComplexOld() {}
        Try
            Dim rows1Cpy(b2.Length - 1) As Integer, cols1Cpy(b2.Length - 1) As Integer
            Array.Copy(rows1, rows1Cpy, rows1Cpy.Length)
            Array.Copy(rows1, cols1Cpy, rows1Cpy.Length)
            ' evalúa celdas
            For i = 0 To b2.Length - 1
                ReDim Preserve valsf2(i)(b2.Length - 1)
                For j = 0 To b2.Length - 1
                    If A2(i, j) Is Nothing Then
                        valsf2(i)(j) = cjo0
                    ElseIf A2(i, j).vars.Length = 1 AndAlso A2(i, j).vars(0) <> "w" OrElse
                    A2(i, j).vars.Length > 1 Then
                        ' Any variable other than a lone w marks an S-parameter cell. The first
                        ' variable not starting with _Zo carries the component index in its fifth
                        ' and sixth characters.
                        Dim k = 0
                        Dim snvs As New System.Text.StringBuilder(10)
                        snvs.Append(A2(i, j).vars(k))
                        While Mid(A2(i, j).vars(k), 1, 3) = "_Zo"
                            k += 1
                        End While
                        ' procesa símbolo _Zo(n)_xx ó _Zo(nn)_xx n=i1, nn=i2i1
                        Dim in1 = Integer.Parse(Mid(A2(i, j).vars(k), 5, 2))

                        Dim inn = String.Format("{0:00}", in1)

                        ' inicialización puntero curva s2p en 1ª llamada:
                        ' nuevo objeto s2p posición no anterior nula
                        If s2p(in1) Is Nothing Then
                            ' The first time a component index is seen, its vRLC(curCirc) entry is
                            ' cached; later calls on this instance reuse that entry.
                            s2p(in1) = vRLC(curCirc)(in1)
                        End If
                        Dim nPsti As Integer
                        ' Symbol tables list all S names row by row, then _Zo, then w; their
                        ' length sets vcjo's size. Any other tipo2 leaves the table Nothing, so
                        ' the next line throws into the outer handler.
                        Select Case s2p(in1).tipo2
                            Case enum_RLC.s2p
                                If nVarsS2P(in1) Is Nothing Then
                                    ' inicialización vector símbolos scattering
                                    nVarsS2P(in1) =
                                        {"_S11", "_S12", "_S21",
                                         "_S22", "_Zo", "w"}
                                    nPsti = 2
                                End If
                            Case enum_RLC.s3p
                                If nVarsS2P(in1) Is Nothing Then
                                    ' inicialización vector símbolos scattering
                                    nVarsS2P(in1) =
                                        {"_S11", "_S12", "_S13",
                                         "_S21", "_S22", "_S23",
                                         "_S31", "_S32", "_S33",
                                         "_Zo", "w"}
                                    nPsti = 3
                                End If
                            Case enum_RLC.s4p
                                If nVarsS2P(in1) Is Nothing Then
                                    ' inicialización vector símbolos scattering
                                    nVarsS2P(in1) =
                                        {"_S11", "_S12", "_S13", "_S14",
                                         "_S21", "_S22", "_S23", "_S24",
                                         "_S31", "_S32", "_S33", "_S34",
                                         "_S41", "_S42", "_S43", "_S44",
                                         "_Zo", "w"}
                                    nPsti = 4
                                End If
                        End Select
                        Dim vcjo(nVarsS2P(in1).Length - 1) As ComplexOld
                        Dim frDips = s2p(in1).fr(iMin(in1))
                        Dim cambió_de_iMin As Boolean = False
                        ' debe reajustar iMin pq upGraph 
                        ' saltó algunas Fr,
                        ' --> no son coherentes con almacenadas en iMin
                        If iMin(in1) > 1 AndAlso
                        s2p(in1).fr(iMin(in1) - 2) > Fr Then
                            iMin(in1) = 0
                            cambió_de_iMin = True
                        End If
                        ' stepFr actualiza iMin si procede
                        While Fr > frDips AndAlso
                        iMin(in1) < s2p(in1).fr.Length - 1
                            iMin(in1) += 1
                            frDips = s2p(in1).fr(iMin(in1))
                            cambió_de_iMin = True
                        End While
                        Dim i2i1 As Integer
                        ' si es nueva Fr, ó la 1ª vez Fr=-3
                        If True OrElse cambió_de_iMin Then
                            i2i1 = iMin(in1) ' imin en 1er caso de interpolación 
                            ' Copies the chosen sample's S values into the leading slots of vcjo,
                            ' which match the S names of the symbol table.
                            Array.Copy(s2p(in1).S(i2i1), vcjo,
                                s2p(in1).S(i2i1).Length)
                            vcjoS2P = vcjo
                        Else
                            vcjo = vcjoS2P
                        End If

                        ' The last two slots hold Zo and the angular frequency, matching the _Zo
                        ' and w tail of the symbol table.
                        vcjo(vcjo.Length - 2) = s2p(in1).ZoCjo
                        vcjo(vcjo.Length - 1) = vsc(0)

                        ' Resizes vsc so slot k carries the value of A2(i,j).vars(k) during this
                        ' cell's evaluation.
                        ReDim Preserve vsc(A2(i, j).vars.Length - 1)
                        Dim in_w = Array.IndexOf(A2(i, j).vars, "w")
                        Dim vnoms() As String = nVarsS2P(in1)
                        For k = 0 To A2(i, j).vars.Length - 1
                            Dim m = A2(i, j).vars(k).Length
                            ' Each variable name minus its last two characters is looked up in the
                            ' symbol table; an unknown name yields -1 and the indexing throws.
                            Dim io = Array.IndexOf(vnoms,
                                Strings.Left(A2(i, j).vars(k), m - 2))
                            vsc(k) = vcjo(io)
                        Next k

                        RPN.vVarsCjos = vsc

                        valsf2(i)(j) = A2(i, j).eval
                        ' Restores the single w value so the following plain cells evaluate as
                        ' before.
                        vsc = {vcjo(vcjo.Length - 1)} : RPN.vVarsCjos = vsc
                    Else
                        valsf2(i)(j) = A2(i, j).eval
                    End If
                    If b2(i) Is Nothing Then
                        valsep2(i) = cjo0
                    Else
                        valsep2(i) = b2(i).eval
                    End If
                    rows1Cpy(i) = i
                    cols1Cpy(i) = i
                Next j
            Next i
            Try
                ' Logical row r of the working matrix is valsf2(rows1Cpy(r)) and logical column c
                ' is cols1Cpy(c); pivoting swaps these entries instead of moving data.
                For i = 0 To rows1Cpy.Length - 1
                    rows1Cpy(i) = i
                    cols1Cpy(i) = i
                Next
                ' recorre A0(n-1,n-1)...a h=k
                For k = 0 To valsf2.Length - 2
                    ' busca elemento maxabs(A(r,s) r,s>=k
                    Dim r = k, s = k
                    ' Full pivoting: scans the remaining submatrix (rows and columns ≥ k) for the
                    ' entry with the largest opNorm. For A = [[1,2],[3,4]], the 4 wins at k = 0,
                    ' giving rows {1,0} and cols {1,0}.
                    Dim maxel = valsf2(rows1Cpy(r))(cols1Cpy(s)).opNorm
                    For m = k To valsep2.Length - 1
                        For l = k To valsep2.Length - 1
                            If maxel <
                            valsf2(rows1Cpy(m))(cols1Cpy(l)).opNorm Then
                                r = m : s = l
                                maxel =
                                valsf2(rows1Cpy(m))(cols1Cpy(l)).opNorm
                            End If
                        Next l
                    Next m
                    If r <> k Then
                        Dim x = rows1Cpy(r)
                        rows1Cpy(r) = rows1Cpy(k)
                        rows1Cpy(k) = x
                    End If
                    If s <> k Then
                        Dim y = cols1Cpy(s)
                        cols1Cpy(s) = cols1Cpy(k)
                        cols1Cpy(k) = y
                    End If
                    ' escalones A-> A - piv*elem
                    For m = k + 1 To valsf2.Length - 1
                        Dim Aik = valsf2(rows1Cpy(m))(cols1Cpy(k))
                        ' A zero pivot leaves the rows below unchanged apart from clearing their
                        ' column-k entry, and the next k continues.
                        If valsf2(rows1Cpy(k))(cols1Cpy(k)).esCero Then
                            valsf2(rows1Cpy(m))(cols1Cpy(k)) = cjo0
                            Continue For
                        End If
                        ' Row m becomes row m − piv·row k, with piv = A(m,k)/A(k,k). In the
                        ' example, piv = 2/4 = 0.5, so A(0,0) = 1 − 3·0.5 = −0.5 and b(0) = 5 −
                        ' 6·0.5 = 2.
                        Dim piv As ComplexOld = Aik /
                            valsf2(rows1Cpy(k))(cols1Cpy(k))
                        If piv.esCero Then
                            valsf2(rows1Cpy(m))(cols1Cpy(k)) = cjo0
                            Continue For
                        End If
                        ' Only columns right of k are updated, because the column-k entry is set
                        ' to zero directly afterwards.
                        For n3 = k + 1 To valsf2.Length - 1
                            valsf2(rows1Cpy(m))(cols1Cpy(n3)) =
                                valsf2(rows1Cpy(m))(cols1Cpy(n3)) -
                                    valsf2(rows1Cpy(k))(cols1Cpy(n3)) * piv
                        Next n3
                        valsep2(rows1Cpy(m)) =
                            valsep2(rows1Cpy(m)) -
                                valsep2(rows1Cpy(k)) * piv
                        ' por fil valsf2(rows1Cpy(m))(cols1Cpy(k)) --> 0
                        valsf2(rows1Cpy(m))(cols1Cpy(k)) = cjo0
                    Next m
                Next k

                ' sustitución regresiva
                Dim i3(valsep2.Length - 1) As Integer

                ' ret arrays are reallocated only when too short, so a ret reused across calls
                ' keeps its arrays.
                If ret.valsCjo.Length < valsep2.Length Then
                    ReDim ret.valsCjo(valsep2.Length - 1)
                    ReDim ret.nomVars(nomVars.Length - 1)
                End If
                For n2 = valsep2.Length - 1 To 0 Step -1
                    ret.valsCjo(n2) = New ComplexOld(0)
                Next
                ' x(i) = (b − Σ U(i,j)·x(j) for j > i) / U(i,i) on logical indices; a zero
                ' diagonal gives 0. In the example, x(1) = 2/−0.5 = −4 and x(0) = (6 − 3·(−4))/4 =
                ' 4.5.
                For i = valsep2.Length - 1 To 0 Step -1
                    ret.valsCjo(i) = New ComplexOld(valsep2(rows1Cpy(i)))
                    For j = valsep2.Length - 1 To i + 1 Step -1
                        Dim cjo = valsf2(rows1Cpy(i))(cols1Cpy(j))
                        If cjo.esCero Then Continue For
                        ret.valsCjo(i) =
                            ret.valsCjo(i) - cjo * ret.valsCjo(j)

                    Next j
                    If Not valsf2(rows1Cpy(i))(cols1Cpy(i)).esCero Then _
                        ret.valsCjo(i) =
                            ret.valsCjo(i) / valsf2(rows1Cpy(i))(cols1Cpy(i)) _
                    Else _
                        ret.valsCjo(i) = cjo0
                    ' Logical column i holds the unknown nomVars(cols1Cpy(i)); in the example,
                    ' x(1) = −4 belongs to unknown 0 and x(0) = 4.5 to unknown 1.
                    ret.nomVars(i) = nomVars(cols1Cpy(i))
                Next i
                ' invV son los valores de ret.valscjo colocando el orden de nomnovars
                ' vcjos son los valores del vector columna de incógnitas de 
                ' A2 ·v = b2
                Dim vcjos(valsep2.Length - 1) As ComplexOld
                ' Reorders the results to nomVars order by looking up each unknown in ret.nomVars;
                ' this relies on the nomVars values being distinct.
                For i = 0 To valsep2.Length - 1
                    Dim n1 = nomVars(i)
                    j = Array.IndexOf(ret.nomVars, n1)
                    vcjos(i) = ret.valsCjo(j)
                Next i
                ret.valsCjo = vcjos
                Array.Copy(nomVars, ret.nomVars, nomVars.Length)
            Catch ex As Exception
                ' Any failure during elimination or substitution is replaced by this generic
                ' exception, which the outer handler logs with Fr before rethrowing.
                Throw New Exception("Inverse MatrixOld: n/a")
            End Try
        Catch ex As Exception
            dlg_Log.logfile(ex, String.Format("Fr{0}", Fr))
            Dim rr = ex.ToString
            Throw ex
        End Try
        Return
    End Sub
End Class

End Namespace
