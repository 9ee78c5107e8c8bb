' Manages the circuit documents shown as tabs in the main form: opening a file into the current
' tab or a new one, creating an empty tab, saving, and view actions such as splitter orientation,
' blocking, selection, frequency fields and Q. Each tab's data sits in parallel arrays indexed by
' tab position and read through curCirc, so adding a tab means growing every array to the new tab
' count before filling the new slot. Most edit handlers follow one order: change vExtras for
' curCirc, rebuild vExtrasOrig from its aStr text, redraw with DSP, then record a named entry
' through guardaEstado. Several methods use a static Boolean to ignore calls made while they are
' already running. oldCircuit keeps each tab's circuit text as it was last loaded, created or
' saved.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CallType
Imports System.Numerics


Namespace WinDipoles
Partial Public Class Windipoles
    Inherits Form

    ''' <summary>
    ''' Reads the whole file as text, then either reuses the current tab (bNewTab False) or appends
    ''' a tab and grows every per-tab array. parseCircuitoDsp then fills curCirc's data from that
    ''' text, and the view is restored from the parsed extras. Any failure is logged and shown in a
    ''' message box.
    ''' </summary>
    Public Sub OpenFile(ByVal bNewTab As Boolean, ByVal nomFile As String)
        Try
            Dim spl As String() = Split(Application.ExecutablePath, "\")
            ReDim Preserve spl(spl.Length - 2)
            Timer3.Enabled = False
            ToolTip1.Active = False
            Dim sNomFichero As String = nomFile
            Dim FS As New FileStream(sNomFichero, FileMode.Open)
            Dim SR As New StreamReader(FS)
            Dim str As String = SR.ReadToEnd()
            SR.Close()
            FS.Close()
            ' With bInit False, the SplitterMoved handlers return without redrawing while splitter
            ' distances are being restored below.
            bInit = False
            timer1.Stop()
            timer2.stop()
            Dim iCount As Integer
            If Not bNewTab Then
                'substituir
                fileName(curCirc) = nomFile
                Dim spl2() As String = Split(fileName(curCirc), IO.Path.DirectorySeparatorChar)
                Dim i As Integer = InStrRev(spl2(spl2.Length - 1), ".")
                If i = 0 Then i = Len(spl2(spl2.Length - 1)) + 1
                ' The tab title is the last path part cut before its last dot, or all of it when it
                ' has no dot. For example, "C:\a\filter.v1.txt" becomes "filter.v1".
                wd.TabControl1.TabPages(curCirc).Text = Mid(spl2(spl2.Length - 1), 1, i - 1)
            Else
                ' The tab count before adding is the index the new tab will get; ReDim Preserve to
                ' that bound gives each array one more slot, e.g. with 2 tabs the arrays grow to 3
                ' elements and the new slot is 2.
                iCount = wd.TabControl1.TabCount
                ReDim Preserve fileName(iCount)
                ReDim Preserve vRLC(iCount)
                ReDim Preserve vPt(iCount)
                ReDim Preserve vExtras(iCount)
                ReDim Preserve bAnalyseError(iCount)
                ReDim Preserve state(iCount)
                ReDim Preserve vLB1(iCount)
                ReDim Preserve vFr(iCount)
                ReDim Preserve vExtrasOrig(iCount)
                ReDim Preserve iWheelA(iCount)
                ReDim Preserve iWheelB(iCount)
                ReDim Preserve vLb(iCount)
                ' The new slots of vFr and vLb become empty arrays (upper bound -1), so code that
                ' loops over them sees no items rather than Nothing.
                ReDim vFr(iCount)(-1)
                ReDim vLb(iCount)(-1)
                ReDim Preserve pnlMrk(iCount)
                ReDim Preserve pnlMrkB(iCount)
                ReDim Preserve vMrk2(iCount)
                fileName(iCount) = nomFile
                Dim spl2() As String = Split(fileName(iCount), IO.Path.DirectorySeparatorChar)
                Dim i As Integer = InStrRev(spl2(spl2.Length - 1), ".")
                If i = 0 Then i = Len(spl2(spl2.Length - 1)) + 1
                Dim tpg As New TabPage(Mid(spl2(spl2.Length - 1), 1, i - 1))
                AddHandler tpg.GotFocus, AddressOf TabPage_GotFocus
                vLB1(iCount) = New ToolStripComboBox()
                AddHandler vLB1(iCount).KeyDown, AddressOf ToolStripLB1_KeyDown
                AddHandler vLB1(iCount).SelectedIndexChanged, AddressOf ToolStripLB1_SelectedIndexChanged
                vLB1(iCount) = New ToolStripComboBox()
                vLB1(iCount).SelectedIndex = -1
                wd.TabControl1.TabPages.Add(tpg)
                tpg.TabStop = True
                curCirc = iCount
                ' iOverlap is a square table of tabs: each row, including the new one, is widened
                ' to iCount+1 columns, and the new row is set to zeros.
                ReDim Preserve iOverlap(iCount)
                For j As Integer = 0 To iCount
                    ReDim Preserve iOverlap(j)(iCount)
                Next
                For j As Integer = 0 To iOverlap(iCount).Length - 1
                    iOverlap(iCount)(j) = 0
                Next

            End If
            iCount = curCirc

            parseCircuitoDsp(str)
            ' Saved splitter distances are applied only when the saved window state and
            ' orientation match the current ones; the orientation itself is applied in either
            ' case.
            If WindowState = (vExtras(curCirc).windowstate) AndAlso SplitContainer2.Orientation = vExtras(curCirc).Orientacion Then
                SplitContainer1.SplitterDistance = vExtras(curCirc).splitterDist(0)
                SplitContainer2.SplitterDistance = vExtras(curCirc).splitterDist(1)
            End If
            SplitContainer2.Orientation = vExtras(curCirc).Orientacion
            wd.TabControl1.SelectedIndex = curCirc
            bInit = True
            C_Pt.recrearC_Pt()
            DSP()
            ' vExtrasOrig is rebuilt from the text form of the loaded extras;
            ' ToolStripMenuItem2_Click later restores vExtras from it.
            vExtrasOrig(curCirc) = C_extrasCircuito.Parse(vExtras(curCirc).aStr)

            iWheelA(curCirc) = 0
            iWheelB(curCirc) = 0
            iCount = curCirc
            ' A new tab has no C_Estado yet, so one is created with its combo box; for a reused
            ' tab the load is recorded as an "Open file" entry instead.
            If state(iCount) Is Nothing Then
                vLB1(iCount) = New ToolStripComboBox()
                state(iCount) = New C_Estado(Me)
                AddHandler vLB1(iCount).KeyDown, AddressOf ToolStripLB1_KeyDown
                AddHandler vLB1(iCount).SelectedIndexChanged, AddressOf ToolStripLB1_SelectedIndexChanged
            Else
                state(curCirc).guardaEstado("Open file", False)
            End If


            ' The new-tab branch above does not grow oldCircuit, so it is extended here only when
            ' it is too short.
            If oldCircuit.Length <= curCirc Then ReDim Preserve oldCircuit(curCirc)
            oldCircuit(curCirc) = aStrCircuito()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim s As String = ex.ToString
            MsgBox(s)
        End Try
    End Sub
    ''' <summary>
    ''' Adds an empty "New file" tab at index TabCount, grows every per-tab array (oldCircuit
    ''' included), and initialises the circuit, extras, graph and overlap data for it. The static
    ''' flag drops a second click while one is running, and exceptions are swallowed with the flag
    ''' reset in Finally.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles NewToolStripMenuItem.Click
        Static bInNewItem As Boolean = False
        If bInNewItem Then Exit Sub
        Try
            bInNewItem = True
            Dim iCount As Integer = wd.TabControl1.TabCount
            ReDim Preserve fileName(iCount)
            ReDim Preserve vRLC(iCount)
            ReDim Preserve vPt(iCount)
            ReDim Preserve vExtras(iCount)
            ReDim Preserve bAnalyseError(iCount)
            ReDim Preserve state(iCount)
            ReDim Preserve vLB1(iCount)
            ReDim Preserve vFr(iCount)
            ReDim Preserve vExtrasOrig(iCount)
            ReDim Preserve iWheelA(iCount)
            ReDim Preserve iWheelB(iCount)
            ReDim Preserve iOverlap(iCount)
            ReDim Preserve vLb(iCount)
            ReDim Preserve vFr(iCount)(-1)
            ReDim Preserve vLb(iCount)(-1)
            ReDim Preserve pnlMrk(iCount)
            ReDim Preserve pnlMrkB(iCount)
            ReDim Preserve oldCircuit(iCount)
            vLB1(iCount) = New ToolStripComboBox()
            Dim tpg As New TabPage("New file")
            wd.TabControl1.TabPages.Add(tpg)
            AddHandler tpg.GotFocus, AddressOf TabPage_GotFocus
            AddHandler vLB1(iCount).KeyDown, AddressOf ToolStripLB1_KeyDown
            AddHandler vLB1(iCount).SelectedIndexChanged, AddressOf ToolStripLB1_SelectedIndexChanged
            curCirc = iCount
            CurCircG = iCount
            ReDim Preserve iOverlap(iCount)
            For j As Integer = 0 To iCount
                ReDim Preserve iOverlap(j)(iCount)
            Next
            ' Unlike OpenFile, the new tab's own diagonal cell is set to 1.
            iOverlap(iCount)(iCount) = 1
            If Not (curCirc < vRLC.Length) Then
                ReDim Preserve vRLC(curCirc)(-1)

            End If
            initCircuit(curCirc)
            vExtras(iCount) = New C_extrasCircuito
            vExtrasOrig(iCount) = New C_extrasCircuito
            initExtras()
            initGrafico()
            wd.TabControl1.SelectedIndex = iCount
            If state(iCount) Is Nothing Then
                vLB1(iCount) = New ToolStripComboBox()
                state(iCount) = New C_Estado(Me)
                AddHandler vLB1(iCount).KeyDown, AddressOf ToolStripLB1_KeyDown
                AddHandler vLB1(iCount).SelectedIndexChanged, AddressOf ToolStripLB1_SelectedIndexChanged
                vLB1(iCount).SelectedIndex = -1
            End If
            initOverlap()
            bAnalyseError(curCirc) = True
            ' Both panels get a blank white background so nothing from the previously shown tab
            ' remains visible.
            Dim bmp As New System.Drawing.Bitmap(Math.Max(1, panelB.Width), Math.Max(1, panelB.Height)) ' Mono leaves a tiled-away Z panel 0 high
            Dim g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            panelB.BackgroundImage = bmp
            Dim bmp2 As New System.Drawing.Bitmap(panelA.Width, panelA.Height)
            Dim g2 As Graphics = Graphics.FromImage(bmp2)
            g2.Clear(Color.White)
            panelA.BackgroundImage = bmp2
            oldCircuit(curCirc) = aStrCircuito()
            ' The state entry is named after the clicked menu item's text, read late-bound from
            ' sender.
            state(curCirc).guardaEstado(sender.text, False)
            DSP()
        Catch ex As Exception

        Finally
            bInNewItem = False
        End Try

    End Sub
    ''' <summary>
    ''' Scales the value to the largest unit it reaches and rounds to two decimals with the us
    ''' format, e.g. 2450000000 gives "2.45 GHz" and 1500 gives "1.5 KHz". Values under 1000 get no
    ''' unit and end in a trailing space.
    ''' </summary>
    Public Sub setFr(ByRef item As ToolStripTextBox, ByVal value As Double)
        Static bInSetFr As Boolean
        If bInSetFr Then Exit Sub
        bInSetFr = True
        Try
            Dim fr As Double = value
            Dim mult As String = ""
            If fr >= 1000000000 Then
                fr = fr / 1000000000
                mult = "GHz"
            ElseIf fr >= 1000000 Then
                fr = fr / 1000000
                mult = "MHz"
            ElseIf fr >= 1000 Then
                fr = fr / 1000
                mult = "KHz"
            End If
            item.Text = Math.Round(fr, 2).ToString(us) & " " & mult
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
            bInSetFr = False
        End Try
    End Sub
    ''' <summary>
    ''' Reads the leading run of digits and dots after upper-casing and removing spaces, then
    ''' applies a K, M or G found anywhere in the text. Empty text, or a call made while one is
    ''' running, returns 0.
    ''' </summary>
    Public Function getFr2(ByVal item As ToolStripTextBox) As Decimal

        Static bInGetFr As Boolean
        Dim fr As Decimal = 0
        If bInGetFr Then Exit Function
        bInGetFr = True
        Try

            Dim s As String = UCase(item.Text)
            If Len(s) = 0 Then Exit Function
            s = Replace(UCase(s), " ", "")
            Dim i As Integer = 0
            Dim iDot As Integer = -1
            ' Digits build a whole number, and the last dot seen sets how many of them are
            ' decimals. For "2.45 GHz" the text becomes "2.45GHZ", the digits give 245, i ends at
            ' 4 with iDot 1, so it divides by 10^2 to give 2.45.
            While i < s.Length AndAlso ((s(i) >= "0" AndAlso s(i) <= "9") OrElse s(i) = ".")
                If s(i) = "." Then
                    iDot = i
                Else
                    fr = fr * 10 + Decimal.Parse(s(i))
                End If
                i += 1
            End While
            If iDot > -1 Then
                fr = fr / 10 ^ (i - 1 - iDot)
            End If
            ' K is tested before M and M before G, so only one multiplier is applied; "2.45GHZ"
            ' holds neither K nor M and gets multiplied by 1e9, giving 2450000000.
            If InStr(s, "K") Then
                fr = fr * 1000
            ElseIf InStr(s, "M") Then
                fr = fr * 1000000.0
            ElseIf InStr(s, "G") Then
                fr = fr * 1000000000.0
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
            bInGetFr = False
        End Try
        getFr2 = fr
    End Function

    ''' <summary>
    ''' The argument is not read; the call only rebuilds the equations on the shared form instance
    ''' wd.
    ''' </summary>
    Public Shared Sub vPtChange(ByVal vPt() As C_Pt)
        wd.EstablishEquations()
    End Sub
    Private Sub SplitContainer2_Resize(sender As Object, e As EventArgs) Handles SplitContainer2.Resize
        ' Returns while panelA is Nothing, so DSP does not run before the panels exist.
        If panelA Is Nothing Then Exit Sub
        DSP()
    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        If Not bInit Then Exit Sub
        DSP()
    End Sub

    Private Sub SplitContainer2_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer2.SplitterMoved
        If Not bInit Then Exit Sub
        DSP()
    End Sub
    ''' <summary>
    ''' The menu item's check state is stored through bGrfBlock, then the status message is updated
    ''' to match.
    ''' </summary>
    Private Sub BlockMenuItem_Click(sender As Object, e As EventArgs) Handles BlockMenuItem.Click
        bGrfBlock = BlockMenuItem.Checked
        dspGrfBlocked()
    End Sub
    ''' <summary>
    ''' Shows a red notice while the graph is blocked and clears the message otherwise.
    ''' </summary>
    Public Sub dspGrfBlocked()
        If bGrfBlock Then
            wd.DspMsg("Blocked. To unblock, go to item 'Block' under 'View' menu and uncheck.", "Red")
        Else
            wd.DspMsg("", "black")
        End If
    End Sub
    ''' <summary>
    ''' Without a file name this goes to SaveAs. Otherwise the circuit text from
    ''' C_Panel.aStrCircuitRLC overwrites the file, since FileMode.Create truncates it, and
    ''' oldCircuit is set to the text just written.
    ''' </summary>
    Private Sub SaveToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles SaveToolStripMenuItem1.Click

        If fileName(curCirc) = "" Then
            SaveAs(True)
        Else
            Try

                Dim s As String = C_Panel.aStrCircuitRLC(vRLC(curCirc), vExtras(curCirc), vFr(curCirc), vLb(curCirc))
                Dim sNomFichero As String = fileName(curCirc)

                Dim FS As New FileStream(sNomFichero, FileMode.Create)
                Dim SR As New StreamWriter(FS)
                SR.Write(s)
                SR.Close()
                FS.Close()
                oldCircuit(curCirc) = s
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox(ex.ToString)
            End Try

        End If

    End Sub
    ''' <summary>
    ''' Bound to CheckStateChanged; the static flag ignores the event if it fires again while the
    ''' orientation is being applied.
    ''' </summary>
    Private Sub OrientOrizontalyMenuItem_Click_1(sender As Object, e As EventArgs) Handles OrientHorizontalyMenuItem.CheckStateChanged
        Static bInSub As Boolean
        If bInSub Then Exit Sub
        bInSub = True
        orientarSplitContainer2()

        bInSub = False
    End Sub
    ''' <summary>
    ''' Sets SplitContainer2's orientation from the menu check and puts the splitter at half the
    ''' height or width. The choice is stored in the current tab's extras only when that slot
    ''' exists.
    ''' </summary>
    Public Sub orientarSplitContainer2()
        Static bInSub As Boolean
        If bInSub Then Exit Sub
        bInSub = True
        Try
            If OrientHorizontalyMenuItem.Checked Then
                SplitContainer2.Orientation = Orientation.Horizontal
                SplitContainer2.SplitterDistance = SplitContainer2.Height \ 2
                If curCirc < vExtras.Length Then
                    vExtras(curCirc).Orientacion = Orientation.Horizontal
                End If

            Else
                SplitContainer2.Orientation = Orientation.Vertical
                SplitContainer2.SplitterDistance = SplitContainer2.Width \ 2
                If curCirc < vExtras.Length Then
                    vExtras(curCirc).Orientacion = Orientation.Vertical
                End If

            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
            bInSub = False
        End Try
    End Sub
    ''' <summary>
    ''' The getter treats the menu check as the source: it copies it into vExtras(curCirc).bBlocked
    ''' and returns it, or returns False while wd is Nothing. The setter updates the menu, vExtras
    ''' and vExtrasOrig together, so a redraw that restores vExtras from vExtrasOrig keeps the
    ''' blocked flag.
    ''' </summary>
    Public Shared Property bGrfBlock As Boolean
        Get
            If wd Is Nothing Then Exit Property
            vExtras(curCirc).bBlocked = wd.BlockMenuItem.Checked
            bGrfBlock = vExtras(curCirc).bBlocked
        End Get
        Set(ByVal value As Boolean)
            If wd Is Nothing Then Exit Property
            ' Setting Checked can raise menu events that call back into this setter; the flag
            ' makes such calls return at once.
            Static bInSub As Boolean
            If bInSub Then Exit Property
            bInSub = True
            Try
                wd.BlockMenuItem.Checked = value
                vExtras(curCirc).bBlocked = wd.BlockMenuItem.Checked
                vExtrasOrig(curCirc).bBlocked = value
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            Finally
                bInSub = False
            End Try
        End Set
    End Property
    Private Sub SelectallToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SelectallToolStripMenuItem.Click
        selectAll()

    End Sub
    ''' <summary>
    ''' Marks every component in vRLC, and every vFr entry when the current tab has a vFr array,
    ''' then redraws.
    ''' </summary>
    Public Sub selectAll()
        For i As Integer = 0 To vRLC(curCirc).Length - 1
            vRLC(curCirc)(i).bSelected = True
        Next
        ' The length and Nothing checks cover a tab whose vFr slot was never created.
        If vFr.Length <> 0 AndAlso curCirc < vFr.Length AndAlso vFr(curCirc) IsNot Nothing Then
            For i As Integer = 0 To vFr(curCirc).Length - 1
                vFr(curCirc)(i).bSelected = True
            Next
        End If
        DSP()

    End Sub
    ''' <summary>
    ''' The reverse of selectAll: clears the selection on the same two sets and redraws.
    ''' </summary>
    Private Sub DeselectAllToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DeselectAllToolStripMenuItem.Click
        For i As Integer = 0 To vRLC(curCirc).Length - 1
            vRLC(curCirc)(i).bSelected = False
        Next
        If vFr.Length <> 0 AndAlso curCirc < vFr.Length AndAlso vFr(curCirc) IsNot Nothing Then
            For i As Integer = 0 To vFr(curCirc).Length - 1
                vFr(curCirc)(i).bSelected = False
            Next
        End If

        DSP()
    End Sub
    ''' <summary>
    ''' On Enter the text is parsed and written back in normal form, e.g. "2450 m" becomes
    ''' 2450000000 and is shown as "2.45 GHz". The extras snapshot is then rebuilt, the view redrawn
    ''' and a state entry recorded.
    ''' </summary>
    Private Sub tbStartFr_KeyDown(sender As Object, e As KeyEventArgs) Handles tbStartFr.KeyDown
        If e.KeyCode = Keys.Enter Then
            vExtras(curCirc).StartFr = getFr2(tbStartFr)
            setFr(tbStartFr, vExtras(curCirc).StartFr)
            vExtrasOrig(curCirc) = C_extrasCircuito.Parse(vExtras(curCirc).aStr)
            DSP()
            state(curCirc).guardaEstado("Start fr. changed", False)
        End If
    End Sub
    Private Sub tbStopFr_KeyDown(sender As Object, e As KeyEventArgs) Handles tbStopFr.KeyDown
        If e.KeyCode = Keys.Enter Then
            vExtras(curCirc).StopFr = getFr2(tbStopFr)
            setFr(tbStopFr, vExtras(curCirc).StopFr)
            vExtrasOrig(curCirc) = C_extrasCircuito.Parse(vExtras(curCirc).aStr)
            DSP()
            state(curCirc).guardaEstado("Stop fr. changed", False)
        End If
    End Sub
    ''' <summary>
    ''' Has no Handles clause and reads no text: Enter only rebuilds the snapshot, redraws and
    ''' records an entry.
    ''' </summary>
    Private Sub tbMatchFr_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            vExtrasOrig(curCirc) = C_extrasCircuito.Parse(vExtras(curCirc).aStr)
            DSP()
            state(curCirc).guardaEstado("Match fr. changed", False)
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds every tab page from the length of vRLC, titling each with its full fileName or "New
    ''' file" when empty, so fileName must have at least as many slots as vRLC.
    ''' </summary>
    Public Sub TabControlUpdate()
        wd.TabControl1.TabPages.Clear()
        For i As Integer = 0 To vRLC.GetLength(0) - 1
            Dim s As String = fileName(i)
            If s = "" Then
                s = "New file"
            End If
            wd.TabControl1.TabPages.Add(s)
            Dim tp As TabPage = wd.TabControl1.TabPages(i)
            AddHandler tp.GotFocus, AddressOf TabPage_GotFocus
        Next
    End Sub
    Private Sub OpenNewtabToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenNewtabToolStripMenuItem.Click
        Open(True)

    End Sub

    ''' <summary>
    ''' The sender's Tag is text split on "|", and its second field is a tab index; the check state
    ''' writes 1 or 0 into the current tab's row at that column. For a Tag of "x|2", checking sets
    ''' iOverlap(curCirc)(2) to 1.
    ''' </summary>
    Private Sub overlap_checkstateChanged(sender As Object, e As System.EventArgs)
        Static bInSub As Boolean
        If bInSub Then Exit Sub
        bInSub = True
        Try

            Dim miSender As ToolStripMenuItem = CType(sender, ToolStripMenuItem)
            Dim tabSelected As Integer = wd.TabControl1.SelectedIndex
            ' Leaving here still runs Finally, so the re-entry flag is reset.
            If tabSelected < 0 Then Exit Sub
            Dim items() As String = Split(CType(miSender.Tag, String), "|")
            Dim curC = Integer.Parse(items(1))
            If miSender.Checked Then
                iOverlap(curCirc)(curC) = 1
            Else
                iOverlap(curCirc)(curC) = 0
            End If
            DSP()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.ToString)
        Finally
            bInSub = False
        End Try


    End Sub
    ''' <summary>
    ''' Discards extras changes made since the last snapshot by rebuilding vExtras from vExtrasOrig,
    ''' then repaints the panel background and redraws.
    ''' </summary>
    Public Sub ToolStripMenuItem2_Click(sender As Object, e As EventArgs) Handles btnRedraw.Click, ToolStripMenuItem2.Click
        If panelA Is Nothing Then Exit Sub
        vExtras(curCirc) = C_extrasCircuito.Parse(vExtrasOrig(curCirc).aStr)
        panelA.setBackground(True)

        DSP()
    End Sub

    Private Sub HelpToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles HelpToolStripMenuItem.Click
        Try
            ' Opens help/init.htm under the startup folder with the shell's default handler; any
            ' failure is ignored.
            Dim TargetFilePath As String = System.IO.Path.Combine(Application.StartupPath, "help/init.htm")
            System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo(TargetFilePath) With {.UseShellExecute = True})

        Catch ex As Exception

        End Try

    End Sub

    Private Sub tbQ_KeyDown(sender As Object, e As KeyEventArgs) Handles tbQ.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' Q is applied to every inductor. If the text is not an integer, the method leaves at
            ' the first inductor, or before the circuit's Q when there is none, with nothing
            ' changed and no state entry.
            For i As Integer = 0 To vRLC(curCirc).Length - 1
                If vRLC(curCirc)(i).tipo = enum_RLC.L Then

                    Try
                        vRLC(curCirc)(i).Q = Integer.Parse(tbQ.Text)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Exit Sub
                    End Try
                End If

            Next
            ' The circuit-wide Q is stored only after every inductor has accepted the value; the
            ' redraw and the state entry follow only when parsing succeeds.
            Try
                vExtras(curCirc).Q = Integer.Parse(tbQ.Text)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Exit Sub
            End Try
            DSP()

            state(curCirc).guardaEstado("Q changed", False)
        End If

    End Sub
End Class
End Namespace
