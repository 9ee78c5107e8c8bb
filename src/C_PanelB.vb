' Draws the plot panel for impedance traces and hosts a floating marker readout that can be
' dragged over it. Painting draws the Zin and Zout traces of the current circuit and of any
' overlapping circuits over a cached background image. It also draws each marker and collects its
' text in txtMrk, which pnlMrk_Paint then splits and draws at pos2Mrk. The mouse handlers share
' iMouse (readout drag), selectedMrkB (hover and marker drag), posMrk and locMouse (last mouse
' positions) and bredrawPnlMrk (repaint only the readout). PnlMrkInit must set pnlMrk before the
' panel is painted or receives mouse events.
Imports WinDipoles.Windipoles

Namespace WinDipoles
''' <summary>
''' Turns on user painting with double buffering, because the panel repaints on every drag step.
''' </summary>
Public Class C_PanelB : Inherits Panel

    Public Shared curVrlc As C_RLC
	Dim wd As Windipoles
    Private WithEvents pnlMrk As Panel

	''' <summary>
	''' Last accepted top-left corner of the readout. aStrPnlMrk and ParsePnlMrk save and restore
	''' it.
	''' </summary>
	Private pos2Mrk As Point
	''' <summary>
	''' Set to 1 while a left-button drag of the readout is in progress, and back to 0 on mouse up.
	''' </summary>
	Dim iMouse As Integer
	Dim ts As TimeSpan
	''' <summary>
	''' Mouse position at the previous drag step. Each move is measured against it.
	''' </summary>
	Dim locMouse As Point
	Dim SEG As Long
	
	Public Shared transppanel As Panel = New Panel()
	Public Shared fnt As New Font("Arial", 11, FontStyle.Regular)
	Public Shared ptRubberBand(1) As Point
	Dim fntMrk As New Font("Arial", 9, FontStyle.Regular)
	''' <summary>
	''' Readout text, rebuilt on each full paint as entries of "MrkN " and two lines, with a blank
	''' line between entries.
	''' </summary>
	Dim txtMrk As String = ""
	Public WithEvents timer1 As New Timer
	''' <summary>
	''' When set, the next paint only redraws the readout and skips the traces.
	''' </summary>
	Dim bredrawPnlMrk As Boolean
	''' <summary>
	''' X position used as the reference while a marker is dragged along frequency.
	''' </summary>
	Dim posMrk As Point
	
	Sub New()
		
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.CacheText, True)
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.AutoScroll = False

        transppanel.Width = 1
        transppanel.Height = 1
        '' Panel2
        Me.Name = "Panel2"
        Me.BackColor = Color.White
        Me.Cursor = System.Windows.Forms.Cursors.Cross

    End Sub
			
	''' <summary>
	''' Keeps one readout panel per circuit in pnlMrkB(curCirc). A new panel is created and its
	''' handlers attached only the first time, so later calls reuse the panel without attaching
	''' handlers twice.
	''' </summary>
	Sub PnlMrkInit()
		If pnlMrkB(curCirc) Is Nothing Then
            pnlMrk = New Panel
			With pnlMrk
				' Starts 1 pixel high. pinta grows the height by 15 for each readout entry.
				.Size = New Size(200, 1)
				.BackColor = Color.White
				.BorderStyle = BorderStyle.FixedSingle
				.Location = New Point(0,0)
			End With
			pnlMrkB(curCirc) = pnlMrk
            AddHandler pnlMrk.MouseDown, AddressOf pnlMrk_MouseDown
            AddHandler pnlMrk.MouseMove, AddressOf pnlMrk_MouseMove
            AddHandler pnlMrk.MouseUp, AddressOf pnlMrk_MouseUp
            AddHandler pnlMrk.DoubleClick, AddressOf pnlMrk_MouseDoubleClick
		Else
            pnlMrk = pnlMrkB(curCirc)
            pnlMrk.BorderStyle = BorderStyle.FixedSingle
		End If
        pnlMrk.BackColor = Color.Transparent
    End Sub
	
	''' <summary>
	''' Builds the result from pos2Mrk alone, as "X|Y". For example, (120,40) gives "120|40".
	''' </summary>
	Public Function aStrPnlMrk(ByVal curCirc As Integer) As String
        Dim mrk As Panel = Windipoles.pnlMrk(curCirc)
		Dim txt As String = Join(New String(1) {pos2Mrk.X.ToString, pos2Mrk.Y.ToString}, "|")
		Return txt
	End Function

    ''' <summary>
    ''' Reverses aStrPnlMrk: "120|40" places the readout at (120,40). Integer.Parse throws when
    ''' either part is not an integer.
    ''' </summary>
    Public Sub ParsePnlMrk(ByVal curcirc As Integer, ByVal txt As String)
        Dim pt() As String = Split(txt, "|")
        pnlMrkB(curcirc).Location = New Point(Integer.Parse(pt(0)), Integer.Parse(pt(1)))
        pos2Mrk = New Point(pnlMrkB(curcirc).Location)
    End Sub

    ''' <summary>
    ''' Negating a positive selectedMrkB (hovered marker index + 1) switches MouseMove into
    ''' marker-drag mode. For example, 3 becomes -3, and MouseMove then edits index 2.
    ''' </summary>
    Private Sub C_PanelB_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
    Handles Me.MouseDown
        If selectedMrkB Then
            posMrk = New Point(e.Location)
            selectedMrkB = 0 - Math.Abs(selectedMrkB)
        End If
        ' check if marker clicked
        Dim rct As New Rectangle(pnlMrk.Location, pnlMrk.Size)
        ' Bounds are inclusive on all four sides. A click on the readout starts a readout drag
        ' instead of anything else.
        If rct.X <= e.X AndAlso e.X <= rct.Right AndAlso rct.Y <= e.Y AndAlso e.Y <= rct.Bottom Then
            pnlMrk_MouseDown(sender, e)
            Exit Sub
        End If

    End Sub

    Private Sub C_PanelB_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
   Handles Me.Paint
        pinta(sender, e)
    End Sub

    Public Sub pinta(ByVal sender As Object, ByVal e As PaintEventArgs) _
   Handles Me.Paint
        ' The loop below reassigns curCirc for each circuit, so the original value is kept here
        ' and restored at the end and in Catch.
        Dim crc As Integer = curCirc
        Try
            If bredrawPnlMrk Then
                bredrawPnlMrk = False
                pnlMrk_Paint(sender, e)
                Exit Sub
            End If
            ' Once painting has failed for a circuit, later paints stop here while its error flag
            ' stays set.
            If bAnalyseError(curCirc) Then Return
            If BackgroundImage Is Nothing Then setBackground()
            Dim i, t As Integer
            crc = curCirc
            txtMrk = ""
            ' Draws circuit t when it is the current circuit or iOverlap(crc)(t) > 0. For example,
            ' with crc=0 and iOverlap(0)={0,1,0}, circuits 0 and 1 are drawn and circuit 2 is
            ' skipped.
            For t = 0 To oA.Length - 1
                If t >= iOverlap.Length Then Exit For
                i = iOverlap(crc)(t)
                If i <= 0 AndAlso t <> crc Then Continue For
                i = t
                curCirc = i
                If oA(i).selRet.ptsZsrc Is Nothing OrElse oA(i).selRet.ptsZsrc.Length = 0 Then Continue For
                Dim p As Pen, g As Pen
                i = t
                ' The current circuit uses red for Zin and green for Zout. Other circuits take one
                ' colour each from overlappingclrs, or RoyalBlue/Pink past its end.
                If t = crc Then
                    p = Pens.Red
                    g = Pens.Green
                Else
                    If t < overlappingclrs.Length Then
                        p = New Pen(overlappingclrs(t))
                        g = New Pen(overlappingclrs(t))
                    Else
                        p = Pens.RoyalBlue
                        g = Pens.Pink
                    End If
                End If
                Dim gs As Drawing2D.GraphicsState = e.Graphics.Save
                e.Graphics.TranslateTransform(0, 0, Drawing2D.MatrixOrder.Prepend)
                If bDspZin Then e.Graphics.DrawLines(p, oA(i).selRet.ptsZsrc)
                If bDspZout Then e.Graphics.DrawLines(g, oA(i).selRet.ptsZload)
                e.Graphics.Restore(gs)
                ' Disposes only the pens created above. The stock Pens are left alone.
                If t <> crc AndAlso t < overlappingclrs.Length Then p.Dispose() : g.Dispose()
                If Not bDspMrkB Then Continue For
                If t <> crc Then Continue For
                ' The readout height restarts here and grows from dY=5 by 15 per entry. Two
                ' entries give 20, then 35.
                pnlMrk.Height = 1
                txtMrk = ""
                Dim dY As Integer = 5
                ' Walks the marker indices grouped in vFr2 and stops a group at its first missing
                ' marker.
                Dim iFr2()() As Integer = vFr2
                Dim v3(3) As Integer, k As Integer
                For k = 0 To iFr2.GetLength(0) - 1
                    If iFr2(k) Is Nothing Then Continue For
                    For j As Integer = 0 To iFr2(k).Length - 1
                        Dim idx As Integer = iFr2(k)(j)
                        If vMrk2(curCirc)(idx) Is Nothing Then Exit For
                        Dim iFr As Integer = vMrk2(curCirc)(idx).iFr
                        Dim mrk As C_Marker2 = vMrk2(curCirc)(idx)
                        ' A Zin marker reads ptsZsrc at its own frequency index iFr. A Zout marker
                        ' reads ptsZload through setRctRetLoss. A marker flagged for both adds two
                        ' entries.
                        If (mrk.param And Enum_Marker2_Parameter.Zin) Then
                            Dim txt2 As String = ""
                            txt2 = mrk.setRct(oA(i).selRet.ptsZsrc(iFr), iFr)
                            ' pnlMrk_Paint splits on the blank line, parses the number after "Mrk"
                            ' and reads three lines per entry. This format must stay in step with
                            ' it, and the setRct text must contain a line break.
                            txt2 = String.Format("Mrk{0} ", idx + 1) & vbCrLf & txt2 & vbCrLf & vbCrLf
                            mrk.drawGrPath(e.Graphics)
                            txtMrk &= txt2
                            dY += 15 : pnlMrk.Height = dY
                        End If
                        If (mrk.param And Enum_Marker2_Parameter.Zout) Then
                            Dim txt2 As String = ""
                            txt2 = mrk.setRctRetLoss(oA(i).selRet.ptsZload(iFr), iFr)
                            txt2 = String.Format("Mrk{0} ", idx + 1) & vbCrLf & txt2 & vbCrLf & vbCrLf
                            mrk.drawGrPath(e.Graphics)
                            txtMrk &= txt2
                            dY += 15 : pnlMrk.Height = dY
                        End If
                    Next
                Next

                ' In this second pass, displayed Maximum markers use the ZinMn.X or ZoutMn.X index
                ' and Minimum markers use ZinMx.X or ZoutMx.X. Zin takes precedence, so each
                ' marker adds at most one entry here.
                For b As Integer = 0 To vMrk2(curCirc).Length - 1
                    If vMrk2(curCirc)(b) Is Nothing Then Continue For
                    Dim mrk As C_Marker2 = vMrk2(curCirc)(b)
                    If Not mrk.bDsp Then Continue For
                    If mrk.trace And Enum_Marker2_Trace.Maximum Then
                        If (mrk.param And Enum_Marker2_Parameter.Zin) Then
                            Dim txt2 As String = ""
                            txt2 = mrk.setRct(oA(i).selRet.ptsZsrc(ZinMn.X), ZinMn.X)
                            txt2 = String.Format("Mrk{0} ", b + 1) & vbCrLf & txt2 & vbCrLf & vbCrLf
                            mrk.drawGrPath(e.Graphics)
                            txtMrk &= txt2
                            dY += 15 : pnlMrk.Height = dY
                        ElseIf (mrk.param And Enum_Marker2_Parameter.Zout) Then
                            Dim txt2 As String = ""
                            txt2 = mrk.setRct(oA(i).selRet.ptsZload(ZoutMn.X), ZoutMn.X)
                            txt2 = String.Format("Mrk{0} ", b + 1) & vbCrLf & txt2 & vbCrLf & vbCrLf
                            mrk.drawGrPath(e.Graphics)
                            txtMrk &= txt2
                            dY += 15 : pnlMrk.Height = dY
                        End If
                    ElseIf mrk.trace And Enum_Marker2_Trace.Minimum Then
                        If (mrk.param And Enum_Marker2_Parameter.Zin) Then
                            Dim txt2 As String = ""
                            txt2 = mrk.setRct(oA(i).selRet.ptsZsrc(ZinMx.X), ZinMx.X)
                            txt2 = String.Format("Mrk{0} ", b + 1) & vbCrLf & txt2 & vbCrLf & vbCrLf
                            mrk.drawGrPath(e.Graphics)
                            txtMrk &= txt2
                            dY += 15 : pnlMrk.Height = dY
                        ElseIf (mrk.param And Enum_Marker2_Parameter.Zout) Then
                            Dim txt2 As String = ""
                            txt2 = mrk.setRct(oA(i).selRet.ptsZload(ZoutMx.X), ZoutMx.X)
                            txt2 = String.Format("Mrk{0} ", b + 1) & vbCrLf & txt2 & vbCrLf & vbCrLf
                            mrk.drawGrPath(e.Graphics)
                            txtMrk &= txt2
                            dY += 15 : pnlMrk.Height = dY
                        End If
                    End If
                Next
            Next
            ' curCirc is restored first so that pnlMrk_Paint looks up marker colours of the
            ' current circuit.
            curCirc = crc
            pnlMrk_Paint(sender, e)
        Catch ex As Exception
            curCirc = crc
            bAnalyseError(curCirc) = True
            BackgroundImage = Nothing
            Dim msg As String = ex.ToString
            Dim str As String = msg
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Handles three modes in order: dragging the readout, dragging a marker along frequency, and
    ''' hover tooltips.
    ''' </summary>
    Public Sub C_PanelB_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        Dim curs As String = ""
        Dim rct As New Rectangle(pnlMrk.Location, pnlMrk.Size)
        If iMouse = 1 Then
            pnlMrk_MouseMove(sender, e)
            Exit Sub
        ElseIf selectedMrkB < 0 Then
            ' move out the mmarker
            Dim inxMove As Integer = e.Location.X - posMrk.X
            If inxMove = 0 Then Exit Sub
            posMrk = New Point(e.Location)
            With vMrk2(curCirc)(0 - selectedMrkB - 1)
                .iFr = Math.Min(Math.Max(.iFr + inxMove, 0), ptFr.Length - 1)
                .FrFrom = ptFr(.iFr)
            End With
            ' DSP redraws with the marker at its new frequency.
            Windipoles.DSP()
            Exit Sub
        End If

        Dim mrk As C_Marker2 = Nothing
        With grf
            If Windipoles.wd.ToolTip1 Is Nothing Then Exit Sub
            ' check if curs on a marker
            If C_PanelA.bgTipTool = Color.Black Then
                C_PanelA.bgTipTool = Windipoles.wd.ToolTip1.BackColor
                C_PanelA.foreClrTip = Windipoles.wd.ToolTip1.ForeColor
            End If
            Dim i As Integer
            If curCirc < vMrk2.Length Then
                ' The first displayed Zin/Zout marker whose TipStr returns text counts as the one
                ' under the cursor.
                For i = 0 To vMrk2(curCirc).Length - 1
                    If vMrk2(curCirc).Length = 0 Then Exit Sub
                    If vMrk2(curCirc)(i) Is Nothing Then Continue For
                    With vMrk2(curCirc)(i)
                        If Not .bDsp Then Continue For
                        If (.param And Enum_Marker2_Parameter.Zin) = 0 AndAlso
                           (.param And Enum_Marker2_Parameter.Zout) = 0 Then Continue For
                        ' GetTip tells if posxy lies inside mrk
                        curs = vMrk2(curCirc)(i).TipStr(e.Location)
                        If Len(curs) Then mrk = vMrk2(curCirc)(i) : Exit For
                    End With
                Next
            End If
            With Windipoles.wd.ToolTip1
                ' With no marker under the cursor, the selection is cleared and the tip shows
                ' grfB.mouseTip coordinates with "dB" replaced by "Ω".
                If Len(curs) = 0 Then
                    selectedMrkB = 0
                    curs = Replace(grfB.mouseTip(e, 0), "dB", "Ω")
                    .BackColor = C_PanelA.bgTipTool
                    .ForeColor = C_PanelA.foreClrTip

                Else
                    ' Only Frequency-trace markers become draggable, and only after MouseDown
                    ' negates this value.
                    If mrk.trace And Enum_Marker2_Trace.Frequency Then selectedMrkB = i + 1 ' to distinguish index 0 To negatives
                    .BackColor = Color.Green
                    .ForeColor = Color.White
                End If
                .AutomaticDelay = 50
                .AutoPopDelay = 2000
                Windipoles.wd.ToolTip1.SetToolTip(Me, curs)
            End With
        End With
    End Sub

	Private Sub C_PanelB_Resize(ByVal sender As Object, ByVal e As EventArgs) _
	Handles Me.Resize
        ' Resizes before initialization is complete are ignored.
        If Not bInit Then Exit Sub
        setBackground()
    End Sub

    ''' <summary>
    ''' Needs both grf and grfB. It re-initializes the graph, sizes the panel to
    ''' SplitContainer2.Panel2, renders the background at that size, and Invalidate then repaints
    ''' through pinta.
    ''' </summary>
    Sub setBackground()
        If grf Is Nothing Then Exit Sub
        If grfB Is Nothing Then Exit Sub
		Windipoles.initGrafico()
        Width = Windipoles.wd.SplitContainer2.Panel2.Width
        Height = Windipoles.wd.SplitContainer2.Panel2.Height
        panelB.BackgroundImage = grfB.getBackground(Width, Height)
        Invalidate() ' refresh
    End Sub

	''' <summary>
	''' A left-button press starts a readout drag and records the starting mouse point for the move
	''' deltas.
	''' </summary>
	Private Sub pnlMrk_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

		If e.Button = MouseButtons.Left Then
			ts = New TimeSpan(Now.Ticks)
			iMouse = 1
			Cursor.Current = System.Windows.Forms.Cursors.SizeAll
			locMouse = New Point(e.Location.X, e.Location.Y)
		ElseIf e.Button = MouseButtons.Right Then
		End If

		Dim edif As Integer = SEG = Now.Minute * 60 + Now.Second
		Select Case edif * SEG
			Case 0
			Case edif - SEG
        End Select
		SEG = edif
		
	End Sub
	
    ''' <summary>
    ''' Moves the readout by the delta since the last step. It is also called from the panel's
    ''' MouseMove while iMouse is 1.
    ''' </summary>
    Private Sub pnlMrk_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlMrk.MouseMove

		If e.Button = MouseButtons.Left OrElse iMouse = 1 Then

			iMouse = 1
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Hand

			Dim inc As Point = New Point(e.Location.X - locMouse.X, e.Location.Y - locMouse.Y)
			Dim p As String = LCase(sender.parent.name)

			If inc.X = 0 AndAlso inc.Y = 0 Then Exit Sub
			pnlMrk.Location = New Point(pnlMrk.Location.X + inc.X, pnlMrk.Location.Y + inc.Y)

			Dim boundsRec As Rectangle = New Rectangle(pnlMrk.Location, pnlMrk.Size)
			' pos2Mrk changes only while the readout stays inside this panel's right and bottom
			' edges, so a drag past them leaves the saved position unchanged.
			If boundsRec.Right > Right OrElse boundsRec.Bottom > Bottom Then
			Else
                pos2Mrk = New Point(pnlMrk.Location)
            End If

			locMouse = New Point(e.Location)
			' Refresh paints synchronously, and the flag limits that paint to the readout.
			bredrawPnlMrk = True
			Refresh()
		End If

	End Sub

	''' <summary>
	''' A second MouseDown handler for the same event. Using -Abs keeps selectedMrkB negative when
	''' both handlers run.
	''' </summary>
	Private Sub C_PanelA_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) _
	 Handles Me.MouseDown
         If selectedMrkB Then
             posMrk = New Point(e.Location)
             selectedMrkB = 0 - Math.Abs(selectedMrkB)
         End If

         ' check if marker clicked
         Dim rct As New Rectangle(pnlMrk.Location, pnlMrk.Size)
		If rct.X <= e.X AndAlso e.X <= rct.Right AndAlso rct.Y <= e.Y AndAlso e.Y <= rct.Bottom Then
			pnlMrk_MouseDown(sender, e)
		Else
		End If
    End Sub
	
	''' <summary>
	''' Ends a readout drag.
	''' </summary>
	Private Sub pnlMrk_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlMrk.MouseUp
		iMouse = 0
	End Sub

	''' <summary>
	''' Ends both drag modes and redraws the markers through DSP.
	''' </summary>
	Private Sub C_PanelB_MouseUp( ByVal sender As Object, ByVal e As MouseEventArgs) _
	 Handles Me.MouseUp
        selectedMrkB = 0
        If selectedMrkB Then selectedMrkB = 2
		iMouse = 0
		Cursor.Current = Cursors.Default
		Dim rct As New Rectangle(pnlMrk.Location, pnlMrk.Size)
		If rct.X <= e.X AndAlso e.X <= rct.Right AndAlso rct.Y <= e.Y AndAlso e.Y <= rct.Bottom Then
			pnlMrk_MouseUp(sender, e)
        End If
        Windipoles.DSP() ' refrescamos el markers
    End Sub
	
    ''' <summary>
    ''' Draws on the Graphics it receives, which is the main panel's when pinta calls it. Overflow
    ''' pulls the box back inside. For example, with Right=500, width=200 and pos2Mrk.X=400, the box
    ''' moves to X=300.
    ''' </summary>
    Private Sub pnlMrk_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) _
	 Handles pnlMrk.Paint
        If Not bDspMrkB Then Exit Sub
        Dim rct As New Rectangle(pos2Mrk, pnlMrk.Size)
        If rct.Right > Right Then
            rct.Location = New Point(Right - pnlMrk.Width, rct.Location.Y - 5)
        End If
        If rct.Bottom > Bottom Then
            rct.Location = New Point(rct.Location.X, Bottom - pnlMrk.Height - 5)
        End If
        pnlMrk.Location = New Point(rct.Location)
        ' Each entry takes a 15-pixel row: the header in black, the first line in red 35 px to the
        ' right, and the second line in the marker's colour 120 px to the right.
        Dim txt() As String = Split(txtMrk, vbCrLf + vbCrLf)
        Dim i As Integer
        Dim dib As Boolean = False
        For i = 0 To txt.Length - 1
            If Len(txt(i)) Then
                Dim t() As String = Split(txt(i), vbCrLf)
                Dim h() As String = Split(t(0), " ")
                ' Mid from position 4 drops "Mrk", so "Mrk3" gives marker index 2.
                Dim iMrk As Integer = Integer.Parse(Mid(h(0), 4)) - 1
                Dim clr As Color = vMrk2(curCirc)(iMrk).clr
                Dim mrkbar As SolidBrush = New SolidBrush(clr)
                e.Graphics.DrawString(t(0), fntMrk, Brushes.Black, rct.Left + 5, 5 + rct.Top + i * 15)
                e.Graphics.DrawString(t(1), fntMrk, Brushes.Red, rct.Left + 5 + 35, 5 + rct.Top + i * 15)
                e.Graphics.DrawString(t(2), fntMrk, mrkbar, rct.Left + 5 + 120, 5 + rct.Top + i * 15)
                mrkbar.Dispose()
                dib = True
            End If
        Next
        ' The frame is drawn only when at least one entry was drawn.
        If dib Then e.Graphics.DrawRectangle(System.Drawing.Pens.Black, rct)
    End Sub

    ''' <summary>
    ''' A double-click anywhere on the panel acts like a double-click on the readout and opens the
    ''' markers menu.
    ''' </summary>
    Private Sub C_PanelB_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDoubleClick
        If pnlMrk Is Nothing Then Exit Sub
        pnlMrk_MouseDoubleClick(Nothing, Nothing)
    End Sub
    Private Sub pnlMrk_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlMrk.MouseDoubleClick
        Windipoles.wd.mnMarkers_Click(Nothing, Nothing)
    End Sub
End Class
End Namespace
