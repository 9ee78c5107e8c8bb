' Draws the current circuit and turns mouse gestures on it into edits; it also turns a circuit
' into text and parses that text back. The paint path (pinta) draws wires and nodes, components,
' frequency panels, labels and optional node numbers, shifting each by the shared scroll offset.
' The mouse handlers share a mode code in iMouse: MouseDown sets it (20 vertex, 50 rubber band,
' 300+index frequency panel, 600+index label), MouseMove drags or extends according to it, and
' MouseUp finishes the gesture, calls guardaEstado and sets it back to 0. Click handles placement
' (mode 6), wiring (mode 7) and plain clicks, and leaves -6 so that the following MouseUp only
' resets. aStrCircuitRLC and parseCircuitRLC share a text format whose sections are separated by
' lines holding "|||".
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports WinDipoles.Windipoles

Namespace WinDipoles
Public Class C_Panel
    Inherits Panel

    Public Shared curVrlc As C_RLC
    ''' <summary>
    ''' Set from Windipoles.wd on the first paint and reused by the mouse handlers.
    ''' </summary>
    Private wd As Windipoles
    ''' <summary>
    ''' Last mouse position used for dragging frequency panels and labels. MouseDown sets it, and
    ''' each MouseMove sets it again after applying the delta.
    ''' </summary>
    Private posMouseRes As Point
    ''' <summary>
    ''' A 10x10 transparent child control. When bMoveBounds is set, pinta moves it just past the
    ''' drawn extent, so AutoScroll's scrollable area (sized from child controls) covers the whole
    ''' drawing.
    ''' </summary>
    Public Shared transppanel As New Panel
    Private posFr As Point
    Public Shared posMouse As Point
    Public Shared posMouseOld As Point
    Public Shared posMouseMove As Point
    ''' <summary>
    ''' Start and end corners of the selection rectangle while iMouse is 50. While the two corners
    ''' are equal, the band has not been dragged yet. MouseUp resets both to the origin.
    ''' </summary>
    Public Shared ptRubberBand(0 To 1) As Point
    ''' <summary>
    ''' Snapshot of the selected components taken during a left drag, which MouseUp snaps to the
    ''' grid. It starts empty, so the snapping loop does nothing until a drag has happened.
    ''' </summary>
    Private vSelMouseUp(-1) As C_RLC

    ''' <summary>
    ''' Win32 call used by the scroll handler to freeze and unfreeze redrawing of this window;
    ''' IntPtr.Zero unlocks it.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="LockWindowUpdate")>
    Private Shared Function LockWindowUpdate(ByVal hWnd As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Sets up user-drawn, double-buffered painting over the grid background image, fills the
    ''' parent, enables scrolling, and adds the shared transparent bounds marker as a child.
    ''' </summary>
    Public Sub New()
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.CacheText, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)

        BackgroundImage = My.Resources.Resource1.rejilla
        Dock = DockStyle.Fill
        BorderStyle = BorderStyle.None
        transppanel.Width = 10
        transppanel.Height = 10
        transppanel.BackColor = Color.Transparent
        AutoScroll = True
        Controls.Add(transppanel)
        Name = "Panel1"
    End Sub
    Private Sub C_Panel_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        pinta(sender, e, False, False)
    End Sub
    ''' <summary>
    ''' Draws the current circuit into e.Graphics, which may be the screen or, from MouseUp, an
    ''' offscreen bitmap. bMoveBounds also moves transppanel to the returned extent. The static
    ''' bPainting flag makes a nested call return at once instead of drawing twice.
    ''' </summary>
    Public Sub pinta(sender As Object, e As PaintEventArgs, bPrint As Boolean, bMoveBounds As Boolean)
        Static last As New TimeSpan(0)
        Static bPainting As Boolean
        Dim bConsole As Boolean
        If bPainting Then Return
        Try
            If New TimeSpan(Now.Ticks - last.Ticks).TotalMilliseconds < 200 Then bConsole = True

            bPainting = True
            ' Called before vPt is read below.
            C_Pt.recrearC_Pt()
            If wd Is Nothing Then wd = Windipoles.wd
            Dim curC As Integer
            Dim f As Integer
            Dim state As GraphicsState = e.Graphics.Save()
            Dim ptf As Point
            ' With no circuits, or no components in the current one, nothing is drawn, not even
            ' frames or labels. The jump skips updating last but still focuses the tab control.
            If vRLC.Length = 0 Then GoTo L0
            curC = curCirc
            If vRLC(curC).Length = 0 Then GoTo L0
            state = e.Graphics.Save()
            ' C_Pt.pinta draws the connections and returns a point that, after a 40 px margin is
            ' added, becomes the bounds marker's position.
            ptf = C_Pt.pinta(Me, e.Graphics, vRLC(curCirc), vPt(curCirc))
            e.Graphics.Restore(state)

            ' The cast throws if the parent is not a SplitterPanel. The empty Catch below then
            ' ends this paint silently.
            Dim pnt As SplitterPanel = Parent

            ' Mode 7 previews the wire being drawn between the snapped points set by the click and
            ' move handlers. Modes 50 to 59 draw the half-transparent rubber band shifted by the
            ' scroll offset.
            If iMouse = 7 Then
                state = e.Graphics.Save()
                e.Graphics.DrawLine(Pens.Black, lnLeftPt, lnrightPt)
                e.Graphics.Restore(state)
            ElseIf iMouse >= 50 AndAlso iMouse < 60 Then
                state = e.Graphics.Save()
                e.Graphics.TranslateTransform(Windipoles.scroll.X, Windipoles.scroll.Y)
                Dim rct As Rectangle : rct = C_Pt.normalizedRct(ptRubberBand(0), ptRubberBand(1))
                Dim ppt As New Pen(Color.FromArgb(128, 128, 128, 128), 3)
                e.Graphics.DrawRectangle(ppt, rct)
                ppt.Dispose()
                e.Graphics.Restore(state)
            End If

            ' Each component is drawn at the origin of a transform moved to its location minus
            ' scroll. The clip rectangle is moved by +scroll into content coordinates so it can be
            ' tested against rctPinta, and only components that touch the invalidated area are
            ' drawn. Example: with scroll (100,0), a clip at (0,0,50,50) is tested as
            ' (100,0,50,50).
            For f = 0 To vRLC(curCirc).Length - 1
                ' Restoring before each save keeps the translations from adding up from one
                ' component to the next.
                e.Graphics.Restore(state)
                state = e.Graphics.Save()
                Dim ptD As Point = vRLC(curC)(f).location
                e.Graphics.TranslateTransform(ptD.X - Windipoles.scroll.X, ptD.Y - Windipoles.scroll.Y)
                Dim rct = vRLC(curC)(f).rctPinta(False, pnt)
                Dim clipRect As New Rectangle(e.ClipRectangle.Location, e.ClipRectangle.Size)
                clipRect.X += Windipoles.scroll.X
                clipRect.Y += Windipoles.scroll.Y
                If clipRect.IntersectsWith(rct) Then
                    vRLC(curC)(f).pinta(e, New Point(0, 0), 0, 0, bPrint, False)
                End If
            Next

            e.Graphics.Restore(state)
            state = e.Graphics.Save()
            ' Frames and labels are drawn in content coordinates shifted by -scroll. Null arrays,
            ' out-of-range circuit indexes and null entries are skipped.
            e.Graphics.TranslateTransform(-Windipoles.scroll.X, -Windipoles.scroll.Y)

            curC = curCirc
            If vFr IsNot Nothing AndAlso curC < vFr.Length AndAlso vFr(curC) IsNot Nothing Then
                For f = 0 To vFr(curC).Length - 1
                    If vFr(curC)(f) IsNot Nothing Then vFr(curC)(f).pinta(e.Graphics)
                Next
            End If
            If vLb IsNot Nothing AndAlso curC < vLb.Length AndAlso vLb(curC) IsNot Nothing Then
                For f = 0 To vLb(curC).Length - 1
                    If vLb(curC)(f) IsNot Nothing Then vLb(curC)(f).pinta(e.Graphics)
                Next
            End If
            ptf.X += 40
            e.Graphics.Restore(state)

            ' Writes each node's index in blue, just left of and above its point, with the text
            ' measured to at most 35 px wide.
            If bPintaNodos Then


                state = e.Graphics.Save()
                e.Graphics.TranslateTransform(-Windipoles.scroll.X, -Windipoles.scroll.Y)
                For j As Integer = 0 To vPt(curC).Length - 1
                    Dim font As New Font("Arial", 12)
                    Dim sz As SizeF = e.Graphics.MeasureString(j.ToString, font, 35)
                    e.Graphics.DrawString(j.ToString, font, Brushes.RoyalBlue, vPt(curC)(j).pt.X + 3 - sz.Width, vPt(curC)(j).pt.Y - sz.Height + 2)
                    font.Dispose()
                Next j
            End If

            ' Only callers that pass bMoveBounds (MouseUp) move the marker, so an ordinary repaint
            ' never changes the scroll area.
            If bMoveBounds Then transppanel.Location = ptf

            ' Updated only after a full paint, not on the empty-circuit jump.
            last = New TimeSpan(Now.Ticks)
