' Designs a Chebyshev type I LC ladder filter (low pass, high pass, band pass or stop band) and
' inserts it into the current circuit of the Windipoles editor. Text-change handlers keep the
' ripple factor epsilon and the passband attenuation in step. tb_F_db_TextChanged estimates the
' order N and the cut frequency from two frequency/attenuation pairs. On Apply or OK, DoApply
' calls AddChebyshev_1, which expands an impedance expression into prototype values, scales them
' by frequency and load resistance R, and lays out inductors, capacitors, connectors, grounds,
' resonance panels and a label. The field S encodes the filter type and steers most branches.
' bDone and iniHist let a repeated apply or Cancel first undo the previous insertion through the
' history.
Namespace WinDipoles
    Public Class dlg_design_Chebyshev_1
        Dim sqr2 As Double = Math.Sqrt(2.0#)
        ''' <summary>
        ''' Chebyshev polynomials T0 to T9 as expression text in the variable w, indexed by order;
        ''' callers put a number in place of every "w" before evaluating, so N must stay between 0
        ''' and 9 wherever sCn(N) is read.
        ''' </summary>
        Dim sCn() As String = {"1", "w", "2*w^2-1", "4*w^3-3*w", "8*w^4-8*w^2+1", "16*w^5-20*w^3+5*w", "32*w^6-48*w^4+18*w^2-1", "64*w^7-112*w^5+56*w^3-7*w", "128*w^8-256*w^6+160*w^4-32*w^2+1", "256*w^9-576*w^7+432*w^5-120*w^3+9*w"}
        ''' <summary>
        ''' Fixed en-US culture for every parse and format, so decimals always use "." whatever the
        ''' system locale; this matters because numbers are spliced into expression strings that the
        ''' formula parser reads.
        ''' </summary>
        Dim us As New System.Globalization.CultureInfo("en-US", False)

        ''' <summary>
        ''' 0 for low or high pass and 1 for band pass or stop band; AddChebyshev_1 tests it as a
        ''' Boolean.
        ''' </summary>
        Dim Q As Integer
        ''' <summary>
        ''' Only indices 1 and 2 are used: F(1) is the first frequency box and F(2) the second (the
        ''' bandwidth in band modes), in Hz, as filled by getData.
        ''' </summary>
        Dim F() As Double = New Double(2) {}

        ''' <summary>
        ''' A(1) and A(2) hold the two attenuations in dB for low and high pass, or the F Low and F
        ''' High edges in Hz for the band modes, again from getData.
        ''' </summary>
        Dim A() As Double = New Double(2) {}
        ''' <summary>
        ''' Load resistance, read on Shown from the first resistor in the load group; prototype
        ''' values are multiplied or divided by it, so it stays 0 if the circuit has no such
        ''' resistor.
        ''' </summary>
        Dim R As Double
        ''' <summary>
        ''' Filter order, either typed in tbN or chosen by tb_F_db_TextChanged; held as Double but
        ''' used as an array bound and an index into sCn.
        ''' </summary>
        Dim N As Double
        ''' <summary>
        ''' Filter type: 1 low pass, -1 high pass, 2 band pass, -3 stop band. The sign picks whether
        ''' a prototype value becomes an inductor or a capacitor when scaled.
        ''' </summary>
        Dim S As Integer = 1
        Public bDone As Boolean = False 'indica que ya se ha realizado y hay q recuperar historial si se cancela
        ''' <summary>
        ''' Set once the dialog is shown; rb_CheckedChanged does nothing before that, so radio
        ''' buttons set during form initialisation don't overwrite the saved box texts.
        ''' </summary>
        Private bInit As Boolean = False
        ''' <summary>
        ''' Ripple factor; the passband ripple in dB is 10·log10(1+epsilon²), so epsilon 1 gives
        ''' about 3.01 dB.
        ''' </summary>
        Private epsilon As Double = 0
        ''' <summary>
        ''' Expression text in x; every "x" is replaced by a number before the formula parser
        ''' evaluates it.
        ''' </summary>
        Private arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
        Private arcsinh As String = "ln(x+(x*x+1)^0.5)"
        Private Rpb As Double 'resistencia de paso bajo
        ''' <summary>
        ''' Cut frequency in Hz found by tb_F_db_TextChanged; AddChebyshev_1 scales low and high
        ''' pass values to it.
        ''' </summary>
        Private Fcut As Double
        ''' <summary>
        ''' Re-entry guard raised while tb_F_db_TextChanged writes tbF1 and tbFcut, because those
        ''' writes fire TextChanged handlers that call tb_F_db_TextChanged again.
        ''' </summary>
        Dim enUso As Boolean = False
        Dim cpytb() As String = New String(3) {}  'copia de los textos de la tabla
        ''' <summary>
        ''' cpytb belongs to the low/high pass layout and cpytb2 to the band layout;
        ''' rb_CheckedChanged saves into one and restores from the other so each family keeps its
        ''' own F2 text.
        ''' </summary>
        Dim cpytb2() As String = New String(3) {}  'copia de los textos de la tabla para el filtro pasa bajos
        ''' <summary>
        ''' Second frequency in Hz as last parsed; in band modes this is the bandwidth, which
        ''' AddChebyshev_1 reads before it parses again.
        ''' </summary>
        Dim F2 As Double
        ''' <summary>
        ''' True when the ripple box is the source and the dB box is derived from it; False when the
        ''' dB box is the source. calcEpsilon chooses its direction from this.
        ''' </summary>
        Dim bModifEpsilon As Boolean = True
        ''' <summary>
        ''' History selection index taken when the dialog is shown; doCancel returns to it and
        ''' DoApply resets to it before re-applying.
        ''' </summary>
        Dim iniHist As Integer

        ''' <summary>
        ''' Applies the design. After an earlier apply it first undoes that insertion, so repeated
        ''' applies replace the filter rather than stacking copies. On success it reparses the
        ''' circuit text, stores one history state and sets bDone. On failure it reparses the
        ''' circuit text captured before the attempt. It always redraws.
        ''' </summary>
        Public Function DoApply() As Boolean
            Dim bRes As Boolean = False
            If bDone Then
                doCancel()
                Windipoles.BLSelIndex = iniHist
            End If
            Dim BLFinal As Integer = Windipoles.BLSelIndex
            Dim sCircuito As String
            ' Captured after any undo, so a failed attempt restores the circuit as it was without
            ' this dialog's filter.
            Dim sBefore As String = Windipoles.aStrCircuito
            ' Both branches run the same steps. S below 2 covers low pass, high pass and stop band
            ' (-3), and band pass goes through Add_PassBand_Chebyshev_1, which calls
            ' AddChebyshev_1 as well.
            If S < 2 Then
                If AddChebyshev_1() Then
                    sCircuito = Windipoles.aStrCircuito
                    ' The selection index is put back to its value from before the insertion
                    ' before the circuit text is reparsed.
                    Windipoles.BLSelIndex = BLFinal
                    Windipoles.parseCircuitoDsp(sCircuito)
                    Windipoles.state(Windipoles.curCirc).guardaEstado("Add Chebyshev I", False)
                    bDone = True
                    bRes = True
                End If
            Else
                If Add_PassBand_Chebyshev_1() Then
                    sCircuito = Windipoles.aStrCircuito
                    Windipoles.BLSelIndex = BLFinal
                    Windipoles.parseCircuitoDsp(sCircuito)
                    Windipoles.state(Windipoles.curCirc).guardaEstado("Add Chebyshev I", False)
                    bDone = True
                    bRes = True
                End If
            End If
            ' Reached only when the design failed, so any elements already added are discarded by
            ' reparsing the earlier text.
            If Not bRes Then Windipoles.parseCircuitoDsp(sBefore)
            Windipoles.wd.DSP()
            Return bRes
        End Function
        ''' <summary>
        ''' Undoes an applied design by pointing the history index at iniHist and sending an Escape
        ''' key through the editor's key handler, then restores the selection index. It does nothing
        ''' unless bDone is set, so calling it twice is harmless.
        ''' </summary>
        Public Sub doCancel()
            If bDone Then
                Dim e As New KeyEventArgs(Keys.Escape)
                Windipoles.wd.iHist = iniHist
                Windipoles.All_KeyDown(Nothing, e)
                Dim BLFinal As Integer = iniHist
                Windipoles.BLSelIndex = BLFinal
                bDone = False
            End If
        End Sub
#Region " controles "
        ''' <summary>
        ''' If the design is already applied, OK just closes. Otherwise it applies first and keeps
        ''' the dialog open when the design fails.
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
        ''' Undoes any applied design before closing, so Cancel leaves the circuit as it was when
        ''' the dialog opened.
        ''' </summary>
        Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click, btnCancel.Click
            doCancel()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Sub

        ''' <summary>
        ''' Runs once when the dialog appears. It picks the load resistor value and takes snapshots
        ''' of the four boxes for both layouts; the band snapshot starts with "0.3 MHz" as
        ''' bandwidth. It records the history index, and errors are logged and shown.
        ''' </summary>
        Private Sub dlg_design_Butterworth_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
            Try
                Dim I As Integer
                ' Scans the current circuit's components in order and stops at the first resistor
                ' in the load group.
                For I = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                    Dim cc As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(I)
                    If cc.group = enum_groupRLC.load AndAlso cc.tipo = enum_RLC.R Then
                        R = cc.value 'valor de la resistencia de carga
                        Exit For
                    End If
                Next
                bInit = True
                cpytb = New String() {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                cpytb2 = New String() {tbF1.Text, "0.3 MHz", tbdB1.Text, tbdB2.Text}

                iniHist = Windipoles.BLSelIndex
                If iniHist = -1 Then
                    iniHist = 0
                End If 'este valor remplaza @ -1 pq sino se inhabilita el botón aplicar

            Catch ex As Exception
                Dim sErr As String = ex.ToString
                dlg_Log.logfile(ex, "")
                MsgBox(ex.Message)
            End Try
        End Sub

#End Region
        ''' <summary>
        ''' Forwards to rb_CheckedChanged with the check box as sender. That handler exits for an
        ''' unchecked sender, so only the box being checked triggers a refresh.
        ''' </summary>
        Private Sub chk_Shunt_Series_CheckedChanged(sender As Object, e As EventArgs) Handles chkShunt.CheckedChanged, chkSeries.CheckedChanged
            rb_CheckedChanged(sender, e)
        End Sub
        Private Sub tbRipple_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRipple.TextChanged
            ' Guards against re-entry while the handler itself writes tbRipple or tbdB1. Every
            ' Exit Sub inside the Try still runs Finally, so the flag is always cleared.
            Static bWorking As Boolean = False
            Try
                If bWorking Then
                    Exit Sub
                End If
                bWorking = True
                If tbRipple.Text.Length = 0 Then Exit Sub


                ' Non-numeric or zero ripple text leaves the boxes unchanged; the user may still
                ' be typing.
                If Double.TryParse(tbRipple.Text, System.Globalization.NumberStyles.Float, us, epsilon) = False OrElse epsilon = 0 Then Exit Sub


                If epsilon <= 0 Then
                    epsilon = 1
                    tbRipple.Text = "1"
                End If

                ' Converts epsilon to ripple in dB: -20·log10(1/sqrt(1+eps²)) equals
                ' 10·log10(1+eps²). For example, eps 0.5 gives 10·log10(1.25) = 0.9691 dB.
                Dim tbde1 = -20 * Math.Log10((1 / Math.Sqrt((Math.Pow(epsilon, 2) + 1))))
                ' Writing tbdB1 fires tbdB1_TextChanged, which clears bModifEpsilon and recomputes
                ' epsilon from the rounded dB text. Any rewrite of tbRipple it causes is stopped
                ' here by bWorking.
                tbdB1.Text = Math.Round(tbde1, 4).ToString(us)
                ' Set back after the dB write so the ripple box stays the source for later
                ' calcEpsilon calls.
                bModifEpsilon = True
                tb_F_db_TextChanged(Nothing, Nothing)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox(ex.Message)
            Finally
                bWorking = False
            End Try
        End Sub

        Private Sub tbRpb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRpb.TextChanged
            Try

                ' Double.Parse throws on text that isn't a number; the Catch logs it and shows the
                ' message, and Rpb keeps its old value.
                Rpb = Double.Parse(tbRpb.Text, us)
                tb_F_db_TextChanged(Nothing, Nothing)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                MsgBox(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Switches the four boxes between the low/high pass layout (F1, F2, two attenuations) and
        ''' the band layout (centre, bandwidth, read-only F Low and F High). It saves the current
        ''' texts for the layout being left and restores the texts of the layout being entered.
        ''' </summary>
        Private Sub rb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbLP.CheckedChanged, rbHP.CheckedChanged, rbPB.CheckedChanged, rbSB.CheckedChanged
            Static bWorking As Boolean = False
            ' Previous value of S; -100 means no filter type has been handled yet.
            Static FtLast As Integer = -100
            Try
                ' An unchecked sender is the button losing its check, so only the newly checked
                ' button does the work.
                If (sender IsNot Nothing AndAlso Not sender.checked) OrElse bWorking Then
                    Exit Sub
                End If
                bWorking = True
                If Not bInit Then
                    Exit Sub
                End If
                ' Taken before S changes, so FtLast is the type being left.
                FtLast = S
                Dim bv() As Boolean = New Boolean() {rbLP.Checked, rbHP.Checked, rbPB.Checked, rbSB.Checked}
                ' Position of the checked button in the order LP, HP, BP, SB, which maps to S
                ' values 1, -1, 2 and -3.
                Dim I As Integer = Array.IndexOf(bv, True)
                If I < 0 Then Throw New Exception("Couldn't find filter type")
                If I = 0 Then
                    S = 1
                ElseIf I = 1 Then
                    S = -1
                ElseIf I = 2 Then
                    S = 2
                ElseIf I = 3 Then
                    S = -3
                End If
                If I < 2 Then
                    Q = 0
                Else
                    Q = 1
                End If
                If S = 1 OrElse S = -1 Then
                    ' Leaving a band type: the boxes hold band texts, so they go to cpytb2;
                    ' otherwise they go to cpytb.
                    If FtLast <> -100 AndAlso FtLast <> 1 AndAlso FtLast <> -1 Then
                        cpytb2 = New String() {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                    Else
                        cpytb = New String() {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                    End If
                    lblFrAtt.Text = "Frequency    Attenuation"
                    lblF1.Text = "        F1"
                    lblF2.Text = "        F2"
                    lbldB1.Text = "dB"
                    lbldB2.Text = "dB"
                    tbF2.Text = cpytb(1) 'restaura texto original
                    ' The dB boxes are restored only when coming from a band type, where they held
                    ' F Low and F High.
                    If FtLast <> -100 AndAlso FtLast <> 1 AndAlso FtLast <> -1 Then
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
                    ' The condition reduces to FtLast being 1 or -1: leaving low or high pass
                    ' stores the boxes in cpytb, and anything else stores them in cpytb2.
                    If Not (FtLast = -100 OrElse FtLast <> 1) OrElse FtLast = -1 Then
                        cpytb = New String() {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                    Else
                        cpytb2 = New String() {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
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
                    ' Setting tbF2 fires tbF2_TextChanged, which runs getData, so F holds the
                    ' restored bandwidth before get_F_low_High computes the edges.
                    tbF2.Text = cpytb2(1)
                    tbdB1.ReadOnly = True
                    tbdB2.ReadOnly = True
                    get_F_low_High()
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
                MsgBox(ex.ToString)
            Finally
                bWorking = False
            End Try
        End Sub
        ''' <summary>
        ''' Reads the frequency boxes into F and F2, and the band edges or attenuations into A,
        ''' using a hand-written scanner that understands K, M and G suffixes. It logs failures and
        ''' doesn't raise them, so values that can't be parsed stay 0.
        ''' </summary>
        Sub getData()


            Try
                Dim st() As String = New String() {}
                ' S = -3 is below 2, so it is excluded explicitly. Low and high pass scan only the
                ' two frequency boxes, and band types also scan the F Low and F High boxes.
                If S < 2 AndAlso S <> -3 Then
                    st = New String() {"", tbF1.Text, tbF2.Text}
                Else
                    st = New String() {"", tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                ' A and F are cleared first, so boxes that are empty or can't be parsed leave
                ' zeros, not stale values.
                Array.Clear(A, 0, A.Length)
                Array.Clear(F, 0, F.Length)

                Dim I As Integer
                Dim cBand As Decimal
                ' Each text has spaces removed and is uppercased. Its leading digits build cBand,
                ' and one "." marks the decimal place. For example, "1.5 MHz" becomes "1.5MHZ":
                ' cBand 15, point at index 1, scan ends at index 3, so 15/10^(3-1-1) = 1.5, then
                ' times 1e6 for the M.
                For I = 1 To st.Length - 1

                    Try
                        Dim sTr As String = UCase(st(I))
                        ' An empty box ends the scan, so later entries stay at the zeros set by
                        ' the clear.
                        If Len(sTr) = 0 Then Exit For
                        sTr = Replace(UCase(sTr), " ", "")
                        Dim pt As Integer = -1
                        Dim l As Integer = 0
                        While l < sTr.Length AndAlso ((sTr(l) >= "0" AndAlso sTr(l) <= "9") OrElse sTr(l) = ".")
                            If sTr(l) = "." Then
                                pt = l
                            Else
                                cBand *= 10
                                cBand += Decimal.Parse(sTr(l))
                            End If
                            l += 1
                        End While
                        If pt > -1 Then
                            cBand = cBand / (10 ^ (l - 1 - pt))
                        End If
                        ' Only the first matching suffix applies, tested in the order K, M, G;
                        ' "KHZ", "MHZ" and "GHZ" each contain exactly one of these letters.
                        If InStr(sTr, "K") <> 0 Then
                            cBand *= 1000
                        ElseIf InStr(sTr, "M") <> 0 Then
                            cBand *= 1000000.0
                        ElseIf InStr(sTr, "G") <> 0 Then
                            cBand *= 1000000000.0
                        End If

                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Dim sErr As String = ex.ToString
                    End Try
                    ' Entries 1 and 2 are frequencies and also set F2; entries 3 and 4 are the
                    ' band edges in A(1) and A(2).
                    If I < 3 Then
                        F(I) = cBand
                        If I = 2 Then F2 = cBand
                    Else
                        A(I - 2) = cBand
                    End If
                    cBand = 0
                Next
                ' Band types stop here. Low and high pass fill A from the dB boxes below with the
                ' culture-aware parser, which accepts decimals such as 0.9691.
                If S > 1 OrElse S = -3 Then Exit Sub

                Try
                    If IsNumeric(tbdB1.Text) Then
                        Dim db As Double = Double.Parse(tbdB1.Text, us)
                        A(1) = db 'atenuacion deseada en decibelios
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Dim sErr As String = ex.ToString
                End Try
                Try
                    If IsNumeric(tbdB2.Text) Then
                        Dim db As Double = Double.Parse(tbdB2.Text, us)
                        A(2) = db
                    End If

                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Dim sErr As String = ex.ToString
                End Try

            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
                MsgBox(ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Runs for any of the four boxes losing focus: strips a K, M or G suffix left in the dB
        ''' boxes by band mode, then derives eps from dB1. Band types hold F Low and F High there,
        ''' so they keep the typed ripple.
        ''' </summary>
        Private Sub tbdB1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbdB2.LostFocus, tbF2.LostFocus, tbdB1.LostFocus, tbF1.LostFocus
            ' Band types exit at once, so this logic runs only for low and high pass.
            Try
                If S > 1 OrElse S = -3 Then Exit Sub
                Dim tDB As String = tbdB1.Text
                Dim r1 As System.Text.RegularExpressions.Match
                Dim auxDb As Double
                ' The character class matches G, M, K or "|" in either case. If it sits at the
                ' start there is no number to keep, so the handler leaves everything alone.
                r1 = System.Text.RegularExpressions.Regex.Match(tDB, "[G|M|K]", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If r1.Success Then 'encontró k, M o G
                    If r1.Index = 0 Then
                        Exit Sub
                    End If
                    ' Keeps the text before the suffix letter; for example "3k" becomes "3", which
                    ' must parse before the box is rewritten.
                    tDB = Mid(tDB, 1, r1.Index)
                    If Not Double.TryParse(tDB, System.Globalization.NumberStyles.Float, us, auxDb) Then Exit Sub
                    tbdB1.Text = tDB
                Else
                    ' Without a suffix the dB text is parsed as it is; on failure auxDb is 0,
                    ' which later forces epsilon to 1.
                    Double.TryParse(tDB, System.Globalization.NumberStyles.Float, us, auxDb)
                End If
                tDB = tbdB2.Text
                r1 = System.Text.RegularExpressions.Regex.Match(tDB, "[G|M|K]", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                If r1.Success AndAlso r1.Index = 0 Then Exit Sub 'encontró k, M o G
                If r1.Success Then 'encontró k, M o G
                    tDB = Mid(tDB, 1, r1.Index)
                    tbdB2.Text = tDB
                End If

                Dim De1 As Double = Math.Abs(auxDb)
                ' Inverts the ripple formula: eps² = 10^(dB/10) - 1. For example, 1 dB gives
                ' 0.2589, so epsilon is 0.5088.
                Dim eps As Double = (10 ^ (De1 / 10)) - 1
                epsilon = Math.Sqrt(eps)
                ' Results outside the open range 0 to 5 fall back to epsilon 1.
                If epsilon <= 0 OrElse epsilon >= 5 Then
                    epsilon = 1
                End If

                ' Writing tbRipple fires tbRipple_TextChanged, which rewrites tbdB1 from the
                ' rounded epsilon.
                tbRipple.Text = Math.Round(epsilon, 4).ToString(us)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                epsilon = 1
            End Try
        End Sub

        ''' <summary>
        ''' For low and high pass with two positive attenuations and frequencies, picks the smallest
        ''' order from 2 to 9 whose Chebyshev attenuation at the stop frequency reaches A(2). It
        ''' then finds the frequency where the response meets the passband edge and shows it in
        ''' tbFcut. Otherwise it only reads N from tbN.
        ''' </summary>
        Private Sub tb_F_db_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Try
                ' Set while this method writes tbF1 and tbFcut; those writes fire TextChanged
                ' handlers that call back here.
                If enUso Then Exit Sub

                getData()
                Dim st() As String = New String() {"tbf1", "tbf2", "tbdb1", "tbdb2"}

                Dim sArcosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"


                Dim F_ref As Double = F(2)
                If (S = -1 OrElse S = -3) AndAlso F(2) < F(1) Then
                    F_ref = F(2) + ((F(1) - F(2)))
                End If

                Try
                    ' Integer.Parse rejects text with a decimal part; the exception is logged and
                    ' N keeps its earlier value.
                    If IsNumeric(tbN.Text) Then
                        N = Integer.Parse(tbN.Text, us)
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")

                End Try
                ' Both attenuations and both frequencies must be positive, and band types are
                ' excluded, because the order search uses the frequency ratio and the dB targets.
                If A(1) * A(2) > 0 AndAlso F(1) * F_ref > 0 AndAlso Not rbSB.Checked AndAlso Not rbPB.Checked Then
                    Dim J As Double
                    Dim xMin As Double = 1
                    Dim xMax As Double = 10
                    Dim Att As Double = A(2)
                    Dim AttMx As Double = 1000
                    Dim nMx As Integer = 2
                    Dim bFirst As Boolean = True
                    Dim cs As New CSender(0, False)
                    ' For each order J it evaluates 10·log10(1+eps²·T_J(w)²) at w = larger
                    ' frequency / smaller frequency and stops at the first J that reaches A(2).
                    ' Example with eps 0.5088 (1 dB), ratio 2 and A(2) 20 dB: T2(2) = 7 gives
                    ' 11.36 dB, T3(2) = 26 gives 22.46 dB, so N = 3.
                    For J = 2 To 9
                        Dim str As String = (epsilon * epsilon).ToString(us) & "*(" & sCn(J) & ")^2"
                        Dim eq As String = "10*" & "log10(1+" & str & ")"
                        ' The ratio is wrapped in parentheses so that powers such as w^3 apply to
                        ' the whole number.
                        eq = Replace(eq, "w", "(" & (Math.Max(F(1), F(2)) / Math.Min(F(1), F(2))).ToString(us) & ")")
                        Dim frm As New formulas2(0, eq, False)
                        Dim temp As Double = frm.retCoef.coef(0).c(0)
                        If temp >= Att Then

                            AttMx = temp
                            nMx = J
                            Exit For
                        End If
                    Next
                    N = nMx
                    tbN.Text = N.ToString
                    ' When the first attenuation is within 0.1 dB of 3 dB, F(1) is used directly
                    ' as the cut frequency.
                    If Math.Abs(A(1) - 3) < 0.1 Then
                        Fcut = F(1)
                    Else
                        Dim eq As String = (0.12201845430196334 / epsilon ^ 2).ToString(us) & "-(" & sCn(N) & ")^2"
                        ' Searches for the x where T_N(x/F1)² equals 1/sqrt(1+eps²).
                        eq = "1/sqr(1+" & (epsilon ^ 2).ToString(us) & ")-(" & sCn(N) & ")^2"
                        Dim wc1 As Double = F(1)
                        eq = Replace(eq, "w", "(x/" & wc1.ToString(us) & ")")

                        Dim b As Double = F(1) * 1.1
                        ' The search interval lies above F(1) (F1·1.001 to F1·1.2) when A(1) is
                        ' below 3 dB, and ends at F(1) (F1/1.001 to F1) otherwise.
                        If A(1) < 3 Then
                            wc1 = F(1) * 1.001
                            b = F(1) * 1.2
                        Else
                            wc1 = F(1) / 1.001
                            b = F(1)

                        End If

                        Dim z() As complejos = complejos.busquedaDicotomica(cs, wc1, b, eq)
                        ' If no root comes back, the search runs again on the same interval with
                        ' the high-pass form, w = wc1/x.
                        If z Is Nothing OrElse z.Length < 1 OrElse z(0) Is Nothing Then
                            eq = "1/sqr(1+" & (epsilon ^ 2).ToString(us) & ")-(" & sCn(N) & ")^2"
                            eq = Replace(eq, "w", "(" & wc1.ToString(us) & "/x)")
                            z = complejos.busquedaDicotomica(cs, wc1, b, eq)
                        End If
                        Fcut = z(0).c(0)
                    End If


                    ' setFr on tbF1 fires tbF1_TextChanged, then calcEpsilon, then this method
                    ' again; enUso makes that nested call return at once.
                    enUso = True
                    setFr(tbF1, F(1))
                    setFr(tbFcut, Fcut)
                    enUso = False
                Else
                    Try
                        If IsNumeric(tbN.Text) Then
                            N = Integer.Parse(tbN.Text, us)
                        End If
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")

                    End Try
                End If

            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
            End Try
        End Sub

        ''' <summary>
        ''' Builds the filter into the current circuit. It refreshes the inputs and checks N (2 to
        ''' 9). It builds the input impedance (d+n)/(d-n) from the Chebyshev response and expands it
        ''' by repeated division into N prototype values. Each value is scaled by frequency and R
        ''' and placed as an L or C, and band types add a resonating partner to each. Resonance
        ''' panels and a description label follow. It returns False on any parse or layout error.
        ''' </summary>
        Function AddChebyshev_1() As Boolean
            ' F2 still holds the bandwidth from the last getData; it is read before getData runs
            ' again below.
            Dim F1 As Double = F2
            Dim F_ref As Double = F(2)
            Try
                getData()
                ' Re-runs the order and cut-frequency estimate, so N and Fcut match the current
                ' boxes even if no TextChanged event fired.
                tb_F_db_TextChanged(Nothing, Nothing)
                If (S = -1 OrElse S = -3) AndAlso F(2) < F(1) Then
                    F_ref = F(2) + ((F(1) - F(2)))
                End If
                If S = 2 OrElse S = -3 Then 'calcula las frecuencias de corte
                    get_F_low_High()
                End If

            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Return False
            End Try

            Dim PasaBajosTrasladado As Boolean = False
            Dim fIni As Double = F(1), fCent As Double = F(1), fend As Double = F_ref
            Try
                If S = 2 OrElse S = -3 Then
                    Try
                        epsilon = Double.Parse(tbRipple.Text, us)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Return False
                    End Try
                    ' For band types the centre F(1) and bandwidth F1 give the edges. For example,
                    ' 100 MHz and 10 MHz give fCent 95 MHz and fend 105 MHz.
                    If fIni * F1 <> 0 Then
                        fCent = (fIni - F1 / 2)
                        fend = (fIni + F1 / 2)
                    End If
                End If

                If S >= 2 OrElse S = -3 Then
                    Try
                        N = Integer.Parse(tbN.Text)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Return False
                    End Try
                    ' Band types take N as typed and need the centre, bandwidth and both edges to
                    ' be nonzero.
                    If N < 1 OrElse N > 10 Then Return False
                    If fIni * F1 = 0 OrElse fCent * fend = 0 Then Return False
                End If


                ' sCn has entries only up to T9, and the expansion below needs at least two
                ' elements, so only orders 2 to 9 go on.
                If N > 9 OrElse N < 2 Then
                    Return False
                End If
                Dim I As Integer = 0

                ' posx is where the first new element goes, derived from the source and load
                ' offsets that Windipoles reports; each placed part moves posx.X on by
                ' Windipoles.ln.
                Dim posx As System.Drawing.Point = Windipoles.desplazarRLC_src(0, 0)
                Dim posAux As New Point(0, 0)
                If Not Windipoles.hay_RLC_nuevos Then
                    posAux = Windipoles.desplazarRLC_load(0, 0)
                    posAux.X = posAux.X - posx.X
                End If
                posx = Windipoles.desplazarRLC_load(I - posAux.X, 0)


                Dim tI As Integer = Windipoles.vFr(Windipoles.curCirc).Length
                ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(tI - 1)
                Dim p As Point() = {New Point(posx.X, posx.Y), New Point(0, 0)}

                tbN.Text = N.ToString

                ' s1 is the index of the larger attenuation, and tI finds an attenuation of
                ' exactly 3 dB, whose frequency can then serve as the cut frequency.
                Dim s1 As Integer = IIf(A(2) > A(1), 1, 2)
                tI = Array.IndexOf(A, 3.0)
                Dim eFCut As Double
                If S >= 2 Then

                    eFCut = F(2)
                Else
                    If tI > -1 AndAlso S <> -3 Then
                        eFCut = F(tI)
                    ElseIf S = -3 Then 'calcula la frecuencia de ref..
                        Fcut = F1
                        eFCut = F(1)
                    Else
                        ' Estimates the cut frequency from one point: F/(10^(A/10)-1)^(1/(2N)).
                        ' For example, 2 MHz, 20 dB and N = 3 give 2 MHz / 99^(1/6), about 0.93
                        ' MHz.
                        eFCut = F(s1) / (((10 ^ (0.1 * A(s1))) - 1) ^ (0.5 / N)) 'frecuencia de corte del PB
                    End If

                End If

                ' +1 starts the ladder with a series element and -1 with a shunt element; v flips
                ' after every element so series and shunt alternate.
                Dim v As Integer = IIf(chkSeries.Checked, 1, -1)
                Dim sPos As String = "LOW "
                Dim sPB As String = "PASS"

                If S < 0 Then sPos = "HIGH "
                If Q Then sPos = "BAND"
                If Q And S < 0 Then sPB = "STOP"
                ' In shunt-first layout a connector goes in first, so the first element hangs from
                ' a node and not from the source.
                If chkShunt.Checked Then
                    Dim cc As C_RLC = Windipoles.nouRLC(p, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
                    p = {New Point(posx.X + Windipoles.ln, posx.Y), New Point(0, 0)}
                    posx.X = posx.X + Windipoles.ln
                End If
                Dim dx As System.Drawing.Point = Windipoles.desplazarRLC_load(Windipoles.ln, 0)

                ' val holds prototype values at indices 1 to N. rp has N+1 panels because low and
                ' high pass give each element's ID to two neighbouring panels.
                Dim val(N) As Double
                Dim rp(N + 1) As C_Resonance_Panel
                Dim frRes(N) As Double
                Dim vs As Integer = v
                Dim sQH1 As New formulas2(0, arcsinh, New complejos(1 / epsilon, 0))
                Dim a1 As New complejos(sQH1.retCoef.coef(0).modulo / N, 0)
                Dim sQH2 As New formulas2(0, "sinh(x)", a1)
                Dim Qx As New formulas2(0, "cosh(x)", a1)
                Dim w0 As Double = Math.Sqrt(fend * fCent)
                Dim w2 As Double
                ' Low and high pass use the cut frequency. Band types use the centre F(1), whose
                ' squared angular frequency wc2 sizes each resonating partner as 1/(wc2·value).
                w2 = 2 * Math.PI * Fcut
                If S = 2 OrElse S = -3 Then
                    w2 = 2 * Math.PI * F(1)
                End If
                Dim wc2 As Double = w2 ^ 2

                ' teq is 1+eps²·T_N(w)². Putting -i·s for w gives the response in the Laplace
                ' variable, and ssr = (teq-1)/teq is the squared reflection as a rational function
                ' of s.
                Dim teq As String = "(1+" & (epsilon * epsilon).ToString(us) & "*(" & sCn(N) & ")^2)"
                Dim teq2 As String = Replace(teq, "w", "(-i*s)")
                Dim ssr As String = "(" & teq2 & "-1)/(" & teq2 & ")"
                Dim sFrSerie As New formulas2(0, ssr, False)

                ' The simplified expression is split at "/" into numerator and denominator text,
                ' and a factor is chosen from each by getNumOrDen.
                Dim vf() As String = Split(sFrSerie.retEq, "/")
                Dim N1 As String = getNumOrDen(vf(0), False)
                Dim d1 As String = getNumOrDen(vf(1), True)
                Dim n_mas_d1 As String = "(" & d1 & "+" & N1 & ")"
                Dim n_menos_d1 As String = "(" & d1 & "-(" & N1 & "))"
                Dim frNum1 As New formulas2(0, n_mas_d1, False)
                Dim frNum2 As New formulas2(0, n_menos_d1, False)
                ' (d1+N1)/(d1-N1) has the form (1+Γ)/(1-Γ) with Γ = N1/d1, a normalised input
                ' impedance; its continued-fraction expansion below yields the ladder values.
                Dim str2 As String = "(" & d1 & "+" & N1 & ")/(" & d1 & "-(" & N1 & "))"
                Dim imp As Boolean = True

                Dim dtot As String = ""
                Dim rCef(1)() As Double
                ReDim rCef(0)(N - 1)
                ReDim rCef(1)(N - 1)

                If imp Then
                    ' Chebyshev pole expression sinh(a)·sin(θ) + i·cosh(a)·cos(θ) with a =
                    ' arcsinh(1/eps)/N; 1/eps and N are substituted as text.
                    Dim v1 As String = "sinh(" & arcsinh & "/N)*sin(theta)"
                    v1 = v1 & "+i*cosh(" & arcsinh & "/N)*cos(theta)"
                    v1 = Replace(v1, "x", (1 / epsilon).ToString(us))
                    v1 = Replace(v1, "N", N.ToString(us))

                    Dim vTr() As String = Split(v1, "+i*")

                    ' For θ_k = (2k-1)π/(2N), rCef(0) gets the real part -sinh(a)·sin θ_k and
                    ' rCef(1) the imaginary part cosh(a)·cos θ_k. For N = 3 and eps 0.5088, a =
                    ' 0.4760 and the first pole is -0.2471 + 0.9660i.
                    For I = 1 To N
                        Dim _theta As Double = (2 * I - 1) * Math.PI / (2 * N)
                        Dim as1 As String = Replace(v1, "theta", _theta.ToString(us))
                        Dim fRoot As New formulas2(0, as1, False)
                        dtot = dtot & "(x-" & fRoot.retEq & ")"
                        Dim sAux1 As String = Replace(vTr(0), "theta", _theta.ToString(us))
                        Dim sAux2 As String = Replace(vTr(1), "theta", _theta.ToString(us))
                        Dim F1r As New formulas2(0, sAux1, False)
                        Dim F1i As New formulas2(0, sAux2, False)
                        'obtiene la parte real = 0 y de lo q queda la parte imaginaria
                        Dim F1_j As New formulas2(0, "-(" & sAux1 & ")+i*(" & sAux2 & ")", False)
                        rCef(0)(I - 1) = F1_j.retCoef.coef(0).C(0)
                        rCef(1)(I - 1) = F1_j.retCoef.coef(0).C(1)
                        Dim eq1 As String = (rCef(0)(I - 1) ^ 2).ToString(us) & "/(" & arcsinh & ")^2/N"
                        eq1 = Replace(eq1, "x", (1 / epsilon).ToString(us))
                        eq1 = Replace(eq1, "N", N.ToString)
                        Dim eq2 As String = (rCef(1)(I - 1) ^ 2).ToString(us) & "/(" & arccosh & ")^2/N"
                        eq2 = Replace(eq1, "x", (1 / epsilon).ToString(us))
                        eq2 = Replace(eq2, "N", N.ToString)
                        Dim FUNC As New formulas2(0, eq1 & eq2, False)
                    Next
                End If


                ' dtot is rebuilt as a polynomial in s from the poles stored in rCef.
                dtot = complejos.aStrPolinomio(rCef, "s", True)
                Dim frSerie As New formulas2(0, str2, False)
                Dim cSender000 As New CSender(0, True)
                complejos.redondeo = False
                ' Continued-fraction expansion: each pass divides and reads sVerb(0) as
                ' "quotient+remainder/denominator". The number before "*" in the quotient is the
                ' element value ("2.02*s" gives 2.02, a bare "s" gives 1). The remainder's
                ' reciprocal becomes the next expression, and the loop stops once no "/" is left.
                For I = 1 To N
                    Dim div As New C_Division(frSerie, True, cSender000, frSerie.ret.factor, frSerie.ret.den)

                    Dim iPlus As Integer = InStr(div.ret.sVerb(0), "+")
                    Dim sNum As String = Mid(div.ret.sVerb(0), 1, iPlus - 1)
                    Dim sD() As String = Split(sNum, "*")
                    If sD.Length = 1 Then
                        val(I) = 1
                    Else
                        val(I) = Double.Parse(sD(0), us)
                    End If

                    Dim cDen() As String = Split(Mid(div.ret.sVerb(0), iPlus + 1), "/")
                    Dim fDen As New formulas2(0, cDen(1), False)
                    cDen(1) = ""
                    Dim bMax1 = fDen.retCoef.coef(fDen.retCoef.coef.Length - 1).C(0)
                    ' Rebuilds the polynomial text from the highest power down and drops
                    ' coefficients below 0.01 in size. For example, coefficients 1, 0.005, 3 for
                    ' s^0 to s^2 give "3*s^2+1".
                    For K = fDen.retCoef.coef.Length - 1 To 0 Step -1
                        Dim dtp As Double = fDen.retCoef.coef(K).C(0)
                        If Math.Abs(dtp) < 0.01 Then
                            fDen.retCoef.coef(K).C(0) = 0
                        Else
                            cDen(1) &= fDen.retCoef.coef(K).C(0).ToString(us)
                            If K > 0 Then
                                cDen(1) &= "*s"
                                If K > 1 Then
                                    cDen(1) &= "^" & K.ToString
                                End If
                            End If
                            cDen(1) &= "+"
                        End If

                    Next
                    cDen(1) = Mid(cDen(1), 1, Len(cDen(1)) - 1)
                    cDen(1) = Replace(cDen(1), "+-", "-")


                    Dim f3 As New formulas2(0, cDen(0), False)
                    cDen(0) = ""

                    Dim bMax2 = f3.retCoef.coef(f3.retCoef.coef.Length - 1).C(0)
                    For K = f3.retCoef.coef.Length - 1 To 0 Step -1
                        Dim dtp As Double = f3.retCoef.coef(K).C(0)
                        If Math.Abs(dtp) < 0.01 Then
                            f3.retCoef.coef(K).C(0) = 0
                        Else
                            cDen(0) &= f3.retCoef.coef(K).C(0).ToString(us)
                            If K > 0 Then
                                cDen(0) &= "*s"
                                If K > 1 Then
                                    cDen(0) &= "^" & K.ToString
                                End If
                            End If
                            cDen(0) &= "+"
                        End If
                    Next
                    cDen(0) = Mid(cDen(0), 1, Len(cDen(0)) - 1)
                    cDen(0) = Replace(cDen(0), "+-", "-")

                    ' The part with the larger leading coefficient, or the higher degree, goes on
                    ' top, so the next division again gives a polynomial quotient.
                    If Math.Abs(bMax1) > Math.Abs(bMax2) OrElse fDen.retCoef.coef.Length > f3.retCoef.coef.Length Then
                        str2 = "(" & cDen(1) & ")/(" & cDen(0) & ")"
                    Else
                        str2 = "(" & cDen(0) & ")/(" & cDen(1) & ")"
                    End If
                    frSerie = New formulas2(0, str2, False)


                    If InStr(frSerie.retEq, "/") = 0 Then
                        Exit For
                    End If
                Next

                ' When the expansion ended early, the leading factor of what remains gives the
                ' last value, with a bare term counting as 1.
                If I < N Then 'corrige termino independiente
                    Dim cF() As String = Split(frSerie.retEq, "*")
                    If cF.Length = 1 Then
                        val(N) = 1
                    Else
                        val(N) = Double.Parse(cF(0), us)
                    End If
                End If

                complejos.redondeo = False
                v = vs
                Dim fr = Fcut
                If S = 2 Then fr = eFCut
                For I = 1 To N
                    Dim cval As Double
                    ' Prototype value g is scaled to the frequency fr. Low pass and band pass use
                    ' g/(2·pi·fr); high pass and notch use 1/(g·2·pi·fr), which swaps the L and C
                    ' roles.
                    If S > 0 Then
                        cval = val(I) / (2 * Math.PI * fr)
                    Else
                        cval = 1 / (val(I) * 2 * Math.PI * fr)
                    End If

                    ' After the frequency scaling, values that become inductors are multiplied by
                    ' R and capacitors are divided by it. For example, low pass, series first, g
                    ' 2.0236, fr 1 MHz and R 50 give 2.0236/(2π·1e6)·50 ≈ 1.61e-5 H, which add_LC
                    ' stores as about 16103 nH.
                    If S * v > 0 Then
                        cval = cval * R
                    Else
                        cval = cval / R
                    End If

                    val(I) = cval


                    If I > 0 Then
                        Dim frp = System.Drawing.Point.Empty
                        rp(I) = New C_Resonance_Panel(frp)
                    End If

                    v = -v
                Next
                Dim bReverse As Boolean = True
                Dim txy As System.Drawing.Point = Point.Empty
                rp(I) = New C_Resonance_Panel(txy)
                v = vs

                w0 = Math.Sqrt(fend * fCent)

                ' Places the scaled values. iLC is 1 (inductor) when S·v > 0, matching the scaling
                ' above. In shunt-first layout odd elements hang vertically to ground and even
                ' ones sit in series; series-first layout swaps this. Band pass adds each partner
                ' beside its element, and stop band stacks it one unit below, joined by vertical
                ' connectors.
                For I = 1 To N
                    'por ahora solo cortocircuitos radiales
                    Dim v2 As Double = val(I)
                    Dim sTp1 As String = ""

                    Dim iLC As Integer = IIf((S * v > 0), 1, 0)

                    Dim vSh(1) As Double

                    If chkShunt.Checked Then
                        If I Mod 2 Then
                            Dim c1 As C_RLC = add_LC(iLC, posx, v2, False)


                            If S <> -3 Then
                                addGround(posx)
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            End If
                            If S = 2 Then

                                rp(I).id_RLC(iLC) = c1.ID

                                ' The partner resonates with the element at the band centre. For
                                ' example, 100 pF at 100 MHz needs 1/((2π·1e8)²·1e-10), about
                                ' 25.33 nH.
                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), False)
                                rp(I).id_RLC(1 - iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                addGround(posx)
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            ElseIf S = -3 Then
                                rp(I).id_RLC(iLC) = c1.ID

                                posx.Y = posx.Y + Windipoles.ln

                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), False)
                                rp(I).id_RLC(1 - iLC) = c1.ID

                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                addGround(posx)
                                posx.Y = posx.Y - Windipoles.ln
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            Else
                                ' Low and high pass give the element's ID to two neighbouring
                                ' panels, one in each of its two slots.
                                rp(I + 1).id_RLC(iLC) = c1.ID
                                rp(I).id_RLC(iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                            End If
                        Else
                            If S = 2 Then
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            End If
                            Dim c1 As C_RLC = add_LC(iLC, posx, v2, True)

                            If S = 2 Then
                                posx.X = posx.X + Windipoles.ln
                                rp(I).id_RLC(iLC) = c1.ID
                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), True)
                                rp(I).id_RLC(1 - iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                posx.X = posx.X + Windipoles.ln
                            ElseIf S = -3 Then
                                rp(I).id_RLC(iLC) = c1.ID
                                addVerticalConnector(posx)
                                posx.Y = posx.Y + Windipoles.ln
                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), True)
                                rp(I).id_RLC(1 - iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                posx.X = posx.X + Windipoles.ln
                                posx.Y = posx.Y - Windipoles.ln
                                addVerticalConnector(posx)
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            Else
                                posx.X = posx.X + Windipoles.ln
                                rp(I + 1).id_RLC(iLC) = c1.ID
                                rp(I).id_RLC(iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                            End If

                        End If
                    Else
                        ' funciona para cortocircuito radial
                        If I Mod 2 Then
                            If S = 2 Then
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            End If
                            Dim c1 As C_RLC = add_LC(iLC, posx, v2, True)
                            If S = 2 Then
                                posx.X = posx.X + Windipoles.ln
                                rp(I).id_RLC(iLC) = c1.ID
                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), True)
                                rp(I).id_RLC(1 - iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                posx.X = posx.X + Windipoles.ln
                            ElseIf S = -3 Then
                                rp(I).id_RLC(iLC) = c1.ID
                                addVerticalConnector(posx)
                                posx.Y = posx.Y + Windipoles.ln
                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), True)
                                rp(I).id_RLC(1 - iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                posx.X = posx.X + Windipoles.ln
                                posx.Y = posx.Y - Windipoles.ln
                                addVerticalConnector(posx)
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            Else
                                posx.X = posx.X + Windipoles.ln
                                rp(I + 1).id_RLC(iLC) = c1.ID
                                rp(I).id_RLC(iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                            End If
                        Else
                            Dim c1 As C_RLC = add_LC(iLC, posx, v2, False)

                            If S <> -3 Then
                                addGround(posx)
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            End If
                            If S = 2 Then

                                rp(I).id_RLC(iLC) = c1.ID

                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), False)
                                rp(I).id_RLC(1 - iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                addGround(posx)
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            ElseIf S = -3 Then
                                rp(I).id_RLC(iLC) = c1.ID

                                posx.Y = posx.Y + Windipoles.ln

                                c1 = add_LC(1 - iLC, posx, 1 / (wc2 * v2), False)
                                rp(I).id_RLC(1 - iLC) = c1.ID

                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                                addGround(posx)
                                posx.Y = posx.Y - Windipoles.ln
                                addConnector(posx)
                                posx.X = posx.X + Windipoles.ln
                            Else
                                rp(I + 1).id_RLC(iLC) = c1.ID
                                rp(I).id_RLC(iLC) = c1.ID
                                rp(I).Location = New Point(posx.X, posx.Y + Windipoles.ln)
                            End If
                        End If

                    End If
                    v = -v
                Next

                Dim tfI As Integer = Windipoles.vFr(Windipoles.curCirc).Length
                ' Only panels with no slot left at -1 are shifted, opened through dblClick and
                ' appended to the circuit's panel list. A panel that throws is skipped.
                For I = 0 To rp.Length - 1
                    If rp(I) Is Nothing Then Continue For
                    If Array.IndexOf(rp(I).id_RLC, -1L) = -1 Then
                        Try
                            If S <> -3 Then
                                rp(I).Location = New Point(rp(I).Location.X - Windipoles.ln + 4, rp(I).Location.Y)
                            Else
                                rp(I).Location = New Point(rp(I).Location.X + 4, rp(I).Location.Y)
                            End If

                            rp(I).dblClick(False, Nothing)

                            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(tfI)
                            Windipoles.vFr(Windipoles.curCirc)(tfI) = rp(I)
                            tfI += 1
                        Catch ex As Exception

                        End Try
                    End If
                Next

                ' Rebuilds the connection points, then moves the load so it sits just after the
                ' last placed element.
                C_Pt.recrearC_Pt()
                C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
                Dim sx As System.Drawing.Point = Windipoles.desplazarRLC_load(0, 0)
                Windipoles.desplazarRLC_load(posx.X - sx.X, 0)
                Dim sLb As String = ""

                ' Label text has the type and topology, the filter kind, the two frequency texts,
                ' and N with the ripple, one per line. It is placed two grid units below the
                ' load's earlier position.
                sLb = sLb & "Chebyshev I " & IIf(chkSeries.Checked, "Series", "Shunt") & vbCrLf
                If rbLP.Checked Then
                    sLb = sLb & "Low Pass"

                ElseIf rbHP.Checked Then
                    sLb = sLb & "High Pass"
                ElseIf rbPB.Checked Then
                    sLb = sLb & "Band Pass"
                Else
                    sLb = sLb & "Stop Band"
                End If
                sLb = sLb & vbCrLf

                If rbLP.Checked Then 'LOW PASS 
                    sLb = sLb & String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
                ElseIf rbHP.Checked Then
                    sLb = sLb & String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
                ElseIf rbPB.Checked Then
                    sLb = sLb & String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
                Else 'stop band
                    sLb = sLb & String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
                End If
                sLb = sLb & vbCrLf
                sLb = sLb & String.Format("N={0} Ripple={1}", N, tbRipple.Text)
                sLb = sLb & vbCrLf
                Dim lb As New C_Label(Windipoles.panel1, sLb, C_Font.fntDefecto)
                lb.Location = System.Drawing.Point.Add(sx, New Size(0, 2 * Windipoles.ln))

                tI = Windipoles.vLb(Windipoles.curCirc).Length
                ReDim Preserve Windipoles.vLb(Windipoles.curCirc)(tI + 0)
                Windipoles.vLb(Windipoles.curCirc)(tI) = lb
                C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
                Return False
            End Try

            ' Errors in the layout block are logged and return False, so DoApply puts the
            ' circuit back.
            Return True
        End Function
        ''' <summary>
        ''' Writes a frequency in Hz to a box with a GHz, MHz or KHz suffix and two decimals. For
        ''' example, 1,234,567 becomes "1.23 MHz", and values below 1000 get no unit. The static
        ''' flag stops nested calls from TextChanged chains.
        ''' </summary>
        Public Sub setFr(ByVal item As TextBox, ByVal value As Double)
            Static bBusy As Boolean
            If bBusy Then Exit Sub
            bBusy = True
            Dim valor As Double = value
            Dim suf As String = ""

            Try
                If valor >= 1000000000 Then
                    valor = (valor / 1000000000)
                    suf = "GHz"
                ElseIf valor >= 1000000 Then 'si va de 1.000.000 a 999.999.999
                    valor = (valor / 1000000)
                    suf = "MHz"
                ElseIf valor >= 1000 Then
                    valor = (valor / 1000)
                    suf = "KHz"
                End If
                With item
                    .Text = Math.Round(valor, 2).ToString(us) & " " & suf
                End With
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
            Finally
                bBusy = False
            End Try
        End Sub
        ''' <summary>
        ''' For band types, F(1) is the centre and F(2) the bandwidth; the edges F(1) ± F(2)/2 go to
        ''' the two dB boxes, so 100 MHz and 10 MHz give 95 MHz and 105 MHz. A zero input leaves the
        ''' boxes alone and returns False.
        ''' </summary>
        Public Function get_F_low_High() As Boolean
            Dim Fhigh As Double = F(2)
            If S = -1 AndAlso F(2) < F(1) Then
                Fhigh = F(2) + ((F(1) - F(2)))
            End If

            Dim F_low As Double = F(1)
            Dim F_high As Double = Fhigh
            If F_low * F_high <> 0 Then
                Dim F_1 As Double = F_low - (F_high) / 2
                Dim F_2 As Double = F_low + (F_high) / 2
                setFr(tbdB1, F_1)
                setFr(tbdB2, F_2)
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Reverse of get_F_low_High: from the edges in A it writes the centre (A1+A2)/2 and
        ''' bandwidth |A2-A1| to the frequency boxes, so 95 and 105 MHz give 100 and 10 MHz. A zero
        ''' edge returns False.
        ''' </summary>
        Public Function get_Fc_BW() As Boolean
            Dim F_c As Double = F(1)
            Dim Bw As Double = F(2)
            Dim F_low As Double = A(1), F_high As Double = A(2)
            If F_low * F_high <> 0 Then
                F_c = (F_low + F_high) / 2
                Bw = Math.Abs(F_high - F_low)
                setFr(tbF1, F_c)
                setFr(tbF2, Bw)
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Band pass uses the same builder; AddChebyshev_1 branches on S for the band-specific
        ''' layout.
        ''' </summary>
        Function Add_PassBand_Chebyshev_1() As Boolean
            Return AddChebyshev_1()
        End Function

        ''' <summary>
        ''' Adds one component at pos. index 1 gives an inductor stored in nH, and any other value a
        ''' capacitor stored in pF, both rounded to 0.1. bHoriz selects the series (horizontal) or
        ''' shunt (vertical) orientation. pos is not moved here.
        ''' </summary>
        Function add_LC(ByVal index As Integer, ByRef pos As Point, ByVal value As Double, ByVal bHoriz As Boolean) As C_RLC
            Dim p As Point() = {New Point(pos.X, pos.Y), New Point(0, 0)}
            Dim cc As C_RLC
            If index = 1 Then 'inductor 
                cc = Windipoles.nouRLC(p, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1)
                cc.value = Math.Round(value * 1000000000, 1) 'nH
            Else 'capacitor
                cc = Windipoles.nouRLC(p, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1)
                cc.value = Math.Round(value * 1000000000000, 1) 'pF
            End If
            Return cc
        End Function
        Sub addConnector(ByRef pos As Point)
            Dim p As Point() = {New Point(pos.X, pos.Y), New Point(0, 0)}
            Dim cc As C_RLC = Windipoles.nouRLC(p, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
        End Sub
        Sub addVerticalConnector(ByRef pos As Point)
            Dim p As Point() = {New Point(pos.X, pos.Y), New Point(0, 0)}
            Dim cc As C_RLC = Windipoles.nouRLC(p, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1)
        End Sub
        ''' <summary>
        ''' The ground symbol goes one grid unit below pos, where a vertical element placed at pos
        ''' ends.
        ''' </summary>
        Sub addGround(ByRef pos As Point)
            Dim p As Point() = {New Point(pos.X, pos.Y + Windipoles.ln), New Point(0, 0)}
            Dim cc As C_RLC = Windipoles.nouRLC(p, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1)
        End Sub
        ''' <summary>
        ''' Factors e1 through getFactors and sorts the factor texts. With bFactorize it returns all
        ''' factors joined by "*". Otherwise it takes factors from both ends of the sorted list,
        ''' counting a quadratic "s^2+..." as order 2 and a lone "s" as 1, until the order reaches
        ''' N. The denominator and numerator differ in whether a quadratic's remaining text contains
        ''' another s term.
        ''' </summary>
        Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean, ByVal bFactorize As Boolean) As String
            Dim newEq As String = ""
            Dim J As Integer
            Dim solS1 As Double = 0, et As String = ""
            Dim F1 As String = getFactors(e1, solS1)
            Dim vF() As String = Split(F1, "*")
            Array.Sort(vF)
            vF(0) = vF(0) & ")"
            If bFactorize Then
                For J = 0 To vF.Length - 1
                    If vF(J).Length <> 0 Then
                        newEq = newEq & vF(J) & "*"
                    End If
                Next
                newEq = Mid(newEq, 1, Len(newEq) - 1)
                Return newEq
            End If
            et = ""
            Dim ord1 As Integer = 0
            Dim k As Integer = vF.Length - 1

            For J = 0 To vF.Length - 1
                If Len(vF(J)) = 0 Then Continue For
                If bDen Then
                    If InStr(vF(J), "s^2+") Then
                        If ord1 + 2 <= N Then
                            Dim sV As String = vF(J)
                            sV = Replace(sV, "s^2", "")
                            If InStr(sV, "s") = 0 Then
                                et = et & vF(J) & "*"
                                ord1 += 2
                                If ord1 >= N Then Exit For
                            End If

                        End If
                    ElseIf vF(J) = "s" Then
                        et = et & vF(J) & "*"
                        ord1 += 1
                        If ord1 >= N Then Exit For
                    End If
                    If InStr(vF(k), "s^2+") AndAlso ord1 + 2 <= N Then
                        Dim sV As String = vF(k)
                        sV = Replace(sV, "s^2", "")
                        If InStr(sV, "s") Then
                            et = et & vF(k) & "*"
                            ord1 += 2
                            If ord1 >= N Then Exit For
                            k = k - 1
                        End If

                    ElseIf vF(k) = "s" Then
                        et = et & vF(k) & "*"
                        ord1 += 1
                        If ord1 >= N Then Exit For
                        k = k - 1
                    End If
                Else 'numerador
                    If InStr(vF(J), "s^2+") Then
                        If ord1 + 2 <= N Then
                            Dim sV As String = vF(J)
                            sV = Replace(sV, "s^2", "")
                            If InStr(sV, "s") Then
                                et = et & vF(J) & "*"
                                ord1 += 2
                                If ord1 >= N Then Exit For
                            End If

                        End If
                    ElseIf vF(J) = "s" Then
                    ElseIf InStr(vF(J), "s") AndAlso InStr(vF(J), "s^2") = 0 Then
                        et = et & vF(J) & "*"
                        ord1 += 1
                        If ord1 >= N Then Exit For
                    End If

                    If InStr(vF(k), "s^2+") AndAlso ord1 + 2 <= N Then
                        Dim sV As String = vF(k)
                        sV = Replace(sV, "s^2", "")
                        If InStr(sV, "s") = 0 Then
                            et = et & vF(k) & "*"
                            ord1 += 2
                            If ord1 >= N Then Exit For
                            k = k - 1
                        End If

                    ElseIf vF(k) = "s" Then
                        Continue For
                    ElseIf InStr(vF(k), "s") AndAlso InStr(vF(k), "s^2") = 0 Then
                        et = et & vF(k) & "*"
                        ord1 += 1
                        If ord1 >= N Then Exit For
                        k = k - 1
                    End If
                End If
            Next
            If Not bDen Then
                ' The numerator is padded with the factor at position k until its order reaches N.
                For J = ord1 To N - 1
                    et = et & vF(k) & "*"
                Next
            End If
            et = Mid(et, 1, Len(et) - 1)
            Return et
        End Function
        ''' <summary>
        ''' Turns an expression into a factor string holding N orders of s. It evaluates the real
        ''' coefficients and makes the polynomial monic. It then finds the complex roots, writes
        ''' them as factor texts, sorts them and blanks adjacent repeats. The denominator keeps
        ''' every factor whose text has no minus sign. The numerator takes such factors from both
        ''' ends until the order reaches N.
        ''' </summary>
        Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean) As String
            Dim dta() As Double = {}
            Dim J As Integer
            With New formulas2(0, e1, False)
                For J = 0 To .retCoef.coef.Length - 1
                    ReDim Preserve dta(dta.Length)
                    dta(dta.Length - 1) = .retCoef.coef(J).C(0)
                Next
            End With
            ' Divides by the leading coefficient; for example, coefficients 2, 0, 4 (2+4s²) become
            ' 0.5, 0, 1.
            Dim d As Double = dta(dta.Length - 1)
            dta(dta.Length - 1) = 1
            For J = 0 To dta.Length - 2
                dta(J) /= d
            Next

            Dim sl()() As Double = {}
            complejos.solucionesComplejas(0, dta, sl)
            Dim v() As String = Split(complejos.aStrPolinomio(sl, "s", True), "*")
            Array.Sort(v)
            ' After sorting, equal texts are adjacent, so each run keeps its first entry; for
            ' example "s","s","s^2+1" becomes "s","","s^2+1".
            For J = 1 To v.Length - 1
                While J < v.Length AndAlso v(J) = v(J - 1)
                    v(J) = ""
                    J += 1
                End While
            Next
            Dim et As String = ""
            Dim ord1 As Integer = 0
            Dim jk As Integer = v.Length - 1
            For J = 0 To v.Length - 1
                If Len(v(J)) = 0 Then Continue For
                If bDen AndAlso InStr(v(J), "-") = 0 Then

                    If InStr(v(J), "-") = 0 Then

                        et = et & v(J) & "*"
                    End If
                Else 'numerador
                    If InStr(v(J), "-") = 0 Then
                        If InStr(v(J), "s^2+") Then
                            et = et & v(J) & "*"
                            ord1 += 2
                            If ord1 >= N Then
                                Exit For
                            End If
                        ElseIf v(J) = "s" Then
                            et = et & v(J) & "*"
                            ord1 += 1
                            If ord1 >= N Then
                                Exit For
                            End If
                        End If
                    End If
                    If InStr(v(jk), "-") = 0 Then
                        If InStr(v(jk), "s^2+") Then
                            et = et & v(jk) & "*"
                            ord1 += 2

                            If ord1 >= N Then
                                Exit For
                            End If
                            jk -= 1
                        ElseIf v(jk) = "s" Then
                            et = et & v(jk) & "*"
                            ord1 += 1

                            If ord1 >= N Then
                                Exit For
                            End If
                            jk -= 1
                        End If
                    Else
                        jk -= 1
                    End If
                End If
            Next
            If Not bDen Then
                ' Pads the numerator with the factor at jk until its counted order reaches N.
                While ord1 < N
                    et = et & v(jk) & "*"
                    ord1 += 1
                End While
            End If
            ' Strips trailing "*" left by the last factor appended.
            While et(Len(et) - 1) = "*"
                et = Mid(et, 1, Len(et) - 1)
            End While
            Return et
        End Function

        ''' <summary>
        ''' Factors an expression. While its text still has negative powers it multiplies by its
        ''' first variable to clear them. It then makes the complex coefficients monic, solves for
        ''' the roots and returns the sorted factor texts joined by "*". The ByRef argument gets the
        ''' last root that rounds to a positive real with zero imaginary part. With no roots, it
        ''' gets the expression's constant value instead.
        ''' </summary>
        Function getFactors(ByVal e1 As String, ByRef solucRealPositiva As Double) As String
            Dim J As Integer
            Dim frm As New formulas2(0, e1, False)
            Dim v() As String = Nothing
            Try
                While InStr(frm.retEq, "^-") <> 0
                    frm = New formulas2(0, frm.retVars(0) & "*(" & frm.retEq & ")", False)
                End While
                Dim coef() As complejos = {}
                For J = 0 To frm.retCoef.coef.Length - 1
                    ReDim Preserve coef(coef.Length)
                    coef(coef.Length - 1) = New complejos(frm.retCoef.coef(J))
                Next
                Dim first As New complejos(coef(coef.Length - 1))
                coef(coef.Length - 1) = New complejos(1.0#, 0)
                For J = 0 To coef.Length - 2
                    coef(J) = coef(J) / first
                Next

                Dim sl()() As Double = {}
                complejos.solucionesComplejas(0, coef, sl)

                For J = 0 To sl(0).Length - 1
                    Dim re As Double = Math.Round(sl(0)(J), 3)
                    Dim im As Double = Math.Round(sl(1)(J), 3)
                    If re > 0 AndAlso im = 0 Then
                        solucRealPositiva = sl(0)(J)
                    End If
                Next
                If sl(0).Length = 0 Then
                    Try
                        solucRealPositiva = Double.Parse(frm.retEq, us)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        'nada
                    End Try
                End If


                v = Split(complejos.aStrPolinomio(sl, "s", True), "*")
                Array.Sort(v)

            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
            End Try
            Return Join(v, "*")
        End Function
        ''' <summary>
        ''' Makes a complex polynomial monic by dividing every lower coefficient by the leading one
        ''' an. normed reports whether it already was monic. redondeo is switched off when any
        ''' normalised real part is nonzero but below 0.001 in size. For example, 2, 0, 4 becomes
        ''' 0.5, 0, 1 with normed False.
        ''' </summary>
        Public Shared Sub normalizarCoef(ByVal nID As Integer, ByRef coef() As complejos, ByRef redondeo As Boolean, ByRef an As complejos, ByRef normed As Boolean)
            Dim K As Integer
            Dim N As Integer = coef.Length - 1
            an = coef(N)
            normed = True
            Dim bRend As Boolean = redondeo
            If an.C(0) <> 0 AndAlso Math.Abs(an.C(0)) < 0.001 Then bRend = False
            If coef(N).C(0) <> 1 OrElse coef(N).C(1) <> 0 Then
                normed = False
                For K = 0 To N - 1
                    coef(K) = complejos.opDiv(nID, coef(K), an)
                    If coef(K).C(0) <> 0 AndAlso Math.Abs(coef(K).C(0)) < 0.001 Then
                        redondeo = False
                    End If
                Next

                coef(N) = New complejos(1, 0)
            End If
        End Sub


        Private Sub tbCalc_Click(sender As Object, e As EventArgs) Handles tbCalc.Click
            tb_F_db_TextChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Marks the dB side as the source; calcEpsilon reads tbdB1, so epsilon follows tbdB1, and
        ''' the order estimate is then repeated.
        ''' </summary>
        Private Sub tbdB2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbdB2.TextChanged
            bModifEpsilon = False
            calcEpsilon()
            tb_F_db_TextChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Also re-parses so F and F2 hold the new value before band-edge calculations run.
        ''' </summary>
        Private Sub tbF2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbF2.TextChanged
            bModifEpsilon = False
            calcEpsilon()
            getData()
        End Sub

        Private Sub tbdB1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbdB1.TextChanged
            bModifEpsilon = False
            calcEpsilon()

        End Sub

        Private Sub tbF1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbF1.TextChanged
            bModifEpsilon = False
            calcEpsilon()

        End Sub
        ''' <summary>
        ''' Keeps tbRipple and tbdB1 consistent in the direction given by bModifEpsilon, then
        ''' repeats the order estimate. Each write fires the other box's handler, so the static last
        ''' values end the exchange once a value repeats.
        ''' </summary>
        Public Sub calcEpsilon()
            Static ddB1 As Double
            Static dRipple As Double
            Try
                If bModifEpsilon Then 'epsilon modifiedd

                    If IsNumeric(tbRipple.Text) Then
                        epsilon = Double.Parse(tbRipple.Text, us)
                        If epsilon <= 0 Then
                            epsilon = 1
                            tbRipple.Text = "1"
                        End If

                        ' Ripple mode: for example, ripple 0.5 gives 10·log10(1.25) = 0.9691 dB
                        ' for tbdB1.
                        Dim tdB1 As Double = -20 * Math.Log10((1 / Math.Sqrt((Math.Pow(epsilon, 2) + 1))))
                        If tdB1 = ddB1 Then Exit Sub
                        ddB1 = tdB1
                        tbdB1.Text = Math.Round(tdB1, 4).ToString(us)

                    End If
                Else

                    If IsNumeric(tbdB1.Text) Then
                        Dim db1 As Double = Double.Parse(tbdB1.Text, us)
                        ' dB mode: epsilon = sqrt(10^(dB/10) - 1). For example, 3 dB gives
                        ' sqrt(1.9953-1), about 0.9976, and 0.9691 dB rounds back to 0.5.
                        epsilon = Math.Sqrt((10 ^ (0.1 * db1) - 1))
                        If epsilon = dRipple Then Exit Sub
                        dRipple = epsilon
                        tbRipple.Text = Math.Round(epsilon, 4).ToString(us)
                    End If

                End If

                ' Reached only when a box changed, since an unchanged value exits early and skips
                ' the recalculation.
                tb_F_db_TextChanged(Nothing, Nothing)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")

            End Try

        End Sub
    End Class


End Namespace
