Imports W = WinDipoles.Windipoles

Public Class AnalysisTests
    Shared Function Part(t As enum_RLC, v As Double, x0%, y0%, x1%, y1%, Optional g% = 0, Optional t2 As enum_RLC = enum_RLC.empty) As C_RLC
        Dim a As New Point(x0, y0), b As New Point(x1, y1)
        Dim r As C_RLC = If(t = enum_RLC.s2p, New C_S2P(Nothing, v, t, a, b, True, 0, t2), New C_RLC(Nothing, v, t, a, b, True, 0, t2))
        r.group = g
        Return r
    End Function

    ' The example circuit's frame: 50 ohm source (39,49)-(99,49), load port (159,49), 50 ohm load;
    ' parts go between x 99 and 159. Runs grafico.getPoints over 1-30 MHz as the panel paint does.
    Shared Function Sweep(gain As String, ParamArray user() As C_RLC) As C_Analyse
        Dim f = MainForm.Fresh()
        W.vRLC(0) = {Part(enum_RLC.R, 50, 39, 49, 39, 109, 1), Part(enum_RLC.source, 0, 39, 109, 39, 110, 1),
            Part(enum_RLC.connector, 0, 39, 49, 99, 49, 1), Part(enum_RLC.connector, 0, 159, 49, 219, 49, 2),
            Part(enum_RLC.R, 50, 219, 49, 219, 109, 2), Part(enum_RLC.ground, 0, 219, 109, 219, 119, 2)}.Concat(user).ToArray
        W.vMrk2(0) = {}
        W.vExtras(0).yf = -90
        f.mnGain.SelectedIndex = If(gain = "P", 0, 1)
        W.grf = New grafico(f) : W.grfB = New grafico(f)
        W.grf.setParameters(True, 1000000.0, 30000000.0, 10, -90, 1, 1, 1, 0, False)
        W.grfB.setParameters(True, 1000000.0, 30000000.0, 0, 200, 1, 1, 1, 1, False)
        W.grf.getBackground(600, 400) : W.grfB.getBackground(600, 400)
        Return W.grf.getPoints(New C_Analyse)
    End Function
    Shared Function Zin() As Double
        Return W.ZinMx.Y * W.grfB.ytg2 + W.grfB.ya2
    End Function
    Shared Function Zout() As Double
        Return W.ZoutMx.Y * W.grfB.ytg2 + W.grfB.ya2
    End Function

    ' 50 ohm source, series 100 ohm, 50 ohm load: gain and return loss -6.02 dB, Zin = Zout = 150.
    <Theory>
    <InlineData("V")>
    <InlineData("P")>
    Sub SeriesR(gain As String)
        Sweep(gain, Part(enum_RLC.R, 100, 99, 49, 159, 49))
        Assert.Equal(-6.0206, W.Gmn.Y, 3)
        Assert.Equal(-6.0206, W.Gmx.Y, 3)
        Assert.Equal(-6.0206, W.RLmn.Y, 3)
        Assert.Equal(150, Zin(), 3)
        Assert.Equal(150, Zout(), 3)
    End Sub

    ' Series 1 uH, Q 200: gain 20·log10|100/(100 + wL/200 + jwL)| at the sweep's two ends.
    <Fact>
    Sub SeriesL()
        Dim L = Part(enum_RLC.L, 1000, 99, 49, 159, 49) : L.Q = 200
        Dim oA = Sweep("V", L)
        For Each m In {oA.mrkG, oA.mrk}
            Dim x = 2 * Math.PI * W.ptFr(m.fr - W.grf.xLeft) * 0.000001
            Assert.Equal(20 * Math.Log10(100 / Math.Sqrt((100 + x / 200) ^ 2 + x * x)), m.dbG, 6)
        Next
        Assert.InRange(W.ptFr(oA.mrk.fr - W.grf.xLeft), 29000000.0, 30000000.0)
    End Sub

    ' Ideal 1:2 transformer: the 50 ohm load is seen as 12.5 ohm, the source as 200 ohm.
    <Fact>
    Sub Transformer()
        Dim t As C_S2P = Part(enum_RLC.s2p, 0, 99, 49, 159, 49, 0, enum_RLC.transformer)
        t.N1 = 1 : t.N2 = 2
        Sweep("V", t, Part(enum_RLC.ground, 0, 99, 109, 99, 119), Part(enum_RLC.ground, 0, 159, 109, 159, 119))
        Assert.Equal(12.5, Zin(), 3)
        Assert.Equal(200, Zout(), 3)
        Assert.Equal(20 * Math.Log10(0.8), W.Gmx.Y, 4)
    End Sub

    ' Matched through line from a Touchstone table: 0 dB, 50 ohm. Cascaded before a coupler, whose
    ' w cells are solved after the S cells, it must leave the coupler's curve as it is alone.
    <Fact>
    Sub S2PThroughLine()
        Dim thru = Function(x%, y%) As C_S2P
                       Dim s As C_S2P = Part(enum_RLC.s2p, 0, x, y, x + 60, y, 0, enum_RLC.s2p)
                       s.text = "# MHZ S RI R 50" & vbLf & "0.1 0 0 1 0 1 0 0 0" & vbLf & "100 0 0 1 0 1 0 0 0" & vbLf
                       s.getFreq()
                       Return s
                   End Function
        Dim gnd = Function(x%, y%) Part(enum_RLC.ground, 0, x, y, x, y + 10)
        Dim link = Function(x%, y%) As C_RLC
                       Dim l = Part(enum_RLC.link, 0.5, x, y, x + 60, y)
                       l.oLink.dlgLink.rlcL.value = 1000
                       Return l
                   End Function
        Sweep("V", thru(99, 49), gnd(99, 109), gnd(159, 109))
        Assert.Equal(0, W.Gmn.Y, 5)
        Assert.Equal(50, Zin(), 3)
        Sweep("V", link(99, 49), gnd(99, 109), gnd(159, 109))
        Dim alone = W.Gmx.Y
        Sweep("V", Part(enum_RLC.connector, 0, 99, 49, 99, 189), thru(99, 189), link(159, 189),
              Part(enum_RLC.connector, 0, 219, 49, 219, 189), gnd(99, 249), gnd(159, 249), gnd(219, 249))
        Assert.Equal(alone, W.Gmx.Y, 4)
    End Sub

    ' The option line's reference impedance is read with "." as the decimal point on a
    ' comma-decimal locale too.
    <Theory>
    <InlineData("de-DE")>
    <InlineData("fr-FR")>
    Sub S2PReferenceImpedanceOnACommaLocale(locale As String)
        Dim s As C_S2P = Part(enum_RLC.s2p, 0, 99, 49, 159, 49, 0, enum_RLC.s2p)
        s.text = "# MHZ S RI R 75.5" & vbLf & "0.1 0 0 1 0 1 0 0 0" & vbLf
        Dim c = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(locale)
        Try
            s.getFreq()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = c
        End Try
        Assert.Equal(75.5, s.Zo)
    End Sub

    ' Nothing between source and load: no short-circuit current, so Zout falls back to the source
    ' impedance and the return loss sits at the floor.
    <Fact>
    Sub NoSourceConnected()
        Dim oA = Sweep("V")
        Assert.Equal(50, Zout(), 3)
        Assert.Equal(-90, W.RLmn.Y, 6)
        Assert.Equal(-90, oA.mrk.dbG, 6)
    End Sub
End Class
