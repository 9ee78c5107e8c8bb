' Startup, closing and redraw logic of the main form, with most state held in per-circuit arrays
' indexed by the shared curCirc, which ArefilesSaved and Dsp2 reassign as they work. Main shows
' the form, passes command-line paths to OpenFiles and pumps messages with DoEvents until the form
' is disposed. Form load builds the drawing panels, sizes the per-circuit arrays to one circuit,
' hooks key handlers and snapshots the circuit string into oldCircuit; ArefilesSaved later
' compares against that snapshot on closing. DSP only arms Timer2 with a 50 ms interval, while
' Dsp2 stops the timers and does the redraw. Static flags guard the BLSelIndex setter,
' initGrafico, initOverlap and Dsp2 against re-entry.
Imports System.IO
Imports System.Drawing.Printing
Imports System.Numerics
Imports System.Threading
Imports Microsoft.Win32

Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    Private WithEvents printDoc As PrintDocument


    ''' <summary>
    ''' Selected list index of the current circuit, kept per circuit in vBLSelIndex; -1 means no
    ''' selection. The setter mirrors the value into the circuit's backing combo in vLB1 and into
    ''' the shared toolbar combo, then passes it to that circuit's state object.
    ''' </summary>
    Public Shared Property BLSelIndex As Integer
        Get
            ' Grows the store on demand: with Length 2 and curCirc 3, ReDim Preserve gives four
            ' slots, slot 3 is set to -1 and slot 2 keeps the Integer default 0.
            If curCirc < vBLSelIndex.Length = False Then
                ReDim Preserve vBLSelIndex(curCirc)
                vBLSelIndex(curCirc) = -1
            End If
            ' Assigning to the property name sets the value the getter returns.
            BLSelIndex = vBLSelIndex(curCirc)
        End Get
        Set(value As Integer)
            ' Static, so it is shared by every call; a nested set reached while this one runs, for
            ' example through selection-change events raised below, returns at once.
            Static bChange As Boolean = False
            If bChange Then Exit Property
            Try
                bChange = True

                If curCirc < vBLSelIndex.Length = False Then
                    ReDim Preserve vBLSelIndex(curCirc)
                    vBLSelIndex(curCirc) = -1
                End If

                Dim bChange1 As Boolean = True
                vBLSelIndex(curCirc) = value
                '--------------- II ----------------
                If curCirc < vLB1.Length = False Then
                    ' The new slot gets an empty combo, so the index check below skips the
                    ' selection for it.
                    ReDim Preserve vLB1(curCirc)
                    vLB1(curCirc) = New ToolStripComboBox
                End If
                ' -1 is always below Count, so it clears the selection; a value at or past Count
                ' is not applied.
                If value < vLB1(curCirc).Items.Count Then
                    vLB1(curCirc).SelectedIndex = value
                End If
                '------------------------------------
                With wd.ToolStripLB1
                    Dim i As Integer
                    ' The toolbar combo is shared by all circuits, so it is refilled from the
                    ' current circuit's backing combo each time.
                    .Items.Clear()
                    For i = 0 To vLB1(curCirc).Items.Count - 1
                        .Items.Add(vLB1(curCirc).Items.Item(i))
                    Next
                    If value < .Items.Count Then
                        .SelectedIndex = value
                    Else
                        ' After Clear and refilling, nothing is selected, so an out-of-range value
                        ' becomes -1 here; vBLSelIndex still holds the value that was asked for,
                        ' but consultaEstado receives -1.
                        value = .SelectedIndex
                    End If
                End With 'end with

                ' A circuit may have no C_Estado yet, in which case only the combos are updated.
                If state(curCirc) IsNot Nothing Then
                    state(curCirc).consultaEstado(value)
                End If
                deleteDuplicated_IDs()
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            Finally
                ' Runs even after a logged exception, so a failed set does not block later sets.
                bChange = False
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Writes the recent-files list, one entry per line, to a file in the temp folder named after
    ''' the executable, e.g. app.exe gives app.exe_settings.txt.
    ''' </summary>
    Public Sub SaveSettings()
        Try
            Dim spRuta() As String = Split(Application.ExecutablePath, IO.Path.DirectorySeparatorChar)
            Dim rutaExe As String = spRuta(spRuta.Length - 1)
            Dim fName As String = Path.GetTempPath & rutaExe & "_settings.txt"
            ' FileMode.Create truncates any existing settings file, so the list is written from
            ' scratch.
            Dim fromfi As New IO.FileStream(fName, FileMode.Create)
            Dim toSW As New StreamWriter(fromfi)
            Dim i As Integer
            For i = 0 To recentFiles.Length - 1
                toSW.Write(recentFiles(i) & vbNewLine)
                ' The check follows the write, so entries 0 to 6 are written: at most seven.
                If i > 5 Then Exit For
            Next
            toSW.Close()
            fromfi.Close()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub 'end sub save settings
    ''' <summary>
    ''' Reads back the list written by SaveSettings; if the file does not exist, recentFiles is left
    ''' as it was.
    ''' </summary>
    Public Sub RecoverSettings()
        Try
            Dim spRuta() As String = Split(Application.ExecutablePath, IO.Path.DirectorySeparatorChar)
            Dim rutaExe As String = spRuta(spRuta.Length - 1)
            Dim fName As String = Path.GetTempPath & rutaExe & "_settings.txt"
            If File.Exists(fName) = False Then Exit Sub
            Dim fromfi As New IO.FileStream(fName, FileMode.Open)
            Dim toSW As New StreamReader(fromfi)
            recentFiles = Split(toSW.ReadToEnd, vbNewLine)
            toSW.Close()
            fromfi.Close()
            ' Each line written ends with vbNewLine, so Split leaves a trailing empty element: "a"
            ' & vbNewLine & "b" & vbNewLine gives {"a","b",""}, trimmed here to {"a","b"}.
            Do While recentFiles.Length <> 0
                If recentFiles(recentFiles.Length - 1) = "" Or recentFiles(recentFiles.Length - 1) Is Nothing Then
                    ' With one element left, the bounds 0 To -1 give an empty array and the loop
                    ' stops on Length 0.
                    ReDim Preserve recentFiles(0 To recentFiles.Length - 2)
                Else
                    Exit Do
                End If
            Loop
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            ' A zero-length array, so later code can loop on Length without a Nothing check.
            ReDim recentFiles(-1)
        End Try
    End Sub 'end sub recoverSettings

    ''' <summary>
    ''' A Cancel from ArefilesSaved keeps the form open, but settings are saved and "Exit" is logged
    ''' either way.
    ''' </summary>
    Private Sub Windipoles_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim bRt As DialogResult = ArefilesSaved()
        If bRt = DialogResult.Cancel Then
            e.Cancel = True
        End If
        SaveSettings()
        dlg_Log.logfile(Nothing, "Exit")
    End Sub 'end sub form_closing

    ''' <summary>
    ''' numFile -1 checks every tab and asks the user about each changed one; -2 checks every tab
    ''' and calls SaveAs(False) on changed ones without asking; 0 or more checks only that tab.
    ''' </summary>
    Public Function ArefilesSaved(Optional numFile As Integer = -1) As DialogResult
        Try
            Dim idx As Integer
            For idx = 0 To wd.TabControl1.TabPages.Count - 1
                ' For a single tab, idx is forced to it on the first pass and the Exit For below
                ' ends the loop after that pass.
                If numFile <> -1 AndAlso numFile <> -2 Then idx = numFile
                ' curCirc is moved to each tab in turn and not restored, so afterwards it points
                ' at the last tab checked.
                curCirc = idx
                Dim str As String = aStrCircuito()
                Call C_RLC.deselectAll(vRLC(curCirc))
                Call C_Resonance_Panel.deselectAll()
                Call C_Label.deselectAll()
                Call wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
                ' Reading BLSelIndex runs its getter, which ensures vBLSelIndex has a slot for
                ' this circuit.
                Dim i As Integer = BLSelIndex
                Dim idxProj As Integer = InStr(str, "|")
                Dim idxProj1 As Integer = InStr(oldCircuit(idx), "|")
                ' Only the text from the first "|" onward is compared, so differences before it do
                ' not count as a modification.
                If opComparaCircuit(Mid(str, idxProj), Mid(oldCircuit(idx), idxProj1)) = False Then
                    If numFile <> -2 Then
                        Dim RetVal As DialogResult = MessageBox.Show("""" & wd.TabControl1.TabPages.Item(idx).Text & """ has been modified." & vbNewLine & " Save, yes or not?" & vbNewLine & " (Cancel to return)", "Network not saved.", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Exclamation)
                        If RetVal = DialogResult.Cancel Then
                            Return DialogResult.Cancel
                        ElseIf RetVal = DialogResult.Yes OrElse RetVal = DialogResult.OK Then
                            If numFile >= 0 Then
                                SaveAs(fileName(idx) = "") ' a tab never saved has no name to write to
                            Else
                                SaveAs(True)
                            End If
                        End If
                    ElseIf numFile = -2 Then
                        SaveAs(False)
                    End If
                End If
                If numFile > -1 Then
                    Exit For
                End If
            Next
            ' Yes means nothing was cancelled, whether or not anything was saved.
            Return DialogResult.Yes
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            ' On an exception the user decides; Cancel keeps the form open.
            Return MessageBox.Show(ex.Message, "Network not saved.", MessageBoxButtons.OKCancel, MessageBoxIcon.Exclamation)
        End Try
    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cont As Integer

        Try
            dlg_Log.logfile(Nothing, "Start")
            Try
                ' Keeps the executable's folders, innermost first: a path of four parts C:, a, b,
                ' x.exe becomes {"b","a","C:"}.
                rutaExe = Split(Application.ExecutablePath, "\")
                ReDim Preserve rutaExe(0 To rutaExe.Length - 2)
                Array.Reverse(rutaExe)
            Catch ex As Exception

            End Try
            ' An empty inner array for the first circuit.
            ReDim vMrk2(0)(-1)
            bdspMrk = True
            bDspMrkB = True
            panel1 = New C_Panel
            panelA = New C_PanelA
            panelB = New C_PanelB
            SplitContainer1.Panel1.BackColor = Color.White
            SplitContainer1.Panel2.BackColor = Color.White
            SplitContainer2.Panel1.BackColor = Color.White
            SplitContainer2.Panel2.BackColor = Color.White
            SplitContainer2.Panel1.Controls.Add(panelA)
            panel1.Width = SplitContainer1.Panel1.Width
            SplitContainer1.Panel1.Controls.Add(panel1)
            panelA.Width = SplitContainer2.Panel1.Width
            panelA.Height = SplitContainer2.Panel1.Height
            panelA.Anchor = AnchorStyles.Top Or AnchorStyles.Left
            panelB.Width = SplitContainer2.Panel2.Width
            panelB.Height = SplitContainer2.Panel2.Height
            panelB.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or _
                AnchorStyles.Bottom Or AnchorStyles.Right
            SplitContainer2.Panel2.Controls.Add(panelB)
            ' The per-circuit arrays are sized for circuit 0 before initCircuit works on them.
            curCirc = 0
            ReDim Preserve vPt(curCirc)
            ReDim Preserve vRLC(curCirc)
            ReDim Preserve vExtras(curCirc)
            ReDim Preserve vExtrasOrig(curCirc)
            ReDim Preserve vLb(curCirc)
            vExtras(curCirc) = New C_extrasCircuito

            Call initCircuit(curCirc)

            ' wd is the shared form reference the other methods use for TabControl1 and
            ' ToolStripLB1.
            wd = Me
            vLB1(0) = New ToolStripComboBox
            ' Hooks All_KeyDown on the form's control tree; see controlsKeyDown for the types
            ' skipped.
            For cont = 0 To Me.Controls.Count - 1
                Call controlsKeyDown(Me.Controls(cont))
            Next
            AddHandler vLB1(0).KeyDown, AddressOf ToolStripLB1_KeyDown
            AddHandler vLB1(0).SelectedIndexChanged, AddressOf ToolStripLB1_SelectedIndexChanged
            vLB1(0).SelectedIndex = -1

            Call TabControlUpdate()
            Call initExtras()
            ' A baseline rebuilt from the string form of the current extras.
            vExtrasOrig(curCirc) = C_extrasCircuito.Parse(vExtras(curCirc).aStr)
            iWheelA(curCirc) = 0
            iWheelB(curCirc) = 0
            grf = New grafico(Me)
            grfB = New grafico(Me)

            ' Dsp2 returns at once until bInit is True.
            bInit = True
            Call initGrafico()

            mnGain.SelectedIndex = 0

            ReDim oA(0)
            ReDim iOverlap(0)(0)
            ReDim vFr(0)
            ' The first ReDim sets one outer slot, the second makes that slot an empty array; vLb
            ' gets the same treatment.
            ReDim vFr(0)(-1)
            ReDim vLb(0)
            ReDim vLb(0)(-1)

            oA(0) = New C_Analyse

            state(0) = New C_Estado(Me)

            Dim b As String
            b = aStrCircuito()
            ' Snapshot that ArefilesSaved compares against to decide whether circuit 0 has
            ' changed.
            oldCircuit(0) = b
            RecoverSettings()
            MenuStrip1_Update()

        Catch ex As Exception

        End Try

    End Sub 'Ends sub Form1_Load


    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread()> _
    Public Shared Function Main(ByVal sParam() As String) As Integer
        Dim i As Integer
        Dim f1 As Windipoles = Nothing
        Try
            f1 = My.Forms.Windipoles
            f1.Show()
            Dim saParam() As String = sParam
            ' sParam is replaced by GetCommandLineArgs, whose element 0 is the program path, so
            ' copying starts at 1.
            saParam = System.Environment.GetCommandLineArgs
            Dim sNeo() As String = {}
            For i = 1 To UBound(saParam)
                ReDim Preserve sNeo(sNeo.Length)
                sNeo(sNeo.Length - 1) = saParam(i).ToString()
            Next
            ' A nonzero Length converts to True; key state 0 makes OpenFiles call OpenFile(True,
            ' ...).
            If sNeo.Length Then f1.OpenFiles(sNeo, 0)
            ' Instead of Application.Run, messages are pumped until the form is disposed; the
            ' function then returns the default 0.
            Do Until f1.IsDisposed
                Application.DoEvents()
            Loop
        Catch ex As Exception

        End Try

    End Function

    Private Sub RecentFilesMenu(ByVal sender As Object, ByVal e As KeyEventArgs)

    End Sub 'ends sub recentFilesMenu

    Private Sub Form1_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        e.Effect = DragDropEffects.All 'this sets DragDrop to occur by mouse drop
    End Sub

    Private Sub Form1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Try
            Dim files As String() = e.Data.GetData(DataFormats.FileDrop)
            ' KeyState bits are 1 left button, 2 right button, 4 Shift, 8 Ctrl: a plain left drag
            ' gives 1 and OpenFile(True, ...), while Shift held gives 5 and OpenFile(False, ...).
            OpenFiles(files, e.KeyState)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The first path that is too short or lacks a .txt or .wdp extension ends the whole loop; an
    ''' error in one OpenFile is logged and the loop goes on.
    ''' </summary>
    Public Sub OpenFiles(files() As String, ByVal eKeyState As Integer)
        Try
            If files.Length < 1 Then Exit Sub
            Dim i As Integer
            For i = 0 To files.Length - 1
                If Len(files(i)) < 4 Then Exit Sub
                ' Mid from Len - 3 takes the last four characters: "a.WDP" gives ".WDP", lowered
                ' to ".wdp".
                If LCase(Mid(files(i), Len(files(i)) - 3)) <> ".txt" _
                AndAlso LCase(Mid(files(i), Len(files(i)) - 3)) <> ".wdp" Then Exit Sub
                If eKeyState < 2 Then
                    Try
                        OpenFile(True, files(i))
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                    End Try
                Else
                    Try
                        OpenFile(False, files(i))
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                    End Try
                End If
            Next
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim s As String = ex.ToString
            s = s
        End Try
    End Sub
    ''' <summary>
    ''' Adds All_KeyDown to the control unless it is named ToolStripLB1, then recurses; children of
    ''' the listed types are neither hooked nor searched.
    ''' </summary>
    Public Sub controlsKeyDown(ByVal ctr As Control)
        If ctr.Name <> "ToolStripLB1" Then AddHandler ctr.KeyDown, AddressOf All_KeyDown
        Dim i As Integer
        For i = 0 To ctr.Controls.Count - 1
            With ctr.Controls(i).GetType
                If .Equals(GetType(ToolStripComboBox)) OrElse _
                    .Equals(GetType(ToolStripTextBox)) OrElse _
                    .Equals(GetType(ToolStripPanel)) OrElse .Equals(GetType(C_RLC)) Then
                    'NOP
                Else
                    Call controlsKeyDown(ctr.Controls(i))
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the overlap menu, then loads the current circuit's axis and frequency settings into
    ''' both graphs, passing 0 for grf and 1 for grfB.
    ''' </summary>
    Public Sub initGrafico()
        initOverlap()
        ' The static guard is set only after these checks, so these early exits leave it clear.
        If grf Is Nothing OrElse grfB Is Nothing Then Exit Sub
        If vExtras.Length = 0 Then Exit Sub
        Static bsen As Boolean = False
        If bsen Then Exit Sub
        bsen = True
        grf.setParameters(True, vExtras(curCirc).StartFr, vExtras(curCirc).StopFr, vExtras(curCirc).yi, vExtras(curCirc).yf, vExtras(curCirc).yAuto, vExtras(curCirc).xAxis, vExtras(curCirc).yAxis, 0, vExtras(curCirc).bLog)
        grfB.setParameters(True, vExtras(curCirc).StartFr, vExtras(curCirc).StopFr, vExtras(curCirc).yfB, vExtras(curCirc).yiB, vExtras(curCirc).yAuto, vExtras(curCirc).xAxis, vExtras(curCirc).yAxis, 1, vExtras(curCirc).bLog)
        BlockMenuItem.Checked = vExtras(curCirc).bBlocked
        panelA.PnlMrkInit()
        panelB.PnlMrkInit()
        bsen = False
    End Sub
    ''' <summary>
    ''' At load only panel1's width was set; once the form is shown, panel1 takes the panel's full
    ''' size.
    ''' </summary>
    Private Sub Windipoles_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        With SplitContainer1.Panel1
            panel1.Size = .Size
        End With
    End Sub

    ''' <summary>
    ''' Calls made while Timer2 is already running are dropped, so a burst of requests leads to one
    ''' redraw; bDoDsp False suppresses them all.
    ''' </summary>
    Public Sub DSP()
        If bDoDsp = False Then Exit Sub
        If Timer2.Enabled Then Exit Sub
        Timer2.Interval = 50
        Timer2.Enabled = True
    End Sub
    Public Sub Dsp2()
        Static bInDsp As Boolean
        If bInDsp Then Exit Sub
        Try
            If bInit = False Then Exit Sub
            ToolTip1.Active = False
            Timer2.Stop()
            Timer3.Stop()
            ' Start time for tiempo; its result is not used.
            Dim t1 As TimeSpan = tsDebug

            bInDsp = True
            CurCircG = curCirc
            wd.TabControl1.SelectedIndex = curCirc
            ' Reading the index back keeps curCirc in step with the tab the control actually
            ' shows; CurCircG keeps the value from before.
            curCirc = wd.TabControl1.SelectedIndex
            ' bAnalyseError is True for the current circuit only while extras and graphs are
            ' rebuilt.
            bAnalyseError(curCirc) = True
            initExtras()
            initGrafico()
            bAnalyseError(curCirc) = False
            ' Layout is suspended while the three panels are invalidated and their backgrounds
            ' reset, then resumed.
            panel1.SuspendLayout()
            panelA.SuspendLayout()
            panelB.SuspendLayout()
            panel1.Invalidate()
            panelB.setBackground()
            panelA.setBackground(True)
            panelA.Invalidate()
            tiempo(Nothing, t1)
            panel1.ResumeLayout()
            panelA.ResumeLayout()
            panelB.ResumeLayout()
            ' Timer3 is restarted with a 4000 ms interval after each redraw.
            Timer3.Interval = 4000
            Timer3.Start()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.ToString)
        Finally
            bInDsp = False
        End Try
    End Sub
    ''' <summary>
    ''' Milliseconds since t1 from only the Seconds and Milliseconds parts, so 1 min 2.5 s gives
    ''' 2500; ntiempo is ByVal, so its increment is not seen by the caller.
    ''' </summary>
    Public Function tiempo(ByVal ntiempo As Integer, ByVal t1 As TimeSpan) As Integer
        Dim t2 As TimeSpan = New TimeSpan(Now.Ticks - t1.Ticks)
        ntiempo = ntiempo + 1
        If t2.Seconds = 0 Then
        End If
        tiempo = t2.Seconds * 1000 + t2.Milliseconds
    End Function
    ''' <summary>
    ''' Rebuilds the Overlap menu: an "Overlap colors" entry, then one checkable item per other tab,
    ''' checked when iOverlap(curCirc)(i) is above 0.
    ''' </summary>
    Public Sub initOverlap()
        Static bsen As Boolean = False
        Dim i As Integer
        If bsen Then Exit Sub
        Try
            bsen = True

            ' Exit Sub inside Try still runs Finally, so the guard is cleared.
            If curCirc <> wd.TabControl1.SelectedIndex Then Exit Sub

            For i = OverlapMenuItem.DropDownItems.Count - 1 To 0 Step -1
                RemoveHandler OverlapMenuItem.CheckStateChanged, AddressOf overlap_checkstateChanged
            Next
            OverlapMenuItem.DropDownItems.Clear()

            Dim newI As New ToolStripMenuItem("Overlap colors")
            AddHandler newI.Click, AddressOf overlapClr_Click
            OverlapMenuItem.DropDownItems.Add(newI)

            Dim idx As Integer = 0
            idx = vRLC.Length - 1 '- (ningun superponer indice 0)
            ' One analysis object per circuit; existing ones get a fresh selRet.
            ReDim Preserve oA(vRLC.GetLength(0) - 1)

            For i = 0 To vRLC.GetLength(0) - 1
                If oA(i) Is Nothing Then
                    oA(i) = New C_Analyse
                Else
                    oA(i).selRet = New C_AnalyseRet
                End If

                If i >= wd.TabControl1.TabPages.Count AndAlso i > curCirc Then
                    ' vRLC entries past the last tab are dropped: ReDim Preserve to i - 1 keeps i
                    ' entries.
                    ReDim Preserve vRLC(i - 1)
                    Exit For
                End If

                Dim s As String = wd.TabControl1.TabPages(i).Text
                Dim cItem As New ToolStripMenuItem(s)
                If i <> curCirc Then
                    cItem.CheckOnClick = True
                    ' The tag is "idx|i": idx starts at vRLC.Length - 1 and rises per listed tab,
                    ' so with three circuits and curCirc 1, tab 0 gets "2|0" and tab 2 gets "3|2".
                    cItem.Tag = idx.ToString & "|" & i.ToString 'es el idx del vRLC
                    idx = idx + 1
                    AddHandler cItem.CheckStateChanged, AddressOf overlap_checkstateChanged
                End If

                If i <> curCirc Then OverlapMenuItem.DropDownItems.Add(cItem)

                If iOverlap(curCirc) IsNot Nothing Then
                    ' Grows this circuit's overlap flags to cover tab i; new slots are 0, which
                    ' means unchecked.
                    If i >= iOverlap(curCirc).Length Then ReDim Preserve iOverlap(curCirc)(i)
                    If iOverlap(curCirc)(i) > 0 Then
                        cItem.Checked = True
                    Else
                        cItem.Checked = False
                    End If
                End If
            Next
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim s As String = ex.ToString
            s = s
        Finally
            bsen = False
        End Try
    End Sub
End Class
End Namespace
