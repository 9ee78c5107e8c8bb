Namespace WinDipoles
''' <summary>
''' Parses an expression into a 1×1 matrix of polynomials: parse("2*s+1", ...).ret.exprMtx
''' .getVector(0).vPoly(0) is the Polynomial 2s+1. The text goes to Polynomial.parsePolynomial.
''' </summary>
Public Class matrixParser
    Public ret As New retMtx
    ''' <summary>
    ''' vars receives (or, when given, gets added) the variable the expression uses. sVars, nID and
    ''' bPoly are taken for the callers' signature ("", -1, True) and not used.
    ''' </summary>
    Public Shared Function parse(sExpr As String, sVars As String, ByRef vars As VarsAndFns, nID As Integer, bPoly As Boolean) As matrixParser
        Dim mp As New matrixParser
        Dim p As Polynomial = Polynomial.parsePolynomial(sExpr)
        mp.ret.exprMtx.vVect = {New Vector With {.vPoly = {p}}}
        If vars Is Nothing Then vars = New VarsAndFns
        If p.var <> "" AndAlso Not vars.vars.Contains(p.var) Then vars.vars.Add(p.var)
        Return mp
    End Function
End Class
Public Class retMtx
    Public exprMtx As New Matrix
End Class
Public Class Matrix
    Public vVect() As Vector = {}
    Public Function getVector(i As Integer) As Vector
        Return vVect(i)
    End Function
End Class
Public Class Vector
    Public vPoly() As Polynomial = {}
End Class
''' <summary>Names of the variables found by matrixParser.parse.</summary>
Public Class VarsAndFns
    Public vars As New List(Of String)
End Class
End Namespace
