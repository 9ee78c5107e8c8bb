' Sorts a polynomial's terms, given as exponent vectors with matching coefficients, into
' descending order and records facts about the leading term. The polynomialSort constructor wraps
' each term in an oPolySort that keeps its original position, sorts them with its own Compare, and
' reads the leading term's coefficient and exponents. It then writes the terms back into the
' caller's exp and cf arrays in the new order.
Option Strict On


Namespace WinDipoles
Public Class oPolySort
    Public expCf() As Integer = {}
    Public index As Integer
    Public cf As Complex
    Public Sub New(expCf() As Integer, ByVal index As Integer, cf As Complex)
        Try
            ' The exponents are copied into a new array, so later edits to the caller's array do
            ' not change this term.
            ReDim Me.expCf(expCf.Length - 1)
            Array.Copy(expCf, Me.expCf, expCf.Length)
            Me.index = index
            Me.cf = New Complex(cf)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class

Public Class polynomialSort
    Implements IComparer(Of oPolySort)
    Public [var]() As String = {}   '{"p","b","d","c",e}
    'must be sorted from highest to lowest, ex: for var = "x" use exp() = {1,1,0} not {0,3,2}
    Public cfMaxExp As Complex
    Public ps() As oPolySort = {}
    Dim degree1 As Int32
    Public Property degree As Int32
        Get
            ' Stored values at or below minExp are read back as 0.
            If degree1 > minExp Then
                degree = degree1
            Else
                degree = 0
            End If
        End Get
        Set
            degree1 = value
        End Set
    End Property
    Public degreeMaxVar As Int32  'highest exponent of the highest variable 
    Public minDegree As Int32
    Public iMaxVar As Int32
    Const minExp As Int32 = -10000 'min exp of var
    Public Sub New()
    End Sub

    Public Sub New(ByRef exp()() As Int32, [var]() As String, ByRef cf() As Complex)
        Try
            ReDim Me.var(var.Length - 1)
            Array.Copy(var, Me.var, var.Length)
            ReDim ps(exp.Length - 1)
            For i As Int32 = 0 To ps.Length - 1
                ps(i) = New oPolySort(exp(i), i, cf(i))
            Next
            ' Passing Me as the comparer sorts ascending, so the leading term ends up last.
            Array.Sort(ps, Me)
            Dim p1 As oPolySort = ps(ps.Length - 1)
            cfMaxExp = New Complex(cf(p1.index))
            Dim maxDegree As Int32 = -100000
            Dim minDegree As Int32 = 100000

            ' The strict comparison keeps the first position when exponents tie, so {2,2,1} gives
            ' iMaxVar 0.
            For i As Int32 = 0 To exp(p1.index).Length - 1
                If maxDegree < exp(p1.index)(i) Then
                    maxDegree = exp(p1.index)(i)
                    iMaxVar = i
                End If
                If minDegree > exp(p1.index)(i) Then minDegree = exp(p1.index)(i)
            Next
            ' degreeMaxVar starts at the leading term's smallest exponent and is then raised to
            ' its largest.
            degreeMaxVar = minDegree
            Me.minDegree = minDegree
            ' Each exponent is compared with the largest so far, so the highest one wins.
            For i As Int32 = 0 To p1.expCf.Length - 1
                If p1.expCf(i) > degreeMaxVar Then degreeMaxVar = p1.expCf(i)
            Next
            ' Reversing puts the terms in descending order; the loop below replaces the caller's
            ' exp and cf elements in that order.
            Array.Reverse(ps)
            For i As Int32 = 0 To ps.Length - 1
                exp(i) = ps(i).expCf
                cf(i) = ps(i).cf
            Next
            degree = 0
            ' Leading term {2,1,0} gives a degree of 3.
            For i As Int32 = 0 To exp(0).Length - 1
                degree += exp(0)(i)
            Next
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    'x >0   y< 0
    Public Function Compare(x As oPolySort, y As oPolySort) As Integer Implements IComparer(Of oPolySort).Compare
        Try
            Dim px As oPolySort = x
            Dim py As oPolySort = y

            '1. Total Degree
            Dim degTotalX As Int32 = 0
            Dim degMaxX As Int32 = -100
            Dim degTotalY As Int32 = 0
            Dim degMaxY As Int32 = -100
            Dim xIndex, yIndex, p As Int32
            xIndex = px.expCf.Length - 1
            yIndex = py.expCf.Length - 1
            Dim ixy As Int64 = 0
            Dim iyx As Int64 = 0
            Dim base As Int32 = 30


            ' ixy adds each exponent times 30 raised to its position, so later positions weigh
            ' more.
            For i As Int32 = 0 To px.expCf.Length - 1
                degTotalX += px.expCf(i)
                If px.expCf(i) > degMaxX Then degMaxX = px.expCf(i)
                ixy = CLng(ixy + px.expCf(xIndex) * base ^ xIndex)
                xIndex -= 1
            Next
            For i As Int32 = 0 To py.expCf.Length - 1
                degTotalY += py.expCf(i)
                If py.expCf(i) > degMaxY Then degMaxY = py.expCf(i)
                iyx = CLng(iyx + py.expCf(yIndex) * base ^ yIndex)
                yIndex -= 1
            Next
            ' The largest single exponent is compared first, then total degree.
            p = Math.Sign(degMaxX - degMaxY)
            If p <> 0 Then Return p
            p = Math.Sign(degTotalX - degTotalY)
            If p <> 0 Then Return p
            ' Ties go to the weighted sum, negated. For x={2,0} and y={0,2}, ixy=2 and iyx=60, so
            ' x compares greater and ends up ahead of y after the reverse.
            Return -(Math.Sign(ixy - iyx))
        Catch ex As Exception
            Dim es As String = ex.ToString
        End Try
        ' Any exception falls through to here, so that pair counts as equal.
        Return 0
    End Function

End Class
End Namespace
