' Finds the roots of polynomials with the Durand-Kerner iteration, and inverts or solves linear
' systems by Gaussian elimination, using the ComplexOld, PolyOld, VectorOld and MatrixOld types.
' FunctionsOld applies the single-polynomial root finder to each entry of a vector and gathers the
' results as matrix rows. It also inverts a matrix of polynomial entries by Gauss-Jordan
' elimination. Gauss_EliminationOld solves a square complex system by forward elimination with row
' pivoting and then back substitution. It returns the values and their variable ids in a
' retGaussElim_soloCjoOld.
Namespace WinDipoles

Public Class FunctionsOld

    ''' <summary>
    ''' Row i of the result holds the roots of Va.vPoly(i). Each row may have a different length,
    ''' because it depends on that polynomial's degree.
    ''' </summary>
    Public Shared Function opRoots_DurandKernelOld(Va As VectorOld) As MatrixOld
        Dim tmr As New MatrixOld
        Dim res As VectorOld
        Try
            ReDim tmr.vVect(Va.vPoly.Length - 1)
            For i As Integer = 0 To Va.vPoly.Length - 1
                res = opRoots_DuranKernelOld(Va.vPoly(i))
                tmr.vVect(i) = res
            Next
        Catch ex As Exception
            ' Only the message of the inner exception is kept; its type and stack trace are lost.
            Throw New Exception(ex.Message)
        End Try
        Return tmr
    End Function

    ''' <summary>
    ''' Works on a copy so that Pa itself is not changed. A multivariable polynomial is returned
    ''' unchanged, wrapped in a vector. A polynomial of degree 0 or one with no variables raises
    ''' message 1011. A degree-1 polynomial is solved directly.
    ''' </summary>
    Public Shared Function opRoots_DuranKernelOld(Pa As PolyOld) As VectorOld
        Dim tmr() As ComplexOld = Nothing
        Try
            Dim i1, i2, maxDeg, ndxR, ndxC, kstep As Integer
            Dim Pb As New PolyOld(Pa)
            If Pb.isComplexOld() Then Throw New Exception(Msg.msg(1011, Nothing, True, "en"))
            Dim grMon As ComplexOld = Nothing
            Dim Vl(Pa.cf.Length - 1) As Integer
            Pb.multByPolyDivisor()
            Pb.opReduceComonExponents()
            If Pb.IsMultiVar Then Return New VectorOld(Pa)
            maxDeg = Pb.opDegree(grMon, Nothing, Vl, False)
            If maxDeg = 0 OrElse Pb.varlen = 0 Then Throw New Exception(Msg.msg(1011, Nothing, True, "en"))
            If Pb.varlen > 1 Then Throw New Exception(Msg.msg(1012, Nothing, True, "en"))
            If maxDeg = 1 Then
                ReDim tmr(0)
                ' cf(0) is taken as the leading coefficient. For example, with 2x + 4, cf = {2, 4}
                ' and the root is -4/2 = -2.
                tmr(0) = -Pb.cf(1) / Pb.cf(0)
            Else
                ndxR = 0 : kstep = 0
                ' The Durand-Kerner update needs a normalized (monic) polynomial. Both norm
                ' trackers start at Double.MaxValue, so the first finite pass is always accepted
                ' as the best so far.
                Pb = PolyOld.opNormalize(Pb) : Dim normPrev As Double = Double.MaxValue, normx As Double = Double.MaxValue
                Dim Vr(maxDeg - 1), p As ComplexOld, dls, val As Double : Dim sz As Integer
                Dim zMat As New ComplexOld(0.4, 0.9)
                If Vr.Length Mod 2 <> 0 Then Vr(0) = New ComplexOld(1, 0)
                For i1 = Vr.Length Mod 2 To Vr.Length - 1 : Vr(i1) = New ComplexOld(zMat)
                    For i2 = 1 + Vr.Length Mod 2 To i1 : Vr(i1) *= zMat : Next : Next
                ' The starting guesses are successive powers of z = 0.4+0.9i: Vr(0)=z, Vr(1)=z²,
                ' and so on. Since |z|≈0.985, these guesses are distinct and lie on a slow spiral.
                ' This avoids the zero denominators that equal guesses would cause.
                Vr(0) = New ComplexOld(zMat)
                For i1 = 1 To Vr.Length - 1 : Vr(i1) = Vr(i1 - 1) * zMat : Next
                ReDim tmr(Vr.Length - 1)
                ' sz caps the iteration. ndxC is checked after each pass and the loop exits once
                ' it exceeds 40, so at most 41 passes run. val works as a ceiling for diverged
                ' guesses.
                ndxC = 0 : sz = 40 : val = Double.MaxValue
                ' Itera en Durand Kernel
                Do
                    dls = 0
                    p = New ComplexOld(1, 0)
                    ' Each guess is updated in place as Vr(i) -= P(Vr(i)) / Π(Vr(i) - Vr(j)) for j
                    ' ≠ i. Later guesses in the same pass therefore already use the updated
                    ' earlier ones.
                    For i1 = 0 To Vr.Length - 1 : Dim den As New ComplexOld(1, 0), num As ComplexOld = Pb.evalCjo(Vr(i1))
                        For i2 = 0 To Vr.Length - 1 : If i1 = i2 Then Continue For
                            Dim factor As ComplexOld = Vr(i1) - Vr(i2) : den *= factor : Next
                        ' When two guesses coincide the denominator is zero. That guess is then
                        ' marked as diverged and the division is skipped.
                        If den.esCero Then Vr(i1) = New ComplexOld(Double.MaxValue, Double.MaxValue) : GoTo sumado
                        Try
                            num /= den : Vr(i1) -= num
                        Catch ex As Exception
                            Dim msg As String = ex.ToString
                            Debug.Print(msg)
                            Throw ex
                        End Try
' dls adds up the residual norms |P(root)| over all guesses. A diverged guess adds
' Double.MaxValue, so that pass cannot look better than an earlier one.
sumado:                 If Vr(i1).opNorm >= val Then dls += val : Continue For
                        dls += Pb.evalCjo(Vr(i1)).opNorm()
                    Next
                    ' The snapshot in tmr keeps the pass with the smallest total residual, not the
                    ' last pass. A zero residual means every guess is an exact root, so the loop
                    ' stops.
                    If normPrev >= dls Then
                        For i1 = 0 To Vr.Length - 1
                            tmr(i1) = New ComplexOld(Vr(i1))
                        Next i1
                        If dls = 0 Then Exit Do
                        normPrev = dls
                    End If
                    ndxC += 1
                    If ndxC > sz Then Exit Do
                Loop
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return New VectorOld(tmr)
    End Function

    ''' <summary>
    ''' Does Gauss-Jordan inversion on a square matrix of polynomials. Rst starts as the identity
    ''' and receives every row operation applied to the working copy Ax. When Ax becomes diagonal,
    ''' each row of Rst is divided by its diagonal entry.
    ''' </summary>
    Public Shared Function Inverse_MatrixOld_GaussPivotTotal(Ma As MatrixOld) As MatrixOld
        '   by GaussPivot
        '   MatrixOld for MatrixOldc vars
        Dim Fc, Cc As Integer
        Dim cmpr As Boolean = False : Dim numVarPiv As Integer = 0
        Dim pivN As Integer : Dim Cero As New ComplexOld(0, 0), Uno As New ComplexOld(1, 0), factor As PolyOld
        Dim Rst As New MatrixOld
        '   copia del Sistema dado       
        Dim Ax As New MatrixOld(Ma)
        Dim sz As Integer = Ma.vVect.Length
        Dim Iw(sz - 1), Jw(sz - 1) As Integer
        '========Proceso de eliminación  ========
        Try
            ReDim Rst.vVect(sz - 1)
            For Fc = 0 To sz - 1
                Rst.vVect(Fc) = New VectorOld()
                ReDim Rst.vVect(Fc).vPoly(sz - 1)
                For Cc = 0 To Ma.vVect(Fc).vPoly.Length - 1
                    If Cc = Fc Then
                        Rst.vVect(Fc).vPoly(Cc) = New PolyOld(Uno)
                    Else
                        Rst.vVect(Fc).vPoly(Cc) = New PolyOld(Cero)
                    End If
                Next
            Next
            For pivN = 0 To sz - 1
                ' Sort keys: rows above the pivot get -99+Fc, so they stay in order at the top.
                ' Rows at or below it get 0 if their pivot-column leading coefficient is nonzero
                ' and 1 if it is zero. Example with sz=3 and pivN=1, where row 1 is zero and row 2
                ' is not: keys are {-99,1,0}. Sorting gives Jw={0,2,1}, so rows 1 and 2 swap.
                ReDim Iw(sz - 1), Jw(sz - 1)
                For Fc = 0 To sz - 1
                    If Fc >= pivN Then
                        If Ax.vVect(Fc).vPoly(pivN).cf(0).esCero() Then
                            Iw(Fc) = 1
                        Else
                            Iw(Fc) = 0
                        End If
                    Else
                        Iw(Fc) = -99 + Fc
                    End If
                    Jw(Fc) = Fc
                Next Fc
                ' Array.Sort reorders Jw along with the keys, so Jw(Fc) becomes the old index of
                ' the row that now belongs at position Fc.
                Array.Sort(Iw, Jw)
                Dim Aa As New MatrixOld, Rt As New MatrixOld
                ReDim Aa.vVect(Ax.vVect.Length - 1), Rt.vVect(Rst.vVect.Length - 1)
                ' Ax and Rst must be permuted the same way, or the accumulated inverse would no
                ' longer match the reduced matrix.
                For Fc = 0 To sz - 1
                    Aa.vVect(Fc) = New VectorOld(Ax.vVect(Jw(Fc)))
                    Rt.vVect(Fc) = New VectorOld(Rst.vVect(Jw(Fc)))
                Next
                Ax = Aa
                Rst = Rt
                ' A key of 1 at the pivot position means every remaining row is zero in this
                ' column, so the column is left as it is.
                If Iw(pivN) = 1 Then Continue For
                Dim pvPivote As New PolyOld(Ax.vVect(pivN).vPoly(pivN)), mltPoly As VectorOld, nwCmp As PolyOld
                For Fc = 0 To sz - 1
                    ' Rows above the pivot are reduced as well as rows below it. This is what
                    ' makes Ax diagonal rather than only triangular.
                    If Iw(Fc) = 1 OrElse Fc = pivN Then Continue For
                    nwCmp = New PolyOld(Ax.vVect(Fc).vPoly(pivN)) : If nwCmp.cf(0).esCero Then Continue For
                    factor = nwCmp / pvPivote
                    mltPoly = Ax.vVect(pivN) * factor
                    Ax.vVect(Fc) -= mltPoly
                    mltPoly = Rst.vVect(pivN) * factor
                    Rst.vVect(Fc) -= mltPoly
                Next Fc
            Next pivN
            ' sust is the polynomial 1. Dividing it by the diagonal entry gives the factor that
            ' scales the row of Rst. The singular check runs only for complex-typed matrices.
            Dim sust As New PolyOld(Uno)
            For Fc = 0 To sz - 1
                If Ax.mtxType = mtxTipoOld.ComplexOld AndAlso Ax.vVect(Fc).vPoly(Fc).cf(0).esCero Then Throw New Exception("MatrixOld is singular, inverse MatrixOld n/a.")
                Rst.vVect(Fc) = Rst.vVect(Fc) * New PolyOld(sust / Ax.vVect(Fc).vPoly(Fc))
            Next
        Catch ex As Exception
            Throw ex
        End Try
        Return Rst
    End Function
