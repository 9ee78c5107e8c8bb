Imports System.Text.RegularExpressions

Namespace WinDipoles
''' <summary>
''' Tokenizer for formulas2 and C_Eval4. It rewrites the characters formulas2.buscar lists, makes
''' implicit products explicit ("0.5s" gives 0.5 * s, "(a)(b)" gives (a)*(b)) and lists every
''' bracket pair, innermost first, so each group is reduced before the group holding it.
''' </summary>
Public Class conforma
    Public retFormal As String = ""
    Public vEqFactor() As String = {}
    Public vEqFactorType() As enumvEqFactorType = {}
    Public retVars() As String = {}
    ''' <summary>
    ''' Per bracket pair: position of "(", of its ")", 1 when a function name precedes "(", and
    ''' the nesting depth (0 at the top level).
    ''' </summary>
    Public retVal1() As Integer = {}
    Public retVal2() As Integer = {}
    Public retIsFn() As Integer = {}
    Public retValDepth() As Integer = {}

    Private Shared vBuscar() As String = Split(formulas2.buscar, "|")
    Private Shared reToken As New Regex("\G(?:(?<n>(\d+\.?\d*|\.\d+)([eE][-+]?\d+)?(i(?![\w]))?)|(?<w>[^\W\d]\w*)|(?<o>.))")

    Public Sub New()
    End Sub
    Public Sub New(nID As Integer, eq As String)
        conformar(nID, eq)
    End Sub
    Public Sub New(f2 As formulas2, eq As String)
        conformar(f2.nID, eq)
    End Sub
    ''' <summary>
    ''' ctsDefs is not read: no caller passes definitions.
    ''' </summary>
    Public Sub New(f2 As formulas2, eq As String, ctsDefs()() As String)
        conformar(f2.nID, eq)
    End Sub

    Private Sub conformar(nID As Integer, eq As String)
        ' Unbalanced brackets throw message 3 or 4.
        formulas2.testParentesis(nID, eq, True)
        Dim e0 As String
        Do
            e0 = eq
            eq = Regex.Replace(eq, formulas2.buscar, AddressOf sustituir)
        Loop While eq <> e0
        eq = Regex.Replace(eq, "\s", "")
        Dim tk As New List(Of String), ty As New List(Of enumvEqFactorType)
        Dim pila As New Stack(Of Integer), grupos As New List(Of Integer())
        For Each m As Match In reToken.Matches(eq)
            Dim t As String = m.Value, tipo As enumvEqFactorType = enumvEqFactorType.operator
            If m.Groups("n").Success Then
                tipo = If(t.EndsWith("i"), enumvEqFactorType.iComplexOld, enumvEqFactorType.number)
            ElseIf m.Groups("w").Success Then
                If LCase(t) = "pi" Then
                    t = Math.PI.ToString("R", Globalization.CultureInfo.InvariantCulture)
                    tipo = enumvEqFactorType.number
                ElseIf m.Index + t.Length < eq.Length AndAlso eq(m.Index + t.Length) = "("c AndAlso
                        Array.IndexOf(formulas2.fns, LCase(t)) >= 0 Then
                    tipo = enumvEqFactorType.fn
                ElseIf t = "i" Then
                    tipo = enumvEqFactorType.iComplexOld
                ElseIf t <> "e" Then
                    tipo = enumvEqFactorType.var
                    If Array.IndexOf(retVars, t) < 0 Then retVars = retVars.Concat({t}).ToArray
                End If
            End If
            ' A value followed by a value, a name or "(" is a product. A bare "e" is left alone,
            ' so formulas2 reports it.
            If tk.Count > 0 AndAlso t <> "e" AndAlso (tipo <> enumvEqFactorType.operator OrElse t = "(") AndAlso
                    (ty(tk.Count - 1) = enumvEqFactorType.number OrElse ty(tk.Count - 1) = enumvEqFactorType.iComplexOld OrElse
                     ty(tk.Count - 1) = enumvEqFactorType.var OrElse tk(tk.Count - 1) = ")") Then
                tk.Add("*") : ty.Add(enumvEqFactorType.operator)
            End If
            If t = "(" Then pila.Push(tk.Count)
            If t = ")" Then
                Dim i1 As Integer = pila.Pop()
                grupos.Add({i1, tk.Count, If(i1 > 0 AndAlso ty(i1 - 1) = enumvEqFactorType.fn, 1, 0), pila.Count})
            End If
            tk.Add(t) : ty.Add(tipo)
        Next
        If tk.Count = 0 Then tk.Add("") : ty.Add(enumvEqFactorType.empty)
        vEqFactor = tk.ToArray : vEqFactorType = ty.ToArray
        ' A group closes before the group holding it, so closing order is innermost first.
        retVal1 = grupos.Select(Function(g) g(0)).ToArray
        retVal2 = grupos.Select(Function(g) g(1)).ToArray
        retIsFn = grupos.Select(Function(g) g(2)).ToArray
        retValDepth = grupos.Select(Function(g) g(3)).ToArray
        retFormal = Join(vEqFactor, "")
    End Sub
    ''' <summary>
    ''' Each alternative of formulas2.buscar is replaced by the sustB entry at the same index.
    ''' </summary>
    Private Shared Function sustituir(m As Match) As String
        For i As Integer = 0 To vBuscar.Length - 1
            If Regex.IsMatch(m.Value, "^(?:" & vBuscar(i) & ")$") Then Return formulas2.sustB(i)
        Next
        Return m.Value
    End Function
End Class
End Namespace
