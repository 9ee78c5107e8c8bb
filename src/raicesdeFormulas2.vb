' Looks for a sign change of a formula on a real interval by bisection, evaluating the formula
' text through formulas2 (built with the sender's nid) at each probe point. The sign of component
' C(0) of each value decides which half is kept. The result pairs the last point with its value.
' It is Nothing when the endpoints are equal, when an endpoint fails to evaluate, when there is no
' sign change, or when the final value is rejected.
Imports System.Math
Namespace WinDipoles
Public Class raicesdeFormulas2
    Public Function busquedaDicotomica(ByVal sender As Object, ByVal ini As Double, ByVal fin As Double,
                                       ByVal fn As String) As complejos()
        Dim faux, z0, z1, f0, f, f1 As complejos
        z0 = Nothing : f0 = Nothing : faux = Nothing
        f = Nothing : z1 = Nothing : f1 = Nothing
        Dim ix As Integer = 0
        If ini = fin Then Return Nothing

        If ini > fin Then
            z0 = New complejos(fin, 0)
            z1 = New complejos(ini, 0)
        Else
            z0 = New complejos(ini, 0)
            z1 = New complejos(fin, 0)
        End If

        Dim fn2 As String = fn
        Dim partes()() As String = Nothing
        Dim medio As complejos = Nothing
        Dim f2 As formulas2 = New formulas2(sender.nid, fn, f0)

        Try
            f = z0 : f2 = New formulas2(sender.nid, fn, f)
            f0 = New complejos(f2.puntoCjo)
        Catch ex As Exception

        End Try
        Try
            f = z1 : f2 = New formulas2(sender.nid, fn, f)
            f1 = New complejos(f2.puntoCjo)
        Catch ex As Exception

        End Try

        If f0 Is Nothing OrElse f1 Is Nothing Then Return Nothing
        'sin cambio de signo en el intervalo: no hay raíz
        If Sign(Round(f0.C(0), 10)) = Sign(Round(f1.C(0), 10)) Then Return Nothing

        Do
            f = complejos.opSuma(z0, z1)
            f = complejos.opMultEscalar(0.5, f)

            Dim fMedio As formulas2 = New formulas2(sender.nid, fn, f)
            faux = fMedio.puntoCjo
            Dim s0 As Integer = Sign(f0.C(0))
            Dim s1 As Integer = Sign(f1.C(0))


            Dim sc As Integer = Sign(faux.C(0))
            ' If an endpoint's C(0) is exactly 0, the loop ends at that endpoint; otherwise the
            ' signs of C(1) are compared instead, with a zero midpoint sign counting as positive.
            If s0 * s1 * sc = 0 Then
                If f0.C(0) = 0 Then
                    f = z0
                    faux = f0

                    Exit Do
                ElseIf f1.C(0) = 0 Then
                    f = z1
                    faux = f1

                    Exit Do
                Else
                    s0 = Sign(f0.C(1))
                    s1 = Sign(f1.C(1))
                    sc = Sign(faux.C(1))
                    If sc = 0 Then sc = 1
                End If
            End If
            If s0 = sc Then
                z0 = f
                f0 = faux
            ElseIf s1 = sc Then
                z1 = f
                f1 = faux
            Else
                Exit Do
            End If


            ix += 1
        Loop While ix < 150
        If ix > 499 Then
            Return Nothing

        End If

        ' A final value whose Modulo is above 0.001 survives only if the relative gap between the
        ' Modulo of f and that of faux exceeds 10^10.
        If faux.Modulo > 0.001 Then
            If Abs((f.Modulo - faux.Modulo) / faux.Modulo) > 10000000000.0 Then
            Else
                Return Nothing
            End If
        End If

        Return New complejos() {f, faux}
    End Function
End Class
End Namespace
