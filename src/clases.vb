' Supports a frequency-plot circuit editor with three jobs. C_Link saves the settings of its link
' dialog as one colon-separated line and rebuilds a link from such a line. C_Marker2 stores a plot
' marker, builds a small triangle and hit rectangle at a plotted point, and turns the selected
' result curves back into a tooltip value. Marker lists are saved per circuit as CRLF-joined lines
' followed by two panel sections. The three NumericUpDown classes let a DataGridView column edit
' decimal values through a NumericUpDown control.
Imports WinDipoles.Windipoles
Namespace WinDipoles
Public Class C_Link
    Public dlgLink As New dlg_Link()
    Public rlc_Link As C_RLC
    Sub New(rlc As C_RLC)
        rlc_Link = rlc
    End Sub

#Region "STRING"
    ''' <summary>
    ''' Both ToString and parse use this fixed en-US culture, so numbers always use "." as the
    ''' decimal point and a saved line reads back the same on any machine.
    ''' </summary>
    Shared us As New System.Globalization.CultureInfo("en-US", False)
    ''' <summary>
    ''' Writes six fields in a fixed order: cbIndex, sXL, the first id_RLC_C, Fr, k and
    ''' rlcL.aStrValue. For example, 2, "L1", 5, 14000000, 0.5 gives "2:L1:5:14000000:0.5:" followed
    ''' by the aStrValue text. parse reads by position, so no field may contain a colon.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim rval As String = ""
        ' If dlgLink is Nothing, this single empty element stays, and Join returns an empty
        ' string.
        Dim lstS() As String = {""}
        Try
            If dlgLink IsNot Nothing Then
                With dlgLink
                    lstS = New String() {
                        .cbIndex.ToString, .sXL, .id_RLC_C(0).ToString, .Fr.ToString(us), .k.ToString(us), .rlcL.aStrValue
                    }
                End With
            End If
            rval = Join(lstS, ":")
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
        Return rval
    End Function
    ''' <summary>
    ''' Always returns a new C_Link, even for empty input, which jumps straight to exit_ with the
    ''' dialog's defaults. A field that fails TryParse keeps its default. A line with fewer than six
    ''' parts raises an index error, which is logged, and the fields already read are kept.
    ''' </summary>
    Shared Function parse(txt As String, rlc_Link As C_RLC) As C_Link
        Dim rval As New C_Link(rlc_Link)
        Try
            If txt.Length = 0 Then GoTo exit_
            Dim l() As String = Split(txt, ":")
            With rval
                Integer.TryParse(l(0), .dlgLink.cbIndex)
                .dlgLink.sXL = l(1)
                Long.TryParse(l(2), .dlgLink.id_RLC_C(0))
                ' In en-US the thousands separator is ",", so a value such as "1,000.5" is
                ' accepted.
                Double.TryParse(l(3), Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowExponent Or Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowTrailingSign Or Globalization.NumberStyles.AllowDecimalPoint, us, .dlgLink.Fr)
                Double.TryParse(l(4), Globalization.NumberStyles.AllowLeadingWhite Or Globalization.NumberStyles.AllowThousands Or Globalization.NumberStyles.AllowExponent Or Globalization.NumberStyles.AllowTrailingWhite Or Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowTrailingSign Or Globalization.NumberStyles.AllowDecimalPoint, us, .dlgLink.k)
                .dlgLink.rlcL.dblClick(Nothing, l(5))
                ' Gives the dialog a back-reference to the link that now owns it.
                rval.dlgLink.pare = rval
            End With
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
exit_:
        Return rval
    End Function
#End Region
    ''' <summary>
    ''' With no mouse event, the dialog's Shown handler runs directly and no window opens. Otherwise
    ''' the dialog is shown modally, and Yes or OK records a state snapshot labelled "Link modified"
    ''' for the current circuit.
    ''' </summary>
    Public Function dblClickLink(e As MouseEventArgs, Optional newValue As String = "") As Boolean
        Dim rval As Boolean = False
        Try
            ' Set before either branch so the dialog code always sees its owning link.
            dlgLink.pare = Me
            If e Is Nothing Then
                dlgLink.dlgFrResonancia_Shown(Nothing, Nothing)
            Else
                Dim r As DialogResult = dlgLink.ShowDialog()
                If (r = Windows.Forms.DialogResult.Yes Or r = Windows.Forms.DialogResult.OK) Then
                    state(curCirc).guardaEstado("Link modified", False)
                End If
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
        Return rval
    End Function
