' Event handlers of the main form that manage several open circuits, one per tab, plus their
' labels, wheel zooming, the Max. Zin/out box, the matching dialog and printing. Each circuit's
' data lives in parallel arrays indexed by tab position, and curCirc picks the one being shown, so
' tab order and array order must stay in step whenever tabs are closed. Handlers that change a
' circuit usually record an entry with state(curCirc).guardaEstado and then call DSP to redraw.
' Printing runs printDlg first, whose Print call raises printDoc_PrintPage.
Option Strict Off
Imports System.Threading
Imports System.Media
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.io

Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

#Region "Datos circuito actual -> curCirc -> Enteros en BB"
#End Region
#Region "Objetos circuito "
#End Region
#Region "Matching"
#End Region

    ''' <summary>
    ''' Makes the newly selected tab the current circuit, but only when its index also exists in
    ''' vRLC. The redraw happens only once bInit is set.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        Try
            If (wd.TabControl1.SelectedIndex > -1 AndAlso wd.TabControl1.SelectedIndex < vRLC.GetLength(0)) Then
                curCirc = wd.TabControl1.SelectedIndex
                If bInit Then DSP()
            Else
            End If
        Catch ex As Exception
        Finally
            ' This runs in Finally, so the Edit history list is refreshed even when the index was
            ' out of range or an exception was swallowed.
            BLSelIndex = BLSelIndex
        End Try
    End Sub

    ''' <summary>
    ''' Serves both "Close" and "Close all except this", told apart by the lower-cased Tag of the
    ''' menu item. Nothing happens when fewer than two tabs are open.
    ''' </summary>
    Private Sub TabContext_MouseClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click, CloseAllExceptThisTabToolStripMenuItem.Click
        Try
            Dim index As Integer
            Dim i, icurCircz As Integer
            Dim CirToKeep As Integer
            Dim dr As DialogResult
            CirToKeep = wd.TabControl1.SelectedIndex

            If (wd.TabControl1.TabPages.Count < 2) Then Exit Sub

            Select Case LCase(sender.tag)
                Case "close"

                    ' The user is asked about unsaved changes first, and Cancel leaves every tab
                    ' and array untouched.
                    dr = ArefilesSaved(curCirc)
                    If dr = DialogResult.Cancel Then
                        Exit Sub
                    End If
                    ' Shifts each per-circuit array down one slot from the closed tab onward. For
                    ' example, closing tab 1 of 4 copies slot 2 into 1 and slot 3 into 2, and then
                    ' the last slot is dropped.
                    For index = CirToKeep To wd.TabControl1.TabCount - 2
                        Try
                            wd.TabControl1.TabPages.Item(index).Text = wd.TabControl1.TabPages.Item(index + 1).Text
                            fileName(index) = fileName(index + 1)
                            iOverlap(index) = iOverlap(index + 1)
                            vExtras(index) = vExtras(index + 1)
                            vRLC(index) = vRLC(index + 1)
                            vPt(index) = vPt(index + 1)
                            bAnalyseError(index) = bAnalyseError(index + 1)
                            oA(index) = oA(index + 1)
                            state(index) = state(index + 1)
                            vLB1(index) = vLB1(index + 1)
                            vFr(index) = vFr(index + 1)
                            vLb(index) = vLb(index + 1)
                            vExtrasOrig(index) = vExtrasOrig(index + 1)
                            iWheelA(index) = iWheelA(index + 1)
                            iWheelB(index) = iWheelB(index + 1)
                            oldCircuit(index) = oldCircuit(index + 1)
                        Catch ex As Exception
                            dlg_Log.logfile(ex, "")
                        End Try
                        ' These arrays may be shorter than the tab count, so each copy is
                        ' bounds-checked, and they sit in their own Try so a failure here does not
                        ' skip the main arrays.
                        Try
                            If index + 1 < vMrk2.Length Then vMrk2(index) = vMrk2(index + 1)
                            If index + 1 < pnlMrk.Length Then pnlMrk(index) = pnlMrk(index + 1)
                            If index + 1 < pnlMrkB.Length Then pnlMrkB(index) = pnlMrkB(index + 1)
                            If index + 1 < vBLSelIndex.Length Then vBLSelIndex(index) = vBLSelIndex(index + 1)
                        Catch ex As Exception
                            dlg_Log.logfile(ex, "")
                        End Try
                    Next index
                    ' When the loop ends, index equals TabCount - 1, so the last page is removed.
                    ' Its title has already been copied down.
                    wd.TabControl1.TabPages.RemoveAt(index)
                    ' The new upper bound is one less than the old count, so every array shrinks
                    ' by exactly one slot.
                    index = wd.TabControl1.TabPages.Count - 1
                    ReDim Preserve fileName(index)
                    ReDim Preserve vRLC(index)
                    ReDim Preserve vPt(index)
                    ReDim Preserve vExtras(index)
                    ReDim Preserve bAnalyseError(index)
                    ReDim Preserve oA(index)
                    ReDim Preserve state(index)
                    ReDim Preserve vFr(index)
                    ReDim Preserve vLb(index)
                    ReDim Preserve vExtrasOrig(index)
                    ReDim Preserve iWheelA(index)
                    ReDim Preserve iWheelB(index)
                    ReDim Preserve vLb(index)
                    ' The selected page keeps its index, so the current circuit stays at CirToKeep,
                    ' or becomes the last remaining tab if that index is gone.
                    curCirc = IIf(CirToKeep < wd.TabControl1.TabPages.Count, CirToKeep, wd.TabControl1.TabPages.Count - 1)
                    ReDim Preserve pnlMrk(index)
                    ReDim Preserve pnlMrkB(index)
                    ReDim Preserve vMrk2(index)
                Case Else
                    ' The current circuit is remembered so it can be restored if the user cancels
                    ' a save prompt.
                    icurCircz = curCirc
                    'Chequea si algun Circuito tiene cambios sin salvar
                    For index = 0 To wd.TabControl1.TabCount - 1
                        Dim drOther As DialogResult
                        If index = CirToKeep Then
                        Else
                            ' curCirc is moved to each other tab in turn because ArefilesSaved is
                            ' called with it. A Cancel restores curCirc and exits with nothing
                            ' removed.
                            curCirc = index
                            drOther = ArefilesSaved(curCirc)
                            If drOther = DialogResult.Cancel Then
                                curCirc = icurCircz
                                Exit Sub
                            End If
                        End If
                    Next index

                    ' The kept circuit is copied into slot 0 so that, after all other tabs go, tab
                    ' 0 and array slot 0 describe the same circuit.
                    index = 0
                    wd.TabControl1.TabPages.Item(index).Text = wd.TabControl1.TabPages.Item(CirToKeep).Text
                    fileName(index) = fileName(CirToKeep)
                    iOverlap(index) = iOverlap(CirToKeep)
                    vExtras(index) = vExtras(CirToKeep)
                    vRLC(index) = vRLC(CirToKeep)
                    vPt(index) = vPt(CirToKeep)
                    bAnalyseError(index) = bAnalyseError(CirToKeep)
                    oA(index) = oA(CirToKeep)
                    state(index) = state(CirToKeep)
                    vLB1(index) = vLB1(CirToKeep)
                    vFr(index) = vFr(CirToKeep)
                    vLb(index) = vLb(CirToKeep)
                    vExtrasOrig(index) = vExtrasOrig(CirToKeep)
                    iWheelA(index) = iWheelA(CirToKeep)
                    iWheelB(index) = iWheelB(CirToKeep)
                    oldCircuit(index) = oldCircuit(CirToKeep)
                    vMrk2(index) = If(CirToKeep < vMrk2.Length, vMrk2(CirToKeep), New C_Marker2() {}) ' a File > New tab has no marker list
                    pnlMrk(index) = pnlMrk(CirToKeep)
                    pnlMrkB(index) = pnlMrkB(CirToKeep)
                    If CirToKeep < vBLSelIndex.Length Then vBLSelIndex(index) = vBLSelIndex(CirToKeep)

                    ' Tab 0 is selected before pages are removed, and pages are removed from the
                    ' end down to 1 so the indices of the remaining pages stay valid during the
                    ' loop.
                    wd.TabControl1.SelectedIndex = 0
                    For index = wd.TabControl1.TabPages.Count - 1 To 1 Step -1
                        wd.TabControl1.TabPages.RemoveAt(index)
                    Next index
                    ' Each per-circuit array is cut back to a single element, holding the circuit
                    ' copied into slot 0.
                    index = 0
                    ReDim Preserve fileName(index)
                    ReDim Preserve vRLC(index)
                    ReDim Preserve vPt(index)
                    ReDim Preserve vExtras(index)
                    ReDim Preserve bAnalyseError(index)
                    ReDim Preserve oA(index)
                    ReDim Preserve state(index)
                    ReDim Preserve vFr(index)
                    ReDim Preserve vLb(index)
                    ReDim Preserve vExtrasOrig(index)
                    ReDim Preserve iWheelA(index)
                    ReDim Preserve iWheelB(index)
                    curCirc = IIf(index < wd.TabControl1.TabPages.Count, index, wd.TabControl1.TabPages.Count - 1)
                    ReDim Preserve pnlMrk(index)
                    ReDim Preserve pnlMrkB(index)
                    ReDim Preserve oldCircuit(index)
                    ReDim Preserve vMrk2(index)
                    ' Tab 0 may have been on show already (no SelectedIndexChanged), so the Edit history
                    ' list is refreshed here to the kept tab's entries.
                    BLSelIndex = BLSelIndex
            End Select
            ' Both branches reach this redraw, which shows whichever circuit curCirc now points
            ' at.
            DSP()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' On Enter, parses the text as an integer and stores it as the current circuit's yiB. Panel
    ''' B's background image is cleared and everything is redrawn. A history entry is recorded only
    ''' if parsing succeeds.
    ''' </summary>
    Private Sub tbMaxZinOut_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbMaxZinOut.KeyDown
        If e.KeyCode = Keys.Enter Then
            Try
                vExtras(curCirc).yiB = Integer.Parse(tbMaxZinOut.TextBox.Text)
                vExtras(curCirc).yiB = vExtras(curCirc).yiB
                panelB.BackgroundImage = Nothing
                DSP()
                state(curCirc).guardaEstado("Max. Zin/out changed", False)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            Finally
                ' The box is always rewritten from the stored value, so invalid input is logged
                ' and then replaced by the previous value, formatted with us.
                tbMaxZinOut.TextBox.Text = vExtras(curCirc).yiB.ToString(us)
            End Try
        End If
    End Sub
    Public Sub HistorialToolStripMenuItem_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HistorialToolStripMenuItem.DropDownOpening
        ' While this flag is set, ToolStripLB1_KeyDown ignores keys, so the history combo is not
        ' acted on while it is being refreshed.
        bvLB1EnUso = True
        Try
            vBLSelIndex = vBLSelIndex
            With ToolStripLB1
            End With
        Catch ex As Exception
        Finally
            bvLB1EnUso = False
        End Try
    End Sub

    ''' <summary>
    ''' Places a new resonance label near where the context menu opened. The menu's screen position
    ''' is turned into panel1 coordinates by subtracting the form, splitter and toolbar offsets,
    ''' then adding the current scroll values so scrolled panels place it correctly.
    ''' </summary>
    Private Sub AddResonanceLableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddResonanceLableToolStripMenuItem.Click
        Dim mnu As ToolStripMenuItem
        Dim pt As Point
        mnu = CType(sender, ToolStripMenuItem)
        pt = New Point(mnu.Owner.Location)
        pt.X = pt.X - (wd.Location.X + wd.SplitContainer1.Location.X + wd.ToolStrip1.Right + wd.SplitContainer1.Location.X + 10)
        pt.Y = pt.Y - (wd.Location.Y + wd.SplitContainer1.Location.Y + wd.MenuStrip1.Bottom + wd.SplitContainer1.Location.Y + 10)
        pt.X = pt.X + panel1.HorizontalScroll.Value
        pt.Y = pt.Y + panel1.VerticalScroll.Value
        ' Appends to the current circuit's resonance label array by growing it one slot, and then
        ' records the change in history.
        Dim index As Integer = vFr(curCirc).Length
        ReDim Preserve vFr(curCirc)(index)
        vFr(curCirc)(index) = New C_Resonance_Panel(pt)
        state(curCirc).guardaEstado("Add Resonance Label", False)
        DSP()
    End Sub
    ''' <summary>
    ''' Handles the wheel for the form and several child controls. Over panelA it zooms the
    ''' frequency axis around the cursor, and elsewhere it scales the current circuit's yiB. It does
    ''' nothing while the circuit has an analysis error.
    ''' </summary>
    Private Shared Sub panelA_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel, SplitContainer2.MouseWheel, TabControl1.MouseWheel, panelA.MouseWheel, panelB.MouseWheel
        Static j As Boolean = False

        If (e.Delta <> Nothing) Then
            Dim delta As Double
            If bAnalyseError(curCirc) Then Exit Sub
            ' The static toggle means only every second wheel event is acted on.
            j = Not j
            If Not j Then Exit Sub
            panelA.Focus()
            ' Example: a Delta of 120 with 3 scroll lines gives 120 * 3 / 120 = 3.
            delta = e.Delta * SystemInformation.MouseWheelScrollLines / (2 * 60.0) ' NOTCH_SCROLL_SIZE

            If panelA.ClientRectangle.Contains(e.Location) Then
                Dim fr1, fr2, fr0, delteF, w, Fdelta As Double

                fr1 = vExtras(curCirc).StartFr
                fr2 = vExtras(curCirc).StopFr

                ' Turns the cursor x, taken relative to panel1, into a frequency using grf's scale
                ' xtg and offset xa.
                fr0 = (e.Location.X - panel1.Location.X) * Windipoles.grf.xtg + Windipoles.grf.xa

                delteF = vExtras(curCirc).StopFr - vExtras(curCirc).StartFr
                ' A negative delta sets the half-span to 95% of the old half-span (zoom in), and a
                ' positive one to 105% (zoom out). Example: a 1000 to 3000 sweep with the cursor
                ' at 2000 and a positive delta gives a half-span of 1050, so the new sweep is 950
                ' to 3050.
                If delta < 0 Then
                    Fdelta = Math.Abs(0.95 * delteF / 2)
                Else
                    Fdelta = Math.Abs(1.05 * delteF / 2)
                End If

                ' If the new start would fall below 100, the start is pinned at 100 and the
                ' half-span is recomputed from StopFr - 100, so the lower edge never goes under
                ' 100.
                If fr0 - Fdelta < 100 Then
                    delteF = vExtras(curCirc).StopFr - 100
                    If delta < 0 Then
                        Fdelta = Math.Abs(0.95 * delteF / 2)
                    Else
                        Fdelta = Math.Abs(1.05 * delteF / 2)
                    End If
                    vExtras(curCirc).StartFr = 100
                Else
                    w = (fr0 - Fdelta)
                    If w < 0.01 Then Exit Sub
                    vExtras(curCirc).StartFr = fr0 - Fdelta
                End If
                vExtras(curCirc).StopFr = fr0 + Fdelta

                My.Forms.Windipoles.DSP()
            Else
                ' The wheel movement is added to iWheelB for this circuit, and yiB is always
                ' worked out from the original value in vExtrasOrig rather than from the current
                ' one. Example: an original 500 with an accumulated 3 gives 500 * (1 - 0.03) =
                ' 485. Results below 1 are raised to 1.
                Dim r0, w As Double
                r0 = vExtrasOrig(curCirc).yiB
                w = r0
                delta = delta + iWheelB(curCirc)
                iWheelB(curCirc) = delta
                If delta < 0 Then
                    delta = w * (1 - delta / 100)
                Else
                    delta = w * (1 - delta / 100)
                End If
                If delta < 1 Then
                    vExtras(curCirc).yiB = 1
                Else
                    vExtras(curCirc).yiB = delta
                End If
                panelB.BackgroundImage = Nothing
                My.Forms.Windipoles.DSP()
            End If
        End If
        Exit Sub
    End Sub

    Private Sub TabPage_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub ToolStripLB1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ToolStripLB1.KeyDown
        ' Enter is ignored while the history drop-down is being refreshed, or when C_Estado.bDsp
        ' is not set.
        If bvLB1EnUso Then Exit Sub
        If e.KeyCode = Keys.Enter Then
            If Not C_Estado.bDsp Then Exit Sub
            vBLSelIndex = vBLSelIndex
        End If
    End Sub
    Private Sub ToolStripLB1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripLB1.SelectedIndexChanged
        ' The static flag makes the handler ignore a selection change raised while BLSelIndex is
        ' still being set from an earlier one.
        Static bLB1LockBusy As Boolean = False
        If bLB1LockBusy Then Exit Sub
        Try
            bLB1LockBusy = True
            Dim cb As ToolStripComboBox = DirectCast(sender, ToolStripComboBox)
            If cb.SelectedIndex > -1 Then
                BLSelIndex = cb.SelectedIndex
            End If
        Catch ex As Exception
        Finally
            bLB1LockBusy = False
        End Try
    End Sub
    ''' <summary>
    ''' Opens a new, non-modal matching dialog each time and hands it wd. If Show fails, one retry
    ''' is made with a fresh instance, and a second failure is silently dropped.
    ''' </summary>
    Private Sub MatchingToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnImpedanceMatching.Click
        Try
            dlgMatch = New dlg_Match
            dlgMatch.wd = wd
            Try
                dlgMatch.Show()
            Catch ex As Exception
                dlgMatch = New dlg_Match
                dlgMatch.wd = wd
                dlgMatch.Show()
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called from the menu, the label goes where the context menu opened, converted to panel1
    ''' coordinates as for resonance labels. Called with a sender that is not a menu item, it goes
    ''' at posMouse instead. A history entry is recorded only when sender is not Nothing, so
    ''' internal calls with Nothing add no history.
    ''' </summary>
    Sub AddTextLableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddTextLableToolStripMenuItem.Click
        Dim pt As Point
        Dim lb As C_Label
        Dim index As Integer
        If sender IsNot Nothing AndAlso TypeOf (sender) Is ToolStripMenuItem Then
            Dim mnu As ToolStripMenuItem
            mnu = CType(sender, ToolStripMenuItem)
            pt = New Point(mnu.Owner.Location)
            pt.X = pt.X - (wd.Location.X + wd.SplitContainer1.Location.X + wd.ToolStrip1.Right + wd.SplitContainer1.Location.X + 10)
            pt.Y = pt.Y - (wd.Location.Y + wd.SplitContainer1.Location.Y + wd.MenuStrip1.Bottom + wd.SplitContainer1.Location.Y + 10)
            pt.X = pt.X + panel1.HorizontalScroll.Value
            pt.Y = pt.Y + panel1.VerticalScroll.Value
        Else
            pt = New Point(posMouse)
        End If

        lb = New C_Label(panel1, "label", C_Font.fntDefecto)
        lb.Location = pt
        index = vLb(curCirc).Length
        ReDim Preserve vLb(curCirc)(index)
        vLb(curCirc)(index) = lb
        ' The new label becomes ultObj, the object that the edit, delete and font commands act on.
        ultObj = lb
        If sender IsNot Nothing Then state(curCirc).guardaEstado("Add label", False)
        DSP()
    End Sub
    Private Sub mnuEditLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditLabel.Click
        Try
            If ultObj IsNot Nothing Then
                If TypeOf ultObj Is C_Label Then
                    Dim lb As C_Label
                    lb = DirectCast(ultObj, C_Label)
                    ' After the edit dialog, the edited label is written back into every slot of
                    ' the current circuit's label array that has the same ID.
                    lb.EditarEtiquta()
                    For index As Integer = 0 To vLb(curCirc).Length - 1
                        If lb.ID = vLb(curCirc)(index).ID Then
                            vLb(curCirc)(index) = lb
                        End If
                    Next index
                    DSP()
                End If
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    Sub mnuDeleteLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteLabel.Click
        Try
            Dim index As Integer
            If ultObj Is Nothing Then Exit Sub
            If TypeOf ultObj Is C_Label Then
                ' Searches by ID. If no label matches, index ends at Length and nothing is
                ' removed.
                For index = 0 To vLb(curCirc).Length - 1
                    If vLb(curCirc)(index).ID = ultObj.id Then Exit For
                Next index
                If index < vLb(curCirc).Length Then
                    Dim i As Integer
                    ' Shifts the later labels down over the deleted one, then shrinks the array by
                    ' one slot.
                    For i = index To vLb(curCirc).Length - 2
                        vLb(curCirc)(i) = vLb(curCirc)(i + 1)
                    Next i
                    ReDim Preserve vLb(curCirc)(vLb(curCirc).Length - 2)
                End If
            End If
            ' The history entry and redraw happen whether or not a label was removed.
            state(curCirc).guardaEstado("Delete label", False)
            DSP()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Changes the font of the last-used object, but only when it is a C_Label.
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem1.Click
        Try
            If ultObj Is Nothing Then Exit Sub
            If TypeOf ultObj Is C_Label Then
                Dim lb As C_Label
                lb = DirectCast(ultObj, C_Label)
                lb.setFont()
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub

    Private Sub PrintToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripMenuItem.Click
        strPrint = "network"
        printDlg()
    End Sub

    ''' <summary>
    ''' Shows page setup and then the print dialog, and either Cancel stops printing. Only the
    ''' chosen printer settings go to the new PrintDocument. Orientation and margins are read later
    ''' from dlgPageSet by printDoc_PrintPage.
    ''' </summary>
    Sub printDlg()

        dlgPageSet = New PageSetupDialog
        With dlgPageSet
            .PageSettings = New PageSettings
            .AllowPaper = True
            .AllowPrinter = True
            .AllowOrientation = True
            .AllowMargins = True
        End With

        If dlgPageSet.ShowDialog <> DialogResult.OK Then
            Return
        End If

        dlgPrint = New PrintDialog
        With dlgPrint
            .AllowCurrentPage = False
            .AllowSelection = False
            .AllowSomePages = False
            .AllowPrintToFile = True
        End With

        Dim ps As New PrinterSettings
        Dim pg As New PageSettings

        If dlgPrint.ShowDialog <> DialogResult.OK Then
            Return
        Else
            printDoc = New PrintDocument
            printDoc.PrinterSettings = dlgPrint.PrinterSettings
            Try
                ' Print raises printDoc_PrintPage. A failure is logged and printing ends.
                printDoc.Print()
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Return
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Prints one page for the "network" job: the current tab's title at the top, then every
    ''' C_Label on panel1 and the network drawing, offset by the page-setup margins.
    ''' </summary>
    Private Sub printDoc_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles printDoc.PrintPage
        Const PageSize As Single = 100
        Const PixPerInch As Single = 100

        Try
            Dim PixPermm As Single = 25.4 / PixPerInch
            Select Case strPrint
                Case "network"
                    Dim pageWidth As Single = e.MarginBounds.Width
                    Dim pageHeight As Single = e.MarginBounds.Height
                    Dim s As String

                    ' For landscape, width and height are swapped, and the drawing is moved down
                    ' by the page height and rotated -90 degrees, so content laid out in the
                    ' swapped frame lands on the page sideways.
                    If dlgPageSet.PageSettings.Landscape Then
                        Dim w As Single
                        w = pageWidth
                        pageWidth = pageHeight
                        pageHeight = w
                        With e.Graphics
                            .TranslateTransform(0, e.PageBounds.Height)
                            .RotateTransform(-90)
                        End With

                    End If
                    s = wd.TabControl1.TabPages(curCirc).Text
                    Using fnt As New Drawing.Font("Arial", 11, FontStyle.Regular)
                        ' The title is drawn before the margin translation, so it sits at the
                        ' page's top-left edge rather than inside the margins.
                        e.Graphics.DrawString(s, fnt, Brushes.Black, 0, 5)
                    End Using
                    e.Graphics.TranslateTransform(dlgPageSet.PageSettings.Margins.Left, dlgPageSet.PageSettings.Margins.Top)
                    ' The drawing area starts at the margin-bound size and grows to the right and
                    ' bottom edges of any label that reaches past it.
                    Dim rec As New Rectangle(0, 0, pageWidth, pageHeight)
                    For Each ctl As Control In panel1.Controls
                        If TypeOf ctl Is C_Label Then
                            Dim lb As C_Label
                            lb = DirectCast(ctl, C_Label)
                            If lb.Right > rec.Width Then rec.Width = lb.Right
                            If lb.Bottom > rec.Height Then rec.Height = lb.Bottom
                            ' The graphics state is saved before each label is moved into place
                            ' and restored after it is painted, so one label's translation does
                            ' not affect the next.
                            Dim gs As Drawing2D.GraphicsState = e.Graphics.Save
                            e.Graphics.TranslateTransform(lb.Left, lb.Top)
                            lb.pinta(e.Graphics)
                            e.Graphics.Restore(gs)
                        End If
                    Next

                    ' The network itself is painted last, into the rectangle that has grown to
                    ' cover all the labels.
                    Windipoles.panel1.pinta(Me, New PaintEventArgs(e.Graphics, rec), True, False)

            End Select
            Application.DoEvents()
            Thread.Sleep(1000)
            ' Exactly one page is produced per print job.
            e.HasMorePages = False

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub

End Class
End Namespace
