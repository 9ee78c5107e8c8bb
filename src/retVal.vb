' Holds an expression, its derivative and a pending sign, which getSgn folds into both later; the
' constructors build an instance from parts or from another instance.
Option Strict Off
Option Explicit On

Namespace WinDipoles
<Serializable()>
Public Class retVal
    Public expr As Expression
    Public deriv As Expression = New Expression(0.0#)
    ''' <summary>
    ''' 1 means no pending sign; -1 means expr and deriv still need negating.
    ''' </summary>
    Public sgn As Integer = 1
    Dim vars As VarsAndFns
    Public rMtx As retMtx = Nothing

    Public Sub New()

    End Sub

    Public Sub New(ByVal expr As Expression, ByVal deriv As Expression, ByVal vars As VarsAndFns)
        If expr IsNot Nothing Then
            Me.expr = New Expression(expr)
        End If
        ' A Nothing argument leaves the zero default in place rather than clearing deriv.
        If deriv IsNot Nothing Then
            Me.deriv = New Expression(deriv)
        End If
        Me.vars = vars
    End Sub

    ''' <summary>
    ''' rMtx is not carried over, so the new instance starts with rMtx as Nothing.
    ''' </summary>
    Public Sub New(ByVal rv As retVal)
        With rv
            If .expr IsNot Nothing Then Me.expr = CloneObject(.expr)
            If .deriv IsNot Nothing Then Me.deriv = CloneObject(.deriv)
            Me.sgn = .sgn
            Me.vars = .vars
        End With
    End Sub

    Public Sub setVars(ByVal vars As VarsAndFns)
        Me.vars = vars
    End Sub

    Public Sub getSgn()
        ' The second If belongs to the first one's Then clause, so deriv is negated only when sgn
        ' is -1; resetting sgn afterwards makes repeat calls do nothing.
        If sgn = -1 Then expr = -expr : If deriv IsNot Nothing Then deriv = -deriv
        sgn = 1
    End Sub

    Public Overrides Function ToString() As String
        Return expr.ToString
    End Function

    Public ReadOnly Property toStringRetVal() As String
        Get
            Return expr.ToString
        End Get
    End Property
End Class
End Namespace