End Class
Public Class Gauss_EliminationOld
    'Valid only for systems with complex coefficients
    Public Shared Function Inverse_MatrixOld_GaussPivotTotal_only_ComplexOld_Coeff(ByVal Ma()() As ComplexOld, ByVal Bm() As ComplexOld, ByVal nomVar() As Integer) As retGaussElim_soloCjoOld
        'Retorna un Vector de Polinomios que representan la Solucion
        Dim pivN, Fc, Cc As Integer
        ' Solves Ma·x = Bm in place of inverting. Ma must be square, and Bm and nomVar need at
        ' least as many entries as Ma has rows. Iw and Jw map logical row and column positions to
        ' physical indices, so pivoting swaps index entries rather than rows.
        Dim Cambios As Boolean = False : Dim numVarPiv As Integer = 0
        Dim Cero As New ComplexOld(0, 0), Uno As New ComplexOld(1, 0), factor As ComplexOld
        Dim Ax As ComplexOld()() = Ma.Clone
        Dim Rst As New retGaussElim_soloCjoOld
        Dim Bx(Bm.Length - 1) As ComplexOld
        Dim VarS(nomVar.Length - 1) As Integer
        Try
            Array.Copy(nomVar, VarS, nomVar.Length)
            Dim Iw(Ma.Length - 1), Jw(Ma(0).Length - 1) As Integer
            ReDim Bx(Ma.Length - 1)
            For Fc = 0 To Iw.Length - 1
                Iw(Fc) = Fc : Jw(Fc) = Fc : Bx(Fc) = Bm(Fc)
            Next Fc
            For pivN = 0 To Ma.Length - 2
                Dim FcMx As Integer = pivN, ClMx As Integer = pivN, pivD As Double
                ' The pivot search covers only column pivN, from row pivN down. It picks the entry
                ' with the largest norm. Because ClMx always stays pivN, the Jw swap exchanges an
                ' entry with itself.
                pivD = Ax(Iw(FcMx))(Jw(ClMx)).opNorm
                For Fc = pivN + 1 To Bx.Length - 1
                    For Cc = pivN To pivN
                        If pivD < Ax(Iw(Fc))(Jw(Cc)).opNorm Then
                            FcMx = Fc : ClMx = Cc : pivD = Ax(Iw(Fc))(Jw(Cc)).opNorm
                        End If
                    Next Cc
                Next Fc
                If FcMx <> pivN OrElse ClMx <> pivN Then
                    Dim j2 As Integer = Iw(FcMx) : Iw(FcMx) = Iw(pivN) : Iw(pivN) = j2
                    j2 = Jw(ClMx) : Jw(ClMx) = Jw(pivN) : Jw(pivN) = j2
                End If
                For Fc = pivN + 1 To Bx.Length - 1
                    factor = Ax(Iw(Fc))(Jw(pivN))
                    Ax(Iw(Fc))(Jw(pivN)) = Cero
                    ' With a zero pivot the whole column is already zero below it. That row is
                    ' left unreduced, and its entry has been cleared already.
                    If Ax(Iw(pivN))(Jw(pivN)).esCero() Then Continue For
                    factor /= Ax(Iw(pivN))(Jw(pivN))
                    If factor.esCero Then Continue For
                    For Cc = pivN + 1 To Bx.Length - 1
                        Ax(Iw(Fc))(Jw(Cc)) -= Ax(Iw(pivN))(Jw(Cc)) * factor
                    Next Cc
                    Bx(Iw(Fc)) -= Bx(Iw(pivN)) * factor
                Next Fc
            Next pivN
            ReDim Rst.cjo(Bx.Length - 1)
            Dim Var(Bx.Length - 1) As Integer
            ' Back substitution, working from the last row upward: x(Fc) = (b(Fc) - Σ
            ' a(Fc,Cc)·x(Cc)) / a(Fc,Fc). An unknown with a zero diagonal is set to zero instead
            ' of raising an error.
            For Fc = Bx.Length - 1 To 0 Step -1
                Rst.cjo(Fc) = New ComplexOld(Bx(Iw(Fc)))
                For Cc = Bx.Length - 1 To Fc + 1 Step -1
                    If Ax(Iw(Fc))(Jw(Cc)).esCero Then Continue For
                    Rst.cjo(Fc) -= Ax(Iw(Fc))(Jw(Cc)) * Rst.cjo(Cc)
                Next Cc
                If Not Ax(Iw(Fc))(Jw(Fc)).esCero Then
                    Rst.cjo(Fc) /= Ax(Iw(Fc))(Jw(Fc))
                Else
                    Rst.cjo(Fc) = Cero
                End If
                ' Var records which variable id from nomVar the value at position Fc belongs to,
                ' following the column permutation.
                Var(Fc) = VarS(Jw(Fc))
            Next Fc
            Rst.var = Var
        Catch ex As Exception
            ' Any failure, such as a size mismatch, is reported as one generic message.
            Throw New Exception("Inverse MatrixOld: n/a")
        End Try
        Return Rst
    End Function
End Class

''' <summary>
''' Holds the solved values in cjo and the matching variable ids in var, in the same order.
''' </summary>
Public Class retGaussElim_soloCjoOld
    Public cjo() As ComplexOld
    Public var() As Integer
    Public Sub New()
        ' Both arrays start empty (length zero) instead of Nothing, so callers can read Length
        ' without a null check.
        ReDim cjo(-1) : ReDim var(-1)
    End Sub
End Class
End Namespace
