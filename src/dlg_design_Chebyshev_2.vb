' Windows Forms dialog that designs an LC ladder filter for low-pass, high-pass, band-pass or
' band-stop response and draws it into the current Windipoles circuit between source and load. The
' radio-button handlers set the kind code S and change what the four frequency and dB boxes mean.
' The text and focus handlers keep the ripple factor epsilon, the first attenuation, the order N
' and the cutoff Fcut consistent through getData and tb_F_db_TextChanged. DoApply calls
' AddChebyshev_2, which builds a transfer function from epsilon and N, takes one coefficient per
' element by repeated polynomial division, scales the coefficients to henries and farads with the
' load R, and places components, grounds, connectors, resonance panels and a label. Applying again
' first undoes the previous application through the history index captured when the dialog was
' shown.
Imports System.Text.RegularExpressions

Namespace WinDipoles
Public Class dlg_design_Chebyshev_2
    Dim sqr2 As Double = System.Math.Sqrt(2)
    'Formulas para el Cálculo de Tn
    Dim sTn() As String = {"1", "2*w", "4*w^2-1", "8*w^3-4*w", "16*w^4-12*w^2+1", "32*w^5-32*w^3+6*w", "64*w^6-80*w^4+24*w^2-1", "128*w^7-192*w^5+80*w^3-8*w", "256*w^8-448*w^6+240*w^4-40*w^2+1", "512*w^9-1024*w^7+672*w^5-160*w^3+10*w"}
    'Formulas paar el Cálculo de Cn (Transformación de Chebyshev para filtros paso bajo)
    Dim sCn() As String = {"1", "w", "2*w^2-1", "4*w^3-3*w", "8*w^4-8*w^2+1", "16*w^5-20*w^3+5*w", "32*w^6-48*w^4+18*w^2-1", "64*w^7-112*w^5+56*w^3-7*w", "128*w^8-256*w^6+160*w^4-32*w^2+1", "256*w^9-576*w^7+432*w^5-120*w^3+9*w"}
    ''' <summary>
    ''' en-US culture used for every number parse and format in this dialog, so '.' is the decimal
    ''' separator whatever the system locale.
    ''' </summary>
    Dim us As New System.Globalization.CultureInfo("en-US")
    ''' <summary>
    ''' 0 for low-pass and high-pass, 1 for the band types; AddChebyshev_2 tests it as a Boolean.
    ''' </summary>
    Dim Q As Int32
    ''' <summary>
    ''' F(1) holds F1 or the centre frequency and F(2) holds F2 or the bandwidth, both in Hz as
    ''' getData parses them; index 0 is not used.
    ''' </summary>
    Dim F(2) As Double
    ''' <summary>
    ''' For low-pass and high-pass, A(1) and A(2) are attenuations in dB. For band types they are
    ''' the F Low and F High in Hz that getData reads from the dB boxes.
    ''' </summary>
    Dim A(2) As Double
    ''' <summary>
    ''' Load resistance, taken from the first resistor in the load group when the dialog is shown;
    ''' it scales every component value.
    ''' </summary>
    Dim R As Double
    ''' <summary>
    ''' Filter order, kept as a Double but always set from a whole number, either from tbN or from
    ''' the order search in tb_F_db_TextChanged.
    ''' </summary>
    Dim N As Double
    ''' <summary>
    ''' Filter kind: 1 low-pass, -1 high-pass, 2 band-pass, -3 band-stop. A negative value inverts
    ''' each coefficient into the high-pass form, and DoApply sends S of 2 or more to the band-pass
    ''' entry.
    ''' </summary>
    Dim S As Int32 = 1
    '----------------------------------------------------------------------------------------------
    Public bDone As Boolean = False
    ''' <summary>
    ''' Set by the Shown handler; rb_CheckedChanged returns without acting until then.
    ''' </summary>
    Dim bInit As Boolean = False
    ''' <summary>
    ''' Ripple factor; the ripple in dB is 10·log10(1+ε²), so ε = 1 gives about 3.0103 dB.
    ''' </summary>
    Dim epsilon As Double = 0.0#
    Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
    Dim arcsinh As String = "ln(x+(x*x+1)^0.5)"
    Dim Rpb As Double
    ''' <summary>
    ''' Cutoff frequency in Hz, set by tb_F_db_TextChanged or by the band-stop rule in
    ''' AddChebyshev_2; it becomes X0 for every kind except band-pass.
    ''' </summary>
    Dim Fcut As Double
    ''' <summary>
    ''' Guard for tb_F_db_TextChanged, raised while that method writes tbF1 and tbFcut. Several
    ''' handlers declare Static locals with the same name, and those hide this field.
    ''' </summary>
    Dim enUso As Boolean = False
    ''' <summary>
    ''' Saved texts of the four boxes for low-pass and high-pass, restored when the user switches
    ''' back from a band type.
    ''' </summary>
    Dim cpytb(3) As String
    ''' <summary>
    ''' Saved texts of the four boxes for band types; it starts with a 0.3 MHz bandwidth.
    ''' </summary>
    Dim cpytb2(3) As String
    ''' <summary>
    ''' Second frequency entry in Hz as getData stores it; AddChebyshev_2 turns a copy of it into
    ''' rad/s.
    ''' </summary>
    Dim F2 As Double
    ''' <summary>
    ''' Direction for calcEpsilon: True derives the dB value from tbRipple, False derives epsilon
    ''' from tbdB1.
    ''' </summary>
    Dim bModifEpsilon As Boolean = True
    ''' <summary>
    ''' Selection index when the dialog was shown, with -1 mapped to 0; doCancel steps history back
    ''' to it.
    ''' </summary>
    Dim iniHist As Int32
    '-------------------------------------------------------------------------------------------

    Public Function DoApply() As Boolean
        Dim nInd As Int32
        Dim bRes As Boolean = False
        ' Applying again first reverts the previous application, so pressing Apply twice replaces
        ' the filter instead of adding a second one, and the selection goes back to where it was
        ' when the dialog opened.
        If bDone Then
            doCancel()
            nInd = iniHist
            Windipoles.BLSelIndex = nInd
        End If
        Dim nIniBl As Int32 = Windipoles.BLSelIndex
        ' Serialized circuit before the build; it is parsed back on failure, so elements added
        ' before a failure vanish.
        Dim sBefore As String = Windipoles.aStrCircuito()
        ' S below 2 covers low-pass, high-pass and band-stop (-3); only band-pass takes the second
        ' entry, which calls the same builder, and both branches do the same follow-up.
        If S < 2 Then
            If AddChebyshev_2() Then
                ' After a build, the circuit is serialized and parsed back with the original
                ' selection index, then one history step named "Add Chebyshev II" is recorded,
                ' which doCancel can later step back from.
                Dim circ As String = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = nIniBl
                Windipoles.parseCircuitoDsp(circ)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Chebyshev II", False)
                bDone = True
                bRes = True
            End If
        Else
            If Add_PassBand_Chebyshev_2() Then
                Dim circ As String = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = nIniBl
                Windipoles.parseCircuitoDsp(circ)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Chebyshev II", False)
                bDone = True
                bRes = True
            End If
        End If
        If Not bRes Then Windipoles.parseCircuitoDsp(sBefore)
        ' The circuit is redrawn whether the build succeeded or not.
        Windipoles.wd.DSP()
        Return bRes
    End Function

    ''' <summary>
    ''' Sets the editor's history index to iniHist, passes a synthetic Escape key to
    ''' Windipoles.All_KeyDown, then restores the selection. When nothing has been applied it does
    ''' nothing, so Cancel without Apply leaves the circuit as it is.
    ''' </summary>
    Public Sub doCancel()
        If bDone Then
            Dim nInd As Int32
            Dim KeyE As New KeyEventArgs(Keys.Escape)
            Windipoles.wd.iHist = iniHist
            Windipoles.All_KeyDown(Nothing, KeyE)
            nInd = iniHist
            Windipoles.BLSelIndex = nInd
            bDone = False
        End If
    End Sub

    ''' <summary>
    ''' OK builds only if Apply has not already succeeded. The dialog stays open when the build
    ''' fails, so the user can correct the inputs.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, OK_Button.Click
        Dim bRes As Boolean = False
        If Not bDone Then
            If DoApply() Then bRes = True
        Else
            bRes = True
        End If
        If bRes Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        DoApply()
    End Sub

    ''' <summary>
    ''' Cancel reverts an applied design before it closes the dialog.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click, btnCancel.Click
        doCancel()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs once when the dialog appears. It takes R from the first resistor in the load group; if
    ''' there is none, R keeps its previous value. The box texts are then snapshotted as the initial
    ''' saved sets.
    ''' </summary>
    Private Sub dlg_design_Butterworth_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            For i As Int32 = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                With Windipoles.vRLC(Windipoles.curCirc)(i)
                    If .group = enum_groupRLC.load AndAlso .tipo = enum_RLC.R Then
                        R = .value
                        Exit For
                    End If
                End With
            Next
            ' bInit enables the radio handler from now on. cpytb2 gets a default bandwidth text,
            ' so the first switch to a band type shows 0.3 MHz in tbF2.
            bInit = True
            cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            cpytb2 = {tbF1.Text, "0.3 MHz", tbdB1.Text, tbdB2.Text}
            iniHist = Windipoles.BLSelIndex
            ' -1 means nothing is selected; 0 is used instead.
            If iniHist = -1 Then iniHist = 0
        Catch ex As Exception
            Dim sError As String = ex.ToString
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Shunt and Series boxes reuse the radio handler. When a box becomes unchecked, the sender
    ''' test in that handler returns at once.
    ''' </summary>
    Private Sub chk_Shunt_Series_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShunt.CheckedChanged, chkSeries.CheckedChanged
        rb_CheckedChanged(sender, e)
    End Sub
    Private Sub tbRipple_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRipple.TextChanged
        ' Static guard, so the tbRipple.Text write below does not re-enter this handler.
        Static enUso As Boolean = False
        Try
            If enUso Then Exit Sub
            enUso = True
            If tbRipple.Text.Length = 0 Then
                Exit Sub
            End If
            ' TryParse sets epsilon to 0 when the text does not parse, and the handler then
            ' returns without touching tbdB1.
            If Not System.Double.TryParse(tbRipple.Text, Globalization.NumberStyles.Float, us, epsilon) Then Exit Sub
            ' Zero skips the update; the GoTo leaves through Finally, so the guard is still
            ' cleared.
            If epsilon = 0.0# Then GoTo tbRipple_TextChanged_exit
            ' A negative value is replaced by 1 and the text is rewritten; the rewrite raises the
            ' event again, but the guard is already set.
            If epsilon < 0.0# Then
                epsilon = 1.0#
                tbRipple.Text = "1"
            End If
            ' dB1 equals 10·log10(1+ε²). For example, ε = 0.5 gives 10·log10(1.25) ≈ 0.9691 dB,
            ' shown rounded to four places.
            Dim dB1 As Double = -20 * Math.Log10(1 / Math.Sqrt(epsilon ^ 2 + 1))
            tbdB1.Text = Math.Round(dB1, 4).ToString(us)

            ' Marks tbRipple as the source, so calcEpsilon derives the dB value from it, then
            ' recomputes order and cutoff.
            bModifEpsilon = True
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        Finally
            enUso = False
        End Try

