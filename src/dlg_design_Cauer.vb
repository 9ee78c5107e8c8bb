' Designs a Chebyshev-type LC ladder from the ripple, frequencies and order typed in the dialog,
' and inserts it into the current Windipoles circuit between source and load. The text-box
' handlers call getData, which parses frequencies with K, M or G suffixes into F and A.
' calcEpsilon and the ripple and dB handlers keep ε and the dB box in step, and
' tb_F_db_TextChanged estimates the order N and the cut frequency. On OK or Apply, DoApply calls
' AddCauer, which expands the transfer function into normalized element values, scales them by the
' load resistance R and the cut frequency, and places components, resonance panels and a summary
' label. The fields S, Q, F, A, epsilon, N, R and Fcut are shared by all of these steps, and bDone
' and iniHist let doCancel take an inserted design back out through the editor's history.
Imports System.Text.RegularExpressions
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_design_Cauer
    Dim sqr2 As Double = Math.Sqrt(2)
    ''' <summary>
    ''' Chebyshev polynomials T0 to T9 in the variable w, indexed by order. Callers replace w in the
    ''' text with a number or an expression before parsing, so any order used as an index here must
    ''' lie between 0 and 9.
    ''' </summary>
    Dim sCn() As String = {"1", "w", "2*w^2-1", "4*w^3-3*w", "8*w^4-8*w^2+1", "16*w^5-20*w^3+5*w", "32*w^6-48*w^4+18*w^2-1", "64*w^7-112*w^5+56*w^3-7*w",
                           "128*w^8-256*w^6+160*w^4-32*w^2+1", "256*w^9-576*w^7+432*w^5-120*w^3+9*w"}
    ''' <summary>
    ''' Parsing and printing with en-US keeps '.' as the decimal mark in every locale. The formula
    ''' strings below need this, because they are built as text and handed to the expression parser.
    ''' </summary>
    Dim us As New CultureInfo("en-US", False)

    ''' <summary>
    ''' 0 for low and high pass and 1 for the two band types, set together with S in
    ''' rb_CheckedChanged.
    ''' </summary>
    Dim Q As Integer
    ''' <summary>
    ''' F(1) and F(2) hold the two frequency boxes in Hz. A(1) and A(2) hold the dB boxes for low
    ''' and high pass, or the F Low and F High frequencies for band types. Index 0 of both arrays is
    ''' never filled by getData.
    ''' </summary>
    Dim F(2), A(2) As Double
    ''' <summary>
    ''' R is the load resistance found when the dialog is shown. S is the filter type: 1 low pass,
    ''' -1 high pass, 2 band pass, -3 band stop. Its sign picks the low- or high-pass
    ''' denormalization in AddCauer.
    ''' </summary>
    Dim R As Double, N As Double, S As Integer = 1
    ''' <summary>
    ''' Becomes True once a design has been inserted and not yet cancelled. DoApply undoes the
    ''' earlier design first, so repeated Apply clicks replace the design instead of stacking them.
    ''' </summary>
    Public bDone As Boolean = False
    ''' <summary>
    ''' Keeps rb_CheckedChanged inert until the Shown handler has read R and taken the first box
    ''' snapshots.
    ''' </summary>
    Dim bInit As Boolean = False
    Dim epsilon As Double = 0
    ''' <summary>
    ''' Inverse hyperbolic formulas in x, kept as text. Each use replaces x with a numeric value
    ''' before the string is parsed. For example, arcsinh of 1.9652 is about 1.428.
    ''' </summary>
    Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
    Dim arcsinh As String = "ln(x+(x*x+1)^0.5)"
    Dim Rpb As Double, Fcut As Double
    ''' <summary>
    ''' Set while tb_F_db_TextChanged writes tbF1 and tbFcut, so the TextChanged events that those
    ''' writes raise do not run the estimate again.
    ''' </summary>
    Dim enUso As Boolean = False
    ''' <summary>
    ''' cpytb keeps the box contents for the low/high-pass layout and cpytb2 for the band layout, so
    ''' switching filter type can restore what was typed before. cpytb2 starts with a 0.3 MHz
    ''' bandwidth.
    ''' </summary>
    Dim cpytb(3), cpytb2(3) As String
    ''' <summary>
    ''' Copy of F(2) from the last getData call. AddCauer reads it before it parses the boxes again
    ''' and uses it as the band width.
    ''' </summary>
    Dim F2 As Double
    ''' <summary>
    ''' Direction of calcEpsilon: True derives the dB value from tbRipple, False derives ε from
    ''' tbdB1.
    ''' </summary>
    Dim bModifEpsilon As Boolean = True
    ''' <summary>
    ''' BLSelIndex at the time the dialog was shown, with -1 raised to 0. doCancel rewinds the
    ''' editor history to this position.
    ''' </summary>
    Dim iniHist As Integer

    ''' <summary>
    ''' Returns True when a design was inserted. Low/high-pass and band designs go through the same
    ''' steps because Add_PassBand_Cauer just calls AddCauer.
    ''' </summary>
    Public Function DoApply() As Boolean
        DoApply = False
        Dim iAux As Integer
        ' A design applied earlier is taken out first, so the new one is built on the circuit as
        ' it was when the dialog opened.
        If bDone Then
            ' año 2020 se hace un Cancel a la configuración anterior y se vuelve a realizar la configuración
            doCancel()
            iAux = iniHist
        End If
        ' Text snapshot of the circuit, used to restore it if AddCauer fails partway after it has
        ' already placed elements.
        Dim sBefore As String = Windipoles.aStrCircuito()
        If S < 2 Then
            Dim iaux2 As Integer = Windipoles.BLSelIndex
            If AddCauer() Then
                Dim szStr As String
                szStr = Windipoles.aStrCircuito()
                ' Puts back the BLSelIndex read before AddCauer ran, then reloads the circuit from
                ' its own text form before the history step is recorded.
                Windipoles.BLSelIndex = iaux2
                Windipoles.parseCircuitoDsp(szStr)
                ' Records the result as one history step named "Add Cauer".
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Cauer", False)
                bDone = True
                DoApply = True
            End If
        Else
            Dim iaux2 As Integer = Windipoles.BLSelIndex
            If Add_PassBand_Cauer() Then
                Dim szStr As String
                szStr = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = iaux2
                Windipoles.parseCircuitoDsp(szStr)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Cauer", False)
                bDone = True
                DoApply = True
            End If
        End If
        ' Reloading the snapshot removes any connectors, grounds or L and C elements that a failed
        ' AddCauer left behind.
        If Not DoApply Then Windipoles.parseCircuitoDsp(sBefore)
        Windipoles.wd.DSP()
    End Function

    ''' <summary>
    ''' Does nothing unless a design is in place. Otherwise it points the editor history at iniHist
    ''' and sends an Escape key through All_KeyDown, the same handler a user keypress reaches, then
    ''' clears bDone.
    ''' </summary>
    Public Sub doCancel()
        If bDone Then

            Dim iAux As Integer
            Dim e As New KeyEventArgs(Keys.Escape)
            Windipoles.wd.iHist = iniHist
            Windipoles.wd.All_KeyDown(Nothing, e)

            iAux = iniHist
            Windipoles.BLSelIndex = iAux
            bDone = False
        End If
    End Sub

    ''' <summary>
    ''' If a design is already in place it closes without building it again. Otherwise the dialog
    ''' closes only when DoApply succeeds, so a failed design leaves the dialog open for correction.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, OK_Button.Click
        Dim bReturn As Boolean = False
        If Not bDone Then
            If DoApply() Then bReturn = True
        Else
            bReturn = True
        End If
        If bReturn Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click

        ' Apply keeps the dialog open. Because DoApply cancels any earlier design, pressing Apply
        ' repeatedly keeps a single design in the circuit.
        If Not DoApply() Then
            Return
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click, btnCancel.Click
        ' Any applied design is rolled back before the dialog closes with Cancel.
        doCancel()

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Runs once when the dialog appears. It takes R from the first resistor in the load group, so
    ''' R keeps its previous value, 0 at start, when there is none.
    ''' </summary>
    Private Sub dlg_design_Butterworth_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            Dim i As Integer

            For i = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                With Windipoles.vRLC(Windipoles.curCirc)(i)
                    If .group = enum_groupRLC.load Then
                        If .tipo = enum_RLC.R Then
                            R = .value
                            Exit For
                        End If
                    End If
                End With
            Next
            ' bInit is set only after R has been searched for, which lets rb_CheckedChanged start
            ' working.
            bInit = True
            ' The two snapshots start with the same boxes, except that the band layout gets a 0.3
            ' MHz default for its second box.
            cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            cpytb2 = {tbF1.Text, "0.3 MHz", tbdB1.Text, tbdB2.Text}
            iniHist = Windipoles.BLSelIndex
            ' A BLSelIndex of -1 is clamped to 0 so that doCancel has a valid history position.
            If iniHist = -1 Then
                iniHist = 0
            End If


        Catch ex As Exception
            Dim sErr As String = ex.ToString
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub chk_Shunt_Series_CheckedChanged(sender As Object, e As EventArgs) Handles chkShunt.CheckedChanged, chkSeries.CheckedChanged
        ' The checkbox is passed on as the sender, so a checkbox being unchecked leaves at the
        ' early exit in rb_CheckedChanged.
        rb_CheckedChanged(sender, e)
    End Sub

    Private Sub tbRipple_TextChanged(sender As Object, e As EventArgs) Handles tbRipple.TextChanged
        ' A static flag stops re-entry while this handler writes tbdB1, whose own change handler
        ' can lead back here. The Finally block clears it even on the early Exit Sub lines.
        Static bEnUso As Boolean = False

        Try
            If bEnUso Then Return
            bEnUso = True
            If tbRipple.Text.Length = 0 Then Exit Sub
            If Double.TryParse(tbRipple.Text, NumberStyles.Float, us, epsilon) = False Then Exit Sub
            ' A zero or unparsable ripple leaves the boxes alone. A negative one is replaced by 1
            ' below.
            If epsilon = 0 Then Exit Sub
            If epsilon <= 0 Then
                epsilon = 1
                tbRipple.Text = "1"
            End If

            'atenuacion a traves de la ganancia
            Dim dB As Double = -20 * Math.Log10(1 / Math.Sqrt(Math.Pow(epsilon, 2) + 1))
            ' Writing tbdB1 raises tbdB1_TextChanged, which sets bModifEpsilon to False and
            ' derives ε from the rounded dB. The next line turns the direction back to
            ' ripple-to-dB.
            tbdB1.Text = Math.Round(dB, 7).ToString(us)
            bModifEpsilon = True

            tb_F_db_TextChanged(Nothing, Nothing)
            Return
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        Finally
            bEnUso = False
        End Try
    End Sub

    Private Sub tbRpb_TextChanged(sender As Object, e As EventArgs) Handles tbRpb.TextChanged
        Try

            ' Double.Parse throws on text it cannot read. The message box below then reports it,
            ' and Rpb keeps its old value.
            Rpb = Double.Parse(tbRpb.Text, us)
            tb_F_db_TextChanged(Nothing, Nothing)
            Return
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Each radio-button change raises two events, one for the button losing its check and one for
    ''' the winner. Only the checked sender goes on. The static index holds the previous S, and -100
    ''' means no type has been chosen yet.
    ''' </summary>
    Private Sub rb_CheckedChanged(sender As Object, e As EventArgs) Handles rbPB.CheckedChanged, rbSB.CheckedChanged, rbLP.CheckedChanged, rbHP.CheckedChanged
        Static bEnUso As Boolean = False
        Static index As Integer = -100

        Try
            If sender IsNot Nothing AndAlso Not sender.checked Then Exit Sub ' para que solo haga algo la llamada del boton que gana
            If bEnUso Then Exit Sub
            bEnUso = True
            If bInit = False Then Return

            ' Index into {LP, HP, PB, SB} maps to S = 1, -1, 2, -3. Q is 0 for the first two and 1
            ' for the band types.
            Dim bType() As Boolean = {rbLP.Checked, rbHP.Checked, rbPB.Checked, rbSB.Checked}
            Dim i As Integer = Array.IndexOf(bType, True)
            If i < 0 Then Throw New Exception("Couldn't find filter type")
            index = S
            If i = 0 Then S = 1
            If i = 1 Then S = -1
            If i = 2 Then S = 2
            If i = 3 Then S = -3
            If i < 2 Then Q = 0 Else Q = 1
            If S = 1 OrElse S = -1 Then
                ' When leaving a band type, the current boxes are stored in cpytb2. Otherwise they
                ' go to cpytb. For example, going from band pass (index 2) to low pass saves the
                ' band boxes and then restores tbF2 and both dB values from cpytb.
                If index <> -100 AndAlso index <> 1 AndAlso index <> -1 Then
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                Else
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                lblFrAtt.Text = "Frequency"
                lblF1.Text = "        F1"
                lblF2.Text = "        F2"
                lbldB1.Text = "dB"
                lbldB2.Text = "dB"
                tbF2.Text = cpytb(1)
                If index <> -100 AndAlso index <> 1 AndAlso index <> -1 Then
                    tbdB1.Text = cpytb(2)
                    tbdB2.Text = cpytb(3)
                End If
                tbdB1.ReadOnly = False
                tbdB2.ReadOnly = False
            Else
                ' The condition holds when the previous type was low or high pass (index 1 or -1).
                ' The boxes are then saved to cpytb before switching to the band layout. Otherwise
                ' they are saved to cpytb2.
                If Not (index = -100 OrElse index <> 1) OrElse index = -1 Then
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                Else
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If
                ' In the band layout the dB boxes display the computed F Low and F High. They are
                ' made read-only and filled by get_F_low_High from the centre and bandwidth.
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
            Return
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sErr As String = ex.ToString
            MsgBox(ex.ToString)
        Finally
            bEnUso = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills F(1), F(2) and F2 from the frequency boxes. For band types it also fills A(1) and A(2)
    ''' from the F Low and F High boxes. For low and high pass it reads A from the dB boxes as plain
    ''' numbers.
    ''' </summary>
    Sub getData()
        Dim newF As Decimal
        Try
            Dim st As String() = {}
            ' Low and high pass read two boxes with suffixes. Band types read four, because their
            ' dB boxes hold frequencies.
            If S < 2 AndAlso Not S = -3 Then st = {"", tbF1.Text, tbF2.Text} Else st = {"", tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            ' Clearing first means a missing box reads as 0, which the product checks downstream
            ' treat as "not entered".
            Array.Clear(A, 0, A.Length)
            Array.Clear(F, 0, F.Length)
            Dim idx, i As Integer
            For i = 1 To st.Length - 1
                Try
                    Dim sVal As String = UCase(st(i))
                    ' An empty box ends the parsing, and the boxes after it stay 0.
                    If Len(sVal) = 0 Then Exit For
                    sVal = Replace(UCase(sVal), " ", "")
                    Dim ipos As Integer = -1
                    idx = 0
                    ' Reads only digits and '.', and stops at the first other character. For
                    ' example, "1.5 MHz" becomes "1.5MHZ": the digits give 15, the '.' is at
                    ' position 1, and the loop stops at position 3. 15 is divided by 10^(3-1-1) to
                    ' give 1.5, and the M then turns it into 1.5e6. A leading '-' stops the loop
                    ' at once and yields 0.
                    Do While idx < sVal.Length
                        If sVal(idx) < "0" OrElse sVal(idx) > "9" Then
                            If sVal(idx) = "." Then
                                'decimales
                                ipos = idx
                            Else
                                Exit Do
                            End If
                        Else
                            newF = newF * 10 + Decimal.Parse(sVal(idx))
                        End If
                        idx += 1
                    Loop
                    If ipos > -1 Then newF /= 10 ^ (idx - 1 - ipos)

                    ' The suffix is found anywhere in the upper-cased text, and K is tested before
                    ' M and G.
                    If InStr(sVal, "K") <> 0 Then
                        newF *= 1000
                    ElseIf InStr(sVal, "M") <> 0 Then
                        newF *= 1000000.0
                    ElseIf InStr(sVal, "G") <> 0 Then
                        newF *= 1000000000.0
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Dim ss As String = ex.ToString
                Finally

                End Try
                ' Box indices 1 and 2 go to F, and 3 and 4 go to A(1) and A(2).
                If i < 3 Then
                    F(i) = newF
                    If i = 2 Then F2 = newF
                Else
                    A(i - 2) = newF
                End If
                newF = 0
            Next
            ' Band types stop here. Low and high pass go on to read the dB boxes as plain numbers,
            ' replacing the suffix parse.
            If S > 1 OrElse S = -3 Then Exit Sub
            Try
                If (IsNumeric(tbdB1.Text)) Then
                    Dim aux4 As Double = Double.Parse(tbdB1.Text, us)
                    A(1) = aux4
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
            End Try
            Try
                If (IsNumeric(tbdB2.Text)) Then
                    Dim aux4 As Double = Double.Parse(tbdB2.Text, us)
                    A(2) = aux4
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim sErr As String = ex.ToString
            End Try

            Return
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sErr As String = ex.ToString
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cuts a trailing K, M or G from the dB boxes, then recomputes ε = √(10^(dB/10) − 1) and
    ''' writes it to tbRipple; 3 dB gives 0.9976. A result at or below 0, or at or above 5 (about
    ''' 14.15 dB), falls back to ε = 1. Band types hold F Low and F High in the dB boxes, so they
    ''' keep the typed ripple.
    ''' </summary>
    Private Sub tbdB1_LostFocus(sender As Object, e As EventArgs) Handles tbdB1.LostFocus, tbF1.LostFocus, tbdB2.LostFocus, tbF2.LostFocus
        'filtra datos de entrada para eliminar las K M G
        Dim dBIn As Double
        Try
            ' Band types skip this because their dB boxes contain F Low and F High.
            If S > 1 OrElse S = -3 Then Exit Sub
            Dim sTxt As String = tbdB1.Text
            Dim mFound As Match = Regex.Match(sTxt, "[G|M|K]", RegexOptions.IgnoreCase)
            If mFound.Success Then
                ' A suffix letter at position 0 leaves the handler without touching ε.
                If mFound.Index() = 0 Then Exit Sub
                ' Regex indices start at 0 and Mid starts at 1, so this keeps exactly the
                ' characters before the letter. "3k" becomes "3".
                sTxt = Mid(sTxt, 1, mFound.Index())
                If Double.TryParse(sTxt, NumberStyles.Float, us, dBIn) = False Then Return
                tbdB1.Text = sTxt
            Else
                ' If parsing fails, dBIn stays 0. That makes ε = √0 = 0, and the fallback below
                ' then sets ε to 1.
                Double.TryParse(sTxt, NumberStyles.Float, us, dBIn)
            End If
            sTxt = tbdB2.Text
            mFound = Regex.Match(sTxt, "[G|M|K]", RegexOptions.IgnoreCase)
            If mFound.Success Then
                If mFound.Index() = 0 Then Exit Sub
                sTxt = Mid(sTxt, 1, mFound.Index())
                tbdB2.Text = sTxt
            End If
            ' The sign is dropped, so a typed -3 is used as 3 dB.
            Dim dB As Double = Math.Abs(dBIn)
            Dim atenuacion As Double = Math.Pow(10, dB / 10) - 1
            epsilon = Math.Sqrt(atenuacion)
            If epsilon <= 0 OrElse epsilon >= 5 Then
                epsilon = 1
            End If
            ' Writing tbRipple raises tbRipple_TextChanged, which writes tbdB1 again from the new
            ' ε and reruns the estimate.
            tbRipple.Text = Math.Round(epsilon, 7).ToString(us)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            epsilon = 1
        End Try
    End Sub

    ''' <summary>
    ''' Estimates the order N and the cut frequency for low and high pass from the two frequencies
    ''' and the dB values. It only reads N from tbN when the inputs are incomplete or a band type is
    ''' selected.
    ''' </summary>
    Private Sub tb_F_db_TextChanged(sender As Object, e As EventArgs)
        Try

            If enUso Then Return
            getData()
            Dim tbF(3) As String
            tbF = {"tbf1", "tbf2", "tbdb1", "tbdb2"}
            Dim strOmegaFc = "ln(x+(x-1)^0.5*(x+1)^0.5)"
            Dim oldFcut As Double = F(2)
            ' For high pass or band stop with F(2) below F(1), this sum equals F(1). With F1 = 10
            ' MHz and F2 = 5 MHz it gives 10 MHz.
            If (S = -1 OrElse S = -3) AndAlso F(2) < F(1) Then
                oldFcut = F(2) + (F(1) - F(2))
            End If
            Try
                If (IsNumeric(tbN.Text)) Then
                    N = Integer.Parse(tbN.Text, us)
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            End Try

            ' Runs only when both dB values and both frequencies are positive and neither band
            ' type is checked.
            If A(1) * A(2) > 0 AndAlso F(1) * oldFcut > 0 AndAlso rbSB.Checked = False AndAlso rbPB.Checked = False Then
                Dim Cn, Cn_1 As Double

                Dim Fst As Double = 1
                Dim Fpass As Double = 10
                Dim Apass As Double = A(2)
                Dim Astop As Double = 1000
                Dim estimatedN As Integer = 2
                Dim bHallado As Boolean = True

                ' Takes the lowest order from 2 to 9 whose attenuation 10·log10(1+ε²·T_n(r)²) at
                ' the ratio r = max(F)/min(F) reaches A(2). Example: ε² = 0.2589 (1 dB), r = 2,
                ' A(2) = 40. T4(2) = 97 gives 33.9 dB and T5(2) = 362 gives 45.3 dB, so N = 5. If
                ' no order reaches A(2), N stays 2.
                For Cn = 2 To 9
                    Dim template As String
                    template = (epsilon * epsilon).ToString(us) & "*(" & sCn(Cn) & ")^2"
                    Dim dBFormula As String = "10*log10(1+" & template & ")"
                    dBFormula = Replace(dBFormula, "w", "(" & (Math.Max(F(1), F(2)) / Math.Min(F(1), F(2))).ToString(us) & ")")
                    Dim rpnExpr As RPN = RPN.parse(dBFormula, True)
                    ' RPN parses and evaluates the text, and its real part is taken as the
                    ' attenuation in dB.
                    Dim extr As Double = rpnExpr.eval().Re
                    If extr >= Apass Then
                        Astop = extr
                        estimatedN = Cn
                        Exit For
                    End If
                Next
                N = estimatedN
                ' An F1 edge within 0.1 dB of 3 dB is taken directly as the cut frequency.
                If Math.Abs(A(1) - 3) < 0.1 Then
                    Fcut = F(1)
                Else
                    'se usa formula 1 sqrt(1+epsilon^2)=Cn(2*pi*Fcut/(2*pi*F1))
                    ' como solo interesa el modulo se puede omitir 2*pi
                    Dim Formula As String = ((10 ^ 0.05 - 1) / Math.Pow(epsilon, 2)).ToString(us) & "-(" & sCn(N) & ")^2"
                    ' The expression 1/√(1+ε²) − T_N(x/F1)² is searched for a root between pos1
                    ' and pos2.
                    Formula = "1/sqr(1+" & (Math.Pow(epsilon, 2)).ToString(us) & ")-(" & sCn(N) & ")^2"
                    Formula = Replace(Formula, "w", "(x/" & F(1).ToString(us) & ")")
                    Dim pos1 As Double = F(1), pos2 As Double = F(1) * 1.1
                    ' The search interval sits just above F1 when A(1) is under 3 dB, and just
                    ' below F1 otherwise.
                    If A(1) < 3 Then
                        pos1 = F(1) * 1.001
                        pos2 = F(1) * 1.2
                    Else
                        pos1 = F(1) / 1.001
                        pos2 = F(1)
                    End If

                    Dim cS As New CSender(0, False)
                    Dim raices As New raicesdeFormulas2
                    Dim sol() As complejos = raices.busquedaDicotomica(cS, pos1, pos2, Formula)
                    ' If no root is found, the variable is put in as pos1/x instead and the search
                    ' runs again through complejos.busquedaDicotomica.
                    If sol Is Nothing OrElse sol.Length < 1 OrElse sol(0) Is Nothing Then
                        Formula = "1/sqr(1+" & (Math.Pow(epsilon, 2)).ToString(us) & ")-(" & sCn(N) & ")^2"
                        Formula = Replace(Formula, "w", "(" & pos1.ToString(us) & "/x)")
                        sol = complejos.busquedaDicotomica(cS, pos1, pos2, Formula)
                    End If
                    ' Takes the real part of the first root as Fcut, in Hz.
                    Fcut = sol(0).C(0)
                End If


                ' enUso stops the TextChanged chain from tbF1 (through calcEpsilon) from
                ' re-entering this method while the boxes are rewritten.
                enUso = True
                setFr(tbF1, F(1))
                setFr(tbFcut, Fcut)
                enUso = False
            Else
                Try
                    If (IsNumeric(tbN.Text)) Then
                        N = Integer.Parse(tbN.Text, us)
                    End If
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If
            Return
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sErr As String = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Builds and places the whole ladder. It returns False, or Nothing, which reads as False, on
    ''' bad input or any exception, leaving cleanup to the caller's snapshot.
    ''' </summary>
    Function AddCauer() As Boolean
        Dim w, wc As Double, bExito As Boolean, Q0, wAab, wAcd As Double
        Dim wl, wh, Flow, Fhigh As Double
        ' w takes the F2 left by the last earlier getData call, before the boxes are parsed again
        ' just below.
        w = F2
        wc = F(2)
        Try
            getData()
            ' Refreshes N and Fcut for low and high pass from the current boxes before any element
            ' values are derived.
            tb_F_db_TextChanged(Nothing, Nothing)
            If (S = -1 OrElse S = -3) AndAlso F(2) < F(1) Then
                wc = F(2) + (F(1) - F(2))
            End If
            If S = 2 OrElse S = -3 Then
                get_F_low_High()
            End If

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Return Nothing
        End Try

        bExito = False
        Q0 = F(1)
        wAab = F(1)
        wAcd = wc
        Try
            ' From here on, w is the band width in rad/s, 2π·F2.
            w = w * 2 * Math.PI
            Dim pt1, pt2 As Point, i, pos, j, src As Integer, load As C_RLC
            Dim pcb() As Point
            Dim LHn_1, CHn, Ld_1, LDn, CDn As Double
            Dim sAux As String
            Dim Factor As Double, iAux, idGrup As Integer, oldIdGrup As Integer
            Dim LC(), LHn, Ld, Hn, Dn, CHn_1, LDn_1, CDn_1 As Double
            Dim bPi As Boolean

            If S = 2 OrElse S = -3 Then
                Try
                    epsilon = Double.Parse(tbRipple.Text, us)

                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Return False
                End Try
                ' wl and wh are set only for band types. For low and high pass they stay 0, which
                ' makes wr 0 and wAab 0 later on.
                If Not (w * Q0) = 0 Then
                    wl = Q0 - w / 2
                    wh = Q0 + w / 2

                End If


            End If
            If S >= 2 OrElse S = -3 Then
                Try
                    N = Integer.Parse(tbN.Text)

                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Return Nothing
                End Try
                If N < 1 OrElse N > 10 Then Return Nothing
                If (w * Q0) = 0 OrElse wl * wh = 0 Then Return Nothing
            End If
            i = 0
            If N > 9 OrElse N < 2 Then Return False  ' solo se dispone de formulas para n entre 2 y 9

            ' desplazarRLC_src and desplazarRLC_load are called with zero offsets to get
            ' positions. When hay_RLC_nuevos is false, pt2.X becomes the load-to-source gap, and
            ' the next call moves the load left by that gap and returns the drawing cursor pt1.
            pt1 = Windipoles.desplazarRLC_src(0, 0)
            pt2 = New Point(0, 0)
            If Not Windipoles.hay_RLC_nuevos() Then
                pt2 = Windipoles.desplazarRLC_load(0, 0)
                pt2.X = pt2.X - pt1.X
            End If

            pt1 = Windipoles.desplazarRLC_load(i - pt2.X, 0)

            ' vFrOld keeps the circuit's existing resonance panels, which are merged with the new
            ' ones near the end.
            pos = Windipoles.vFr(Windipoles.curCirc).Length
            Dim vFrOld() As C_Resonance_Panel = Windipoles.vFr(Windipoles.curCirc)
            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(Windipoles.vFr(Windipoles.curCirc).Length)

            ReDim pcb(1)
            pcb(0) = New Point(pt1.X, pt1.Y)
            pcb(1) = New Point(0, 0)

            tbN.Text = N.ToString
            ' j is the index of the larger of A(1) and A(2). pos is the index of an exact 3 dB
            ' entry, or -1.
            j = IIf(A(2) > A(1), 1, 2)
            pos = Array.IndexOf(A, 3.0)
            If Not S < 2 Then
                wc = F(2)
            Else
                'Si la frecuencia de corte no se ha calculado se calcula en funcion de la primera frecuencia de pasobanda o bandstop
                If pos > -1 AndAlso Not S = -3 Then
                    wc = F(pos)
                ElseIf S = -3 Then
                    Fcut = F(1) + w / (2 * Math.PI)
                    wc = F(1)
                Else
                    ' Derives the cut from the stop edge: wc = F(j)/(10^(0.1·A(j))−1)^(1/(2N)).
                    ' For F(j) = 20 MHz, A = 40 dB and N = 5, 9999^0.1 ≈ 2.512, so wc ≈ 7.96 MHz.
                    wc = F(j) / (Math.Pow((10 ^ (0.1 * A(j))) - 1, 0.5 / N)) 'si no se ha recalculado el Qc en funcion del ancho de banda Fc1=Fc2/[10^(0.1*pbrpb2)-1]^(1/(2*N))
                End If
            End If
            ' pos is reused here as +1 for the series-first layout and -1 for shunt-first, and it
            ' seeds serie.
            pos = IIf(chkSeries.Checked, 1, -1)
            Dim TipoBand As String = "LOW "
            Dim TipoBandPS As String = "PASS"
            If S < 0 Then TipoBand = "HIGH "
            If Q Then TipoBand = "BAND"
            If (Q And S < 0) Then TipoBandPS = "STOP"
            ' A shunt-first ladder begins with a connector, and the cursor moves one grid unit ln
            ' to the right.
            If chkShunt.Checked Then
                load = Windipoles.nouRLC(pcb, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
                ReDim pcb(1)
                pcb(0) = New Point(pt1.X + 1 * Windipoles.ln, pt1.Y)
                pcb(1) = New Point(0, 0)
                pt1.X = pt1.X + 1 * Windipoles.ln
            End If
            Windipoles.desplazarRLC_load(1 * Windipoles.ln, 0)

            Dim coef As Double()
            ' coef(1..N) receives the normalized element values and later the physical ones. pR
            ' has N+2 slots and is trimmed after placement.
            ReDim coef(N)
            Dim pR(N + 1) As C_Resonance_Panel
            Dim fRn(N) As Double
            Dim Cn As Integer
            Dim serie As Integer = pos 'serie se alterna en los valores positivos o negativos tiene valor 1 o -1
            Dim fC As formulas2 = New formulas2(0, arcsinh, New complejos(1 / epsilon, 0))
            ' argCn is arcsinh(1/ε)/N. For ε = 0.5088 and N = 5 that is 1.428/5 ≈ 0.286.
            Dim argCn As complejos = New complejos(fC.retCoef.coef(0).modulo() / (N), 0)

            Dim s_over_Wc As formulas2 = New formulas2(0, "sinh(x)", argCn)
            Dim c_over_Wc As formulas2 = New formulas2(0, "cosh(x)", argCn)
            Dim wr As Double = Math.Sqrt(wl * wh)
            ' wcam is the angular frequency at which shunt and band partners resonate, 2π·Fcut, or
            ' 2π·F(1) for band pass.
            Dim wcam As Double = 2 * Math.PI * Fcut
            If S = 2 Then
                wcam = 2 * Math.PI * F(1)
            End If

            Dim wc2 As Double = Math.Pow(wcam, 2)
            ' W = 1+ε²·T_N(w)² is the inverse squared gain. Putting −i·s in for w turns it into a
            ' polynomial in s.
            Dim formulaWn As String = "(1+" & (epsilon * epsilon).ToString(us) & "*(" & sCn(N) & ")^2)"
            Dim formulaWn2 As String = Replace(formulaWn, "w", "(-i*s)")
            ' (W−1)/W equals ε²T²/(1+ε²T²), that is 1−|H|², the squared reflection magnitude. Its
            ' numerator and denominator are then cut down to N-degree factor products.
            Dim formulaZ As String = "(" & formulaWn2 & "-1)/(" & formulaWn2 & ")"
            Dim objformulas2 As formulas2 = New formulas2(0, formulaZ, False)
            Dim funTemp() As String = Split(objformulas2.retEq, "/")
            Dim den As String = getNumOrDen(funTemp(0), False)
            Dim num As String = getNumOrDen(funTemp(1), True)
            ' The text (num+den)/(num−den) has the form (1+ρ)/(1−ρ) with ρ = den/num. This is the
            ' impedance that the loop below expands.
            Dim Formula As String = "(" & num & "+" & den & ")"
            Dim Formula2 As String = "(" & num & "-(" & den & "))"
            Dim fnum1 As formulas2 = New formulas2(0, Formula, False)
            Dim fden1 As formulas2 = New formulas2(0, Formula2, False)
            Formula = "(" & num & "+" & den & ")/(" & num & "-(" & den & "))"

            Dim bBoth As Boolean = True
            Dim sFactores As String = ""
            Dim sIn() As String, CoefsReact()() As Double
            ReDim CoefsReact(1)
            ReDim CoefsReact(0)(N - 1)
            ReDim CoefsReact(1)(N - 1)
            If bBoth Then
                Dim sIx As String
                ' Chebyshev pole formula sinh(β)·sin θ + i·cosh(β)·cos θ with β = arcsinh(1/ε)/N.
                ' The text is split at "+i*" to get the real and imaginary parts.
                sIx = "sinh(" & arcsinh & "/N)*sin(theta)"
                sIx &= "+i*cosh(" & arcsinh & "/N)*cos(theta)"
                sIx = Replace(sIx, "x", (1 / epsilon).ToString(us))
                sIx = Replace(sIx, "N", N.ToString(us))
                sIn = Split(sIx, "+i*")
                For iAux = 1 To N

                    ' θ_k = (2k−1)π/(2N). For N = 3 this gives 30°, 90° and 150°.
                    Dim theta_i As Double = (2 * iAux - 1) * Math.PI / (2 * N)
                    Dim Metaix As String = Replace(sIx, "theta", theta_i.ToString(us))
                    Dim fMetaix As formulas2 = New formulas2(0, Metaix, False)
                    sFactores &= "(x-" & fMetaix.retEq & ")"
                    Dim sMetax As String = Replace(sIn(0), "theta", theta_i.ToString(us))
                    Dim sMetay As String = Replace(sIn(1), "theta", theta_i.ToString(us))
                    Dim fMetax As New formulas2(0, sMetax, False)
                    Dim fMetay As New formulas2(0, sMetay, False)
                    ' Negating the real part puts each pole in the left half-plane. Its real and
                    ' imaginary parts go into CoefsReact(0) and CoefsReact(1).
                    Dim MetaSqrt As formulas2 = New formulas2(0, "-(" & sMetax & ")+i*(" & sMetay & ")", False)
                    CoefsReact(0)(iAux - 1) = MetaSqrt.retCoef.coef(0).C(0)
                    CoefsReact(1)(iAux - 1) = MetaSqrt.retCoef.coef(0).C(1)
                    Dim sCoef As String = (CoefsReact(0)(iAux - 1) ^ 2).ToString(us) & "/(" & arcsinh & ")^2/N"
                    sCoef = Replace(sCoef, "x", (1 / epsilon).ToString(us))
                    sCoef = Replace(sCoef, "N", N.ToString)
                    Dim sCoef2 As String = (CoefsReact(1)(iAux - 1) ^ 2).ToString(us) & "/(" & arccosh & ")^2/N"
                    sCoef2 = Replace(sCoef, "x", (1 / epsilon).ToString(us))
                    sCoef2 = Replace(sCoef2, "N", N.ToString)

                    Dim fSumn As formulas2 = New formulas2(0, sCoef & sCoef2, False)
                Next
            End If
            sFactores = complejos.aStrPolinomio(CoefsReact, "s", True)
            Dim obj2ormulas2 As formulas2 = New formulas2(0, Formula, False)
            Dim sndr As CSender = New CSender(0, True)
            ' Switches off the shared rounding flag of complejos, so that small coefficients are
            ' kept while dividing. It stays off after this method.
            complejos.redondeo = False

            ' Continued-fraction expansion. Each C_Division splits the current fraction into a
            ' quotient and a remainder. sVerb(0) reads "quotient+remainder", and the number in
            ' front of the quotient's '*' is the next element value. A bare "s" counts as 1, so
            ' "2.0236*s" gives 2.0236.
            For Cn = 1 To N
                Dim d2 As C_Division = New C_Division(obj2ormulas2, True, sndr, obj2ormulas2.ret.factor, obj2ormulas2.ret.den)
                Dim i1 As Integer = InStr(d2.ret.sVerb(0), "+")
                Dim sCeros As String = Mid(d2.ret.sVerb(0), 1, i1 - 1)
                Dim k As Double, j1 As Integer
                Dim sCoefs() As String = Split(Mid(d2.ret.sVerb(0), i1 + 1), "/")
                Dim sC() As String = Split(sCeros, "*")
                If sC.Length = 1 Then
                    coef(Cn) = 1
                Else
                    coef(Cn) = Double.Parse(sC(0), us)
                End If
                Dim fNumCn As formulas2 = New formulas2(0, sCoefs(1), False)
                sCoefs(1) = ""
                Dim aki As Double = fNumCn.retCoef.coef(fNumCn.retCoef.coef.Length - 1).C(0), ki As Double
                For j1 = fNumCn.retCoef.coef.Length - 1 To 0 Step -1
                    ki = fNumCn.retCoef.coef(j1).C(0)
                    ' Remainder coefficients below 0.01 in magnitude are dropped. The rest are
                    ' written back from the highest power down as "c*s^k+" terms.
                    If Math.Abs(ki) < 0.01 Then
                        fNumCn.retCoef.coef(j1).C(0) = 0
                    Else
                        sCoefs(1) &= fNumCn.retCoef.coef(j1).C(0).ToString(us)

                        If j1 > 0 Then
                            sCoefs(1) &= "*s"
                            If j1 > 1 Then
                                sCoefs(1) &= "^" & j1.ToString
                            End If
                        End If
                        sCoefs(1) &= "+"
                    End If
                Next
                ' Removes the trailing '+' and turns "+-" into "-". For example, "1*s^2+-0.5+"
                ' becomes "1*s^2-0.5".
                sCoefs(1) = Mid(sCoefs(1), 1, Len(sCoefs(1)) - 1)
                sCoefs(1) = Replace(sCoefs(1), "+-", "-")
                Dim fDenCn As formulas2 = New formulas2(0, sCoefs(0), False)
                sCoefs(0) = ""
                Dim bki As Double = fDenCn.retCoef.coef(fDenCn.retCoef.coef.Length - 1).C(0)
                For j1 = fDenCn.retCoef.coef.Length - 1 To 0 Step -1
                    ki = fDenCn.retCoef.coef(j1).C(0)
                    If Math.Abs(ki) < 0.01 Then
                        fDenCn.retCoef.coef(j1).C(0) = 0
                    Else
                        sCoefs(0) &= fDenCn.retCoef.coef(j1).C(0).ToString(us)
                        If j1 > 0 Then
                            sCoefs(0) &= "*s"
                            If j1 > 1 Then
                                sCoefs(0) &= "^" & j1.ToString
                            End If
                        End If
                        sCoefs(0) &= "+"
                    End If
                Next
                sCoefs(0) = Mid(sCoefs(0), 1, Len(sCoefs(0)) - 1)
                sCoefs(0) = Replace(sCoefs(0), "+-", "-")
                ' The fraction is turned over for the next step. The part with the larger leading
                ' coefficient or the higher degree goes on top, so the next division again yields
                ' a term in s.
                If Math.Abs(aki) > Math.Abs(bki) OrElse fNumCn.retCoef.coef.Length > fDenCn.retCoef.coef.Length Then
                    Formula = "(" & sCoefs(1) & ")/(" & sCoefs(0) & ")"
                Else
                    Formula = "(" & sCoefs(0) & ")/(" & sCoefs(1) & ")"
                End If
                obj2ormulas2 = New formulas2(0, Formula, False)
                ' The expansion ends once the remainder is no longer a fraction. Cn then holds the
                ' step at which it stopped.
                If InStr(obj2ormulas2.retEq, "/") = 0 Then Exit For
            Next

            ' If the expansion stopped before step N, the number in front of '*' in the remaining
            ' polynomial becomes the last element value.
            If Cn < N Then
                Dim st2() As String = Split(obj2ormulas2.retEq, "*")
                If st2.Length = 1 Then
                    coef(N) = 1
                Else
                    coef(N) = Double.Parse(st2(0), us)
                End If
            End If
            complejos.redondeo = False
            serie = pos
            Dim wt As Double = Fcut
            If S = 2 Then
                wt = wc
            End If
            ' Turns each normalized value g into henries or farads at wt, given in Hz. Low pass
            ' and band pass use g/(2π·wt); high pass and notch use 1/(2π·wt·g), the low-to-high
            ' inversion. For g = 1 and wt = 10 MHz this gives 1.5915e-8 before impedance scaling.
            For Cn = 1 To N
                If S > 0 Then
                    Ld = coef(Cn) / (2 * Math.PI * wt)
                Else
                    Ld = 1 / (coef(Cn) * 2 * Math.PI * wt)

                End If
                ' Impedance scaling: when S·serie > 0 the element is an inductor and is multiplied
                ' by R, otherwise it is a capacitor and is divided by R. With g = 1, wt = 10 MHz
                ' and R = 50, this gives 0.796 µH or 318 pF.
                If S * serie > 0 Then
                    Ld = Ld * R
                Else
                    Ld = Ld / R
                End If

                coef(Cn) = Ld
                Dim pt As Point
                If Cn > 0 Then

                    pt = New Point(0, 0)
                    pR(Cn) = New C_Resonance_Panel(pt)
                    ' Panels are appended to vFr here for every position except the first in low
                    ' and high pass, and for every position in band stop.
                    If Not (Cn <= 1 AndAlso S < 2) OrElse S = -3 Then
                        i = Windipoles.vFr(Windipoles.curCirc).Length
                        ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(Windipoles.vFr(Windipoles.curCirc).Length)
                        Windipoles.vFr(Windipoles.curCirc)(i) = pR(Cn)
                    End If
                End If
                ' Flipping serie makes consecutive positions alternate between inductor and
                ' capacitor.
                serie = 0 - serie
            Next

            Dim si0 As Boolean = True
            Dim p0 As Point = New Point(0, 0)
            ' After the loop Cn is N+1, so this fills the last slot of pR.
            pR(Cn) = New C_Resonance_Panel(p0)
            serie = pos

            wAab = Math.Sqrt(wl * wh)
            ' wAcd = (2π·F(2))². A partner value 1/(wAcd·L) resonates with L at F(2): for F(2) =
            ' 20 MHz and L = 1 µH the partner is 63.3 pF.
            wAcd = 2 * Math.PI * F(2)
            wAcd = wAcd * wAcd
            Dim lastrlcLC As C_RLC = Nothing, last2 As C_RLC = Nothing
            For Cn = 1 To N
                Dim LCn As Double = coef(Cn)

                sAux = ""
                Dim typ, idxRlc As Integer
                ' idxRlc is 1 (inductor) when S·serie > 0 and 0 (capacitor) otherwise. Each
                ' partner uses 1 − idxRlc, so it is the other kind of element.
                idxRlc = IIf(S * (serie) > 0, 1, 0)

                ' Shunt-first layouts put odd positions from the line to ground and even positions
                ' in the series path. Series-first layouts do the opposite.
                If chkShunt.Checked Then

                    If (Cn Mod 2) <> 0 Then
                        load = add_LC(idxRlc, pt1, LCn, False)
                        If lastrlcLC Is Nothing Then lastrlcLC = load
                        If S <> -3 Then
                            addGround(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        End If
                        ' In band pass the partner goes one grid unit to the right with its own
                        ' ground. In band stop it goes one unit below the first element, in series
                        ' with it before the ground.
                        If S = 2 Then
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), False)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn + 1).id_RLC(idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)

                            addGround(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        ElseIf S = -3 Then
                            If Cn > 1 Then
                                pR(Cn - 1).id_RLC(1 - idxRlc) = load.ID
                            End If
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            pt1.Y += 1 * Windipoles.ln
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), False)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)

                            addGround(pt1)
                            pt1.Y -= 1 * Windipoles.ln
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        Else
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            pR(Cn + 1).id_RLC(idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y)
                        End If

                        last2 = load
                    Else
                        If S = 2 Then
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        End If
                        ' The series element is horizontal. In low/high pass and band stop it gets
                        ' a partner one unit below that resonates at F(2), joined by vertical
                        ' connectors on both sides.
                        load = add_LC(idxRlc, pt1, LCn, True)
                        If S = 2 Then
                            addVerticalConnector(pt1)
                            'conectamos la bobina-serie con el tanque paralelo 
                            pt1.Y += 1 * Windipoles.ln
                            ' Band pass gives the series element two partners: one below
                            ' resonating at F(2), and one further right resonating at wcam.
                            load = add_LC(1 - idxRlc, pt1, 1 / (wAcd * LCn), True)
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)


                            pt1.X += 1 * Windipoles.ln
                            pt1.Y -= 1 * Windipoles.ln
                            addVerticalConnector(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln

                            'conectamos el nuevo tanque paralelo al anterior modelo bobina-capacitor en serie
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), True)
                            pt1.X += 1 * Windipoles.ln
                        ElseIf S = 1 OrElse S = -1 OrElse S = -3 Then

                            If Cn > 1 Then
                                pR(Cn - 1).id_RLC(idxRlc) = load.ID
                            End If
                            pR(Cn).id_RLC(idxRlc) = load.ID

                            addVerticalConnector(pt1)
                            'conectamos la bobina-serie con el tanque paralelo 
                            pt1.Y += 1 * Windipoles.ln
                            load = add_LC(1 - idxRlc, pt1, 1 / (wAcd * LCn), True)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)

                            pt1.X += 1 * Windipoles.ln
                            pt1.Y -= 1 * Windipoles.ln
                            addVerticalConnector(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        Else
                            ' This branch only moves the cursor and links the panels for any S
                            ' value not handled above.
                            pt1.X += 1 * Windipoles.ln


                            pR(Cn + 1).id_RLC(idxRlc) = load.ID
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)
                        End If
                    End If
                    last2 = load

                Else
                    ' Series-first layout: odd positions are series elements with a partner below,
                    ' and even positions are shunt elements to ground.
                    If Cn Mod 2 <> 0 Then
                        If S = 2 Then
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        End If
                        load = add_LC(idxRlc, pt1, LCn, True)
                        If lastrlcLC Is Nothing Then lastrlcLC = load
                        If S = 1 Then
                            If Cn > 1 Then
                                pR(Cn - 1).id_RLC(1 - idxRlc) = load.ID
                            End If
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            addVerticalConnector(pt1)
                            'conectamos la bobina-serie con el tanque paralelo 
                            pt1.Y += 1 * Windipoles.ln
                            load = add_LC(1 - idxRlc, pt1, 1 / (wAcd * LCn), True)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)

                            pt1.X += 1 * Windipoles.ln
                            pt1.Y -= 1 * Windipoles.ln
                            addVerticalConnector(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        ElseIf S = 2 Then
                            pt1.X += 1 * Windipoles.ln
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            'conectamos la bobina-serie con el tanque paralelo 
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), True)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)
                            pt1.X += 1 * Windipoles.ln
                        ElseIf S = -3 OrElse S = -1 Then
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            addVerticalConnector(pt1)
                            'conectamos la bobina-serie con el tanque paralelo 
                            pt1.Y += 1 * Windipoles.ln
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), True)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)
                            pt1.X += 1 * Windipoles.ln
                            pt1.Y -= 1 * Windipoles.ln
                            addVerticalConnector(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln

                        Else
                            pt1.X += 1 * Windipoles.ln
                        End If
                        last2 = load
                    Else
                        load = add_LC(idxRlc, pt1, LCn, False)
                        If lastrlcLC Is Nothing Then lastrlcLC = load
                        If S <> -3 Then
                            addGround(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        End If

                        If S = 2 Then
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), False)
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)
                            addGround(pt1)
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        ElseIf S = -3 Then
                            pR(Cn).id_RLC(idxRlc) = load.ID
                            pt1.Y += 1 * Windipoles.ln
                            load = add_LC(1 - idxRlc, pt1, 1 / (wc2 * LCn), False)
                            pR(Cn).id_RLC(1 - idxRlc) = load.ID
                            pR(Cn).Location = New Point(pt1.X, pt1.Y + 1 * Windipoles.ln)

                            addGround(pt1)
                            pt1.Y -= 1 * Windipoles.ln
                            addConnector(pt1)
                            pt1.X += 1 * Windipoles.ln
                        Else
                            pR(Cn).id_RLC(idxRlc) = load.ID
                        End If
                        last2 = load
                    End If
                End If
                serie = 0 - serie
            Next


            ' Keeps pR(0..N−1) in every case but band pass, which keeps pR(0..N). With N = 5, low
            ' pass keeps panels 1 to 4 and band pass keeps 1 to 5. Slot 0 stays Nothing.
            If Not S = 2 Then
                ReDim Preserve pR(Cn - 2)
            Else
                ReDim Preserve pR(Cn - 1)
            End If


            ' Skips empty slots. Moves each panel left by one grid unit less 4 pixels (band stop
            ' only by +4), then calls its dblClick with False and a Nothing dialog.
            For i = pR.Length - 1 To 0 Step -1
                If pR(i) IsNot Nothing Then
                    Try
                        If Not S = -3 Then
                            pR(i).Location = New Point(pR(i).Location.X - 1 * Windipoles.ln + 4, pR(i).Location.Y)
                        Else
                            pR(i).Location = New Point(pR(i).Location.X + 4, pR(i).Location.Y)
                        End If

                        Dim frDlg As dlg_FrResonancia = Nothing
                        pR(i).dblClick(False, frDlg)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                    End Try
                End If
            Next
            ' The circuit's earlier panels are kept and pR is added after them. Entries added to
            ' vFr earlier in this method do not survive.
            Windipoles.vFr(Windipoles.curCirc) = vFrOld.Concat(pR).ToArray()
            C_Pt.recrearC_Pt()
            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
            ' PtrSrc is the load position before moving it. The load is then moved right to the
            ' cursor, so it follows the last element placed.
            Dim PtrSrc As Point = Windipoles.desplazarRLC_load(0, 0)
            Windipoles.desplazarRLC_load(pt1.X - PtrSrc.X, 0)
            Dim s1 As String = ""
            ' The label text lists the layout, the filter type, the two frequency boxes (F1 with
            ' bandwidth for band types) and N with the ripple. An example is "Cauer Shunt", "Low
            ' Pass", "F1=10 MHz F2=20 MHz", "N=5 Ripple=0.508847".
            s1 += "Cauer " & IIf(chkSeries.Checked, "Series", "Shunt") & vbCrLf
            If rbLP.Checked Then
                s1 += "Low Pass"
            ElseIf rbHP.Checked Then
                s1 += "High Pass"
            ElseIf rbPB.Checked Then
                s1 += "Band Pass"
            Else
                s1 += "Stop Band"
            End If
            s1 += vbCrLf
            If rbLP.Checked Then
                s1 += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbHP.Checked Then
                s1 += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbPB.Checked Then
                s1 += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)

            Else
                s1 += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            End If

            s1 += vbCrLf
            s1 += String.Format("N={0} Ripple={1}", N, tbRipple.Text)
            s1 += vbCrLf
            Dim lb As C_Label

            lb = New C_Label(Windipoles.panel1, s1, C_Font.fntDefecto)
            ' The label sits 2.3 grid units below the load's old position.
            lb.Location = PtrSrc + New Size(New Point(0, 2.3 * Windipoles.ln))

            ' The label is appended to the circuit's label array, which grows by one slot.
            pos = Windipoles.vLb(Windipoles.curCirc).Length
            ReDim Preserve Windipoles.vLb(Windipoles.curCirc)(Windipoles.vLb(Windipoles.curCirc).Length)
            Windipoles.vLb(Windipoles.curCirc)(pos) = lb
            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))


        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sErr As String = ex.ToString
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes a frequency with the largest unit that keeps it at or above 1, rounded to 7 decimals.
    ''' 12500000 becomes "12.5 MHz", and 800 becomes "800 " with no unit. A static flag drops nested
    ''' calls raised through TextChanged.
    ''' </summary>
    Sub setFr(item As TextBox, value As Double)
        Static bMsgOn As Boolean
        If bMsgOn Then Exit Sub
        bMsgOn = True
        Dim tb As TextBox
        Dim fNew As Double = value
        Dim sUnit As String = ""

        Try
            If fNew >= 1000000000 Then
                fNew = fNew / 1000000000
                sUnit = "GHz"
            ElseIf fNew >= 1000000 Then
                fNew = fNew / 1000000
                sUnit = "MHz"
            ElseIf fNew >= 1000 Then
                fNew = fNew / 1000
                sUnit = "KHz"
            End If

            tb = item
            tb.Text = Math.Round(fNew, 7).ToString(us) & " " & sUnit

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim s0 As String = ex.ToString
        Finally
            bMsgOn = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the read-only band boxes with centre ± bandwidth/2. For F1 = 10 MHz and a 0.3 MHz
    ''' bandwidth it writes 9.85 MHz and 10.15 MHz. It returns False and writes nothing when either
    ''' value is 0.
    ''' </summary>
    Function get_F_low_High() As Boolean
        Dim oldFcut As Double = F(2)
        If S = -1 Then
            If F(2) < F(1) Then
                oldFcut = F(2) + (F(1) - F(2))
            End If
        End If
        Dim fc, bw, low, high As Double
        fc = F(1)
        bw = oldFcut
        If Not (fc * bw) = 0 Then
            low = fc - bw / 2
            high = fc + bw / 2
            setFr(tbdB1, low)
            setFr(tbdB2, high)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' The reverse of get_F_low_High: from the edges in A it writes the centre (low+high)/2 and the
    ''' width |high−low|. With 9.85 MHz and 10.15 MHz it writes 10 MHz and 0.3 MHz.
    ''' </summary>
    Function get_Fc_BW() As Boolean
        Dim fc, bw, low, high As Double
        fc = F(1)
        bw = F(2)
        low = A(1)
        high = A(2)
        If Not (low * high) = 0 Then
            fc = (low + high) / 2
            bw = Math.Abs(high - low)
            setFr(tbF1, fc)
            setFr(tbF2, bw)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Band pass and band stop go through the same AddCauer as low and high pass. S selects the
    ''' branches inside it.
    ''' </summary>
    Function Add_PassBand_Cauer() As Boolean
        Return AddCauer()

    End Function

    ''' <summary>
    ''' index 1 creates an inductor stored in nH, and any other value a capacitor stored in pF, both
    ''' rounded to 0.1. 7.96e-7 H is stored as 796 and 3.18e-10 F as 318. bHoriz goes to nouRLC's
    ''' orientation argument: callers pass True in the series path and False for shunt elements.
    ''' </summary>
    Function add_LC(ByVal index As Integer, ByRef pos As Point, ByVal value As Double, ByVal bHoriz As Boolean) As C_RLC
        Dim pt As Point() = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Dim CapInd As C_RLC
        If index = 1 Then
            CapInd = Windipoles.nouRLC(pt, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            CapInd.value = Math.Round(value * 1000000000.0, 1)
        Else
            CapInd = Windipoles.nouRLC(pt, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            CapInd.value = Math.Round(value * 1000000000000.0, 1)
        End If
        Return CapInd
    End Function
    Sub addConnector(ByRef pos As Point)
        Dim p(1) As Point
        p(0) = New Point(pos.X, pos.Y)
        p(1) = New Point(0, 0)
        Windipoles.nouRLC(p, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
    End Sub
    Sub addVerticalConnector(ByRef pos As Point)
        Dim p(1) As Point
        p(0) = New Point(pos.X, pos.Y)
        p(1) = New Point(0, 0)
        Windipoles.nouRLC(p, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub
    Sub addGround(ByRef pos As Point)
        Dim p(1) As Point
        ' The ground symbol is placed one grid unit below pos, under the shunt element that ends
        ' there.
        p(0) = New Point(pos.X, pos.Y + 1 * Windipoles.ln)
        p(1) = New Point(0, 0)
        Windipoles.nouRLC(p, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1)


    End Sub
    ''' <summary>
    ''' Splits the factored polynomial into sorted factors. With bFactorize it just joins the
    ''' non-empty ones. Otherwise it takes factors from both ends of the sorted list until their
    ''' degree reaches N, with "s^2+" quadratics counting 2 and a bare "s" counting 1.
    ''' </summary>
    Function getNumOrDen(e1 As String, bDen As Boolean, bFactorize As Boolean) As String
        Dim solReal As Double = 0
        Dim Factors As String = getFactors(e1, solReal)

        Dim StFact() = Split(Factors, "*")
        Array.Sort(StFact)
        StFact(0) &= ")"
        Dim i As Integer
        If bFactorize Then
            Dim str1 As String = ""
            For i = 0 To StFact.Length - 1
                If StFact(i).Length <> 0 Then str1 &= StFact(i) & "*"
            Next
            str1 = Mid(str1, 1, Len(str1) - 1)
            Return str1
        End If
        Dim str As String
        Dim iNum As Integer
        str = ""
        iNum = 0
        Dim i1 As Integer = 0
        Dim i2 As Integer = StFact.Length - 1
        For i = 0 To StFact.Length - 1
            If Len(StFact(i)) Then
                If bDen Then
                    ' In the denominator choice a quadratic is accepted only while it still fits
                    ' in N, and only when it contains no other s term once s^2 is removed.
                    If InStr(StFact(i), "s^2+") AndAlso iNum + 2 <= N Then
                        Dim st0 As String = StFact(i)
                        st0 = Replace(st0, "s^2", "")
                        If InStr(st0, "s") = 0 Then
                            str &= StFact(i) & "*"
                            iNum += 2
                            If iNum >= N Then Exit For
                        End If
                    ElseIf StFact(i) = "s" Then
                        str &= StFact(i) & "*"
                        iNum += 1
                        If iNum >= N Then Exit For
                    ElseIf InStr(StFact(i), "s") AndAlso InStr(StFact(i), "s^2") = 0 Then

                    End If
                    If InStr(StFact(i2), "s^2+") AndAlso iNum + 2 <= N Then
                        Dim st0 As String = StFact(i2)
                        st0 = Replace(st0, "s^2", "")
                        If InStr(st0, "s") Then
                            str &= StFact(i2) & "*"
                            iNum += 2
                            If iNum >= N Then Exit For
                            i2 -= 1
                        End If
                    ElseIf StFact(i2) = "s" Then
                        str &= StFact(i2) & "*"
                        iNum += 1
                        If iNum >= N Then Exit For
                        i2 -= 1
                    ElseIf InStr(StFact(i2), "s") AndAlso InStr(StFact(i2), "s^2") = 0 Then

                    End If
                Else
                    If InStr(StFact(i), "s^2+") AndAlso iNum + 2 <= N Then
                        Dim st0 As String = StFact(i)
                        st0 = Replace(st0, "s^2", "")
                        If InStr(st0, "s") Then
                            str &= StFact(i) & "*"
                            iNum += 2
                            If iNum >= N Then Exit For
                        End If
                    ElseIf StFact(i) <> "s" Then
                        If InStr(StFact(i), "s") AndAlso InStr(StFact(i), "s^2") = 0 Then
                            str &= StFact(i) & "*"
                            iNum += 1
                            If iNum >= N Then Exit For
                        End If
                    End If
                    If InStr(StFact(i2), "s^2+") AndAlso iNum + 2 <= N Then
                        Dim st0 As String = StFact(i2)
                        st0 = Replace(st0, "s^2", "")
                        If InStr(st0, "s") = 0 Then
                            str &= StFact(i2) & "*"
                            iNum += 2
                            If iNum >= N Then Exit For
                            i2 -= 1
                        End If
                    ElseIf StFact(i2) <> "s" Then
                        If InStr(StFact(i2), "s") AndAlso InStr(StFact(i2), "s^2") = 0 Then
                            str &= StFact(i2) & "*"
                            iNum += 1
                            If iNum >= N Then Exit For
                            i2 -= 1
                        End If
                    End If
                End If
            End If
        Next
        If Not bDen Then
            ' For a numerator, the factor at i2 is repeated until the degree count reaches N.
            Do While iNum < N
                str &= StFact(i2)
                iNum += 1
            Loop
        End If
        str = Mid(str, 1, Len(str) - 1)
        Return str
    End Function

    ''' <summary>
    ''' Turns a polynomial into a product of N-degree factors. It divides by the last coefficient,
    ''' which it treats as the leading one, finds the roots, writes them as factors, sorts them and
    ''' blanks adjacent duplicates. The double roots of T_N² therefore appear once.
    ''' </summary>
    Function getNumOrDen(e1 As String, bDen As Boolean) As String
        Dim fnum2 As formulas2 = New formulas2(0, e1, False)
        Dim NumCoef() As Double = {}

        Dim i As Integer
        For i = 0 To fnum2.retCoef.coef.Length - 1
            ReDim Preserve NumCoef(NumCoef.Length)
            NumCoef(NumCoef.Length - 1) = fnum2.retCoef.coef(i).C(0)
        Next
        Dim kn As Double = NumCoef(NumCoef.Length - 1)
        NumCoef(NumCoef.Length - 1) = 1
        For i = 0 To NumCoef.Length - 2
            NumCoef(i) /= kn
        Next
        Dim CoefAn(-1)() As Double
        complejos.solucionesComplejas(0, NumCoef, CoefAn)
        Dim StFact() = Split(complejos.aStrPolinomio(CoefAn, "s", True), "*")
        Array.Sort(StFact)
        For i = 1 To StFact.Length - 1
            ' Sorting puts equal factors side by side, so blanking the run after the first copy
            ' leaves one of each.
            Do While i < StFact.Length AndAlso StFact(i) = StFact(i - 1)
                StFact(i) = ""
                i += 1
            Loop
        Next
        Dim str As String
        Dim j1, iNum As Integer
        str = ""
        iNum = 0
        Dim i1 As Integer = 0
        Dim i2 As Integer = StFact.Length - 1

        For i = 0 To StFact.Length - 1
            If Len(StFact(i)) Then
                If bDen Then
                    ' For the denominator, every factor without a '-' sign is taken with no degree
                    ' limit.
                    If InStr(StFact(i), "-") = 0 Then
                        If InStr(StFact(i), "-") = 0 Then
                            str &= StFact(i) & "*"
                        End If
                    Else
                        If InStr(StFact(i), "-") = 0 Then
                            If InStr(StFact(i), "s^2+") Then
                                str &= StFact(i) & "*"
                                iNum += 2
                                If iNum >= N Then Exit For
                            ElseIf StFact(i) = "s" Then
                                str &= StFact(i) & "*"
                                iNum += 1
                                If iNum >= N Then Exit For
                            End If

                        End If
                        If InStr(StFact(i2), "-") = 0 Then
                            If InStr(StFact(i2), "s^2+") Then
                                str &= StFact(i2) & "*"
                                iNum += 2
                                If iNum >= N Then Exit For
                                i2 -= 1
                            ElseIf StFact(i2) = "s" Then
                                str &= StFact(i2) & "*"
                                iNum += 1
                                If iNum >= N Then Exit For
                                i2 -= 1
                            End If
                        Else
                            i2 -= 1
                        End If
                    End If

                Else

                    ' For the numerator, factors without '-' are taken from both ends of the
                    ' sorted list. "s^2+" counts 2 and "s" counts 1, and collection stops at N.
                    ' Factors with '-' at the upper end just move i2 down.
                    If InStr(StFact(i), "-") = 0 Then
                        If InStr(StFact(i), "s^2+") Then
                            str &= StFact(i) & "*"
                            iNum += 2
                            If iNum >= N Then Exit For
                        ElseIf StFact(i) = "s" Then
                            str &= StFact(i) & "*"
                            iNum += 1
                            If iNum >= N Then Exit For
                        End If

                    End If
                    If InStr(StFact(i2), "-") = 0 Then
                        If InStr(StFact(i2), "s^2+") Then
                            str &= StFact(i2) & "*"
                            iNum += 2
                            If iNum >= N Then Exit For
                            i2 -= 1
                        ElseIf StFact(i2) = "s" Then
                            str &= StFact(i2) & "*"
                            iNum += 1
                            If iNum >= N Then Exit For
                            i2 -= 1
                        End If
                    Else
                        i2 -= 1
                    End If
                End If
            End If
        Next
        If Not bDen Then
            Do While iNum < N
                str &= StFact(i2) & "*"
                iNum += 1
            Loop
        End If
        ' Removes trailing '*' characters left by the appends above.
        Do While str(Len(str) - 1) = "*"
            str = Mid(str, 1, Len(str) - 1)
        Loop
        Return str
    End Function
    ''' <summary>
    ''' Returns the sorted factor product of the expression and reports a positive real root through
    ''' solucRealPositiva. If there are no roots it parses the expression as a constant. Terms with
    ''' "^-" are first multiplied by the first variable until none are left.
    ''' </summary>
    Function getFactors(e1 As String, ByRef solucRealPositiva As Double) As String
        Dim fnum2 As formulas2 = New formulas2(0, e1, False)
        Dim NumCoef() As complejos = {}
        Dim i As Integer
        Dim StFact() As String = Nothing
        Try
            Do While InStr(fnum2.retEq, "^-")
                fnum2 = New formulas2(0, fnum2.retVars(0) & "*(" & fnum2.retEq & ")", False)
            Loop

            For i = 0 To fnum2.retCoef.coef.Length - 1
                ReDim Preserve NumCoef(NumCoef.Length)
                NumCoef(NumCoef.Length - 1) = New complejos(fnum2.retCoef.coef(i))
            Next
            Dim kn As complejos = New complejos(NumCoef(NumCoef.Length - 1))
            NumCoef(NumCoef.Length - 1) = New complejos(1, 0)
            For i = 0 To NumCoef.Length - 2
                NumCoef(i) = NumCoef(i) / kn
            Next
            Dim CoefAn(-1)() As Double
            complejos.solucionesComplejas(0, NumCoef, CoefAn)
            ' Roots are compared after rounding to 5 places. The last root with positive real part
            ' and zero imaginary part wins.
            For i = 0 To CoefAn(0).Length - 1
                Dim x As Double = Math.Round(CoefAn(0)(i), 5)
                Dim y As Double = Math.Round(CoefAn(1)(i), 5)
                If x > 0 AndAlso y = 0 Then
                    solucRealPositiva = CoefAn(0)(i)
                End If

            Next
            If CoefAn(0).Length = 0 Then

                Try
                    solucRealPositiva = Double.Parse(fnum2.retEq, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If
            StFact = Split(complejos.aStrPolinomio(CoefAn, "s", True), "*")
            Array.Sort(StFact)

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim sErr As String = ex.ToString
        End Try

        Return Join(StFact, "*")
    End Function

    ' mantiene normalizado el denominador y en los coeficientes del numerador da valores multiplicativos independientes 
    Shared Sub normalizarCoef(ByVal nID As Integer, ByRef coef() As complejos, ByRef redondeo As Boolean, ByRef an As complejos, ByRef normed As Boolean)
        Dim an_1 As complejos, i As Integer
        'se impide redondeo a 0 de los numeros inferiores si son al denominador 
        ' dando escalas ln y lc no operativas, por .ej C1=394.56.. pF en lugar de 394600 pF
        i = coef.Length - 1
        an = coef(i)
        normed = True
        Dim redondeo_0 As Boolean = redondeo
        If an.C(0) <> 0 AndAlso Math.Abs(an.C(0)) < 0.001 Then
            redondeo_0 = False
        End If
        If coef(i).C(0) <> 1 OrElse coef(i).C(1) <> 0 Then
            normed = False
            For i = 0 To coef.Length - 2
                coef(i) = complejos.opDiv(nID, coef(i), an)

                If coef(i).C(1) <> 0 Then
                End If

                If coef(i).C(0) <> 0 AndAlso Math.Abs(coef(i).C(0)) < 0.001 Then
                    redondeo = False
                End If

            Next
            ' After the For loop, i equals coef.Length−1, so this sets the leading coefficient
            ' itself.
            coef(i) = New complejos(1, 0)
        End If
    End Sub

    Private Sub tbCalc_Click(sender As Object, e As EventArgs) Handles tbCalc.Click
        ' Runs the order and cut estimate again from the current boxes.
        tb_F_db_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub tbdB2_TextChanged(sender As Object, e As EventArgs) Handles tbdB2.TextChanged
        ' Editing a dB or frequency box makes tbdB1 the source of ε for the next calcEpsilon.
        bModifEpsilon = False
        calcEpsilon()
        tb_F_db_TextChanged(Nothing, Nothing)
    End Sub

    Private Sub tbF2_TextChanged(sender As Object, e As EventArgs) Handles tbF2.TextChanged
        bModifEpsilon = False
        calcEpsilon()
        ' Also parses the boxes again, so F2 follows the bandwidth or second frequency as soon as
        ' it is typed.
        getData()
    End Sub

    Private Sub tbdB1_TextChanged(sender As Object, e As EventArgs) Handles tbdB1.TextChanged
        bModifEpsilon = False
        calcEpsilon()
    End Sub

    Private Sub tbF1_TextChanged(sender As Object, e As EventArgs) Handles tbF1.TextChanged
        bModifEpsilon = False
        calcEpsilon()
    End Sub

    ''' <summary>
    ''' Converts between ripple and dB in the direction set by bModifEpsilon, then reruns the
    ''' estimate. Static copies of the last values break the loop that arises when each box's write
    ''' raises the other's TextChanged.
    ''' </summary>
    Public Sub calcEpsilon()
        Static lastdB As Double
        Static lastEpsilon As Double
        Try
            If bModifEpsilon Then
                If (IsNumeric(tbRipple.Text)) Then


                    epsilon = Double.Parse(tbRipple.Text, us)
                    If epsilon <= 0 Then
                        epsilon = 1
                        tbRipple.Text = "1"
                    End If

                    'atenuacion a traves de la ganancia
                    Dim dB As Double = -20 * Math.Log10(1 / Math.Sqrt(Math.Pow(epsilon, 2) + 1))
                    ' An unchanged dB value means this write already happened, so the chain stops
                    ' here.
                    If dB = lastdB Then Exit Sub 'evita llamadas ciclicas
                    lastdB = dB
                    tbdB1.Text = Math.Round(dB, 6).ToString(us)
                End If
            Else
                If (IsNumeric(tbdB1.Text)) Then


                    Dim dB As Double = Double.Parse(tbdB1.Text, us)
                    ' ε = √(10^(dB/10) − 1). For 1 dB this gives 0.508847, and for 3 dB it gives
                    ' 0.9976.
                    epsilon = Math.Sqrt(Math.Pow(10, 0.1 * dB) - 1)
                    ' The same ε as last time ends the chain without writing tbRipple again.
                    If epsilon = lastEpsilon Then Exit Sub 'evita llamadas ciclicas
                    lastEpsilon = epsilon
                    tbRipple.Text = Math.Round(epsilon, 6).ToString(us)
                End If
            End If
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub

End Class
End Namespace
