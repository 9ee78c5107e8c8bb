' Parses an expression into a currentMatrix by delegating to currentMatch.parseCurMatch. Before
' parsing it sets the shared MathGlobal8.nomVarsToAppend value from the supplied variables.
Namespace WinDipoles
<System.Serializable()> Public Class currentMatrix
    Public cur As New currentMatch()
    Public Shared Function parseCurMatrix(sExpression As String, vars As VarsAndFns) As currentMatrix
        Dim cm As New currentMatrix
        Try
            Dim c As currentMatch
            With cm
                c = .cur
                Dim varToAppend As String = ""
                If vars IsNot Nothing Then varToAppend = vars.getVarsStrListToAppend()
                ' A variable string of length 0 or 1 clears the shared value instead. Whatever is
                ' set here stays in place for later calls.
                If Len(varToAppend) > 1 Then
                    MathGlobal8.nomVarsToAppend = varToAppend
                Else
                    MathGlobal8.nomVarsToAppend = ""
                End If
                ' This replaces the cur object created by the field initializer.
                .cur = currentMatch.parseCurMatch(sExpression, vars)
                c = Nothing
            End With
        Catch ex As Exception
            Throw (ex)
        End Try
        Return cm
    End Function

End Class
End Namespace