tbRipple_TextChanged_exit:
    End Sub
    ''' <summary>
    ''' Rpb is parsed with en-US. Bad text raises, and the error is logged and shown with Rpb
    ''' unchanged; only a successful parse triggers the recompute.
    ''' </summary>
    Private Sub tbRpb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRpb.TextChanged
        Try
            Rpb = System.Double.Parse(tbRpb.Text, us)
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub rb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLP.CheckedChanged, rbPB.CheckedChanged, rbHP.CheckedChanged, rbSB.CheckedChanged
        ' Handles all four kind buttons. Each switch raises the event for both the button being
        ' cleared and the one being checked, and only the checked one gets past the sender test.
        Static enUso As Boolean = False
        Static bCheckOld As Int32 = -100
        Try
            If sender IsNot Nothing AndAlso Not sender.checked Then GoTo rb_CheckedChanged_Exit
            If enUso Then GoTo rb_CheckedChanged_Exit
            enUso = True
            ' Exit Sub inside Try still runs Finally, so the guard is cleared even before
            ' initialization.
            If Not bInit Then Exit Sub
            ' bCheckOld keeps the previous kind, which tells which saved set the current texts
            ' belong to; -100 means no switch has happened yet.
            bCheckOld = S
            ' The array order LP, HP, PB, SB maps index 0 to 3 onto S = 1, -1, 2, -3.
            Dim aCheckbox() As Boolean = {rbLP.Checked, rbHP.Checked, rbPB.Checked, rbSB.Checked}
            Dim index As Int32 = Array.IndexOf(aCheckbox, True)
            If index < 0 Then Throw New Exception("Couldn't find filter type")
            If index = 0 Then
                S = 1
            ElseIf index = 1 Then
                S = -1
            ElseIf index = 2 Then
                S = 2
            ElseIf index = 3 Then
                S = -3
            End If
            If index < 2 Then
                Q = 0
            Else
                Q = 1
            End If
            ' Entering low-pass or high-pass: the current texts go into the band set if the
            ' previous kind was a band type, otherwise into the low/high set. F2 is restored from
            ' the low/high set, and the dB boxes are restored only when coming from a band type.
            If S = 1 OrElse S = -1 Then
                If bCheckOld <> -100 AndAlso bCheckOld <> 1 AndAlso bCheckOld <> -1 Then
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                Else
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                lblFrAtt.Text = "Frequency    Attenuation"
                lblF1.Text = "        F1"
                lblF2.Text = "        F2"
                lbldB1.Text = "dB"
                lbldB2.Text = "dB"
                tbF2.Text = cpytb(1)
                If bCheckOld <> -100 AndAlso bCheckOld <> 1 AndAlso bCheckOld <> -1 Then
                    tbdB1.Text = cpytb(2)
                    tbdB2.Text = cpytb(3)
                End If
                tbdB1.ReadOnly = False
                tbdB2.ReadOnly = False
                tbdB1.Visible = True
                tbdB2.Visible = True
                lbldB1.Visible = True
                lbldB2.Visible = True
            Else
                ' Entering a band type: the current texts go into the low/high set when the
                ' previous kind was LP or HP, otherwise into the band set. The dB boxes become
                ' hidden read-only holders of F Low and F High, which get_F_low_High fills from
                ' the F values left by the last getData.
                If (bCheckOld <> -100 AndAlso bCheckOld = 1) OrElse bCheckOld = -1 Then
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                Else
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                tbdB1.Visible = False
                tbdB2.Visible = False
                lbldB1.Visible = False
                lbldB2.Visible = False
                lblFrAtt.Text = ""
                lblF1.Text = "Fcenter"
                lblF2.Text = "Bandwidth"
                lbldB1.Text = "F Low"
                lbldB2.Text = "F High"
                tbF2.Text = cpytb2(1)
                tbdB1.ReadOnly = True
                tbdB2.ReadOnly = True
                get_F_low_High()
            End If

            ' Strips a unit suffix from the dB boxes. The regex class matches G, M, K or '|'
            ' regardless of case, and the text before the first match is kept, so "1.5 MHz"
            ' becomes "1.5 ". A match at position 0 ends the handler; tbdB1 is rewritten only when
            ' the kept prefix parses, tbdB2 always.
            Dim sVerb As String = tbdB1.Text
            Dim m As Match = Regex.Match(sVerb, "[G|M|K]", RegexOptions.IgnoreCase)
            If m.Success Then
                If m.Index = 0 Then GoTo rb_CheckedChanged_Exit
                sVerb = Mid(sVerb, 1, m.Index)
                Dim dVal As Double
                If Not System.Double.TryParse(sVerb, Globalization.NumberStyles.Float, us, dVal) Then GoTo rb_CheckedChanged_Exit
                tbdB1.Text = sVerb
            End If

            sVerb = tbdB2.Text
            m = Regex.Match(sVerb, "[G|M|K]", RegexOptions.IgnoreCase)
            If m.Success Then
                If m.Index = 0 Then GoTo rb_CheckedChanged_Exit
                sVerb = Mid(sVerb, 1, m.Index)
                tbdB2.Text = sVerb
            End If

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sErr As String = ex.ToString
            MsgBox(ex.ToString)
        Finally
            enUso = False
        End Try

