Namespace WinDipoles
''' <summary>
''' Extreme of the gain curve found by grafico.getPoints: pixel column, running extreme, gain and
''' return loss there (dB).
''' </summary>
Public Class C_AnalyseMrk
    Public fr As Double
    Public ymax As Double
    Public dbG As Double
    Public dbRloss As Double
End Class

''' <summary>
''' Network analysis of the circuit Windipoles.curCirc by modified nodal analysis. Connection
''' points joined by wires are one node, ground is 0 V and the source node is held at 1 V. Cells
''' are RPN texts in w (rad/s): R in ohm, L in nH with series loss wL/Q, C in pF.
''' </summary>
Public Class C_Analyse
    Public selRet As New C_AnalyseRet
    Public oAsr As C_SEL_ret
    Public Z_src As New ComplexOld(0)
    Public Z_Ld As New ComplexOld(0)
    Public I_src As New ComplexOld(0)
    Public I_out_ShortCut As New ComplexOld(0)
    Public yMin As Double
    Public mrk As New C_AnalyseMrk With {.ymax = 1000}     'lowest gain
    Public mrkG As New C_AnalyseMrk With {.ymax = -1000}   'highest gain
    ''' <summary>
    ''' Source group (0) and load group (1) alone, EMF shorted, 1 A into their port: the port
    ''' voltage is their impedance.
    ''' </summary>
    Private sysZ(1) As C_AnalyseRet
    Private idISrc As Integer = -1
    Private Shared us As New System.Globalization.CultureInfo("en-US", False)

    ''' <summary>
    ''' Full circuit, or with the load group left out (bLoadOpen), or left out and the load port
    ''' shorted to ground (bLoadShorted); the short's current then takes the id nomVLdRef. mka
    ''' (equation count of the full system) is not needed: ids are the same in the three systems.
    ''' </summary>
    Public Sub EstablishEquations(bLoadOpen As Boolean, bLoadShorted As Boolean, nomVLdRef As Integer, mka As Integer)
        sysZ(0) = build(New C_AnalyseRet, enum_groupRLC.source, False, False, -1)
        sysZ(1) = build(New C_AnalyseRet, enum_groupRLC.load, False, False, -1)
        build(selRet, 0, bLoadOpen OrElse bLoadShorted, bLoadShorted, nomVLdRef)
    End Sub

    Public Sub get_Z_src2(ret As C_SEL_ret, Fr As Double, bCalcISrc As Boolean)
        Z_src = zGrp(0, Fr)
        If bCalcISrc Then get_I_Src(ret)
    End Sub

    Public Sub get_Z_load2(ret As C_SEL_ret, Fr As Double)
        Z_Ld = zGrp(1, Fr)
    End Sub

    ''' <summary>
    ''' Current from the source node into the source, that is minus the input current.
    ''' </summary>
    Public Sub get_I_Src(ret As C_SEL_ret)
        I_src = valor(ret, idISrc)
    End Sub

    ''' <summary>
    ''' On the load-shorted system: current from the load port into the short (0 when the port is
    ''' not fed). Returns its id.
    ''' </summary>
    Public Function get_I_out_ShortCut(ret As C_SEL_ret, Fr As Double) As Integer
        I_out_ShortCut = valor(ret, ret.nomVLd)
        Return ret.nomVLd
    End Function

    Private Function zGrp(i As Integer, Fr As Double) As ComplexOld
        Dim r As New C_SEL_ret
        With sysZ(i)
            Dim sl As New C_SistEcsLineales(.nomVars, .A, .b)
            sl.GaussPivotTotalCjoMates6(Fr, r)
            Return valor(r, .nomVLd)
        End With
    End Function

    Private Shared Function valor(ret As C_SEL_ret, id As Integer) As ComplexOld
        Dim j = Array.IndexOf(ret.nomVars, id)
        If j < 0 OrElse j >= ret.valsCjo.Length Then Return New ComplexOld(0)
        Return New ComplexOld(ret.valsCjo(j))
    End Function

    Private Shared Function f(d As Double) As String
        Return d.ToString("R", us)
    End Function

    ''' <summary>
    ''' Builds the system into r. grp 0: every part (the load group left out when dropLoad) with the
    ''' source node at 1 V; grp 1 or 2: only that group's parts, the source node grounded and 1 A
    ''' injected into the group's port, whose id goes to r.nomVLd. Node ids are the smallest
    ''' connection-point index of the node; currents of part n take 1000 + 4n + k; a missing port
    ''' becomes an unknown fixed at 0 (id -2 source, -3 load).
    ''' </summary>
    Private Function build(r As C_AnalyseRet, grp As Integer, dropLoad As Boolean, shortLd As Boolean, idShort As Integer) As C_AnalyseRet
        Dim v() As C_RLC = Windipoles.vRLC(Windipoles.curCirc)
        Dim pts As New List(Of Point), nd(v.Length - 1)() As Integer, cnt(-1), gAt(-1) As Integer
        For n = 0 To v.Length - 1
            Dim npt = 2
            Select Case v(n).tipo
                Case enum_RLC.empty, enum_RLC.text : npt = 0
                Case enum_RLC.ground, enum_RLC.source : npt = 1
                Case enum_RLC.link, enum_RLC.transformer : npt = 4
                Case enum_RLC.s2p : npt = If(v(n).tipo2 = enum_RLC.s3p, 6, If(v(n).tipo2 = enum_RLC.s4p, 8, 4))
            End Select
            ReDim nd(n)(npt - 1)
            For k = 0 To npt - 1
                Dim p = C_Pt.ptNearest2Grid(Point.Add(v(n).location, v(n).ptLinea(k)))
                nd(n)(k) = pts.IndexOf(p)
                If nd(n)(k) < 0 Then nd(n)(k) = pts.Count : pts.Add(p) : ReDim Preserve cnt(pts.Count - 1), gAt(pts.Count - 1)
                cnt(nd(n)(k)) += 1 : gAt(nd(n)(k)) = v(n).group
            Next
        Next
        ' wires merge nodes; the root of each node is its smallest point index
        Dim up(pts.Count - 1) As Integer
        For i = 0 To up.Length - 1 : up(i) = i : Next
        Dim root = Function(x As Integer) As Integer
                       While up(x) <> x : x = up(x) : End While
                       Return x
                   End Function
        For n = 0 To v.Length - 1
            If v(n).tipo = enum_RLC.connector OrElse v(n).tipo = enum_RLC.oblicuo Then
                Dim a = root(nd(n)(0)), b = root(nd(n)(1))
                up(Math.Max(a, b)) = Math.Min(a, b)
            End If
        Next
        Dim gnd(pts.Count - 1), src(pts.Count - 1), inG(2)(), outG(2)() As Boolean
        For g = 1 To 2 : ReDim inG(g)(pts.Count - 1), outG(g)(pts.Count - 1) : Next
        For n = 0 To v.Length - 1
            For k = 0 To nd(n).Length - 1
                Dim x = root(nd(n)(k))
                nd(n)(k) = x
                If v(n).tipo = enum_RLC.ground Then gnd(x) = True
                If v(n).tipo = enum_RLC.source Then src(x) = True
                For g = 1 To 2
                    If v(n).group = g Then inG(g)(x) = True Else outG(g)(x) = True
                Next
            Next
        Next
        ' unknowns: one per node, then the ports' and the parts' currents; row i is the equation
        ' of unknown i (KCL for a node)
        Dim ids As New List(Of Integer), kinds As New List(Of varIDs)
        Dim cell(199, 199) As String, rhs(199) As String
        Dim rw(pts.Count - 1), vc(pts.Count - 1) As Integer
        Dim slot = Function(id As Integer, kind As varIDs) As Integer
                       ids.Add(id) : kinds.Add(kind)
                       Return ids.Count - 1
                   End Function
        Dim add = Sub(i As Integer, j As Integer, s As String, neg As Boolean)
                      If i < 0 OrElse j < 0 Then Return
                      cell(i, j) = If(cell(i, j) Is Nothing, If(neg, "-", ""), cell(i, j) & If(neg, "-", "+")) & "(" & s & ")"
                  End Sub
        For x = 0 To pts.Count - 1
            rw(x) = -1 : vc(x) = -1
            If root(x) = x AndAlso Not gnd(x) AndAlso Not (grp > 0 AndAlso src(x)) Then
                rw(x) = slot(x, varIDs.V1) : vc(x) = rw(x)
            End If
        Next
        Dim port(2) As Integer
        For g = 1 To 2
            ' where the group meets another group, else the group's loose end
            port(g) = -1
            For x = 0 To pts.Count - 1
                If rw(x) >= 0 AndAlso inG(g)(x) AndAlso outG(g)(x) AndAlso Not src(x) Then port(g) = x : Exit For
            Next
            For x = 0 To pts.Count - 1
                If port(g) < 0 AndAlso cnt(x) = 1 AndAlso gAt(x) = g AndAlso rw(root(x)) >= 0 AndAlso Not src(root(x)) Then port(g) = root(x)
            Next
            If port(g) >= 0 Then
                If grp = g Then rhs(rw(port(g))) = "1"
            Else
                Dim s = slot(-1 - g, varIDs.V1)
                add(s, s, "1", False)
                port(g) = pts.Count + g - 1
                ReDim Preserve rw(pts.Count + 1), vc(pts.Count + 1)
                rw(port(g)) = s : vc(port(g)) = s
            End If
        Next
        Dim pLd = port(enum_groupRLC.load)
        kinds(rw(pLd)) = varIDs.V3
        If shortLd Then
            ' the port is at 0 V and its column becomes the current into the short
            vc(pLd) = -1
            If idShort <> -1 Then ids(rw(pLd)) = idShort
            add(rw(pLd), rw(pLd), "1", False)
        End If
        ' current c into terminal a and out of terminal b; its row gets V(a) - V(b)
        Dim branch = Sub(c As Integer, a As Integer, b As Integer)
                         add(rw(a), c, "1", False) : add(rw(b), c, "1", True)
                         add(c, vc(a), "1", False) : add(c, vc(b), "1", True)
                     End Sub
        Dim stampY = Sub(a As Integer, b As Integer, y As String)
                         add(rw(a), vc(a), y, False) : add(rw(b), vc(b), y, False)
                         add(rw(a), vc(b), y, True) : add(rw(b), vc(a), y, True)
                     End Sub
        idISrc = -1
        For n = 0 To v.Length - 1
            Dim p = v(n), t = nd(n), id = 1000 + 4 * n
            If If(grp > 0, p.group <> grp, dropLoad AndAlso p.group = enum_groupRLC.load) Then Continue For
            Select Case p.tipo
                Case enum_RLC.R
                    stampY(t(0), t(1), "1/" & f(p.value))
                Case enum_RLC.L
                    Dim L = f(p.value * 0.000000001)
                    stampY(t(0), t(1), "1/(w*" & L & "/" & f(p.Q) & "+i*w*" & L & ")")
                Case enum_RLC.C
                    stampY(t(0), t(1), "i*w*" & f(p.value * 0.000000000001))
                Case enum_RLC.source
                    ' one 1 V constraint per source node; the current enters its KCL row
                    If vc(t(0)) >= 0 AndAlso src(t(0)) Then
                        Dim c = slot(id, varIDs.V2)
                        add(rw(t(0)), c, "1", False) : add(c, vc(t(0)), "1", False) : rhs(c) = "1"
                        src(t(0)) = False
                        If idISrc = -1 Then idISrc = id
                    End If
                Case enum_RLC.link
                    ' coupled inductors La (rlcL, nH) and Lb (reactance XLb at Fres), M = k·√(La·Lb);
                    ' flipping the part swaps them
                    With p.oLink.dlgLink
                        Dim L1 = .rlcL.value * 0.000000001, L2 = Val(.tbXL.Text) / (2 * Math.PI * .getFr(.tbFres.Text))
                        Dim La = If(p.nOrientation = 0, L1, L2), Lb = If(p.nOrientation = 0, L2, L1)
                        Dim M = f(p.value * Math.Sqrt(La * Lb))
                        Dim c1 = slot(id, varIDs.V2), c2 = slot(id + 1, varIDs.V2)
                        branch(c1, t(0), t(2)) : branch(c2, t(1), t(3))
                        add(c1, c1, "i*w*" & f(La), True) : add(c1, c2, "i*w*" & M, True)
                        add(c2, c1, "i*w*" & M, True) : add(c2, c2, "i*w*" & f(Lb), True)
                    End With
                Case enum_RLC.s2p
                    Dim s As C_S2P = p
                    If s.tipo2 = enum_RLC.transformer Then
                        ' ideal N1:N2: V(1)-V(3) = N2/N1·(V(0)-V(2)), I(0) = -N2/N1·I(1)
                        Dim k = f(s.N2 / s.N1), c = slot(id, varIDs.V2)
                        branch(c, t(1), t(3))
                        add(c, vc(t(0)), k, True) : add(c, vc(t(2)), k, False)
                        add(rw(t(0)), c, k, True) : add(rw(t(2)), c, k, False)
                    ElseIf s.fr.Length > 0 Then
                        ' port q = terminals (pl(q), mi(q)); wave rows (1-S)·V - Zo·(1+S)·I = 0 with
                        ' the _Sij/_Zo names C_SistEcsLineales resolves through the part's index
                        Dim pl = {0, 1, 4, 6}, mi = {2, 3, 5, 7}, np = t.Length \ 2, nn = n.ToString("00"), c0 = ids.Count
                        For q = 0 To np - 1
                            Dim c = slot(id + q, varIDs.V2)
                            add(rw(t(pl(q))), c, "1", False) : add(rw(t(mi(q))), c, "1", True)
                        Next
                        For i = 0 To np - 1
                            For q = 0 To np - 1
                                Dim sv = "_S" & (i + 1) & (q + 1) & nn, a = If(i = q, "1-", "-") & sv
                                add(c0 + i, vc(t(pl(q))), a, False) : add(c0 + i, vc(t(mi(q))), a, True)
                                add(c0 + i, c0 + q, "_Zo" & nn & "*(" & If(i = q, "1+", "") & sv & ")", True)
                            Next
                        Next
                    End If
            End Select
        Next
        ' With both ports on one node the source port gets an unknown of its own, equal to the
        ' node's voltage: grafico.getPoints negates the source-port value in place.
        Dim rSrc = rw(port(enum_groupRLC.source))
        If grp = 0 AndAlso port(enum_groupRLC.source) = port(enum_groupRLC.load) Then
            rSrc = slot(-2, varIDs.V1)
            add(rSrc, rSrc, "1", False) : add(rSrc, vc(port(enum_groupRLC.source)), "1", True)
        End If
        Dim nEq = ids.Count
        r.A = New RPN(nEq - 1, nEq - 1) {} : r.b = New RPN(nEq - 1) {}
        For i = 0 To nEq - 1
            For j = 0 To nEq - 1
                If cell(i, j) IsNot Nothing Then r.A(i, j) = RPN.parse(cell(i, j), True)
            Next
            If rhs(i) IsNot Nothing Then r.b(i) = RPN.parse(rhs(i), True)
        Next
        r.nomVars = ids.ToArray : r.vVars = kinds.ToArray : r.nEqs = nEq
        r.nomVSrc = ids(rSrc)
        r.nomVLd = ids(rw(port(If(grp > 0, grp, 2))))
        Return r
    End Function
End Class
End Namespace