End Class
Public Class C_Marker2
    Public clr As Color = Color.Black
    Public param As Enum_Marker2_Parameter = Nothing
    Public trace As Enum_Marker2_Trace = Nothing
    Public Fr As Double
    ''' <summary>
    ''' Index into ptFr and into the selected result point arrays; the setRct methods set it and
    ''' setStrTip reads it.
    ''' </summary>
    Public iFr As Long = 0
    Public triangleDsp As New Drawing2D.GraphicsPath
    Public FrFrom As Double = 1000000.0
    Public Shared us As New System.Globalization.CultureInfo("en-US", False)
    Private ID As Integer
    ''' <summary>
    ''' Each constructor call increments this shared counter to give a new ID. Parse then overwrites
    ''' ID with the stored value and does not move IDG.
    ''' </summary>
    Public Shared IDG As Integer = 0
    Public bDsp As Boolean

    ''' <summary>
    ''' Hit area that TipStr tests; the setRct methods rebuild it.
    ''' </summary>
    Private rct As Rectangle
    Private strTip As String = ""
    Sub New()
        param = Nothing
        trace = Nothing
        IDG += 1
        ID = IDG
    End Sub
    ''' <summary>
    ''' Seven "|"-separated fields: ID, colour as an ARGB integer, param and trace as integers, Fr,
    ''' FrFrom and bDsp. Parse reads them back in the same order.
    ''' </summary>
    Public Function aStr() As String
        Dim s() As String = Nothing
        Try
            s = New String() {ID.ToString, clr.ToArgb.ToString,
                          CInt(param).ToString, CInt(trace).ToString,
                          Fr.ToString(us), FrFrom.ToString(us), bDsp.ToString
                }

        Catch ex As Exception
        End Try
        Return Join(s, "|")
    End Function
    ''' <summary>
    ''' Commas become dots before parsing so values written with a comma decimal still read under
    ''' en-US. Any failure is swallowed: fields set before the error are kept and the rest keep
    ''' their constructor defaults.
    ''' </summary>
    Public Shared Function Parse(e1 As String) As C_Marker2
        Dim mrk As New C_Marker2
        Try
            Dim s() As String = Split(e1, "|")
            mrk.ID = Integer.Parse(s(0))
            mrk.clr = Color.FromArgb(Integer.Parse(s(1)))
            mrk.param = Integer.Parse(s(2))
            mrk.trace = Integer.Parse(s(3))
            mrk.Fr = Double.Parse(Replace(s(4), ",", "."), us)
            mrk.FrFrom = Double.Parse(Replace(s(5), ",", "."), us)
            mrk.bDsp = Boolean.Parse(s(6))
        Catch ex As Exception
        End Try

        Return mrk
    End Function
    ''' <summary>
    ''' Two markers m1 and m2 give "m1" CRLF "m2|" CRLF "|A|" CRLF "|B", where A and B are the panel
    ''' texts. The marker fields' own "|" never sits next to CRLF, so splitting on "|" CRLF "|"
    ''' cleanly separates markers, panel A and panel B.
    ''' </summary>
    Shared Function aStrVMarkers(curcirc As Integer) As String
        Dim index As Integer
        Dim rval As String = ""
        Try
            For index = 0 To vMrk2(curcirc).Length - 1
                rval &= vMrk2(curcirc)(index).aStr
                If index < vMrk2(curcirc).Length - 1 Then
                    rval &= vbCrLf
                End If
            Next
            rval += "|" & vbCrLf & "|" & panelA.aStrPnlMrk(curcirc)
            rval += "|" & vbCrLf & "|" & panelB.aStrPnlMrk(curcirc)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
        Return rval
    End Function
    ''' <summary>
    ''' Grows vMrk2, pnlMrk and pnlMrkB until curCirc is a valid index. It then replaces that
    ''' circuit's markers with one parsed marker per line of the first section. The panels are
    ''' replaced and parsed only when panel sections are present.
    ''' </summary>
    Shared Sub ParseMarker2VectorOld(e1 As String)
        Dim s() As String = Split(e1, "|" & vbCrLf & "|")
        Dim lstSmk2() As String = Split(s(0), vbCrLf)
        Dim il As Integer
        If curCirc >= vMrk2.GetLength(0) Then
            ReDim Preserve vMrk2(curCirc)
        End If
        ' An upper bound of -1 gives a zero-length array, dropping any earlier markers for this
        ' circuit.
        ReDim Preserve vMrk2(curCirc)(-1)
        If curCirc >= pnlMrk.Length Then ReDim Preserve pnlMrk(curCirc)
        If curCirc >= pnlMrkB.Length Then ReDim Preserve pnlMrkB(curCirc)
        Dim il2 As Integer = 0
        For il = 0 To lstSmk2.Length - 1
            ReDim Preserve vMrk2(curCirc)(il2)
            vMrk2(curCirc)(il2) = C_Marker2.Parse(lstSmk2(il))
            il2 += 1
        Next
        If s.Length > 1 Then
            pnlMrk(curCirc) = New Panel
            pnlMrkB(curCirc) = New Panel
            panelA.ParsePnlMrk(curCirc, s(1))
            panelB.ParsePnlMrk(curCirc, s(2))

        End If
    End Sub



    ''' <summary>
    ''' The triangle's tip sits at pt and its base lies 5 px above. Setting the Minimum flag flips
    ''' it below. For pt (100,50), the points are (100,50), (95,45), (105,45) and rct is
    ''' (95,45,10,5). With d = -5 they become (100,50), (105,55), (95,55) and rct is (95,50,10,5).
    ''' </summary>
    Public Function setRct(pt As PointF, k4 As Integer) As String
        triangleDsp.Reset()
        iFr = k4
        Dim x As Double = pt.X
        Dim y As Double = pt.Y
        Dim d As Double = 5.0
        If (trace And Enum_Marker2_Trace.Minimum) Then d *= -1
        Dim ptTri() As Point = {
            New Point(x, y),
            New Point(x - d, y - d),
            New Point(x + d, y - d)
        }
        rct = New Rectangle(x - Math.Abs(d), Math.Min(y, y - d), 2 * Math.Abs(d), Math.Abs(d))
        triangleDsp.AddPolygon(ptTri)
        setStrTip()
        Return strTip
    End Function
    ''' <summary>
    ''' Same geometry as setRct, also flipped by the Minimum trace flag.
    ''' </summary>
    Public Function setRctRetLoss(pt As PointF, k4 As Integer) As String
        triangleDsp.Reset()
        iFr = k4
        Dim x As Double = pt.X
        Dim y As Double = pt.Y
        Dim d As Double = 5.0
        If (trace And Enum_Marker2_Trace.Minimum) Then d *= -1
        Dim ptTri() As Point = {
            New Point(x, y),
            New Point(x - d, y - d),
            New Point(x + d, y - d)
        }
        rct = New Rectangle(x - Math.Abs(d), Math.Min(y, y - d), 2 * Math.Abs(d), Math.Abs(d))
        triangleDsp.AddPolygon(ptTri)
        setStrTip()
        Return strTip
    End Function
    Public Function setRctPhase(pt As PointF, k4 As Integer) As String
        triangleDsp.Reset()
        iFr = k4
        Dim x As Double = pt.X
        Dim y As Double = pt.Y
        Dim d As Double = 5.0
        ' Unlike the other two, the phase marker flips on the Maximum flag.
        If (trace And Enum_Marker2_Trace.Maximum) Then d *= -1
        Dim ptTri() As Point = {
            New Point(x, y),
            New Point(x - d, y - d),
            New Point(x + d, y - d)
        }
        rct = New Rectangle(x - Math.Abs(d), Math.Min(y, y - d), 2 * Math.Abs(d), Math.Abs(d))
        triangleDsp.AddPolygon(ptTri)
        setStrTip()
        Return strTip
    End Function
    Public Sub drawGrPath(gr As Graphics)
        ' The Using block disposes the pen after each draw, so the path is outlined in the marker
        ' colour.
        Using p As New Pen(clr)
            gr.DrawPath(p, triangleDsp)
        End Using
    End Sub
    ''' <summary>
    ''' Starts with the frequency line, then adds the value for the first set flag in this order:
    ''' Gain, RetLoss, Phase, Zin, Zout. Pixel Y is mapped back to units with y*ytg2+ya2, using grf
    ''' for dB and grfB for ohms.
    ''' </summary>
    Private Sub setStrTip()
        Dim s As String = ""
        s = String.Format("{0:##,###,### Hz}", ptFr(iFr)) & vbCrLf
        Dim cc As Integer = curCirc
        If param And Enum_Marker2_Parameter.Gain Then
            Dim d As Double = oA(cc).selRet.ptsGanancia(iFr).Y
            d = d * grf.ytg2 + grf.ya2
            s &= String.Format("{0:#,##0.## dB}", d)
        ElseIf param And Enum_Marker2_Parameter.RetLoss Then
            Dim d As Double = oA(cc).selRet.ptsRetLoss(iFr).Y
            d = d * grf.ytg2 + grf.ya2
            s &= String.Format("{0:#,##0.## dB}", d)
        ElseIf param And Enum_Marker2_Parameter.Phase Then
            Dim d As Double = oA(cc).selRet.ptsPhase(iFr).Y
            d = d - grf.yTop
            ' Maps the yTop..yBottom span onto 360 degrees. With yTop 0, yBottom 400 and Y 100,
            ' the result is 90.0º.
            d = d * 360 / (grf.yBottom - grf.yTop)
            s &= String.Format("{0:##0.0º}", d)
        ElseIf param And Enum_Marker2_Parameter.Zin Then
            Dim d As Double = oA(cc).selRet.ptsZsrc(iFr).Y
            d = d * grfB.ytg2 + grfB.ya2
            s &= String.Format("{0:#,##0.## Ω}", d)
        ElseIf param And Enum_Marker2_Parameter.Zout Then
            Dim d As Double = oA(cc).selRet.ptsZload(iFr).Y
            d = d * grfB.ytg2 + grfB.ya2
            s &= String.Format("{0:#,##0.## Ω}", d)
        End If
        strTip = s
    End Sub
    ''' <summary>
    ''' Returns the tooltip only for a displayed marker whose hit rectangle contains the point;
    ''' otherwise it returns an empty string.
    ''' </summary>
    Public Function TipStr(pt As Point) As String
        Dim s_ As String = ""
        If bDsp Then
            If Me.rct.Contains(pt) Then
                s_ = strTip
            End If
        End If
        Return s_
    End Function

End Class
Public Class NumericUpDownColumn
    Inherits DataGridViewColumn

    Public Sub New()
        MyBase.New(New NumericUpDownCell)
    End Sub

    Public Overrides Property CellTemplate() As DataGridViewCell
        Get
            Return MyBase.CellTemplate
        End Get
        Set(ByVal value As DataGridViewCell)

            ' Accepts Nothing, or a cell whose type NumericUpDownCell can be assigned to; any
            ' other cell type throws.
            If (value IsNot Nothing) AndAlso
                    Not value.GetType().IsAssignableFrom(GetType(NumericUpDownCell)) Then

                Throw New InvalidCastException("Must be a CalendarCell")
            End If
            MyBase.CellTemplate = value

        End Set
    End Property

End Class
Public Class NumericUpDownCell
    Inherits DataGridViewTextBoxCell
    Public Sub New()
        ' Shows at most two decimals; under this pattern a value of 0 displays as empty text.
        MyBase.Style.Format = "#.##"
    End Sub

    Public Overrides Sub InitializeEditingControl(ByVal rowIndex As Integer,
            ByVal initialFormattedValue As Object,
            ByVal dataGridViewCellStyle As DataGridViewCellStyle)

        ' Set the value of the editing control to the current cell value.
        MyBase.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle)
        ' The cast holds because EditType makes the grid create a NumericUpDownEditingControl.
        Dim ctrl = DirectCast(DataGridView.EditingControl,
            NumericUpDownEditingControl)
        ' NumericUpDown rejects values outside Minimum..Maximum, so the cell value must lie in
        ' that range.
        ctrl.Value = Me.Value
    End Sub

    Public Overrides ReadOnly Property EditType() As Type
        Get
            ' Return the type of the editing control that NumericUpDownCell uses.
            Return GetType(NumericUpDownEditingControl)
        End Get
    End Property

    Public Overrides ReadOnly Property ValueType() As Type
        Get
            ' Decimal matches the type of NumericUpDown.Value, so committed values need no further
            ' conversion.
            Return GetType(Decimal)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultNewRowValue() As Object
        Get
            Return 0
        End Get
    End Property
End Class
Public Class NumericUpDownEditingControl
    Inherits NumericUpDown
    Implements IDataGridViewEditingControl
    Public Property EditingControlDataGridView As DataGridView Implements IDataGridViewEditingControl.EditingControlDataGridView
    Public Property EditingControlRowIndex As Integer Implements IDataGridViewEditingControl.EditingControlRowIndex
    Public Property EditingControlValueChanged As Boolean Implements IDataGridViewEditingControl.EditingControlValueChanged
    ''' <summary>
    ''' The setter parses the text and clamps it to Minimum..Maximum: with Maximum 100, "250"
    ''' becomes 100. Text that does not parse leaves Value unchanged.
    ''' </summary>
    Public Property EditingControlFormattedValue As Object Implements IDataGridViewEditingControl.EditingControlFormattedValue
        Get
            Return Value.ToString()
        End Get
        Set(value As Object)
            Dim d As Decimal
            If Decimal.TryParse(CStr(value), d) Then Me.Value = Math.Max(Minimum, Math.Min(Maximum, d))
        End Set
    End Property
    Public ReadOnly Property EditingPanelCursor As Cursor Implements IDataGridViewEditingControl.EditingPanelCursor
        Get
            Return MyBase.Cursor
        End Get
    End Property
    Public ReadOnly Property RepositionEditingControlOnValueChange As Boolean Implements IDataGridViewEditingControl.RepositionEditingControlOnValueChange
        Get
            Return False
        End Get
    End Property
    Public Function GetEditingControlFormattedValue(context As DataGridViewDataErrorContexts) As Object Implements IDataGridViewEditingControl.GetEditingControlFormattedValue
        Return EditingControlFormattedValue
    End Function
    Public Sub ApplyCellStyleToEditingControl(style As DataGridViewCellStyle) Implements IDataGridViewEditingControl.ApplyCellStyleToEditingControl
        Font = style.Font
    End Sub
    Public Function EditingControlWantsInputKey(key As Keys, dataGridViewWantsInputKey As Boolean) As Boolean Implements IDataGridViewEditingControl.EditingControlWantsInputKey
        ' The arrow, Home and End keys stay with the control for stepping the value and moving the
        ' caret; other keys go to the grid whenever the grid wants them.
        Select Case key And Keys.KeyCode
            Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Home, Keys.End : Return True
        End Select
        Return Not dataGridViewWantsInputKey
    End Function
    Public Sub PrepareEditingControlForEdit(selectAll As Boolean) Implements IDataGridViewEditingControl.PrepareEditingControlForEdit
        ' When the grid requests it, all text is selected so typing replaces the whole number.
        If selectAll Then [Select](0, Text.Length)
    End Sub
    Protected Overrides Sub OnValueChanged(e As EventArgs)
        ' Tells the grid that the cell holds a new value.
        EditingControlValueChanged = True
        ' If the control is not yet attached to a grid, only the flag is set.
        If EditingControlDataGridView IsNot Nothing Then EditingControlDataGridView.NotifyCurrentCellDirty(True)
        MyBase.OnValueChanged(e)
    End Sub
End Class
End Namespace
