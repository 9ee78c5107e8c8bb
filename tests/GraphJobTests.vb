Imports System.Reflection
Imports WinDipoles.Windipoles
Imports T = FilterTests
Imports A = AnalysisTests

' Blocks, transformer, coupler, plots, view options, range, markers, overlap, matching and image
' export on the started form, through its menu items and handlers;
' modal dialogs are answered from MainForm.Modal. Circuits hang between the source port (99,49)
' and a wire (159,49)-(559,49) to the load; blocks at (99,49) have their lower ends grounded.
Public Class GraphJobTests
    Shared ReadOnly Dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "graphjobs")).FullName

    Shared Sub Wire(f As WinDipoles.Windipoles)
        f.nouRLC({New Point(159, 49), New Point(559, 49)}, enum_RLC.oblicuo, True, False)
        For Each x In {99, 159} : f.nouRLC({New Point(x, 109), Point.Empty}, enum_RLC.ground, False, False) : Next
        posMouse = New Point(99, 49)
    End Sub
    Shared Function Series(kind As enum_RLC, v#) As WinDipoles.Windipoles
        Dim f = EditingTests.Fresh0() : Wire(f) : vMrk2(0) = {}
        f.nouRLC({New Point(99, 49), Point.Empty}, kind, False, True).value = v
        Return f
    End Function
    ' The edit's redraw at once (DSP waits for a timer): curves, extremes, read-out.
    Shared Sub Plot()
        wd.Dsp2() : Application.DoEvents()
    End Sub
    Shared Sub Yes(d As Form)
        d.DialogResult = DialogResult.Yes
    End Sub
    ' Types the path into Mono's file dialog once its file view has settled.
    Shared Sub PickFile(d As Form, file$)
        For i = 1 To 20 : Application.DoEvents() : Threading.Thread.Sleep(20) : Next
        d.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
        d.Controls.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
    End Sub
    Shared Function Answer(s$) As Action(Of Form)
        Return Sub(d)
                   d.Controls.OfType(Of TextBox).First.Text = s
                   d.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
               End Sub
    End Function
    Shared Sub MouseA(ev$, p As Point)
        GetType(C_PanelA).GetMethod(ev, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panelA, {panelA, New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0)})
    End Sub

    ' Add S2P loads a matched 6 dB attenuator. With its second port still open the curves
    ' stay those of the open circuit; the graph takes the file's range and a label its name.
    ' Wired: gain -6.02 dB, Zin = 50 ohm.
    <Fact>
    Sub S2P_block()
        Dim f = EditingTests.Fresh0() : posMouse = New Point(99, 49)
        Dim file = IO.Path.Combine(Dir, "att6.s2p")
        IO.File.WriteAllText(file, "# MHZ S RI R 50" & vbCrLf & "0.1 0 0 0.5 0 0.5 0 0 0" & vbCrLf & "50 0 0 0.5 0 0.5 0 0 0" & vbCrLf)
        MainForm.Modal(Sub() MainForm.Handler("btn_Click", f.AddS2PToolStripMenuItem), Sub(d) PickFile(d, file), AddressOf Yes, AddressOf Yes)
        Plot()
        Assert.Equal(-90, RLmn.Y, 6)
        Assert.Equal({100000.0, 50000000.0}, {vExtras(0).StartFr, vExtras(0).StopFr})
        Assert.Equal("att6.s2p", vLb(0).Last.Str)
        Wire(f) : Plot()
        Assert.Equal(-6.0206, Gmx.Y, 3) : Assert.Equal(-6.0206, Gmn.Y, 3)
        Assert.Equal(50, A.Zin(), 1)
    End Sub

    ' A 3-port record spans three lines, a 4-port one four: S21 (0.5 at 1 MHz, 0.3 at 2 MHz) and the
    ' frequencies come out with the three points put between the records.
    <Theory>
    <InlineData(3, enum_RLC.s3p)>
    <InlineData(4, enum_RLC.s4p)>
    Sub Touchstone_multiport_records(n%, t2 As enum_RLC)
        Dim rec = Function(f$, s21$) f & String.Concat(Enumerable.Range(0, n * n).Select(Function(k) If(k Mod n = 0 AndAlso k > 0, vbLf, "") & If(k = n, " " & s21 & " 0", " 0 0")))
        Dim b As C_S2P = A.Part(enum_RLC.s2p, 0, 99, 49, 159, 49, 0, t2)
        b.text = "# MHZ S RI R 50" & vbLf & rec("1", "0.5") & vbLf & rec("2", "0.3") & vbLf
        b.getFreq()
        Assert.Equal({1000000.0, 1250000.0, 1500000.0, 1750000.0, 2000000.0}, b.fr)
        Assert.Equal({0.5, 0.3}, {b.S(0)(n).Re, b.S(4)(n).Re})
    End Sub

    ' Add Transformer asks N1:N2; 1:2 shows the 50 ohm load as 12.5 ohm and the source as
    ' 200 ohm, gain 20·log10(0.8). A double-click asks again: "2 1" reads 2:1.
    <Fact>
    Sub Ideal_transformer()
        Dim f = EditingTests.Fresh0() : Wire(f)
        MainForm.Modal(Sub() MainForm.Handler("btn_Click", f.AddTransformerToolStripMenuItem), Answer("1:2"))
        Plot()
        Assert.Equal(12.5, A.Zin(), 1) : Assert.Equal(200, A.Zout(), 1)
        Assert.Equal(20 * Math.Log10(0.8), Gmx.Y, 3)
        MainForm.Modal(Sub() EditingTests.M("me_MouseDoubleClick", 129, 79), Answer("2 1"))
        Plot()
        Dim t As C_S2P = vRLC(0).Last
        Assert.Equal({2.0, 1.0}, {t.N1, t.N2})
        Assert.Equal(12.5, A.Zout(), 1)
    End Sub

    ' A new coupler has k = 1. Its dialog sets La (Calc. Fres. reads the L box) and k, and
    ' the gain at 10 MHz is that of the coils' T equivalent (Lb from XLb = 50 ohm at 10 MHz). The
    ' upper half of ± adds 0.01; Cancel puts k back, and with no edit keeps everything.
    <Fact>
    Sub Inductive_coupler()
        Dim f = EditingTests.Fresh0() : Wire(f)
        MainForm.Handler("btn_Click", f.AddInductiveCouplerToolStripMenuItem)
        Assert.Equal(1, vRLC(0).Last.value)
        Dim dlg = Sub(k$, btn$) MainForm.Modal(Sub() EditingTests.M("me_MouseDoubleClick", 129, 79),
                                               Sub(d)
                                                   If k <> "" Then T.Fill(d, "tbLvalue", "795.8", "tbk", k) : T.Click(d, "btnFres")
                                                   T.Click(d, btn)
                                               End Sub)
        dlg("0.5", "OK")
        Dim w = 2 * Math.PI * 10000000.0, La = 0.0000007958, Lb = 50 / w, M = 0.5 * Math.Sqrt(La * Lb), j = Numerics.Complex.ImaginaryOne
        Dim Z2 = j * w * (Lb - M) + 50, Zp = 1 / (1 / (j * w * M) + 1 / Z2), Zi = j * w * (La - M) + Zp
        Assert.Equal(20 * Math.Log10(2 * (Zp / (50 + Zi) * 50 / Z2).Magnitude), T.GainAt(10000000.0), 3)
        EditingTests.Click(155, 61)
        dlg("", "Cancel_Button") : dlg("0.3", "Cancel_Button")
        Assert.Equal(0.51, vRLC(0).Single(Function(c) c.tipo = enum_RLC.link).value, 6)
    End Sub

    ' The example circuit (series 100 ohm) and View ▸ Redraw: gain and return loss -6.02 dB
    ' in both gain modes, also in the |G|max / |G|min read-out and the return loss maximum;
    ' Zin = Zout = 150 ohm, its minimum found in the sweep. A wider window redraws the gain graph
    ' at its new size.
    <Fact>
    Sub Analyse_and_plot()
        Dim f = Series(enum_RLC.R, 100)
        For Each g In {1, 0}
            f.mnGain.SelectedIndex = g
            f.ToolStripMenuItem2.PerformClick() : Plot()
            Assert.Equal({-6.0206, -6.0206, -6.0206}, {oA(0).mrkG.dbG, oA(0).mrk.dbG, RLmn.Y}.Select(Function(x) Math.Round(x, 4)))
            Assert.Equal(150, A.Zin(), 1) : Assert.Equal(150, A.Zout(), 1)
            Assert.Equal(-6.0206, RLmx.Y, 3) : Assert.InRange(ZoutMn.X, 0, ptFr.Length - 1)
        Next
        f.Width += 40
        For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(20) : Next
        Assert.Equal(f.SplitContainer2.Panel1.Size, panelA.Size)
        f.Width -= 40
    End Sub
    ' A wire joins the ports and 100 pF goes to ground at the load: at 10 MHz the load voltage
    ' lags by 8.9°, drawn as 180 + 8.9; gain stays 20·log10 of 2·|Zp/(50 + Zp)|.
    <Fact>
    Sub Phase_with_ports_on_one_node()
        Dim f = Series(enum_RLC.connector, 0)
        f.nouRLC({New Point(159, 49), Point.Empty}, enum_RLC.C, False, False).value = 100
        Dim Zp = 1 / (1 / 50 + Numerics.Complex.ImaginaryOne * 2 * Math.PI * 0.001), v = Zp / (50 + Zp)
        Assert.Equal(20 * Math.Log10(2 * v.Magnitude), T.GainAt(10000000.0), 3)
        Assert.Equal(180 - v.Phase * 180 / Math.PI, Phmx.Y, 0)
    End Sub
    ' A block not wired yet (a floating, singular part of the system) leaves the curves as they are.
    <Fact>
    Sub Unwired_block_changes_nothing()
        Dim s As C_S2P = A.Part(enum_RLC.s2p, 0, 299, 169, 359, 169, 0, enum_RLC.s2p)
        s.text = "# MHZ S RI R 50" & vbLf & "0.1 0 0 0.5 0 0.5 0 0 0" & vbLf & "100 0 0 0.5 0 0.5 0 0 0" & vbLf
        s.getFreq()
        A.Sweep("V", A.Part(enum_RLC.R, 100, 99, 49, 159, 49), s)
        Assert.Equal({150, -6.0206}, {Math.Round(A.Zout(), 3), Math.Round(RLmn.Y, 4)})
    End Sub

    ' With a 200 ohm load the voltage gain is 2·200/350 (above 0 dB, |G|min too) and the
    ' power gain 4·50·(200/350)²/200. Phase draws at mid-height for 0°, Logarithmic turns both
    ' graphs, tiling splits the area in half either way, and without Zin and Zout graphs the lower
    ' pane goes.
    <Fact>
    Sub Graph_view_options()
        Dim f = Series(enum_RLC.R, 100)
        vRLC(0).Single(Function(c) c.group = enum_groupRLC.load AndAlso c.tipo = enum_RLC.R).value = 200
        f.mnGain.SelectedIndex = 1 : Plot()
        Assert.Equal(20 * Math.Log10(400 / 350), oA(0).mrk.dbG, 3)
        f.mnGain.SelectedIndex = 0 : f.mnPhase.PerformClick() : f.LogarithmicToolStripMenuItem.PerformClick() : Plot()
        Assert.Equal(10 * Math.Log10(200 * (200 / 350) ^ 2 / 200), Gmx.Y, 3)
        Assert.Equal((grf.yTop + grf.yBottom) / 2, oA(0).selRet.ptsPhase(9).Y, 0)
        Assert.True(grf.blog And grfB.blog)
        f.mnPhase.PerformClick() : f.LogarithmicToolStripMenuItem.PerformClick()
        Dim s = f.SplitContainer2
        For Each h In {False, True}
            f.OrientHorizontalyMenuItem.Checked = h
            Assert.InRange(If(h, s.Panel1.Height - s.Panel2.Height, s.Panel1.Width - s.Panel2.Width), -10, 10)
        Next
        f.mnZinGraph.PerformClick() : f.mnZoutGraph.PerformClick()
        Assert.True(s.Panel2Collapsed)
        f.mnZinGraph.PerformClick() : f.mnZoutGraph.PerformClick()
        Assert.False(s.Panel2Collapsed)
    End Sub

    ' Start/Stop Fr., Maximum Zin/out and Max dB (Enter) set the axes, Max dB keeping the
    ' bottom; the wheel over the middle of the gain graph narrows the span to 95 % (one of two
    ' events acts) and Redraw puts the range back, every time.
    <Fact>
    Sub Frequency_range_and_scales()
        Dim f = Series(enum_RLC.R, 100)
        Dim enter = Sub(t As ToolStripItem, s$, h$)
                        t.Text = s : MainForm.Handler(h, t, New KeyEventArgs(Keys.Enter))
                    End Sub
        enter(f.tbStartFr, "1M", "tbStartFr_KeyDown") : enter(f.tbStopFr, "10 MHz", "tbStopFr_KeyDown")
        enter(f.tbMaxZinOut, "100", "tbMaxZinOut_KeyDown") : enter(f.MxdbToolStripMenuItem, "0", "MxdbToolStripMenuItem_KeyDown")
        Plot()
        Assert.Equal({1000000.0, 10000000.0, 100, 0, -90}, {grf.xi, grf.xf, grfB.yf, grf.yi, grf.yf})
        Dim wheel = GetType(WinDipoles.Windipoles).GetMethod("panelA_MouseWheel", BindingFlags.NonPublic Or BindingFlags.Static)
        For k = 1 To 2
            For n = 1 To 2 : wheel.Invoke(Nothing, {panelA, New MouseEventArgs(MouseButtons.None, 0, (grf.xLeft + grf.xRight) \ 2, 100, -120)}) : Next
            Assert.Equal(0.95 * 9000000.0, vExtras(0).StopFr - vExtras(0).StartFr, 0)
            f.ToolStripMenuItem2.PerformClick()
            Assert.Equal({1000000.0, 10000000.0}, {vExtras(0).StartFr, vExtras(0).StopFr})
        Next
    End Sub

    ' A marker at 8 MHz on the parameter of column c (1 gain, 4 Zin), through the markers dialog.
    Shared Sub AddMarker(c%)
        MainForm.Modal(Sub() MouseA("C_PanelA_MouseDoubleClick", Point.Empty),
                       Sub(d)
                           Dim m As dlg_Marker2 = d
                           T.Click(d, "btnAddMkr2")
                           For Each k In {c, 6, 11} : m.setDataGridView(k, 0) : Next
                           m.DataGridView1.Item(10, 0).Value = "8M"
                           T.Click(d, "OK_Button")
                       End Sub)
    End Sub
    ' A double-click on the gain graph opens the markers dialog; a gain marker at 8 MHz
    ' (Add marker, Gain, Freq., Display, Frequency "8M") gives the tooltip over it frequency and
    ' gain (1 uH in series, to a pixel); dragging it 10 pixels right moves it 10 samples on, and
    ' OK in the dialog keeps that frequency to the hertz.
    <Fact>
    Sub Markers()
        Dim f = Series(enum_RLC.L, 1000)
        AddMarker(1) : Plot()
        Dim mk = vMrk2(0)(0), p = Point.Round(oA(0).selRet.ptsGanancia(mk.iFr)) - New Size(2, 2)
        MouseA("C_PanelA_MouseMove", p)
        Dim tip = Split(f.ToolTip1.GetToolTip(panelA), vbCrLf), x = 2 * Math.PI * 8, g = 20 * Math.Log10(100 / Math.Sqrt((100 + x / 200) ^ 2 + x * x))
        Assert.Equal("8,000,000 Hz", tip(0))
        Assert.InRange(Val(tip(1)), g + grf.ytg2, g - grf.ytg2)
        Dim i = mk.iFr
        MouseA("C_PanelA_MouseDown", p) : MouseA("C_PanelA_MouseMove", p + New Size(10, 0)) : MouseA("C_PanelA_MouseUp", p)
        Assert.Equal(ptFr(i + 10), mk.FrFrom)
        MainForm.Modal(Sub() MouseA("C_PanelA_MouseDoubleClick", Point.Empty), Sub(d) T.Click(d, "OK_Button"))
        Assert.Equal(ptFr(i + 10), vMrk2(0)(0).FrFrom)
    End Sub

    ' A frequency marker dragged far right, on the gain graph (c = 1) or the Zin graph (c = 4),
    ' stops on the last sample.
    <Theory>
    <InlineData(1)>
    <InlineData(4)>
    Sub Marker_dragged_past_the_last_sample(c%)
        Dim f = Series(enum_RLC.L, 1000)
        AddMarker(c) : Plot() : panelB.Refresh()
        Dim mk = vMrk2(0)(0), pnl As Control = If(c = 1, panelA, panelB)
        Dim p = Point.Round(If(c = 1, oA(0).selRet.ptsGanancia, oA(0).selRet.ptsZsrc)(mk.iFr)) - New Size(2, 2)
        For Each ev In {"MouseMove", "MouseDown", "MouseMove", "MouseUp"}
            pnl.GetType().GetMethod(pnl.GetType().Name & "_" & ev, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance) _
                .Invoke(pnl, {pnl, New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0)})
            p.X += If(ev = "MouseDown", 1000, 0)
        Next
        Assert.Equal(ptFr.Last, mk.FrFrom)
    End Sub

    ' A Zin marker on tab 0 does not blank the graphs of a new tab without markers.
    <Fact>
    Sub Tab_without_markers_after_Zin_marker()
        Dim f = Series(enum_RLC.R, 100)
        AddMarker(4) : Plot()
        f.NewToolStripMenuItem.PerformClick() : Plot()
        ' The X server maps the new tab's panels, so their paint may come a little later.
        For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(20) : Next
        Assert.False(bAnalyseError(curCirc))
        Assert.NotNull(oA(curCirc).selRet.ptsZsrc)
        MainForm.Modal(Sub() MainForm.Handler("TabContext_MouseClick", f.CloseToolStripMenuItem), Sub(d) d.DialogResult = DialogResult.No)
    End Sub

    ' Back on tab 0 with its Zin marker and a later tab overlaid, the Zin/Zout box still lists the
    ' marker.
    <Fact>
    Sub Zin_marker_with_later_tab_overlaid()
        Dim f = Series(enum_RLC.R, 100)
        AddMarker(4)
        f.NewToolStripMenuItem.PerformClick() : Plot()
        Dim n = curCirc
        f.TabControl1.SelectedIndex = 0 : Plot()
        Dim item = f.OverlapMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).Single(Function(m) CStr(m.Tag) Like "*|" & n)
        item.PerformClick() : Plot() : panelB.Refresh()
        Dim txt As String = GetType(C_PanelB).GetField("txtMrk", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(panelB)
        item.PerformClick()
        f.TabControl1.SelectedIndex = n
        MainForm.Modal(Sub() MainForm.Handler("TabContext_MouseClick", f.CloseToolStripMenuItem), Sub(d) d.DialogResult = DialogResult.No)
        Assert.StartsWith("Mrk1 ", txt)
    End Sub

    ' In a new tab (open circuit), Overlap ▸ <tab 0> also analyses tab 0 (series 100 ohm,
    ' -6.02 dB), and with the gain markers hidden the new tab's own curve too; Overlap colors
    ' applies a picked colour at once and Cancel puts the old one back.
    <Fact>
    Sub Overlap_circuits_and_colours()
        Dim f = Series(enum_RLC.R, 100), n = f.TabControl1.TabCount
        f.NewToolStripMenuItem.PerformClick() : Plot()
        Dim items = f.OverlapMenuItem.DropDownItems
        bdspMrk = False
        items.OfType(Of ToolStripMenuItem).Single(Function(m) CStr(m.Tag) Like "*|0").PerformClick()
        Plot()
        For i = 1 To 10 : Application.DoEvents() : Threading.Thread.Sleep(20) : Next
        bdspMrk = True
        Assert.Equal({n, 1}, {curCirc, iOverlap(n)(0)})
        Assert.NotNull(oA(0).selRet.ptsGanancia)
        Assert.NotNull(oA(n).selRet.ptsGanancia)
        Dim old = overlappingclrs(0)
        MainForm.Modal(Sub() items(0).PerformClick(),
                       Sub(d)
                           GetType(dlg_OverlapColors).GetMethod("DataGridView1_CellClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
                               .Invoke(d, {d, New DataGridViewCellEventArgs(1, 0)})
                           Assert.NotEqual(old, overlappingclrs(0))
                           T.Click(d, "btnCancel")
                       End Sub, Sub(d) d.DialogResult = DialogResult.OK)
        Assert.Equal(old, overlappingclrs(0))
        MainForm.Modal(Sub() MainForm.Handler("TabContext_MouseClick", f.CloseToolStripMenuItem), Sub(d) d.DialogResult = DialogResult.No)
        Assert.Equal(n, f.TabControl1.TabCount)
    End Sub

    ' 50 ohm source, 200 ohm load: Calculate gives the low-pass L-section at 20 MHz (series
    ' L = √3·50/ω, shunt C = √3/(200·ω)); Apply inserts it (0 dB at 20 MHz), Cancel takes it out,
    ' Apply and Ok keep it.
    <Fact>
    Sub Impedance_matching()
        Dim f = Series(enum_RLC.connector, 0)
        vRLC(0).Single(Function(c) c.group = enum_groupRLC.load AndAlso c.tipo = enum_RLC.R).value = 200
        f.mnImpedanceMatching.PerformClick()
        Dim d = Application.OpenForms.OfType(Of dlg_Match).Last, w = 2 * Math.PI * 20000000.0
        T.Fill(d, "tbMatchFr", "20M") : T.Click(d, "btnCalculate")
        Dim r = T.Ctl(Of TextBox)(d, "tbResult").Lines.Where(Function(s) s Like "[CL] = *").Select(Function(s) Val(Mid(s, 5))).ToArray
        Assert.Equal({1.0, 1.0}, {r(0) * 200 * w, r(1) * w / 50}.Select(Function(v) Math.Round(v / Math.Sqrt(3), 6)))
        T.Click(d, "btnApply")
        Assert.InRange(T.GainAt(20000000.0), -0.05, 0)
        T.Click(d, "btnCancel")
        Assert.Equal("R50 R200", T.Parts(False))
        f.mnImpedanceMatching.PerformClick()
        d = Application.OpenForms.OfType(Of dlg_Match).Last
        T.Click(d, "btnCalculate") : T.Click(d, "btnApply") : T.Click(d, "OK_Button")
        Assert.Equal("R50 R200 L C", T.Parts(False))
    End Sub

    ' The matching frequency typed as 2e7 gives the same L-section as 20M; a text that is no
    ' number is refused with a message and leaves no result to apply.
    <Fact>
    Sub Impedance_matching_frequency_texts()
        Dim f = Series(enum_RLC.connector, 0)
        vRLC(0).Single(Function(c) c.group = enum_groupRLC.load AndAlso c.tipo = enum_RLC.R).value = 200
        f.mnImpedanceMatching.PerformClick()
        Dim d = Application.OpenForms.OfType(Of dlg_Match).Last
        T.Fill(d, "tbMatchFr", "20M") : T.Click(d, "btnCalculate")
        Dim r As String = T.Ctl(Of TextBox)(d, "tbResult").Text
        T.Fill(d, "tbMatchFr", "2e7") : T.Click(d, "btnCalculate")
        Assert.Equal(r, T.Ctl(Of TextBox)(d, "tbResult").Text)
        T.Fill(d, "tbMatchFr", "abc")
        MainForm.Modal(Sub() T.Click(d, "btnCalculate"), Sub(m) m.Close())
        Assert.Equal("", T.Ctl(Of TextBox)(d, "tbResult").Text)
        T.Click(d, "btnCancel")
    End Sub

    ' File ▸ Save Image ▸ Network's / Gain's / Zout/in image write PNG files the size of
    ' the canvas and of the two graphs (each dialog opens in the circuit file's empty folder).
    <Fact>
    Sub Export_images()
        Dim f = Series(enum_RLC.R, 100) : Plot()
        Dim fn As String() = GetType(WinDipoles.Windipoles).GetField("fileName", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), old = fn(0)
        For Each x In {(f.mnNetworksImg, CType(panel1, Control)), (f.mnGainsImg, panelA), (f.mnZoutinImg, panelB)}
            Dim dr = IO.Directory.CreateDirectory(IO.Path.Combine(Dir, Guid.NewGuid.ToString)).FullName, file = IO.Path.Combine(dr, "g.png")
            fn(0) = IO.Path.Combine(dr, "net.wdp")
            MainForm.ViaMenu(x.Item1, Sub(d) PickFile(d, file))
            Using b As New Bitmap(file)
                Assert.Equal(x.Item2.Size, b.Size)
            End Using
        Next
        fn(0) = old
    End Sub
End Class