rb_CheckedChanged_Exit:

    End Sub
    ''' <summary>
    ''' Parses the box texts by hand into F, F2 and A: spaces are removed, the text is uppercased,
    ''' leading digits and points are read, and a unit letter scales the result. For example, "1.5
    ''' MHz" becomes "1.5MHZ", the digits give 15, and the point at index 1 with reading stopped at
    ''' index 3 gives 15/10 = 1.5, which M turns into 1.5e6.
    ''' </summary>
    Sub getData()
        Dim e1 As Decimal
        Try
            Dim aPrevFrFin() As String = {}
            ' Low-pass and high-pass read two boxes; band types read all four, with the dB boxes
            ' holding F Low and F High. Entry 0 is empty so that j matches the F and A indices.
            If S < 2 AndAlso Not S = -3 Then
                aPrevFrFin = {"", tbF1.Text, tbF2.Text}
            Else
                aPrevFrFin = {"", tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            End If
            ' Both arrays are cleared so that boxes skipped or left empty read as 0.
            Array.Clear(A, 0, A.Length)
            Array.Clear(F, 0, F.Length)
            Dim nChar As Int32
            For j As Int32 = 1 To aPrevFrFin.Length - 1
                Try
                    Dim sverb As String = UCase(aPrevFrFin(j))
                    ' An empty box stops the loop, and every later entry stays 0.
                    If Len(sverb) = 0 Then
                        Exit For
                    End If
                    sverb = Replace(UCase(sverb), " ", "")
                    Dim nPos As Int32 = -1
                    nChar = 0
                    ' Reading stops at the first character that is neither a digit nor a point;
                    ' nPos records where a point was seen.
                    While nChar < sverb.Length AndAlso ((sverb(nChar) >= "0" AndAlso sverb(nChar) <= "9") OrElse sverb(nChar) = ".")
                        If sverb(nChar) = "." Then
                            nPos = nChar
                            nChar = nChar + 1
                        Else
                            e1 = e1 * 10 + Decimal.Parse(sverb(nChar))
                            nChar = nChar + 1
                        End If
                    End While
                    If nPos > -1 Then
                        ' Divides by 10 to the number of digits after the point, which is
                        ' nChar−1−nPos.
                        e1 = e1 / 10 ^ (nChar - 1 - nPos)
                    End If
                    ' The unit letters are tested in the order K, M, G anywhere in the text, and
                    ' only the first one found scales the value.
                    If InStr(sverb, "K") Then
                        e1 = e1 * 1000
                    ElseIf InStr(sverb, "M") Then
                        e1 = e1 * 1000000.0#
                    ElseIf InStr(sverb, "G") Then
                        e1 = e1 * 1000000000.0#
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Dim sError As String = ex.ToString
                Finally
                End Try
                ' Entries 1 and 2 go to F, with entry 2 also copied to F2; entries 3 and 4 go to
                ' A(1) and A(2).
                If j < 3 Then
                    F(j) = e1
                    If j = 2 Then
                        F2 = e1
                    End If
                Else
                    A(j - 2) = e1
                End If
                ' e1 is the running total for the digit loop, so it must be reset before the next
                ' box.
                e1 = 0
            Next

            ' Band types stop here. For low-pass and high-pass, the dB boxes are read as plain
            ' en-US numbers into A; a box that is not numeric or fails to parse leaves its entry
            ' at 0.
            If S > 1 OrElse S = -3 Then Exit Sub
            Try
                If IsNumeric(tbdB1.Text) Then
                    Dim val As System.Double = Double.Parse(tbdB1.Text, us)
                    A(1) = val
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sError As String = ex.ToString
            End Try
            Try
                If IsNumeric(tbdB2.Text) Then
                    Dim val2 As System.Double = Double.Parse(tbdB2.Text, us)
                    A(2) = val2
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sError As String = ex.ToString
            End Try
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sError As String = ex.ToString
            MsgBox(ex.Message)
        End Try
        Return
    End Sub
    ''' <summary>
    ''' This runs when any of the four frequency or dB boxes loses focus. Band types hold F Low and
    ''' F High in the dB boxes, so they keep the typed ripple.
    ''' </summary>
    Private Sub tbdB1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbF1.LostFocus, tbF2.LostFocus, tbdB1.LostFocus, tbdB2.LostFocus
        ' Static guard against re-entry while the boxes are rewritten below.
        Static enUso As Boolean = False
        If enUso Then Exit Sub
        ' Band types return at once, because their dB boxes hold frequencies and not attenuations.
        If S > 1 OrElse S = -3 Then Exit Sub
        Dim sVerb As String
        ' This local F hides the F array field. It holds the number in tbdB1, taken from the
        ' prefix when a unit letter is present; text that does not parse leaves it 0.
        Dim F As Double
        Try
            enUso = True
            sVerb = tbdB1.Text
            Dim m As Match = Regex.Match(sVerb, "[G|M|K]", RegexOptions.IgnoreCase)
            If m.Success Then
                If m.Index = 0 Then GoTo tbdB1_LostFocus_Exit
                sVerb = Mid(sVerb, 1, m.Index)
                If Not System.Double.TryParse(sVerb, Globalization.NumberStyles.Float, us, F) Then GoTo tbdB1_LostFocus_Exit
                tbdB1.Text = sVerb
            Else
                System.Double.TryParse(sVerb, Globalization.NumberStyles.Float, us, F)
            End If

            sVerb = tbdB2.Text
            m = Regex.Match(sVerb, "[G|M|K]", RegexOptions.IgnoreCase)
            If m.Success Then
                If m.Index = 0 Then GoTo tbdB1_LostFocus_Exit
                sVerb = Mid(sVerb, 1, m.Index)
                tbdB2.Text = sVerb
            End If

            ' Converts |dB| to ε = sqrt(10^(dB/10)−1): 3 dB gives about 0.9976 and 1 dB gives
            ' about 0.5088.
            Dim dB As Double = Math.Abs(F)
            Dim v As Double = 10 ^ (dB / 10) - 1
            epsilon = Math.Sqrt(v)
            ' Values outside (0, 5) reset to 1. ε = 5 corresponds to about 14.15 dB, and 0 dB
            ' gives ε = 0, which also resets.
            If epsilon <= 0.0# OrElse epsilon >= 5 Then epsilon = 1.0
            ' Writing tbRipple raises its TextChanged, which rewrites tbdB1 from ε and recomputes;
            ' calcEpsilon then runs with the current bModifEpsilon.
            tbRipple.Text = Math.Round(epsilon, 4).ToString(us)
            calcEpsilon()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            ' Any exception leaves ε at 1.
            epsilon = 1.0
        Finally
            enUso = False
        End Try
tbdB1_LostFocus_Exit:
    End Sub

    ''' <summary>
    ''' Not attached through Handles in this class; the other handlers, tbCalc and AddChebyshev_2
    ''' call it. It returns immediately while the enUso field is set.
    ''' </summary>
    Private Sub tb_F_db_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            If enUso Then Exit Sub
            getData()
            Dim aF() As String = {"tbf1", "tbf2", "tbdb1", "tbdb2"}
            Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
            Dim F2_cut As Double = F(2)
            ' For high-pass or band-stop, an F2 below F1 gives F2_cut = F2 + (F1 − F2), which
            ' equals F1: F1 = 10 MHz with F2 = 5 MHz gives 10 MHz. Here it serves only in the
            ' positive-product test below.
            If S = -1 OrElse S = -3 Then
                If F(2) < F(1) Then
                    F2_cut = F(2) + (F(1) - F(2))
                End If
            End If
            Try
                ' N is taken from tbN when it is numeric; a parse error is logged and N is kept.
                If IsNumeric(tbN.Text) Then
                    N = Int32.Parse(tbN.Text, us)
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            End Try

            ' The order search runs only for low-pass and high-pass when both attenuations and
            ' both frequencies give positive products; otherwise N just comes from tbN.
            If A(1) * A(2) > 0 AndAlso F(1) * F2_cut > 0 AndAlso Not rbSB.Checked AndAlso Not rbPB.Checked Then
                Dim a_error As Double = 1.0
                Dim a_target As Double = 10.0
                Dim a_max As Double = A(2)
                Dim a_Max_min As Double = 1000
                Dim N_min As Int32 = 2
                Dim cRes As Boolean = True
                Dim cSender As New CSender(0, False)
                Dim KF As Double
                ' Tries orders 2 to 9, computing the attenuation at the frequency ratio w =
                ' larger/smaller as 10·log10(1+ε²·Cn(w)²). sCn follows P(n+1) = 2w·P(n) − P(n−1)
                ' from 1 and w, and the first order reaching A(2) wins; if none does, the order is
                ' 2. For example, with ε = 1, w = 2 and A(2) = 20, order 2 gives Cn = 7 and 16.99
                ' dB, while order 3 gives Cn = 26 and 28.31 dB, so N = 3.
                For KF = 2 To 9
                    Dim epsilonKF2 As String = (epsilon * epsilon).ToString(us)
                    Dim Cn As String = epsilonKF2 & "*(" & sCn(KF) & ")^2"
                    Dim dB As String = "10*log10(1+" & Cn & ")"
                    dB = Replace(dB, "w", "(" & (Math.Max(F(1), F(2)) / Math.Min(F(1), F(2))).ToString(us) & ")")
                    Dim F0 As New formulas2(0, dB, False)
                    ' After substitution no variable is left, so the value is read as the real
                    ' part of coefficient 0.
                    Dim a_Actual As Double = F0.retCoef.coef(0).C(0)
                    If a_Actual >= a_max Then
                        a_Max_min = a_Actual
                        N_min = KF
                        Exit For
                    End If
                Next
                N = N_min
                tbN.Text = N.ToString()

                ' When the first attenuation is within 0.1 dB of 3 dB, the cutoff is F1 itself.
                If Math.Abs(A(1) - 3) < 0.1 Then
                    Fcut = F(1)
                Else
                    Dim subEq As String = (0.12201845430196334 / epsilon ^ 2).ToString(us) & "-(" & sCn(N) & ")^2"
                    ' Otherwise the cutoff is a root in x of 1/sqr(1+ε²) − Cn(w)² with w = x/F1,
                    ' since Fmin still equals F(1) at the substitution. The search range is
                    ' [1.001·F1, 1.2·F1] when A(1) is below 3, else [F1/1.001, F1].
                    subEq = "1/sqr(1+" & (epsilon ^ 2).ToString(us) & ")-(" & sCn(N) & ")^2"
                    Dim Fmin As Double = F(1)
                    subEq = Replace(subEq, "w", "(x/" & Fmin.ToString(us) & ")")
                    Dim Fmax As Double = F(1) * 1.1
                    If A(1) < 3 Then
                        Fmin = F(1) * 1.001
                        Fmax = F(1) * 1.2
                    Else
                        Fmin = F(1) / 1.001
                        Fmax = F(1)
                    End If
                    Dim csol() As complejos = complejos.busquedaDicotomica(cSender, Fmin, Fmax, subEq)
                    ' With no root, the search is retried with w = Fmin/x, where Fmin is now the
                    ' adjusted lower limit. If that also finds nothing, reading csol(0) throws,
                    ' and the outer handler logs it with Fcut unchanged.
                    If csol Is Nothing OrElse csol.Length < 1 OrElse csol(0) Is Nothing Then
                        subEq = "1/sqr(1+" & (epsilon ^ 2).ToString(us) & ")-(" & sCn(N) & ")^2"
                        subEq = Replace(subEq, "w", "(" & Fmin.ToString(us) & "/x)")
                        csol = complejos.busquedaDicotomica(cSender, Fmin, Fmax, subEq)
                    End If
                    Fcut = csol(0).C(0)

                End If
                ' enUso is raised so that any re-entry from these text writes returns at once;
                ' tbF1 is rewritten with units by setFr.
                enUso = True
                setFr(tbF1, F(1))
                setFr(tbFcut, Fcut)
                enUso = False
            Else
                Try
                    If IsNumeric(tbN.Text) Then
                        N = Int32.Parse(tbN.Text, us)
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sError As String = ex.ToString
        End Try
    End Sub


    Function AddChebyshev_2() As Boolean
        ' Builds the whole filter and returns True, or returns False before or during building. In
        ' order, it refreshes the inputs, checks order and frequencies, picks the reference
        ' frequency, computes the transfer function, divides it repeatedly for N coefficients,
        ' scales them to L and C, places components and panels, moves the load and adds a label. A
        ' False return lets DoApply restore the earlier circuit.
        Dim nMax As Int32
        Dim F2_cut As Double = F(2)
        ' F2_cut and F2_track are read again after the refresh below calls getData, so they hold
        ' the current field values. F2_cut is replaced only when the high-pass or
        ' notch rule applies.
        Dim F2_track As Double = F2
        ' The recompute runs first, so F, F2, A, N and Fcut match the boxes before any value is
        ' used.
        Try
            tb_F_db_TextChanged(Nothing, Nothing)
            F2_cut = F(2)
            F2_track = F2
            If S = -1 OrElse S = -3 Then
                If F(2) < F(1) Then
                    F2_cut = F(2) + (F(1) - F(2))
                End If
            End If
            ' Band types also refresh the F Low and F High boxes.
            If S = 2 OrElse S = -3 Then get_F_low_High()
        Catch ex As Exception
            Return False
        End Try

        Dim bRatio As Boolean = False
        Dim Fcent As Double = F(1)
        Dim Flow As Double = F(1)
        Dim Fhigh As Double = F2_cut
        '==================================================================================================================
        Try
            ' F2_track is now in rad/s: a 2 MHz bandwidth becomes about 1.2566e7.
            F2_track *= 2 * System.Math.PI
            ' Band types take ε directly from tbRipple, and unparsable text returns False. Flow
            ' and Fhigh become Fcent ∓ F2_track/2 when both factors are nonzero.
            If S = 2 OrElse S = -3 Then
                Try
                    epsilon = System.Double.Parse(tbRipple.Text, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Return False
                End Try
                If Fcent * F2_track <> 0.0# Then
                    Flow = Fcent - F2_track / 2.0#
                    Fhigh = Fcent + F2_track / 2.0#
                End If
            End If
            ' Band types need an order from 1 to 10 in tbN, parsed with the current culture, and
            ' nonzero frequencies. The check that follows narrows every kind to 2 to 9.
            If S >= 2 OrElse S = -3 Then
                Try
                    N = Int32.Parse(tbN.Text)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Return False
                End Try
                If N < 1 OrElse N > 10 Then Return False
                If Fcent * F2_track = 0.0# OrElse Flow * Fhigh = 0.0# Then Return False
            End If

            ' Orders outside 2 to 9 are refused for every filter type, before any element is
            ' added.
            If N > 9 OrElse N < 2 Then Return False
            Dim nCounter As Int32 = 0
            ' PtOffset starts as the point desplazarRLC_src returns for (0,0). When hay_RLC_nuevos
            ' is False, PtSrc.X becomes the load point's X minus the source point's X, and that
            ' amount is passed with a minus sign to desplazarRLC_load, whose returned point
            ' becomes the start of the build.
            Dim PtOffset As Point = Windipoles.desplazarRLC_src(0, 0)
            Dim PtSrc As New Point(0, 0)
            If Not Windipoles.hay_RLC_nuevos() Then
                PtSrc = Windipoles.desplazarRLC_load(0, 0)
                PtSrc.X = PtSrc.X - PtOffset.X
            End If

            PtOffset = Windipoles.desplazarRLC_load(nCounter - PtSrc.X, 0)
            Dim nFator As Int32 = Windipoles.vFr(Windipoles.curCirc).Length
            ' One extra empty slot is added to vFr here; the final rebuild of vFr drops Nothing
            ' entries.
            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(nFator)
            Dim PtFr() As Point = {New Point(PtOffset.X, PtOffset.Y), New Point(0, 0)}
            Dim rlc1 As C_RLC
            Dim ValA1 As Double
            Dim Rval As Double
            Dim PtFi As Point
            Dim X0 As Double
            Dim X As Double
            Dim nNextShuntTag As Int32
            Dim KF As Int32
            Dim sLetter As String
            Dim sBandwidth As String
            Dim nSign As Int32
            ' nSign picks which attenuation entry drives X: index 1 when A(2) > A(1), otherwise 2.
            ' nFator is then reused as the index of an entry of exactly 3 dB.
            nSign = IIf(A(2) > A(1), 1, 2)
            nFator = Array.IndexOf(A, 3.0#)
            ' For band-pass, X is the bandwidth F(2). For low-pass and high-pass it is the
            ' frequency of a 3 dB entry if there is one, else F/(10^(A/10)−1)^(1/(2N)): F = 10
            ' MHz, A = 20 dB and N = 3 give 99^(1/6) ≈ 2.15, so X ≈ 4.65 MHz. For band-stop, Fcut
            ' becomes F1 plus the bandwidth in Hz, since the 2π cancels, and X = F1. X becomes X0
            ' only for band-pass.
            If Not S < 2 Then
                X = F(2)
            Else
                If nFator > -1 AndAlso Not S = -3 Then
                    X = F(nFator)
                ElseIf S = -3 Then
                    Fcut = F(1) + F2_track / (2 * System.Math.PI)
                    X = F(1)
                Else
                    X = F(nSign) / ((10 ^ (0.1 * A(nSign))) - 1) ^ (0.5 / N)
                End If
            End If

            ' +1 puts the first element in series position and −1 in shunt position; the tag flips
            ' after every element.
            nNextShuntTag = IIf(chkSeries.Checked, 1, -1)
            sLetter = "LOW "
            sBandwidth = "PASS"
            If S < 0 Then
                sLetter = "HIGH "
            End If
            ' Q is an Int32 used as a Boolean. In Q And (S < 0) the bitwise And with True = −1 is
            ' nonzero only for a band type with negative S.
            If Q Then
                sLetter = "BAND"
            End If
            If Q And S < 0 Then
                sBandwidth = "STOP"
            End If
            ' Shunt-first layouts start with a horizontal connector one cell wide.
            If chkShunt.Checked Then
                rlc1 = Windipoles.nouRLC(PtFr, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1.0#)
                PtFr = {New Point(PtOffset.X + Windipoles.ln, PtOffset.Y), New Point(0, 0)}
                PtOffset.X = PtOffset.X + Windipoles.ln
            End If
            Windipoles.desplazarRLC_load(Windipoles.ln, 0)
            ' The arrays are indexed 1 to N. arrFPanels has an extra slot N+1 because each
            ' low-pass or high-pass element also registers in panel KF+1.
            Dim arrCoef(N) As Double
            Dim arrFPanels(N + 1) As C_Resonance_Panel
            Dim arrF(N) As Double
            Dim KSerie As Int32 = nNextShuntTag
            ' K0 is the geometric mean of Flow and Fhigh.
            Dim K0 As Double = Math.Sqrt(Flow * Fhigh)

            If True Then
            Else ' no se usa pero dejo el comentario porque da una idea de los simbolos para ca´culos de filtros pasobanda
                Flow = F(1) - F2_track / 2.0#
                Fhigh = Flow + F2_track
                K0 = Math.Sqrt(Flow * Fhigh)
            End If
            ' W0 is 2π·Fcut, or 2π·F1 (the centre) for band-pass. Cn_2Poles = W0² gives each band
            ' partner the value 1/(W0²·value), resonant at W0 since ω²LC = 1: 1 µH at 10 MHz gives
            ' W0² ≈ 3.948e15 and C ≈ 253 pF.
            Dim W0 As Double = 2 * Math.PI * Fcut
            If S = 2 Then
                W0 = 2 * Math.PI * F(1)
            End If
            Dim Cn_2Poles As Double = W0 ^ 2
            Dim Cn_4Poles As String = "1/(1+(" & (epsilon * epsilon).ToString(us) & "*(" & sTn(N) & ")^2))"
            Dim bUsaCn4 As Boolean = True
            ' Beta = asinh(1/ε)/N; with ε = 1 and N = 2 this is 0.8814/2 ≈ 0.4407.
            Dim RippledB As Complex = New Complex(1 / epsilon)
            Dim Beta As Complex = Complex.opASinH(RippledB) / New Complex(N)
            Dim s1 As String = ""
            If bUsaCn4 Then '-------  Cn^4 --------
                ' The arrays hold 2N zeros and 2N poles, two of each per i.
                Dim arrH() As Complex = New Complex(2 * N - 1) {}
                Dim arrS() As Complex = New Complex(2 * N - 1) {}
                Dim Poli_s As Polynomial = Polynomial.GetPolyomial("s")
                Dim Nume As Polynomial = New Polynomial(1)
                Dim Den As Polynomial = New Polynomial(1)
                ' For each i, θ = π(2i−1)/(2N). The zeros are ±1/(−j·cosθ) = ±j/cosθ on the
                ' imaginary axis. The poles are sinhβ·sinθ + j·coshβ·cosθ and its mirror, with
                ' opposite real part and the same imaginary part. With N = 2 and ε = 1, θ = π/4
                ' gives zeros ±j1.414 and poles ±0.3218 + j0.7769. θ = 3π/4 gives the same zeros
                ' again, so the numerator is (s²+2)².
                For i As Int32 = 1 To N
                    Dim Num As New Complex(Math.PI * (2 * i - 1) / (2 * N))
                    arrS(2 * i - 2) = Complex.one / (-Complex.i * Complex.opCos(Num))
                    arrS(2 * i - 1) = -arrS(2 * i - 2)
                    Nume *= (Poli_s - New Polynomial(arrS(2 * i - 1))) * (Poli_s - New Polynomial(arrS(2 * i - 2)))
                    arrH(2 * i - 2) = Complex.opSinH(Beta) * Complex.opSin(Num)
                    arrH(2 * i - 1) = -arrH(2 * i - 2)
                    Dim aTerm As Complex = Complex.i * Complex.opCosH(Beta) * Complex.opCos(Num)
                    arrH(2 * i - 2) += aTerm
                    arrH(2 * i - 1) += aTerm
                    Den *= (Poli_s - New Polynomial(arrH(2 * i - 2))) * (Poli_s - New Polynomial(arrH(2 * i - 1)))
                Next
                Dim k As Complex = Nothing
                ' Both polynomials are rounded before being written as the text s1 =
                ' (numerator)/(denominator).
                Nume.Round()
                Den.Round()
                s1 = "(" & Nume.toStringPoly & ")/(" & Den.toStringPoly & ")"
            End If
            Dim fOrig As New formulas2(0, s1, False)
            Dim cSBig As New CSender(0, True)
            ' complejos.redondeo is a shared flag, so clearing it here affects every later
            ' complejos calculation as well.
            complejos.redondeo = False
            ' Each pass divides the current rational function. The quotient's leading factor, the
            ' text before "+(", becomes coefficient KF: "2.5*s+(...)" gives 2.5, and a factor
            ' without '*' gives 1. The remainder after "+(" is split at "/" into numerator
            ' arrFr(0) and denominator arrFr(1).
            For KF = 1 To N
                Dim cDiv As New C_Division(fOrig, True, cSBig, fOrig.ret.factor, fOrig.ret.den)
                Dim l As Int32 = InStr(cDiv.ret.sVerb(0), "+(")
                Dim Factor As String = Mid(cDiv.ret.sVerb(0), 1, l - 1)
                Dim arrFactors() As String = Split(Factor, "*")
                If arrFactors.Length = 1 Then
                    arrCoef(KF) = 1.0
                Else
                    arrCoef(KF) = System.Double.Parse(arrFactors(0), us)
                End If
                Dim arrFr() As String = Split(Mid(cDiv.ret.sVerb(0), l + 1), "/")
                Dim ff As New formulas2(0, arrFr(1), False)
                arrFr(1) = ""
                ' Each side is rebuilt from its highest power down, dropping terms below 0.01 in
                ' magnitude. Coefficients 2, 0.005 and 3 for s^0 to s^2 give "3*s^2+2", and "+-"
                ' is folded to "-".
                Dim dFactor1 As Double = ff.retCoef.coef(ff.retCoef.coef.Length - 1).C(0)
                For i As Int32 = ff.retCoef.coef.Length - 1 To 0 Step -1
                    Dim dValor As System.Double = ff.retCoef.coef(i).C(0)
                    If Math.Abs(dValor) < 0.01 Then
                        ff.retCoef.coef(i).C(0) = 0.0
                        Continue For
                    End If
                    arrFr(1) &= ff.retCoef.coef(i).C(0).ToString(us)
                    If i > 0 Then
                        arrFr(1) &= "*s"
                        If i > 1 Then arrFr(1) &= "^" & i.ToString
                    End If
                    arrFr(1) &= "+"
                Next
                arrFr(1) = Mid(arrFr(1), 1, Len(arrFr(1)) - 1)
                arrFr(1) = Replace(arrFr(1), "+-", "-")

                Dim fo As New formulas2(0, arrFr(0), False)
                arrFr(0) = ""
                Dim dFactor2 As Double = fo.retCoef.coef(fo.retCoef.coef.Length - 1).C(0)
                For i As Int32 = fo.retCoef.coef.Length - 1 To 0 Step -1
                    Dim dValor As System.Double = fo.retCoef.coef(i).C(0)
                    If Math.Abs(dValor) < 0.01 Then
                        fo.retCoef.coef(i).C(0) = 0.0
                        Continue For
                    End If
                    arrFr(0) &= fo.retCoef.coef(i).C(0).ToString(us)
                    If i > 0 Then
                        arrFr(0) &= "*s"
                        If i > 1 Then arrFr(0) &= "^" & i.ToString
                    End If
                    arrFr(0) &= "+"
                Next
                arrFr(0) = Mid(arrFr(0), 1, Len(arrFr(0)) - 1)
                arrFr(0) = Replace(arrFr(0), "+-", "-")
                ' The side with the larger leading coefficient, or with more terms, goes on top,
                ' so the remainder is inverted before the next division. This continued-fraction
                ' step yields one ladder element per pass.
                If Math.Abs(dFactor1) > Math.Abs(dFactor2) OrElse ff.retCoef.coef.Length > fo.retCoef.coef.Length Then
                    s1 = "(" & arrFr(1) & ")/(" & arrFr(0) & ")"
                Else
                    s1 = "(" & arrFr(0) & ")/(" & arrFr(1) & ")"
                End If
                fOrig = New formulas2(0, s1, False)
                ' When no "/" is left there is no remainder, and the loop ends early with KF below
                ' N+1.
                If InStr(fOrig.retEq, "/") = 0 Then
                    Exit For
                End If
            Next

            ' When the loop stopped early, the last coefficient is the leading numeric factor of
            ' the remaining expression, or 1 when it has none.
            If KF < N Then
                Dim arrFr() As String = Split(fOrig.retEq, "*")
                If arrFr.Length = 1 Then
                    arrCoef(N) = 1.0
                Else
                    arrCoef(N) = System.Double.Parse(arrFr(0), us)
                End If
            End If
            complejos.redondeo = False
            '=================================================================================================================

            nNextShuntTag = KSerie
            ' X0 is Fcut for every kind except band-pass, which uses X, the bandwidth F(2).
            X0 = Fcut
            If S = 2 Then X0 = X
            For KF = 1 To N
                If S > 0 Then
                    ' This turns each coefficient into a component value at X0. With g = 1, X0 =
                    ' 10 MHz and R = 50 ohm: series L = 50/(2π·1e7) ≈ 796 nH and shunt C =
                    ' 1/(2π·1e7·50) ≈ 318 pF. High-pass and notch invert both g and 2πX0 instead.
                    Rval = arrCoef(KF) / (2 * Math.PI * X0)
                Else
                    Rval = 1 / (arrCoef(KF) * 2 * Math.PI * X0)
                End If
                ' Rval is multiplied by R when S·tag > 0 and divided by R otherwise. For high-pass
                ' with a series first element, S·tag = −1, so g = 1, X0 = 10 MHz and R = 50 give
                ' 1/(2π·1e7·50) ≈ 318 pF.
                If S * nNextShuntTag > 0 Then
                    Rval = Rval * R
                Else
                    Rval = Rval / R
                End If
                arrCoef(KF) = Rval
                ' One panel per element, at (0,0). vFr receives it now for KF above 1 and for band
                ' types; the first low-pass or high-pass panel stays only in arrFPanels.
                If KF > 0 Then
                    PtFi = New Point(0, 0)
                    arrFPanels(KF) = New C_Resonance_Panel(PtFi)
                    If KF > 1 OrElse S >= 2 OrElse S = -3 Then
                        nFator = Windipoles.vFr(Windipoles.curCirc).Length
                        ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(nFator)
                        Windipoles.vFr(Windipoles.curCirc)(nFator) = arrFPanels(KF)
                    End If
                End If
                nNextShuntTag = -nNextShuntTag
            Next
            Dim bDerecha As Boolean = True
            PtFi = New Point(0, 0)
            ' After the loop KF equals N+1, so this fills the extra panel slot.
            arrFPanels(KF) = New C_Resonance_Panel(PtFi)

            nNextShuntTag = KSerie
            K0 = Math.Sqrt(Fhigh * Flow)
            ' nShuntSel 1 makes add_LC place an inductor (when S·tag > 0), 0 a capacitor. In the
            ' shunt layout odd elements go vertically to ground and even ones horizontally in
            ' line; the series layout swaps this. Each cell advances PtOffset by ln.
            For KF = 1 To N
                ValA1 = arrCoef(KF)
                Dim letter As String = ""
                Rval = ValA1
                Dim nShuntSel As Int32 = IIf(S * nNextShuntTag > 0, 1, 0)
                If chkShunt.Checked Then
                    If KF Mod 2 Then
                        rlc1 = add_LC(nShuntSel, PtOffset, Rval, False)
                        If Not S = -3 Then
                            addGround(PtOffset)
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        End If
                        ' Band-pass, shunt position: the partner 1/(W0²·Rval) is placed vertically
                        ' in the next cell with its own ground, so the two sit side by side.
                        If S = 2 Then
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), False)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            addGround(PtOffset)
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        ElseIf S = -3 Then
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            PtOffset.Y += Windipoles.ln
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), False)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            addGround(PtOffset)
                            PtOffset.Y -= Windipoles.ln
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        Else
                            ' Low-pass and high-pass: the element's ID goes into panels KF and
                            ' KF+1 in slot nShuntSel. Because the slot alternates, each panel ends
                            ' up holding one inductor and one capacitor from neighbouring
                            ' elements.
                            arrFPanels(KF + 1).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                        End If
                    Else
                        ' Band-pass, series position: a connector, the element and its partner are
                        ' placed in line, one cell each.
                        If S = 2 Then
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        End If
                        rlc1 = add_LC(nShuntSel, PtOffset, Rval, True)
                        If S = 2 Then
                            PtOffset.X = PtOffset.X + Windipoles.ln
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), True)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        ElseIf S = -3 Then
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            addVerticalConnector(PtOffset)
                            PtOffset.Y += Windipoles.ln
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), True)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                            PtOffset.Y -= Windipoles.ln
                            addVerticalConnector(PtOffset)
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        Else
                            PtOffset.X = PtOffset.X + Windipoles.ln
                            arrFPanels(KF + 1).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                        End If
                    End If
                Else
                    If KF Mod 2 Then
                        If S = 2 Then
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        End If
                        rlc1 = add_LC(nShuntSel, PtOffset, Rval, True)
                        If S = 2 Then
                            PtOffset.X = PtOffset.X + Windipoles.ln
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), True)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        ElseIf S = -3 Then
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            addVerticalConnector(PtOffset)
                            PtOffset.Y += Windipoles.ln
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), True)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                            PtOffset.Y -= Windipoles.ln
                            addVerticalConnector(PtOffset)
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        Else
                            PtOffset.X = PtOffset.X + Windipoles.ln
                            arrFPanels(KF + 1).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                        End If
                    Else
                        rlc1 = add_LC(nShuntSel, PtOffset, Rval, False)
                        If Not S = -3 Then
                            addGround(PtOffset)
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        End If
                        If S = 2 Then
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), False)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            addGround(PtOffset)
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        ElseIf S = -3 Then
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            PtOffset.Y += Windipoles.ln
                            rlc1 = add_LC(1 - nShuntSel, PtOffset, 1.0# / (Cn_2Poles * Rval), False)
                            arrFPanels(KF).id_RLC(1 - nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                            addGround(PtOffset)
                            PtOffset.Y -= Windipoles.ln
                            addConnector(PtOffset)
                            PtOffset.X = PtOffset.X + Windipoles.ln
                        Else
                            arrFPanels(KF + 1).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).id_RLC(nShuntSel) = rlc1.ID
                            arrFPanels(KF).Location = New Point(PtOffset.X, PtOffset.Y + Windipoles.ln)
                        End If
                    End If
                End If
                nNextShuntTag = -nNextShuntTag
            Next
            ' Only panels with both IDs set, with no −1 left in id_RLC, are kept, which drops the
            ' partly filled first and last panels.
            Dim FP(-1) As C_Resonance_Panel
            For es As Int32 = 0 To arrFPanels.Length - 1
                If Not arrFPanels(es) Is Nothing Then
                    If Array.IndexOf(arrFPanels(es).id_RLC, -1L) = -1 Then
                        ReDim Preserve FP(nMax)
                        FP(nMax) = arrFPanels(es)
                        nMax = nMax + 1
                    End If
                End If
            Next
            arrFPanels = FP
            nFator = Windipoles.vFr(Windipoles.curCirc).Length

            For es As Int32 = 0 To arrFPanels.Length - 1
                If Not arrFPanels(es) Is Nothing Then
                    If Array.IndexOf(arrFPanels(es).id_RLC, -1L) = -1 Then
                        ' Panels whose aStr contains "double" are skipped. The rest are shifted
                        ' left by ln−4 (right by 4 for band-stop), get dblClick(False, Nothing)
                        ' and are appended to vFr; an exception skips just that panel.
                        If InStr(arrFPanels(es).aStr, "double") Then Continue For
                        Try
                            If S <> -3 Then
                                arrFPanels(es).Location = New Point(arrFPanels(es).Location.X - Windipoles.ln + 4, arrFPanels(es).Location.Y)
                            Else
                                arrFPanels(es).Location = New Point(arrFPanels(es).Location.X + 4, arrFPanels(es).Location.Y)
                            End If
                            arrFPanels(es).dblClick(False, Nothing)
                            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(nFator)
                            Windipoles.vFr(Windipoles.curCirc)(nFator) = arrFPanels(es)
                            nFator = nFator + 1
                        Catch ex1 As Exception

                        End Try
                    End If
                End If
            Next
            ReDim FP(-1)

            ' vFr is rebuilt without Nothing entries, incomplete panels or repeated objects, so a
            ' band panel registered earlier and appended again above appears once.
            nMax = 0
            For es As Int32 = 0 To Windipoles.vFr(Windipoles.curCirc).Length - 1
                If Not Windipoles.vFr(Windipoles.curCirc)(es) Is Nothing Then
                    If Array.IndexOf(Windipoles.vFr(Windipoles.curCirc)(es).id_RLC, -1L) = -1 AndAlso Array.IndexOf(FP, Windipoles.vFr(Windipoles.curCirc)(es)) = -1 Then
                        ReDim Preserve FP(nMax)
                        FP(nMax) = Windipoles.vFr(Windipoles.curCirc)(es)
                        nMax = nMax + 1
                    End If
                End If
            Next
            Windipoles.vFr(Windipoles.curCirc) = FP

            C_Pt.recrearC_Pt()
            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
            ' The load position is read with a zero shift and then shifted by the difference, so
            ' the load sits right after the last placed element.
            Dim PtSrc1 As Point = Windipoles.desplazarRLC_load(0, 0)
            Windipoles.desplazarRLC_load(PtOffset.X - PtSrc1.X, 0)

            ' Add Label to Schematic.  
            Dim sLabel As String = ""
            ' The label has four lines: kind with Series or Shunt, the response, the frequencies
            ' as typed, and N with the ripple. It is placed two cells below PtSrc1 and appended to
            ' vLb.
            sLabel += "Chebyshev II " + IIf(chkSeries.Checked, "Series", "Shunt") + vbCrLf
            If rbLP.Checked Then
                sLabel &= "Low Pass"
            ElseIf rbHP.Checked Then
                sLabel &= "High Pass"
            ElseIf rbPB.Checked Then
                sLabel &= "Band Pass"
            Else
                sLabel &= "Stop Band"
            End If
            sLabel &= vbCrLf
            If rbLP.Checked Then
                sLabel &= String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbHP.Checked Then
                sLabel &= String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbPB.Checked Then
                sLabel &= String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            Else
                sLabel &= String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            End If
            sLabel &= vbCrLf

            sLabel &= String.Format("N={0} Ripple={1}", N, tbRipple.Text)
            sLabel &= vbCrLf
            Dim lbh As New C_Label(Windipoles.panel1, sLabel, C_Font.fntDefecto)
            lbh.Location = Point.Add(PtSrc1, New Point(0, 2 * Windipoles.ln))

            nFator = Windipoles.vLb(Windipoles.curCirc).Length
            ReDim Preserve Windipoles.vLb(Windipoles.curCirc)(nFator)
            Windipoles.vLb(Windipoles.curCirc)(nFator) = lbh

        Catch ex As Exception
            ' When this returns False, DoApply parses back the circuit it saved before the build,
            ' which takes out elements added before the exception, and saves no history step.
            Dim sError As String = ex.ToString
            Return False
        End Try

        Return True
    End Function
    ''' <summary>
    ''' Shows a frequency value with units 'GHz,' 'MHz,' 'KHz,' or none.
    ''' </summary>
    ''' <param name="item">TextBox to show value in</param>
    ''' <param name="value">Value to show</param>
    ''' <remarks></remarks>
    Sub setFr(ByVal item As TextBox, ByVal value As Double)
        ' Static guard against re-entry. For example, 4650000 becomes "4.65 MHz", and values under
        ' 1000 get no unit, only a trailing space, as in "999 ".
        Static enUso As Boolean
        If enUso Then Exit Sub
        enUso = True
        Dim tbOut As TextBox
        Dim dF As Double = value
        Dim sUnits As String = ""
        Try
            If dF >= 1000000000.0# Then
                dF = dF / 1000000000.0#
                sUnits = "GHz"
            ElseIf dF >= 1000000 Then
                dF = dF / 1000000
                sUnits = "MHz"
            ElseIf dF >= 1000 Then
                dF = dF / 1000
                sUnits = "KHz"
            End If
            tbOut = item
            tbOut.Text = Math.Round(dF, 2).ToString(us) & " " & sUnits
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sEr As String = ex.ToString
        Finally
            enUso = False
        End Try
    End Sub
    ''' <summary>
    ''' Sets F(1) = F_center to F_low, and F(2) = Bandwidth to F_High 
    ''' </summary>
    ''' <remarks></remarks>
    Function get_F_low_High() As Boolean
        ' The F2_cut rule applies here to high-pass only. Fcenter 10 MHz with bandwidth 2 MHz
        ' writes 9 MHz and 11 MHz; if either input is zero it returns False and the boxes stay as
        ' they are.
        Dim F2_cut As Double = F(2)
        If S = -1 Then
            If F(2) < F(1) Then
                F2_cut = F(2) + (F(1) - F(2))
            End If
        End If
        Dim Fcent As Double = F(1)
        Dim BW As Double = F2_cut
        If Fcent * BW <> 0.0# Then
            Dim Flow As Double = Fcent - BW / 2.0#
            Dim Fhigh As Double = Fcent + BW / 2.0#
            setFr(tbdB1, Flow)
            setFr(tbdB2, Fhigh)
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' F(1) = Fcentral F(2)=BW
    ''' </summary>
    ''' <remarks></remarks>
    Function get_Fc_BW() As Boolean
        ' The reverse of get_F_low_High, reading F Low and F High from A as band mode stores them:
        ' 9 MHz and 11 MHz give 10 MHz and 2 MHz. BW is absolute, so the order of the two does not
        ' matter.
        Dim Fc As Double = F(1)
        Dim BW As Double = F(2)
        Dim Flow As Double = A(1)
        Dim Fhigh As Double = A(2)
        If Flow * Fhigh <> 0.0# Then
            Fc = (Fhigh + Flow) / 2.0#
            BW = Math.Abs(Fhigh - Flow)
            setFr(tbF1, Fc)
            setFr(tbF2, BW)
            Return True
        End If
        Return False
    End Function
    Function Add_PassBand_Chebyshev_2() As Boolean
        ' Uses the same builder; the kind in S decides the layout.
        Return AddChebyshev_2()
    End Function

    ''' <summary>
    ''' Index 1 places an inductor with the value in henries stored ×1e9, rounded to 0.1; otherwise
    ''' a capacitor ×1e12. For example, 7.9577e-7 H is stored as 795.8. On an exception it returns
    ''' Nothing, and the caller's .ID read then throws inside AddChebyshev_2's handler, which
    ''' returns False.
    ''' </summary>
    Function add_LC(ByVal index As Int32, ByRef pos As Point, ByVal value As Double, ByVal bHoriz As Boolean) As C_RLC
        Dim rlcRes As C_RLC = Nothing
        Try
            Dim PtFr() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
            If index = 1 Then
                rlcRes = Windipoles.nouRLC(PtFr, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1.0#)
                rlcRes.value = Math.Round(value * 1.0E9, 1)
            Else
                rlcRes = Windipoles.nouRLC(PtFr, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1.0#)
                rlcRes.value = Math.Round(value * 1.0E12, 1)
            End If
        Catch ex As System.Exception

        End Try
        Return rlcRes
    End Function
    ''' <summary>
    ''' Places a horizontal connector at pos; pos itself is left unchanged.
    ''' </summary>
    Sub addConnector(ByRef pos As Point)
        Dim PtFr() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(PtFr, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1.0#)
    End Sub

    Sub addVerticalConnector(ByRef pos As Point)
        Dim PtFr() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(PtFr, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1.0#)
    End Sub

    ''' <summary>
    ''' Places a vertical ground one cell below pos.
    ''' </summary>
    Sub addGround(ByRef pos As Point)
        Dim PtFr() As Point = {New Point(pos.X, pos.Y + Windipoles.ln), New Point(0, 0)}
        Windipoles.nouRLC(PtFr, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1.0#)
    End Sub

    ''' <summary>
    ''' Takes the factor string from getFactors, splits it and sorts it. With bFactorize, the
    ''' nonempty factors are joined back with '*'. Otherwise factors are chosen until their total
    ''' order reaches N.
    ''' </summary>
    Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean, ByVal bFactorize As Boolean) As String
        Dim scoeficientes As String
        Dim i As Int32
        Dim dNum As Double = 0.0#
        Dim Factors As String = getFactors(e1, dNum)
        Dim F() As String = Split(Factors, "*")
        Array.Sort(F)
        F(0) &= ")"
        If bFactorize Then
            scoeficientes = ""
            For i = 0 To F.Length - 1
                If F(i).Length Then
                    scoeficientes &= F(i) & "*"
                End If
            Next
            scoeficientes = Mid(scoeficientes, 1, Len(scoeficientes) - 1)
            Return scoeficientes
        End If
        '=================================================
        scoeficientes = ""
        Dim s_Order As Int32 = 0
        Dim t As Int32 = F.Length - 1
        For i = 0 To F.Length - 1
            If Len(F(i)) = 0 Then
                Continue For
            End If
            If bDen Then
                ' Denominator: from the front, a quadratic factor with no other s term counts 2
                ' and a bare "s" counts 1. From the back (t), a quadratic must contain another s
                ' term. Selection stops at N, and t moves down only when a back factor is taken.
                If InStr(F(i), "s^2+") AndAlso s_Order + 2 <= Me.N Then
                    Dim b As String = F(i)
                    b = Replace(b, "s^2", "")
                    If InStr(b, "s") = 0 Then
                        scoeficientes &= F(i) & "*"
                        s_Order += 2
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                    End If
                ElseIf F(i) = "s" Then
                    scoeficientes &= F(i) & "*"
                    s_Order += 1
                    If s_Order >= Me.N Then
                        Exit For
                    End If

                ElseIf InStr(F(i), "s") AndAlso InStr(F(i), "s^2") = 0 Then

                End If
                If InStr(F(t), "s^2+") AndAlso s_Order + 2 <= Me.N Then
                    Dim b As String = F(t)
                    b = Replace(b, "s^2", "")
                    If InStr(b, "s") Then
                        scoeficientes &= F(t) & "*"
                        s_Order += 2
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                        t = t - 1
                    End If
                ElseIf F(t) = "s" Then
                    scoeficientes &= F(t) & "*"
                    s_Order += 1
                    If s_Order >= Me.N Then
                        Exit For
                    End If
                    t = t - 1
                ElseIf InStr(F(t), "s") AndAlso InStr(F(t), "s^2") = 0 Then

                End If
            Else
                ' Numerator: the front takes a quadratic with another s term, or a linear factor
                ' with s but no s^2, skipping bare "s". The back takes a quadratic with no other s
                ' term, or a linear factor.
                If InStr(F(i), "s^2+") AndAlso s_Order + 2 <= Me.N Then
                    Dim b As String = F(i)
                    b = Replace(b, "s^2", "")
                    If InStr(b, "s") Then
                        scoeficientes &= F(i) & "*"
                        s_Order += 2
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                    End If
                ElseIf F(i) = "s" Then
                Else
                    If InStr(F(i), "s") AndAlso InStr(F(i), "s^2") = 0 Then
                        scoeficientes &= F(i) & "*"
                        s_Order += 1
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                    End If
                End If
                If InStr(F(t), "s^2+") AndAlso s_Order + 2 <= Me.N Then
                    Dim b As String = F(t)
                    b = Replace(b, "s^2", "")
                    If InStr(b, "s") = 0 Then
                        scoeficientes &= F(t) & "*"
                        s_Order += 2
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                        t = t - 1
                    End If
                ElseIf F(t) = "s" Then
                    Continue For
                ElseIf InStr(F(t), "s") AndAlso InStr(F(t), "s^2") = 0 Then
                    scoeficientes &= F(t) & "*"
                    s_Order += 1
                    If s_Order >= Me.N Then
                        Exit For
                    End If
                    t = t - 1
                End If
            End If
        Next

        ' The numerator is padded with copies of F(t) until its order reaches N.
        If Not bDen Then
            While s_Order < Me.N
                scoeficientes &= F(t) & "*"
                s_Order += 1
            End While
        End If

        scoeficientes = Mid(scoeficientes, 1, Len(scoeficientes) - 1)
        Return scoeficientes
    End Function

    ''' <summary>
    ''' Takes the real parts of the coefficients and divides them by the last one, so [2, 4, 2]
    ''' becomes [1, 2, 1]. It then solves for the roots and builds, sorts and de-duplicates the
    ''' factor text. After sorting, a factor equal to the one before it is blanked: ["s+1", "s+1",
    ''' "s+2"] becomes ["s+1", "", "s+2"].
    ''' </summary>
    Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean) As String
        Dim fPoly As New formulas2(0, e1, False)
        Dim sol()() As Double
        Dim scoeficientes As String
        Dim i As Int32
        Dim arrCoeffs() As Double = {}
        Dim arrReal As Double
        For i = 0 To fPoly.retCoef.coef.Length - 1
            ReDim Preserve arrCoeffs(arrCoeffs.Length)
            arrCoeffs(arrCoeffs.Length - 1) = fPoly.retCoef.coef(i).C(0)
        Next
        arrReal = arrCoeffs(arrCoeffs.Length - 1)
        arrCoeffs(arrCoeffs.Length - 1) = 1.0#
        For i = 0 To arrCoeffs.Length - 2
            arrCoeffs(i) /= arrReal
        Next

        sol = New Double(-1)() {}
        complejos.solucionesComplejas(0, arrCoeffs, sol)
        Dim Roots() As String = Split(complejos.aStrPolinomio(sol, "s", True), "*")
        Array.Sort(Roots)
        For i = 1 To Roots.Length - 1
            While i < Roots.Length AndAlso Roots(i) = Roots(i - 1)
                Roots(i) = ""
                i = i + 1
            End While
        Next
        scoeficientes = ""

        Dim s_Order As Int32 = 0
        Dim t As Int32 = Roots.Length - 1
        For i = 0 To Roots.Length - 1
            If Len(Roots(i)) = 0 Then
                Continue For
            End If
            '=================================================
            If bDen AndAlso InStr(Roots(i), "-") = 0 Then
                If InStr(Roots(i), "-") = 0 Then
                    scoeficientes &= Roots(i) & "*"
                End If
            Else
                If InStr(Roots(i), "-") = 0 Then
                    If InStr(Roots(i), "s^2+") Then
                        scoeficientes &= Roots(i) & "*"
                        s_Order += 2
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                    Else
                        If Roots(i) = "s" Then
                            scoeficientes &= Roots(i) & "*"
                            s_Order += 1
                            If s_Order >= Me.N Then
                                Exit For
                            End If
                        End If
                    End If
                End If
                If InStr(Roots(t), "-") = 0 Then
                    If InStr(Roots(t), "s^2+") Then
                        scoeficientes &= Roots(t) & "*"
                        s_Order += 2
                        If s_Order >= Me.N Then
                            Exit For
                        End If
                        t = t - 1
                    Else
                        If Roots(t) = "s" Then
                            scoeficientes &= Roots(t) & "*"
                            s_Order += 1
                            If s_Order >= Me.N Then
                                Exit For
                            End If
                            t = t - 1
                        End If
                    End If
                Else
                    t = t - 1
                End If
            End If
        Next
        ' A numerator short of order N is padded with Roots(t).
        If Not bDen Then
            While s_Order < Me.N
                scoeficientes &= Roots(t) & "*"
                s_Order += 1
            End While
        End If
        ' Trailing '*' characters are trimmed one at a time.
        While scoeficientes(Len(scoeficientes) - 1) = "*"
            scoeficientes = Mid(scoeficientes, 1, Len(scoeficientes) - 1)
        End While
        Return scoeficientes
    End Function

    ''' <summary>
    ''' Clears negative powers by multiplying by the first variable until "^-" is gone, so "1+s^-1"
    ''' is reparsed as "s*(1+s^-1)". The coefficients are divided by the highest one and the roots
    ''' solved. A real positive root, judged after rounding to 3 decimals, is stored unrounded in
    ''' solucRealPositiva, and the last such root wins. With no roots, the expression is parsed as a
    ''' constant. The factors are sorted and joined with '*'.
    ''' </summary>
    Function getFactors(ByVal e1 As String, ByRef solucRealPositiva As Double) As String
        Dim i As Int32
        Dim arrFactores() As String = Nothing
        Dim f1 As New formulas2(0, e1, False)
        Try
            Do While InStr(f1.retEq, "^-")
                f1 = New formulas2(0, f1.retVars(0) & "*(" & f1.retEq & ")", False)
            Loop
            Dim Den() As complejos = {}
            For i = 0 To f1.retCoef.coef.Length - 1
                ReDim Preserve Den(Den.Length)
                Den(Den.Length - 1) = New complejos(f1.retCoef.coef(i))
            Next
            Dim dCoef As New complejos(Den(Den.Length - 1))
            Den(Den.Length - 1) = New complejos(1.0#, 0)
            For i = 0 To Den.Length - 2
                Den(i) /= dCoef
            Next
            Dim arrSol()() As Double = {}
            complejos.solucionesComplejas(0, Den, arrSol)
            For i = 0 To arrSol(0).Length - 1
                Dim re As Double = Math.Round(arrSol(0)(i), 3)
                Dim im As Double = Math.Round(arrSol(1)(i), 3)
                If re > 0 AndAlso im = 0 Then
                    solucRealPositiva = arrSol(0)(i)
                End If
            Next
            If arrSol(0).Length = 0 Then
                Try
                    solucRealPositiva = Double.Parse(f1.retEq, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If

            arrFactores = Split(complejos.aStrPolinomio(arrSol, "s", True), "*")
            Array.Sort(arrFactores)
        Catch ex As System.Exception
            dlg_Log.logfile(ex, "")
            Dim p As String = ex.ToString
        End Try
        Return Join(arrFactores, "*")
    End Function

    ''' <summary>
    ''' When the leading coefficient is not exactly 1+0i, each lower coefficient is divided by it
    ''' through complejos.opDiv, the leading one is set to 1 and normed becomes False, so [2, 4, 2]
    ''' becomes [1, 2, 1]. Any divided coefficient that is nonzero with a real part below 0.001
    ''' clears redondeo. When the leading coefficient is already 1, the coefficients are unchanged
    ''' and normed stays True.
    ''' </summary>
    Shared Sub normalizarCoef(ByVal nID As Int32, ByRef coef() As complejos, ByRef redondeo As Boolean, ByRef an As complejos, ByRef normed As Boolean)
        Dim i As Int32 = coef.Length - 1
        an = coef(i)
        normed = True
        Dim lRedondeo As Boolean = redondeo
        If an.C(0) <> 0.0# AndAlso Math.Abs(an.C(0)) < 0.001 Then
            lRedondeo = False
        End If
        If coef(i).C(0) <> 1.0# OrElse coef(i).C(1) <> 0.0# Then
            normed = False
            For j As Int32 = 0 To i - 1
                coef(j) = complejos.opDiv(nID, coef(j), an)
                If coef(j).C(1) <> 0.0# Then
                End If
                If coef(j).C(0) <> 0.0# AndAlso Math.Abs(coef(j).C(0)) < 0.001 Then
                    redondeo = False
                End If
            Next
            coef(i) = New complejos(1.0#, 0.0#)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes order and cutoff on demand.
    ''' </summary>
    Private Sub tbCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCalc.Click
        tb_F_db_TextChanged(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Syncs ε and tbdB1 in the direction bModifEpsilon sets, so ε = 1 writes 3.0103 dB. The Static
    ''' dBack and epsilonBack hold the last value written, and an unchanged result returns without
    ''' recomputing, which ends loops between the text events.
    ''' </summary>
    Sub calcEpsilon()
        Static dBack As Double
        Static epsilonBack As Double
        Try
            If bModifEpsilon Then
                If IsNumeric(tbRipple.Text) Then
                    epsilon = Double.Parse(tbRipple.Text, us)
                    If epsilon <= 0 Then
                        epsilon = 1.0
                    End If
                    Dim dB1 As Double = -20 * Math.Log10(1 / Math.Sqrt(epsilon ^ 2 + 1))
                    If dB1 <> dBack Then 'avoid recursivity
                        dBack = dB1
                        tbdB1.Text = Math.Round(dB1, 4).ToString(us)
                    Else
                        Exit Sub
                    End If
                End If
            Else
                ' From dB: 3 dB gives sqrt(10^0.3 − 1) = sqrt(0.99526) ≈ 0.9976.
                If IsNumeric(tbdB1.Text) Then
                    Dim dB1 As Double = Double.Parse(tbdB1.Text, us)
                    epsilon = Math.Sqrt(10 ^ (0.1 * dB1) - 1)
                    If epsilon <> epsilonBack Then
                        epsilonBack = epsilon
                        tbRipple.Text = Math.Round(epsilon, 4).ToString(us)
                    Else
                        Exit Sub
                    End If

                End If
            End If
            ' Recomputes order and cutoff with the new ε.
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As System.Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
End Class
End Namespace