L0:
            ' Every paint that reaches this point gives keyboard focus to the tab control.
            wd.TabControl1.Focus()

        Catch ex As Exception
        Finally
            ' Cleared on every exit, including after a swallowed exception, so later paints are
            ' not blocked.
            bPainting = False
        End Try
    End Sub
    Private Sub meMouseClick(sender As Object, e As MouseEventArgs) Handles Me.MouseClick
        Dim pnt As SplitterPanel = Parent
        Try
            Dim i As Integer
            ' Placement mode. With no pending component, the first click instead starts a wire:
            ' mode 7, with the left end snapped to the grid.
            If iMouse = 6 Then
                If cur_vRLC Is Nothing Then
                    iMouse = 7
                    lnLeftPt = C_Pt.ptNearest2Grid(e.Location)

                    Return
                End If

                ' Moves the pending component to the last mouse position before it is appended to
                ' the current circuit.
                cur_vRLC.moveTo(posMouse, False, True)
                Dim str As String = ""
                ' Caption for the undo entry. The s2p group is told apart by tipo2; any type not
                ' listed leaves the caption as just "Added ".
                Select Case cur_vRLC.tipo
                    Case enum_RLC.R
                        str = "R"
                    Case enum_RLC.L
                        str = "L"
                    Case enum_RLC.C
                        str = "C"
                    Case enum_RLC.text
                        str = "Text"
                    Case enum_RLC.oblicuo
                        str = "Wire"
                    Case enum_RLC.ground
                        str = "Gnd"
                    Case enum_RLC.s2p

                        Select Case cur_vRLC.tipo2
                            Case enum_RLC.s2p
                                str = "s2p"
                            Case enum_RLC.transformer
                                str = "Transf."
                            Case enum_RLC.s3p
                                str = "s3p"
                            Case enum_RLC.s4p
                                str = "s4p"
                        End Select
                End Select

                ' If no circuit exists yet, circuit 0 is created with an empty component list.
                If vRLC.Length = 0 Then
                    ReDim vRLC(0)
                    ReDim vRLC(0)(-1)
                End If
                ' Grows the list by one and appends: with 3 components, i1 is 3 and the array
                ' becomes length 4.
                Dim i1 As Integer = vRLC(curCirc).Length
                ReDim Preserve vRLC(curCirc)(i1)
                vRLC(curCirc)(i1) = cur_vRLC
                state(curCirc).guardaEstado("Added " & str, False)
                vRLC(curCirc)(i1).bSelected = True
                ' -6 tells the MouseUp that follows this click to reset the mode and return, so
                ' the new component stays selected instead of being deselected.
                iMouse = -6
                'When an RLC is added with the mouse

                panel1.Invalidate()

            ElseIf iMouse = 7 Then
                ' Second click of a wire: both screen endpoints are moved into content coordinates
                ' by adding the scroll offset before the oblique wire is created.
                Dim pts2() As Point = {Windipoles.scroll, Windipoles.scroll}
                pts2(0) += CType(lnLeftPt, Size)
                pts2(1) += CType(lnrightPt, Size)
                cur_vRLC = Windipoles.nouRLC(pts2, enum_RLC.oblicuo, True, False, False, enum_RLC.empty, True, False, -1)
                state(curCirc).guardaEstado("New wire", False)
                Adjust2Grid()
                iMouse = 0
            ElseIf iMouse = 0 Then
                ' A plain click snaps all components to the grid. It repaints only when mouseEv
                ' does not report the click as handled.
                Adjust2Grid()
                iMouse = 0
                If Windipoles.mouseEv(e, "mouseclick") Then Return
                Invalidate()
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Snaps each unblocked component of the current circuit so that its first line point (location
    ''' + ptLinea(0)) lies on the grid. A snapped result of (0,0) is treated as no move, because
    ''' both coordinates are tested as Booleans.
    ''' </summary>
    Public Sub Adjust2Grid()
        Dim i As Integer
        Dim vRLC1() As C_RLC = vRLC(curCirc)
        For i = 0 To vRLC1.Length - 1

            If vRLC1(i).bBlocked Then Continue For
            Dim pt As Point = C_Pt.ptNearest2Grid(vRLC1(i).location + CType(vRLC1(i).ptLinea(0), Size))
            If pt.X OrElse pt.Y Then vRLC1(i).moveTo(pt, False, True)
        Next
    End Sub
    Private Sub me_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles Me.MouseDoubleClick
        ' Frequency panels are hit first: the panel gets the double click and component and label
        ' selections are cleared. Otherwise the event goes to mouseEv and then to any label under
        ' the cursor.
        Dim f As Integer = C_Resonance_Panel.enRect(e.Location)
        If f > -1 Then
            Dim rf As C_Resonance_Panel = vFr(curCirc)(f)
            rf.dblClick(True, Nothing)
            C_RLC.deselectAll(vRLC(curCirc))

            C_Label.deselectAll()
        Else
            If Windipoles.mouseEv(e, "dblclick") Then
            End If

            f = C_Label.enRect(e.Location)
            If f > -1 Then
                vLb(curCirc)(f).DblClick()
            End If
        End If

    End Sub
    Private Sub me_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' Timers stop and layout of panelA and panelB is suspended for the whole gesture; MouseUp
        ' resumes the layout.
        wd.Timer1.Stop()
        wd.Timer2.Stop()
        panelA.SuspendLayout()
        panelB.SuspendLayout()
        Dim resizedRect As Boolean
        Dim i As Integer
        incrMouse = New Point(0, 0)
        Windipoles.posMouse = e.Location
        posMouseTimer = e.Location
        posMouseMove = e.Location
        posMouseOld = New Point(CType(e.Location, Size))
        posMouseRes = e.Location
        Dim scrollL As New Point(CType(Windipoles.scroll, Size))
        ' ptf is in content coordinates (mouse plus scroll). locMouse below is the mouse minus
        ' scroll, snapped to the grid.
        Dim ptf As Point = e.Location + CType(scrollL, Size)
        If e.Button = MouseButtons.Left Then
            ' While placing or drawing a wire, a left press is left to the click handler.
            If iMouse >= 6 AndAlso iMouse <= 8 Then Return
            Cursor.Current = Cursors.Hand
            ptf = C_Pt.ptNearest2Grid(ptf)
            locMouse = e.Location - CType(scrollL, Size)
            locMouse = C_Pt.ptNearest2Grid(locMouse)
            Dim j As Integer = C_Resonance_Panel.enRect(e.Location)
            resizedRect = False

            ' A frequency panel hit sets mode 300+index. Shift toggles its selection; otherwise it
            ' becomes selected.
            If j > -1 Then
                posFr = New Point(CType(vFr(curCirc)(j).Location, Size))
                iMouse = j + 300
                If bShift Then
                    vFr(curCirc)(j).bSelected = Not vFr(curCirc)(j).bSelected
                Else
                    vFr(curCirc)(j).bSelected = True
                End If

                Invalidate()
                Focus()
                resizedRect = True
            End If
            ' Labels are tested after frequency panels, so when both are hit the label's 600+index
            ' mode wins.
            j = C_Label.enRect(e.Location)
            If j > -1 Then
                iMouse = j + 600
                If bShift Then
                    vLb(curCirc)(j).bSelected = Not vLb(curCirc)(j).bSelected
                Else
                    vLb(curCirc)(j).bSelected = True
                End If

                Invalidate()
                Focus()
                resizedRect = True
            End If
            If resizedRect Then
            End If
            ' A press on a wire node starts a vertex move (mode 20) and clears component
            ' selection. If getVertex finds no vertex, the mode goes back to 0.
            If C_Pt.is_vPt(ptf, vRLC(curCirc), vPt(curCirc), True) Then
                iMouse = 20
                posVertex = ptf
                C_RLC.deselectAll(vRLC(curCirc))
                iVertex = C_Pt.getVertex(posVertex, posVertex, vRLC(curCirc), vPt(curCirc))
                If iVertex < 0 Then
                    iMouse = 0
                End If
                Return
            End If
            ptf.X -= Windipoles.scroll.X
            ptf.Y -= Windipoles.scroll.Y
            ' A frequency panel or label press ends here, so no rubber band starts and mouseEv is
            ' not called.
            If resizedRect Then Return
            If (Windipoles.mouseEv(e, "mousedown") = True) Then
                Windipoles.DSP()
                Focus()
                Return
            End If

            ' Nothing else took the press, so a rubber band starts with both corners at the
            ' snapped press point.
            Invalidate()
            iMouse = 50
            ptRubberBand(0) = New Point(CType(locMouse, Size))
            ptRubberBand(1) = New Point(CType(locMouse, Size))
        ElseIf e.Button = MouseButtons.Right Then
            Dim pts As Point = e.Location + CType(New Point(0, 0), Size)
            Dim lblStr As Integer = C_Label.enRect(e.Location)
            ' The label menu's position is taken from the screen mouse position relative to the
            ' label and the split container, and moved up by half the menu height so it is centred
            ' vertically on the cursor.
            If lblStr > -1 Then
                Cursor = Cursors.Default
                Dim lbl As C_Label = vLb(curCirc)(lblStr)
                ptf = New Point(CType(MousePosition, Size))
                ptf.X = CInt(ptf.X - (lbl.Location.X - Windipoles.SplitContainer1.Location.X))
                ptf.Y = CInt(ptf.Y - (lbl.Location.Y - Windipoles.SplitContainer1.Location.Y))
                ptf.Y = CInt(ptf.Y - Windipoles.wd.C_label_Context.Height / 2)
                Windipoles.wd.C_label_Context.Show(vLb(curCirc)(lblStr), ptf.X, ptf.Y)
                ultObj = lbl
                Return
            End If
            If cur_vRLC Is Nothing Then
                Windipoles.mouseEv(e, "mousedown")
            End If
            Dim curRct As C_RLC = cur_vRLC
            Dim rct As New Rectangle(ptf.X, ptf.Y, 3, 3)

            Dim j As Integer = curCirc
            Dim cero As Integer, RLC As C_RLC = Nothing
            ' Finds the first component whose painted rectangle holds the content point. Source
            ' and load components do not become cur_vRLC here. If none is hit, the loop ends with
            ' cero equal to the length and RLC is set back to Nothing.
            For cero = 0 To vRLC(j).Length - 1
                RLC = vRLC(j)(cero)
                If RLC.rctPinta(False, Nothing).Contains(ptf) Then
                    If RLC.group = enum_groupRLC.source OrElse RLC.group = enum_groupRLC.load Then
                        rct.X = RLC.location.X
                    Else
                        cur_vRLC = RLC
                    End If

                    Exit For
                End If
            Next
            If cero >= vRLC(j).Length Then RLC = Nothing

            ' Items disabled by an earlier right click are enabled again before each menu is
            ' shown.
            wd.RLC_contextmenu.Items(0).Enabled = True

            Dim mnu0 As ToolStripMenuItem = wd.RLC_contextmenu.Items(0)
            For Each mnui As ToolStripMenuItem In mnu0.DropDownItems
                mnui.Enabled = True
            Next
            If RLC IsNot Nothing Then
                If (RLC.group = enum_groupRLC.source OrElse RLC.group = enum_groupRLC.load) Then


                    ' Capacitor or inductor source/load: submenu items 0 and 1 are disabled, plus
                    ' item 3 for C or item 2 for L. Any other source/load type disables the whole
                    ' first item.
                    If RLC.tipo = enum_RLC.C OrElse RLC.tipo = enum_RLC.L Then
                        cur_vRLC = RLC
                        mnu0.DropDownItems(0).Enabled = False
                        mnu0.DropDownItems(1).Enabled = False

                        If RLC.tipo = enum_RLC.C Then
                            mnu0.DropDownItems(3).Enabled = False
                        Else
                            mnu0.DropDownItems(2).Enabled = False
                        End If


                        wd.RLC_contextmenu.Show(panel1, pts)
                    Else
                        cur_vRLC = RLC
                        wd.RLC_contextmenu.Items(0).Enabled = False
                        wd.RLC_contextmenu.Show(panel1, pts)
                    End If
                Else

                    If cero >= vRLC(j).Length Then
                        wd.Panel1_contextMenu.Show(panel1, pts)

                    Else
                        wd.RLC_contextmenu.Show(panel1, pts)
                    End If

                End If
            Else
                ' A right click on empty space shows the panel menu instead of the component menu.
                wd.Panel1_contextMenu.Show(panel1, pts)
            End If

            curRct = Nothing
        End If
        Focus()
    End Sub
    Private Sub me_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        Dim zeroMouse As Point
        Cursor.Current = Cursors.Cross
        Static ultcursor As New Point(0, 0)
        Dim pnt As SplitterPanel = Parent
        Try

            posMouse = e.Location
            ' Adds the old position minus the new one, so moving right or down gives negative
            ' values. From (100,100) to (110,105) this adds (-10,-5) to incrMouse.
            incrMouse = New Point(-e.Location.X + posMouseMove.X, -e.Location.Y + posMouseMove.Y) + CType(incrMouse, Size)
            posMouseTimer = MousePosition
            ' While drawing a wire, only the snapped right end follows the mouse.
            If iMouse = 7 Then
                lnrightPt = New Point(CType(e.Location, Size))
                lnrightPt = C_Pt.ptNearest2Grid(lnrightPt)
                Invalidate()
                Focus()
                GoTo L0
            End If


            If iMouse > 0 Then
                iMouse = iMouse
            End If

            'Se produce al pulsar en un objeto circuito sin soltar
            If e.Button = MouseButtons.Left Then
                Dim i As Integer, changedPos As Boolean
                'Freq move
                changedPos = False



                ' Moves every selected frequency panel and label by the delta since the last move.
                ' A move that would put the left or top edge at 0 or less is dropped for that
                ' item.
                For i = 0 To vFr(curCirc).Length - 1
                    If vFr(curCirc)(i) Is Nothing Then Continue For
                    If vFr(curCirc)(i).bSelected = False Then Continue For
                    Dim incr1 As Point = e.Location - CType(posMouseRes, Size)
                    Dim p1 As New Point(CType(vFr(curCirc)(i).Location, Size) + CType(incr1, Size))
                    If p1.X > 0 AndAlso p1.Y > 0 Then vFr(curCirc)(i).Location = p1
                    changedPos = True
                Next
                For i = 0 To vLb(curCirc).Length - 1
                    If vLb(curCirc)(i) Is Nothing Then Continue For
                    If vLb(curCirc)(i).bSelected = False Then Continue For
                    Dim incr1 As Point = e.Location - CType(posMouseRes, Size)
                    Dim p1 As New Point(CType(vLb(curCirc)(i).Location, Size) + CType(incr1, Size))
                    If p1.X > 0 AndAlso p1.Y > 0 Then vLb(curCirc)(i).Location = p1
                    changedPos = True
                Next
                If changedPos Then panel1.Refresh()
                posMouseRes = e.Location
                ' A copy of the event in content coordinates, used for the vertex move.
                Dim eR As New MouseEventArgs(e.Button, e.Clicks, e.Location.X + Windipoles.scroll.X, e.Location.Y + Windipoles.scroll.Y, e.Delta)
                ' In mode 30 the press is passed to the component, and a result with non-zero
                ' width ends the move here.
                If iMouse = 30 AndAlso cur_vRLC IsNot Nothing Then
                    Dim rc As Rectangle = cur_vRLC.mouseDown(Windipoles.wd, e)
                    Focus()

                    If rc.Width Then Return
                End If

                ' Vertex moves ignore ground components and stop while bGrfBlock is set after
                ' dspGrfBlocked.
                If cur_vRLC IsNot Nothing AndAlso iMouse = 20 Then
                    If cur_vRLC.tipo = enum_RLC.ground Then Exit Sub

                    Windipoles.dspGrfBlocked()
                    If bGrfBlock Then Return

                    Windipoles.mouseEv(eR, "mousemovevertex")
                    Return
                Else
                    If iMouse = 50 Then
                        Windipoles.dspGrfBlocked()
                        If bGrfBlock Then Focus() : Return
                        ' On the first move of a new band (corners still equal), every selection
                        ' is cleared, so the band replaces the old selection.
                        If ptRubberBand(0).X = ptRubberBand(1).X AndAlso ptRubberBand(0).Y = ptRubberBand(1).Y Then
                            C_RLC.deselectAll(vRLC(curCirc))
                            C_Label.deselectAll()
                            C_Resonance_Panel.deselectAll()
                        End If
                        ' The end corner is stored as mouse minus scroll, the same space as the
                        ' start corner taken from locMouse.
                        ptRubberBand(1) = New Point(CType(e.Location, Size))
                        ptRubberBand(1).X -= HorizontalScroll.Value
                        ptRubberBand(1).Y -= VerticalScroll.Value
                        Invalidate()
                        Focus()
                        Return
                    End If
                End If
            End If

            ' Dragging the selected components. Moves below 4 px on both axes only build up in
            ' incrMouse, so small jitter does not move anything.
            If e.Button = MouseButtons.Left Then
                Windipoles.dspGrfBlocked()
                If bGrfBlock Then Focus() : Return
                Dim lst As C_RLC() : lst = C_RLC.vSelected(vRLC(curCirc))
                ReDim vSelMouseUp(lst.Length - 1)
                Array.Copy(lst, vSelMouseUp, lst.Length)
                Static sum As New Point(0, 0)
                If Math.Abs(incrMouse.X) < 4 AndAlso Math.Abs(incrMouse.Y) < 4 Then GoTo L0
                ' sum is reset after each use, so in practice it equals incrMouse. Ordinary
                ' components move by it; sources and loads are shifted by its negation instead.
                ' Example: incrMouse (-5,0) gives incrPos((-5,0)) and desplazar(5,0).
                sum += CType(incrMouse, Size)
                Dim soloSrc As Boolean, soloLoad As Boolean
                Dim hasSrc As C_RLC = Nothing
                Dim hasLoad As C_RLC = Nothing
                For i As Integer = 0 To lst.Length - 1
                    cur_vRLC = lst(i)

                    If cur_vRLC.group = enum_groupRLC.load Then
                        soloLoad = True
                        hasLoad = cur_vRLC
                    ElseIf cur_vRLC.group = enum_groupRLC.source Then
                        hasSrc = cur_vRLC
                        soloSrc = True
                    Else

                        cur_vRLC.incrPos(sum)
                    End If
                    ' Mode 200 marks a finished drag for MouseUp. It is set only when at least one
                    ' component is selected.
                    iMouse = 200
                Next
                If soloLoad Then desplazarRLC_load2(-sum.X, -sum.Y)
                If soloSrc Then desplazarRLC_src2(-sum.X, -sum.Y)
                sum = New Point(0, 0)
                incrMouse = New Point(0, 0)
                If lst.Length Then Invalidate()
                Focus()
                GoTo L0
            End If
            ' Mode 1 ends as soon as the mouse moves without the left button.
            If iMouse = 1 Then
                If e.Button = MouseButtons.Left Then
                Else
                    iMouse = 0
                End If

            End If

            If iMouse = 5 Then
            End If
            Focus()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
            ' Runs on every path through the Try, including Returns and the jumps to L0, so each
            ' move repaints at once.
            Refresh()
        End Try
L0:
        ' Stored for the next move's increment.
        posMouseMove = e.Location + CType(New Point(0, 0), Size)
        Windipoles.posMouse = e.Location
    End Sub
    Private Sub me_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        Try
            Windipoles.wd.Timer1.Stop()

            panelA.ResumeLayout()
            panelB.ResumeLayout()

            If iMouse = -6 Then
                iMouse = 0
                Return
            End If
            ' A plain mouse-up (no Shift or Control) clears every selection before the mode is
            ' handled.
            If bShift = False AndAlso bControl = False Then
                C_RLC.deselectAll(vRLC(curCirc))
                C_Resonance_Panel.deselectAll()
                C_Label.deselectAll()
            ElseIf bShift Then
            End If

            bShift = False
            incrMouse = New Point(0, 0)

            ' Mode 30 returns here, without grid snapping and without resetting the mode.
            If iMouse = 30 Then Return
            ' Ends a frequency panel or label drag with an undo entry, then goes straight to grid
            ' snapping.
            If iMouse >= 300 AndAlso iMouse < 400 Then
                iMouse = 0
                state(curCirc).guardaEstado("Move Freq.", False)
                GoTo L0
            End If
            If iMouse >= 600 AndAlso iMouse < 700 Then
                iMouse = 0
                state(curCirc).guardaEstado("Move label", False)
                GoTo L0
            End If
            ' With nothing selected, the release goes to mouseEv. If mouseEv does not handle it,
            ' the handler returns without repainting or snapping.
            If iMouse = 0 Then
                Dim lst As C_RLC() : lst = C_RLC.vSelected(vRLC(curCirc))
                If lst.Length = 0 Then
                    If Windipoles.mouseEv(e, "mouseup") Then GoTo L0
                    Return
                End If
            ElseIf iMouse = 20 Then
                ' The dropped vertex position is snapped in content coordinates before the move is
                ' applied.
                Windipoles.posMouse = C_Pt.ptNearest2Grid(e.Location + CType(Windipoles.scroll, Size))
                C_Pt.moveVertex(Me, iVertex, posVertex, Windipoles.posMouse, vRLC(curCirc), vPt(curCirc))
                iMouse = 0
                state(curCirc).guardaEstado("Move node", False)

                GoTo L0
            ElseIf iMouse = 50 Then
                ' Both corners were stored as mouse minus scroll, so adding twice the scroll
                ' values gives content coordinates. Example: with vertical scroll 50, a drag from
                ' (10,10) to (60,40) is stored as (10,-40) to (60,-10), and becomes y from 60 to
                ' 90 after the +100.
                If ptRubberBand(0).X <> ptRubberBand(1).X OrElse ptRubberBand(0).Y <> ptRubberBand(1).Y Then
                    Dim rct As Rectangle : rct = C_Pt.normalizedRct(ptRubberBand(0), ptRubberBand(1))
                    rct.X += 2 * HorizontalScroll.Value
                    rct.Y += 2 * VerticalScroll.Value
                    C_Label.selectInsideRectangle(rct)
                    C_Resonance_Panel.selectInsideRectangle(rct)
                    C_RLC.selectInsideRectangle(rct)
                    ptRubberBand(0) = New Point(0, 0)
                    ptRubberBand(1) = New Point(0, 0)
                    iMouse = 0
                    GoTo L0
                Else

                    ptRubberBand(0) = New Point(0, 0)
                    ptRubberBand(1) = New Point(0, 0)
                    iMouse = 0
                End If

            ElseIf iMouse = 200 Then
                iMouse = 0
            End If
            If iMouse Then
            End If


            ' Repaints into a throwaway bitmap with bMoveBounds set. The only lasting effect is
            ' that transppanel moves, which updates the scroll area to fit the edited drawing.
            Dim ancho As Integer, alto As Integer
            ancho = Me.Width
            alto = Me.Height
            Dim objbmp As New Bitmap(ancho, alto)
            Dim objgr As Graphics = Graphics.FromImage(objbmp)
            objgr.Clear(Color.White)
            Dim rct1 As New Rectangle(0, 0, ancho, alto)

            Dim paintArgs As New PaintEventArgs(objgr, rct1)
            pinta(Nothing, paintArgs, False, True)
            objgr.Dispose()
            objbmp.Dispose()

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally

        End Try
L0:
        Try
            ' Snaps each component captured during the drag so its first line point is on the
            ' grid. Oblique wires also snap their second point.
            If (vSelMouseUp.Length) Then
                For i As Integer = 0 To vSelMouseUp.Length - 1
                    vSelMouseUp(i).moveTo(C_Pt.ptNearest2Grid(vSelMouseUp(i).location + CType(vSelMouseUp(i).ptLinea(0), Size)), False, True)
                    If vSelMouseUp(i).tipo = enum_RLC.oblicuo Then
                        vSelMouseUp(i).ptLinea(1) = C_Pt.ptNearest2Grid(vSelMouseUp(i).ptLinea(1))
                    End If
                Next
            End If
            bShift = False
            bControl = False
        Catch ex As Exception
        End Try

    End Sub
    Private Sub panel1_Scroll(ByVal sender As Object, ByVal se As ScrollEventArgs) Handles Me.Scroll
        ' Redrawing is frozen when a scroll starts, and unfrozen just long enough for a
        ' synchronous refresh on each thumb step. Any other scroll type unfreezes and invalidates.
        If CBool(se.Type = ScrollEventType.First) Then
            LockWindowUpdate(Handle)
        ElseIf CBool(se.Type = ScrollEventType.ThumbTrack) OrElse CBool(se.Type = ScrollEventType.ThumbPosition) Then
            LockWindowUpdate(IntPtr.Zero)
            Refresh()
            LockWindowUpdate(Handle)
        Else
            LockWindowUpdate(IntPtr.Zero)
            Invalidate()

        End If
    End Sub
    Delegate Sub invalidaDel(rct As Rectangle)
    ''' <summary>
    ''' Can be called from any thread; off the UI thread it re-invokes itself through Invoke so
    ''' Invalidate runs on the control's thread.
    ''' </summary>
    Public Sub invalida(rct As Rectangle)
        If InvokeRequired Then
            Dim inv As New invalidaDel(AddressOf invalida)
            Invoke(inv, rct)
        Else
            Invalidate(rct)
        End If
    End Sub

    ''' <summary>
    ''' Writes one circuit as text. After a " |" header, each component is followed by a "|" line.
    ''' The extras, frequency panels, labels and markers then follow, each section separated by a
    ''' "|||" line. Labels are read from Windipoles.vLb(curCirc).
    ''' </summary>
    Public Shared Function aStrCircuitRLC(vrlc() As C_RLC, vExtras As C_extrasCircuito, vFrRes() As C_Resonance_Panel, vLB() As C_Label) As String
        Dim str As String = ""
        str += " " & vbCrLf + "|" + vbCrLf
        Dim i As Integer
        For i = 0 To vrlc.Length - 1
            Dim strx As String
            strx = vrlc(i).aStrRLC()
            str += strx + vbCrLf & "|" + vbCrLf
        Next i
        str += vbCrLf + "|||" + vbCrLf
        str += vExtras.aStr()

        str += vbCrLf + "|||" + vbCrLf
        If vFrRes IsNot Nothing Then
            For i = 0 To vFrRes.Length - 1
                If vFrRes(i) IsNot Nothing Then
                    Dim str1 As String : str1 = vFrRes(i).aStr()
                    str += str1 + vbCrLf & "|" + vbCrLf
                End If
            Next i
        End If
        str += vbCrLf + "|||" + vbCrLf
        For i = 0 To Windipoles.vLb(curCirc).Length - 1
            Dim vlbi1 As C_Label = Windipoles.vLb(curCirc)(i)
            Dim vlbi As String = vlbi1.Text
            str += vlbi1.aStr() & "|" & vbCrLf
        Next
        str += vbCrLf + "|||" + vbCrLf
        ' Markers are written only when the current circuit has a non-empty marker list and
        ' curCirc is within pnlMrk.
        If curCirc < vMrk2.Length Then
            If vMrk2(curCirc) Is Nothing Then
            ElseIf vMrk2(curCirc).Length AndAlso curCirc < pnlMrk.Length Then
                str += C_Marker2.aStrVMarkers(curCirc)
            End If
        End If
        ' If any component ID is below 1000, every component of the current circuit gets a new ID
        ' from Now.Ticks, with a 1 ms sleep between IDs so they differ. This runs after the text
        ' is built, so the returned string keeps the old IDs.
        Dim RepetID As Boolean
        Dim k1 As Integer = curCirc
        For i = 0 To Windipoles.vRLC(k1).Length - 1
            If Windipoles.vRLC(k1)(i).ID < 1000 Then
                RepetID = True
                Exit For
            End If
        Next
        If RepetID Then
            Dim vIDnew(0 To Windipoles.vRLC(k1).Length - 1) As Long
            Dim vID(0 To vIDnew.Length - 1) As Long
            For i = 0 To Windipoles.vRLC(k1).Length - 1
                vID(i) = Windipoles.vRLC(k1)(i).ID
                vIDnew(i) = Now.Ticks
                Threading.Thread.Sleep(1)
            Next
            For i = 0 To vFr(k1).Length - 1
                Dim rf As C_Resonance_Panel
                rf = vFr(k1)(i)
                If rf Is Nothing Then Continue For
                ' Frequency panel references are moved to the new ID at the same index. IDs that
                ' are not found stay unchanged, and an ID that appears twice maps to its first
                ' match.
                For j As Integer = 0 To rf.id_RLC.Length - 1
                    Dim ID As Long = rf.id_RLC(j)
                    Dim inx As Integer : inx = Array.IndexOf(vID, ID)
                    If inx = -1 Then Continue For
                    rf.id_RLC(j) = vIDnew(inx)
                Next
            Next
            For i = 0 To Windipoles.vRLC(k1).Length - 1
                Windipoles.vRLC(k1)(i).ID = vIDnew(i)
            Next
        End If
        Return str
    End Function

    Public Shared Function parseCircuitRLC(e1 As String, panel1 As SplitterPanel) As C_Circuito_Ret
        Dim c_Ret As New C_Circuito_Ret()
        Dim x() As String
        Dim vv() As String
        Dim extras1 As C_extrasCircuito
        ' Sections are separated by "|||" lines: 0 is components, 1 extras, 2 frequency panels, 3
        ' labels, 4 markers. A missing extras section gives a default C_extrasCircuito.
        x = Split(e1, vbCrLf + "|||" + vbCrLf)
        If x.Length > 1 Then
            extras1 = C_extrasCircuito.Parse(x(1))
        Else
            extras1 = New C_extrasCircuito()
        End If

        vv = Split(x(0), vbCrLf + "|" + vbCrLf)
        Dim vrlc1(-1) As C_RLC
        Dim i As Integer
        ' The last piece is skipped because every entry is followed by a separator, which leaves a
        ' trailing piece. Blank pieces are skipped, and a numeric first piece sets C_RLC.IDG
        ' instead of making a component.
        For i = 0 To vv.Length - 2
            Try
                If vv(i) Is Nothing OrElse Trim(vv(i)).Length = 0 Then
                    Continue For
                End If

                If (i = 0 AndAlso IsNumeric(vv(0))) Then
                    C_RLC.IDG = Integer.Parse(vv(0))
                Else
                    Dim rlc1 As C_RLC : rlc1 = C_RLC.ParseRLC(vv(i))
                    rlc1.panel1 = panel1
                    ReDim Preserve vrlc1(vrlc1.Length)
                    vrlc1(vrlc1.Length - 1) = rlc1
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox("Error while parsing.")
            End Try
        Next
        Dim vFres(-1) As C_Resonance_Panel
        If x.Length > 2 AndAlso Len(x(2)) Then
            ' One Try covers the whole frequency panel section, so one bad entry drops it and
            ' every entry after it.
            Try
                vv = Split(x(2), vbCrLf & "|" + vbCrLf)
                For i = 0 To vv.Length - 2
                    Dim rf As C_Resonance_Panel : rf = C_Resonance_Panel.Parse(vv(i))
                    ReDim Preserve vFres(vFres.Length)
                    vFres(vFres.Length - 1) = rf
                Next
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox("Error while parsing.")
            End Try
        End If
        Dim vLB1(-1) As C_Label
        If x.Length > 3 AndAlso Len(x(3)) Then
            Try
                ' Labels go both into the result and straight into vLb(curCirc). The arrays are
                ' grown to index i, so an empty piece in the middle leaves a Nothing slot at its
                ' index.
                vv = Split(x(3), "|" & vbCrLf)
                For i = 0 To vv.Length - 1
                    If Len(vv(i)) Then
                        Dim lbl As C_Label : lbl = C_Label.Parse(Windipoles.panel1, vv(i))
                        ReDim Preserve vLB1(i)
                        ReDim Preserve vLb(curCirc)(i)
                        vLB1(i) = lbl
                        vLb(curCirc)(i) = lbl
                    End If
                Next
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox("Error while parsing.")
            End Try
        End If
        If x.Length > 4 AndAlso Len(x(4)) Then
            Try
                ' Markers are parsed into the shared marker state and are not part of the returned
                ' result.
                C_Marker2.ParseMarker2VectorOld(x(4))
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox("Error while parsing.")
            End Try
        Else
            ' With no marker section the current circuit gets an empty marker list; the outer array
            ' only grows, so the marker lists of later tabs stay.
            If curCirc >= vMrk2.Length Then ReDim Preserve vMrk2(curCirc)
            ReDim Preserve vMrk2(curCirc)(-1)

        End If

        ' The result holds components, extras, frequency panels and labels; IDG and the labels and
        ' markers set in the shared state are side effects.
        c_Ret.rlc = vrlc1
        c_Ret.vExtras = extras1
        c_Ret.vFres = vFres
        c_Ret.vLB = vLB1
        Return c_Ret

    End Function

    ''' <summary>
    ''' Keeps Windipoles.scroll, which every coordinate conversion in this class uses, equal to the
    ''' scrollbar positions. This runs alongside panel1_Scroll for the same event.
    ''' </summary>
    Private Sub C_Panel_Scroll(sender As Object, e As ScrollEventArgs) Handles Me.Scroll
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            Windipoles.scroll.X = e.NewValue
        Else
            Windipoles.scroll.Y = e.NewValue
        End If
        Invalidate()

    End Sub

    Private Sub C_Panel_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' When a scrollbar is hidden after a resize, its offset is reset to 0 so drawing and hit
        ' tests are no longer shifted.
        If HScroll = False Then Windipoles.scroll.X = 0
        If VScroll = False Then Windipoles.scroll.Y = 0

    End Sub
End Class
End Namespace
