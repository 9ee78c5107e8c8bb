' Sets up the fixed source and load parts of a circuit and turns keyboard and mouse input into
' edits on the parts of the current circuit, held in vRLC(curCirc). Key presses move, delete,
' turn, select or deselect parts, step the history list, and copy or paste. Mouse events are
' hit-tested against each part's rectangle. Several values are shared across these handlers:
' cur_vRLC is the part being acted on, bShift and bControl are recorded on every key press and
' read later by the mousedown selection rules, and iMouse with Timer1 holds back clicks after a
' value change. Deleting parts builds a new array that replaces vRLC(curCirc) rather than removing
' items in place.
Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Guard for PintaBackground: it is set while the grid is drawn, so a nested call returns at
    ''' once, and it is cleared at the end.
    ''' </summary>
    Dim fz As Boolean

    ''' <summary>
    ''' Builds the locked source column and load column of circuit nCirc through a chain of nouRLC
    ''' calls. Each result lands in cur_vRLC and is then tagged with its group, Ztipo and change
    ''' flags, so the order of each assignment relative to the next nouRLC call decides which part
    ''' it reaches.
    ''' </summary>
    Public Sub initCircuit(ByVal nCirc As Integer)

        ' Sets the inner arrays of this circuit to zero length (upper bound -1), so the parts
        ' below start from empty lists.
        ReDim Preserve vPt(nCirc)(-1), vRLC(nCirc)(-1)

        ' Each call attaches vPtChange to C_Pt.vPtChg once more.
        AddHandler C_Pt.vPtChg, AddressOf vPtChange

        '_________________________
        Dim b, c As Integer
        Dim v() As Point
        ' The source column is anchored at (40, 50); the parts below are placed from this point
        ' using offsets of ln.
        b = 40
        c = 50
        '_________________________

        v = New Point() {New Point(b, c), New Point(0, 0)}
        ' Source resistor at the anchor, value 50, with bAllowChg False so its value is locked.
        cur_vRLC = nouRLC(v, enum_RLC.R, False, False, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.source
        cur_vRLC.value = 50
        cur_vRLC.bAllowChg = False
        cur_vRLC.Ztipo = enum_Z_tipo.source
        ' Source element one ln step below the anchor, as the trailing comment notes.
        v = New Point() {New Point(b, c + ln), New Point(0, 0)} 'pt gnd source
        cur_vRLC = nouRLC(v, enum_RLC.source, False, False, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.source
        cur_vRLC.Ztipo = enum_Z_tipo.source

        ' Connector placed on the same point as the source resistor, marking the upper terminal.
        v = New Point() {New Point(b, c), New Point(0, 0)} 'conector pt + arriba
        cur_vRLC = nouRLC(v, enum_RLC.connector, False, True, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.source
        cur_vRLC.bAllowChg = False
        cur_vRLC.Ztipo = enum_Z_tipo.source
        ' "Source" caption placed 30 pixels above the anchor.
        v = New Point() {New Point(b, c - 30), New Point(0, 0)} 'cuadro de texto Source
        cur_vRLC = nouRLC(v, enum_RLC.text, False, True, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.source
        cur_vRLC.text = "Source"

        '_______


        Dim pt2 As New Point(500, c)
        Dim v2() As Point
        ' The load column is anchored at (500, 50); its connector sits one ln to the right of that
        ' point.
        v2 = New Point() {New Point(pt2.X + ln * 1, pt2.Y), New Point(0, 0)} 'Conector
        cur_vRLC = nouRLC(v2, enum_RLC.connector, False, True, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.load
        cur_vRLC.bAllowChg = False


        ' The group assignment just before nouRLC still acts on the connector made above, because
        ' cur_vRLC is only replaced on the following line.
        v2 = New Point() {New Point(pt2.X + ln * 2, pt2.Y), New Point(0, 0)} 'Resistencia
        cur_vRLC.group = enum_groupRLC.load
        cur_vRLC = nouRLC(v2, enum_RLC.R, False, False, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.load
        cur_vRLC.Ztipo = enum_Z_tipo.load
        cur_vRLC.bAllowChg = False
        cur_vRLC.value = 50

        ' Ground placed under the load resistor, at the same x and one ln lower.
        v2 = New Point() {New Point(pt2.X + ln * 2, pt2.Y + ln * 1), New Point(0, 0)} 'Masa
        cur_vRLC = nouRLC(v2, enum_RLC.ground, False, False, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.load


        v2 = New Point() {New Point(pt2.X + 65, pt2.Y - 30), New Point(0, 0)} 'Cuadro de texto
        ' This bAllowChg reaches the ground part, because the text part replaces cur_vRLC only on
        ' the next line.
        cur_vRLC.bAllowChg = False
        cur_vRLC = nouRLC(v2, enum_RLC.text, False, False, True, enum_RLC.empty, True, False, -1)
        cur_vRLC.group = enum_groupRLC.load
        cur_vRLC.text = "Load"
        cur_vRLC.Ztipo = enum_Z_tipo.load

        ' Clears selections on parts, resonance panels and labels, so the new circuit starts with
        ' nothing selected.
        C_RLC.deselectAll(vRLC(nCirc))
        C_Resonance_Panel.deselectAll()
        C_Label.deselectAll()
    End Sub

    ''' <summary>
    ''' Copies the stored sweep and display settings of the current circuit into the toolbar boxes
    ''' and menu checks, formatting numbers with us. It does nothing unless curCirc equals CurCircG,
    ''' or when no settings are stored for it.
    ''' </summary>
    Public Sub initExtras() 'Solo si es el circuito actual
        If curCirc <> CurCircG Then Exit Sub
        If vExtras(curCirc) Is Nothing Then Exit Sub ' es un array-> para evitar Case vExtras(curCirc)=nothing in 0.6
        setFr(tbStartFr, vExtras(curCirc).StartFr)
        setFr(tbStopFr, vExtras(curCirc).StopFr)

        tbQ.TextBox.Text = vExtras(curCirc).Q.ToString(us)
        tbMaxZinOut.TextBox.Text = vExtras(curCirc).yiB.ToString(us)
        LogarithmicToolStripMenuItem.Checked = vExtras(curCirc).bLog

        MndBToolStripMenuItem.TextBox.Text = vExtras(curCirc).yf.ToString(us)
        MxdbToolStripMenuItem.TextBox.Text = vExtras(curCirc).yi.ToString(us)
        If vExtras(curCirc).Orientacion = Orientation.Horizontal Then OrientHorizontalyMenuItem.Checked = True Else OrientHorizontalyMenuItem.Checked = False
    End Sub

    ''' <summary>
    ''' Shared key handler for the form, both split containers and the tab control. A key already
    ''' marked handled by another of these controls is skipped, so one press acts only once.
    ''' </summary>
    Public Sub All_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown, SplitContainer1.KeyDown, SplitContainer2.KeyDown, TabControl1.KeyDown
        Try
            If e.Handled Then Exit Sub
            ' Recorded on every key press; mouseEv reads these values to choose between adding,
            ' toggling or plain selection on mousedown.
            bShift = e.Shift : bControl = e.Control

            If e.KeyCode = Keys.Left OrElse e.KeyCode = Keys.Right OrElse e.KeyCode = Keys.Up OrElse e.KeyCode = Keys.Down Then 'Arrow keys
                Dim i As Integer

                ' Each press moves by 10 pixels, or by 40 with Ctrl or Shift held. Only one of the
                ' four offsets is non-zero. For example, Shift+Left gives xMin = -40, so a part at
                ' (200, 100) moves to (160, 100).
                Dim vel As Integer = IIf(e.Control OrElse e.Shift, 4, 1)
                Dim xMin As Integer = IIf(e.KeyCode = Keys.Left, -10 * vel, 0)
                Dim xMax As Integer = IIf(e.KeyCode = Keys.Right, 10 * vel, 0)
                Dim yMin As Integer = IIf(e.KeyCode = Keys.Up, -10 * vel, 0)
                Dim yMax As Integer = IIf(e.KeyCode = Keys.Down, 10 * vel, 0)
                Dim vR() As C_RLC
                vR = C_RLC.vSelected(vRLC(curCirc))
                For i = 0 To vR.Length - 1
                    vR(i).moveTo(New Point(vR(i).location.X + xMin + xMax, vR(i).location.Y + yMin + yMax), False, True)
                Next

                ' Selected frequency labels of the current circuit move by the same offset. The
                ' nested checks let missing or short arrays pass without an error.
                i = curCirc
                If vFr IsNot Nothing Then
                    If i < vFr.Length Then
                        If vFr(i) IsNot Nothing Then
                            For j As Integer = 0 To vFr(i).Length - 1
                                If vFr(i)(j) IsNot Nothing Then
                                    If vFr(i)(j).bSelected = True Then
                                        vFr(i)(j).Location = New Point(vFr(i)(j).Location.X + xMin + xMax, vFr(i)(j).Location.Y + yMin + yMax)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

                DSP()

                e.Handled = True
            ElseIf e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Back Then 'delete or backspace
                ' Deletion is ignored while bGrfBlock is set.
                If bGrfBlock Then Exit Sub
                Dim i As Integer

                'borra elementos seleccionados
                Dim vR() As C_RLC
                ' The part selection is captured before labels are removed, then passed to
                ' delRLCByID further down.
                vR = C_RLC.vSelected(vRLC(curCirc))

                'borra label de frecuencia        
                If vFr(curCirc) IsNot Nothing Then
                    ' The selected labels are marked first and then removed from the highest index
                    ' down. This way each removal leaves the indexes still to be removed
                    ' unchanged. A history state is saved for each label removed.
                    Dim vBr(vFr(curCirc).Length - 1) As Boolean
                    For i = vFr(curCirc).Length - 1 To 0 Step -1
                        If vFr(curCirc)(i) IsNot Nothing Then
                            If vFr(curCirc)(i).bSelected = True Then vBr(i) = True
                        End If
                    Next i
                    For i = vFr(curCirc).Length - 1 To 0 Step -1
                        If vBr(i) Then
                            C_Resonance_Panel.remove(vFr(curCirc), i)
                            state(curCirc).guardaEstado("Erase Freq label", False)
                        End If
                    Next

                    ' Text labels are handled the same way, each through mnuDeleteLabel_Click with
                    ' ultObj set to it. This sits inside the vFr check, so it runs only when the
                    ' current circuit has a frequency label array.
                    Dim vbrb(vLb(curCirc).Length - 1) As Boolean
                    For i = vLb(curCirc).Length - 1 To 0 Step -1
                        If vLb(curCirc)(i) IsNot Nothing Then
                            If vLb(curCirc)(i).bSelected = True Then vbrb(i) = True
                        End If
                    Next i
                    For i = vLb(curCirc).Length - 1 To 0 Step -1
                        If vbrb(i) Then
                            ultObj = vLb(curCirc)(i)
                            wd.mnuDeleteLabel_Click(Nothing, Nothing)
                        End If
                    Next
                End If

                If vR.Length <> 0 Then
                    ' Removes every part sharing an ID with the captured selection. Source and
                    ' load parts are kept because bRemoveSrcOrLoad is False.
                    delRLCByID(True, vR, True, False)
                    state(curCirc).guardaEstado("Erase selection", False)
                End If
                e.Handled = True
                wd.DSP()
            ElseIf e.KeyCode = Keys.Space Then
                If bGrfBlock Then Exit Sub
                Dim texto As String = ""
                If cur_vRLC Is Nothing Then Exit Sub
                ' The new orientation is the opposite of the current one. It is taken before the
                ' ground case below can change isHoriz.
                Dim b = Not cur_vRLC.isHoriz
                If cur_vRLC.bSelected = True Then
                    Dim bCambiaOrientacion As Boolean = False
                    ' nOrientationRLC is set to 1 only for a horizontal ground or a link being
                    ' flipped to 1. It stays set while the part is rebuilt and goes back to 0
                    ' afterwards.
                    nOrientationRLC = 0
                    Select Case cur_vRLC.tipo
                        Case enum_RLC.connector
                            bCambiaOrientacion = True : texto = "wire"
                        Case enum_RLC.R
                            bCambiaOrientacion = True : texto = "R"
                        Case enum_RLC.L
                            bCambiaOrientacion = True : texto = "L"
                        Case enum_RLC.C
                            bCambiaOrientacion = True : texto = "C"
                        Case enum_RLC.ground
                            ' A horizontal ground sets nOrientationRLC to 1. A vertical ground
                            ' whose nOrientation is 1 is marked horizontal; b has already been
                            ' computed, so the rebuilt part still takes the flipped value.
                            If cur_vRLC.isHoriz Then nOrientationRLC = 1 Else If cur_vRLC.nOrientation = 1 Then cur_vRLC.isHoriz = True
                            bCambiaOrientacion = True : texto = "Gnd"
                        Case enum_RLC.link
                            ' A link flips its nOrientation between 0 and 1 instead of using
                            ' isHoriz.
                            texto = "Link" : nOrientationRLC = If(cur_vRLC.nOrientation = 0, 1, 0) : bCambiaOrientacion = True
                        ' An oblique part, like any type not listed, leaves bCambiaOrientacion
                        ' False. Nothing is rebuilt, but a history state is still saved.
                        Case enum_RLC.oblicuo
                    End Select

                    If bCambiaOrientacion AndAlso cur_vRLC.group <> enum_groupRLC.source AndAlso cur_vRLC.group <> enum_groupRLC.load Then
                        ' A turned part is deleted and re-created at the same start point with the
                        ' opposite orientation. Only its value is carried over to the new part.
                        ' Source and load parts are not deleted, so they are not turned either.
                        wd.delRLCByID(False, Nothing, True, False)
                        ' The value is read from cur_vRLC after the delete; the object is still
                        ' referenced even though it is no longer in the circuit array.
                        Dim value As Double = cur_vRLC.value
                        Dim puntos2(1) As Point


                        ' The start point in absolute coordinates is the part's first line point
                        ' plus its location.
                        puntos2(0) = Point.Add(cur_vRLC.ptLinea(0), cur_vRLC.location) : puntos2(1) = New Point(0, 0)
                        Dim newC As C_RLC = wd.nouRLC(puntos2, cur_vRLC.tipo, False, b, False, enum_RLC.empty, True, False, -1)
                        newC.value = value
                    End If

                    wd.DSP()
                    ' The history label is always "Orientation "; the per-type text set above is
                    ' overwritten.
                    texto = "Orientation "
                    state(curCirc).guardaEstado(texto, False)
                    nOrientationRLC = 0
                End If
                e.Handled = True
            ElseIf e.Control AndAlso e.KeyCode = Keys.E Then
                If bGrfBlock Then Exit Sub
                ' Ctrl+E selects every part, unless bGrfBlock is set.
                wd.selectAll()
                e.Handled = True
            ElseIf e.KeyCode = Keys.Escape OrElse (e.KeyCode = Keys.Z AndAlso e.Control) Then
                ' Escape and Ctrl+Z both clear every selection. Only when C_Estado.bDsp is set do
                ' they also step the history back one entry.
                C_RLC.deselectAll(vRLC(curCirc))
                C_Resonance_Panel.deselectAll()
                C_Label.deselectAll()

                If C_Estado.bDsp Then
                    wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
                    ' The step starts from iHist when it is set, otherwise from BLSelIndex, and
                    ' the result is clamped at 0. For example, BLSelIndex 5 with iHist -1 gives 4;
                    ' iHist 3 gives 2; an index of 0 stays 0.
                    Dim iK = BLSelIndex
                    If iHist > -1 Then iK = iHist
                    If iK > 0 Then BLSelIndex = iK - 1 Else BLSelIndex = 0
                    iHist = -1

                    e.Handled = True
                    wd.DSP()
                End If
            ElseIf e.KeyCode = Keys.Y AndAlso e.Control Then
                C_RLC.deselectAll(vRLC(curCirc))
                C_Label.deselectAll()
                C_Resonance_Panel.deselectAll()

                If C_Estado.bDsp Then
                    ' Ctrl+Y steps forward one entry, limited by the item count of ToolStripLB1.
                    ' For example, with 6 items an index of 5 stays at 5.
                    Dim i = BLSelIndex
                    If i + 1 < wd.ToolStripLB1.Items.Count Then BLSelIndex = i + 1
                    wd.DSP()
                    e.Handled = True
                End If

            ElseIf e.KeyCode = Keys.C AndAlso e.Control Then
                ' Control.MousePosition is in screen coordinates; it is stored for COPY, just as
                ' the Ctrl+V position is stored for Paste.
                posMouseCopy = New Point(Control.MousePosition) 'posMouse
                wd.COPY()
                e.Handled = True
            ElseIf e.KeyCode = Keys.V AndAlso e.Control Then
                posMouseCtrlV = New Point(Control.MousePosition)
                wd.Paste()
                e.Handled = True

            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds vRLC(curCirc), keeping each part that is not marked for deletion. Parts are matched
    ''' by ID, so every part sharing an ID with a selection entry is examined.
    ''' </summary>
    Public Sub delRLCByID(ByVal bAllSelected As Boolean, Optional ByVal vSelection() As C_RLC = Nothing, Optional ByVal bNeedsToBeSelected As Boolean = True, Optional ByVal bRemoveSrcOrLoad As Boolean = False)  'deletes all RLCs with same ID ->4 points
        Dim vSelected() As C_RLC
        If vSelection Is Nothing Then vSelected = C_RLC.vSelected(vRLC(curCirc)) Else vSelected = vSelection
        ' With bAllSelected False, any vSelection passed in is ignored and only cur_vRLC is used.
        If bAllSelected = False Then ReDim vSelected(0) : vSelected(0) = cur_vRLC
        Dim i As Integer
        Dim vnRLC(-1) As C_RLC
        Dim k As Integer = 0
        ' An empty selection returns before the circuit array is touched.
        If vSelected.Length = 0 Then Exit Sub
        For i = 0 To vRLC(curCirc).Length - 1
            Dim j As Integer
            For j = 0 To vSelected.Length - 1
                ' After a full loop with no match, j equals vSelected.Length, which the next test
                ' treats as "not found".
                If vSelected(j).ID = vRLC(curCirc)(i).ID Then Exit For
            Next

            Dim curRLC As C_RLC = Nothing
            Dim bNODelete As Boolean = False
            If j < vSelected.Length Then
                curRLC = vSelected(j)
                ' With bNeedsToBeSelected True, a matching ID is enough; with False, the matched
                ' selection entry must also be selected and not blocked. Source and load parts
                ' survive unless bRemoveSrcOrLoad is True. For example, a selected source resistor
                ' passed with default arguments is kept.
                If (curRLC.bSelected AndAlso curRLC.bBlocked = False) OrElse bNeedsToBeSelected = True Then
                    If bRemoveSrcOrLoad = False AndAlso (curRLC.group = enum_groupRLC.source OrElse curRLC.group = enum_groupRLC.load) Then

                    Else
                        bNODelete = True
                    End If
                End If
            End If


            If bNODelete = False Then
                ' Kept parts are copied in their original order, growing the new array by one
                ' element each time.
                ReDim Preserve vnRLC(k)
                vnRLC(k) = vRLC(curCirc)(i)
                k += 1
            End If
        Next
        vRLC(curCirc) = vnRLC
    End Sub

    ''' <summary>
    ''' Removes only the first part of vRLC(curCirc) whose ID matches any entry of vSelection. Later
    ''' parts with the same ID, and all other parts, are kept. An empty selection leaves the circuit
    ''' unchanged.
    ''' </summary>
    Public Shared Sub delRLCByID_once(ByVal vSelection() As C_RLC)
        Dim vSelected() As C_RLC
        vSelected = vSelection
        Dim i As Integer
        Dim vnRLC(-1) As C_RLC
        Dim k As Integer = 0
        If vSelected.Length = 0 Then Exit Sub
        Dim bOnce As Boolean = False
        For i = 0 To vRLC(curCirc).Length - 1
            Dim j As Integer
            For j = 0 To vSelected.Length - 1
                If vSelected(j).ID = vRLC(curCirc)(i).ID Then Exit For
            Next

            Dim curRLC As C_RLC = Nothing
            Dim bNODelete As Boolean = False
            If Not bOnce AndAlso j < vSelected.Length Then
                curRLC = vSelected(j)
                bNODelete = True
                bOnce = True
            End If


            If bNODelete = False Then
                ReDim Preserve vnRLC(k)
                vnRLC(k) = vRLC(curCirc)(i)
                k += 1
            End If
        Next
        vRLC(curCirc) = vnRLC
    End Sub

    Private Sub All_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Every key release on the form is marked handled.
        e.Handled = True
    End Sub


    ''' <summary>
    ''' Hit-tests the mouse position against the parts of the current circuit and acts according to
    ''' ev. It returns True when a part was hit, or while a vertex drag continues. posMouse is
    ''' shifted one pixel right and down from the event location.
    ''' </summary>
    Public Function mouseEv(ByVal e As MouseEventArgs, ByVal ev As String) As Boolean

        posMouse = New Point(e.Location)
        posMouse.X += 1
        posMouse.Y += 1
        Dim i, j As Integer

        Select Case ev
            Case "mousemovevertex"
                Dim posNew As Point = New Point(e.Location)
                ' During a vertex drag, the new point is snapped to the grid before moveVertex
                ' shifts the vertex from posVertex to it.
                posNew = C_Pt.ptNearest2Grid(posNew)
                C_Pt.moveVertex(panel1, iVertex, posVertex, posNew, vRLC(curCirc), vPt(curCirc))
                posVertex = posNew
                ' When no vertex is tracked, the points of the current circuit are searched for
                ' one exactly at posMouse. If none matches, iMouse is reset and False is returned.
                If iVertex = -1 Then
                    Dim iC As Integer = curCirc
                    For j = 0 To vPt(iC).Length - 1
                        If vPt(iC)(j).pt.X = posMouse.X AndAlso vPt(iC)(j).pt.Y = posMouse.Y Then iVertex = j : i = iVertex : Exit For
                    Next
                    If j >= vPt(iC).Length Then
                        iVertex = -1
                        If iVertex = -1 Then iMouse = 0
                        Return False
                    End If
                End If
                Return True
        End Select

        Dim re As Rectangle : re = Nothing
        Dim bSearching, bFound As Boolean : bSearching = False : bFound = False
        Dim vSelObj(-1) As C_RLC, k As Integer = 0

        i = curCirc
        Dim vSel(-1) As C_RLC
        Dim [iS] As Integer = 0
        ' For each part, the selected ones are collected into vSel. The hit test uses
        ' rctPinta(True, ...) against the mouse point plus the panel1 scroll offsets, i.e. panel
        ' content coordinates.
        For j = 0 To vRLC(i).Length - 1
            Dim rct As Rectangle = vRLC(i)(j).rctPinta(False, wd.SplitContainer1.Panel1)
            If vRLC(i)(j).bSelected = True Then
                ReDim Preserve vSel([iS])
                vSel([iS]) = vRLC(i)(j)
                [iS] += 1
            End If
            rct = vRLC(i)(j).rctPinta(True, wd.SplitContainer1.Panel1)
            If C_RLC.rctContienePt(rct, New Point(posMouse.X + panel1.HorizontalScroll.Value, posMouse.Y + panel1.VerticalScroll.Value), vRLC(i)(j)) Then
                Select Case ev
                    Case "mouseclick"
                        ' While iMouse is 30, set by a mousedown that changed a value, clicks are
                        ' ignored until mouseup clears it. A blocked part is remembered, but the
                        ' loop goes on so a later unblocked part under the mouse can take its
                        ' place.
                        If iMouse = 30 Then Continue For
                        cur_vRLC = vRLC(i)(j)
                        bFound = True
                        re = rct
                        If cur_vRLC.bBlocked Then Continue For
                        Exit For
                    Case "mousedown"
                        ' A rectangle of non-zero width returned by the part's mouseDown means the
                        ' value was hit. The value then rises by Incr, or by incrDb for a link.
                        re = vRLC(i)(j).mouseDown(Me, e)

                        ReDim Preserve vSel([iS])
                        vSel([iS]) = vRLC(i)(j)
                        [iS] += 1

                        If re.Width <> 0 Then
                            cur_vRLC = vRLC(i)(j)

                            If cur_vRLC.tipo <> enum_RLC.link Then
                                cur_vRLC.value += cur_vRLC.Incr

                            Else
                                cur_vRLC.value += cur_vRLC.incrDb
                            End If


                            ' Every link whose dialog refers to this part through id_RLC_C(0) has
                            ' that dialog refreshed with the new value.
                            Dim vl() As C_RLC = C_RLC.getID_tipo(enum_RLC.link)

                            For k0 As Integer = 0 To vl.Length - 1
                                If vl(k0).oLink.dlgLink.id_RLC_C(0) = cur_vRLC.ID Then
                                    vl(k0).oLink.dlgLink.dlgFrResonancia_Shown(Nothing, Nothing)

                                End If

                            Next
                            curRctValue = re
                            ' Only when Timer1 is idle does it start, set iMouse to 30 and call
                            ' EstablishEquations. A second press within the 300 ms changes the
                            ' value without recomputing.
                            If Timer1.Enabled = False Then
                                Timer1.Interval = 300
                                Timer1.Enabled = True
                                iMouse = 30
                                bFound = True
                                wd.EstablishEquations()
                            End If
                        Else
                            ' A hit outside the value area records the part as a candidate. The
                            ' 1x1 rectangle makes re non-empty, so the found branch below runs.
                            re = New Rectangle(1, 1, 1, 1)
                            bFound = True
                            ReDim Preserve vSelObj(k)

                            vSelObj(k) = vRLC(i)(j) : k += 1

                            cur_vRLC = vRLC(i)(j)
                        End If
                        curID = cur_vRLC.ID

                    Case "mouseup"
                        iMouse = 0
                        timerstop()
                        bFound = True
                        DSP()
                    Case "dblclick"
                        timerstop()
                        ' The event is rebuilt with scroll-adjusted coordinates and zero clicks
                        ' and delta before being passed to the part.
                        Dim m As New System.Windows.Forms.MouseEventArgs(e.Button, 0, e.X + panel1.HorizontalScroll.Value, e.Y + panel1.VerticalScroll.Value, 0)
                        vRLC(i)(j).dblClick(m, "")
                        wd.EstablishEquations()
                        bFound = True
                        Exit For
                    Case "mousemove"
                        bFound = True
                        bSearching = True
                End Select
            End If

        Next

        ' On mousedown, Ctrl adds to the selection, Shift toggles, and a plain press toggles only
        ' when vSel holds exactly one entry.
        If ev = "mousedown" AndAlso cur_vRLC IsNot Nothing Then
            If bControl Then
                cur_vRLC.bSelected = True

            ElseIf bShift Then
                cur_vRLC.bSelected = Not cur_vRLC.bSelected
            Else
                If vSel.Length = 1 Then cur_vRLC.bSelected = Not cur_vRLC.bSelected
            End If
        End If


        ' When nothing was hit and the point is on no resonance panel or label, every selection is
        ' cleared. These two tests use e.Location without scroll offsets.
        If bFound = False OrElse re = Nothing Then
            i = C_Resonance_Panel.enRect(e.Location)
            If i = -1 Then
                i = C_Label.enRect(e.Location)
                If i = -1 Then
                    C_RLC.deselectAll(vRLC(curCirc))
                    C_Resonance_Panel.deselectAll()
                    C_Label.deselectAll()
                End If
            End If
        Else

            If k = 1 Then
                cur_vRLC = vSelObj(0)
            ElseIf k > 1 Then

                ' With several candidates, the one whose nearer end point lies closest to the
                ' scrolled mouse point is chosen. The 999 start value means that if every distance
                ' is 999 or more, the first candidate is taken.
                Dim iNearest As Integer = 999, dist1, dist2 As Integer
                Dim jNearest As Integer
                For i = 0 To k - 1
                    dist1 = C_Pt.dist(posMouse + CType(scroll, Size), vSelObj(i).location + CType(vSelObj(i).ptLinea(0), Size))
                    dist2 = C_Pt.dist(posMouse + CType(scroll, Size), vSelObj(i).location + CType(vSelObj(i).ptLinea(1), Size))
                    If dist1 < iNearest Then iNearest = dist1 : jNearest = i
                    If dist2 < iNearest Then iNearest = dist2 : jNearest = i
                Next

                cur_vRLC = vSelObj(jNearest) : vSelObj(jNearest).bSelected = True
            End If
            ' The chosen part gets bDrawOnlyValue set.
            cur_vRLC.bDrawOnlyValue = True
        End If

        ' The hand cursor shows only when a mousemove event is over a part.
        If bSearching Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Arrow
        End If

        Return bFound
    End Function

    ''' <summary>
    ''' The first tick stops the timer, so Timer1 acts as a single 300 ms delay after a value
    ''' change. If Stop throws, timerstop also resets timerAcum.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            Timer1.Stop()
        Catch ex As Exception
            timerstop()
            Exit Sub
        End Try
    End Sub

    Public Sub timerstop()
        Timer1.Stop()
        timerAcum = 0
    End Sub

    ''' <summary>
    ''' Left empty so the default background erase never runs; the grid is drawn by PintaBackground
    ''' instead.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)

    End Sub

    ''' <summary>
    ''' Redraws the grid only under parts whose rectangle meets the clip rectangle. The matching
    ''' indexes are collected first, then each is drawn with the bitmap C_Rejilla.getGridBmp returns
    ''' for that rectangle, placed at the part's location. An empty circuit array draws nothing.
    ''' </summary>
    Public Sub PintaBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        If fz Then Exit Sub
        fz = True
        If vRLC.Length <> 0 Then
            Dim c As Integer = curCirc
            If vRLC(c).Length <> 0 Then
                Dim i As Integer
                Dim vI(-1) As Integer
                For i = 0 To vRLC(c).Length - 1
                    If e.ClipRectangle.IntersectsWith(vRLC(c)(i).rctPinta(False, Nothing)) Then ReDim Preserve vI(vI.Length) : vI(vI.Length - 1) = i
                Next
                For i = 0 To vI.Length - 1
                    e.Graphics.DrawImage(C_Rejilla.getGridBmp(vRLC(c)(vI(i)).rctPinta(False, Nothing)), vRLC(c)(vI(i)).location)
                Next
            End If
        End If
        '______________
        fz = False
    End Sub
End Class   'End of Form

End Namespace
