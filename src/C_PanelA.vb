' Draws the plot for the selected circuit and for each circuit flagged as overlapping it: gain,
' return loss and optional phase curves, frequency and max/min markers, and a text readout of the
' maximum and minimum gain. It also hosts a small marker readout box per circuit that the user can
' drag. State is shared through the Windipoles module (curCirc, oA, vMrk2, grf, wd, selectedMrk).
' pinta builds txtMrk while drawing markers, then calls pnlMrk_Paint, which splits that text into
' rows, so the box always shows the markers of the last full paint. Mouse handlers switch between
' dragging the box (iMouse), dragging a frequency marker (negative selectedMrk) and showing
' tooltips, and each drag ends by requesting a redraw.
Imports WinDipoles.Windipoles

Namespace WinDipoles
''' <summary>
''' Panel with user-drawn, double-buffered painting; its shared fields are read and written by the
''' paint and mouse code below and by the rest of the program.
''' </summary>
Public Class C_PanelA
    Inherits Panel
    Public Shared transppanel As Panel = New Panel
    ''' <summary>
    ''' Fixed en-US culture so the readout numbers always use a period as decimal separator,
    ''' whatever the user's locale.
    ''' </summary>
    Public Shared us As New System.Globalization.CultureInfo("en-US", False)
    Public Shared ptRubberBand(1) As Point
    Public Shared curVrlc As C_RLC
    Public Shared fnt As New Font("Arial", 11, FontStyle.Regular)
    ''' <summary>
    ''' Black means "not captured yet": the first mouse move copies the tooltip's own colours here,
    ''' so they can be restored after a marker tip has been shown in green.
    ''' </summary>
    Public Shared bgTipTool As Color = Color.Black
    Public Shared foreClrTip As Color = Color.Black
    Public WithEvents timer1 As New Timer
    ''' <summary>
    ''' Marker readout box of the current circuit; the per-circuit instances live in
    ''' Windipoles.pnlMrk and this field is pointed at one by PnlMrkInit.
    ''' </summary>
    Private WithEvents pnlMrk As Panel
    ''' <summary>
    ''' Indexed by circuit; starts empty and is grown with ReDim Preserve whenever a larger circuit
    ''' index is used.
    ''' </summary>
    Private pos2Mrk(-1) As Point '---- x Marker window position
    ''' <summary>
    ''' iMouse is 1 while the readout box is being dragged; locMouse is the last mouse point, used
    ''' to compute drag deltas.
    ''' </summary>
    Private iMouse As Integer, ts As TimeSpan, locMouse As Point, SEG As Long
    ''' <summary>
    ''' txtMrk holds one block per marker, each "MrkN " plus the marker's text, ended by a blank
    ''' line; pnlMrk_Paint parses it back by those separators.
    ''' </summary>
    Private fntMrk As New Font("Arial", 9, FontStyle.Regular), txtMrk As String = ""
    ''' <summary>
    ''' bredrawPnlMrk makes the next paint draw only the box; posMrk is the last mouse point while a
    ''' frequency marker is dragged.
    ''' </summary>
    Private bredrawPnlMrk As Boolean, posMrk As Point
    ''' <summary>
    ''' Filled during each paint from the maximum-gain marker of the current circuit: its frequency
    ''' in Hz and its return loss in dB.
    ''' </summary>
    Public Shared FrMaxRLoss As Double
    Public Shared maxRloss As Double

    ''' <summary>
    ''' The three styles make the control paint itself, background included, in one buffered pass,
    ''' so redraws during drags do not flicker.
    ''' </summary>
    Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True) ' dibuja background en paint
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.AutoScroll = False
        transppanel.Width = 1 : transppanel.Height = 1
        Me.Name = "Panel1"
        Me.BackColor = Color.White
        Me.Cursor = Cursors.Cross
        Me.Controls.Add(pnlMrk)
    End Sub
    ''' <summary>
    ''' The box is created only the first time a circuit needs one, so its mouse handlers are
    ''' attached once; later calls reuse the stored instance.
    ''' </summary>
    Sub PnlMrkInit()
        If Windipoles.pnlMrk(curCirc) Is Nothing Then
            pnlMrk = New Panel
            With pnlMrk
                .Size = New Size(200, 1)
                .BackColor = Color.White
                .BorderStyle = BorderStyle.FixedSingle
                .Location = New Point(0, 0)
            End With
            Windipoles.pnlMrk(curCirc) = pnlMrk
            AddHandler pnlMrk.MouseDown, AddressOf pnlMrk_MouseDown
            AddHandler pnlMrk.MouseMove, AddressOf pnlMrk_MouseMove
            AddHandler pnlMrk.MouseUp, AddressOf pnlMrk_MouseUp
            AddHandler pnlMrk.DoubleClick, AddressOf _
                pnlMrk_MouseDoubleClick
        Else
            pnlMrk = Windipoles.pnlMrk(curCirc)
            pnlMrk.BorderStyle = BorderStyle.FixedSingle
        End If
        pnlMrk.BackColor = Color.Transparent ' necesario para mostrar botones
    End Sub
    ''' <summary>
    ''' Returns the saved box position as "X|Y", e.g. (120, 40) gives "120|40". The argument only
    ''' bounds-checks; the position read is that of Windipoles.curCirc.
    ''' </summary>
    Function aStrPnlMrk(ByVal curCirc As Integer) As String
        If curCirc >= Windipoles.pnlMrk.Length Then Return ""
        With Windipoles.pnlMrk(curCirc)
            Dim txt() As String = {pos2Mrk(Windipoles.curCirc).X.ToString, pos2Mrk(Windipoles.curCirc).Y.ToString}
            Return Join(txt, "|")
        End With
    End Function
    ''' <summary>
    ''' Inverse of aStrPnlMrk: "120|40" moves the box of circuit curcirc to (120, 40) and saves that
    ''' point in the Windipoles.curCirc slot. Integer.Parse throws if either part is missing or not
    ''' a number.
    ''' </summary>
    Sub ParsePnlMrk(ByVal curcirc As Integer, ByVal txt As String)
        Dim v() As String = Split(txt, "|")
        Windipoles.pnlMrk(curcirc).Location = New Point(Integer.Parse(v(0)), Integer.Parse(v(1)))
        If Windipoles.curCirc >= pos2Mrk.Length Then ReDim Preserve pos2Mrk(Windipoles.curCirc)
        pos2Mrk(Windipoles.curCirc) = New Point(Windipoles.pnlMrk(curcirc).Location)
    End Sub
    ''' <summary>
    ''' A double click anywhere on the plot acts like one on the box and opens the markers dialog
    ''' handler.
    ''' </summary>
    Private Sub C_PanelA_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDoubleClick
        pnlMrk_MouseDoubleClick(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' A positive selectedMrk (marker index + 1, set when the mouse hovered a frequency marker) is
    ''' negated here to mean "being dragged", with posMrk as the starting point.
    ''' </summary>
    Private Sub C_PanelA_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If selectedMrk <> 0 Then
            posMrk = e.Location
            selectedMrk = -Math.Abs(selectedMrk)
        End If
        ' A press inside the box starts the box drag instead.
        Dim rc As New Rectangle(pnlMrk.Location, pnlMrk.Size)
        If rc.X <= e.X AndAlso e.X <= rc.Right AndAlso rc.Y <= e.Y AndAlso _
                e.Y <= rc.Bottom Then pnlMrk_MouseDown(sender, e) : Exit Sub
    End Sub
    Private Sub C_PanelA_MouseLeave(sender As Object, e As System.EventArgs) Handles Me.MouseLeave
        With grf
            wd.ToolTip1.Hide(Me)
        End With
    End Sub
    Private Sub C_PanelA_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        pinta(sender, e)
    End Sub
    ''' <summary>
    ''' Guards against pinta being entered again while it is still drawing; cleared in the Finally.
    ''' </summary>
    Dim bb As Boolean
    ''' <summary>
    ''' Draws every curve, collects the markers per circuit and writes the gain readout; any
    ''' exception disables further drawing of that circuit.
    ''' </summary>
    Sub pinta(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If bb Then Exit Sub
        bb = True
        Dim circAux As Integer = curCirc
        Try
            ' This Static shadows the field inside the Try and flips 0/1 per call; pinta is
            ' reached from two Paint handlers, so only every other call draws, one per paint
            ' event.
            Static bb As Integer
            bb = 1 - bb : If bb = 0 Then Exit Sub
            ' After a box drag, a paint draws only the box and skips the curves.
            If bredrawPnlMrk Then
                Try
                    bredrawPnlMrk = False
                    pnlMrk_Paint(sender, e)
                    Exit Sub
                Catch ex As Exception
                    dlg_Log.logfile(ex, "PnlMrk")
                End Try
            End If
            ' Only the circuit shown on the selected tab is drawn, and a circuit that failed once
            ' is skipped.
            If curCirc <> wd.TabControl1.SelectedIndex Then Exit Sub
            If bAnalyseError(curCirc) Then Exit Sub
            If (BackgroundImage Is Nothing) Then setBackground()
            circAux = curCirc
            Dim bRetLossPlot As Boolean = False
            Dim minRetLoss As Double = 0
            ' The current circuit is always drawn; any other circuit only when
            ' iOverlap(current)(circ) is positive.
            For circ As Integer = 0 To oA.Length - 1
                If circ >= iOverlap.Length Then Exit For
                Dim o As Integer = iOverlap(circAux)(circ)
                If o <= 0 AndAlso circ <> circAux Then Continue For
                o = circ
                Dim penGan, penRetLos, penPhase As Pen
                ' The current circuit keeps black/red/orange; overlapping circuits get their own
                ' colour, or fixed fallback pens when they have no entry in overlappingclrs.
                If circ = circAux Then
                    penGan = Pens.Black
                    penRetLos = Pens.Red
                    penPhase = Pens.Orange
                Else
                    If circ < overlappingclrs.Length Then
                        penGan = New Pen(overlappingclrs(circ))
                        penRetLos = New Pen(overlappingclrs(circ))
                        penPhase = New Pen(overlappingclrs(circ))
                    Else
                        penGan = Pens.RoyalBlue
                        penRetLos = Pens.Pink
                        penPhase = Pens.Olive
                    End If
                End If
                ' curCirc is switched to the circuit being fetched and set back to circAux at the
                ' end, on the Nothing result and in the Catch.
                curCirc = circ
                Dim an = grf.getPoints(oA(o))
                If an Is Nothing Then curCirc = circAux : Exit Sub
                oA(o) = an
                ' Curves with ten points or fewer are not drawn.
                If bDspPhase Then
                    If Not an.selRet.ptsPhase Is Nothing AndAlso an.selRet.ptsPhase.Length > 10 Then _
                        e.Graphics.DrawLines(penPhase, an.selRet.ptsPhase)
                End If
                If Not an.selRet.ptsGanancia Is Nothing AndAlso an.selRet.ptsGanancia.Length > 10 Then _
                    e.Graphics.DrawLines(penGan, an.selRet.ptsGanancia)
                ' Lowest yMin over all drawn circuits, starting from 0.
                If an.yMin < minRetLoss Then minRetLoss = an.yMin
                If Not an.selRet.ptsRetLoss Is Nothing AndAlso an.selRet.ptsRetLoss.Length > 10 Then
                    e.Graphics.DrawLines(penRetLos, an.selRet.ptsRetLoss)
                    bRetLossPlot = True
                End If
                ' Only pens made with New are disposed; the stock Pens are shared and must not be.
                If circ <> circAux AndAlso circ < overlappingclrs.Length Then penGan.Dispose() : penRetLos.Dispose() : penPhase.Dispose()
                If Not bdspMrk Then Continue For
                ' Markers are built only for the current circuit.
                If circ = circAux AndAlso vMrk2.Length > circ AndAlso Not vMrk2(circ) Is Nothing Then
                    ' Five buckets of marker indexes: 0 gain, 1 return loss, 2 Zin, 3 Zout, 4
                    ' phase. iMrk2 is the same outer array as vFr2, so emptying and filling it is
                    ' seen through vFr2 too.
                    Dim iMrk2()() As Integer = vFr2
                    Dim nMrk2(4) As Integer
                    For c As Int32 = 0 To 4 : ReDim iMrk2(c)(-1) : Next
                    Dim bFrMrk2 As Boolean
                    bFrMrk2 = False
                    For i = 0 To vMrk2(curCirc).Length - 1
                        If vMrk2(curCirc)(i) Is Nothing Then Continue For
                        With vMrk2(curCirc)(i)
                            If Not .bDsp Then Continue For
                            ' A frequency marker goes into the first bucket whose flag it has,
                            ' checked in the order gain, return loss, phase, Zin, Zout. Fr and iFr
                            ' are reset so the nearest-sample search below starts over.
                            If .trace And Enum_Marker2_Trace.Frequency Then
                                Dim m As Int32 = -1
                                .Fr = 0 : .iFr = 0
                                If .param And Enum_Marker2_Parameter.Gain Then
                                    m = 0
                                    ReDim Preserve iMrk2(m)(nMrk2(m))
                                    iMrk2(m)(nMrk2(m)) = i
                                    nMrk2(m) += 1
                                    bFrMrk2 = True
                                ElseIf .param And Enum_Marker2_Parameter.RetLoss Then
                                    m = 1
                                    ReDim Preserve iMrk2(m)(nMrk2(m))
                                    iMrk2(m)(nMrk2(m)) = i
                                    nMrk2(m) += 1
                                    bFrMrk2 = True
                                ElseIf .param And Enum_Marker2_Parameter.Phase Then
                                    m = 4
                                    ReDim Preserve iMrk2(m)(nMrk2(m))
                                    iMrk2(m)(nMrk2(m)) = i
                                    nMrk2(m) += 1
                                    bFrMrk2 = True
                                ElseIf .param And Enum_Marker2_Parameter.Zin Then
                                    m = 2
                                    ReDim Preserve iMrk2(m)(nMrk2(m))
                                    iMrk2(m)(nMrk2(m)) = i
                                    nMrk2(m) += 1
                                    bFrMrk2 = True
                                ElseIf .param And Enum_Marker2_Parameter.Zout Then
                                    m = 3
                                    ReDim Preserve iMrk2(m)(nMrk2(m))
                                    iMrk2(m)(nMrk2(m)) = i
                                    nMrk2(m) += 1
                                    bFrMrk2 = True
                                End If
                            End If
                        End With
                    Next
                    ' The box is emptied to a 1-pixel height; lineCount starts at 5 and each
                    ' marker row adds 15 pixels.
                    pnlMrk.Controls.Clear()
                    pnlMrk.Height = 1 : txtMrk = ""
                    Dim lineCount As Int32 = 5
                    If bFrMrk2 Then
                        For i = 0 To ptFr.Length - 1
                            For m = 0 To iMrk2.Length - 1
                                For j = 0 To iMrk2(m).Length - 1
                                    Dim k = iMrk2(m)(j)
                                    With vMrk2(curCirc)(k)
                                        ' Fr = 0 means no sample yet, so the first one is taken;
                                        ' after that the marker moves to a sample that is nearer
                                        ' to FrFrom than the current Fr is. With ptFr = {10, 12,
                                        ' 14} and FrFrom = 13.5 it ends on 14, iFr = 2.
                                        Dim x As Double = .FrFrom - .Fr
                                        Dim x2 As Double = .FrFrom - ptFr(i)
                                        If Math.Abs(x) > Math.Abs(x2) OrElse .Fr = 0 Then .Fr = ptFr(i) : .iFr = i
                                    End With
                                Next
                            Next
                        Next
                        ' Only gain, return loss and phase markers produce text; the Zin and Zout
                        ' buckets are walked but add nothing.
                        For m = 0 To iMrk2.GetLength(0) - 1
                            For j = 0 To iMrk2(m).Length - 1
                                Dim k = iMrk2(m)(j)
                                ' iFr from the search above is used straight as the index into the
                                ' point arrays, so samples and points must line up one to one.
                                Dim x As Int32 = CInt(vMrk2(curCirc)(k).iFr)
                                With vMrk2(curCirc)(k)
                                    If .param And Enum_Marker2_Parameter.Gain Then
                                        Dim txtMrk As String = ""
                                        txtMrk = .setRct(an.selRet.ptsGanancia(x), x)
                                        ' pnlMrk_Paint reads three lines per block, so the text
                                        ' from setRct, setRctRetLoss and setRctPhase must itself
                                        ' contain a line break.
                                        txtMrk = "Mrk" & k + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                        .drawGrPath(e.Graphics)
                                        Me.txtMrk &= txtMrk
                                        lineCount += 15 : pnlMrk.Height = lineCount
                                    End If
                                    If .param And Enum_Marker2_Parameter.RetLoss Then
                                        Dim txtMrk As String = ""
                                        txtMrk = .setRctRetLoss(an.selRet.ptsRetLoss(x), x)
                                        txtMrk = "Mrk" & k + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                        .drawGrPath(e.Graphics)
                                        Me.txtMrk &= txtMrk
                                        lineCount += 15 : pnlMrk.Height = lineCount
                                    End If
                                    If .param And Enum_Marker2_Parameter.Phase Then
                                        Dim txtMrk As String = ""
                                        txtMrk = .setRctPhase(an.selRet.ptsPhase(x), x)
                                        txtMrk = "Mrk" & k + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                        .drawGrPath(e.Graphics)
                                        Me.txtMrk &= txtMrk
                                        lineCount += 15 : pnlMrk.Height = lineCount
                                    End If
                                End With
                            Next
                        Next
                    End If
                    ' Maximum and minimum markers use the module's extreme points (Gmx, RLmx,
                    ' Phmx, Gmn, RLmn, Phmn), of which only X is used as a sample index; each
                    ' marker shows one parameter, the first of gain, return loss, phase.
                    For i = 0 To vMrk2(curCirc).Length - 1
                        If vMrk2(curCirc)(i) Is Nothing Then Continue For
                        With vMrk2(curCirc)(i)
                            If Not .bDsp Then Continue For
                            If .trace And Enum_Marker2_Trace.Maximum Then
                                If .param And Enum_Marker2_Parameter.Gain Then
                                    Dim txtMrk As String = ""
                                    txtMrk = .setRct(an.selRet.ptsGanancia(Gmx.X), Gmx.X)
                                    txtMrk = "Mrk" & i + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                    .drawGrPath(e.Graphics)
                                    Me.txtMrk &= txtMrk
                                    lineCount += 15 : pnlMrk.Height = lineCount
                                ElseIf .param And Enum_Marker2_Parameter.RetLoss Then
                                    Dim txtMrk As String = ""
                                    txtMrk = .setRctRetLoss(an.selRet.ptsRetLoss(RLmx.X), RLmx.X)
                                    txtMrk = "Mrk" & i + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                    .drawGrPath(e.Graphics)
                                    Me.txtMrk &= txtMrk
                                    lineCount += 15 : pnlMrk.Height = lineCount
                                ElseIf .param And Enum_Marker2_Parameter.Phase Then
                                    Dim txtMrk As String = ""
                                    txtMrk = .setRctPhase(an.selRet.ptsPhase(Phmx.X), Phmx.X)
                                    txtMrk = "Mrk" & i + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                    .drawGrPath(e.Graphics)
                                    Me.txtMrk &= txtMrk
                                    lineCount += 15 : pnlMrk.Height = lineCount
                                End If
                            ElseIf .trace And Enum_Marker2_Trace.Minimum Then
                                If .param And Enum_Marker2_Parameter.Gain Then
                                    Dim txtMrk As String = ""
                                    txtMrk = .setRct(an.selRet.ptsGanancia(Gmn.X), Gmn.X)
                                    txtMrk = "Mrk" & i + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                    .drawGrPath(e.Graphics)
                                    Me.txtMrk &= txtMrk
                                    lineCount += 15 : pnlMrk.Height = lineCount
                                ElseIf .param And Enum_Marker2_Parameter.RetLoss Then
                                    Dim txtMrk As String = ""
                                    txtMrk = .setRctRetLoss(an.selRet.ptsRetLoss(RLmn.X), RLmn.X)
                                    txtMrk = "Mrk" & i + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                    .drawGrPath(e.Graphics)
                                    Me.txtMrk &= txtMrk
                                    lineCount += 15 : pnlMrk.Height = lineCount
                                ElseIf .param And Enum_Marker2_Parameter.Phase Then
                                    Dim txtMrk As String = ""
                                    txtMrk = .setRctPhase(an.selRet.ptsPhase(Phmn.X), Phmn.X)
                                    txtMrk = "Mrk" & i + 1 & " " & vbCrLf & txtMrk & vbCrLf & vbCrLf
                                    .drawGrPath(e.Graphics)
                                    Me.txtMrk &= txtMrk
                                    lineCount += 15 : pnlMrk.Height = lineCount
                                End If
                            End If
                        End With
                    Next
                End If
            Next
            curCirc = circAux
            If Not oA Is Nothing AndAlso curCirc < oA.Length AndAlso Not oA(curCirc) Is Nothing Then
                Dim txt As String
                ' "#0.#" keeps at most one decimal, e.g. 12.34 dB shows as "12.3dB".
                txt = String.Format(us, "|G|max=" & vbCrLf & "{0:#0.#}dB", oA(curCirc).mrkG.dbG)
                txt &= vbCrLf & "Fr= "
                ' Plot x is turned into Hz by the axis scale and offset. 145250 shows as
                ' "145K250"; 14250000 shows as "14M250"; the "000" pad gives 14005000 as "14M005".
                Dim x2 As Double = oA(curCirc).mrkG.fr * grf.xtg + grf.xa
                FrMaxRLoss = x2
                If x2 < 1000000 Then
                    txt &= String.Format(us, "{0}K{1:000}", Math.Floor(x2 / 1000), _
                        Math.Floor(x2 Mod 1000))
                Else
                    txt &= String.Format(us, "{0}M{1:000}", Math.Floor(x2 / 1000000), _
                        Math.Floor((x2 Mod 1000000) / 1000))
                End If
                txt &= String.Format(us, vbCrLf & "RL=" & vbCrLf & "{0:#0.#}dB", oA(curCirc).mrkG.dbRloss)
                maxRloss = oA(curCirc).mrkG.dbRloss

                txt &= vbCrLf
                txt &= vbCrLf
                txt &= String.Format(us, "|G|min=" & vbCrLf & "{0:#0.#}dB", oA(curCirc).mrk.dbG)
                txt &= vbCrLf & "Fr= "
                x2 = oA(curCirc).mrk.fr * grf.xtg + grf.xa
                If x2 < 1E+06 Then
                    txt &= String.Format(us, "{0}K{1:000}", Math.Floor(x2 / 1000), _
                        Math.Floor(x2 Mod 1000))
                Else
                    txt &= String.Format(us, "{0}M{1:000}", Math.Floor(x2 / 1000000), _
                        Math.Floor((x2 Mod 1000000) / 1000))
                End If
                txt &= vbCrLf
                ' The readout sits just right of the plot area, 20 pixels below its top.
                e.Graphics.DrawString(txt, fnt, Brushes.Black, grf.xRight + 3, _
                                   grf.yTop + 20)
                ' Reset once the readout has been drawn; -1000 and 1000 are the starting values
                ' before the next pass.
                oA(curCirc).mrkG.ymax = -1000
                oA(curCirc).mrk.ymax = 1000
                curCirc = circAux
                If minRetLoss <= 10 AndAlso Math.Abs(minRetLoss - vExtras(curCirc).yf) > 10 Then
                    If minRetLoss < 10 Then minRetLoss = 10 * Math.Round(minRetLoss / 10)
                End If
                ' The box is drawn last so it lies over the curves; a return-loss curve also makes
                ' panelB repaint.
                pnlMrk_Paint(sender, e)
                If bRetLossPlot Then panelB.Invalidate()
            End If
        Catch ex As Exception
            ' The error flag makes later paints of this circuit stop at the bAnalyseError check;
            ' the cleared background is rebuilt on the next paint that passes it.
            dlg_Log.logfile(ex, "")
            curCirc = circAux
            bAnalyseError(curCirc) = True
            BackgroundImage = Nothing
        Finally
            ' The Finally also runs on each Exit Sub inside the Try, so the guard is always
            ' released.
            bb = False
        End Try
    End Sub
    ''' <summary>
    ''' Three modes, checked in order: box drag, frequency-marker drag, then tooltip.
    ''' </summary>
    Private Sub C_PanelA_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Try
            Dim str As String = ""
            Dim rc As New Rectangle(pnlMrk.Location, pnlMrk.Size)
            If iMouse = 1 Then
                pnlMrk_MouseMove(sender, e)
                Exit Sub
            End If
            Dim bMrk As C_Marker2 = Nothing
            If selectedMrk < 0 Then
                ' Only horizontal movement counts; a move with no x change does nothing.
                Dim x As Int32 = e.Location.X - posMrk.X
                If x = 0 Then Exit Sub
                posMrk = e.Location
                Dim mrk As C_Marker2 = vMrk2(curCirc)(-selectedMrk - 1)
                ' One pixel of mouse travel moves the marker by one sample, stopping at the first and
                ' last. FrFrom is updated too, so the next paint's search snaps to that sample.
                mrk.iFr = Math.Min(Math.Max(mrk.iFr + x, 0), ptFr.Length - 1)
                mrk.FrFrom = ptFr(mrk.iFr)
                ' DSP redraws with the marker at its new sample.
                Windipoles.DSP()
                Exit Sub
            End If

            Dim i As Int32
            With grf
                If wd.ToolTip1 Is Nothing Then Exit Sub
                If bgTipTool = Color.Black Then _
                    bgTipTool = wd.ToolTip1.BackColor : foreClrTip = wd.ToolTip1.ForeColor
                ' The first shown gain or return-loss marker whose TipStr is not empty at the
                ' mouse point wins.
                If Not vMrk2(curCirc) Is Nothing Then
                    For i = 0 To vMrk2(curCirc).Length - 1
                        If (vMrk2(curCirc).Length = 0) Then Exit Sub

                        If vMrk2(curCirc)(i) Is Nothing Then Continue For
                        With vMrk2(curCirc)(i)
                            If Not .bDsp Then Continue For
                            If (.param And Enum_Marker2_Parameter.Gain) Or (.param And Enum_Marker2_Parameter.RetLoss) Then
                                str = .TipStr(e.Location)
                                If Len(str) Then
                                    bMrk = vMrk2(curCirc)(i)
                                    Exit For
                                End If
                            End If
                        End With
                    Next
                End If
            End With
            With wd.ToolTip1
                ' Not over a marker: selection is cleared and the plot tip comes from
                ' grf.mouseTip. The loop runs for the current circuit only, so strAux stays empty.
                If Len(str) = 0 Then
                    selectedMrk = 0
                    Dim circAux As Integer = curCirc
                    Dim strAux As String = ""
                    For circ As Integer = circAux To circAux
                        If circ >= iOverlap.Length Then Exit For
                        Dim o As Integer = iOverlap(circAux)(circ)
                        If o <= 0 AndAlso circ <> circAux Then Continue For
                        o = circ
                        curCirc = circ
                        Dim str2 As String = ""
                        If Len(str) Then str2 = vbCrLf & "- - - - -" & vbCrLf
                        Dim s As String = grf.mouseTip(e, 0)
                        If Len(s) Then
                            If circ = circAux Then
                                str = s
                            Else
                                strAux &= str2 & s
                            End If
                        End If
                    Next
                    str &= strAux
                    curCirc = circAux
                    .BackColor = bgTipTool
                    .ForeColor = foreClrTip
                Else
                    ' Hovering a frequency marker stores its index + 1 so the next press can drag
                    ' it; the green tip signals that.
                    If bMrk.trace And Enum_Marker2_Trace.Frequency Then selectedMrk = i + 1
                    .BackColor = Color.Green
                    .ForeColor = Color.White
                End If
                wd.ToolTip1.SetToolTip(Me, str)
            End With

        Catch ex As Exception
            ' Errors are logged and the tooltip is left as it was.
            dlg_Log.logfile(ex, "")
            Dim s As String = ex.ToString
            Dim k As String = s

        End Try

    End Sub
    Private Sub C_PanelA_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        ' Resizes before start-up has finished are ignored.
        If Not bInit Then Exit Sub
        Me.setBackground()
    End Sub
    ''' <summary>
    ''' Rebuilds only when forced or when the size differs from SplitContainer2.Panel1: graph set-up
    ''' first, then this panel is sized to the container and a new background bitmap is made for
    ''' panelA at that size.
    ''' </summary>
    Sub setBackground(Optional ByVal forzar As Boolean = False)
        If grf Is Nothing Then Exit Sub
        If forzar OrElse Me.Width <> wd.SplitContainer2.Panel1.Width OrElse _
            (Me.Height <> wd.SplitContainer2.Panel1.Height) Then
            Windipoles.initGrafico()
            Me.Width = wd.SplitContainer2.Panel1.Width
            Me.Height = wd.SplitContainer2.Panel1.Height
            panelA.BackgroundImage = grf.getBackground _
            (wd.SplitContainer2.Panel1.Width, wd.SplitContainer2.Panel1.Height)
        End If
    End Sub
    Private Sub C_PanelA_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
    End Sub
#Region "pnlMrk"
    ''' <summary>
    ''' A left press starts a box drag: iMouse 1 and the press point as the base for the deltas.
    ''' </summary>
    Private Sub pnlMrk_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Cursor.Current = Cursors.Hand
            ts = New TimeSpan(Now.Ticks)
            iMouse = 1
            Cursor.Current = Cursors.SizeAll
            locMouse = New Point(e.Location.X, e.Location.Y)
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
        End If
        Dim s As Int32 = Now.Minute * 60 + Now.Second
        Dim u As Int32 = (SEG = s)
        If (u * SEG) Then
            If u - SEG = 0 Then
            End If
        End If
        SEG = u

    End Sub
    ''' <summary>
    ''' Moves the box by the distance since the last point. The new place is saved for the circuit
    ''' only if the box still ends inside the panel's right and bottom edges; the refresh then draws
    ''' only the box, and the move is recorded in the circuit state.
    ''' </summary>
    Private Sub pnlMrk_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlMrk.MouseMove
        If (e.Button <> Windows.Forms.MouseButtons.Left AndAlso Not iMouse = 1) Then Exit Sub
        iMouse = 1
        Cursor.Current = Cursors.Hand
        Dim dmouse As New Point(e.Location.X - locMouse.X, e.Location.Y - locMouse.Y)
        Dim p As String = LCase(sender.parent.name)
        If dmouse.X = 0 AndAlso dmouse.Y = 0 Then Exit Sub

        pnlMrk.Location = New Point(pnlMrk.Location.X + dmouse.X, _
                    pnlMrk.Location.Y + dmouse.Y)
        Dim rc As New Rectangle(pnlMrk.Location, pnlMrk.Size)
        If rc.Right <= Me.Right AndAlso rc.Bottom <= Me.Bottom Then pos2Mrk(curCirc) = New Point(pnlMrk.Location)
        locMouse = e.Location
        bredrawPnlMrk = True
        Refresh()
        state(curCirc).guardaEstado("Mrk window moved", False)
    End Sub
    ''' <summary>
    ''' Ends the box drag.
    ''' </summary>
    Private Sub pnlMrk_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlMrk.MouseUp
        iMouse = 0
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Ends both kinds of drag, redraws through DSP and takes focus back so later mouse and key
    ''' input reaches the plot.
    ''' </summary>
    Private Sub C_PanelA_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If pnlMrk Is Nothing Then Exit Sub
        iMouse = 0
        selectedMrk = 0
        Cursor.Current = Cursors.Default
        Dim rc As New Rectangle(pnlMrk.Location, pnlMrk.Size)
        If rc.X <= e.X AndAlso e.X <= rc.Right AndAlso rc.Y <= e.Y AndAlso _
                e.Y <= rc.Bottom Then pnlMrk_MouseUp(sender, e)
        Windipoles.DSP()
        Me.Focus()
    End Sub
    ''' <summary>
    ''' Places the box at the saved position, pulled back inside the panel's right and bottom edges,
    ''' then draws one 15-pixel row per txtMrk block: marker name in black, second line in red 35
    ''' pixels on, third in the marker colour 120 pixels on. A frame is drawn only if at least one
    ''' row was drawn.
    ''' </summary>
    Private Sub pnlMrk_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlMrk.Paint
        If pnlMrk Is Nothing Then Exit Sub
        If Not bdspMrk Then Exit Sub
        If curCirc >= pos2Mrk.Length Then ReDim Preserve pos2Mrk(curCirc)
        Dim rc As New Rectangle(pos2Mrk(curCirc), pnlMrk.Size)
        If rc.Right > Me.Right Then _
            rc.Location = New Point(Me.Right - pnlMrk.Width, pos2Mrk(curCirc).Y - 5)
        If rc.Bottom > Me.Bottom Then _
            rc.Location = New Point(rc.Location.X, Me.Bottom - pnlMrk.Height - 5)
        pnlMrk.Location = rc.Location
        Dim t() As String = Split(Me.txtMrk, vbCrLf & vbCrLf)
        Dim j As Boolean
        For i = 0 To t.Length - 1
            If Len(t(i)) = 0 Then Continue For
            Dim t2() As String = Split(t(i), vbCrLf)
            Dim t3() As String = Split(t2(0), " ")
            ' The marker number follows "Mrk": "Mrk3 " gives 3 and index 2 into vMrk2.
            Dim n As Int32 = Int32.Parse(Mid(t3(0), 4)) - 1
            Dim clr As Color = vMrk2(curCirc)(n).clr
            Dim b As New SolidBrush(clr)

            e.Graphics.DrawString(t2(0), fntMrk, Brushes.Black, rc.Left + 5, _
                                  5 + rc.Top + i * 15)
            e.Graphics.DrawString(t2(1), fntMrk, Brushes.Red, rc.Left + 5 + 35, _
                                  5 + rc.Top + i * 15)
            e.Graphics.DrawString(t2(2), fntMrk, b, rc.Left + 5 + 120, _
                                  5 + rc.Top + i * 15)
            b.Dispose()
            j = True
        Next
        If j Then e.Graphics.DrawRectangle(Pens.Black, rc)
    End Sub
    ''' <summary>
    ''' Opens the markers dialog handler; both arguments are passed as Nothing.
    ''' </summary>
    Private Sub pnlMrk_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlMrk.MouseDoubleClick
        wd.mnMarkers_Click(Nothing, Nothing)
    End Sub
#End Region

End Class
End Namespace
