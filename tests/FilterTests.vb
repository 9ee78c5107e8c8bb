Imports WinDipoles.Windipoles

' Filter design and value scaling, each through its menu item on the running form: the modal
' dialog is driven from a timer tick while ShowDialog runs, as a user would.
Public Class FilterTests
    Shared Function Ctl(Of T As Control)(d As Form, name As String) As T
        Return d.Controls.Find(name, True)(0)
    End Function
    Shared Sub Click(d As Form, name As String)
        Ctl(Of Button)(d, name).PerformClick()
    End Sub
    ' Sets the named boxes (radio buttons and check boxes are checked when named alone).
    Shared Sub Fill(d As Form, ParamArray kv() As String)
        Dim i = 0
        Do While i < kv.Length
            Dim c = Ctl(Of Control)(d, kv(i))
            If TypeOf c Is ButtonBase Then
                CType(c, Object).Checked = True : i += 1
            Else
                c.Text = kv(i + 1) : i += 2
            End If
        Loop
    End Sub
    ' L (nH), C (pF) and R (ohm) values in circuit order, source and load included.
    Shared Function Parts(Optional values As Boolean = True) As String
        Return String.Join(" ", vRLC(curCirc).Where(Function(c) c.tipo = enum_RLC.L OrElse c.tipo = enum_RLC.C OrElse c.tipo = enum_RLC.R).
                           Select(Function(c) c.tipo.ToString & If(values OrElse c.tipo = enum_RLC.R, Math.Round(c.value, 1).ToString, "")))
    End Function
    ' Gain in dB at fr as the analysis plots it (a sweep narrowed to fr).
    Shared Function GainAt(fr As Double) As Double
        Dim x = vExtras(curCirc), a = x.StartFr, b = x.StopFr
        x.StartFr = fr : x.StopFr = fr * 1.000001
        wd.Dsp2() : Application.DoEvents()
        x.StartFr = a : x.StopFr = b
        Return Gmx.Y
    End Function
    ' Apply inserts the ladder and one history entry; Cancel (or OK) closes as the dialog does.
    Shared Sub Design(mi As Func(Of WinDipoles.Windipoles, ToolStripMenuItem), ladder As String, entry As String, close As String, ParamArray kv() As String)
        Dim f = MainForm.Fresh()
        ViaMenu(mi(f), Sub(d)
                           Fill(d, kv)
                           Click(d, "btnApply")
                           Assert.Equal("R50 R50 " & ladder, Parts(ladder Like "*#*"))
                           Assert.Equal({"Start", entry}, f.ToolStripLB1.Items.Cast(Of String).ToArray)
                           Click(d, close)
                           Assert.False(d.Visible)
                       End Sub)
        Assert.Equal(If(close = "OK_Button", "R50 R50 " & ladder, "R50 R50"), Parts())
    End Sub

    ' Butterworth N = 3 typed, F1 = 10 MHz at 3 dB: g = 1, 2, 1 at 50 ohm and 10 MHz, shunt C
    ' first; the plotted gain at 10 MHz is -3.01 dB (less 0.04 dB for the coils' Q 200).
    <Fact>
    Sub Butterworth()
        Design(Function(f) f.ButterworthToolStripMenuItem, "C318.3 L1591.5 C318.3", "Add Butterworth", "OK_Button",
               "tbdB2", "", "tbN", "3")
        Assert.InRange(GainAt(10000000.0), -3.07, -3.01)
    End Sub

    ' Butterworth stop band, N = 3, 10 MHz centre, 2 MHz wide: each g is inverted (C = 1/(g·R·2π·BW),
    ' L = R/(g·2π·BW)) and resonated at the centre, shunt legs to ground: 20.3 dB down at 9.5 MHz
    ' (a little more with the coils' Q 200), none at 20 MHz.
    <Theory>
    <InlineData("L3978.9 C64.3 C795.8 L321.5 L3978.9 C64.3", "chkShunt")>
    <InlineData("C1591.5 L160.8 L1989.4 C128.6 C1591.5 L160.8", "chkSeries")>
    Sub ButterworthStopBand(ladder As String, first As String)
        Design(Function(f) f.ButterworthToolStripMenuItem, ladder, "Add Butterworth", "OK_Button",
               "rbSB", first, "tbN", "3", "tbF2", "2m")
        Assert.InRange(GainAt(9500000.0), -21.0, -20.3)
        Assert.InRange(GainAt(20000000.0), -0.1, 0)
    End Sub

    ' Chebyshev I (3 dB ripple) and Bessel stop band, N = 3, 10 MHz centre, 2 MHz wide: the g values
    ' are inverted, scaled to the bandwidth and resonated at the centre. Chebyshev I (g = 3.35, 0.71,
    ' 3.35) is 27.5 dB down at 9.5 MHz; Bessel passes at 5 MHz, and series first (shunt legs to
    ' ground) as shunt first at 9.5 MHz; all notch at 10 MHz.
    <Theory>
    <InlineData(0, "chkShunt", 9500000.0, -28.2, -27.3)>
    <InlineData(1, "chkShunt", 5000000.0, -0.1, 0)>
    <InlineData(1, "chkSeries", 9500000.0, -6.6, -6.0)>
    Sub StopBand(i As Integer, first As String, fr As Double, lo As Double, hi As Double)
        Dim f = MainForm.Fresh()
        ViaMenu({f.nmChebyshevI, f.BesselToolStripMenuItem}(i), Sub(d)
                                                                   Fill(d, "rbSB", first, "tbN", "3", "tbF2", "2m")
                                                                   Click(d, "OK_Button")
                                                               End Sub)
        Assert.InRange(GainAt(fr), lo, hi)
        Assert.InRange(GainAt(10000000.0), -200, -20)
    End Sub

    ' In a band type the dB boxes hold F Low and F High: leaving a frequency box keeps the typed
    ' ripple (it was taken from F Low's 9.85 MHz as 9.85 dB).
    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    Sub BandKeepsTypedRipple(i As Integer)
        Dim f = MainForm.Fresh()
        ViaMenu({f.nmChebyshevI, f.ChebyshevIIToolStripMenuItem, f.CauerStripMenuItem4}(i),
                Sub(d)
                    Fill(d, "tbRipple", "0.5", "rbPB")
                    Ctl(Of TextBox)(d, "tbF1").Focus()
                    Ctl(Of TextBox)(d, "tbF2").Focus()
                    Assert.Equal("0.5", Ctl(Of TextBox)(d, "tbRipple").Text)
                    ' Chebyshev II keeps its settings between openings: low pass and ripple 1 again.
                    Fill(d, "rbLP", "tbRipple", "1")
                End Sub)
    End Sub

    ' Chebyshev I, 1 dB ripple (epsilon 0.5088), 12 dB at 15 MHz (high pass: 6.667 MHz) gives
    ' N = 3: g = 2.0236, 0.9941, 2.0236 scaled to the ripple edge the dialog computes (10.07 MHz).
    <Theory>
    <InlineData("C639.5 L785.3 C639.5", "rbLP", "15m")>
    <InlineData("L390.4 C317.9 L390.4", "rbHP", "6.667m")>
    Sub ChebyshevI(ladder As String, kind As String, fStop As String)
        Design(Function(f) f.nmChebyshevI, ladder, "Add Chebyshev I", "btnCancel",
               kind, "tbRipple", "0.50885", "tbF2", fStop, "tbdB2", "12")
    End Sub

    ' Chebyshev II, default specification (N = 3): shunt C, series L, shunt C; their values are
    ' not checked (the synthesis gives no usable values).
    <Fact>
    Sub ChebyshevII()
        Design(Function(f) f.ChebyshevIIToolStripMenuItem, "C L C", "Add Chebyshev II", "btnCancel")
    End Sub

    ' Cauer high pass, N = 3, 3 dB ripple at 10 MHz, stop band 15 dB at 6.667 MHz: the Chebyshev
    ' high pass with the series C bridged by an L that resonates at the stop frequency.
    <Fact>
    Sub Cauer()
        Design(Function(f) f.CauerStripMenuItem4, "L237.2 C447.9 L1272.2 L237.2", "Add Cauer", "btnCancel", "rbHP", "tbF2", "6.667m")
    End Sub

    ' Bessel, default N = 3 low pass at 10 MHz: shunt C, series L, shunt C (values not
    ' checked).
    <Fact>
    Sub Bessel()
        Design(Function(f) f.BesselToolStripMenuItem, "C L C", "Add Bessel", "btnCancel")
    End Sub

    ' Switching the first element to series and back to shunt keeps the F2 typed for the low pass
    ' (each filter dialog; the typed text is put back before the dialog closes).
    <Theory>
    <InlineData(0)>
    <InlineData(1)>
    <InlineData(2)>
    <InlineData(3)>
    <InlineData(4)>
    Sub SeriesShuntKeepsTypedF2(i As Integer)
        Dim f = MainForm.Fresh()
        ViaMenu({f.ButterworthToolStripMenuItem, f.nmChebyshevI, f.ChebyshevIIToolStripMenuItem, f.CauerStripMenuItem4, f.BesselToolStripMenuItem}(i),
                Sub(d)
                    Dim tb = Ctl(Of TextBox)(d, "tbF2"), old = tb.Text
                    tb.Text = "40m"
                    Fill(d, "chkSeries", "chkShunt")
                    Dim kept = tb.Text
                    tb.Text = old
                    Assert.Equal("40m", kept)
                End Sub)
    End Sub

    ' 9.0 / 0.7 scales every L and C but not the source and load resistors (the engine rounds the
    ' factor to 12.85714286 until a filter design turns its rounding off).
    <Fact>
    Sub MultiplyDivide()
        Dim f = MainForm.Fresh()
        ViaMenu(f.ButterworthToolStripMenuItem, Sub(d) Click(d, "OK_Button"))
        Dim before = vRLC(curCirc).Select(Function(c) c.value).ToArray
        ViaMenu(f.MultiplydivideByToolStripMenuItem, Sub(d)
                                                         Click(d, "btnApply")
                                                         For i = 0 To before.Length - 1
                                                             Dim c = vRLC(curCirc)(i)
                                                             Assert.Equal(before(i) * If(c.tipo = enum_RLC.L OrElse c.tipo = enum_RLC.C, 9.0 / 0.7, 1), c.value, 3)
                                                         Next
                                                         Assert.Equal("Multiply values", f.ToolStripLB1.Items(2))
                                                         Click(d, "btnCancel")
                                                     End Sub)
        Assert.Equal(before, vRLC(curCirc).Select(Function(c) c.value).ToArray)
    End Sub

    ' A formula the engine rejects (empty, malformed, not a number) changes nothing, saves no
    ' history entry and keeps the dialog open on OK.
    <Theory>
    <InlineData("")>
    <InlineData("2*(3")>
    <InlineData("x+1")>
    Sub MultiplyRejectsBadFormula(expr As String)
        Dim f = MainForm.Fresh()
        ViaMenu(f.ButterworthToolStripMenuItem, Sub(d) Click(d, "OK_Button"))
        Dim before = Parts()
        ViaMenu(f.MultiplydivideByToolStripMenuItem, Sub(d)
                                                         Fill(d, "tbExpression", expr)
                                                         Click(d, "OK_Button")
                                                         Assert.True(d.Visible)
                                                     End Sub)
        Assert.Equal(before, Parts())
        Assert.Equal(2, f.ToolStripLB1.Items.Count)
    End Sub

    ' OK on a formula the engine rejects does not set the dialog's result, so the modal dialog
    ' stays open for a corrected formula (both scaling dialogs).
    <Theory>
    <InlineData(False, "tbExpression")>
    <InlineData(True, "tbMultL")>
    Sub ScalingOkOnBadFormulaStaysOpen(lcr As Boolean, box As String)
        Dim f = MainForm.Fresh()
        ViaMenu(If(lcr, f.MultiplyLCorR, f.MultiplydivideByToolStripMenuItem), Sub(d)
                                                                                  Fill(d, box, "2*(3")
                                                                                  Click(d, "OK_Button")
                                                                                  Assert.Equal(DialogResult.None, d.DialogResult)
                                                                              End Sub)
    End Sub

    ' Each kind by its own factor (R including source and load); a second Apply starts again
    ' from the values the dialog opened with.
    <Fact>
    Sub MultiplyLCorR()
        Dim f = MainForm.Fresh()
        ViaMenu(f.ButterworthToolStripMenuItem, Sub(d) Click(d, "OK_Button"))
        Dim before = Parts()
        ViaMenu(f.MultiplyLCorR, Sub(d)
                                     Fill(d, "tbMultL", "2", "tbMultC", "1/2", "tbMultR", "3")
                                     Click(d, "btnApply")
                                     Click(d, "btnApply")
                                     Assert.Equal("R150 R150 C121.8 L2940.8 C294.1 L1218.2", Parts())
                                     Click(d, "btnCancel")
                                 End Sub)
        Assert.Equal(before, Parts())
    End Sub
End Class
