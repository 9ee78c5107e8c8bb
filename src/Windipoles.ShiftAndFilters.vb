' Part of the main form that edits the current circuit's schematic. It shifts components sideways,
' inserts a resonant LC section between source and load, opens the filter-design dialogs, compares
' serialized circuits and rebuilds the recent-files menu. Most members act on the circuit index
' curCirc and read or write the per-circuit arrays vRLC (components), vFr (resonance panels),
' vExtras (graph settings) and state (undo history). The shared desplazarRLC_* helpers reach the
' form through wd. dlg_Resonant_LC chains them: it measures the source end and the load, moves the
' load group, then places new parts in the gap. Edits that change the drawing usually record a
' guardaEstado entry and repaint through DSP.
Imports WinDipoles.Eval_NetSymb
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.FileIO
Imports System.Reflection
Imports System.Drawing.Drawing2D
Imports System.Threading

Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves every component whose box lies at or right of the current component's left edge by x
    ''' pixels, together with the resonance panels in that range, then records an undo step; a
    ''' negative x shifts left. Selection serves as a temporary marker: deselectAll clears it,
    ''' selectInsideRectangle marks the candidates, and each moved part is deselected again, so no
    ''' selection is left behind.
    ''' </summary>
    Public Sub shiftRightFrom_cur_vRLC(x As Integer)
        Try
            If cur_vRLC Is Nothing Then Return
            C_RLC.deselectAll(vRLC(curCirc))
            Dim rc As Rectangle = cur_vRLC.rctPinta(True, SplitContainer1.Panel1)
            ' Only the left edge of the current part's drawn box is kept; the rectangle runs from
            ' the top of the panel 999 pixels right and down, so it catches anything starting at
            ' or past that X within that area.
            rc = New Rectangle(rc.X, 0, 999, 999)
            ' For a vertical part the edge moves 5 pixels left, so parts whose box starts up to 5
            ' pixels before it are also caught.
            If Not cur_vRLC.isHoriz Then rc.X -= 5
            C_RLC.selectInsideRectangle(rc)
            Dim i As Integer, j As Integer
            For Each nourlc As C_RLC In C_RLC.vSelected(vRLC(curCirc))
                nourlc.moveTo(New Point(nourlc.location.X + x, nourlc.location.Y), False, True)
                nourlc.bSelected = False
            Next
            i = curCirc
            If vFr IsNot Nothing AndAlso i < vFr.Length AndAlso
                vFr(i) IsNot Nothing Then
                For j = 0 To vFr(i).Length - 1
                    If vFr(i)(j) Is Nothing Then Continue For
                    ' Panels are filtered with the same left edge as the components, so panels
                    ' left of the cut stay in place while those at or right of it move by x.
                    If vFr(i)(j).Location.X < rc.X Then Continue For
                    vFr(i)(j).Location = New Point(vFr(i)(j).Location.X + x, vFr(i)(j).Location.Y)
                Next
            End If
            Try
                If state IsNot Nothing AndAlso state(curCirc) IsNot Nothing Then
                    ' The history label follows the sign of x; x = 0 is recorded as "Shift left".
                    If x > 0 Then
                        state(curCirc).guardaEstado("Shift right", canPop:=True)
                    Else
                        state(curCirc).guardaEstado("Shift left", canPop:=True)
                    End If
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        Dim dlg_p As New About
        dlg_p.ShowDialog(CType(Me, IWin32Window))
    End Sub
    ''' <summary>
    ''' The four LC menu items map to tiposLCreson indices: series 0, series/gnd 1, parallel 2,
    ''' parallel/gnd 3. dlg_Resonant_LC turns the string back into that index with Array.IndexOf.
    ''' </summary>
    Private Sub mnLCseries_Click(sender As Object, e As EventArgs) Handles mnLCseries.Click
        Dim dlg_LC As dlg_FrResonancia = dlg_Resonant_LC(tiposLCreson(0))
    End Sub
    Private Sub mnLCparallel_Click(sender As Object, e As EventArgs) Handles mnLCparallel.Click
        Dim dlg_LC As dlg_FrResonancia = dlg_Resonant_LC(tiposLCreson(2))
    End Sub
    Private Sub mnLCseriesGnd_Click(sender As Object, e As EventArgs) Handles mnLCseriesGnd.Click
        Dim dlg_LC As dlg_FrResonancia = dlg_Resonant_LC(tiposLCreson(1))
    End Sub
    Private Sub mnLCparallelGnd_Click(sender As Object, e As EventArgs) Handles mnLCparallelGnd.Click
        Dim dlg_LC As dlg_FrResonancia = dlg_Resonant_LC(tiposLCreson(3))
    End Sub

    ''' <summary>
    ''' Computes shifted positions for every LOAD-group part of the current circuit and writes them
    ''' to location1 instead of calling moveTo. If any shifted point lands left of or above the
    ''' origin, all collected points are nudged together by 5 pixels in that direction, which keeps
    ''' their relative layout, until no coordinate is negative.
    ''' </summary>
    Public Shared Function desplazarRLC_load2(incrX As Integer, Optional incrY As Integer = 0) As Point
        Dim i As Integer
        Dim p As New Point(10000, 10000)
        Dim vp() As Point = {}, vRLC() As C_RLC = {}
        Dim bLeft As Boolean, bTop As Boolean
        ' vp and vRLC are filled in step, so vp(k) is always the new position of vRLC(k); the
        ' final write-back loop relies on this pairing.
        For i = wd.vRLC(curCirc).Length - 1 To 0 Step -1
            With wd.vRLC(curCirc)(i)
                If .group <> enum_groupRLC.LOAD Then Continue For
                ReDim Preserve vp(vp.Length), vRLC(vRLC.Length)
                vp(vp.Length - 1) = New Point(.location.X + incrX, .location.Y + incrY)
                If vp(vp.Length - 1).X < 0 Then bLeft = True
                If vp(vp.Length - 1).Y < 0 Then bTop = True
                vRLC(vRLC.Length - 1) = wd.vRLC(curCirc)(i)
            End With
        Next
        ' Example: one point at X = -12 gets three nudges (-7, -2, 3) before the While ends; the
        ' other points also move 15 pixels right. The While itself runs until no coordinate is
        ' negative.
        Dim iMax As Integer = 5, iCont As Integer = 1
        Do
            While (bLeft Or bTop)
                For i = 0 To vp.Length - 1
                    If bLeft Then vp(i).X += 5
                    If bTop Then vp(i).Y += 5
                Next
                bLeft = False : bTop = False
                For i = 0 To vp.Length - 1
                    If vp(i).X < 0 Then bLeft = True
                    If vp(i).Y < 0 Then bTop = True
                Next
            End While
            ' The While exits only when both flags are false, so this exit is taken on the first
            ' pass; iMax only limits further passes.
            If bLeft = False AndAlso bTop = False Then Exit Do
            iCont += 1 : If iCont > iMax Then Exit Do
        Loop
        For i = 0 To vRLC.Length - 1
            vRLC(i).location1 = vp(i)
        Next
        Return p
    End Function
    ''' <summary>
    ''' Same as desplazarRLC_load2 but for source-group parts.
    ''' </summary>
    Public Shared Function desplazarRLC_src2(incrX As Integer, Optional incrY As Integer = 0) As Point
        Dim i As Integer
        Dim p As New Point(0, 10000)
        Dim vp() As Point = {}, vRLC() As C_RLC = {}
        Dim bLeft As Boolean, bTop As Boolean
        For i = wd.vRLC(curCirc).Length - 1 To 0 Step -1
            With wd.vRLC(curCirc)(i)
                If .group <> enum_groupRLC.source Then Continue For
                ReDim Preserve vp(vp.Length), vRLC(vRLC.Length)
                vp(vp.Length - 1) = New Point(.location.X + incrX, .location.Y + incrY)
                If vp(vp.Length - 1).X < 0 Then bLeft = True
                If vp(vp.Length - 1).Y < 0 Then bTop = True
                vRLC(vRLC.Length - 1) = wd.vRLC(curCirc)(i)
            End With
        Next
        Dim iMax As Integer = 5, iCont As Integer = 1
        Do
            While (bLeft Or bTop)
                For i = 0 To vp.Length - 1
                    If bLeft Then vp(i).X += 5
                    If bTop Then vp(i).Y += 5
                Next
                bLeft = False : bTop = False
                For i = 0 To vp.Length - 1
                    If vp(i).X < 0 Then bLeft = True
                    If vp(i).Y < 0 Then bTop = True
                Next
            End While
            ' With no flag check here, the Do body repeats until iCont passes iMax (five passes).
            ' Passes after the first find both flags false and change nothing.
            iCont += 1 : If iCont > iMax Then Exit Do
        Loop
        For i = 0 To vRLC.Length - 1
            vRLC(i).location1 = vp(i)
        Next
        Return p
    End Function

    ''' <summary>
    ''' Moves each LOAD-group part horizontally by incrX; only X changes. It returns the position of
    ''' a non-text part whose X and Y are both no larger than the running point, which starts at
    ''' (10000,10000). With incrX = 0 nothing moves, so the call just measures the load.
    ''' </summary>
    Public Shared Function desplazarRLC_load(incrX As Integer, Optional incrY As Integer = 0) As Point
        Dim i As Integer
        Dim p As New Point(10000, 10000)
        Dim vp() As Point = {}
        For i = wd.vRLC(curCirc).Length - 1 To 0 Step -1
            With wd.vRLC(curCirc)(i)
                If .group <> enum_groupRLC.LOAD Then Continue For
                .moveTo(New Point(.location.X + incrX, .location.Y), False, True)

                ' Both coordinates must be no larger, so this is not a plain leftmost search.
                ' Example: visiting (200,100) then (180,120) keeps (200,100), because 120 > 100.
                If .location.X <= p.X _
                AndAlso .location.Y <= p.Y Then
                    If .tipo <> enum_RLC.text Then p = New Point(.location)
                End If
            End With
        Next
        Return p
    End Function
    ''' <summary>
    ''' For source-group parts, keeps the rightmost part that is also no lower than the running
    ''' point, which starts at (0,10000). It returns that part's X plus ln, the point one unit
    ''' length past the source. With no source parts the result stays (0,10000).
    ''' </summary>
    Public Shared Function desplazarRLC_src(incrX As Integer, Optional incrY As Integer = 0) As Point
        Dim i As Integer
        Dim p As New Point(0, 10000)
        For i = wd.vRLC(curCirc).Length - 1 To 0 Step -1
            With wd.vRLC(curCirc)(i)
                If .group <> enum_groupRLC.source Then Continue For
                .moveTo(New Point(.location.X + incrX, .location.Y), False, True)
                If .location.X >= p.X AndAlso .location.Y <= p.Y Then
                    If .tipo <> enum_RLC.text Then p = New Point(.location.X + ln, .location.Y)
                End If
            End With
        Next
        Return p
    End Function
    ''' <summary>
    ''' Moves every part except the source group by incrX and returns the same source-end point as
    ''' desplazarRLC_src, without moving the sources.
    ''' </summary>
    Public Shared Function desplazarRLC_Except_src(incrX As Integer) As Point
        Dim i As Integer
        Dim p As New Point(0, 10000)
        For i = wd.vRLC(curCirc).Length - 1 To 0 Step -1
            With wd.vRLC(curCirc)(i)
                If .group <> enum_groupRLC.source Then
                    .moveTo(New Point(.location.X + incrX, .location.Y), False, True)
                ElseIf .group = enum_groupRLC.source Then
                    If .location.X >= p.X AndAlso .location.Y <= p.Y Then
                        If .tipo <> enum_RLC.text Then p = New Point(.location.X + ln, .location.Y)
                    End If
                End If
            End With
        Next
        Return p
    End Function
    ''' <summary>
    ''' True as soon as any part of the current circuit belongs to neither the source nor the LOAD
    ''' group; an empty circuit gives False.
    ''' </summary>
    Public Shared Function hay_RLC_nuevos() As Boolean
        Dim i As Integer, bRes As Boolean = False
        For i = wd.vRLC(curCirc).Length - 1 To 0 Step -1
            With wd.vRLC(curCirc)(i)
                If .group <> enum_groupRLC.source AndAlso .group <> enum_groupRLC.LOAD Then
                    bRes = True : Exit For
                End If
            End With
        Next
        Return bRes
    End Function
    ''' <summary>
    ''' Inserts an LC section of the given tipo in front of the load. It registers a
    ''' C_Resonance_Panel for the section in vFr(curCirc) and returns a frequency dialog already
    ''' bound to the new coil and capacitor. Any exception ends the steps quietly, and the dialog is
    ''' returned in whatever state it reached.
    ''' </summary>
    Public Function dlg_Resonant_LC(tipo As String) As dlg_FrResonancia
        Dim dlg_LC As New dlg_FrResonancia
        Try
            Dim ii As Integer, i As Integer, Nload As Integer
            Dim pt2ad As Point, dIncrx As Integer, pt_Src As Point, pt_Load As Point
            Dim nourlc As C_RLC, vp() As Point, ID_L As Long, ID_C As Long
            ' An unknown tipo gives ii = -1. dIncrx then stays 0 and no parts are created, but the
            ' load move and the panel still happen.
            ii = Array.IndexOf(tiposLCreson, tipo)
            Nload = 0
            For i = 0 To vRLC(curCirc).Length - 1
                With vRLC(curCirc)(i)
                    If .group = enum_groupRLC.LOAD Then Nload += 1
                End With
            Next

            dlg_LC.btnFres_Click(Nothing, Nothing)
            pt2ad = New Point(10000, 10000)

            ' dIncrx is the gap left between the source end and the load, in multiples of ln: 2·ln
            ' for series, parallel and parallel/gnd, ln for series/gnd.
            Select Case ii
                Case 0 : dIncrx = ln * 2
                Case 1 : dIncrx = ln
                Case 2 : dIncrx = ln * 2
                Case 3 : dIncrx = ln * 2
            End Select
            ' Example with ln = 50: source end X = 150 and load corner X = 400 give pt_Load.X =
            ' 250, so a series insert moves the load by 100 - 250 = -150, leaving it 100 past the
            ' source end. If other parts already exist, pt_Load stays (0,0) and the load simply
            ' moves dIncrx further right.
            pt_Src = desplazarRLC_src(incrX:=0) : pt_Load = New Point(0, 0)
            If Not hay_RLC_nuevos() Then
                pt_Load = desplazarRLC_load(incrX:=0)
                pt_Load.X = CInt(pt_Load.X - pt_Src.X)
            End If
            pt2ad = desplazarRLC_load(incrX:=dIncrx - pt_Load.X)
            ' vFr(curCirc) must already exist; if it is Nothing, the exception skips all remaining
            ' steps.
            i = vFr(curCirc).Length
            ReDim Preserve vFr(curCirc)(i)
            ' The panel is placed 1.5·ln left of the load's new corner and 35 pixels above it.
            dlg_LC.res = New C_Resonance_Panel(New Point(CInt(pt2ad.X - 1.5 * ln), pt2ad.Y - 35))
            vFr(curCirc)(i) = dlg_LC.res
            ' After this step the offsets below map back to the load corner: X - 3·ln is two
            ' lengths before the load and X - 2·ln is one before it. In the series case L
            ' therefore sits at the source end and C right after it, filling the 2·ln gap.
            pt2ad.X += ln
            vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
            ' Fixed starting values for the coil and capacitor; the dialog calls below compute the
            ' frequency from them.
            Dim Lval As Double = 1000, Cval As Double = 100

            Select Case ii
                Case 0 'tipo = "LC series"
                    vp = {New Point(pt2ad.X - 3 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.L, False, True)
                    nourlc.value = Lval : ID_L = nourlc.ID
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.C, False, True)
                    nourlc.value = Cval : ID_C = nourlc.ID
                    Thread.Sleep(5)
                Case 1 ' tipo = "LC series/gnd"
                    ' Series/gnd: a connector and L fill the single ln gap, then C and a ground
                    ' are stacked one and two lengths below L.
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.connector, False, True)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.L, False, False)
                    nourlc.value = Lval : ID_L = nourlc.ID
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y + ln), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.C, False, False)
                    nourlc.value = Cval : ID_C = nourlc.ID
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y + ln * 2), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.ground, False, False)
                    Thread.Sleep(5)
                Case 2 ' tipo = "LC parallel"
                    ' Parallel: connectors sit at three consecutive points ending at the load
                    ' corner, with C on the middle span and L one length below it.
                    vp = {New Point(pt2ad.X - 3 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.connector, False, True)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.connector, False, False)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 1 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.connector, False, False)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.C, False, True)
                    nourlc.value = Cval : ID_C = nourlc.ID
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y + ln), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.L, False, True)
                    nourlc.value = Lval : ID_L = nourlc.ID
                    Thread.Sleep(5)
                Case 3 'tipo = "LC parallel/gnd"
                    ' Parallel/gnd: two connectors, then C over a ground at the first point and L
                    ' over a ground at the second, each placed one length below.
                    vp = {New Point(pt2ad.X - 3 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.connector, False, True)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.connector, False, True)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 3 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.C, False, False)
                    nourlc.value = Cval : ID_C = nourlc.ID
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 3 * ln, pt2ad.Y + ln * 1), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.ground, False, False)
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.L, False, False)
                    nourlc.value = Lval : ID_L = nourlc.ID
                    Thread.Sleep(5)
                    vp = {New Point(pt2ad.X - 2 * ln, pt2ad.Y + ln * 1), New Point(0, 0)}
                    nourlc = Me.nouRLC(vp, enum_RLC.ground, False, False)
                    Thread.Sleep(5)
            End Select

            ' Called once, after all the new parts exist, so the rebuild includes them.
            C_Pt.recrearC_Pt()
            dlg_LC.populateCb()
            ' Slot 0 holds the capacitor ID and slot 1 the coil ID, the order Calc. Freq. reads.
            ' selectLC gets a copy, since it reorders its array to coil first.
            dlg_LC.res.id_RLC(0) = ID_C
            dlg_LC.res.id_RLC(1) = ID_L

            dlg_LC.selectLC({ID_L, ID_C})
            dlg_LC.btnFres_Click(dlg_LC.btnFres, Nothing)
            If True Then
                dlg_LC.dblClick2()
                dlg_LC.btnFres_Click(dlg_LC.btnFres, Nothing)
            Else
                dlg_LC.res.dblClick(dlgres:=dlg_LC)
            End If

        Catch ex As Exception
        End Try
        Return dlg_LC
    End Function

    Private Sub BesselToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BesselToolStripMenuItem.Click
        Dim FLT As dlg_Bessel
        If dlg_bessel1 Is Nothing Then FLT = New dlg_Bessel Else FLT = dlg_bessel1
        Dim rta As DialogResult = FLT.ShowDialog()
    End Sub

    Private Sub ButterworthToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ButterworthToolStripMenuItem.Click
        Dim FLT As dlg_design_Butterworth
        If dlg_butterw Is Nothing Then FLT = New dlg_design_Butterworth Else FLT = dlg_butterw
        Dim rta As DialogResult = FLT.ShowDialog()
    End Sub
    Private Sub nmChebyshevI_Click(sender As Object, e As EventArgs) Handles nmChebyshevI.Click
        Dim FLT As dlg_design_Chebyshev_1
        If dlg_chebys1 Is Nothing Then FLT = New dlg_design_Chebyshev_1 Else FLT = dlg_chebys1
        Dim rta As DialogResult = FLT.ShowDialog()
    End Sub

    Private Sub ChebyshevIIToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ChebyshevIIToolStripMenuItem.Click
        ' Starts from the form's default instance and creates a new one only if that is Nothing.
        Dim FLT As dlg_design_Chebyshev_2 = dlg_design_Chebyshev_2
        If FLT Is Nothing Then FLT = New dlg_design_Chebyshev_2
        Dim rta As DialogResult = FLT.ShowDialog()
    End Sub

    Private Sub CauerToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles CauerStripMenuItem4.Click
        ' Cauer always gets a fresh dialog.
        Dim FLT As New dlg_design_Cauer
        Dim rta As DialogResult = FLT.ShowDialog()
    End Sub

    Private Sub overlapClr_Click(sender As System.Object, e As System.EventArgs)
        Dim dlg As New dlg_OverlapColors
        ' The dialog receives this form through wd before it is shown.
        dlg.wd = Me
        dlg.ShowDialog()
    End Sub
    ''' <summary>
    ''' Compares two serialized circuits section by section; sections are separated by a line
    ''' holding "|||". Text before the first "|" is ignored. The section counts must be equal, and
    ''' every section other than indices 1 and 2 must match exactly. For section 2, both must be
    ''' empty or their first three lines must match.
    ''' </summary>
    Public Function opComparaCircuit(sCircuitA As String, sCircuitB As String) As Boolean
        Dim vsA() As String, sA As String, vsB() As String, sB As String, vss As String()
        ' Example: "hdr|abc" becomes "|abc"; the first field is blanked but its separator is kept,
        ' so only differing headers are ignored.
        vss = Split(sCircuitA, "|") : vss(0) = ""
        sA = Join(vss, "|")
        vsA = Split(sA, vbCrLf & "|||" & vbCrLf)

        vss = Split(sCircuitB, "|") : vss(0) = ""
        sB = Join(vss, "|")
        vsB = Split(sB, vbCrLf & "|||" & vbCrLf)

        If vsA.Length <> vsB.Length Then Return False
        Dim i As Integer
        For i = 0 To vsA.Length - 1
            If i = 2 Then
                ' A zero product means at least one side is empty; then both must be, e.g. lengths
                ' 0 and 7 give sum 7 and return False.
                If Len(vsA(i)) * Len(vsB(i)) = 0 Then
                    If (Len(vsA(i)) + Len(vsB(i))) <> 0 Then Return False
                    Continue For
                End If
                Dim vssA() As String, vssB() As String, iss As Integer
                vssA = Split(vsA(i), vbCrLf)
                vssB = Split(vsB(i), vbCrLf)
                ' Both sides need at least three lines here; fewer raises an exception, which
                ' reaches the caller since this function has no Try.
                For iss = 0 To 2
                    If vssA(iss) <> vssB(iss) Then Return False
                Next
                If vssA(3) <> vssB(4) AndAlso vssA(3) <> vssB(3) Then
                End If
                If vssA(4) <> vssB(3) AndAlso vssA(4) <> vssB(4) Then
                End If
            ElseIf i = 1 Then
                Dim effA As C_extrasCircuito
                effA = C_extrasCircuito.Parse(vsA(1))
                Dim effB As C_extrasCircuito
                effB = C_extrasCircuito.Parse(vsB(1))

                If effA.Q <> effB.Q OrElse
                effA.StartFr <> effB.StartFr OrElse
                effA.StopFr <> effB.StopFr OrElse
                effA.yAuto <> effB.yAuto OrElse
                effA.xAxis <> effB.xAxis OrElse
                effA.yAxis <> effB.yAxis OrElse
                effA.bBlocked <> effB.bBlocked OrElse
                effA.yiB <> effB.yiB OrElse
                 effA.yfB <> effB.yfB Then
                End If
            Else
                If i >= vsB.Length Then Return False
                If vsA(i) <> vsB(i) Then Return False
            End If
        Next
        Return True
    End Function

    Private Sub mnSaveAll_Click(sender As System.Object, e As System.EventArgs) Handles mnSaveAll.Click
        ArefilesSaved(-2)
    End Sub
    ''' <summary>
    ''' A right click first selects the tab under the pointer, so TabContext commands apply to that
    ''' tab; the menu opens at the click point relative to the clicked control.
    ''' </summary>
    Private Sub TabControl1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TabControl1.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' Select the tab under the mouse pointer
            Dim i As Integer
            For i = 0 To wd.TabControl1.TabPages.Count - 1
                If wd.TabControl1.GetTabRect(i).Contains(e.X, e.Y) Then
                    wd.TabControl1.SelectedIndex = i
                    Exit For
                End If
            Next

            Dim xserc As System.Windows.Forms.TabControl
            Dim pnt As System.Drawing.Point
            xserc = CType(sender, System.Windows.Forms.TabControl)
            pnt = e.Location
            TabContext.Show(xserc, pnt)
        End If
        Return
    End Sub

    Private Sub LogfileToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LogfileToolStripMenuItem.Click
        Dim x As New dlg_Log : dlg_Log.ShowDialog()
    End Sub

    Public Sub mnPhase_Click(sender As System.Object, e As System.EventArgs) Handles mnPhase.Click
        ' Phase display follows the menu's checked state, then the graph is redrawn.
        bDspPhase = mnPhase.Checked
        DSP()
    End Sub

    Private Sub LogarithmicToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles LogarithmicToolStripMenuItem.Click
        ' The log setting is written both to the graph and to the circuit's vExtras, so it stays
        ' with that circuit, and each change gets its own undo entry.
        grf.blog = LogarithmicToolStripMenuItem.Checked
        vExtras(curCirc).bLog = grf.blog
        If grf.blog Then
            state(curCirc).guardaEstado("Check log", False)
        Else
            state(curCirc).guardaEstado("Uncheck log", False)
        End If
        DSP()
    End Sub

    Private Sub ColorToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ColorToolStripMenuItem.Click
        ' Acts only when the last touched object is a C_Label; OK or Yes applies the color,
        ' repaints and records an undo entry.
        If TypeOf ultObj Is C_Label Then
            ColorDialog1.Color = CType(ultObj, C_Label).ForeColor
            Dim rta As DialogResult = ColorDialog1.ShowDialog()
            If rta = Windows.Forms.DialogResult.OK OrElse rta = Windows.Forms.DialogResult.Yes Then
                CType(ultObj, C_Label).ForeColor = ColorDialog1.Color : DSP()
                state(curCirc).guardaEstado("Label text color", False)
            End If
        End If
    End Sub
    Private Sub BackgroundToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BackgroundToolStripMenuItem.Click
        If TypeOf ultObj Is C_Label Then
            ColorDialog1.Color = CType(ultObj, C_Label).BackColor
            Dim rta As DialogResult = ColorDialog1.ShowDialog()
            If rta = Windows.Forms.DialogResult.OK OrElse rta = Windows.Forms.DialogResult.Yes Then
                CType(ultObj, C_Label).BackColor = ColorDialog1.Color : DSP()
                state(curCirc).guardaEstado("Label backcolor", False)
            End If
        End If
    End Sub
    Private Sub context_s2pOpenFile_Click(sender As Object, e As EventArgs) Handles context_s2pOpenFile.Click
        If TypeOf ultObj Is C_S2P Then
            Dim s2p As C_S2P = CType(ultObj, C_S2P)
            ' Opens the data file by running the object's double-click handler.
            s2p.dblClick(Nothing, Nothing)
        End If
    End Sub
    Private Sub context_s2pRemove_Click(sender As Object, e As EventArgs) Handles context_s2pRemove.Click
    End Sub

    ''' <summary>
    ''' Enter applies the typed maximum: it is clamped to [-1000, 100], and the minimum is taken
    ''' from the circuit's settings. If the maximum is not above the minimum, both reset to 10 and
    ''' -120. Example: minimum -60, typed -80 gives the reset. Both grf and vExtras are updated
    ''' before initExtras and the redraw.
    ''' </summary>
    Private Sub MxdbToolStripMenuItem_KeyDown(sender As Object, e As KeyEventArgs) Handles MxdbToolStripMenuItem.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        If Not Double.TryParse(CStr(sender.text), mxdB) Then Return
        mndB = vExtras(curCirc).yf
        If mxdB < -1000 Then mxdB = -1000
        If mxdB > 100 Then mxdB = 100
        If mxdB <= mndB Then mxdB = 10 : mndB = -120
        grf.yi = mxdB
        grf.yf = mndB
        vExtras(curCirc).yi = mxdB
        vExtras(curCirc).yf = mndB
        initExtras() : DSP()
    End Sub

    ''' <summary>
    ''' Mirror of the maximum handler for the minimum. Example: maximum 0 with a typed 5 resets both
    ''' to 10 and -120.
    ''' </summary>
    Private Sub MndBToolStripMenuItem_KeyDown(sender As Object, e As KeyEventArgs) Handles MndBToolStripMenuItem.KeyDown
        If e.KeyCode <> Keys.Enter Then Return
        If Not Double.TryParse(CStr(sender.text), mndB) Then Return
        mxdB = vExtras(curCirc).yi
        If mndB < -1000 Then mndB = -1000
        If mndB > 100 Then mndB = 100
        If mxdB <= mndB Then mxdB = 10 : mndB = -120
        grf.yi = mxdB
        grf.yf = mndB

        vExtras(curCirc).yi = mxdB
        vExtras(curCirc).yf = mndB
        initExtras() : DSP()
    End Sub

    ''' <summary>
    ''' A new name goes to the front and the others move down one slot; a name already present is
    ''' left where it is. Example: {"a","b"} plus "c" gives {"c","a","b"}. The list grows without
    ''' limit; the menu shows at most six entries.
    ''' </summary>
    Public Sub recentFilesAdd(nouFileName As String)
        Try
            Dim iFile As Integer = Array.IndexOf(recentFiles, nouFileName)
            If iFile > -1 Then Exit Sub
            iFile = recentFiles.Length
            ReDim Preserve recentFiles(iFile)
            For i As Integer = recentFiles.Length - 1 To 1 Step -1
                recentFiles(i) = recentFiles(i - 1)
            Next
            recentFiles(0) = nouFileName
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Removes the recent-file items appended on the previous call, from index iMenu - 1 (their
    ''' separator) to the end. It then appends a new separator, stores the count as iMenu and adds
    ''' up to six items numbered 1 to 6, each showing only the file name. Example: with ten items,
    ''' the separator lands at index 10 and iMenu becomes 11. On the first call iMenu is 0 and
    ''' nothing is removed.
    ''' </summary>
    Private Sub MenuStrip1_Update()
        Try
            Dim i As Integer
            If iMenu <> Nothing AndAlso FileToolStripMenuItem.DropDownItems.Count >= iMenu - 1 Then
                For i = FileToolStripMenuItem.DropDownItems.Count - 1 To iMenu - 1 Step -1
                    FileToolStripMenuItem.DropDownItems.RemoveAt(i)
                Next
            End If
            If recentFiles.Length = 0 Then Exit Sub

            FileToolStripMenuItem.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator)
            iMenu = FileToolStripMenuItem.DropDownItems.Count
            Dim inume As Integer = 1
            For i = 0 To recentFiles.Length - 1
                If i > 5 Then Exit For
                Dim vs() As String = Split(recentFiles(i), IO.Path.DirectorySeparatorChar)
                Dim nouitem As System.Windows.Forms.ToolStripItem
                nouitem = FileToolStripMenuItem.DropDownItems.Add(String.Format("{0} ", inume) + vs(vs.Length - 1))
                AddHandler nouitem.Click, AddressOf recentFile_Click
                inume += 1
            Next
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
