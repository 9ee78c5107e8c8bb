' Edits the list of C_Marker2 markers kept for the current circuit,
' Windipoles.vMrk2(Windipoles.curCirc), through a grid with one row per marker. On load the stored
' markers are copied into the private working array vcb, whose index follows the grid row, and
' each row is filled from it. After that, clicks and frequency edits change only vcb. OK and Apply
' copy the non-empty vcb entries back into vMrk2, and Cancel writes nothing back. Frequencies are
' held in Hz in FrFrom and shown as text with a K, M or G scale; getFr2 parses that text and
' aStrFr formats it.
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_Marker2
    ''' <summary>
    ''' en-US formatting, so numbers are written with a dot as the decimal separator whatever the
    ''' user's locale. This matches the dot-based parsing loop in getFr2.
    ''' </summary>
    Shared us As New CultureInfo("en-US", False)
    Shared fnt As Font = New Font("Arial", 11, FontStyle.Regular)
    Shared br As New SolidBrush(System.Drawing.Color.Black)
    ''' <summary>
    ''' Working copy of the markers, one entry per grid row. It grows whenever a row index past its
    ''' end is touched, shifts down when a row is removed, and reaches vMrk2 only through OK.
    ''' </summary>
    Private vcb() As C_Marker2
    Private icb As Integer = 0
    ''' <summary>
    ''' Stays False while Load fills the grid, so CellValueChanged ignores the writes made then.
    ''' </summary>
    Private bInit As Boolean = False

    ''' <summary>
    ''' Commits vcb into vMrk2 before closing with an OK result.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        OK()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    ''' <summary>
    ''' Rebuilds vMrk2(curCirc) from vcb and skips Nothing entries, so the stored indexes are
    ''' compacted: three vcb entries with entry 1 Nothing give two stored markers, at 0 and 1. Each
    ''' ReDim Preserve sets the upper bound to n, so the stored array ends with exactly the copied
    ''' count even if it was longer before.
    ''' </summary>
    Public Sub OK()
        Dim i, n As Integer

        For i = 0 To vcb.Length - 1
            If Not vcb(i) Is Nothing Then
                ReDim Preserve Windipoles.vMrk2(Windipoles.curCirc)(n)
                Windipoles.vMrk2(Windipoles.curCirc)(n) = New C_Marker2
                Windipoles.vMrk2(Windipoles.curCirc)(n).clr = vcb(i).clr
                Windipoles.vMrk2(Windipoles.curCirc)(n).param = vcb(i).param
                Windipoles.vMrk2(Windipoles.curCirc)(n).trace = vcb(i).trace
                Windipoles.vMrk2(Windipoles.curCirc)(n).bDsp = vcb(i).bDsp
                ' The stored Fr starts at the entered FrFrom, and the working copy's Fr is cleared
                ' after the copy.
                Windipoles.vMrk2(Windipoles.curCirc)(n).Fr = vcb(i).FrFrom
                Windipoles.vMrk2(Windipoles.curCirc)(n).FrFrom = vcb(i).FrFrom
                vcb(i).Fr = 0
                n += 1
            End If
        Next
        ' An empty vcb leaves the circuit with an empty array rather than Nothing.
        If vcb.Length = 0 Then ReDim Preserve Windipoles.vMrk2(Windipoles.curCirc)(-1)
    End Sub
    ''' <summary>
    ''' Closes without calling OK, so the edits held in vcb are dropped.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Commits like OK, then calls Windipoles.DSP while the dialog stays open.
    ''' </summary>
    Private Sub Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        OK()
        Windipoles.DSP()
    End Sub

    Private Sub dlg_Marker2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' bInit is set after the rows are filled, so frequency text written by setRowFromVcb
        ' during load does not pass through getFr2.
        If Windipoles.vMrk2.Length > Windipoles.curCirc AndAlso Not Windipoles.vMrk2(Windipoles.curCirc) Is Nothing Then
            ' The circuit already has a slot, so one grid row is loaded per stored marker.
            RedimvMrk2(Windipoles.vMrk2(Windipoles.curCirc).Length - 1)
        Else
            ' Otherwise the outer array is grown to reach curCirc and the circuit gets an empty
            ' marker array, so OK and RedimvMrk2 can index it. The grid starts empty.
            If Windipoles.vMrk2.Length <= Windipoles.curCirc Then ReDim Preserve Windipoles.vMrk2(Windipoles.curCirc)
            ReDim Preserve Windipoles.vMrk2(Windipoles.curCirc)(-1)
            RedimvMrk2(-1)
        End If
        bInit = True
    End Sub
    ''' <summary>
    ''' Replaces vcb with newDim+1 fresh markers copied field by field from vMrk2(curCirc). Any
    ''' missing stored array or element is created first, so the With block never reads Nothing. A
    ''' newDim of -1 gives an empty vcb and adds no rows.
    ''' </summary>
    Public Sub RedimvMrk2(ByVal newDim As Integer)
        Dim i As Integer
        ReDim vcb(newDim)
        For i = 0 To vcb.Length - 1
            vcb(i) = New C_Marker2
            If Windipoles.vMrk2(Windipoles.curCirc) Is Nothing Then
                ReDim Preserve Windipoles.vMrk2(CInt(Windipoles.curCirc))
                ReDim Preserve Windipoles.vMrk2(CInt(Windipoles.curCirc))(-1)
            End If
            If Windipoles.vMrk2(Windipoles.curCirc).Length <= i Then ReDim Preserve Windipoles.vMrk2(Windipoles.curCirc)(i)

            If Windipoles.vMrk2(Windipoles.curCirc)(i) Is Nothing Then
                Windipoles.vMrk2(Windipoles.curCirc)(i) = New C_Marker2
            End If
            With Windipoles.vMrk2(Windipoles.curCirc)(i)
                vcb(i).clr = .clr
                vcb(i).param = .param
                vcb(i).trace = .trace
                vcb(i).FrFrom = .FrFrom
                vcb(i).bDsp = .bDsp
                vcb(i).Fr = .Fr
            End With
            ' vcb(i) is filled before Rows.Add because the RowsAdded handler reads it to set the
            ' row's cells.
            DataGridView1.Rows.Add()
            ' RowsAdded has already run these two calls, and they write the same values again.
            setRowFromVcb(i)
            setRowParam(i, vcb(i).param)
        Next
        numerar()
    End Sub
    ''' <summary>
    ''' Makes parameter columns 1–5 act as one choice. Each flag tested sets its own column and
    ''' clears the other four, so when several bits are set the last one tested wins: Gain plus
    ''' Phase leaves only column 3 checked. With no bit set, all five are cleared.
    ''' </summary>
    Sub setRowParam(ByVal row As Integer, ByVal param As Integer)
        With DataGridView1
            If param And Enum_Marker2_Parameter.Gain Then
                DataGridView1.Item(1, row).Value = True
                DataGridView1.Item(2, row).Value = False
                DataGridView1.Item(3, row).Value = False
                DataGridView1.Item(4, row).Value = False
                DataGridView1.Item(5, row).Value = False
            Else : DataGridView1.Item(1, row).Value = False
            End If
            If param And Enum_Marker2_Parameter.RetLoss Then
                DataGridView1.Item(2, row).Value = True
                DataGridView1.Item(1, row).Value = False
                DataGridView1.Item(3, row).Value = False
                DataGridView1.Item(4, row).Value = False
                DataGridView1.Item(5, row).Value = False
            Else : DataGridView1.Item(2, row).Value = False
            End If
            If param And Enum_Marker2_Parameter.Phase Then
                DataGridView1.Item(3, row).Value = True
                DataGridView1.Item(1, row).Value = False
                DataGridView1.Item(2, row).Value = False
                DataGridView1.Item(4, row).Value = False
                DataGridView1.Item(5, row).Value = False
            Else : DataGridView1.Item(3, row).Value = False
            End If
            If param And Enum_Marker2_Parameter.Zin Then
                DataGridView1.Item(4, row).Value = True
                DataGridView1.Item(1, row).Value = False
                DataGridView1.Item(2, row).Value = False
                DataGridView1.Item(3, row).Value = False
                DataGridView1.Item(5, row).Value = False
            Else : DataGridView1.Item(4, row).Value = False
            End If
            If param And Enum_Marker2_Parameter.Zout Then
                DataGridView1.Item(5, row).Value = True
                DataGridView1.Item(1, row).Value = False
                DataGridView1.Item(2, row).Value = False
                DataGridView1.Item(3, row).Value = False
                DataGridView1.Item(4, row).Value = False
            Else : DataGridView1.Item(5, row).Value = False
            End If
        End With
    End Sub

    Private Sub btnAddMkr2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddMkr2.Click
        DataGridView1.Rows.Add()
        numerar()
    End Sub
    ''' <summary>
    ''' Writes the 1-based row number into column 0 of every row.
    ''' </summary>
    Sub numerar()
        Dim i As Integer
        For i = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Item(0, i).Value = (i + 1).ToString
        Next
    End Sub
    Private Sub DataGridView1_CellClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Dim col As Integer = e.ColumnIndex
        Dim row As Integer = e.RowIndex
        setDataGridView(col, row)
    End Sub
    ''' <summary>
    ''' Applies a cell click to vcb and the grid. Header clicks, which have index -1, are ignored.
    ''' vcb is grown with blank markers so the clicked row always has an entry.
    ''' </summary>
    Sub setDataGridView(ByVal col As Integer, ByVal row As Integer)
        Dim o As Object
        If col < 0 Or row < 0 Then Return
        If row >= vcb.Length Then
            ReDim Preserve vcb(row)
            For i As Integer = 0 To row
                If vcb(i) Is Nothing Then vcb(i) = New C_Marker2
            Next
        End If
        o = DataGridView1.Item(col, row)
        If o.GetType Is GetType(DataGridViewCheckBoxCell) Then
            Dim cb As DataGridViewCheckBoxCell = o
            If col >= 1 AndAlso col <= 5 Then
                Dim tmp As Enum_Marker2_Parameter = vcb(row).param
                If col < 3 Then
                    ' Column to flag value: columns 1 and 2 give 2^(col-1) = 1 and 2, columns 4
                    ' and 5 give 2^(col-2) = 4 and 8, and column 3 takes Phase. Any earlier param
                    ' is replaced, not combined.
                    tmp = 2 ^ (col - 1)
                Else
                    If col > 3 Then
                        tmp = 2 ^ (col - 2)
                    Else
                        tmp = Enum_Marker2_Parameter.Phase
                    End If
                End If
                vcb(row).param = tmp
                setRowParam(row, tmp)

            ElseIf col >= 6 AndAlso col <= 8 Then
                Dim tmp As Enum_Marker2_Trace = vcb(row).trace

                ' Trace columns 6–8 behave like radio buttons. The other two are cleared here, and
                ' the clicked cell itself is not written.
                If col = 6 Then
                    tmp = Enum_Marker2_Trace.Frequency
                    DataGridView1.Item(7, row).Value = False
                    DataGridView1.Item(8, row).Value = False
                ElseIf col = 7 Then
                    tmp = Enum_Marker2_Trace.Maximum
                    DataGridView1.Item(6, row).Value = False
                    DataGridView1.Item(8, row).Value = False

                ElseIf col = 8 Then
                    tmp = Enum_Marker2_Trace.Minimum
                    DataGridView1.Item(6, row).Value = False
                    DataGridView1.Item(7, row).Value = False
                End If
                vcb(row).trace = tmp

            ElseIf col = 11 Then
                ' The display flag toggles from vcb's value, not from the cell's, and the cell is
                ' then set to match.
                vcb(row).bDsp = Not vcb(row).bDsp
                DataGridView1.Item(11, row).Value = vcb(row).bDsp
            End If
            DataGridView1.Item(col, row).Selected = False
        ElseIf o.GetType Is GetType(DataGridViewButtonCell) Then
            ' A cancelled colour dialog leaves both vcb and the cell colour unchanged.
            With ColorDialog1
                Dim r As DialogResult = .ShowDialog
                If r = DialogResult.OK Or r = DialogResult.Yes Then
                    vcb(row).clr = .Color
                    DataGridView1.Item(col, row).Style.BackColor = .Color
                End If
            End With
            DataGridView1.Item(col, row).Selected = False
        ElseIf o.GetType Is GetType(DataGridViewTextBoxCell) Then

        End If
    End Sub

    ''' <summary>
    ''' After load only column 10, the frequency, is handled. vcb is grown to reach the row, then
    ''' getFr2 parses the text into FrFrom. Any exception is swallowed.
    ''' </summary>
    Private Sub DataGridView1_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValueChanged
        If Not bInit Then Return
        Dim row As Integer = e.RowIndex
        Dim col As Integer = e.ColumnIndex
        If col = 10 Then
            Try
                Dim o = DataGridView1.Item(e.ColumnIndex, e.RowIndex)
                Dim dt As DataGridViewTextBoxCell = o
                If vcb.Length <= row Then
                    Dim i = vcb.Length
                    ReDim Preserve vcb(row)
                    For k As Integer = i To row
                        vcb(k) = New C_Marker2
                    Next

                End If
                Dim c As DataGridViewCell = DataGridView1.Item(col, row)
                ' Replaces the typed text with the normalised form, and FrFrom receives the Hz
                ' value.
                ' Written only when it differs: Mono raises CellValueChanged for an equal value too.
                Dim v = getFr2(dt, vcb(row).FrFrom) : If Not v.Equals(c.Value) Then c.Value = v
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Fills a newly added row from vcb. When a row is added first, as btnAddMkr2 does,
    ''' setRowFromVcb grows vcb with a blank marker. Only the row at e.RowIndex is filled.
    ''' </summary>
    Private Sub DataGridView1_RowsAdded(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DataGridView1.RowsAdded
        Dim i As Integer = e.RowIndex
        setRowFromVcb(i)
        setRowParam(i, vcb(i).param)
    End Sub
    ''' <summary>
    ''' Writes a row's cells from vcb(row): the number, the trace checkbox matching vcb(row).trace,
    ''' the colour, the frequency via aStrFr and the display flag. Columns 5–8 are cleared first so
    ''' only the matching trace column ends checked. The parameter columns are left to setRowParam,
    ''' which callers run next.
    ''' </summary>
    Sub setRowFromVcb(ByVal row As Integer)
        If vcb.Length <= row Then
            ReDim Preserve vcb(row)
            For i As Integer = 0 To row
                If vcb(i) Is Nothing Then vcb(i) = New C_Marker2
            Next
        End If
        DataGridView1.Item(5, row).Value = False
        DataGridView1.Item(6, row).Value = False
        DataGridView1.Item(7, row).Value = False
        DataGridView1.Item(8, row).Value = False
        For i As Integer = 0 To DataGridView1.Columns.Count - 1
            Select Case i
                Case 0
                    DataGridView1.Item(0, row).Value = (row + 1).ToString
                ' Runs once for each of columns 1–5 and writes the same trace cell each time.
                Case 1 To 5
                    If vcb(row).trace = Enum_Marker2_Trace.Frequency Then
                        DataGridView1.Item(6, row).Value = True
                    ElseIf vcb(row).trace = Enum_Marker2_Trace.Maximum Then
                        DataGridView1.Item(7, row).Value = True
                    ElseIf vcb(row).trace = Enum_Marker2_Trace.Minimum Then
                        DataGridView1.Item(8, row).Value = True
                    End If
                Case 9 'CellStyle
                    DataGridView1.Item(9, row).Style.BackColor = vcb(row).clr
                Case 10 'fr
                    ' Written as, for example, "14.2 MHz". For rows added after load, this write
                    ' passes through CellValueChanged and getFr2, which turn it into "14.2M".
                    Dim s As String = aStrFr(vcb(row).FrFrom)
                    DataGridView1.Item(10, row).Value = s
                Case 11 'display
                    DataGridView1.Item(11, row).Value = vcb(row).bDsp
            End Select

        Next
    End Sub

    ''' <summary>
    ''' Shifts the vcb entries after the removed row down by one and trims vcb to the grid's row
    ''' count, then renumbers column 0. With four rows and row 1 removed, vcb(1) gets the old entry
    ''' 2, vcb(2) gets the old entry 3, and three entries remain.
    ''' </summary>
    Private Sub DataGridView1_RowsRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DataGridView1.RowsRemoved
        Dim ind As Integer = DataGridView1.Rows.Count - 1
        ind = e.RowIndex
        For i As Integer = ind To vcb.Length - 2
            vcb(i) = vcb(i + 1)
        Next
        ReDim Preserve vcb(DataGridView1.Rows.Count - 1)
        For i As Integer = 0 To DataGridView1.Rows.Count - 1
            DataGridView1.Item(0, i).Value = (i + 1).ToString
        Next
    End Sub

    ''' <summary>
    ''' Re-entry guard for getFr2: a nested call returns "" and leaves dec untouched.
    ''' </summary>
    Dim fb As Boolean
    ''' <summary>
    ''' Parses the cell's edited text as a frequency, stores the Hz value in dec and returns it
    ''' rounded to two decimals with a K, M or G suffix. Values below 1e6 always get K, so 500 Hz
    ''' gives "0.5K". Empty text returns "" with dec set to 0. On any exception dec gets its
    ''' previous value back, the raw text is returned and the error is logged.
    ''' </summary>
    Public Function getFr2(ByRef item As DataGridViewTextBoxCell, ByRef dec As Decimal) As String
        Dim r As String = ""
        If fb Then Return ""
        fb = True
        Dim prev As Decimal = dec
        dec = 0
        Try
            Dim dt As DataGridViewTextBoxCell = item
            Dim dtxt As String = UCase(dt.EditedFormattedValue)

            ' The exponent comes from the part after an "e", so "1.5e3" gives expo 3. A
            ' non-integer part there throws and falls to the Catch.
            Dim arrS() As String = Split(LCase(dtxt), "e")
            Dim expo As Integer = 0
            If arrS.Length > 1 Then expo = Integer.Parse(arrS(1))

            If Len(dtxt) = 0 Then Return ""
            dtxt = Replace(UCase(dtxt), " ", "")
            Dim i As Integer = 0
            Dim pos As Integer = -1
            ' Reads the leading run of digits and dots as an integer and remembers the dot
            ' position. For "14.2MHZ" the digits give 142, pos is 2 and the loop stops at i = 4,
            ' so 142 / 10^(4-1-2) = 14.2.
            Do While i < dtxt.Length AndAlso (Not (dtxt(i) < "0" OrElse dtxt(i) > "9") OrElse dtxt(i) = ".")
                If dtxt(i) = "." Then pos = i Else dec = dec * 10 + Decimal.Parse(dtxt(i))
                i += 1
            Loop
            If pos > -1 Then dec /= 10 ^ (i - 1 - pos)
            ' The scale letter may sit anywhere in the text. K is tested before M and G, and only
            ' the first match counts: "14.2MHZ" gives 14,200,000.
            If (InStr(dtxt, "K")) Then
                dec *= 1000
            ElseIf (InStr(dtxt, "M")) Then
                dec *= 1000000.0
            ElseIf (InStr(dtxt, "G")) Then
                dec *= 1000000000.0
            End If
            ' The exponent applies after the letter scale: "1.5e3" gives 1.5 × 10^3 = 1500,
            ' returned as "1.5K".
            If expo <> 0 Then dec *= 10 ^ expo
            If CDbl(dec) < 1000000 Then
                r = (Math.Round(dec / 1000, 2)).ToString(us) & "K"
            ElseIf CDbl(dec) < 1000000000 Then
                r = (Math.Round(CDbl(dec) / 1000000, 2)).ToString(us) & "M"
            Else
                r = (Math.Round(CDbl(dec) / 1000000000, 2)).ToString(us) & "G"
            End If
        Catch ex As Exception
            dec = prev
            r = CStr(item.EditedFormattedValue)
            dlg_Log.logfile(ex, "")
        Finally
            fb = False
        End Try

        Return r
    End Function
    ''' <summary>
    ''' Formats a Hz value with the largest unit it reaches, rounded to two decimals in en-US form:
    ''' 14200000 gives "14.2 MHz" and 999 gives "999 Hz". Each scaling line jumps to the label, so
    ''' smaller units are not tried.
    ''' </summary>
    Public Function aStrFr(ByVal db As Double) As String
        Dim sFreq As String = ""
        Try
            If db >= 1000000000 Then db = db / 1000000000 : sFreq = "GHz" : GoTo a
            If db >= 1000000 Then db = db / 1000000 : sFreq = "MHz" : GoTo a
            If db >= 1000 Then db = db / 1000 : sFreq = "KHz" : GoTo a
            sFreq = "Hz"
a:          sFreq = (Math.Round(db, 2)).ToString(us) & " " & sFreq
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
        End Try
        Return sFreq
    End Function

End Class
End Namespace
