' Holds complex coefficients indexed by power and writes the polynomial as text from the highest
' power down, formatting each coefficient with aStrJ and the stored rounding flag.
Namespace WinDipoles
Public Class Polinomio
    Private a() As ComplexOld
    Private redondeo As Boolean = False
    Public Sub New(ByVal a() As ComplexOld, ByVal redondeo As Boolean)
        Me.a = a
        Me.redondeo = redondeo
    End Sub
    Public Function aStr() As String
        aStr = ""
        Dim degree As Integer
        For degree = a.Length - 1 To 0 Step -1
            ' Three coefficients give (c2)*x^2+(c1)*x+(c0).
            If Len(aStr) > 0 Then aStr &= "+"
            aStr = aStr & "(" & a(degree).aStrJ(redondeo) & ")"
            If degree <> 0 Then
                aStr &= "*x"
                If degree > 1 Then aStr = aStr & "^" & (degree).ToString()
            End If
        Next


    End Function
End Class
End Namespace
