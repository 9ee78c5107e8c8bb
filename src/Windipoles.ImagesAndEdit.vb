' Exports the circuit drawing and the two graph panels as image files, switches an extra segment
' on or off at the source or load side of the circuit, copies and pastes the current selection,
' and handles several display toggles. All circuit data sits in per-circuit arrays indexed by
' curCirc (vRLC for elements, vFr for resonance panels, vLb for labels, state for the undo
' history). Editing handlers change those arrays, then call DSP to redraw and
' state(curCirc).guardaEstado to record the step under a caption. Copy and paste must run in
' order: COPY stores the selection in curSel, curFrSel and curLbSel, and Paste reads them back,
' offset by the mouse positions posMouseCopy and posMouseCtrlV.
Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    ' associated with multiples circuits

    Function fileNameWithoutExtension() As String
        ' Builds a default base name for exported images from the current circuit's file name. The
        ' directory is dropped and the last dot-separated piece is blanked before rejoining, so
        ' "C:\dir\circ.txt" comes back as "circ." with its trailing dot. Any exception is
        ' swallowed, and the method returns whatever fileName2 holds at that moment.
        Dim fileName2 As String = fileName(curCirc)

        Try
            ' Tests the form's Name property, not the file name; when it is empty the method
            ' returns "" before any splitting.
            If Len(Me.Name) = 0 Then Return ""
            Dim elem() As String = Split(fileName2, "\")
            Dim elem2() As String = Split(elem(elem.Length - 1), ".")
            If elem2.Length <> 0 Then
                ' Blanking the last element instead of removing it keeps the dot that separated
                ' it.
                elem2(elem2.Length - 1) = ""
                fileName2 = Join(elem2, ".")
            End If
        Catch ex As Exception
        End Try
        Return fileName2
    End Function
    Function filePath() As String
        ' Gives the folder of the current circuit's file, used as the save dialog's start folder.
        ' Splitting on the platform separator and blanking the last piece keeps the trailing
        ' separator, so "C:\dir\circ.txt" gives "C:\dir\". Errors are swallowed in the same way as
        ' in fileNameWithoutExtension.
        Dim fileName2 As String = fileName(curCirc)

        Try
            If Len(Me.Name) = 0 Then Return ""
            Dim elem() As String = Split(fileName2, IO.Path.DirectorySeparatorChar)
            If elem.Length <> 0 Then
                elem(elem.Length - 1) = ""
                fileName2 = Join(elem, IO.Path.DirectorySeparatorChar)
            End If
        Catch ex As Exception
        End Try
        Return fileName2
    End Function

    ''' <summary>
    ''' Saves the circuit drawing area (panel1) and its labels as a single image at panel1's current
    ''' size. Nothing happens if the dialog is cancelled.
    ''' </summary>
    Private Sub mnNetworksImg_Click(sender As System.Object, e As System.EventArgs) Handles mnNetworksImg.Click

        With SaveFileDialog1
            .DefaultExt = "bmp"
            .Title = "Save as image"
            .Filter = "Bit map|*|GIF|*.gif|TIFF|*.tif|BMP|*.bmp|PNG|*.png"
            .OverwritePrompt = True
            .InitialDirectory = filePath()

            ' The "_1" suffix separates this export from the gains ("_2") and Zin/Zout ("_3")
            ' exports of the same circuit.
            .FileName = fileNameWithoutExtension() & "_1.png"
            If .ShowDialog = DialogResult.OK Then

                Dim x As Single = 100
                Dim y As Single = 100
                Dim r As Single = x / 25.4

                Dim width As Int32 = panel1.Width
                Dim height As Int32 = panel1.Height
                Dim bmp As Bitmap = New Bitmap(width, height)
                Dim g As Graphics = Graphics.FromImage(bmp)
                ' The white fill comes first, so areas the background image does not cover are
                ' white rather than transparent.
                g.Clear(Color.White)
                g.DrawImage(panel1.BackgroundImage, New Point(0, 0))

                Dim rect = New Rectangle(0, 0, width, height)
                Dim e2 As New PaintEventArgs(g, rect)
                ' Reuses the panel's own painting routine by handing it a PaintEventArgs built on
                ' the bitmap's Graphics, so the circuit is drawn into the image instead of onto
                ' the screen.
                panel1.pinta(Nothing, e2, False, False)

                ' Labels are child controls of panel1, so pinta does not paint them. Each one is
                ' drawn separately at its own position.
                For Each ctrl As Control In panel1.Controls
                    If TypeOf ctrl Is C_Label Then
                        Dim lb As C_Label = CType(ctrl, C_Label)
                        If lb.Right > rect.Width Then rect.Width = lb.Right
                        If lb.Bottom > rect.Height Then rect.Height = lb.Bottom

                        Dim state As System.Drawing.Drawing2D.GraphicsState
                        ' Saving and restoring the graphics state undoes each label's translation,
                        ' so offsets do not pile up from one label to the next.
                        state = g.Save()
                        g.TranslateTransform(lb.Left, lb.Top)
                        lb.pinta(g)
                        g.Restore(state)
                    End If
                Next

                With SaveFileDialog1
                    ' The extension is taken from the text after the last dot and lower-cased. For
                    ' example, "circ._1.PNG" gives ".png" and is saved as PNG.
                    Dim p() As String = Split(.FileName, ".")
                    Dim extension As String = "." & LCase(p(p.Length - 1))
                    Select Case extension
                        ' The format follows the typed extension, not the filter index the user
                        ' picked in the dialog.
                        Case "", ".bmp" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                        Case ".gif" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                        Case ".tif" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Tiff)
                        Case ".png" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)
                    End Select
                End With

                ' The Graphics object is released here. The bitmap itself is only dereferenced.
                g.Dispose() : bmp = Nothing


            End If
        End With
    End Sub

    ''' <summary>
    ''' Exports the gain graph (panelA) at its current size, in the same way as the network export.
    ''' </summary>
    Private Sub mnGainsImg_Click(sender As System.Object, e As System.EventArgs) Handles mnGainsImg.Click
        With SaveFileDialog1
            .DefaultExt = "bmp"
            .Title = "Save as image"
            .Filter = "Bit map|*|GIF|*.gif|TIFF|*.tif|BMP|*.bmp|PNG|*.png"
            .OverwritePrompt = True
            .InitialDirectory = filePath()

            .FileName = fileNameWithoutExtension() & "_2.png"
            If .ShowDialog = DialogResult.OK Then

                ' panel A
                Dim x As Single = panelA.Width
                Dim y As Single = panelA.Height
                ' No Clear is done here, so pixels that neither the background image nor pinta
                ' covers keep the new bitmap's initial transparent colour.
                Dim bmp As Bitmap = New Bitmap(panelA.Width, panelA.Height)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.DrawImage(panelA.BackgroundImage, New Point(0, 0))

                Dim rect = New Rectangle(0, 0, panelA.Width, panelA.Height)
                Dim e2 As New PaintEventArgs(g, rect)
                panelA.pinta(Nothing, e2)

                With SaveFileDialog1
                    ' Path.GetExtension returns "" when the name has no extension, and that case
                    ' is saved as BMP.
                    Dim extension As String = System.IO.Path.GetExtension(.FileName).ToLower()
                    Select Case extension
                        Case "", ".bmp" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                        Case ".gif" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                        Case ".tif" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Tiff)
                        Case ".png" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)
                    End Select
                End With

                g.Dispose() : bmp = Nothing
            End If
        End With
    End Sub
    ''' <summary>
    ''' Exports the Zin/Zout graph (panelB) in the same way as the gain export.
    ''' </summary>
    Private Sub mnZoutinImg_Click(sender As System.Object, e As System.EventArgs) Handles mnZoutinImg.Click
        With SaveFileDialog1
            .DefaultExt = "bmp"
            .Title = "Save as image"
            .Filter = "Bit map|*|GIF|*.gif|TIFF|*.tif|BMP|*.bmp|PNG|*.png"
            .OverwritePrompt = True
            .InitialDirectory = filePath()

            .FileName = fileNameWithoutExtension() & "_3.png"
            If .ShowDialog = DialogResult.OK Then

                ' panel B
                Dim x As Single = panelB.Width
                Dim y As Single = panelB.Height
                Dim bmp As Bitmap = New Bitmap(panelB.Width, panelB.Height)
                Dim g As Graphics = Graphics.FromImage(bmp)
                g.DrawImage(panelB.BackgroundImage, New Point(0, 0))

                Dim rect = New Rectangle(0, 0, panelB.Width, panelB.Height)
                Dim e2 As New PaintEventArgs(g, rect)
                panelB.pinta(Nothing, e2)

                With SaveFileDialog1
                    Dim extension As String = System.IO.Path.GetExtension(.FileName).ToLower()
                    Select Case extension
                        Case "", ".bmp" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Bmp)
                        Case ".gif" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Gif)
                        Case ".tif" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Tiff)
                        Case ".png" : bmp.Save(.FileName, System.Drawing.Imaging.ImageFormat.Png)
                    End Select
                End With

                g.Dispose() : bmp = Nothing
            End If
        End With
    End Sub


    ''' <summary>
    ''' Toggles the extra source-side segment. When it is added, the rest of the circuit moves right
    ''' by 2*ln to make room. When it is removed, the rest moves back left and the extension
    ''' elements are deleted.
    ''' </summary>
    Private Sub mnChangeSource_Click(sender As System.Object, e As System.EventArgs) Handles mnChangeSource.Click
        Dim cnt As Int32 = 0
        ' A source group of exactly four elements is the state without the extension. Any other
        ' count is treated as extended, so the next click removes the extension.
        For Each cur_vRLC1 As C_RLC In vRLC(curCirc)
            If cur_vRLC1.group = enum_groupRLC.source Then cnt += 1
        Next

        'handle each edge separately
        'a) topleft
        Dim topleft As System.Drawing.Point = New System.Drawing.Point(0, 100)
        Dim move2right As Boolean = IIf(cnt = 4, True, False)
        Dim ddx As Int32 = IIf(move2right, ln * 2, -ln * 2)
        ' The loop walks backwards so that deleting element i only shifts the elements above i,
        ' which have already been visited.
        For i As Int32 = vRLC(curCirc).Length - 1 To 0 Step -1
            Dim cur_vRLC1 As C_RLC = vRLC(curCirc)(i)
            If cur_vRLC1.group <> enum_groupRLC.source Then
                ' Only elements outside the source group are shifted. The source itself stays in
                ' place, so topleft below is measured in original coordinates.
                cur_vRLC1.moveTo(New System.Drawing.Point(cur_vRLC1.location.X + ddx, cur_vRLC1.location.Y), False, True)
            Else
                If move2right Then
                    ' Starting from (0,100), topleft moves to any non-text source element whose X
                    ' is not smaller and whose Y is not larger than the current candidate. The
                    ' result therefore depends on the array order.
                    If cur_vRLC1.location.X >= topleft.X AndAlso Not (cur_vRLC1.location.Y > topleft.Y) Then
                        If cur_vRLC1.tipo <> enum_RLC.text Then topleft = New System.Drawing.Point(cur_vRLC1.location)
                    End If
                Else ' is source extension;delete
                    If cur_vRLC1.bExtensionSrcLd Then
                        ' Removes element i by moving every later element down one slot and then
                        ' shrinking the array by one.
                        For j As Int32 = i To vRLC(curCirc).Length - 2
                            vRLC(curCirc)(j) = vRLC(curCirc)(j + 1)
                        Next
                        ReDim Preserve vRLC(curCirc)(vRLC(curCirc).Length - 2)
                    End If
                End If
            End If
        Next

        ' Resonance panels are moved by the same ddx so they stay aligned with the shifted
        ' elements.
        For i As Int32 = 0 To vFr(curCirc).Length - 1
            Dim frPanel As C_Resonance_Panel = vFr(curCirc)(i)
            frPanel.Location = New Point(frPanel.Location.X + ddx, frPanel.Location.Y)
        Next

        ' a3) if source is displaced to the right, insert extension to right-rush actual source 
        If move2right Then
            Dim cur_vRLC1 As C_RLC
            ' With topleft at X0 before this line, the new pieces sit at X0+ln and X0+2ln on the
            ' source row and at X0 and X0+ln on the row below. They fill the 2*ln gap opened by
            ' the shift.
            topleft.X += ln
            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X, topleft.Y), New System.Drawing.Point(0, 0)}, enum_RLC.connector, False, True, True, enum_RLC.empty, True, True, -1.0)
            ' The bExtensionSrcLd flag marks these pieces so the next toggle can find and delete
            ' them.
            cur_vRLC1.bExtensionSrcLd = True
            cur_vRLC1.group = enum_groupRLC.source : cur_vRLC1.bAllowChg = False

            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X + ln, topleft.Y), New System.Drawing.Point(0, 0)}, enum_RLC.C, False, False, True, enum_RLC.empty, True, True, -1.0)
            cur_vRLC1.group = enum_groupRLC.source : cur_vRLC1.bExtensionSrcLd = True : cur_vRLC1.bAllowChg = False
            cur_vRLC1.Ztipo = enum_Z_tipo.source
            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X, topleft.Y + ln), New System.Drawing.Point(0, 0)}, enum_RLC.connector, False, True, True, enum_RLC.empty, True, True, -1.0)
            cur_vRLC1.bExtensionSrcLd = True : cur_vRLC1.group = enum_groupRLC.source
            'left                    
            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X - ln, topleft.Y + ln), New System.Drawing.Point(0, 0)}, enum_RLC.connector, False, True, True, enum_RLC.empty, True, True, -1.0)
            cur_vRLC1.bExtensionSrcLd = True : cur_vRLC1.group = enum_groupRLC.source

            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X + ln, topleft.Y), New System.Drawing.Point(0, 0)}, enum_RLC.connector, False, True, True, enum_RLC.empty, True, True, -1.0)

            cur_vRLC1.bExtensionSrcLd = True : cur_vRLC1.group = enum_groupRLC.source
            cur_vRLC1.bAllowChg = False
            'a3
            C_RLC.deselectAll(vRLC(curCirc))
            C_Resonance_Panel.deselectAll()
            C_Label.deselectAll()
        End If

        DSP()
        ' Records the step in the current circuit's history, using the menu item's text as the
        ' caption.
        state(curCirc).guardaEstado(sender.text, False)
    End Sub
    ''' <summary>
    ''' Toggles the extra load-side segment. As with the source, four load elements means no
    ''' extension yet. Here only the load group is moved, by ±2*ln, and the resonance panels are
    ''' left where they are.
    ''' </summary>
    Private Sub mnChangeLoad_Click(sender As System.Object, e As System.EventArgs) Handles mnChangeLoad.Click
        Dim cnt As Int32 = 0
        For Each cur_vRLC1 As C_RLC In vRLC(curCirc)
            If cur_vRLC1.group = enum_groupRLC.load Then cnt += 1
        Next

        'handle each edge separately
        'a) topleft
        Dim topleft As System.Drawing.Point = New System.Drawing.Point(10000, 10000)
        Dim move2right As Boolean = IIf(cnt = 4, True, False)
        Dim ddx As Int32 = IIf(move2right, ln * 2, -ln * 2)
        For i As Int32 = vRLC(curCirc).Length - 1 To 0 Step -1
            Dim cur_vRLC1 As C_RLC = vRLC(curCirc)(i)
            If cur_vRLC1.group = enum_groupRLC.load Then
                ' The move happens before the location is read, so topleft below is in shifted
                ' coordinates.
                cur_vRLC1.moveTo(New System.Drawing.Point(cur_vRLC1.location.X + ddx, cur_vRLC1.location.Y), False, True)
                If move2right Then
                    ' Starting from (10000,10000), topleft moves to any non-text load element that
                    ' is not further right and not lower than the current candidate. This picks
                    ' the load's left edge.
                    If cur_vRLC1.location.X <= topleft.X AndAlso Not (cur_vRLC1.location.Y > topleft.Y) Then
                        If cur_vRLC1.tipo <> enum_RLC.text Then topleft = New System.Drawing.Point(cur_vRLC1.location)
                    End If
                Else
                    ' is load extension;delete; only 1 left extension
                    If cur_vRLC1.bExtensionSrcLd Then
                        For j As Int32 = i To vRLC(curCirc).Length - 2
                            vRLC(curCirc)(j) = vRLC(curCirc)(j + 1)
                        Next
                        ReDim Preserve vRLC(curCirc)(vRLC(curCirc).Length - 2)
                    End If
                End If
            End If
        Next

        'load: a3) if source is displaced to the right, insert left extension to actual load
        If move2right Then
            Dim cur_vRLC1 As C_RLC
            ' With topleft at X0 after the shift, the connector and capacitor sit at X0-ln, the
            ' ground sits below them, and a second connector sits at X0-2ln. These fill the space
            ' vacated on the load's left.
            topleft.X += ln
            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X - 2 * ln, topleft.Y), New System.Drawing.Point(0, 0)}, enum_RLC.connector, False, True, True, enum_RLC.empty, True, False, -1.0)
            cur_vRLC1.group = enum_groupRLC.load : cur_vRLC1.bAllowChg = False : cur_vRLC1.bExtensionSrcLd = True

            ' The new load-side capacitor is also kept in LC_load, so other code can reach it
            ' directly.
            LC_load = nouRLC({New System.Drawing.Point(topleft.X - 2 * ln, topleft.Y), New System.Drawing.Point(0, 0)}, enum_RLC.C, False, False, True, enum_RLC.empty, True, False, -1.0)
            cur_vRLC1 = LC_load
            cur_vRLC1.group = enum_groupRLC.load : cur_vRLC1.bAllowChg = False : cur_vRLC1.Ztipo = enum_Z_tipo.source : cur_vRLC1.bExtensionSrcLd = True
            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X - 2 * ln, topleft.Y + ln), New System.Drawing.Point(0, 0)}, enum_RLC.ground, False, False, True, enum_RLC.empty, True, False, -1.0)
            cur_vRLC1.group = enum_groupRLC.load : cur_vRLC1.bExtensionSrcLd = True

            cur_vRLC1 = nouRLC({New System.Drawing.Point(topleft.X - 3 * ln, topleft.Y), New System.Drawing.Point(0, 0)}, enum_RLC.connector, False, True, True, enum_RLC.empty, True, False, -1.0)
            cur_vRLC1.group = enum_groupRLC.load : cur_vRLC1.bAllowChg = False : cur_vRLC1.bExtensionSrcLd = True
            C_RLC.deselectAll(vRLC(curCirc))
        End If

        state(curCirc).guardaEstado(sender.text, False)
        DSP()
    End Sub
   
    Private Sub mnGain_SelectedIndexChanged(pSender As System.Object, e As System.EventArgs) Handles mnGain.SelectedIndexChanged
        ' Menu index 0 selects power gain ("P"). Every other index selects "V".
        If mnGain.SelectedIndex = 0 Then GainType = "P" Else GainType = "V"
        DSP()
    End Sub

    Private Sub mnCopy_Click(pSender As System.Object, e As System.EventArgs) Handles mnCopy.Click
        COPY()
    End Sub
    Private Sub mnPaste_Click(pSender As System.Object, e As System.EventArgs) Handles mnPaste.Click
        Paste()
    End Sub
    ''' <summary>
    ''' Removes elements of the current circuit that share an ID until every ID is unique. After any
    ''' deletion the array has changed, so the ID list is rebuilt from the label. Errors are written
    ''' to the log instead of being raised.
    ''' </summary>
    Shared Sub deleteDuplicated_IDs()
        Try
again:  Dim cnt As Int32 = vRLC(curCirc).Length
            Dim ltIDs(cnt - 1) As Int64
            For i As Int32 = 0 To cnt - 1
                ltIDs(i) = vRLC(curCirc)(i).ID
            Next
            ' Sorting puts equal IDs next to each other, although the nested loop compares every
            ' pair anyway.
            Array.Sort(ltIDs)
            For i As Int32 = 0 To cnt - 1
                For j As Int32 = i + 1 To cnt - 1
                    If ltIDs(i) = ltIDs(j) Then
                        Dim cur_vRLCs1(0) As C_RLC
                        ' Looks the element up by its ID and deletes it with delRLCByID_once, so
                        ' exactly which of the duplicates goes depends on getRLCByID.
                        cur_vRLCs1(0) = C_RLC.getRLCByID(ltIDs(j))
                        delRLCByID_once(cur_vRLCs1)
                        GoTo again
                    End If
                Next
            Next
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Stores the current selections of elements, resonance panels and labels. Paste works only
    ''' from these three arrays.
    ''' </summary>
    Sub COPY()
        curSel = C_RLC.vSelected(vRLC(curCirc))
        curFrSel = C_Resonance_Panel.vSelected(vFr(curCirc))
        curLbSel = C_Label.vSelected(vLb(curCirc))
    End Sub
    ''' <summary>
    ''' Pastes the stored selection, moved by the distance between the copy and paste mouse
    ''' positions. All items are checked first. If any would land too close to the top or left edge,
    ''' or cannot be processed, nothing is pasted.
    ''' </summary>
    Sub Paste()
        Try
            Dim newCoords(1) As Point, tmpstr As String
            ' The existing selection is cleared first, so only the pasted copies end up selected.
            C_RLC.deselectAll(vRLC(curCirc)) : C_Resonance_Panel.deselectAll() : C_Label.deselectAll()

            ' copy
            Dim curSel1() As C_RLC = curSel, centroid As Point, bContinue As Boolean = True
            ' Each item's new position is its old position minus centroid. For example, copying at
            ' (100,100) and pasting at (250,130) gives centroid (-150,-30), so an element at
            ' (120,110) moves to (270,140).
            centroid = New Point(-posMouseCtrlV.X + posMouseCopy.X, -posMouseCtrlV.Y + posMouseCopy.Y)
            Dim distMinPaste As Int32 = 10, distMinPasteY As Int32 = 10
            Dim vID(curSel1.Length - 1) As Int64, vNewID(curSel1.Length - 1) As Int64
            For i As Int32 = 0 To curSel1.Length - 1
                cur_vRLC = curSel1(i)
                ' Source and load elements are never copied. Their slots in vID and vNewID keep
                ' the value 0.
                If cur_vRLC.group <> enum_groupRLC.load AndAlso cur_vRLC.group <> enum_groupRLC.source Then
                    Try
                        vID(i) = curSel1(i).ID
                        Dim S As String = curSel1(i).aStrRLC()
                        ' Round-trips the element through its text form as a test. A parse
                        ' failure, or a target X or Y below 10, blocks the whole paste.
                        Dim cur_vRLC2 As C_RLC = C_RLC.ParseRLC(S)
                        If cur_vRLC2.location.X - centroid.X < distMinPaste OrElse cur_vRLC2.location.Y - centroid.Y < distMinPasteY Then bContinue = False
                    Catch ex As Exception
                        bContinue = False
                    End Try
                End If
            Next
            For i As Int32 = 0 To curFrSel.Length - 1
                Try
                    Dim pt As Point = Point.Subtract(curFrSel(i).Location, centroid)
                    If pt.X < distMinPaste OrElse pt.Y < distMinPasteY Then bContinue = False
                Catch ex As Exception
                    bContinue = False
                End Try
            Next
            For i As Int32 = 0 To curLbSel.Length - 1
                Try
                    Dim pt As Point = Point.Subtract(curLbSel(i).Location, centroid)
                    If pt.X < distMinPaste OrElse pt.Y < distMinPasteY Then bContinue = False
                Catch ex As Exception
                    bContinue = False
                End Try
            Next

            If Not bContinue Then
                tmpstr = "Paste position is out of bounds." & vbNewLine & "Eventually see the companion help explaining" & vbNewLine & " copy and paste action and try again."
                MsgBox(tmpstr, MsgBoxStyle.Exclamation, Nothing)
            Else
                For i As Int32 = 0 To curSel1.Length - 1
                    cur_vRLC = curSel1(i)
                    If cur_vRLC.group <> enum_groupRLC.load AndAlso cur_vRLC.group <> enum_groupRLC.source Then
                        Try
                            Dim value As Double = cur_vRLC.value
                            Dim newCoords1 As Point = New Point(cur_vRLC.location)
                            ' Both points of an oblique line move by the same offset. The far end
                            ' is the location plus rctLinea's size, for example (50,40) with size
                            ' (30,-10) ends at (80,30) before the offset is applied.
                            Dim newCoords2 As Point = Point.Subtract(newCoords1, centroid)
                            Dim cur_vRLC2 As Point = New Point(0, 0)
                            If cur_vRLC.tipo = enum_RLC.oblicuo Then
                                cur_vRLC2 = New Point(cur_vRLC.rctLinea.Width, cur_vRLC.rctLinea.Height)
                                cur_vRLC2 = Point.Add(newCoords1, cur_vRLC2)
                                cur_vRLC2 = Point.Subtract(cur_vRLC2, centroid)
                            End If
                            Dim cur_vRLC4 As C_RLC = wd.nouRLC({newCoords2, cur_vRLC2}, cur_vRLC.tipo, cur_vRLC.tipo = enum_RLC.oblicuo, cur_vRLC.isHoriz, False, cur_vRLC.tipo2, True, False, -1.0)
                            cur_vRLC4.value = value
                            ' vNewID(i) lines up with vID(i), so the resonance-panel loop can map
                            ' an old element ID to its pasted copy.
                            vNewID(i) = cur_vRLC4.ID

                            cur_vRLC4.panel1 = SplitContainer1.Panel1
                            cur_vRLC4.bSelected = True
                            Dim idx As Int32 = vRLC(curCirc).Length
                            ReDim Preserve vRLC(curCirc)(idx)
                            vRLC(curCirc)(idx) = cur_vRLC4
                        Catch ex As Exception
                        End Try
                    End If
                Next
                For i As Int32 = 0 To curFrSel.Length - 1
                    Try
                        ' A pasted resonance panel is linked to the pasted copies of its two
                        ' elements. Where an element was not part of the selection, IndexOf gives
                        ' -1 and the new panel keeps the link its constructor set.
                        Dim idx1 As Int32 = Array.IndexOf(vID, curFrSel(i).id_RLC(0))
                        Dim idx2 As Int32 = Array.IndexOf(vID, curFrSel(i).id_RLC(1))
                        Dim curFrSel1 As Point = Point.Subtract(curFrSel(i).Location, centroid)
                        Dim cur_vFr As C_Resonance_Panel = New C_Resonance_Panel(curFrSel1)
                        If idx1 > -1 Then cur_vFr.id_RLC(0) = vNewID(idx1)
                        If idx2 > -1 Then cur_vFr.id_RLC(1) = vNewID(idx2)
                        cur_vFr.bSelected = True
                        Dim idx3 As Int32 = vFr(curCirc).Length
                        ReDim Preserve vFr(curCirc)(idx3)
                        vFr(curCirc)(idx3) = cur_vFr
                    Catch ex As Exception
                    End Try
                Next

                For i As Int32 = 0 To curLbSel.Length - 1
                    Try
                        Dim tmpstr1 As String = curLbSel(i).aStr
                        ' Each label is rebuilt from its text form on panel1. Position and colours
                        ' are then set from the original label.
                        Dim cur_vLb As C_Label = C_Label.Parse(panel1, tmpstr1)
                        cur_vLb.f1 = panel1 : cur_vLb.bSelected = True
                        Dim idx1 As Int32 = vLb(curCirc).Length
                        ReDim Preserve vLb(curCirc)(idx1)
                        vLb(curCirc)(idx1) = cur_vLb
                        cur_vLb.Location = Point.Subtract(curLbSel(i).Location, centroid)
                        cur_vLb.BackColor = curLbSel(i).BackColor
                        cur_vLb.ForeColor = curLbSel(i).ForeColor
                    Catch ex As Exception
                    End Try
                Next

                DSP()

                ' A single history entry covers the whole paste.
                state(curCirc).guardaEstado("Paste selecc.", False)
            End If

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub


    Private Sub ZinZoutGraph_Click(sender As System.Object, e As System.EventArgs) Handles mnZinGraph.Click, mnZoutGraph.Click
        bDspZin = mnZinGraph.Checked : bDspZout = mnZoutGraph.Checked
        ' The lower graph pane is collapsed only when both the Zin and the Zout graphs are
        ' switched off.
        If Not bDspZin AndAlso Not bDspZout Then SplitContainer2.Panel2Collapsed = True Else SplitContainer2.Panel2Collapsed = False
        DSP()
    End Sub
    Sub mnMarkers_Click(sender As System.Object, e As System.EventArgs) Handles mnMarkers.Click
        Dim dlg As New dlg_Marker2
        Dim rslt As DialogResult = dlg.ShowDialog()
        ' Both OK and Yes count as an accepted edit. Any other result leaves the history and the
        ' display as they were.
        If rslt = DialogResult.OK OrElse rslt = DialogResult.Yes Then state(curCirc).guardaEstado("Markers edited", False) : DSP()
    End Sub
    Private Sub mnDspGMarkers_Click(sender As System.Object, e As System.EventArgs) Handles mnDspGMarkers.Click
        ' Gain markers; the Zin/Zout markers have their own flag, bDspMrkB (mnDspZmarkers).
        bdspMrk = CBool(sender.checked)
        DSP()
    End Sub
    Private Sub mnDspZmarkers_Click(sender As System.Object, e As System.EventArgs) Handles mnDspZmarkers.Click
        bDspMrkB = CBool(sender.checked)
        DSP()
    End Sub

    Private Sub ToolStripMenuDspResLabelsNodes_Click(sender As System.Object, e As System.EventArgs) Handles ToolStripMenuDspResLabelsNodes.Click
        ' Unlike the other display toggles, this handler does not call DSP itself.
        bShowResLabelsNodes = ToolStripMenuDspResLabelsNodes.Checked
    End Sub


    Private Sub InsertShiftRightToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles InsertShiftRightToolStripMenuItem.Click
        shiftRightFrom_cur_vRLC(60)
    End Sub
    Private Sub ShiftleftToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ShiftleftToolStripMenuItem.Click
        ' A left shift reuses the right-shift routine with a negative distance.
        shiftRightFrom_cur_vRLC(-60)
    End Sub
End Class
End Namespace
