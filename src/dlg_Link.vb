' Works out LC resonance for an inductor and a capacitor picked from the circuit's capacitors.
' From a typed frequency it solves f = 1/(2π√(LC)) for L or for C; from L and C it gives the
' frequency. The chosen capacitor's ID sits in id_RLC_C(0), which the Shown handler, the combo
' handler, getL_or_C and btnFres_Click all share, and vC and vID_C hold the capacitor list in
' combo order. The Shown handler has to run first, because it fills that list and sets bInit,
' which the text handlers check. Results reach the main window through Windipoles.DSP, and Cancel
' moves its history back to the position saved on Shown.
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_Link
    Public bInit As Boolean = False
    ''' <summary>
    ''' Numbers are written and parsed with this fixed en-US culture, so the decimal separator is
    ''' always a dot whatever the system locale.
    ''' </summary>
    Dim us As CultureInfo = New CultureInfo("en-US", False)

    ''' <summary>
    ''' Inductor edited by the dialog; its value is used as nanohenries and scaled by 1e-9 to
    ''' henries before any formula.
    ''' </summary>
    Public rlcL As C_RLC = New C_RLC
    ''' <summary>
    ''' Single-element array whose item 0 is the chosen capacitor's ID; 0 means none, as set when
    ''' the combo selection is cleared.
    ''' </summary>
    Public id_RLC_C(0) As Long

    ''' <summary>
    ''' Capacitors in the same order as the combo items; vID_C holds their IDs, so a combo index
    ''' maps straight to an ID.
    ''' </summary>
    Private vC() As C_RLC = {}
    Private vID_C() As Long = {}

    Public rlcLab As C_RLC = New C_RLC
    Public sXL As String = ""

    ''' <summary>
    ''' Resonance frequency in hertz; getL_or_C stores the parsed value here, and Shown displays it
    ''' again when it is positive.
    ''' </summary>
    Public Fr As Double
    ''' <summary>
    ''' Combo index to restore on Shown; it is applied only when it falls inside the current item
    ''' count.
    ''' </summary>
    Public cbIndex As Integer = -1
    ''' <summary>
    ''' Coupling factor; Shown and tbk_TextChanged accept it only in the range (0, 1].
    ''' </summary>
    Public k As Double = 1
    Public pare As C_Link = Nothing
    Private rlcC As C_RLC = Nothing
    ''' <summary>
    ''' BLSelIndex as it was when the dialog was shown; Cancel compares the history against it.
    ''' </summary>
    Private iniHist As Integer

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

        rlcL.tipo = enum_RLC.L
        rlcLab.tipo = enum_RLC.L
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        With Windipoles.wd
            ' The drop-down handler runs before ToolStripLB1's last index is read, so the
            ' comparison with iniHist sees the list as that handler leaves it.
            Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
            Dim i As Integer = .ToolStripLB1.Items.Count - 1
            If i > iniHist Then
                ' Entries the dialog's edits added are left: the history goes back to the entry
                ' current when it was shown.
                Windipoles.BLSelIndex = iniHist
            End If
            .DSP()
        End With

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
    Public Sub dlgFrResonancia_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' With a Nothing sender, the history position is not recorded, the combo is not filled and
        ' no selection is made from the ID; only vC and vID_C and the text fields are refreshed.
        If sender IsNot Nothing Then iniHist = Windipoles.BLSelIndex
        vC = C_RLC.getID_tipo(enum_RLC.C)
        ReDim vID_C(vC.Length - 1)
        Dim j As Integer
        For j = 0 To vC.Length - 1
            vID_C(j) = vC(j).ID
            If sender Is Nothing Then
            Else
                cbCapacitance.Items.Add(String.Format("{0:#0}/{1:#0}", vC(j).iNode(0), vC(j).iNode(1)))
            End If
        Next

        If cbIndex > -1 And cbIndex < cbCapacitance.Items.Count Then
            ' Setting SelectedIndex fires cbCapacitance_SelectedIndexChanged, which stores the ID
            ' and, the first time, recomputes L and redraws, all before bInit is set.
            cbCapacitance.SelectedIndex = cbIndex
            cbCapacitance.Focus()
        End If

        '-----------------------------------------------------
        If id_RLC_C(0) <= 1000 Then
        Else
            rlcC = C_RLC.getRLCByID(id_RLC_C(0))
            If rlcC Is Nothing Then
            Else
                Dim iout As Integer = Array.IndexOf(vID_C, rlcC.ID)
                If sender Is Nothing Then
                Else
                    If iout > -1 Then
                        cbCapacitance.SelectedIndex = iout
                        tbCvalue.Text = rlcC.aStrValue
                    Else
                    End If

                End If
            End If
        End If

        rlcL.tipo = enum_RLC.L
        If Len(sXL) <> 0 Then
            tbXL.Text = sXL
        End If

        ' When no capacitor ID is set, an L text longer than three characters that starts with "50
        ' " is cleared.
        If id_RLC_C(0) = 0 Then
            If tbLvalue.Text.Length > 3 Then
                If Mid(tbLvalue.Text, 1, 3) = "50 " Then
                    tbLvalue.Text = ""

                End If
            End If
        End If

        If k > 0 And k <= 1 Then
            tbk.Text = k.ToString(us)
        End If

        If Fr > 0 Then
            FrFormat(Fr)
        End If
        ' bInit is set only now, so tbk_TextChanged, which checks it, ignores the text changes
        ' made above.
        bInit = True
        tbLCvalue_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub tbLCvalue_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbCvalue.TextChanged, tbLvalue.TextChanged, tbXL.TextChanged
        Static bBusy As Boolean = False

        Dim Fres As Double = 0
        Dim L As Double = 0

        Try
            Dim dC As Decimal = 0
            If Not bInit Then Exit Sub

            If bBusy = True Then Exit Sub

            Exit Sub

        Catch ex As Exception
            Dim msg As String = ex.ToString
            dlg_Log.logfile(ex, "")
        Finally
            bBusy = False

        End Try
    End Sub

    Private Sub getL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles getL.Click
        Call getL_or_C(True)
    End Sub

    Private Sub getC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles getC.Click
        Call getL_or_C(False)
    End Sub
    ''' <summary>
    ''' Reads tbFres and solves for L when bGetL is True and a capacitor exists, otherwise for C
    ''' from rlcL; bDsp False skips the main-window redraw.
    ''' </summary>
    Public Sub getL_or_C(bGetL As Boolean, Optional ByVal bDsp As Boolean = True)
        Dim Fres As Double = 0
        Dim L As Double = 0
        Dim C As Double = 0
        Dim dFreq As Decimal

        Try
            Dim e1 As String = UCase(tbFres.Text)

            If Len(e1) = 0 Then Exit Sub

            e1 = Replace(UCase(e1), " ", "")

            Dim i As Integer = 0
            Dim point As Integer = -1
            ' Digits go into one integer with the last dot's position kept, stopping at the first
            ' other character; "14.2 MHz" becomes "14.2MHZ", giving 142 with the dot at 2 and a
            ' stop at i=4.
            While i < e1.Length
                If e1.Chars(i) < "0" OrElse e1.Chars(i) > "9" OrElse (e1.Chars(i) = ".") Then

                    If e1.Chars(i) = "." Then
                        point = CInt(i)
                    Else
                        Exit While
                    End If
                    i = i + 1
                Else
                    dFreq = dFreq * 10 + Decimal.Parse(e1.Chars(i))
                    i = i + 1
                End If
            End While
            If point > -1 Then
                ' Digits after the dot are i-1-point, here 4-1-2 = 1, so 142 / 10 = 14.2.
                Dim den As Double = 10 ^ (i - 1 - point)
                Dim dtemp As Double = dFreq
                dFreq = dtemp / den
            End If
            ' The first of K, M or G found anywhere in the text sets the multiplier, checked in
            ' that order; "14.2MHZ" becomes 14,200,000.
            If InStr(e1, "K") <> 0 Then
                dFreq *= 1000
            ElseIf InStr(e1, "M") <> 0 Then
                dFreq *= 1000000.0#
            ElseIf InStr(e1, "G") <> 0 Then
                dFreq *= 1000000000.0#
            End If

            Fres = CDbl(dFreq)

            Fr = Fres

            ' (2πf)²; for 14.2 MHz this is about 7.96e15.
            Dim F2 As Double = (2 * Math.PI * Fres) ^ 2
            If cbCapacitance.SelectedIndex > -1 Then
                id_RLC_C(0) = vC(cbCapacitance.SelectedIndex).ID
            End If

            rlcC = C_RLC.getRLCByID(id_RLC_C(0))
            ' With no capacitor found, a new type-C object takes the computed value, so the C
            ' branch also serves when nothing is selected.
            If (bGetL = False OrElse rlcC Is Nothing) Then
                If rlcC Is Nothing Then
                    rlcC = New C_RLC
                    rlcC.tipo = enum_RLC.C
                End If
                L = rlcL.value
                L *= 1.0E-09
                ' C in picofarads from L in henries: L = 1000 nH at 14.2 MHz gives 1e12 / (7.96e15
                ' × 1e-6) ≈ 125.6 pF; values above 1 are rounded to one decimal.
                C = 10 ^ 12 / (F2 * L)
                If C > 1 Then
                    C = Math.Round(C, 1)
                End If
                rlcC.value = C

                tbCvalue.Text = rlcC.aStrValue
                C *= 1.0E-12

            Else
                ' up-date value of L
                C = rlcC.value
                C *= 1.0E-12
                ' L in nanohenries from C in farads: 125.6 pF at 14.2 MHz gives about 1000 nH.
                L = 10 ^ 9 / (F2 * C)
                If L > 1 Then
                    L = Math.Round(L, 1)
                End If
                rlcL.value = L

                tbLvalue.Text = rlcL.aStrValue
            End If

            If pare IsNot Nothing Then
                If pare.rlc_Link IsNot Nothing Then
                    lblLab1.Text = "La ="
                    lblLab2.Text = "Lb ="
                    lblXL.Text = "XLb ="
                End If
            End If

            ' Reactance 1/(2πfC) with C already in farads; 125.6 pF at 14.2 MHz gives about 89.2
            ' Ω.
            lblXc.Text = "XC= " & "XLa=" & (Math.Round(1 / (2 * Math.PI * Fres * C), 2)).ToString(us) & " Ω"
            '----------------

            If bDsp Then
                Windipoles.DSP()
            End If

        Catch ex As Exception
            Dim msg As String = ex.ToString
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    Private Sub btnFres_Click(sender As System.Object, e As System.EventArgs) Handles btnFres.Click
        Dim L As Double = 0
        Dim C As Double = 0
        Dim Fres As Double = 0

        Dim F2 As Double = 0
        Try

            ' Each text is handed to its component's dblClick before value is read; if no
            ' capacitor has the stored ID, the call on Nothing throws and only the log is written.
            rlcL.dblClick(Nothing, tbLvalue.Text)
            L = rlcL.value
            L *= 1.0E-09

            Dim rlc_C As C_RLC = C_RLC.getRLCByID(id_RLC_C(0))
            rlc_C.dblClick(Nothing, tbCvalue.Text)
            C = rlc_C.value
            C *= 1.0E-12

            ' 1000 nH and 125.6 pF give 1/(2π√(1e-6 × 1.256e-10)) ≈ 14.2 MHz.
            Fres = 1 / (2 * Math.PI * Math.Sqrt(L * C))
            FrFormat(Fres)

            Windipoles.DSP()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Scales to GHz, MHz or KHz and rounds to two decimals, so 14,200,000 shows as "14.2 MHz",
    ''' which getL_or_C parses back; below 1000 no unit follows the space.
    ''' </summary>
    Public Sub FrFormat(Fres As Double)
        Dim dF As Double = Fres
        Dim s As String = ""
        If dF >= 1000000000.0# Then
            dF = dF / 1000000000.0#
            s = "GHz"
        ElseIf dF >= 1000000.0# Then
            dF = dF / 1000000.0#
            s = "MHz"
        ElseIf dF >= 1000.0# Then
            dF = dF / 1000.0#
            s = "KHz"
        End If
        tbFres.Text = (Math.Round(dF, 2)).ToString(us) & " " & s
    End Sub

    ''' <summary>
    ''' bBusy stops re-entry while the selection's own changes fire events; any exception is
    ''' swallowed.
    ''' </summary>
    Private Sub cbCapacitance_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cbCapacitance.SelectedIndexChanged
        Static bBusy As Boolean = False
        Static bLoading As Boolean = False

        Try
            If bBusy Then Exit Sub
            bBusy = True
            If cbCapacitance.SelectedIndex > -1 Then
                id_RLC_C(0) = vID_C(cbCapacitance.SelectedIndex)
                rlcC = C_RLC.getRLCByID(id_RLC_C(0))
                tbCvalue.Text = rlcC.aStrValue
                ' bLoading is a per-instance static, so only the first selection change recomputes
                ' L; later ones just show the capacitor's value.
                If bLoading = False Then
                    getL_or_C(True)
                    bLoading = True
                End If
            Else
                id_RLC_C(0) = 0
            End If
            cbIndex = cbCapacitance.SelectedIndex
        Catch ex As Exception

        Finally
            bBusy = False
        End Try
    End Sub

    '-------------------------------------
    Dim getFr_busy As Boolean
    ''' <summary>
    ''' Same parser as getL_or_C, returning hertz as Decimal; it returns 0 on empty text or while a
    ''' call is already running.
    ''' </summary>
    Public Function getFr(e1 As String) As Decimal
        Dim Fres As Decimal = 0
        Dim dFreq As Decimal
        If getFr_busy Then Return 0

        getFr_busy = True
        Try
            e1 = UCase(e1)
            If Len(e1) = 0 Then Return Fres
            e1 = Replace(UCase(e1), " ", "")

            Dim i As Integer = 0
            Dim point As Integer = -1
            While i < e1.Length
                If e1.Chars(i) < "0" OrElse e1.Chars(i) > "9" OrElse (e1.Chars(i) = ".") Then

                    If e1.Chars(i) = "." Then
                        point = CInt(i)
                    Else
                        Exit While
                    End If
                    i = i + 1
                Else
                    dFreq = dFreq * 10 + Decimal.Parse(e1.Chars(i))
                    i = i + 1
                End If
            End While
            If point > -1 Then
                Dim den As Double = 10 ^ (i - 1 - point)
                Dim dC As Double = dFreq
                dFreq = dC / den
            End If
            If InStr(e1, "K") <> 0 Then
                dFreq *= 1000
            ElseIf InStr(e1, "M") <> 0 Then
                dFreq *= 1000000.0#
            ElseIf InStr(e1, "G") <> 0 Then
                dFreq *= 1000000000.0#
            End If

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
            getFr_busy = False
        End Try
        Return dFreq

    End Function


    '-------------------------------
    Dim setFr_busy As Boolean
    ''' <summary>
    ''' Same formatting as FrFormat, with a flag that ignores nested calls.
    ''' </summary>
    Public Sub setFr(value As Double)
        If setFr_busy Then Exit Sub

        setFr_busy = True
        Dim dF As Double = value
        Dim s As String = ""
        Try

            If dF >= 1000000000.0# Then
                dF = dF / 1000000000.0#
                s = "GHz"
            ElseIf dF >= 1000000.0# Then
                dF = dF / 1000000.0#
                s = "MHz"
            ElseIf dF >= 1000.0# Then
                dF = dF / 1000.0#
                s = "KHz"
            End If
            tbFres.Text = (Math.Round(dF, 2)).ToString(us) & " " & s
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        Finally
            setFr_busy = False
        End Try

    End Sub
    Private Sub tbk_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbk.TextChanged
        Try
            If Not bInit Then Exit Sub
            Dim k As Double
            Dim s2 = Trim(tbk.Text)
            ' Partial entries such as "0", "0." and "." are ignored while typing, so no message
            ' appears mid-entry.
            If s2 <> "0" AndAlso s2 <> "0." AndAlso s2 <> "." Then
                Dim b = Double.TryParse(s2, Globalization.NumberStyles.Number Or Globalization.NumberStyles.AllowExponent, us, k)
                ' A failed TryParse leaves k at 0 and so shows the range message; a valid k
                ' updates the link, recomputes L and repaints the panel.
                If 0 < k AndAlso k <= 1 Then
                    pare.rlc_Link.value = k
                    Me.k = k
                    getL_or_C(True)
                    Windipoles.panel1.Invalidate()
                Else
                    MsgBox("Value ranges must be in between" & vbNewLine &
                           " k > 0 and k < 1.")
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Label1_Click(sender As System.Object, e As System.EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' Checking clears the selection, which through the combo handler resets the capacitor ID to 0,
    ''' and locks the combo.
    ''' </summary>
    Private Sub chkNoC_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkNoC.CheckedChanged
        If chkNoC.Checked Then
            cbCapacitance.SelectedIndex = -1
            cbCapacitance.Enabled = False
        Else
            cbCapacitance.Enabled = True
        End If
    End Sub
End Class
End Namespace
