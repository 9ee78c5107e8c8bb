Imports System.Reflection
Imports WinDipoles.Windipoles

' Canvas editing on the started form: toolbar/menu handlers, then the canvas's own mouse handlers and
' All_KeyDown, as the user's clicks and keys reach them. Canvas points are panel coordinates; the
' grid points are 10·k − 1 (the source's output node is (99,49), the load's input (559,49)).
Public Class EditingTests
    Shared Sub M(ev As String, x%, y%, Optional b As MouseButtons = MouseButtons.Left)
        GetType(C_Panel).GetMethod(ev, BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(panel1, {panel1, New MouseEventArgs(b, 1, x, y, 0)})
    End Sub
    ' A click as WinForms raises it: move there, down, click, up.
    Shared Sub Click(x%, y%)
        M("me_MouseMove", x, y, MouseButtons.None) : M("me_MouseDown", x, y) : M("meMouseClick", x, y) : M("me_MouseUp", x, y)
    End Sub
    Shared Sub Drag(x0%, y0%, x1%, y1%)
        M("me_MouseMove", x0, y0, MouseButtons.None) : M("me_MouseDown", x0, y0)
        Dim n = Math.Max(Math.Abs(x1 - x0), Math.Abs(y1 - y0)) \ 10 + 1
        For i = 1 To n
            M("me_MouseMove", x0 + (x1 - x0) * i \ n, y0 + (y1 - y0) * i \ n)
        Next
        M("me_MouseUp", x1, y1)
    End Sub
    Shared Sub RightClick(x%, y%)
        M("me_MouseDown", x, y, MouseButtons.Right) : M("me_MouseUp", x, y, MouseButtons.Right)
    End Sub
    Shared Sub Key(k As Keys)
        Started().All_KeyDown(Nothing, New KeyEventArgs(k))
    End Sub
    Shared Function Tool(b As ToolStripItem, x%, y%) As C_RLC
        MainForm.Handler("btn_Click", b)
        Click(x, y)
        Return vRLC(0).Last
    End Function
    Shared Function Start(r As C_RLC) As Point
        Return r.location + CType(r.ptLinea(0), Size)
    End Function
    Shared Function Sel() As C_RLC()
        Return C_RLC.vSelected(vRLC(0)).Distinct.ToArray
    End Function
    Shared Function Fresh0() As WinDipoles.Windipoles
        Dim f = Fresh()
        iMouse = 0 : cur_vRLC = Nothing : bControl = False : bShift = False : bGrfBlock = False
        vLb(0) = {} : vFr(0) = {}
        panel1.Refresh()
        Return f
    End Function
    ' Toolbar R clicked at (103,53) and an oblique wire from there to the load: series 50 ohm.
    Shared Function SeriesR(f As WinDipoles.Windipoles) As C_RLC
        Dim r = Tool(f.btnR, 103, 53)
        MainForm.Handler("btn_Click", f.btnLnOblicua)
        Click(161, 52) : M("me_MouseMove", 557, 49, MouseButtons.None) : Click(557, 49)
        Return r
    End Function
    Shared Function Gain() As Double
        grf.getPoints(oA(0))
        Return Gmn.Y
    End Function

    ' The R lands on the source's node, the wire joins it to the load: -3.52 dB; the canvas
    ' menu's Add C puts a C at the right-click point.
    <Fact>
    Sub Place_parts_on_the_grid_joined()
        Dim f = Fresh0()
        Dim r = SeriesR(f)
        Assert.Equal({enum_RLC.R, True}, {r.tipo, r.isHoriz})
        Assert.Equal(New Point(99, 49), Start(r))
        C_Pt.recrearC_Pt()
        Assert.Equal(2, vPt(0).Single(Function(p) p.pt = New Point(99, 49)).vRLC.Length)
        Assert.Equal(enum_RLC.oblicuo, vRLC(0).Last.tipo)
        Assert.Equal(-3.52, Gain(), 2)
        RightClick(302, 148)
        MainForm.Handler("btn_Click", f.AddCToolStripMenuItem)
        f.Panel1_contextMenu.Close()
        Assert.Equal({enum_RLC.C, True}, {vRLC(0).Last.tipo, vRLC(0).Last.isHoriz})
        Assert.Equal(New Point(299, 149), Start(vRLC(0).Last))
    End Sub

    ' A plain click selects only while pressed; Ctrl adds, Shift toggles, the rubber band
    ' selects what it covers; Edit > Select all / Deselect all and Ctrl+E.
    <Fact>
    Sub Select_and_deselect()
        Dim f = Fresh0()
        Dim r = Tool(f.btnR, 103, 53), l = Tool(f.btnL, 303, 153)
        Click(700, 200)
        Assert.Empty(Sel())
        Key(Keys.ControlKey Or Keys.Control) : Click(129, 49)
        Assert.Equal({r}, Sel())
        Key(Keys.ShiftKey Or Keys.Shift) : Click(329, 149)
        Assert.Equal({r, l}, Sel())
        Key(Keys.ShiftKey Or Keys.Shift) : Click(329, 149)
        Assert.Equal({r}, Sel())
        Drag(250, 120, 420, 200)
        Assert.Equal({l}, Sel())
        MainForm.Handler("SelectallToolStripMenuItem_Click")
        Assert.Equal(vRLC(0).Length, Sel().Length)
        MainForm.Handler("DeselectAllToolStripMenuItem_Click")
        Assert.Empty(Sel())
        Key(Keys.Control Or Keys.E)
        Assert.Equal(vRLC(0).Length, Sel().Length)
    End Sub

    ' A rubber band round the Load label alone selects the load, as one round the Source label
    ' selects the source.
    <Fact>
    Sub Rubber_band_round_the_load_label()
        Dim f = Fresh0()
        Drag(550, 5, 600, 35)
        Assert.All(vRLC(0), Sub(p) Assert.Equal(p.group = enum_groupRLC.load, p.bSelected))
    End Sub

    ' A click inside two parts' boxes picks the part with the nearest end (the C's lower end here,
    ' not the R's), so Ctrl-click selects the C alone.
    <Fact>
    Sub Click_on_overlapping_parts_takes_the_nearest_end()
        Dim f = Fresh0()
        Tool(f.btnR, 103, 53) : Dim c = Tool(f.btnCv, 163, 53)
        Click(700, 200)
        Key(Keys.ControlKey Or Keys.Control) : Click(154, 85)
        Assert.Equal({c}, Sel())
    End Sub

    ' Arrow keys move the selection 10 px; a drag moves a part and snaps it; a dragged node
    ' takes the oblique wire's end; Shift right / Shift left move everything from the part on; a
    ' drag in 2 px steps moves the part as far as the mouse.
    <Fact>
    Sub Move_parts_and_nodes()
        Dim f = Fresh0()
        Dim l = Tool(f.btnL, 303, 153)
        Key(Keys.Right)
        Assert.Equal(New Point(309, 149), Start(l))
        Click(700, 200)
        Drag(339, 149, 403, 170)
        Assert.Equal(New Point(369, 169), Start(l))
        SeriesR(f) : Dim ob = vRLC(0).Last
        Click(700, 200)
        Drag(559, 49, 559, 99)
        Assert.Equal(New Point(559, 99), ob.location)
        Dim ld = vRLC(0).First(Function(p) p.group = enum_groupRLC.load AndAlso p.tipo = enum_RLC.R)
        Dim x = ld.location.X
        RightClick(399, 169)
        MainForm.Handler("InsertShiftRightToolStripMenuItem_Click")
        f.RLC_contextmenu.Close()
        Assert.Equal({429, x + 60}, {Start(l).X, ld.location.X})
        MainForm.Handler("ShiftleftToolStripMenuItem_Click")
        Assert.Equal({369, x}, {Start(l).X, ld.location.X})
        Click(700, 200)
        M("me_MouseMove", 399, 169, MouseButtons.None) : M("me_MouseDown", 399, 169)
        For i = 1 To 10 : M("me_MouseMove", 399 + 2 * i, 169) : Next
        M("me_MouseUp", 419, 169)
        Assert.Equal(New Point(389, 169), Start(l))
    End Sub

    ' Delete removes the selection, Backspace too; the source and load stay.
    <Fact>
    Sub Delete_keeps_source_and_load()
        Dim f = Fresh0()
        Dim n = vRLC(0).Length
        Tool(f.btnR, 303, 153) : Tool(f.btnC, 403, 153)
        Click(700, 200)
        Key(Keys.ControlKey Or Keys.Control) : Click(329, 149)
        Key(Keys.Delete)
        Assert.Equal(enum_RLC.C, vRLC(0).Skip(n).Single.tipo)
        Key(Keys.Control Or Keys.E) : Key(Keys.Back)
        Assert.Equal(n, vRLC(0).Length)
        Assert.All(vRLC(0), Sub(p) Assert.NotEqual(enum_groupRLC.common, p.group))
    End Sub

    ' Space turns the selected part, keeping its start point and value.
    <Fact>
    Sub Space_rotates_the_selected_part()
        Dim f = Fresh0()
        Dim r = Tool(f.btnR, 303, 153)
        r.value = 33
        Key(Keys.Space)
        Dim v = vRLC(0).Last
        Assert.Equal("R False 33", $"{v.tipo} {v.isHoriz} {v.value}")
        Assert.Equal(New Point(299, 149), Start(v))
        Assert.DoesNotContain(r, vRLC(0))
    End Sub

    ' Space turns an inductive coupler to orientation 1 and back to 0.
    <Fact>
    Sub Space_flips_a_coupler_between_0_and_1()
        Dim f = Fresh0()
        MainForm.Handler("btn_Click", f.AddInductiveCouplerToolStripMenuItem)
        Key(Keys.Space)
        Assert.Equal(1, vRLC(0).Last.nOrientation)
        Key(Keys.Space)
        Assert.Equal(0, vRLC(0).Last.nOrientation)
    End Sub

    ' Space on the load's R leaves it alone: the source and load parts are not turned, nor copied.
    <Fact>
    Sub Space_leaves_a_load_part_alone()
        Dim f = Fresh0()
        Dim n = vRLC(0).Length
        Key(Keys.ControlKey Or Keys.Control) : Click(619, 79)
        Assert.Equal("R load True", $"{cur_vRLC.tipo} {cur_vRLC.group} {cur_vRLC.bSelected}")
        Key(Keys.Space)
        Assert.Equal(n, vRLC(0).Length)
    End Sub

    ' Right-click a part, Convert to > Capacitance / Wire; the load's R cannot be converted.
    <Fact>
    Sub Convert_a_part()
        Dim f = Fresh0()
        Dim r = Tool(f.btnR, 303, 153)
        RightClick(329, 149)
        MainForm.Handler("ToolStripMenuItem_Click", f.CapacitanceToolStripMenuItem)
        f.RLC_contextmenu.Close()
        Assert.Equal(enum_RLC.C, r.tipo)
        Assert.Equal(New Point(299, 149), Start(r))
        MainForm.Handler("ToolStripMenuItem_Click", f.ConectorToolStripMenuItem)
        Assert.Equal(enum_RLC.connector, r.tipo)
        RightClick(619, 79)
        f.RLC_contextmenu.Close()
        Assert.False(f.RLC_contextmenu.Items(0).Enabled)
    End Sub

    ' A typed value (what the double-click's InputBox returns) changes the curves; the ±
    ' buttons under the part step it down (left half) and up; Data > Q sets every inductor's Q.
    <Fact>
    Sub Edit_value_and_Q()
        Dim f = Fresh0()
        Dim r = SeriesR(f)
        Assert.True(r.dblClick(Nothing, "100"))
        Assert.Equal(-6.02, Gain(), 2)
        Click(700, 200)
        M("me_MouseDown", 124, 60) : M("me_MouseUp", 124, 60)
        Assert.Equal(98, r.value)
        M("me_MouseDown", 134, 60) : M("me_MouseUp", 134, 60)
        Assert.Equal(99, r.value)
        Dim l = Tool(f.btnL, 303, 153)
        f.tbQ.Text = "50"
        MainForm.Handler("tbQ_KeyDown", f.tbQ, New KeyEventArgs(Keys.Enter))
        Assert.Equal({50, 50}, {l.Q, vExtras(0).Q})
    End Sub

    ' Data > Q with text that is not a whole number, and no inductor: nothing changes.
    <Fact>
    Sub Q_that_is_not_a_number_changes_nothing()
        Dim f = Fresh0()
        Dim q = vExtras(0).Q
        f.tbQ.Text = "5x"
        MainForm.Handler("tbQ_KeyDown", f.tbQ, New KeyEventArgs(Keys.Enter))
        Assert.Equal(q, vExtras(0).Q)
    End Sub

    ' Suffixes: R in ohm (K = 1e3), C in pF (N, U, M = milli), L in nH (U, M, H; trailing Q<n>).
    <Fact>
    Sub Value_suffixes()
        Dim f = Fresh0()
        Dim r = Tool(f.btnR, 303, 153), c = Tool(f.btnC, 403, 153), l = Tool(f.btnL, 503, 153)
        r.dblClick(Nothing, "4.7k") : c.dblClick(Nothing, "2.2 nF") : l.dblClick(Nothing, "1.5uQ40")
        Assert.Equal({4700.0, 2200.0, 1500.0, 40.0}, {r.value, c.value, l.value, l.Q})
        c.dblClick(Nothing, "1m") : l.dblClick(Nothing, "2H")
        Assert.Equal({1000000000.0, 2000000000.0, 200.0}, {c.value, l.value, l.Q})
    End Sub

    ' Ctrl+C, then Ctrl+V 100 px right and 50 px down of the copy point: one new copy of
    ' each selected part there, selected; the source and load are not copied.
    <Fact>
    Sub Copy_and_paste_at_the_mouse()
        Dim f = Fresh0()
        Dim l = Tool(f.btnL, 303, 153)
        l.value = 47
        Key(Keys.Control Or Keys.E)
        Dim n = vRLC(0).Length
        Cursor.Position = New Point(300, 300) : Key(Keys.Control Or Keys.C)
        Cursor.Position = New Point(400, 350) : Key(Keys.Control Or Keys.V)
        Dim p = vRLC(0).Skip(n).Single
        Assert.Equal("L 47 True False", $"{p.tipo} {p.value} {p.bSelected} {l.bSelected}")
        Assert.Equal(New Point(399, 199), Start(p))
    End Sub
End Class
