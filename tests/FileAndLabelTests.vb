Imports System.Reflection
Imports WinDipoles.Windipoles

' Start, new tab, open, save, close tabs, text and resonance labels, LC sections, change source and
' load, node numbers, lock, log file, About and scrolling through the form's own handlers, each on a
' tab of its own (File > New).
' A modal dialog that a handler opens is answered from a timer tick, which runs inside the
' dialog's message loop on the test's thread, through the dialog's own controls.
Public Class FileAndLabelTests
    ''' <summary>
    ''' The form's type, used to reach its private recentFiles field by reflection.
    ''' </summary>
    Shared ReadOnly W As Type = GetType(WinDipoles.Windipoles)

    ''' <summary>
    ''' Starts a 50 ms timer whose every tick looks for a modal, visible form and passes it to act.
    ''' The timer keeps firing until it is disposed, so callers wrap it in Using around the handler
    ''' that opens the dialog. If act throws, the exception is not rethrown and the dialog is closed
    ''' instead, so the handler's ShowDialog returns and the test goes on.
    ''' </summary>
    Shared Function OnDialog(act As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 50}
        AddHandler t.Tick, Sub()
                               ' Ticks before the dialog appears find nothing and do nothing. Once
                               ' ShowDialog runs, the ticks are dispatched by its message loop on
                               ' this thread.
                               Dim d = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Modal AndAlso x.Visible)
                               Try
                                   If d IsNot Nothing Then act(d)
                               Catch
                                   d.Close()
                               End Try
                           End Sub
        ' Started before the handler is called, so the first tick can land inside the dialog's
        ' loop.
        t.Start()
        Return t
    End Function
    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, and ShowDialog returns r.
    ''' </summary>
    Shared Function Answer(r As DialogResult) As Timer
        Return OnDialog(Sub(d) d.DialogResult = r)
    End Function
    ''' <summary>
    ''' Flattens the control tree depth first: each child is followed by all of its descendants. The
    ''' root itself is not included.
    ''' </summary>
    Shared Function All(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(All(x)))
    End Function
    ''' <summary>
    ''' First throws if no button has exactly this text. Inside OnDialog that closes the dialog.
    ''' </summary>
    Shared Sub Click(d As Form, text As String)
        All(d).OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
    End Sub
    ''' <summary>
    ''' Takes the first combo box with empty text as the file-name box, types p there and presses
    ''' Save.
    ''' </summary>
    Shared Sub SaveIn(d As Form, p As String)
        All(d).OfType(Of ComboBox).First(Function(c) c.Text = "").Text = p
        Click(d, "Save")
    End Sub
    ''' <summary>
    ''' Reads and writes the form's private recentFiles array, so a test can empty it or preset it.
    ''' </summary>
    Shared Property RecentFiles(f As WinDipoles.Windipoles) As String()
        Get
            Return W.GetField("recentFiles", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
        End Get
        Set(v As String())
            W.GetField("recentFiles", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(f, v)
        End Set
    End Property
    ''' <summary>
    ''' The tab title is the file name with its extension stripped. For example, Tmp("drop.wdp")
    ''' opens as "FileAndLabelTests_drop".
    ''' </summary>
    Shared Function Tmp(name As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "FileAndLabelTests_" & name)
    End Function
    ''' <summary>
    ''' Runs the File &gt; New handler on the started form and returns that form again.
    ''' </summary>
    Shared Function NewTab() As WinDipoles.Windipoles
        Handler("NewToolStripMenuItem_Click", Started().NewToolStripMenuItem)
        Return Started()
    End Function
    ''' <summary>
    ''' Single throws unless exactly one part of this type and group is in the current circuit. A
    ''' call therefore also checks uniqueness. The default group is common.
    ''' </summary>
    Shared Function Part(t As enum_RLC, Optional g As enum_groupRLC = enum_groupRLC.common) As C_RLC
        Return vRLC(curCirc).Single(Function(r) r.tipo = t AndAlso r.group = g)
    End Function

    <Fact>
    Sub Start_opens_command_line_circuits_in_tabs_up_to_a_name_of_another_kind()
        Dim f = Fresh(), n = f.TabControl1.TabCount
        ' The default circuit has two resistors, both 50 ohm.
        Assert.Equal({50.0, 50.0}, vRLC(0).Where(Function(r) r.tipo = enum_RLC.R).Select(Function(r) r.value))
        ' A 75 ohm load makes the written file tell apart from the default circuit.
        Part(enum_RLC.R, enum_groupRLC.load).value = 75
        IO.File.WriteAllText(Tmp("a.wdp"), f.aStrCircuito())
        IO.File.Copy(Tmp("a.wdp"), Tmp("b.txt"), True)
        ' a.wdp and b.txt open. c.doc is of another kind and stops the list, so the repeated a.wdp
        ' after it is never opened: two new tabs.
        f.OpenFiles({Tmp("a.wdp"), Tmp("b.txt"), Tmp("c.doc"), Tmp("a.wdp")}, 0)
        Assert.Equal(n + 2, f.TabControl1.TabCount)
        Assert.Equal("FileAndLabelTests_b", f.TabControl1.TabPages(n + 1).Text)
        ' The current tab holds b.txt, which carries the 75 ohm load.
        Assert.Equal(75, Part(enum_RLC.R, enum_groupRLC.load).value)
    End Sub

    <Fact>
    Sub File_New_adds_a_tab_with_the_default_circuit_and_a_history_of_its_own()
        Dim f = Fresh()
        ' Tab 0 is changed so that the 50 ohm load of the new tab shows it starts from the default
        ' circuit, not from a copy.
        Part(enum_RLC.R, enum_groupRLC.load).value = 75
        f = NewTab()
        Assert.Equal(f.TabControl1.TabCount - 1, curCirc)
        Assert.Equal("New file", f.TabControl1.SelectedTab.Text)
        Assert.Equal(50, Part(enum_RLC.R, enum_groupRLC.load).value)
        Assert.Equal({"Start"}, f.ToolStripLB1.Items.Cast(Of String))
        f.TabControl1.SelectedIndex = 0
        ' Going back to tab 0 shows its own two entries, not the new tab's single one.
        Assert.Equal(2, f.ToolStripLB1.Items.Count)
    End Sub

    ' Drag-and-drop and the recent-files menu both open the file in a new tab with all it holds.
    <Fact>
    Sub Dropped_and_recent_files_open_with_parts_labels_resonance_labels_and_markers()
        Dim f = NewTab(), p = Tmp("drop.wdp")
        IO.File.WriteAllText(p, f.aStrCircuito())
        ' Key state 1 is the left mouse button. The data carries p as a dropped file.
        Dim drop = Sub() Handler("Form1_DragDrop", f, New DragEventArgs(New DataObject(DataFormats.FileDrop, {p}), 1, 0, 0, DragDropEffects.All, DragDropEffects.All))
        ' The first drop opens p in a new tab. That tab is then given an LC section, a label, a
        ' marker and a stop frequency.
        drop()
        Handler("mnLCseries_Click", f.mnLCseries)
        Handler("AddTextLableToolStripMenuItem_Click", f.AddTextLableToolStripMenuItem)
        vLb(curCirc)(0).Location = New Point(300, 40)
        vMrk2(curCirc) = {New C_Marker2 With {.Fr = 7000000.0, .bDsp = True}}
        vExtras(curCirc).StopFr = 20000000.0
        ' This tab came from p, so Save writes back to p without asking.
        Handler("SaveToolStripMenuItem1_Click", f.SaveToolStripMenuItem1)
        Dim s = f.aStrCircuito(), n = curCirc
        ' A second drop opens another tab after it: index n + 1, count n + 2.
        drop()
        Assert.Equal({n + 1, n + 2}, {curCirc, f.TabControl1.TabCount})
        Assert.Equal("FileAndLabelTests_drop", f.TabControl1.SelectedTab.Text)
        Assert.Equal(1000, Part(enum_RLC.L).value)
        ' 1000 nH and 100 pF resonate at 1/(2π√(1e-6 × 1e-10)) ≈ 15915494.3 Hz.
        Assert.Equal(15915494.3, vFr(curCirc).Single.getFrResonance(), 1)
        Assert.Equal("label", vLb(curCirc).Single.Str)
        Assert.Equal(7000000.0, vMrk2(curCirc).Single.Fr)
        Assert.Equal(20000000.0, vExtras(curCirc).StopFr)
        ' With p as the only recent file, the menu text "1 " plus the file name opens it in yet
        ' another tab, holding the same saved text s.
        RecentFiles(f) = {p}
        Handler("recentFile_Click", New ToolStripMenuItem("1 FileAndLabelTests_drop.wdp"))
        Assert.Equal(n + 2, curCirc)
        Assert.Equal(s, f.aStrCircuito())
    End Sub

    ' A file whose name has no dot opens, in a new tab or in this one, titled with the whole name.
    <Fact>
    Sub A_file_name_without_a_dot_opens_titled_with_the_whole_name()
        Dim f = Fresh(), p = Tmp("nodot")
        Part(enum_RLC.R, enum_groupRLC.load).value = 75
        IO.File.WriteAllText(p, f.aStrCircuito())
        ' Runs once opening into a new tab and once into the current one.
        For Each bNewTab In {True, False}
            ' The load is reset to 50 first, so a 75 after opening can only come from the file.
            Part(enum_RLC.R, enum_groupRLC.load).value = 50
            MainForm.Modal(Sub() f.OpenFile(bNewTab, p))
            Assert.Equal("FileAndLabelTests_nodot", f.TabControl1.SelectedTab.Text)
            Assert.Equal(75, Part(enum_RLC.R, enum_groupRLC.load).value)
        Next
    End Sub

    ' An undo in tab 0 re-reads a circuit without markers; the opened tab keeps its marker list.
    <Fact>
    Sub Markers_of_an_opened_tab_outlive_an_undo_in_tab_0()
        Dim f = Fresh(), p = Tmp("m.wdp")
        IO.File.WriteAllText(p, f.aStrCircuito())
        f.OpenFiles({p}, 0)
        Dim i = curCirc
        ' The marker is set only on the opened tab, before switching to tab 0.
        vMrk2(i) = {New C_Marker2 With {.Fr = 7000000.0}}
        f.TabControl1.SelectedIndex = 0
        Part(enum_RLC.R, enum_groupRLC.load).value = 77
        f.All_KeyDown(Nothing, New KeyEventArgs(Keys.Escape))
        Assert.Equal(7000000.0, vMrk2(i).Single.Fr)
    End Sub

    <Fact>
    Sub Save_as_writes_a_file_of_the_same_circuit_keeps_it_in_recent_files_and_a_change_asks_to_save()
        ' i is the new tab's index; its circuit is the one saved below.
        Dim f = NewTab(), p = Tmp("save.wdp"), i = curCirc
        Handler("mnLCparallel_Click", f.mnLCparallel)
        ' With the file gone, the read below can only see what this save wrote.
        IO.File.Delete(p)
        Using OnDialog(Sub(d) SaveIn(d, p))
            Handler("SaveToolStripMenuItem_Click", f.SaveToolStripMenuItem)
        End Using
        Dim s = f.aStrCircuito()
        Assert.Equal(s, IO.File.ReadAllText(p))
        ' Parsing the saved text and writing it out again gives the same text: the format
        ' round-trips.
        f.parseCircuitoDsp(s)
        Assert.Equal(s, f.aStrCircuito())
        Assert.Equal("FileAndLabelTests_save.wdp", f.TabControl1.SelectedTab.Text)
        ' Yes means the tab is unchanged since it was saved.
        Assert.Equal(DialogResult.Yes, f.ArefilesSaved(i))
        ' Changing C makes the tab differ from its saved text. Cancel then answers the save prompt
        ' for both the direct check and the closing handler, and the form stays open.
        Part(enum_RLC.C).value = 47
        Using Answer(DialogResult.Cancel)
            Assert.Equal(DialogResult.Cancel, f.ArefilesSaved(i))
            Dim e As New FormClosingEventArgs(CloseReason.UserClosing, False)
            Handler("Windipoles_FormClosing", f, e)
            Assert.True(e.Cancel)
        End Using
        ' curCirc is set back to i so the plain Save below writes this tab's circuit.
        curCirc = i
        Handler("SaveToolStripMenuItem1_Click", f.SaveToolStripMenuItem1)
        Assert.Equal(f.aStrCircuito(), IO.File.ReadAllText(p))
        ' Emptying the list first means only RecoverSettings can put p back, which shows the save
        ' stored it.
        RecentFiles(f) = {}
        f.RecoverSettings()
        Assert.Contains(p, RecentFiles(f))
    End Sub

    <Fact>
    Sub Close_all_except_this_tab_keeps_only_that_tab_and_its_circuit()
        Dim f = NewTab()
        ' The label gives the new tab a second history entry, "Add label".
        Handler("AddTextLableToolStripMenuItem_Click", f.AddTextLableToolStripMenuItem)
        f.TabControl1.SelectedIndex = 0
        ' Selecting tab 0 and then the last tab makes the selection change run for the tab that is
        ' kept.
        f.TabControl1.SelectedIndex = f.TabControl1.TabCount - 1
        ' No answers any prompt to save the tabs being closed.
        Using Answer(DialogResult.No)
            Handler("TabContext_MouseClick", f.CloseAllExceptThisTabToolStripMenuItem)
        End Using
        Assert.Equal(1, f.TabControl1.TabCount)
        Assert.Equal(0, curCirc)
        Assert.Single(vLb(0))
        ' The circuit and state arrays shrink to one entry, and the kept circuit moves to index 0
        ' with its label and history.
        Assert.Equal({1, 1}, {vRLC.Length, state.Length})
        Assert.Equal({"Start", "Add label"}, f.ToolStripLB1.Items.Cast(Of String))
    End Sub

    ' Closing a tab with two after it leaves the tab that takes its place selected and current.
    <Fact>
    Sub Closing_a_tab_keeps_the_selected_tabs_circuit_current()
        ' After this NewTab, f's tab is n - 1; two more tabs follow at n and n + 1.
        Dim f = NewTab(), n = f.TabControl1.TabCount
        NewTab() : NewTab()
        f.TabControl1.SelectedIndex = n - 1
        ' Closing tab n - 1 moves the former tab n into its place; it must be both selected and
        ' current.
        Handler("TabContext_MouseClick", f.CloseToolStripMenuItem)
        Assert.Equal({n - 1, n - 1}, {f.TabControl1.SelectedIndex, curCirc})
        ' Two more closes remove the tabs this test added.
        Handler("TabContext_MouseClick", f.CloseToolStripMenuItem)
        Handler("TabContext_MouseClick", f.CloseToolStripMenuItem)
    End Sub

    ' A file opened into a tab that has tabs after it (a right-button drop) keeps their saved text,
    ' so closing the last, unchanged one asks nothing.
    <Fact>
    Sub Opening_into_an_earlier_tab_keeps_the_later_tabs_saved_text()
        Dim f = NewTab(), p = Tmp("earlier.wdp"), k = curCirc
        IO.File.WriteAllText(p, f.aStrCircuito())
        NewTab()
        f.TabControl1.SelectedIndex = k
        ' 2 is the key state of a right-button drop. It opens p into the selected tab k instead of
        ' a new tab.
        f.OpenFiles({p}, 2)
        f.TabControl1.SelectedIndex = k + 1
        ' Closes tab k + 1. Modal lets the test go on even if a prompt appears.
        Modal(Sub() Handler("TabContext_MouseClick", f.CloseToolStripMenuItem))
        Assert.Equal(k + 1, f.TabControl1.TabCount)
    End Sub

    ' Yes to saving a changed tab that was never saved asks for a file name before the tab goes.
    <Fact>
    Sub Closing_a_changed_new_tab_with_Yes_saves_it_under_a_name_asked_for()
        Dim f = NewTab(), p = Tmp("closed.wdp"), n = f.TabControl1.TabCount
        ' The label marks the never-saved tab as changed, so closing it prompts to save.
        Handler("AddTextLableToolStripMenuItem_Click", f.AddTextLableToolStripMenuItem)
        Dim s = f.aStrCircuito()
        IO.File.Delete(p)
        ' The file dialog is told apart by its title. Any other modal dialog is the save prompt
        ' and gets Yes.
        Using OnDialog(Sub(d)
                           ' The file dialog keeps the title a Save Image gave it ("Save as image").
                           If d.Text Like "Save*" Then SaveIn(d, p) Else d.DialogResult = DialogResult.Yes
                       End Sub)
            Handler("TabContext_MouseClick", f.CloseToolStripMenuItem)
        End Using
        Assert.Equal(n - 1, f.TabControl1.TabCount)
        Assert.Equal(s, IO.File.ReadAllText(p))
    End Sub

    <Fact>
    Sub Text_label_is_added_edited_coloured_and_deleted_from_its_menus()
        Dim f = NewTab()
        Handler("AddTextLableToolStripMenuItem_Click", f.AddTextLableToolStripMenuItem)
        Dim lb = vLb(curCirc).Single
        ' "f0|ut" becomes "f0ut", so the edit drops the "|".
        Using OnDialog(Sub(d)
                           CType(d, dlg_textbox).TextBox1.Text = "f0|ut"
                           Click(d, "Aceptar")
                       End Sub)
            Handler("mnuEditLabel_Click", f.mnuEditLabel)
        End Using
        Using OnDialog(Sub(d)
                           ' The colour is set before OK so the handler reads blue as the chosen
                           ' colour.
                           f.ColorDialog1.Color = Color.Blue
                           Click(d, "OK")
                       End Sub)
            Handler("BackgroundToolStripMenuItem_Click", f.BackgroundToolStripMenuItem)
        End Using
        Assert.Equal("f0ut", lb.Str)
        ' The colours are compared as ARGB because Color equality also compares names.
        Assert.Equal(Color.Blue.ToArgb, lb.BackColor.ToArgb)
        Handler("mnuDeleteLabel_Click", f.mnuDeleteLabel)
        Assert.Empty(vLb(curCirc))
        ' Each menu action added one history entry after Start.
        Assert.Equal({"Start", "Add label", "Edit label", "Label backcolor", "Delete label"}, f.ToolStripLB1.Items.Cast(Of String))
    End Sub

    ' The section is 1000 nH and 100 pF (15.9 MHz) in series, placed between source and load.
    <Fact>
    Sub LC_series_section_goes_before_the_load_with_its_resonance_label()
        Dim f = NewTab()
        Handler("mnLCseries_Click", f.mnLCseries)
        Dim L = Part(enum_RLC.L), C = Part(enum_RLC.C)
        Assert.Equal({1000.0, 100.0}, {L.value, C.value})
        ' Source connector < L < C < load connector in x places the section between source and
        ' load.
        Assert.True(Part(enum_RLC.connector, enum_groupRLC.source).location.X < L.location.X)
        Assert.True(L.location.X < C.location.X AndAlso C.location.X < Part(enum_RLC.connector, enum_groupRLC.load).location.X)
        ' 1000 nH = 1e-6 H and 100 pF = 1e-10 F, so the expected value is 1/(2π√(1e-6 × 1e-10)) ≈
        ' 15.915 MHz, checked to three decimals.
        Assert.Equal(1 / (2 * Math.PI * Math.Sqrt(0.000001 * 0.0000000001)), vFr(curCirc).Single.getFrResonance(), 3)
    End Sub

    ' A label added from the canvas menu, double-clicked (also with the canvas scrolled): the
    ' dialog pairs it with the L and C picked by their nodes and computes C for 10 MHz.
    <Fact>
    Sub Resonance_label_dialog_picks_L_and_C_and_computes_C_for_a_frequency()
        Dim f = NewTab()
        Handler("mnLCparallelGnd_Click", f.mnLCparallelGnd)
        ' A new resonance label has no L or C paired yet, so its frequency is 0.
        Handler("AddResonanceLableToolStripMenuItem_Click", f.AddResonanceLableToolStripMenuItem)
        Dim res = vFr(curCirc).Last
        Assert.Equal(0, res.getFrResonance())
        ' Scrolls the canvas 20 px to the right through its protected OnScroll.
        panel1.GetType.GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panel1, {New ScrollEventArgs(ScrollEventType.ThumbPosition, 0, 20, ScrollOrientation.HorizontalScroll)})
        Assert.Equal(20, scroll.X)
        Using OnDialog(Sub(d)
                           Dim r = CType(d, dlg_FrResonancia)
                           r.cbL.SelectedIndex = 0
                           r.cbC.SelectedIndex = 0
                           r.tbFres.Text = "10 MHz"
                           r.getC.PerformClick()
                           r.OK.PerformClick()
                       End Sub)
            ' The click lands 3 px inside the label as drawn on screen, that is, its location less
            ' the 20 px scroll. It hits only if the handler adds the scroll back.
            panel1.GetType.GetMethod("me_MouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
                .Invoke(panel1, {panel1, New MouseEventArgs(MouseButtons.Left, 2, res.Location.X - 20 + 3, res.Location.Y + 3, 0)})
        End Using
        ' Scrolls back to 0 so later tests start unscrolled.
        panel1.GetType.GetMethod("OnScroll", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(panel1, {New ScrollEventArgs(ScrollEventType.ThumbPosition, 20, 0, ScrollOrientation.HorizontalScroll)})
        ' 253.3 pF is 1/((2π·10 MHz)²·L) for L = 1000 nH, rounded to 0.1 pF.
        Assert.Equal(253.3, Part(enum_RLC.C).value)
        ' ±1 kHz allows for that rounding of C.
        Assert.InRange(res.getFrResonance(), 9999000.0, 10001000.0)
    End Sub

    ' The extension parts go in and come out again, each time with an entry in this tab's history.
    <Fact>
    Sub Change_source_and_load_add_and_remove_the_extension_in_this_tabs_history()
        Dim f = NewTab(), n = vRLC(curCirc).Length
        Handler("mnChangeSource_Click", f.mnChangeSource)
        Handler("mnChangeLoad_Click", f.mnChangeLoad)
        ' The two changes add 9 flagged parts, one of them a capacitor in the source group.
        Assert.Equal(9, vRLC(curCirc).Count(Function(r) r.bExtensionSrcLd))
        Assert.Equal(1, vRLC(curCirc).Count(Function(r) r.bExtensionSrcLd AndAlso r.tipo = enum_RLC.C AndAlso r.group = enum_groupRLC.source))
        ' A second click of each removes the parts again, bringing back the original count n.
        Handler("mnChangeSource_Click", f.mnChangeSource)
        Handler("mnChangeLoad_Click", f.mnChangeLoad)
        Assert.Equal(n, vRLC(curCirc).Length)
        ' Start, two additions and two removals; the removals are items 3 and 4.
        Assert.Equal(5, f.ToolStripLB1.Items.Count)
        Assert.Equal({"Change &Source", "Change &Load"}, f.ToolStripLB1.Items.Cast(Of String).Skip(3))
    End Sub

    <Fact>
    Sub Resonance_labels_show_their_node_pairs_when_asked()
        Dim f = NewTab()
        Handler("mnLCseries_Click", f.mnLCseries)
        ' The bitmap only supplies a Graphics to paint on; the height is read after painting.
        Dim res = vFr(curCirc).Single, g = Graphics.FromImage(New Bitmap(200, 100))
        res.pinta(g)
        Dim h = res.Height
        ' Checked is set before the handler is called, because the click handler is invoked
        ' directly and does not toggle it.
        f.ToolStripMenuDspResLabelsNodes.Checked = True
        Handler("ToolStripMenuDspResLabelsNodes_Click", f.ToolStripMenuDspResLabelsNodes)
        res.pinta(g)
        ' Switched off again so later tests paint labels without node pairs.
        f.ToolStripMenuDspResLabelsNodes.Checked = False
        Handler("ToolStripMenuDspResLabelsNodes_Click", f.ToolStripMenuDspResLabelsNodes)
        Assert.True(res.Height > h)
    End Sub

    <Fact>
    Sub Lock_refuses_deleting_with_a_status_message()
        Dim f = NewTab()
        Handler("mnLCseries_Click", f.mnLCseries)
        ' Only L is selected, so Delete targets it alone.
        C_RLC.deselectAll(vRLC(curCirc))
        Part(enum_RLC.L).bSelected = True
        f.BlockMenuItem.Checked = True
        Handler("BlockMenuItem_Click", f.BlockMenuItem)
        f.All_KeyDown(Nothing, New KeyEventArgs(Keys.Delete))
        ' Read before unlocking, because unlocking clears the status text.
        Dim msg = f.StatusLabel1.Text
        f.BlockMenuItem.Checked = False
        Handler("BlockMenuItem_Click", f.BlockMenuItem)
        Assert.StartsWith("Blocked.", msg)
        Assert.Equal("", f.StatusLabel1.Text)
        Assert.Single(vRLC(curCirc), Function(r) r.tipo = enum_RLC.L)
        ' Unlocked, the same Delete removes L.
        f.All_KeyDown(Nothing, New KeyEventArgs(Keys.Delete))
        Assert.DoesNotContain(vRLC(curCirc), Function(r) r.tipo = enum_RLC.L)
    End Sub

    <Fact>
    Sub Logfile_shows_the_log_and_Ok_saves_it_cleared()
        Dim f = Started(), shown = ""
        ' Writes a known entry, so the dialog has text to show.
        dlg_Log.logfile(Nothing, "FileAndLabelTests")
        Using OnDialog(Sub(d)
                           shown = CType(d, dlg_Log).TextBox1.Text
                           ' Clear and then Ok should leave an empty log file.
                           Click(d, "Clear")
                           Click(d, "Ok")
                       End Sub)
            Handler("LogfileToolStripMenuItem_Click", f.LogfileToolStripMenuItem)
        End Using
        Assert.Contains("FileAndLabelTests", shown)
        ' The log file's path is a private shared field of the dialog.
        Dim p = CStr(GetType(dlg_Log).GetField("path", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        Assert.Equal(0, New IO.FileInfo(p).Length)
    End Sub

    ' The dialog shows the first 201 lines of a longer log; OK writes them back followed by the
    ' later entries (the log is left empty for the next test).
    <Fact>
    Sub Logfile_Ok_keeps_the_entries_beyond_those_shown()
        Dim f = Started()
        Dim p = CStr(GetType(dlg_Log).GetField("path", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing))
        ' Starting from an empty log makes entry 150 the last line.
        IO.File.WriteAllText(p, "")
        For i = 1 To 150 : dlg_Log.logfile(Nothing, "entry " & i) : Next
        Using OnDialog(Sub(d) Click(d, "Ok"))
            Handler("LogfileToolStripMenuItem_Click", f.LogfileToolStripMenuItem)
        End Using
        Dim txt = IO.File.ReadAllText(p)
        ' Emptied again so the next test starts with no log.
        IO.File.WriteAllText(p, "")
        Assert.EndsWith("entry 150" & vbCrLf, txt)
    End Sub

    <Fact>
    Sub About_shows_version_and_date()
        Dim f = Started(), txt = ""
        Using OnDialog(Sub(d)
                           ' The label is read before closing, because the timer closes the dialog
                           ' itself.
                           txt = CType(d, About).Label1.Text
                           d.Close()
                       End Sub)
            Handler("AboutToolStripMenuItem_Click", f.AboutToolStripMenuItem)
        End Using
        ' The expected date comes from the executable's last write time in UTC.
        Dim t = IO.File.GetLastWriteTimeUtc(Application.ExecutablePath)
        ' A space, dotted version numbers, CRLF, then year/month/day without zero padding, ending
        ' the text.
        Assert.Matches(" \d+(\.\d+)*" & vbCrLf & String.Format("{0}/{1}/{2}", t.Year, t.Month, t.Day) & "$", txt)
    End Sub
End Class
