Imports WinDipoles.Windipoles

''' <summary>
''' Tests of the undo history kept in state(...) and listed in ToolStripLB1, driven by keys and
''' guardaEstado.
''' </summary>
Public Class C_EstadoTests
    ''' <summary>
    ''' Takes the first R in the load group, which Ctrl+Z brings back to 50 ohm in the frame that
    ''' Fresh builds.
    ''' </summary>
    Shared Function LoadR() As C_RLC
        Return vRLC(0).First(Function(r) r.tipo = enum_RLC.R AndAlso r.group = enum_groupRLC.load)
    End Function
    Shared Sub Key(f As WinDipoles.Windipoles, k As Keys)
        ' Calls All_KeyDown directly, with no sender.
        f.All_KeyDown(Nothing, New KeyEventArgs(k))
    End Sub

    <Fact>
    Sub CtrlZ_undoes_a_value_change_and_CtrlY_redoes_it()
        Dim f = Fresh()
        LoadR().value = 75
        ' One value change adds one entry after "Start", and the redo must not add another.
        Assert.Equal(2, f.ToolStripLB1.Items.Count)
        Key(f, Keys.Control Or Keys.Z)
        Assert.Equal(50, LoadR().value)
        Assert.Equal(0, BLSelIndex)
        Key(f, Keys.Control Or Keys.Y)
        Assert.Equal(75, LoadR().value)
        Assert.Equal(2, f.ToolStripLB1.Items.Count)
    End Sub

    <Fact>
    Sub Saving_skips_an_equal_state_drops_later_entries_and_merges_with_canPop()
        Dim f = Fresh()
        state(0).guardaEstado("nothing changed", False)
        Assert.Equal(1, f.ToolStripLB1.Items.Count)
        LoadR().value = 75
        LoadR().value = 80
        ' A new change made after going back to the first entry drops the 75 and 80 entries,
        ' leaving two.
        BLSelIndex = 0
        LoadR().value = 90
        Assert.Equal(2, f.ToolStripLB1.Items.Count)
        vExtras(0).Q = 7
        state(0).guardaEstado("Shift right", canPop:=True)
        vExtras(0).Q = 8
        ' A second canPop save with the same text merges into the previous entry instead of adding
        ' one.
        state(0).guardaEstado("Shift right", canPop:=True)
        Assert.Equal({"Start", "R= 90 Ω", "Shift right"}, f.ToolStripLB1.Items.Cast(Of String).ToArray)
        Key(f, Keys.Escape)
        Assert.Equal(90, LoadR().value)
        Assert.NotEqual(7, vExtras(0).Q)
    End Sub

    <Fact>
    Sub Closing_a_tab_keeps_the_history_position_of_the_tab_after_it()
        Dim f = Fresh(), t = GetType(WinDipoles.Windipoles)
        Dim bf = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        t.GetMethod("NewToolStripMenuItem_Click", bf).Invoke(f, {f.NewToolStripMenuItem, EventArgs.Empty})
        t.GetMethod("NewToolStripMenuItem_Click", bf).Invoke(f, {f.NewToolStripMenuItem, EventArgs.Empty})
        Dim n = f.TabControl1.TabCount - 1
        vExtras(n).Q = 7
        state(n).guardaEstado("Q changed", False)
        ' Closing tab n-1 moves tab n to n-1, and switching away and back must restore its Q of 7.
        f.TabControl1.SelectedIndex = n - 1
        t.GetMethod("TabContext_MouseClick", bf).Invoke(f, {f.CloseToolStripMenuItem, EventArgs.Empty})
        f.TabControl1.SelectedIndex = 0
        f.TabControl1.SelectedIndex = n - 1
        Assert.Equal(7, vExtras(n - 1).Q)
    End Sub
End Class
