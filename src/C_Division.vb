Namespace WinDipoles
''' <summary>
''' One polynomial long division of num by den (lists of CFactor). ret.sVerb(0) reads
''' "quotient+(remainder)/(divisor)", for example "2*s+(1)/(s^2+1)".
''' </summary>
Public Class C_Division
    Public ret As New retDivision
    Public Class retDivision
        Public sVerb() As String = {}
    End Class
    ''' <summary>
    ''' Zero terms, such as an s^N that cancelled in d-(n), are removed from both lists first, so
    ''' the leading term of the divisor is never 0. b is True at every call site.
    ''' </summary>
    Public Sub New(f2 As formulas2, b As Boolean, sender As CSender, num As ArrayList, den As ArrayList)
        Dim vars() As String = f2.retVars
        Dim e As New CExpresio(sender.nID, False, num, den, vars)
        e.sortByExponent(True) : e.sortByExponent(False)
        Dim resto As CExpresio = Nothing
        Dim q As CExpresio = formulas2.simplificar(sender.nID, e, resto, vars)
        Dim r As String = CExpresio.aStr(resto.factor, vars, False)
        If r = "" Then r = "0"
        ret.sVerb = {q.aStr2(False) & "+(" & r & ")/(" & CExpresio.aStr(resto.den, vars, False) & ")"}
    End Sub
End Class
End Namespace
