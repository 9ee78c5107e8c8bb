' Designs a Chebyshev type I LC ladder filter (low pass, high pass, band pass or band stop) and
' inserts it into the current Windipoles circuit. Text boxes are parsed by getData into F() and
' A(). The text-change handlers keep the ripple epsilon and the ripple in dB in step through
' calcEpsilon, and then rerun tb_F_db_TextChanged, which chooses the section count N and the cut
' frequency Fcut. Apply or OK calls DoApply. DoApply runs AddChebyshev_1, which finds normalized
' element values by repeated polynomial division, scales them with R and a frequency, and places
' components, grounds, resonance panels and a caption label. The fields S, Q, N, epsilon, F, A, F2
' and Fcut carry results from one handler to the next, so the order in which handlers fire decides
' the values used.
Imports System.Math
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_design_FixedValues
    Dim sqr2 As Double = Math.Sqrt(2)
    ''' <summary>
    ''' Chebyshev polynomials T0 to T9 in the variable w, indexed by degree, so sCn(N) needs N from
    ''' 0 to 9; AddChebyshev_1 limits N to 2..9 before using it.
    ''' </summary>
    Dim sCn() As String = {"1", "w", "2*w^2-1", "4*w^3-3*w", "8*w^4-8*w^2+1", "16*w^5-20*w^3+5*w", "32*w^6-48*w^4+18*w^2-1", "64*w^7-112*w^5+56*w^3-7*w", "128*w^8-256*w^6+160*w^4-32*w^2+1", "256*w^9-576*w^7+432*w^5-120*w^3+9*w"}
    ''' <summary>
    ''' Used for all parsing and formatting so the decimal separator is '.' whatever the system
    ''' culture is.
    ''' </summary>
    Dim us As New CultureInfo("en-US", False)
    Dim Q As Integer                       ' 0=low-high pass  1=bandpass or bandstop
    ''' <summary>
    ''' Index 0 is not used. For low and high pass, F(1) and F(2) are frequencies in Hz and A(1) and
    ''' A(2) are attenuations in dB. In band modes F(1) is the centre, F(2) is the bandwidth, and
    ''' A() receives the F Low and F High frequencies.
    ''' </summary>
    Dim F(2), A(2) As Double               ' Frec & atten
    ''' <summary>
    ''' Taken from the first load resistor when the dialog is shown; the element scaling multiplies
    ''' or divides by it.
    ''' </summary>
    Dim R As Double                        ' Impedance of line
    ''' <summary>
    ''' Held as a Double but used as an array bound and as an index into sCn, so it must hold an
    ''' integer from 2 to 9 by the time components are built.
    ''' </summary>
    Dim N As Double                        ' number of sections
    ''' <summary>
    ''' Set by rb_CheckedChanged: 1 low pass, -1 high pass, 2 band pass, -3 band stop. A positive
    ''' sign selects low-pass style scaling in AddChebyshev_1.
    ''' </summary>
    Dim S As Int32 = 1                     ' 1 for low pass / -1 for high pass
    ''' <summary>
    ''' True after a successful insertion. doCancel undoes only in that case, and DoApply undoes
    ''' first so a repeated Apply replaces the filter instead of adding a second one.
    ''' </summary>
    Public bDone As Boolean = False
    ''' <summary>
    ''' rb_CheckedChanged does nothing until the Shown handler sets this.
    ''' </summary>
    Dim bInit As Boolean = False
    ''' <summary>
    ''' Related to the passband ripple in dB by dB = 10*log10(1+epsilon^2); epsilon = 1 gives 3.0103
    ''' dB.
    ''' </summary>
    Dim epsilon As Double = 0              ' Ripple value
    ''' <summary>
    ''' Formula text in x for formulas2; x is replaced by a number before evaluation. arcsinh is
    ''' evaluated at x = 1/epsilon to get the pole parameters.
    ''' </summary>
    Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
    Dim arcsinh As String = "ln(x+(x*x+1)^0.5)"
    Private Rpb As Double                  ' Ripple in passband
    ''' <summary>
    ''' Found in tb_F_db_TextChanged for low and high pass, or set to the bandwidth for band stop;
    ''' AddChebyshev_1 scales element values with it.
    ''' </summary>
    Dim Fcut As Double
    ''' <summary>
    ''' Set while tb_F_db_TextChanged writes tbF1 and tbFcut, so the text-change events it causes do
    ''' not run the calculation again.
    ''' </summary>
    Dim enUso As Boolean = False
    Dim cpytb(3), cpytb2(3) As String      ' To save values when changing filter type (low, high, band, stop)
    ''' <summary>
    ''' Copied from the second frequency box by getData. AddChebyshev_1 reads it before calling
    ''' getData again, so it holds the value from the previous parse.
    ''' </summary>
    Dim F2 As Double
    Dim bModifEpsilon As Boolean = True    ' Ripple can be set by the user (true) or derived from stop band attenuation (FALSE)
    ''' <summary>
    ''' Undo history index captured when the dialog is shown; doCancel restores it before undoing.
    ''' </summary>
    Dim iniHist As Int32
    ''' <summary>
    ''' Apply the synthesis to the circuit.
    ''' </summary>
    ''' <returns>true if succeeded, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function DoApply() As Boolean
        Dim bSucc As Boolean = False
        ' Removes a filter already applied from this dialog, so Apply can be pressed repeatedly.
        If bDone Then doCancel()
        ' Saved because the insertion can change the selection; it is put back before the circuit
        ' is re-parsed.
        Dim BLButtonIndex As Int32 = Windipoles.BLSelIndex
        ' Circuit text taken before any change; it is parsed back in if the insertion fails.
        Dim sBefore As String = Windipoles.aStrCircuito()
        ' S values 1, -1 and -3 take this branch and band pass (2) takes the other. Both branches
        ' end in AddChebyshev_1 and then do the same bookkeeping.
        If S < 2 Then
            If AddChebyshev_1() Then
                ' Serializing and parsing the circuit again rebuilds its display from the new
                ' elements.
                Dim tArray As String = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = BLButtonIndex
                Windipoles.parseCircuitoDsp(tArray)
                ' Records the new circuit as an undo step; doCancel depends on this entry.
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Chebyshev I", False)
                bDone = True
                bSucc = True
            End If
        Else
            If Add_PassBand_Chebyshev_1() Then
                Dim tArray As String = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = BLButtonIndex
                Windipoles.parseCircuitoDsp(tArray)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Chebyshev I", False)
                bDone = True
                bSucc = True
            End If
        End If
        ' On failure, any partial components are discarded by parsing back the snapshot.
        If Not bSucc Then Windipoles.parseCircuitoDsp(sBefore)
        Windipoles.wd.DSP()
        Return bSucc
    End Function

    ''' <summary>
    ''' If control key candeled, and the synthesis was done, need to undo the circuit. Remember we get
    ''' into this only if the user change his mind and want ti cancel.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub doCancel()
        ' Undoes by setting the history index back to its value at dialog start and sending a
        ' synthetic Escape key to the main key handler.
        If bDone Then
            Dim newEvent As KeyEventArgs = New KeyEventArgs(Keys.Escape)
            Windipoles.wd.iHist = iniHist
            Windipoles.All_KeyDown(Nothing, newEvent)
            bDone = False
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, OK_Button.Click
        Dim bSucc As Boolean = False
        ' When a filter has already been applied, OK only closes the dialog. Otherwise the dialog
        ' stays open if the insertion fails.
        If Not bDone Then
            If DoApply() Then bSucc = True
        Else
            bSucc = True
        End If
        If bSucc Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Inserts without closing the dialog; the result is ignored here and DoApply restores the
        ' circuit on failure.
        DoApply()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click, btnCancel.Click
        ' Undoes any applied filter before the dialog closes with Cancel.
        doCancel()
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlg_design_Butterworth_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            '
            ' Get the resistance of the lines. We will set all lines to this
            '
            For Each rlc As C_RLC In Windipoles.vRLC(Windipoles.curCirc)
                ' Only the first resistor in the load group is used. If there is none, R keeps its
                ' current value.
                If rlc.group = enum_groupRLC.load AndAlso rlc.tipo = enum_RLC.R Then
                    R = rlc.value
                    Exit For
                End If
            Next

            bInit = True

            ' cpytb keeps low/high pass texts and cpytb2 keeps band texts. Band modes start with a
            ' 0.3 MHz bandwidth.
            cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}   ' Save copy of text box values
            cpytb2 = {tbF1.Text, "0.3 MHz", tbdB1.Text, tbdB2.Text}   ' Save copy of text box values

            iniHist = Windipoles.BLSelIndex
            ' A selection index of -1 means nothing is selected; history index 0 is used instead.
            If iniHist = -1 Then iniHist = 0

        Catch ex As Exception
            Dim msg As String = ex.ToString()
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub chk_Shunt_Series_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSeries.CheckedChanged, chkShunt.CheckedChanged
        rb_CheckedChanged(sender, e)
    End Sub

    Private Sub tbRipple_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRipple.TextChanged
        ' Writing tbdB1 below starts calcEpsilon, which may write tbRipple again; this static flag
        ' stops that nested call.
        Static bRipChanging As Boolean = False
        Try
            If bRipChanging Then Exit Sub
            bRipChanging = True
            ' Text that does not parse throws, and the catch shows the message. Zero or negative
            ' values are replaced by 1.
            epsilon = Double.Parse(tbRipple.Text, us)
            If epsilon <= 0 Then
                epsilon = 1
                tbRipple.Text = "1"
            End If
            Dim dB As Double
            ' Equals 10*log10(1+epsilon^2); epsilon = 0.5 gives 10*log10(1.25) = 0.9691 dB in
            ' tbdB1.
            dB = -20 * Math.Log10(1 / Math.Sqrt((Math.Pow(epsilon, 2) + 1)))
            tbdB1.Text = Math.Round(dB, 4).ToString(us)

            ' Editing Ripple you change your mind
            bModifEpsilon = True

            ' Recomputes N and Fcut with the new epsilon.
            tb_F_db_TextChanged(Nothing, Nothing)

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        Finally
            bRipChanging = False
        End Try
    End Sub

    Private Sub tbRpb_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbRpb.TextChanged
        Try
            ' Parsed with the invariant format; bad text goes to the log and a message box.
            Rpb = Double.Parse(tbRpb.Text, us)
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbLP.CheckedChanged, rbHP.CheckedChanged, rbSB.CheckedChanged, rbPB.CheckedChanged
        Static bChanging As Boolean = False
        Static lastI As Int32 = -100
        Try
            ' CheckedChanged fires for the button that was cleared as well as the one that was
            ' set, so only the checked sender continues. A Nothing sender, from the series/shunt
            ' boxes, always continues. The .checked access is late bound.
            If sender IsNot Nothing AndAlso Not sender.checked Then Exit Sub
            If bChanging Then Exit Sub
            bChanging = True
            ' bChanging is already true here; the Finally block clears it again on this early
            ' exit.
            If Not bInit Then Exit Sub
            ' The previous filter type, used to decide which saved copy of the texts to fill.
            lastI = S
            ' The order LP, HP, PB, SB maps the index 0..3 to S = 1, -1, 2, -3.
            Dim chk() As Boolean = {rbLP.Checked, rbHP.Checked, rbPB.Checked, rbSB.Checked}
            Dim i As Int32 = Array.IndexOf(chk, True)
            If i < 0 Then
                Throw New Exception("Couldn't find filter type")
            ElseIf i = 0 Then
                S = 1
            ElseIf i = 1 Then
                S = -1
            ElseIf i = 2 Then
                S = 2
            ElseIf i = 3 Then
                S = -3
            End If

            ' Select the type of filter
            If i < 2 Then
                Q = 0
            Else
                Q = 1
            End If

            If S = 1 OrElse S = -1 Then
                ' Coming from a band mode, the current (band) texts go into cpytb2. On the first
                ' run (lastI = -100) or a switch between low and high pass, they go into cpytb.
                If lastI <> -100 AndAlso lastI <> 1 AndAlso lastI <> -1 Then
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}   ' Save copy of text box values
                Else
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                lblFrAtt.Text = "Frequency    Attenuation"
                lblF1.Text = "        F1"
                lblF2.Text = "        F2"
                lbldB1.Text = "dB"
                lbldB2.Text = "dB"
                ' Restores the saved second frequency and, after band modes, the attenuations for
                ' low and high pass. Writing tbF2 re-runs calcEpsilon and getData.
                tbF2.Text = cpytb(1)
                If lastI <> -100 AndAlso lastI <> 1 AndAlso lastI <> -1 Then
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
                ' The first test reduces to lastI being 1 or -1, so texts leave for cpytb only
                ' when the previous type was low or high pass.
                If (lastI <> -100 AndAlso lastI = 1) OrElse lastI = -1 Then
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}   ' Save copy of text box values
                Else
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                ' In band modes the attenuation boxes are hidden and read-only, and they hold the
                ' computed band edges.
                tbdB1.Visible = False
                tbdB2.Visible = False
                lbldB1.Visible = False
                lbldB2.Visible = False

                lblFrAtt.Text = ""
                lblF1.Text = "Fcenter"
                lblF2.Text = "Bandwidth"
                lbldB1.Text = "F Low"
                lbldB2.Text = "F High"
                ' Restores the bandwidth last used in a band mode; this starts tbF2_TextChanged.
                tbF2.Text = cpytb2(1)
                tbdB1.ReadOnly = True
                tbdB2.ReadOnly = True
                ' Writes the computed F Low and F High into tbdB1 and tbdB2, which starts their
                ' text-change handlers.
                get_F_low_High()
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim msg As String = ex.ToString
            MsgBox(ex.ToString)
        Finally
            bChanging = False
        End Try
    End Sub

    ''' <summary>Get values from controls and translate. Answer is stored in F() and A()</summary>
    ''' <remarks></remarks>
    Public Sub getData()
        Dim e() As String
        Dim x As Decimal
        Try
            '
            ' raw text from controls
            '
            ReDim e(-1)
            ' S < 2 and S <> -3 means low or high pass: only the two frequency boxes are parsed
            ' this way. Band modes also parse the two edge-frequency boxes.
            If S < 2 AndAlso S <> -3 Then
                e = {"", tbF1.Text, tbF2.Text}
            Else
                e = {"", tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            End If

            '
            ' These are numbers. We could have garbage on them. must parse the text
            '
            Array.Clear(A, 0, A.Length)
            Array.Clear(F, 0, F.Length)

            For k As Int32 = 1 To e.Length - 1
                Try
                    Dim tt As String = UCase(e(k))
                    ' An empty field ends the loop, so that field and every later one stay 0.
                    If Len(tt) = 0 Then Exit For

                    ' Reads leading digits and points, then scales by the first of K, M or G found
                    ' anywhere. "10.5 MHz" becomes "10.5MHZ": x = 105 with the point at index 2, i
                    ' = 4, so x = 105/10^(4-1-2) = 10.5, and M makes it 10,500,000.
                    tt = Replace(UCase(tt), " ", "")
                    Dim iDec As Int32 = -1
                    Dim i As Int32 = 0
                    While i < tt.Length AndAlso (Not (tt(i) < "0" OrElse tt(i) > "9") OrElse tt(i) = ".")
                        If tt(i) = "." Then
                            iDec = i
                        Else
                            x = x * 10 + Decimal.Parse(tt(i))
                        End If
                        i += 1
                    End While
                    If iDec > -1 Then
                        ' Divides by ten to the number of digits after the last point seen.
                        x = Convert.ToDouble(x) / Math.Pow(10, i - 1 - iDec)
                    End If
                    If InStr(tt, "K") <> 0 Then
                        x *= 1000
                    ElseIf InStr(tt, "M") <> 0 Then
                        x *= 1000000.0
                    ElseIf InStr(tt, "G") <> 0 Then
                        x *= 1000000000.0
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Dim msg As String = ex.ToString
                Finally
                End Try
                '
                ' Got number, put it in numberic array
                '
                If k < 3 Then
                    F(k) = x
                    If k = 2 Then F2 = x
                Else
                    A(k - 2) = x
                End If
                ' x is declared outside the loop and must be reset for each field.
                x = 0
            Next
            ' In band modes A() already holds the edge frequencies; the dB parsing below is only
            ' for low and high pass.
            If S > 1 OrElse S = -3 Then
                Exit Sub
            End If
            Try
                ' For low and high pass, the dB boxes are read as plain numbers. Text that is not
                ' numeric leaves 0, which later turns off the N search.
                If IsNumeric(tbdB1.Text) Then
                    Dim dB1 As Double = Double.Parse(tbdB1.Text, us)
                    A(1) = dB1
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim msg As String = ex.ToString
            End Try
            Try
                If IsNumeric(tbdB2.Text) Then
                    Dim dB2 As Double = Double.Parse(tbdB2.Text, us)
                    A(2) = dB2
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim msg As String = ex.ToString
            End Try

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim msg As String = ex.ToString
            MsgBox(ex.Message)
        End Try
    End Sub
    Private Sub tbdB1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbdB1.LostFocus, tbdB2.LostFocus, tbF1.LostFocus, tbF2.LostFocus
        Try
            ' Corresponds to a given value of stop ripple at the selected stop band Fmax frequency
            Dim dBr As Double = Double.Parse(tbdB1.Text, us)
            dBr = Math.Abs(dBr)
            Dim x As Double = 10 ^ (dBr / 10) - 1
            epsilon = Math.Sqrt(x)
            ' Results outside (0, 5) are replaced by 1.
            If epsilon <= 0 OrElse epsilon >= 5 Then
                epsilon = 1
            End If
            ' Writing the ripple box starts tbRipple_TextChanged, which recomputes the dB value
            ' and N.
            tbRipple.Text = Math.Round(epsilon, 4).ToString(us)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            epsilon = 1
        End Try
    End Sub

    Private Sub tb_F_db_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Find number of sections based on out of band attenuation
        Try
            ' Skips while this same method is writing its results into the text boxes.
            If enUso Then Exit Sub
            getData()
            Dim lastF() As String = {"tbf1", "tbf2", "tbdb1", "tbdb2"}
            Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
            Dim Ft As Double = F(2)
            ' For high pass with F(2) < F(1), the sum reduces to F(1).
            If S = -1 OrElse S = -3 Then              ' highpass, highpass band
                If F(2) < F(1) Then Ft = F(2) + (F(1) - F(2))
            End If
            Try
                ' Starts from the N typed by the user; the search below replaces it when the
                ' inputs allow.
                If IsNumeric(tbN.Text) Then N = Int32.Parse(tbN.Text, us)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            End Try
            ' The search runs only for low and high pass with positive attenuations and
            ' frequencies; otherwise N just comes from tbN.
            If A(1) * A(2) > 0 AndAlso F(1) * Ft > 0 AndAlso rbSB.Checked = False AndAlso rbPB.Checked = False Then
                Dim nTry As Double

                '
                ' This is a "section degrade"
                ' @pass band, the attenuation should be kept less than A2. We solve the problem backwards for several
                ' posible integer N, take the first solution gathering the condition (N is an integer)
                '
                Dim nFact As Double = 1
                ' nKFact ends as the attenuation reached and nIniKFact as the chosen N.
                Dim nIniTs As Double = 10
                Dim Atten As Double = A(2)
                Dim nKFact As Double = 1000
                Dim nIniKFact As Int32 = 2
                Dim primeraVez As Boolean = True
                Dim cSend As New CSender(0, False)

                '
                ' Initial number of section is
                '
                nTry = 2
                ' Tries N = 2..9 and keeps the first N whose attenuation
                ' 10*log10(1+eps^2*T_N(F2/F1)^2), with F1/F2 for high pass, reaches A(2). With eps = 1, 10 MHz, 15 MHz and 15
                ' dB, N = 2 gives 11.2 dB and N = 3 gives 19.1 dB, so N = 3.
                Do
                    Dim ts As String = (epsilon * epsilon).ToString(us) + "*(" + sCn(nTry) + ")^2"    ' In this case
                    '
                    ' expression
                    '
                    Dim exp As String = "10*log10(1+" + ts + ")"
                    '
                    ' replace ts by value
                    '
                    exp = Replace(exp, "w", "(" + If(S = -1, F(1) / F(2), F(2) / F(1)).ToString(us) + ")")
                    ' formulas2 simplifies the numeric expression; its constant coefficient is the
                    ' attenuation in dB.
                    Dim fr As New formulas2(0, exp, False)
                    Dim a_n As Double = fr.retCoef.coef(0).C(0)
                    If a_n >= Atten Then
                        nKFact = a_n
                        nIniKFact = nTry
                        Exit Do
                    End If
                    nTry += 1
                Loop While nTry <= 9
                ' If no N up to 9 reaches A(2), nIniKFact keeps its starting value, so N = 2.
                N = nIniKFact    ' Initial number of sections
                tbN.Text = N.ToString
                '
                ' Once N is found, let's find the cut frequency.
                ' If the attenuation at F1  is 3dB, use F1 as cut frequency
                ' if not, solve the inverse problem
                '
                If Abs(A(1) - 3.0) < 0.1 Then
                    Fcut = F(1)
                Else
                    ' Solve dicotomically the solution to the equation w = f(N) solving for the
                    ' attenuation given a frequency.
                    Dim exp As String = (0.12201845430196334 / Math.Pow(epsilon, 2)).ToString(us) + "-(" + sCn(N) + ")^2"
                    '
                    ' expression
                    '
                    exp = "1/sqr(1+" + (Math.Pow(epsilon, 2)).ToString(us) + ")-(" + sCn(N) + ")^2"
                    '
                    ' replace w by x/F(1)
                    '
                    Dim f1 As Double = F(1)
                    exp = Replace(exp, "w", "(x/" + f1.ToString(us) + ")")
                    Dim Fup As Double = F(1) * 1.1
                    ' The search interval is 1.001*F1 to 1.2*F1 when the attenuation at F1 is
                    ' below 3 dB, and F1/1.001 to F1 otherwise.
                    If A(1) < 3.0 Then
                        f1 = F(1) * 1.001
                        Fup = F(1) * 1.2
                    Else
                        f1 = F(1) / 1.001
                        Fup = F(1)
                    End If
                    ' Bisection for a root between f1 and Fup.
                    Dim solv() As complejos = complejos.busquedaDicotomica(cSend, f1, Fup, exp)
                    ' With no root, the search is tried again with w = f1/x. Here f1 is the
                    ' adjusted lower bound, not F(1).
                    If solv Is Nothing OrElse solv.Length < 1 OrElse solv(0) Is Nothing Then
                        exp = "1/sqr(1+" + (Math.Pow(epsilon, 2)).ToString(us) + ")-(" + sCn(N) + ")^2"
                        '
                        ' replace w by f1/x
                        '
                        exp = Replace(exp, "w", "(" + f1.ToString(us) + "/x)")
                        solv = complejos.busquedaDicotomica(cSend, f1, Fup, exp)
                    End If
                    ' The real part of the first root becomes the cut frequency.
                    Fcut = solv(0).C(0)   ' Real solution
                End If
                enUso = True

                ' setFr writes F1 again with a unit suffix, which starts tbF1_TextChanged and
                ' calcEpsilon while enUso blocks this method from running again.
                setFr(tbF1, F(1))         ' At this point we have the constrain w(N)=1/sqr(1+eps^2)
                setFr(tbFcut, Fcut)       ' Fcut is stored in this same function
                enUso = False
            Else
                Try
                    If IsNumeric(tbN.Text) Then N = Int32.Parse(tbN.Text, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim msg As String = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Adds a Chebyshev filter to the circuit, within a frequency area or a stop band. According to the
    ''' dialog options.
    ''' </summary>
    ''' <returns>returns true if properly added, false otherwise</returns>
    ''' <remarks></remarks>
    Public Function AddChebyshev_1() As Boolean
        '
        ' FIRST GET DATA
        '
        Dim Fstop As Double = F2
        Dim Ft As Double = F(2)
        Try
            ' Parses the boxes again and recomputes N and Fcut so the build uses current values.
            getData()
            tb_F_db_TextChanged(Nothing, Nothing)
            If S = -1 OrElse S = -3 Then              ' highpass, highpass band
                If F(2) < F(1) Then Ft = F(2) + (F(1) - F(2))
            End If

            '
            ' If next filter butterworth type, get the boundary frecuencies
            '
            If S = 2 OrElse S = -3 Then
                get_F_low_High()
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Return False
        End Try
        '
        ' Some checks
        '
        Dim CantTochar As Boolean = False
        Dim Fcenter As Double = F(1)
        Dim Flow As Double = F(1)
        Dim Fup As Double = Ft
        Try
            '
            ' Ripple is only applicable to BandPass or StopBand
            '
            If S = 2 OrElse S = -3 Then
                Try
                    epsilon = Double.Parse(tbRipple.Text, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Return False
                End Try
                ' Band edges from centre and width: Fcenter 10 MHz and width 0.3 MHz give Flow
                ' 9.85 MHz and Fup 10.15 MHz.
                If Fcenter * Fstop <> 0 Then
                    Flow = Fcenter - Fstop / 2.0      ' Only for band-pass or stop-band
                    Fup = Fcenter + Fstop / 2.0
                End If
            End If

            If S >= 2 OrElse S = -3 Then
                Try
                    ' Band modes take N only from tbN; the search in tb_F_db_TextChanged does not
                    ' run for them.
                    N = Int32.Parse(tbN.Text)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Return False
                End Try
                If N < 1 OrElse N > 10 Then
                    Return False
                End If
                If Fcenter * Fstop = 0 OrElse Flow * Fup = 0 Then  ' Band-pass, stop band
                    Return False
                End If
            End If

            ' Every type needs N from 2 to 9, since sCn holds T0 to T9.
            If N > 9 OrElse N < 2 Then
                Return False
            Else
                tbN.Text = N.ToString
            End If
            Dim i As Int32 = 0
            ' When no new RLC elements exist, d1.X is the horizontal distance from the source
            ' point to the load point, and the load is moved by its negative. Otherwise the move
            ' is zero. The point returned becomes p1, where the first component is placed.
            Dim p1 As Point = Windipoles.desplazarRLC_src(0, 0)
            Dim d1 As New Point(0, 0)
            If Not Windipoles.hay_RLC_nuevos() Then
                d1 = Windipoles.desplazarRLC_load(0, 0)
                d1.X = d1.X - p1.X
            End If
            p1 = Windipoles.desplazarRLC_load(i - d1.X, 0)   ' command out over resonance panel
            '
            ' Check for aun free LC
            '
            i = Windipoles.vFr(Windipoles.curCirc).Length
            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(i - 1)

            '
            ' Reference to circuit is maintained in the vRLC array
            '
            Dim nLast As Int32

            Dim pts0() As Point = {New Point(p1.X, p1.Y), New Point(0, 0)}

            ' ========================================================================================================
            ' >>>>>>>>>>>  Consider the highest frequency as cut-off
            ' ========================================================================================================
            Dim ktemp As Int32 = IIf(A(2) > A(1), 1, 2)
            Dim W As Double

            ' Special case
            i = Array.IndexOf(A, 3.0)
            If S >= 2 Then
                W = F(2)
            Else
                If i > -1 AndAlso S <> -3 Then
                    W = F(i)
                ElseIf S = -3 Then
                    ' The stop band scales to its width: 0.3 MHz bandwidth gives Fcut = 0.3 MHz.
                    Fcut = Fstop
                    W = F(1)
                Else
                    ' W = F/((10^(A/10) - 1)^(1/(2N))). With F = 10 MHz, A = 1 dB and N = 3:
                    ' 0.2589^(1/6) = 0.7984, so W = 12.52 MHz.
                    W = F(ktemp) / ((10 ^ (0.1 * A(ktemp)) - 1) ^ (1 / 2 / N))
                End If
            End If

            ' +1 when the ladder starts with a series element, -1 when it starts with a shunt one.
            ' The value alternates for each element.
            Dim nLT As Int32 = IIf(chkSeries.Checked, 1, -1)

            '========================================================
            '   LOW PASS
            '========================================================
            Dim namefilter As String = "LOW "
            Dim desc As String = "PASS"
            If S < 0 Then namefilter = "HIGH "
            If Q Then namefilter = "BAND"
            If Q And S < 0 Then desc = "STOP"
            Dim nuevoRLC As C_RLC
            ' A shunt-first ladder gets a leading connector, and placement moves one grid step
            ' (ln) right.
            If chkShunt.Checked Then
                nuevoRLC = Windipoles.nouRLC(pts0, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
                pts0 = {New Point(p1.X + Windipoles.ln, p1.Y), New Point(0, 0)}
                p1.X = p1.X + Windipoles.ln
            End If

            Windipoles.desplazarRLC_load(Windipoles.ln, 0)

            ' aK(1..N) first holds normalized values, then component values in henries or farads.
            ' resC has one panel slot per element plus one extra.
            Dim aK(N) As Double
            Dim resC(N + 1) As C_Resonance_Panel
            Dim Fr(N) As Double
            Dim nSwitch = nLT
            ' h = arcsinh(1/epsilon) and ch = h/N. With epsilon = 1 and N = 3, h = 0.8814 and ch =
            ' 0.2938.
            Dim h As New formulas2(0, arcsinh, New complejos(1 / epsilon, 0))
            Dim ch As complejos = New complejos(h.retCoef.coef(0).modulo() / N, 0)
            Dim sh As New formulas2(0, "sinh(x)", ch)
            Dim ch2 As New formulas2(0, "cosh(x)", ch)
            Dim wP As Double = Math.Sqrt(Fup * Flow)
            ' The angular frequency of Fcut, or of the centre frequency in band modes. k0 = WP2^2
            ' gives each element's resonating partner as 1/(k0*value). At 10 MHz, 795.8 nH pairs
            ' with 318.3 pF.
            Dim WP2 As Double = 2 * PI * Fcut
            If S = 2 OrElse S = -3 Then
                WP2 = 2 * PI * F(1)
            End If
            Dim k0 As Double = WP2 ^ 2
            '
            ' Filter polinomic degree const dB. This is the cof for the section degree
            '
            Dim st As String = "(1+" + (epsilon * epsilon).ToString(us) + "*(" + sCn(N) + ")^2)"
            Dim p_st As String = Replace(st, "w", "(-i*s)")
            Dim sPk As String = "(" + p_st + "-1)/(" + p_st + ")"
            Dim fppk As New formulas2(0, sPk, False)
            ' The simplified fraction is split at '/'. getNumOrDen keeps only selected factors of
            ' each side.
            Dim sEsplit() As String = Split(fppk.retEq, "/")
            Dim num As String = getNumOrDen(sEsplit(0), False)
            Dim dsp As String = getNumOrDen(sEsplit(1), True)
            ' With numerator n and denominator d, (d+n)/(d-n) = (1+n/d)/(1-n/d). Repeated division
            ' of this fraction below gives the element values.
            Dim num2 As String = "(" + dsp + "+" + num + ")"
            Dim dsp2 As String = "(" + dsp + "-(" + num + "))"
            Dim ndk As New formulas2(0, num2, False)
            Dim dsk As New formulas2(0, dsp2, False)
            Dim s2k_sk As String = "(" + dsp + "+" + num + ")/(" + dsp + "-(" + num + "))"                ' s^2k / sk
            Dim forma1 As Boolean = True
            Dim thisDSP As String = ""
            ' Fpoles(0) holds the real parts and Fpoles(1) the imaginary parts of the N poles.
            Dim Fpoles(1)() As Double
            ReDim Fpoles(0)(N - 1)
            ReDim Fpoles(1)(N - 1)

            '
            ' Some tests
            '
            If forma1 Then
                '
                ' (x-a)=x-b+i.c => a=b+i(-c)
                '
                Dim kExp As String = "sinh(" + arcsinh + "/N)*sin(theta)"
                kExp += "+i*cosh(" + arcsinh + "/N)*cos(theta)"
                kExp = Replace(kExp, "x", (1 / epsilon).ToString(us))
                kExp = Replace(kExp, "N", N.ToString(us))
                ' Splits the expression into its real term and its imaginary term.
                Dim ksplit() As String = Split(kExp, "+i*")
                For m As Int32 = 1 To N
                    ' For N = 3 theta is pi/6, pi/2 and 5*pi/6. With epsilon = 1 the poles are
                    ' -0.149+0.904i, -0.298 and -0.149-0.904i.
                    Dim theta As Double = (2 * m - 1) * PI / (2 * N)
                    Dim expa As String = Replace(kExp, "theta", theta.ToString(us))
                    Dim frA As New formulas2(0, expa, False)
                    thisDSP += "(x-" + frA.retEq + ")"
                    '
                    ' Im = A*B
                    '
                    Dim expB As String = Replace(ksplit(0), "theta", theta.ToString(us))
                    Dim expC As String = Replace(ksplit(1), "theta", theta.ToString(us))
                    Dim frB As New formulas2(0, expB, False)
                    Dim frC As New formulas2(0, expC, False)
                    ' The real term is negated so every pole has a negative real part.
                    Dim frBC As New formulas2(0, "-(" + expB + ")+i*(" + expC + ")", False)
                    Fpoles(0)(m - 1) = frBC.retCoef.coef(0).C(0)
                    Fpoles(1)(m - 1) = frBC.retCoef.coef(0).C(1)
                    Dim expFra As String = (Fpoles(0)(m - 1) ^ 2).ToString(us) + "/(" + arcsinh + ")^2/N"
                    expFra = Replace(expFra, "x", (1 / epsilon).ToString(us))
                    expFra = Replace(expFra, "N", N.ToString)
                    Dim expFra2 As String = (Fpoles(1)(m - 1) ^ 2).ToString(us) + "/(" + arccosh + ")^2/N"
                    expFra2 = Replace(expFra, "x", (1 / epsilon).ToString(us))
                    expFra2 = Replace(expFra2, "N", N.ToString)
                    Dim frB1 As New formulas2(0, expFra + expFra2, False)
                Next
            End If

            thisDSP = complejos.aStrPolinomio(Fpoles, "s", True)

            ' sk = sk -> ndk/dsk=s2k/sk

            Dim ndk_dsk = New formulas2(0, s2k_sk, False)
            Dim sender As New CSender(0, True)
            ' Turns off the shared rounding flag of complejos before the divisions.
            complejos.redondeo = False
            ' Continued-fraction expansion. Each pass divides the fraction, keeps the quotient's
            ' coefficient as the next normalized element, rebuilds the remainder and flips it for
            ' the next pass. The loop ends when no '/' remains.
            For i = 1 To N
                Dim mielase As New C_Division(ndk_dsk, True, sender, ndk_dsk.ret.factor, ndk_dsk.ret.den)
                ' The quotient is the text before the first '+'. "1.5963*s" gives 1.5963, and a
                ' bare "s" gives 1.
                Dim ni As Int32 = InStr(mielase.ret.sVerb(0), "+")
                Dim nm As String = Mid(mielase.ret.sVerb(0), 1, ni - 1)
                Dim nmF() As String = Split(nm, "*")

                If nmF.Length = 1 Then
                    aK(i) = 1
                Else
                    aK(i) = Double.Parse(nmF(0), us)
                End If
                Dim mieladre() As String = Split(Mid(mielase.ret.sVerb(0), ni + 1), "/")    ' Numerator and denominator of the remainder
                Dim nu2 As New formulas2(0, mieladre(1), False)
                mieladre(1) = ""
                ' Leading coefficient of the remainder's denominator, compared below with the
                ' numerator's.
                Dim ddd As Double = nu2.retCoef.coef(nu2.retCoef.coef.Length - 1).C(0)

                ' Rebuilds the polynomial as text from the highest power down. Coefficients below
                ' 0.01 in magnitude are dropped, so rounding noise does not leave spurious terms.
                For j As Int32 = nu2.retCoef.coef.Length - 1 To 0 Step -1
                    Dim ddj As Double = nu2.retCoef.coef(j).C(0)
                    If Math.Abs(ddj) < 0.01 Then
                        nu2.retCoef.coef(j).C(0) = 0
                    Else
                        mieladre(1) += nu2.retCoef.coef(j).C(0).ToString(us)
                        If j > 0 Then
                            mieladre(1) += "*s"
                            If j > 1 Then
                                mieladre(1) += "^" + j.ToString
                            End If
                        End If
                        mieladre(1) += "+"
                    End If
                Next
                ' Removes the trailing '+' and turns "+-" into "-".
                mieladre(1) = Mid(mieladre(1), 1, Len(mieladre(1)) - 1)
                mieladre(1) = Replace(mieladre(1), "+-", "-")

                Dim nu3 As New formulas2(0, mieladre(0), False)
                mieladre(0) = ""
                Dim nd1 As Double = nu3.retCoef.coef(nu3.retCoef.coef.Length - 1).C(0)

                For j As Int32 = nu3.retCoef.coef.Length - 1 To 0 Step -1
                    Dim ddj As Double = nu3.retCoef.coef(j).C(0)
                    If Math.Abs(ddj) < 0.01 Then
                        nu3.retCoef.coef(j).C(0) = 0
                    Else
                        mieladre(0) += nu3.retCoef.coef(j).C(0).ToString(us)
                        If j > 0 Then
                            mieladre(0) += "*s"
                            If j > 1 Then
                                mieladre(0) += "^" + j.ToString
                            End If
                        End If
                        mieladre(0) += "+"
                    End If
                Next
                mieladre(0) = Mid(mieladre(0), 1, Len(mieladre(0)) - 1)
                mieladre(0) = Replace(mieladre(0), "+-", "-")

                ' The side with the larger leading coefficient, or the higher degree, becomes the
                ' numerator, so the next division gives a positive-degree quotient.
                If Math.Abs(ddd) > Math.Abs(nd1) OrElse nu2.retCoef.coef.Length > nu3.retCoef.coef.Length Then
                    s2k_sk = "(" + mieladre(1) + ")/(" + mieladre(0) + ")"
                Else
                    s2k_sk = "(" + mieladre(0) + ")/(" + mieladre(1) + ")"
                End If
                ndk_dsk = New formulas2(0, s2k_sk, False)
                If InStr(ndk_dsk.retEq, "/") = 0 Then Exit For
            Next
            ' After an early exit, i is below N. The last element is then the leading factor of
            ' the final expression, or 1 when there is none.
            If i < N Then
                Dim su As String() = Split(ndk_dsk.retEq, "*")
                If su.Length = 1 Then
                    aK(N) = 1
                Else
                    aK(N) = Double.Parse(su(0), us)
                End If
            End If
            complejos.redondeo = False
            '
            ' Create RLC
            '
            Dim ntmp As Int32 = nLT
            ' Band pass scales to W (the bandwidth). The other types use Fcut, which for band stop
            ' was set to the bandwidth.
            Dim F2temp As Double = Fcut
            If S = 2 Then
                F2temp = W
            End If

            Dim k As Int32
            For k = 1 To N
                '
                ' Value.
                '
                Dim CC As Double
                ' Denormalization. Low-pass style values become g/(2*pi*f) and high pass and stop
                ' band become 1/(g*2*pi*f). The next step then multiplies by R for inductors and
                ' divides by R for capacitors. With g = 1, R = 50 and f = 10 MHz this gives 795.8 nH
                ' and 318.3 pF.
                If S > 0 Then
                    CC = aK(k) / (2 * PI * F2temp)
                Else
                    CC = 1 / (aK(k) * 2 * PI * F2temp)
                End If
                ' When S*ntmp > 0 the element is an inductor (iRLC = 1 below); otherwise it is a
                ' capacitor. Low pass starting with a series element therefore begins with L, and
                ' high pass begins with C.
                If S * ntmp > 0 Then
                    CC = CC * R
                Else
                    CC = CC / R
                End If

                aK(k) = CC
                If k > 0 Then
                    Dim pt As New Point(0, 0)
                    resC(k) = New C_Resonance_Panel(pt)
                End If
                ' The element role alternates between series and shunt along the ladder.
                ntmp = -ntmp
            Next
            ' Last resonance
            Dim oneIsEndRes As Boolean = True
            Dim pt2 As New Point(0, 0)
            ' After the loop k = N+1, so this fills the extra panel slot.
            resC(k) = New C_Resonance_Panel(pt2)
            ntmp = nLT
            Dim WP1 = Math.Sqrt(Fup * Flow)
            For k = 1 To N
                Dim value = aK(k)
                Dim sFxtPnl As String = ""
                ' 1 selects an inductor and 0 a capacitor in add_LC, matching the choice made for
                ' the value.
                Dim iRLC As Int32 = IIf(S * ntmp > 0, 1, 0)
                If chkShunt.Checked Then
                    ' In a shunt-first ladder, odd k are vertical shunt elements to ground and
                    ' even k are horizontal series elements. The series-first branch below swaps
                    ' odd and even.
                    If k Mod 2 <> 0 Then
                        nuevoRLC = add_LC(iRLC, p1, value, False)
                        If S <> -3 Then
                            ' A shunt element gets a ground below and a connector, then placement
                            ' moves one step right. Band stop places its own ground further down.
                            addGround(p1)
                            addConnector(p1)                  ' Instead of LK, connect directly to LC below
                            p1.X = p1.X + Windipoles.ln
                        End If
                        ' Band pass adds the other reactance type with value 1/(k0*value) at the
                        ' same position, so the pair resonates at the centre frequency. Both IDs
                        ' go into panel k.
                        If S = 2 Then
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), False)
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            addGround(p1)
                            addConnector(p1)          ' last element, CL
                            p1.X = p1.X + Windipoles.ln
                        ElseIf S = -3 Then       ' Get the 90 shunt resonance inverted
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            p1.Y = p1.Y + Windipoles.ln
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), False)
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            addGround(p1)
                            p1.Y = p1.Y - Windipoles.ln
                            addConnector(p1)          ' last element, CL
                            p1.X = p1.X + Windipoles.ln
                        Else
                            ' Low and high pass: element k goes into panels k and k+1. Panel k
                            ' then pairs elements k-1 and k, which are of opposite types.
                            resC(k + 1).id_RLC(iRLC) = nuevoRLC.ID 'LC
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                        End If
                    Else                        ' para la LS
                        ' Band pass in series position: a connector, then element and partner side
                        ' by side along the row.
                        If S = 2 Then         ' Si son complejos conjugados, sendos LC en serie
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        End If
                        nuevoRLC = add_LC(iRLC, p1, value, True)
                        If S = 2 Then
                            p1.X = p1.X + Windipoles.ln
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), True)
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            p1.X = p1.X + Windipoles.ln
                        ElseIf S = -3 Then     ' band stop, inverted series
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID 'LC
                            addVerticalConnector(p1)
                            p1.Y = p1.Y + Windipoles.ln
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), True)          ' The same, invert order LC not CL.
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            p1.X = p1.X + Windipoles.ln
                            p1.Y = p1.Y - Windipoles.ln
                            addVerticalConnector(p1)
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        Else
                            p1.X = p1.X + Windipoles.ln
                            resC(k + 1).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                        End If
                    End If
                Else
                    ' Series-first ladder: the same placements as the shunt-first branch with odd
                    ' and even swapped.
                    If k Mod 2 <> 0 Then            ' Las derivaciones con LC en serie, si no son complejos conjugados
                        If S = 2 Then         ' Si son complejos conjugados, sendos LC en serie
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        End If
                        nuevoRLC = add_LC(iRLC, p1, value, True)
                        If S = 2 Then
                            p1.X = p1.X + Windipoles.ln
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), True)
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            p1.X = p1.X + Windipoles.ln
                        ElseIf S = -3 Then     ' inverted series for band stop
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID 'LC
                            addVerticalConnector(p1)
                            p1.Y = p1.Y + Windipoles.ln
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), True)          ' The same, invert order LC not CL.
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            p1.X = p1.X + Windipoles.ln
                            p1.Y = p1.Y - Windipoles.ln
                            addVerticalConnector(p1)
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        Else
                            p1.X = p1.X + Windipoles.ln
                            resC(k + 1).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                        End If
                    Else
                        nuevoRLC = add_LC(iRLC, p1, value, False)
                        If S <> -3 Then
                            addGround(p1)
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        End If
                        If S = 2 Then
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), False)
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            addGround(p1)
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        ElseIf S = -3 Then
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            p1.Y = p1.Y + Windipoles.ln
                            nuevoRLC = add_LC(1 - iRLC, p1, 1 / (k0 * value), False)
                            resC(k).id_RLC(1 - iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                            addGround(p1)
                            p1.Y = p1.Y - Windipoles.ln
                            addConnector(p1)
                            p1.X = p1.X + Windipoles.ln
                        Else
                            resC(k + 1).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).id_RLC(iRLC) = nuevoRLC.ID
                            resC(k).Location = New Point(p1.X, p1.Y + Windipoles.ln)
                        End If
                    End If
                End If
                ntmp = -ntmp
            Next

            ' Panels are appended after the existing frequency panels.
            nLast = Windipoles.vFr(Windipoles.curCirc).Length
            '
            '
            '
            For i = 0 To resC.Length - 1
                '
                ' All resonance panel must have two ID (two RLC must be at both sides of the panel)
                '
                If resC(i) Is Nothing OrElse Array.IndexOf(resC(i).id_RLC, -1) <> -1 Then Continue For    ' Not done with different RLC at both sides
                Try
                    ' Moves the panel back by ln-4 so it sits between its elements; band stop
                    ' panels move only 4 to the right.
                    If S <> -3 Then
                        resC(i).Location = New Point(resC(i).Location.X - Windipoles.ln + 4, resC(i).Location.Y)
                    Else
                        resC(i).Location = New Point(resC(i).Location.X + 4, resC(i).Location.Y)
                    End If
                    resC(i).dblClick(False, Nothing)
                    ' vFr grows by one for each accepted panel. A panel that throws is left out
                    ' and the loop continues.
                    ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(nLast)
                    Windipoles.vFr(Windipoles.curCirc)(nLast) = resC(i)
                    nLast += 1
                Catch ex As Exception
                End Try
            Next

            C_Pt.recrearC_Pt()
            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
            ' Moves the load so it starts at the end of the new ladder (p1.X).
            Dim prevP As Point = Windipoles.desplazarRLC_load(0, 0)
            Windipoles.desplazarRLC_load(p1.X - prevP.X, 0)
            '
            ' Agrega un label al circuito
            '
            Dim label As String = ""
            label += ("Chebyshev I " + IIf(chkSeries.Checked, "Series", "Shunt") + vbCrLf)
            If rbLP.Checked Then
                label += "Low Pass"
            ElseIf rbHP.Checked Then
                label += "High Pass"
            ElseIf rbPB.Checked Then
                label += "Band Pass"
            Else
                label += "Stop Band"
            End If
            label += vbCrLf
            If rbLP.Checked Then
                label += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbHP.Checked Then
                label += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbPB.Checked Then
                label += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            Else
                label += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            End If
            label += vbCrLf
            label += String.Format("N={0} Ripple={1}", N, tbRipple.Text)

            label += vbCrLf
            Dim cLabel As New C_Label(Windipoles.panel1, label, C_Font.fntDefecto)
            '
            ' location of the cursor
            '
            cLabel.Location = Point.Add(prevP, New Point(0, 2 * Windipoles.ln))
            i = Windipoles.vLb(Windipoles.curCirc).Length
            ReDim Preserve Windipoles.vLb(Windipoles.curCirc)(i)
            Windipoles.vLb(Windipoles.curCirc)(i) = cLabel
            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim msg As String = ex.ToString
            Return False
        End Try
        ' An exception raised after the input checks is logged, and the function returns False.
        Return True
    End Function

    ''' <summary>
    ''' Sets the value to the control looking at the numeric value.
    ''' </summary>
    ''' <param name="item"></param>
    ''' <param name="value"></param>
    ''' <remarks></remarks>
    Public Sub setFr(ByVal item As TextBox, ByVal value As Double)
        ' Writing a box inside setFr starts handlers that may call setFr again; the static flag
        ' blocks that.
        Static bChanging As Boolean
        If bChanging Then Exit Sub
        bChanging = True

        Dim tmpF As Double = value
        Dim suf As String = ""
        Try
            ' Scales to GHz, MHz or KHz with two decimals, so 12,345,678 Hz shows as "12.35 MHz".
            ' Values below 1000 get no suffix. getData reads the suffix back.
            If tmpF >= 1000000000 Then
                tmpF /= 1000000000
                suf = "GHz"
            ElseIf tmpF >= 1000000 Then
                tmpF /= 1000000
                suf = "MHz"
            ElseIf tmpF >= 1000 Then
                tmpF /= 1000
                suf = "KHz"
            End If
            With item
                .Text = Math.Round(tmpF, 2).ToString(us) + " " + suf
            End With
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim msg As String = ex.ToString
        Finally
            bChanging = False
        End Try
    End Sub

    ''' <summary>
    ''' Get the lower and upper band values.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_F_low_High() As Boolean
        ' In band modes F(1) is the centre and F(2) the bandwidth.
        Dim F1 = F(1)
        Dim F2 = F(2)
        ' For high pass with F(2) < F(1), the sum reduces to F(1).
        If S = -1 Then              ' highpass
            If F(2) < F(1) Then F2 = F(2) + (F(1) - F(2))
        End If
        Dim Fcenter As Double = F1
        Dim BW As Double = F2
        ' A zero centre or width returns False and leaves the boxes unchanged.
        If Fcenter * BW <> 0 Then
            Dim Flow As Double = Fcenter - BW / 2
            Dim Fhigh As Double = Fcenter + BW / 2

            ' Centre 10 MHz and width 0.3 MHz write "9.85 MHz" and "10.15 MHz".
            setFr(tbdB1, Flow)
            setFr(tbdB2, Fhigh)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fills the center frequency and bandwidht values.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function get_Fc_BW() As Boolean
        '
        ' Ok, what type? Stop or pass?. And Sa..SB .. respecto de
        '
        Dim Flow = F(1)
        ' The inverse of get_F_low_High. Edges of 9.85 and 10.15 MHz give centre 10 MHz and width
        ' 0.3 MHz; Abs makes the order of the edges irrelevant.
        Dim Fhigh = F(2)
        If Flow * Fhigh <> 0 Then
            Dim Fcenter As Double = (Fhigh + Flow) / 2
            Dim BW As Double = Math.Abs(Fhigh - Flow)
            setFr(tbF1, Fcenter)
            setFr(tbF2, BW)
            Return True
        End If
        Return False
    End Function

    Public Function Add_PassBand_Chebyshev_1() As Boolean
        ' Band pass uses the same builder, which branches on S.
        Return AddChebyshev_1()
    End Function

    ''' <summary>
    ''' Adds a LC circuit to (shunt or series) or L or C
    ''' </summary>
    ''' <param name="index">Determines the function to call. 1 for L or 0 for C</param>
    ''' <param name="pos">position of the Component. Passed by reference</param>
    ''' <param name="value">value of the component</param>
    ''' <param name="bHoriz">True if added component is horizontal, False otherwise.</param>
    ''' <returns>The RLC added</returns>
    ''' <remarks></remarks>
    Public Function add_LC(index As Integer, ByRef pos As Point, value As Double, ByVal bHoriz As Boolean) As C_RLC
        Dim retRlc As C_RLC
        Dim pts0() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        ' Values come in henries or farads and are stored in nH or pF rounded to 0.1. 7.9577e-7 H
        ' becomes 795.8 nH.
        If index = 1 Then
            retRlc = Windipoles.nouRLC(pts0, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            retRlc.value = Math.Round(value * 1000000000, 1)
        Else
            retRlc = Windipoles.nouRLC(pts0, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            retRlc.value = Math.Round(value * 1000000000000.0, 1)
        End If

        Return retRlc

    End Function

    ''' <summary>
    ''' Adds a connector
    ''' </summary>
    ''' <param name="pos">Position of the new connector. Passed by reference</param>
    ''' <remarks></remarks>
    Public Sub addConnector(ByRef pos As Point)
        Dim pts() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        ' Horizontal connector at pos; pos is not changed.
        Windipoles.nouRLC(pts, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
    End Sub

    ''' <summary>
    ''' Adds a vertical connector
    ''' </summary>
    ''' <param name="pos">Position of the new connector. Passed by reference</param>
    ''' <remarks></remarks>
    Public Sub addVerticalConnector(ByRef pos As Point)
        Dim pts() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        ' Same as addConnector but vertical.
        Windipoles.nouRLC(pts, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub


    ''' <summary>
    ''' Adds a ground
    ''' </summary>
    ''' <param name="pos">Position of the new ground. Passed by reference</param>
    ''' <remarks></remarks>
    Public Sub addGround(ByRef pos As Point)
        ' The ground goes one grid step below pos.
        Dim pts() As Point = {New Point(pos.X, pos.Y + Windipoles.ln), New Point(0, 0)}
        Windipoles.nouRLC(pts, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub

    ''' <summary>
    ''' Given a polinomic expression returns the simplified denominator (denominator) according to original deductions
    ''' </summary>
    ''' <param name="e1"></param>
    ''' <param name="bDen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean, ByVal bFactorize As Boolean) As String
        Dim tempExp As String = e1
        Dim solReal As Double = 0
        ' Sorted factor strings, one per root or root pair, from getFactors.
        Dim exp As String = getFactors(tempExp, solReal)
        Dim i As Int32
        Dim sf() As String = Split(exp, "*")
        Array.Sort(sf)
        sf(0) += ")"       ' Se que la primera, si tiene coef 1, es s+1
        ' With bFactorize set, every non-empty factor is returned joined by "*".
        If bFactorize Then
            Dim num1 As String = ""
            For i = 0 To sf.Length - 1
                If sf(i).Length = 0 Then Continue For
                num1 += sf(i) + "*"
            Next
            '
            ' Articulo de los divisores simples
            '
            num1 = Mid(num1, 1, Len(num1) - 1)
            Return num1
        End If
        Dim num As String = ""
        Dim l As Int32 = 0
        Dim iEnd As Int32 = sf.Length - 1
        ' Otherwise factors are taken from the front (i) and the back (iEnd) of the sorted list. A
        ' quadratic adds 2 to the degree count l and a linear factor or bare s adds 1; collection
        ' stops at degree N.
        For i = 0 To sf.Length - 1
            If Len(sf(i)) = 0 Then Continue For
            If bDen Then
                ' Denominator, front side: accepts quadratics with no s term left after removing
                ' s^2 (s^2+c), and bare s.
                If InStr(sf(i), "s^2+") AndAlso l + 2 <= N Then         'if the denominator
                    Dim st As String = sf(i)
                    st = Replace(st, "s^2", "")
                    If InStr(st, "s") = 0 Then     ' Only s2k, not s2k-1 because it must be a even polinom
                        num += sf(i) + "*"
                        l += 2
                        If l >= N Then Exit For
                    End If
                ElseIf sf(i) = "s" Then
                    num += sf(i) + "*"
                    l += 1
                    If l >= N Then Exit For
                End If
                If InStr(sf(iEnd), "s^2+") AndAlso l + 2 <= N Then         'if the denominator
                    Dim st As String = sf(iEnd)
                    st = Replace(st, "s^2", "")
                    If InStr(st, "s") Then     ' Only s2k, not s2k-1 because it must be a even polinom
                        num += sf(iEnd) + "*"
                        l += 2
                        If l >= N Then Exit For
                        iEnd -= 1
                    End If
                ElseIf sf(iEnd) = "s" Then
                    num += sf(iEnd) + "*"
                    l += 1
                    If l >= N Then Exit For
                    iEnd -= 1
                End If
            Else
                ' Numerator, front side: accepts quadratics that still contain an s term and
                ' linear factors other than bare s.
                If InStr(sf(i), "s^2+") AndAlso l + 2 <= N Then 'if the denominator
                    Dim st As String = sf(i)
                    st = Replace(st, "s^2", "")
                    If InStr(st, "s") Then     ' Only s2k, not s2k-1 because it must be a even polinom
                        num += sf(i) + "*"
                        l += 2
                        If l >= N Then Exit For
                    End If
                Else
                    If sf(i) = "s" Then
                    ElseIf InStr(sf(i), "s") AndAlso InStr(sf(i), "s^2") = 0 Then 'an odd polinom alone
                        num += sf(i) + "*"
                        l += 1
                        If l >= N Then Exit For
                    End If
                End If
                If InStr(sf(iEnd), "s^2+") AndAlso l + 2 <= N Then         'if the denominator
                    Dim st As String = sf(iEnd)
                    st = Replace(st, "s^2", "")
                    If InStr(st, "s") = 0 Then        ' Only s2k, not s2k-1 because it must be a even polinom
                        num += sf(iEnd) + "*"
                        l += 2
                        If l >= N Then Exit For
                        iEnd -= 1
                    End If
                Else
                    If sf(iEnd) = "s" Then
                    ElseIf InStr(sf(iEnd), "s") AndAlso InStr(sf(iEnd), "s^2") = 0 Then          ' an odd polinom alone
                        num += sf(iEnd) + "*"
                        l += 1
                        If l >= N Then Exit For
                        iEnd -= 1
                    End If
                End If
            End If
        Next
        ' Pads the numerator to degree N by repeating the current back factor.
        If Not bDen Then
            While l < N
                num += sf(iEnd)
                l += 1
            End While
        End If
        ' Removes the trailing '*'.
        num = Mid(num, 1, Len(num) - 1)
        Return num
    End Function

    ''' <summary>
    ''' Given a polinomic expression returns the simplified numerator or denominator.
    ''' </summary>
    ''' <param name="e1"></param>
    ''' <param name="bDen"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean) As String
        ' Expands the expression into real coefficients; the last one is treated as the leading
        ' coefficient.
        Dim fpk As New formulas2(0, e1, False)
        Dim coefs() As Double = {}
        For i = 0 To fpk.retCoef.coef.Length - 1
            ReDim Preserve coefs(coefs.Length)
            coefs(coefs.Length - 1) = fpk.retCoef.coef(i).C(0)
        Next

        ' Makes the polynomial monic. Coefficients [6, 4, 2] become [3, 2, 1].
        Dim sum As Double = coefs(coefs.Length - 1)
        coefs(coefs.Length - 1) = 1
        For i = 0 To coefs.Length - 2
            coefs(i) /= sum
        Next

        Dim solucs(-1)() As Double
        ' Roots go into solucs as real and imaginary arrays. They are written back as factors in
        ' s, split at '*' and sorted.
        complejos.solucionesComplejas(0, coefs, solucs)
        Dim e() As String = Split(complejos.aStrPolinomio(solucs, "s", True), "*")
        Array.Sort(e)
        '
        ' Check repeated
        '
        For i = 1 To e.Length - 1
            While i < e.Length AndAlso e(i) = e(i - 1)
                e(i) = ""
                i += 1
            End While
        Next
        Dim num As String = ""
        Dim l As Int32 = 0
        Dim a2 As Int32 = e.Length - 1
        For i = 0 To e.Length - 1

            If Len(e(i)) = 0 Then Continue For
            ' Denominator: every factor whose text contains no '-' is kept, with no degree limit.
            If bDen AndAlso InStr(e(i), "-") = 0 Then         ' Denominator factor without negative terms
                If InStr(e(i), "-") = 0 Then
                    num += e(i) + "*"
                End If
            Else
                ' Numerator: factors without '-' are taken from the front and back until the
                ' degree reaches N. The back index a2 passes over factors that contain '-'.
                If InStr(e(i), "-") = 0 Then
                    If InStr(e(i), "s^2+") Then
                        num += e(i) + "*"
                        l += 2
                        If l >= N Then Exit For
                    ElseIf e(i) = "s" Then
                        num += e(i) + "*"
                        l += 1
                        If l >= N Then Exit For
                    End If
                End If
                If InStr(e(a2), "-") = 0 Then
                    If InStr(e(a2), "s^2+") Then
                        num += e(a2) + "*"
                        l += 2
                        If l >= N Then Exit For
                        a2 -= 1
                    ElseIf e(a2) = "s" Then
                        num += e(a2) + "*"
                        l += 1
                        If l >= N Then Exit For
                        a2 -= 1
                    End If
                Else
                    a2 -= 1
                End If
            End If
        Next
        ' Pads the numerator to degree N with the current back factor.
        If Not bDen Then
            While l < N
                num += e(a2) + "*"
                l += 1
            End While
        End If

        ' Strips trailing '*' characters.
        While CStr(num(Len(num) - 1)) = "*"
            num = Mid(num, 1, Len(num) - 1)
        End While
        Return num
    End Function

    ''' <summary>
    ''' Convert an input formulation to a given format (s^2+a^2)(s^2+b^2)...
    ''' </summary>
    ''' <param name="e1">The expression to factorize</param>
    ''' <param name="solucRealPositiva">If expression has a s + b type, the real solution will be returned. If there are no real solutions
    ''' a negative value out of circuit or frequency ranges will be returned.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFactors(ByVal e1 As String, ByRef solucRealPositiva As Double) As String
        Dim fpk As New formulas2(0, e1, False)
        Dim exp() As String = Nothing
        Try


            ' While the expression has a negative power, it is multiplied by its first variable
            ' until only non-negative powers remain.
            While InStr(fpk.retEq, "^-")
                fpk = New formulas2(0, fpk.retVars(0) + "*(" + fpk.retEq + ")", False)
            End While
            Dim coefs() As complejos = {}            'because we will constraint the series and parallel resonances to unity, Xh=wh*L=1/(wh*C)
            For i = 0 To fpk.retCoef.coef.Length - 1
                ReDim Preserve coefs(coefs.Length)
                coefs(coefs.Length - 1) = New complejos(fpk.retCoef.coef(i))
            Next

            ' Complex monic normalization: each coefficient is divided by the leading one, which
            ' becomes 1.
            Dim sum As New complejos(coefs(coefs.Length - 1))
            coefs(coefs.Length - 1) = New complejos(1, 0)
            For i = 0 To coefs.Length - 2
                coefs(i) /= sum
            Next

            Dim solucs(-1)() As Double
            complejos.solucionesComplejas(0, coefs, solucs)  'does not sort solutions in ascending order
            ' A root with positive real part and an imaginary part that rounds to 0 at three
            ' decimals is reported. If there are several, the last one found wins.
            For i = 0 To solucs(0).Length - 1
                Dim re As Double = Math.Round(solucs(0)(i), 3)
                Dim im As Double = Math.Round(solucs(1)(i), 3)
                If re > 0 AndAlso im = 0 Then
                    solucRealPositiva = solucs(0)(i)
                End If
            Next
            ' A constant expression has no roots, so its text is parsed as the reported value.
            If solucs(0).Length = 0 Then
                Try
                    solucRealPositiva = Double.Parse(fpk.retEq, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If
            ' Factor strings are sorted so callers can scan them from both ends.
            exp = Split(complejos.aStrPolinomio(solucs, "s", True), "*")
            Array.Sort(exp)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim msg As String = ex.ToString
        End Try
        Return Join(exp, "*")
    End Function

    ''' <summary>
    ''' Makes the coefficient array monic by dividing every coefficient by the last one, then
    ''' setting the last one to 1. an returns the original last coefficient, and normed is False
    ''' when a division happened. [4, 2] becomes [2, 1] with an = 2. redondeo is cleared when a
    ''' result is nonzero but below 0.001 in magnitude.
    ''' </summary>
    Public Shared Sub normalizarCoef(ByVal nID As Int32, ByRef coef() As complejos, ByRef redondeo As Boolean, ByRef an As complejos, ByRef normed As Boolean)
        '
        ' Normaliza los coeficientes al estilo a0 s + a1 o  a0 s^2 + a1*s + a2
        '
        Dim k As Int32 = coef.Length - 1
        '
        ' Factor común en A_k, el coeficiente a(k)
        '
        an = coef(k)
        normed = True
        Dim nRound As Boolean = redondeo
        If an.C(0) <> 0.0 AndAlso Math.Abs(an.C(0)) < 0.001 Then
            nRound = False
        End If
        '
        ' Establecemos de forma que termine en +1
        '
        If coef(k).C(0) <> 1.0 OrElse coef(k).C(1) <> 0.0 Then
            normed = False
            For j = 0 To k - 1
                coef(j) = complejos.opDiv(nID, coef(j), an)
                If coef(j).C(0) <> 0.0 AndAlso Math.Abs(coef(j).C(0)) < 0.001 Then
                    redondeo = False
                End If
            Next
            coef(k) = New complejos(1.0, 0)
        End If
    End Sub

    Private Sub tbCalc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbCalc.Click
        ' Recomputes N and Fcut on demand.
        tb_F_db_TextChanged(Nothing, Nothing)
    End Sub

    ' Calculo de Epsilon
    '------------------------------------------
    Private Sub tbdB2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbdB2.TextChanged
        ' Editing the attenuation or frequency boxes makes tbdB1 the source of epsilon instead of
        ' the ripple box.
        bModifEpsilon = False
        calcEpsilon()
        tb_F_db_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub tbF2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbF2.TextChanged
        bModifEpsilon = False
        calcEpsilon()
        ' Parses again so F2 and F() hold the new second frequency.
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

    Public Sub calcEpsilon()
        ' Hold the last dB value and the last epsilon written. Writing the same value again ends
        ' the exchange between tbRipple and tbdB1, since each write starts the other box's
        ' handler.
        Static lastdB As Double
        Static lastEps As Double
        Try
            If bModifEpsilon Then
                If IsNumeric(tbRipple.Text) Then
                    epsilon = Double.Parse(tbRipple.Text, us)
                    If epsilon <= 0 Then
                        epsilon = 1
                        tbRipple.Text = "1"
                    End If
                    Dim dB As Double
                    dB = -20 * Math.Log10(1 / Math.Sqrt((Math.Pow(epsilon, 2) + 1)))
                    ' An unchanged ripple dB ends here without recomputing N.
                    If dB = lastdB Then
                        Exit Sub
                    Else
                        lastdB = dB
                        tbdB1.Text = Math.Round(dB, 4).ToString(us)
                    End If
                End If
            Else
                If IsNumeric(tbdB1.Text) Then
                    Dim dB1 As Double = Double.Parse(tbdB1.Text, us)
                    ' epsilon = sqrt(10^(dB/10) - 1); 1 dB gives sqrt(0.2589) = 0.5088.
                    epsilon = Math.Sqrt((Math.Pow(10, 1 / 10 * dB1)) - 1)
                    If epsilon = lastEps Then
                        Exit Sub
                    Else
                        lastEps = epsilon
                        tbRipple.Text = Math.Round(epsilon, 4).ToString(us)
                    End If
                End If
            End If
            ' Recomputes N and Fcut with the new epsilon.
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
End Class
End Namespace
