Public Class RPNTests
    ' Analysis cells evaluated at Fr = 1 MHz, w = 2*pi*1E6 (C_SistEcsLineales sets vVarsCjos = {w}).
    ' Inductor 100 nH with Q 200: 1/(X/200 + jX), X = 0.2*pi, gives (5/pi)*(0.005 - j)/1.000025.
    <Theory>
    <InlineData("1/50", 0, 0.02, 0)>
    <InlineData("1/(w*1E-07/200+i*w*1E-07)", 1, 0.0079575482, -1.5915096)>
    <InlineData("i*w*1E-10", 1, 0, 0.00062831853)>
    Sub CellAtFrequency(expr As String, nVars As Integer, re As Double, im As Double)
        Dim cell As RPN = RPN.parse(expr, True)
        Assert.Equal(nVars, cell.vars.Length)
        RPN.vVarsCjos = {New ComplexOld(2 * Math.PI * 1000000.0)}
        Dim v As ComplexOld = cell.eval()
        Assert.Equal(re, v.Re, 7)
        Assert.Equal(im, v.Im, 7)
    End Sub

    ' Unary minus and operators must not change the stored constants: a second eval is the same.
    <Fact>
    Sub EvalTwiceKeepsConstants()
        Dim cell As RPN = RPN.parse("2^2-1/50+-1", True)
        Assert.Equal(2.98, cell.eval().Re, 10)
        Assert.Equal(2.98, cell.eval().Re, 10)
    End Sub

    ' ASTold, RPN's sibling: opReduce folds 2*3 and drops entries, and eval still reads x+6.
    <Fact>
    Sub ASToldEvalAfterReduce()
        Dim ast As ASTold = ASTold.parse("x+2*3")
        ast.opReduce()
        ASTold.vVarsCjos = {New ComplexOld(1)}
        Assert.Equal(7, ast.eval().Re, 10)
    End Sub

    ' Both parsers read a text alike, and again after folding: a substituted minus after "*" is
    ' unary, brackets side by side multiply, "%" is a hundredth, and a name starting with i is a
    ' variable, not i times a name; floor gives a new value, and x keeps 2.5 for the rest.
    <Theory>
    <InlineData("floor(x)+x", 4.5, 0)>
    <InlineData("2*–x", -5, 0)>
    <InlineData("(x)(2)", 5, 0)>
    <InlineData("50%", 0.5, 0)>
    <InlineData("2*ix", 5, 0)>
    Sub ParsersAgree(expr As String, re As Double, im As Double)
        ASTold.vVarsCjos = {New ComplexOld(2.5)}
        RPN.vVarsCjos = ASTold.vVarsCjos
        Dim ast As ASTold = ASTold.parse(expr), cell As RPN = RPN.parse(expr, True)
        For k As Integer = 1 To 2
            For Each v As ComplexOld In {ast.eval(), cell.eval()}
                Assert.Equal(re, v.Re, 10)
                Assert.Equal(im, v.Im, 10)
            Next
            ast.opReduce()
            cell.opReduce()
        Next
    End Sub

    ' An unmatched ")" is an error, as in RPN, not a half-read formula.
    <Fact>
    Sub ASToldUnmatchedParenthesis()
        Assert.Throws(Of Exception)(Function() ASTold.parse("1+2)"))
    End Sub
End Class
