' Designs a Bessel LC ladder filter (low-pass, high-pass, band-pass or stop band) in a Windows
' Forms dialog and inserts it into the current circuit of the Windipoles main form. The Shown
' handler must run first: it reads the load resistance R, takes snapshots of the entry boxes and
' sets bInit. Text-change handlers parse the boxes into F and A through getData, keep ripple and
' dB in step through calcEpsilon, and refresh a cutoff in tb_F_db_TextChanged. Static and field
' flags stop these handlers from calling each other in a loop. DoApply calls AddBessel, which
' turns the Bessel polynomial into element values and places them, then saves the circuit state or
' restores the earlier text; doCancel undoes an applied filter.
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_Bessel
    Dim sqr2 As Double = Math.Sqrt(2.0)
    ''' <summary>
    ''' Chebyshev polynomials of the first kind, T0 to T9, written as text in w and indexed by
    ''' order. Callers replace w with a number or expression and evaluate the result. N must stay
    ''' within 0..9 to index this array, which is one reason AddBessel rejects N above 9. Example:
    ''' sCn(3) at w=2 gives 4*8-3*2 = 26.
    ''' </summary>
    Dim sCn As String() = {"1",
                           "w",
                           "2*w^2-1",
                           "4*w^3-3*w",
                           "8*w^4-8*w^2+1",
                           "16*w^5-20*w^3+5*w",
                           "32*w^6-48*w^4+18*w^2-1",
                           "64*w^7-112*w^5+56*w^3-7*w",
                           "128*w^8-256*w^6+160*w^4-32*w^2+1",
                           "256*w^9-576*w^7+432*w^5-120*w^3+9*w"}
    ''' <summary>
    ''' Fixed en-US culture used for every Double parse and ToString in this dialog, so decimals are
    ''' always written and read with a period whatever the machine's locale.
    ''' </summary>
    Dim us As New CultureInfo("en-US", False)
    ''' <summary>
    ''' 0 for low-pass and high-pass, 1 for the two band types; set together with S in
    ''' rb_CheckedChanged.
    ''' </summary>
    Dim Q As Integer
    ''' <summary>
    ''' Index 0 is never filled: getData clears the array and writes tbF1 into F(1) and tbF2 into
    ''' F(2), in hertz once unit suffixes are applied.
    ''' </summary>
    Dim F() As Double = New Double(2) {}
    ''' <summary>
    ''' Like F, index 0 stays zero. For low-pass and high-pass getData stores tbdB1 and tbdB2 as
    ''' plain numbers; for the band types those boxes hold F Low and F High and are parsed with unit
    ''' suffixes.
    ''' </summary>
    Dim A() As Double = New Double(2) {}
    ''' <summary>
    ''' Value of the first resistor in the load group, read once when the dialog is shown; every
    ''' element value is scaled by it.
    ''' </summary>
    Dim R As Double
    ''' <summary>
    ''' Filter order from tbN, parsed as an integer but stored in a Double; used as a loop bound and
    ''' as an index into sCn.
    ''' </summary>
    Dim N As Double
    ''' <summary>
    ''' Filter type code set by rb_CheckedChanged: 1 low-pass, -1 high-pass, 2 band-pass, -3 stop
    ''' band. The sign selects the inductor/capacitor alternation in AddBessel and whether
    ''' normalized values are inverted.
    ''' </summary>
    Dim S As Integer = 1
    ''' <summary>
    ''' True once the current settings have been inserted into the circuit; DoApply and doCancel use
    ''' it to undo before re-applying and on cancel.
    ''' </summary>
    Public bDone As Boolean = False
    ''' <summary>
    ''' Set by the Shown handler; rb_CheckedChanged does nothing until then, so radio-button events
    ''' raised while the form loads do not swap the field texts.
    ''' </summary>
    Dim bInit As Boolean = False
    ''' <summary>
    ''' Ripple factor kept in step with tbRipple and tbdB1 through dB = 10·log10(1+epsilon²);
    ''' epsilon = 1 corresponds to about 3.0103 dB.
    ''' </summary>
    Dim epsilon As Double = 0.0
    Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
    ''' <summary>
    ''' Formula text that AddBessel evaluates with formulas2 at x = 1/epsilon.
    ''' </summary>
    Dim arcsinh As String = "ln(x+(x*x+1)^0.5)"
    Dim Rpb As Double
    Dim Fcut As Double
    ''' <summary>
    ''' Re-entry guard: while tb_F_db_TextChanged writes tbF1 and tbFcut, the calls those writes
    ''' trigger back into it return at once.
    ''' </summary>
    Dim enUso As Boolean = False
    ''' <summary>
    ''' Saved texts of tbF1, tbF2, tbdB1 and tbdB2 for the low-pass/high-pass layout;
    ''' rb_CheckedChanged restores tbF2, and in some cases the dB boxes, from it when switching
    ''' back.
    ''' </summary>
    Dim cpytb() As String = New String(3) {}
    ''' <summary>
    ''' Same four texts for the band layout; the Shown handler seeds its bandwidth entry with 0.3
    ''' MHz.
    ''' </summary>
    Dim cpytb2() As String = New String(3) {}
    ''' <summary>
    ''' Copy of F(2) taken during each getData; AddBessel reads it before refreshing the data.
    ''' </summary>
    Dim F2 As Double

    ''' <summary>
    ''' Applies the current design to the circuit. If it was already applied, the earlier insertion
    ''' is undone first, so pressing Apply again replaces the filter instead of adding a second one.
    ''' The circuit text is captured before building. On success the new text is re-parsed and a
    ''' state named Add Bessel is saved; on failure the captured text is parsed back so a half-built
    ''' filter is not left behind. Returns whether the filter was added.
    ''' </summary>
    Public Function DoApply() As Boolean
        Dim bRes As Boolean = False
        If bDone Then
            doCancel()
            Dim nHist As Integer = iniHist
        End If
        Dim sBefore As String = My.Forms.Windipoles.aStrCircuito()
        ' S below 2 covers low-pass, high-pass and stop band (-3); only band-pass takes the other
        ' branch, which reaches the same AddBessel.
        If S < 2 Then
            ' BLSelIndex is read before building and written back before the new circuit text is
            ' re-parsed.
            Dim nBL As Integer = Windipoles.BLSelIndex
            If Me.AddBessel() Then
                Dim str As String = My.Forms.Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = nBL
                My.Forms.Windipoles.parseCircuitoDsp(str)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Bessel", False)
                bDone = True
                bRes = True
            End If
        Else
            Dim nBL As Integer = Windipoles.BLSelIndex
            If Me.Add_PassBand_Bessel() Then
                Dim str As String = My.Forms.Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = nBL
                My.Forms.Windipoles.parseCircuitoDsp(str)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Bessel", False)
                bDone = True
                bRes = True
            End If
        End If
        If Not bRes Then My.Forms.Windipoles.parseCircuitoDsp(sBefore)
        Windipoles.wd.DSP()
        Return bRes
    End Function
    ''' <summary>
    ''' Undoes a previous apply: iHist is set back to the index recorded when the dialog was shown,
    ''' and an Escape key event is passed to All_KeyDown. BLSelIndex is reset to the same index and
    ''' bDone is cleared. Does nothing when nothing was applied.
    ''' </summary>
    Sub doCancel()
        If bDone = True Then
            Dim k As New KeyEventArgs(Keys.Escape)
            Windipoles.wd.iHist = iniHist
            Windipoles.wd.All_KeyDown(Nothing, k)
            Dim nBL As Integer = iniHist
            Windipoles.BLSelIndex = nBL
            bDone = False
        End If
    End Sub
    ''' <summary>
    ''' OK applies only if Apply has not already succeeded. The dialog closes only when the filter
    ''' is in place, so a failed build leaves it open for correction.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, OK_Button.Click
        Dim bOK As Boolean = False
        If bDone = False Then
            If DoApply() Then bOK = True
        Else
            bOK = True
        End If
        If bOK Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs) Handles btnApply.Click
        DoApply()
    End Sub


    ''' <summary>
    ''' Cancel undoes any applied filter through doCancel before closing.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click, btnCancel.Click
        doCancel()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' BLSelIndex captured when the dialog was shown, with -1 mapped to 0; doCancel returns to this
    ''' index.
    ''' </summary>
    Dim iniHist As Integer

    ''' <summary>
    ''' Must run before the other handlers do real work: it fetches R, takes the initial text
    ''' snapshots and sets bInit. If no resistor is found in the load group, R keeps its previous
    ''' value, which is zero on first use.
    ''' </summary>
    Private Sub dlg_design_Butterworth_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            Dim i As Integer
            ' Scans the current circuit's elements and stops at the first load-group resistor.
            For i = 0 To WinDipoles.vRLC(WinDipoles.curCirc).Length - 1
                Dim rlcItem As C_RLC = WinDipoles.vRLC(WinDipoles.curCirc)(i)
                If rlcItem.group = enum_groupRLC.load Then
                    If rlcItem.tipo = enum_RLC.R Then R = rlcItem.value : Exit For
                End If
            Next
            bInit = True
            cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            cpytb2 = {tbF1.Text, "0.3 MHz", tbdB1.Text, tbdB2.Text}
            iniHist = WinDipoles.BLSelIndex
            If iniHist = -1 Then iniHist = 0
        Catch ex As Exception
            Dim st As String = ex.ToString
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The series/shunt checkboxes reuse the filter-type handler. That handler tests the sender's
    ''' Checked state, so only the box being checked triggers a relayout.
    ''' </summary>
    Private Sub chk_Shunt_Series_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkShunt.CheckedChanged, chkSeries.CheckedChanged
        rb_CheckedChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Converts a typed ripple factor into its dB value and writes it to tbdB1. The static bIn flag
    ''' blocks re-entry while that write raises further TextChanged events. Zero or unparsable text
    ''' is ignored, and a negative value is replaced by 1. Example: 0.5 gives 10·log10(1.25) ≈
    ''' 0.9691 dB.
    ''' </summary>
    Private Sub tbRipple_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbRipple.TextChanged
        Static bIn As Boolean = False
        Try
            If bIn Then Exit Sub
            bIn = True
            If tbRipple.Text.Length <> 0 Then
                If Double.TryParse(tbRipple.Text, Globalization.NumberStyles.Float, us, epsilon) Then
                    If epsilon <> 0.0 Then
                        If epsilon < 0.0 Then epsilon = 1 : tbRipple.Text = "1"
                        Dim dB = -20 * Math.Log10(1 / Math.Sqrt(epsilon ^ 2 + 1))
                        tbdB1.Text = Math.Round(dB, 7).ToString(us)
                        ' Set after the tbdB1 write, whose own handler clears it, so the next
                        ' calcEpsilon call converts from the ripple box.
                        bModifEpsilon = True
                        tb_F_db_TextChanged(Nothing, Nothing)
                    End If
                End If
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        Finally
            bIn = False
        End Try
    End Sub
    ''' <summary>
    ''' Stores tbRpb as Rpb and refreshes the derived cutoff; an unparsable entry is logged and
    ''' shown in a message box.
    ''' </summary>
    Private Sub tbRpb_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbRpb.TextChanged
        Try
            Rpb = Double.Parse(tbRpb.Text, us)
            tb_F_db_TextChanged(Nothing, Nothing)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Maps the checked radio button to S and Q and swaps the field layout. The button being
    ''' unchecked also raises CheckedChanged, and that call returns at once. nHist holds the type
    ''' from before this change (-100 until the first run) and decides which snapshot, cpytb or
    ''' cpytb2, receives the texts being left.
    ''' </summary>
    Private Sub rb_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbLP.CheckedChanged, rbPB.CheckedChanged, rbHP.CheckedChanged, rbSB.CheckedChanged
        Static bInside As Boolean = False
        Static nHist As Integer = -100
        Try
            If sender IsNot Nothing AndAlso Not sender.checked Then Exit Sub
            If bInside Then Exit Sub
            bInside = True
            If Not bInit Then Exit Sub
            nHist = S
            ' The order here is LP, HP, PB, SB, which is what ix indexes below.
            Dim b() As Boolean = {rbLP.Checked, rbHP.Checked, rbPB.Checked, rbSB.Checked}
            Dim ix As Integer = Array.IndexOf((b), True)
            If ix < 0 Then Throw New Exception("Couldn't find filter type")
            If ix = 0 Then
                S = 1
            ElseIf ix = 1 Then
                S = -1
            ElseIf ix = 2 Then
                S = 2
            ElseIf ix = 3 Then
                S = -3
            End If
            If ix < 2 Then Q = 0 Else Q = 1
            If S = 1 OrElse S = -1 Then
                ' The previous type was a band type, so the texts on screen are band texts and go
                ' to cpytb2.
                If nHist <> -100 AndAlso nHist <> 1 AndAlso nHist <> -1 Then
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
                ' The dB entries are restored only when coming from a band type, because in the
                ' band layout those boxes held F Low and F High.
                If nHist <> -100 AndAlso nHist <> 1 AndAlso nHist <> -1 Then
                    tbdB1.Text = cpytb(2)
                    tbdB2.Text = cpytb(3)
                End If
                tbdB1.ReadOnly = False
                tbdB2.ReadOnly = False
            Else
                ' The condition reduces to nHist being 1 or -1. In that case the texts on screen
                ' belong to the low-pass/high-pass layout and are saved in cpytb.
                If Not (nHist = -100 OrElse nHist <> 1) OrElse nHist = -1 Then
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
                ' tbF2 now holds the bandwidth; get_F_low_High fills the read-only F Low and F
                ' High boxes from F(1) and F(2).
                tbF2.Text = cpytb2(1)
                tbdB1.ReadOnly = True
                tbdB2.ReadOnly = True
                get_F_low_High()
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim st As String = ex.ToString
            MsgBox(ex.ToString)
        Finally
            bInside = False
        End Try
    End Sub


    ''' <summary>
    ''' Parses the form's text boxes into F and A. Each entry is read as its leading digits with an
    ''' optional point, then scaled by the first of K, M or G found anywhere in the text, with case
    ''' ignored. Example: 0.3 MHz becomes 0.3MHZ; the digits give 3 with the point one place from
    ''' the end, so 0.3, and M scales it to 300000. An empty entry stops the loop, leaving that slot
    ''' and the later ones at zero.
    ''' </summary>
    Public Sub getData()
        Try
            Dim v As Decimal
            Dim e1() As String = {}
            ' Low-pass and high-pass read only tbF1 and tbF2 here; the band types also read F Low
            ' and F High from tbdB1 and tbdB2.
            If S < 2 AndAlso Not S = -3 Then
                e1 = {"", tbF1.Text, tbF2.Text}
            Else
                e1 = {"", tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            End If
            Array.Clear(A, 0, A.Length)
            Array.Clear(F, 0, F.Length)
            Dim i As Integer
            For k As Integer = 1 To e1.Length - 1
                Try
                    Dim sTxt As String = UCase(e1(k))
                    If Len(sTxt) = 0 Then Exit For
                    sTxt = Replace(UCase(sTxt), " ", "")
                    Dim Indx As Integer = -1
                    i = 0
                    ' Stops at the first character that is neither a digit nor a point, so the
                    ' unit text ends the number.
                    While i < sTxt.Length AndAlso (Not (sTxt(i) < "0" OrElse sTxt(i) > "9") OrElse sTxt(i) = ".")
                        If sTxt(i) = "." Then Indx = i Else v = v * 10 + Decimal.Parse(sTxt(i))
                        i += 1
                    End While
                    ' Indx is the position of the point, and i-1-Indx digits follow it. For 12.5,
                    ' i=4 and Indx=2, so 125 is divided by 10^1.
                    If Indx > -1 Then v = v / 10 ^ (i - 1 - Indx)
                    If InStr(sTxt, "K") Then
                        v = v * 1000
                    ElseIf InStr(sTxt, "M") Then
                        v = v * 1000000.0
                    ElseIf InStr(sTxt, "G") Then
                        v = v * 1000000000.0
                    End If

                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                    Dim st As String = ex.ToString
                Finally

                End Try

                ' Entries 1 and 2 go to F(1) and F(2); entries 3 and 4 go to A(1) and A(2). v is
                ' reset for the next entry.
                If k < 3 Then
                    F(k) = CDbl(v)
                    If k = 2 Then F2 = F(2)
                Else
                    A(k - 2) = CDbl(v)
                End If
                v = 0
            Next
            ' For the band types A already holds F Low and F High, so the plain dB parse below is
            ' skipped.
            If S > 1 OrElse S = -3 Then Exit Sub

            Try
                ' Low-pass and high-pass attenuations are plain numbers read with the en-US
                ' culture; a non-numeric box leaves its A slot at zero.
                If IsNumeric(tbdB1.Text) Then
                    Dim dB1 As Double = Double.Parse(tbdB1.Text, us)
                    A(1) = dB1
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim st As String = ex.ToString
            End Try
            Try
                If IsNumeric(tbdB2.Text) Then
                    Dim dB2 As Double = Double.Parse(tbdB2.Text, us)
                    A(2) = dB2
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim st As String = ex.ToString
            End Try
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim st As String = ex.ToString
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Attached to all four frequency and attenuation boxes, but always recomputes epsilon from
    ''' tbdB1 as sqrt(10^(|dB|/10) - 1). A result of zero or below, 5 or more, or a parse failure
    ''' falls back to 1. Example: 1 dB gives sqrt(0.2589) ≈ 0.5088.
    ''' </summary>
    Private Sub tbdB1_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbdB1.LostFocus, tbdB2.LostFocus, tbF1.LostFocus, tbF2.LostFocus
        Try
            Dim dB As Double = Math.Abs(Double.Parse(tbdB1.Text, us))

            Dim aPow = Math.Pow(10, dB / 10) - 1
            epsilon = Math.Sqrt(aPow)
            If epsilon <= 0.0 OrElse epsilon >= 5 Then epsilon = 1
            tbRipple.Text = Math.Round(epsilon, 7).ToString(us)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            epsilon = 1
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes the cutoff shown in tbFcut from the current entries and N. It runs only for
    ''' low-pass and high-pass when both attenuations are nonzero with the same sign and both
    ''' frequencies are set; otherwise it only refreshes N. The enUso flag makes nested calls from
    ''' the boxes it writes return early.
    ''' </summary>
    Private Sub tb_F_db_TextChanged(sender As System.Object, e As System.EventArgs)
        Try
            If enUso Then Exit Sub
            getData()

            Dim eqn() As String = {"tbf1", "tbf2", "tbdb1", "tbdb2"}
            Dim arccosh As String = "ln(x+(x-1)^0.5*(x+1)^0.5)"
            Dim newF2 As Double = F(2)
            ' For high-pass and stop band, an F2 below F1 is replaced by F2 plus the difference,
            ' which is F1 itself, so newF2 is never below F1 there.
            If S = -1 OrElse S = -3 Then
                If F(2) < F(1) Then newF2 = F(2) + (F(1) - F(2))
            End If
            Try
                If IsNumeric(tbN.Text) Then N = Integer.Parse(tbN.Text, us)
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            End Try

            If A(1) * A(2) > 0 AndAlso F(1) * newF2 > 0 AndAlso (Not rbSB.Checked) AndAlso Not rbPB.Checked Then

                Dim F1 As Double = 1
                Dim F2 As Double = 10
                Dim A1 As Double = A(2)
                Dim A2 As Double = 1000
                Dim nMin As Integer = 2
                Dim bEncontrado As Boolean = True

                For i As Double = 2 To 9
                    Dim nj As String = (epsilon * epsilon).ToString(us) & "*(" & sCn(i) & ")^2"
                    Dim sExpr = "10*log10(1+" & nj & ")"

                    sExpr = Replace(sExpr, "w", "(" & (Math.Max(F(1), F(2)) / Math.Min(F(1), F(2))).ToString(us) & ")")
                    Dim rpn1 As RPN = RPN.parse(sExpr, True)
                    Dim aa2 As Double = CDbl(rpn1.eval.Re)

                    If aa2 >= A1 Then
                        A2 = aa2
                        nMin = i
                        Exit For
                    End If
                Next
                ' An A(1) within 0.1 dB of 3 dB makes F1 the cutoff directly, and no root search
                ' is run.
                If Math.Abs(A(1) - 3.0) < 0.1 Then
                    Fcut = F(1)
                Else

                    Dim eq1 As String = (0.12201845430196334 / (epsilon ^ 2)).ToString(us) & "-(" & sCn(N) & ")^2"
                    ' Builds the equation in x with w = x/F(1), using the current epsilon and the
                    ' Chebyshev text for order N. The substitution uses F(1) before xmin is moved
                    ' to the search bracket below.
                    eq1 = "1/sqr(1+" & (epsilon ^ 2).ToString(us) & ")-(" & sCn(N) & ")^2"
                    Dim xmin As Double = F(1)
                    eq1 = Replace(eq1, "w", "(x/" & xmin.ToString(us) & ")")
                    Dim xmax As Double = F(1) * 1.1
                    ' Search bracket: for A(1) under 3 dB the root is sought just above F1,
                    ' between 1.001·F1 and 1.2·F1; otherwise between F1/1.001 and F1. Example: F1
                    ' = 1000 and A(1) = 1 give [1001, 1200].
                    If A(1) < 3 Then
                        xmin = F(1) * 1.001
                        xmax = F(1) * 1.2
                    Else
                        xmin = F(1) / 1.001
                        xmax = F(1)
                    End If
                    Dim l As New CSender(0, False)

                    Dim rootFinder As New raicesdeFormulas2()
                    Dim raices As complejos() = rootFinder.busquedaDicotomica(l, xmin, xmax, eq1)
                    ' With no root in the bracket, the equation is rebuilt with w = xmin/x, using
                    ' the bracket's lower end, and searched again over the same interval. C(0) of
                    ' the first root becomes Fcut.
                    If raices Is Nothing OrElse raices.Length < 1 OrElse raices(0) Is Nothing Then
                        eq1 = "1/sqr(1+" & (epsilon ^ 2).ToString(us) & ")-(" & sCn(N) & ")^2"
                        eq1 = Replace(eq1, "w", "(" & xmin.ToString(us) & "/x)")
                        raices = complejos.busquedaDicotomica(l, xmin, xmax, eq1)
                    End If
                    Fcut = raices(0).C(0)
                End If
                enUso = True
                setFr(tbF1, F(1))
                setFr(tbFcut, Fcut)
                enUso = False
            Else
                Try
                    If IsNumeric(tbN.Text) Then N = Integer.Parse(tbN.Text, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim st As String = ex.ToString
        End Try
    End Sub
    ''' <summary>
    ''' Builds the Bessel ladder and inserts it into the current circuit. It validates N, refreshes
    ''' the data and forms the reverse Bessel polynomial of order N. A ratio derived from that
    ''' polynomial is expanded by repeated division into normalized element values vRed(1..N), which
    ''' are scaled with R and the cutoff. Each element is then placed with connectors and grounds,
    ''' plus a resonating partner for the band types. Panels and a label describing the design are
    ''' added at the end.
    ''' </summary>
    Function AddBessel() As Boolean
        If N < 1.0 Then
            Windipoles.wd.DspMsg("Please enter a value for N", "Red")
        Else
            ' f0 is taken from the F2 field as it stood before getData runs below, then turned
            ' into rad/s.
            Dim f0 As Double = F2
            Dim newF2 As Double = F(2)
            Dim bUsingDefaultNewF2 As Boolean
            Dim fmin As Double
            Dim fhigh As Double
            Dim ff0 As Double
            Try

                getData()
                tb_F_db_TextChanged(Nothing, Nothing)
                If S = -1 OrElse S = -3 Then
                    If F(2) < F(1) Then newF2 = F(2) + (F(1) - F(2))
                End If
                ' For the band types, the F Low and F High boxes are refreshed from F(1) and F(2).
                If S = 2 OrElse S = -3 Then get_F_low_High()

            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim st As String = ex.ToString
                Return False
            End Try
            bUsingDefaultNewF2 = False
            fmin = F(1) : fhigh = F(1) : ff0 = newF2
            Try
                f0 *= 2 * Math.PI
                If S = 2 OrElse S = -3 Then
                    Try
                        epsilon = Double.Parse(tbRipple.Text, us)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Return False
                    End Try
                    ' For the band types, fhigh and ff0 are set f0/2 below and above F(1); their
                    ' products are checked for zero further down.
                    If fmin * f0 <> 0.0 Then
                        fhigh = fmin - (f0 / 2.0)
                        ff0 = fmin + (f0 / 2.0)
                    End If
                End If
                If S >= 2 OrElse S = -3 Then
                    Try

                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                        Return False
                    End Try
                    If N < 1 OrElse N > 10 Then
                        Return False
                    End If
                    If fmin * f0 = 0.0 OrElse fhigh * ff0 = 0.0 Then
                        Return False
                    End If
                End If
                ' Only orders 2 to 9 are accepted, since sCn has entries up to order 9 and is
                ' indexed by N further down.
                If N > 9 OrElse N < 2 Then Windipoles.wd.DspMsg("Please enter a value for N from 2 to 9", "Red") : Return False
                Dim x As Integer

                Dim r0 As Point
                r0 = Windipoles.desplazarRLC_src(0, 0)
                Dim r01 As New Point(0, 0)
                If Not Windipoles.hay_RLC_nuevos() Then
                    r01 = Windipoles.desplazarRLC_load(0, 0)
                    r01.X = r01.X - r0.X
                End If
                ' x is zero here, so the offset passed is -r01.X; r0 becomes the position of the
                ' first new element.
                r0 = Windipoles.desplazarRLC_load(x - r01.X, 0)

                Dim ubFr As Integer = Windipoles.vFr(Windipoles.curCirc).Length
                ' vFr for the current circuit grows by one slot; ubFr keeps its earlier length.
                ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(ubFr)
                Dim pnts() As Point = {New Point(r0.X, r0.Y), New Point(0, 0)}

                Dim ubAplha As Integer = IIf((A(2) > A(1)), 1, 2)
                Dim iA3 As Integer = Array.IndexOf(A, 3.0)
                Dim fRef As Double
                ' Band-pass uses F(2) as fRef. The other types use the frequency whose attenuation
                ' is exactly 3.0 dB, if any. Stop band instead sets Fcut back to hertz (f0/2π) and
                ' uses F(1). Otherwise the frequency with the smaller attenuation is divided by
                ' (10^(A/10)-1)^(1/(2N)); e.g. F=1000, A=20, N=2 gives 1000/99^0.25 ≈ 317.
                If S >= 2 Then
                    fRef = F(2)
                Else
                    If iA3 > -1 AndAlso Not S = -3 Then
                        fRef = F(iA3)
                    Else
                        If S = -3 Then Fcut = f0 / (2 * Math.PI) : fRef = F(1) Else fRef = F(ubAplha) / (Math.Pow(10.0, 0.1 * A(ubAplha)) - 1) ^ (0.5 / N)
                    End If
                End If

                Dim SeriesShunt As Integer = IIf(chkSeries.Checked, 1, -1)
                Dim sSup As String = "LOW "
                Dim sInf As String = "PASS"
                If S < 0 Then sSup = "HIGH "
                If Q <> 0 Then sSup = "BAND"
                If Q And S < 0 Then sInf = "STOP"
                Dim RLC As C_RLC
                ' The shunt-first layout starts with one horizontal connector and moves r0 one ln
                ' step to the right past it.
                If chkShunt.Checked Then
                    RLC = My.Forms.Windipoles.nouRLC(pnts, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1.0)
                    pnts = {New Point(r0.X + Windipoles.ln, r0.Y), New Point(0, 0)}
                    r0.X = r0.X + Windipoles.ln
                End If
                Windipoles.desplazarRLC_load(Windipoles.ln, 0)
                ' vRed(1..N) first receive the normalized element values, which the scaling loop
                ' later overwrites. p has slots 0..N+1 because the low-pass/high-pass placement
                ' writes into p(k+1).
                Dim vRed(N) As Double
                Dim p(N + 1) As C_Resonance_Panel
                Dim zz(N) As Double
                Dim zzz As Integer = SeriesShunt
                Dim eArcSinh As New formulas2(0, arcsinh, New complejos(1.0 / epsilon, 0.0))
                Dim zcx As New complejos(eArcSinh.retCoef.coef(0).modulo / N, 0.0)
                Dim eSinh As New formulas2(0, "sinh(x)", zcx)
                Dim eCosh As New formulas2(0, "cosh(x)", zcx)
                Dim rwMult As Double = Math.Sqrt(ff0 * fhigh)
                ' w0 is the angular frequency at which the band partners resonate: 2π·Fcut, or
                ' 2π·F(1) for band-pass and stop band. Each partner gets 1/(w0²·value). E.g. F(1)
                ' = 1 MHz and an element of 1 µH give 1/(3.948e13·1e-6) ≈ 25.3 nF, which resonates
                ' with it at 1 MHz.
                Dim w0 As Double = 2 * Math.PI * Fcut
                If S = 2 OrElse S = -3 Then w0 = 2 * Math.PI * F(1)
                Dim pw0 As Double = w0 ^ 2
                Dim ssinh As String = "(1+" & (epsilon * epsilon).ToString(us) & "*(" & sCn(N) & ")^2)"
                Dim sPoly36_2 As String = ""
                Dim sBessel As String = ""
                ' Writes the reverse Bessel polynomial term by term, each term being
                ' (2N-K)!·s^K/(2^(N-K)·K!·(N-K)!). K is replaced right after each term is
                ' appended, so the earlier terms are already numeric. For N = 2 the terms give 3,
                ' 3s and s^2, that is s^2+3s+3.
                For i As Integer = 0 To N
                    If i Then sBessel &= "+"
                    sBessel &= "(2*N-K)!*s^K/(2^(N-K)*K!*(N-K)!)"
                    sBessel = Replace(sBessel, "K", i.ToString)
                Next
                sBessel = Replace(sBessel, "N", N.ToString)
                sBessel = Replace(sBessel, "0!", "1")
                sBessel = Replace(sBessel, "1!", "1")
                Dim qPoly As Polynomial = Polynomial.parsePolynomial(sBessel)
                qPoly.Round()
                Dim degP As Integer = qPoly.getDegree
                Dim Ps As Polynomial = Polynomial.GetPolyomial("s")
                ' Psig is s raised to the polynomial's degree. The leading coefficient is 1, so q
                ' - s^n drops to degree n-1 while q + s^n keeps degree n. The swap puts the
                ' higher-degree one in the numerator; for N = 2 the ratio is (2s^2+3s+3)/(3s+3).
                Dim Psig As Polynomial = Ps ^ New Polynomial(CDbl(degP))
                Dim qMenorPsig As Polynomial = qPoly - Psig
                Dim qMasPsig As Polynomial = qPoly + Psig

                If qMasPsig.getDegree > qMenorPsig.getDegree Then
                    Dim psigAux As New Polynomial(qMasPsig)
                    qMasPsig = qMenorPsig
                    qMenorPsig = psigAux
                End If
                sBessel = "(" & qMenorPsig.toStringPoly & ")/(" & qMasPsig.toStringPoly & ")"
                Dim eBessel As New formulas2(0, sBessel, False)
                Dim sender As New CSender(0, True)

                complejos.redondeo = False
                Dim k As Integer
                ' Each pass divides the current ratio once. The part of the quotient text before
                ' the first + gives vRed(k): the number before * or 1 when there is none, so 2*s
                ' gives 2 and s gives 1. The remainder after the + is split at / into its two
                ' polynomials, which are rebuilt and reordered to form the next ratio. The loop
                ' ends when the ratio has no / left.
                For k = 1 To N

                    Dim c_d = New C_Division(eBessel, True, sender, eBessel.ret.factor, eBessel.ret.den)
                    Dim ix = InStr(c_d.ret.sVerb(0), "+")
                    Dim sFactor = Mid(c_d.ret.sVerb(0), 1, ix - 1)
                    Dim sFactorVars() As String = Split(sFactor, "*")
                    If sFactorVars.Length = 1 Then
                        vRed(k) = 1.0
                    Else
                        vRed(k) = Double.Parse(sFactorVars(0), us)
                    End If
                    Dim sNum As String = Mid(c_d.ret.sVerb(0), ix + 1)
                    Dim vNum() As String = Split(sNum, "/")
                    Dim [eNum] As New formulas2(0, vNum(1), False)
                    vNum(1) = ""
                    Dim aN As Double = [eNum].retCoef.coef([eNum].retCoef.coef.Length - 1).C(0)
                    ' Rebuilds the polynomial text from the highest power down, dropping
                    ' coefficients under 0.01 in magnitude. E.g. coefficients 3, 0.005 and 2 for
                    ' s^2, s and 1 become 3*s^2+2.
                    For i As Integer = [eNum].retCoef.coef.Length - 1 To 0 Step -1
                        Dim Ci As Double = [eNum].retCoef.coef(i).C(0)
                        If Math.Abs(Ci) < 0.01 Then [eNum].retCoef.coef(i).C(0) = 0 : Continue For
                        vNum(1) &= [eNum].retCoef.coef(i).C(0).ToString(us)
                        If i > 0 Then
                            vNum(1) &= "*s"
                            If i > 1 Then vNum(1) &= "^" & i.ToString
                        End If
                        vNum(1) &= "+"
                    Next
                    ' The trailing + is removed and +- is collapsed to -.
                    vNum(1) = Mid(vNum(1), 1, Len(vNum(1)) - 1)
                    vNum(1) = Replace(vNum(1), "+-", "-")
                    Dim eDen As New formulas2(0, vNum(0), False)
                    vNum(0) = ""
                    Dim bn As Double = eDen.retCoef.coef(eDen.retCoef.coef.Length - 1).C(0)
                    For i As Integer = eDen.retCoef.coef.Length - 1 To 0 Step -1
                        Dim Ci As Double = eDen.retCoef.coef(i).C(0)
                        If Math.Abs(Ci) < 0.01 Then eDen.retCoef.coef(i).C(0) = 0 : Continue For
                        vNum(0) &= eDen.retCoef.coef(i).C(0).ToString(us)
                        If i > 0 Then
                            vNum(0) &= "*s"
                            If i > 1 Then vNum(0) &= "^" & i.ToString
                        End If
                        vNum(0) &= "+"
                    Next
                    If Strings.Right(vNum(0), 1) = "+" OrElse Strings.Right(vNum(0), 1) = "-" Then vNum(0) = Mid(vNum(0), 1, Len(vNum(0)) - 1)
                    If Strings.Right(vNum(1), 1) = "+" OrElse Strings.Right(vNum(1), 1) = "-" Then vNum(1) = Mid(vNum(0), 1, Len(vNum(1)) - 1)

                    Dim js As VarsAndFns = Nothing
                    Dim pe0 = matrixParser.parse(vNum(0), "", js, -1, True)
                    js = Nothing
                    Dim pe1 = matrixParser.parse(vNum(1), "", js, -1, True)
                    Dim peL0 As Polynomial = pe0.ret.exprMtx.getVector(0).vPoly(0)
                    Dim peL1 As Polynomial = pe1.ret.exprMtx.getVector(0).vPoly(0)
                    peL0.Round()
                    peL1.Round()
                    ' When the second polynomial has the higher degree after rounding, it is
                    ' replaced by its derivative in s.
                    If peL1.getDegree > peL0.getDegree Then
                        vNum(1) = peL1.opDerivative("s").toStringPoly
                    End If
                    ' The remainder pair becomes the next ratio. vNum(1) goes over vNum(0) when
                    ' the second has the larger leading coefficient in magnitude or more
                    ' coefficients; otherwise the order is reversed.
                    If Math.Abs(aN) > Math.Abs(bn) OrElse [eNum].retCoef.coef.Length > eDen.retCoef.coef.Length Then
                        sBessel = "(" & vNum(1) & ")/(" & vNum(0) & ")"
                    Else
                        sBessel = "(" & vNum(0) & ")/(" & vNum(1) & ")"
                    End If
                    eBessel = New formulas2(0, sBessel, False)
                    If InStr(eBessel.retEq, "/") = 0 Then
                        Exit For
                    End If
                Next
                ' If the division stopped before order N, the remaining expression is a single
                ' term, and its leading number (or 1) is taken as vRed(N).
                If k < N Then
                    Dim sNx() As String = Split(eBessel.retEq, "*")
                    If sNx.Length = 1 Then
                        vRed(N) = 1.0
                    Else
                        vRed(N) = Double.Parse(sNx(0), us)
                    End If
                End If

                complejos.redondeo = False
                ' zzz restarts at +1 when chkSeries is checked and -1 otherwise, and flips sign
                ' after every element, so the element kinds alternate along the ladder.
                zzz = SeriesShunt
                Dim wc As Double = Fcut
                ' Band-pass scales at fRef, which is F(2); the other types scale at Fcut.
                If S = 2 Then wc = fRef
                ' Denormalises each element for frequency wc and load R. When zzz*S > 0 the
                ' element is an inductor, L = g·R/(2π·wc). Otherwise it is a capacitor, C =
                ' g/(R·2π·wc). High-pass (S=-1) and stop band (S=-3) use 1/g instead of g. Example:
                ' g=1, wc=1000, R=50 gives L ≈ 7.96 mH, or C ≈ 3.18 µF.
                For k = 1 To N
                    Dim rWn As Double
                    If S > 0 Then
                        rWn = vRed(k) / (2 * Math.PI * wc)
                    Else
                        rWn = 1.0 / (vRed(k) * 2 * Math.PI * wc)
                    End If
                    If zzz * S > 0 Then
                        rWn *= R
                    Else
                        rWn /= R
                    End If
                    vRed(k) = rWn
                    Dim pt As Point
                    If k > 0 Then
                        pt = New Point(0, 0)
                        p(k) = New C_Resonance_Panel(pt)

                        If k > 1 OrElse S >= 2 OrElse S = -3 Then
                            Dim ubP = Windipoles.vFr(Windipoles.curCirc).Length
                            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(ubP)
                            Windipoles.vFr(Windipoles.curCirc)(ubP) = p(k)
                        End If
                    End If

                    zzz = -zzz
                Next

                Dim bSeriesFirst As Boolean = True
                Dim ptEnd As New Point(0, 0)
                ' After the For loop k equals N+1, so this fills the last slot p(N+1), which the
                ' next loop's p(k+1) write reaches at k = N.
                p(k) = New C_Resonance_Panel(ptEnd)
                zzz = SeriesShunt
                rwMult = Math.Sqrt(ff0 * fhigh)

                Dim w02 As Double = (2 * Math.PI * F(2)) ^ 2
                Dim RLC1 As C_RLC = Nothing
                Dim RLCLast As C_RLC = Nothing
                For k = 1 To N
                    Dim rWn As Double = vRed(k)
                    Dim sCmt As String = ""
                    ' itemp 1 places an inductor and 0 a capacitor, matching add_LC's index
                    ' argument and the L/C choice made in the scaling loop.
                    Dim itemp As Integer = IIf(zzz * S > 0, 1, 0)
                    ' Shunt-first: odd k place an element with bHoriz False, a ground below it and
                    ' a connector after it; even k place a horizontal series element. Band-pass
                    ' adds a partner of value 1/(w0²·rWn) next to each element. Stop band puts the
                    ' partner one ln step lower and joins it with vertical connectors.
                    If chkShunt.Checked Then
                        If k Mod 2 Then
                            RLC = add_LC(itemp, r0, rWn, False)
                            If RLC1 Is Nothing Then RLC1 = RLC
                            If Not S = -3 Then
                                addGround(r0)
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            End If
                            If S = 2 Then
                                p(k).id_RLC(itemp) = RLC.ID
                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), False)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                                addGround(r0)
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            ElseIf S = -3 Then
                                p(k).id_RLC(itemp) = RLC.ID
                                r0.Y += Windipoles.ln

                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), False)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)

                                addGround(r0)
                                r0.Y -= Windipoles.ln
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            Else
                                ' Low-pass and high-pass: the element's ID is recorded in this
                                ' panel and in the next one. Because itemp alternates, panel k+1
                                ' ends up holding the ID of element k in one slot and that of
                                ' element k+1 in the other. The panel sits one ln step below r0.
                                p(k + 1).id_RLC(itemp) = RLC.ID

                                p(k).id_RLC(itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                            End If
                            RLCLast = RLC
                        Else
                            If S = 2 Then
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            End If
                            RLC = add_LC(itemp, r0, rWn, True)

                            If S = 2 Then
                                r0.X += Windipoles.ln
                                p(k).id_RLC(itemp) = RLC.ID
                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), True)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                                r0.X += Windipoles.ln
                            ElseIf S = -3 Then
                                p(k).id_RLC(itemp) = RLC.ID
                                addVerticalConnector(r0)
                                r0.Y += Windipoles.ln

                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), True)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                                r0.X += Windipoles.ln
                                r0.Y -= Windipoles.ln
                                addVerticalConnector(r0)
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            Else
                                r0.X = r0.X + Windipoles.ln
                                p(k + 1).id_RLC(itemp) = RLC.ID

                                p(k).id_RLC(itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                            End If
                        End If
                        RLCLast = RLC

                    Else
                        ' Series-first mirrors the shunt-first branch with the parities swapped:
                        ' odd k are horizontal series elements and even k are grounded ones with
                        ' bHoriz False.
                        If k Mod 2 Then
                            If S = 2 Then
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            End If
                            RLC = add_LC(itemp, r0, rWn, True)
                            If RLC1 Is Nothing Then RLC1 = RLC
                            If S = 2 Then

                                r0.X += Windipoles.ln
                                p(k).id_RLC(itemp) = RLC.ID
                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), True)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                                r0.X += Windipoles.ln
                            ElseIf S = -3 Then
                                p(k).id_RLC(itemp) = RLC.ID
                                addVerticalConnector(r0)
                                r0.Y += Windipoles.ln

                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), True)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                                r0.X += Windipoles.ln
                                r0.Y -= Windipoles.ln
                                addVerticalConnector(r0)
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            Else
                                r0.X = r0.X + Windipoles.ln
                                p(k + 1).id_RLC(itemp) = RLC.ID

                                p(k).id_RLC(itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                            End If
                            RLCLast = RLC
                        Else
                            RLC = add_LC(itemp, r0, rWn, False)
                            If RLC1 Is Nothing Then RLC1 = RLC
                            If Not S = -3 Then
                                addGround(r0)
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            End If
                            If S = 2 Then
                                p(k).id_RLC(itemp) = RLC.ID
                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), False)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                                addGround(r0)
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            ElseIf S = -3 Then
                                p(k).id_RLC(itemp) = RLC.ID
                                r0.Y += Windipoles.ln

                                RLC = add_LC(1 - itemp, r0, 1.0 / (pw0 * rWn), False)
                                p(k).id_RLC(1 - itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)

                                addGround(r0)
                                r0.Y -= Windipoles.ln
                                addConnector(r0)
                                r0.X += Windipoles.ln
                            Else
                                p(k + 1).id_RLC(itemp) = RLC.ID

                                p(k).id_RLC(itemp) = RLC.ID
                                p(k).Location = New Point(r0.X, r0.Y + Windipoles.ln)
                            End If
                        End If
                        RLCLast = RLC
                    End If
                    zzz = -zzz
                Next
                ' After the loop k is N+1 again: all types but band-pass keep p(0..N-1), and
                ' band-pass keeps p(0..N). p(0) is never set and is skipped below.
                If S <> 2 Then ReDim Preserve p(k - 2) Else ReDim Preserve p(k - 1)
                ' x is reused as the index. Each panel is shifted left by one ln step less 4 (stop
                ' band: only right by 4), then dblClick is called on it. A failure on one panel is
                ' logged and the remaining panels are still processed.
                For x = p.Length - 1 To 0 Step -1
                    If p(x) Is Nothing Then Continue For
                    Try
                        If S <> -3 Then
                            p(x).Location = New Point(p(x).Location.X - Windipoles.ln + 4, p(x).Location.Y)
                        Else
                            p(x).Location = New Point(p(x).Location.X + 4, p(x).Location.Y)
                        End If
                        p(x).dblClick(False, Nothing)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                    End Try
                Next

                ' Keeps the circuit's earlier panels and adds p after them.
                Windipoles.vFr(Windipoles.curCirc) = Windipoles.vFr(Windipoles.curCirc).Take(ubFr).Concat(p).ToArray()

                C_Pt.recrearC_Pt()
                C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
                Dim r02 As Point
                r02 = Windipoles.desplazarRLC_load(0, 0)
                ' desplazarRLC_load is called with the gap between r0.X and the X it returned for
                ' a zero offset.
                Windipoles.desplazarRLC_load(r0.X - r02.X, 0)
                Dim str As String = ""
                ' The label text lists the topology, the type, the two frequency entries as typed
                ' (w for the band types' second entry) and N. It is placed 2.3 ln steps below r02.
                str += "Bessel " & IIf(chkSeries.Checked, "Series", "Shunt") & vbCrLf
                If rbLP.Checked Then
                    str += "Low Pass"
                ElseIf rbHP.Checked Then
                    str += "High Pass"
                ElseIf rbPB.Checked Then
                    str += "Band Pass"
                Else
                    str += "Stop Band"
                End If
                str += vbCrLf
                If rbLP.Checked Then
                    str += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
                ElseIf rbHP.Checked Then
                    str += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
                ElseIf rbPB.Checked Then
                    str += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
                Else
                    str += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
                End If
                str += vbCrLf
                str += String.Format("N={0}", N)
                str += vbCrLf
                Dim LB1 As New C_Label(Windipoles.panel1, str, C_Font.fntDefecto)
                LB1.Location = Point.Add(r02, New Size(0, 2.3 * Windipoles.ln))
                Dim ubLb As Integer = Windipoles.vLb(Windipoles.curCirc).Length
                ReDim Preserve Windipoles.vLb(Windipoles.curCirc)(ubLb)
                Windipoles.vLb(Windipoles.curCirc)(ubLb) = LB1
                C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
                ' mnPhase is checked and its click handler is invoked directly before the redraw.
                Windipoles.wd.mnPhase.Checked = True
                Windipoles.wd.mnPhase_Click(Nothing, Nothing)
                Windipoles.wd.DSP()
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
                Dim st As String = ex.ToString
                Return False
            End Try
            ' Returns True whenever N ≥ 1 and no early Return False ran. Exceptions inside the
            ' main Try are logged and return False.
            Return True
        End If
    End Function
    ''' <summary>
    ''' Writes a frequency in hertz into a text box with a unit: values from 1e9 use GHz, from 1e6
    ''' MHz, from 1e3 KHz, and smaller values no unit, in which case the text ends in a space. The
    ''' number is rounded to 7 decimals, so 1150000 becomes 1.15 MHz, a form getData parses back.
    ''' The static flag drops nested calls raised by the Text change, and Finally clears it even on
    ''' error.
    ''' </summary>
    Public Sub setFr(ByVal item As TextBox, ByVal value As Double)
        Static bInSetFr As Boolean
        If bInSetFr Then Exit Sub
        bInSetFr = True
        Dim v As Double = value
        Dim sUnit As String = ""
        Try
            If v >= 1000000000.0 Then
                v /= 1000000000.0
                sUnit = "GHz"
            ElseIf v >= 1000000.0 Then
                v /= 1000000.0
                sUnit = "MHz"
            ElseIf v >= 1000.0 Then
                v /= 1000.0
                sUnit = "KHz"
            End If
            With item
                .Text = Math.Round(v, 7).ToString(us) & " " & sUnit
            End With
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim st As String = ex.ToString
        Finally
            bInSetFr = False
        End Try
    End Sub
    ''' <summary>
    ''' Derives the band edges from the centre F(1) and bandwidth F(2): low = F1 - BW/2 and high =
    ''' F1 + BW/2. Example: 1 MHz and 300 kHz give 850 KHz and 1.15 MHz. Returns False without
    ''' writing when either value is zero. For high-pass, a bandwidth below F1 is first raised to
    ''' F1.
    ''' </summary>
    Public Function get_F_low_High() As Boolean
        Dim newF2 As Double = F(2)
        If S = -1 Then
            If F(2) < F(1) Then newF2 = F(2) + (F(1) - F(2))
        End If
        Dim fCenter As Double = F(1)
        Dim bw As Double = newF2
        If Not fCenter * bw = 0.0 Then
            Dim fLow As Double = fCenter - bw / 2.0
            Dim fHigh As Double = fCenter + bw / 2.0
            setFr(tbdB1, fLow)
            setFr(tbdB2, fHigh)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Inverse of get_F_low_High: the centre is the mean of A(1) and A(2) (F Low and F High), and
    ''' the bandwidth is their absolute difference. E.g. 850000 and 1150000 give 1 MHz and 300 KHz.
    ''' Returns False if either edge is zero.
    ''' </summary>
    Public Function get_Fc_BW() As Boolean
        Dim fCenter As Double = F(1)
        Dim bw As Double = F(2)
        Dim fLow As Double = A(1), fHigh As Double = A(2)
        If Not fLow * fHigh = 0.0 Then
            fCenter = (fLow + fHigh) / 2.0
            bw = Math.Abs(fHigh - fLow)
            setFr(tbF1, fCenter)
            setFr(tbF2, bw)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Band-pass path of DoApply; AddBessel itself branches on S.
    ''' </summary>
    Public Function Add_PassBand_Bessel() As Boolean
        Return AddBessel()
    End Function
    ''' <summary>
    ''' Creates an inductor (index 1) or a capacitor (any other index) at pos with the given
    ''' orientation. The value in henries or farads is multiplied by 1e9 or 1e12 and rounded to one
    ''' decimal; e.g. 0.0079577 H is stored as 7957747.2.
    ''' </summary>
    Public Function add_LC(ByVal index As Integer, ByRef pos As Point, ByVal value As Double, ByVal bHoriz As Boolean) As C_RLC
        Dim pnts() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Dim RLC As C_RLC
        If index = 1 Then
            RLC = Windipoles.nouRLC(pnts, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1.0)
            RLC.value = Math.Round(value * 1000000000.0, 1)
        Else
            RLC = Windipoles.nouRLC(pnts, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1.0)
            RLC.value = Math.Round(value * 1000000000000.0, 1)
        End If
        Return RLC
    End Function
    ''' <summary>
    ''' Horizontal connector at pos. The ByRef point is not moved, so callers advance r0 themselves.
    ''' </summary>
    Sub addConnector(ByRef pos As Point)
        Dim pnts() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(pnts, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1.0)
    End Sub
    ''' <summary>
    ''' Same as addConnector but with the horizontal flag off.
    ''' </summary>
    Sub addVerticalConnector(ByRef pos As Point)
        Dim pnts() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(pnts, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1.0)
    End Sub
    ''' <summary>
    ''' Ground placed one ln step below pos.
    ''' </summary>
    Sub addGround(ByRef pos As Point)
        Dim pnts() As Point = {New Point(pos.X, pos.Y + Windipoles.ln), New Point(0, 0)}
        Windipoles.nouRLC(pnts, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1.0)
    End Sub

    ''' <summary>
    ''' Builds a product of selected factors of e1. getFactors returns the factors joined with *;
    ''' after sorting, a ) is appended to the first one. With bFactorize all non-empty factors are
    ''' rejoined. Otherwise factors are taken alternately from the front (indx) and back (Idx) of
    ''' the sorted list until the degree reaches N. A factor with s^2+ counts as degree 2 and a bare
    ''' s as 1, and bDen selects which patterns each side accepts.
    ''' </summary>
    Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean, ByVal bFactorize As Boolean) As String
        Dim e2 As String = e1
        Dim solPos As Double = 0.0
        Dim eFactores As String = getFactors(e2, solPos)
        Dim vFactores() As String = Split(eFactores, "*")
        Array.Sort(vFactores)
        Dim indx As Integer
        vFactores(0) &= ")"
        If bFactorize Then
            Dim sOut As String = ""
            For indx = 0 To vFactores.Length - 1
                If vFactores(indx).Length Then sOut &= vFactores(indx) & "*"
            Next
            sOut = Mid(sOut, 1, Len(sOut) - 1)
            Return sOut
        Else
            Dim ee As String = ""
            Dim grado As Integer = 0
            Dim Idx As Integer = vFactores.Length - 1
            For indx = 0 To vFactores.Length - 1
                If Len(vFactores(indx)) = 0 Then Continue For
                If bDen Then
                    ' Denominator, front pick: a quadratic is accepted while the degree stays
                    ' within N if no other s remains after removing s^2; a bare s adds 1.
                    If InStr(vFactores(indx), "s^2+") AndAlso grado + 2 <= N Then
                        Dim sDNs As String = vFactores(indx)
                        sDNs = Replace(sDNs, "s^2", "")
                        If InStr(sDNs, "s") = 0 Then
                            ee &= vFactores(indx) & "*"
                            grado += 2
                            If grado >= N Then Exit For
                        End If

                    Else
                        If vFactores(indx) = "s" Then
                            ee &= vFactores(indx) & "*" : grado += 1 : If grado >= N Then Exit For
                        ElseIf InStr(vFactores(indx), "s") AndAlso InStr(vFactores(indx), "s^2") = 0 Then
                        End If
                    End If

                    ' Denominator, back pick: here a quadratic is accepted only if another s
                    ' remains after removing s^2, and Idx moves inward only when something was
                    ' taken.
                    If InStr(vFactores(Idx), "s^2+") AndAlso grado + 2 <= N Then
                        Dim sDNs As String = vFactores(Idx)
                        sDNs = Replace(sDNs, "s^2", "")
                        If InStr(sDNs, "s") <> 0 Then
                            ee &= vFactores(Idx) & "*"
                            grado += 2
                            If grado >= N Then Exit For
                            Idx -= 1
                        End If

                    Else
                        If vFactores(Idx) = "s" Then
                            ee &= vFactores(Idx) & "*" : grado += 1 : If grado >= N Then Exit For
                            Idx -= 1

                        ElseIf InStr(vFactores(Idx), "s") AndAlso InStr(vFactores(Idx), "s^2") = 0 Then
                        End If
                    End If
                Else
                    ' Numerator picks invert the quadratic test of the denominator on each side,
                    ' and take linear factors other than a bare s.
                    If InStr(vFactores(indx), "s^2+") AndAlso grado + 2 <= N Then
                        Dim sDNs As String = vFactores(indx)
                        sDNs = Replace(sDNs, "s^2", "")
                        If InStr(sDNs, "s") <> 0 Then
                            ee &= vFactores(indx) & "*"
                            grado += 2
                            If grado >= N Then Exit For
                        End If
                    Else
                        If vFactores(indx) = "s" Then
                        ElseIf InStr(vFactores(indx), "s") AndAlso InStr(vFactores(indx), "s^2") = 0 Then
                            ee &= vFactores(indx) & "*" : grado += 1 : If grado >= N Then Exit For
                        End If
                    End If

                    If InStr(vFactores(Idx), "s^2+") AndAlso grado + 2 <= N Then
                        Dim sDNs As String = vFactores(Idx)
                        sDNs = Replace(sDNs, "s^2", "")
                        If InStr(sDNs, "s") = 0 Then
                            ee &= vFactores(Idx) & "*"
                            grado += 2
                            If grado >= N Then Exit For
                            Idx -= 1
                        End If
                    Else
                        If vFactores(Idx) = "s" Then
                        ElseIf InStr(vFactores(Idx), "s") AndAlso InStr(vFactores(Idx), "s^2") = 0 Then
                            ee &= vFactores(Idx) & "*" : grado += 1 : If grado >= N Then Exit For
                            Idx -= 1
                        End If
                    End If


                End If
            Next

            ' A numerator short of degree N is padded with copies of the current back factor, one
            ' degree per copy.
            If Not bDen Then
                While grado < N
                    ee &= vFactores(Idx) & "*"
                    grado += 1
                End While
            End If
            ee = Mid(ee, 1, Len(ee) - 1)
            Return ee
        End If
    End Function
    ''' <summary>
    ''' Factors the polynomial e1 by its roots and returns selected factors. Coefficients are read
    ''' from formulas2 and divided by the last one so it becomes 1, e.g. 6, 5, 2 become 3, 2.5, 1.
    ''' complejos.solucionesComplejas finds the roots, and aStrPolinomio writes them as factors in
    ''' s.
    ''' </summary>
    Function getNumOrDen(ByVal e1 As String, ByVal bDen As Boolean) As String
        Dim indx As Integer
        Dim fExpress As New formulas2(0, e1, False)
        Dim numPoly() As Double = {}

        For indx = 0 To fExpress.retCoef.coef.Length - 1
            ReDim Preserve numPoly(numPoly.Length)
            numPoly(numPoly.Length - 1) = fExpress.retCoef.coef(indx).C(0)
        Next
        Dim an As Double = numPoly(numPoly.Length - 1)
        numPoly(numPoly.Length - 1) = 1.0
        For indx = 0 To numPoly.Length - 2
            numPoly(indx) /= an
        Next
        Dim sol As Double()() = {}
        complejos.solucionesComplejas(0, numPoly, sol)

        Dim eFactores = Split(complejos.aStrPolinomio(sol, "s", True), "*")
        Array.Sort(eFactores)
        ' After sorting, a factor equal to the one just before it is cleared.
        For indx = 1 To eFactores.Length - 1
            While indx < eFactores.Length AndAlso eFactores(indx) = eFactores(indx - 1)
                eFactores(indx) = ""
                indx += 1
            End While
        Next
        Dim ee As String = ""
        Dim grado As Integer = 0
        Dim Idx As Integer = eFactores.Length - 1
        For indx = 0 To eFactores.Length - 1
            If Len(eFactores(indx)) = 0 Then Continue For
            ' For a denominator, a factor without a minus sign is kept with no degree limit; a
            ' factor containing one falls through to the front-and-back selection below.
            If bDen AndAlso InStr(eFactores(indx), "-") = 0 Then
                If InStr(eFactores(indx), "-") = 0 Then ee &= eFactores(indx) & "*"
            Else
                ' For a numerator, factors without a minus sign are taken from the front and the
                ' back, as in the three-argument overload, until the degree reaches N. A back
                ' factor containing a minus is skipped by moving Idx inward.
                If InStr(eFactores(indx), "-") = 0 Then
                    If InStr(eFactores(indx), "s^2+") Then
                        ee &= eFactores(indx) & "*"
                        grado += 2
                        If grado >= N Then Exit For

                    ElseIf eFactores(indx) = "s" Then
                        ee &= eFactores(indx) & "*" : grado += 1 : If grado >= N Then Exit For
                    End If
                End If
                If InStr(eFactores(Idx), "-") = 0 Then
                    If InStr(eFactores(Idx), "s^2+") Then
                        ee &= eFactores(Idx) & "*"
                        grado += 2
                        If grado >= N Then Exit For
                        Idx -= 1
                    ElseIf eFactores(Idx) = "s" Then
                        ee &= eFactores(Idx) & "*" : grado += 1 : If grado >= N Then Exit For
                        Idx -= 1
                    End If
                Else
                    Idx -= 1
                End If
            End If
        Next
        If Not bDen Then
            While grado < N
                ee &= eFactores(Idx) & "*"
                grado += 1
            End While
        End If
        ' Trailing * separators are removed.
        While ee(Len(ee) - 1) = "*"
            ee = Mid(ee, 1, Len(ee) - 1)
        End While

        Return ee
    End Function
    ''' <summary>
    ''' Returns the factorization of e1 as sorted factors joined with *. It sets solucRealPositiva
    ''' to a root whose rounded real part is positive and whose imaginary part is zero; the last
    ''' such root wins, and the argument is left untouched when none exists. Negative powers are
    ''' cleared first by multiplying the expression by its first variable until no ^- remains. With
    ''' no roots, the expression is parsed as a number instead.
    ''' </summary>
    Public Function getFactors(ByVal e1 As String, ByRef solucRealPositiva As Double) As String
        Dim eFactores() As String = Nothing
        Dim ss As New formulas2(0, e1, False)
        Try
            While InStr(ss.retEq, "^-") <> 0
                ss = New formulas2(0, ss.retVars(0) & "*" & "(" & ss.retEq & ")", False)
            End While
            Dim coeffs() As complejos = {}

            For indx As Integer = 0 To ss.retCoef.coef.Length - 1
                ReDim Preserve coeffs(coeffs.Length)
                coeffs(coeffs.Length - 1) = New complejos(ss.retCoef.coef(indx))
            Next
            ' The coefficients are made monic by dividing by the last one, which is then set to 1.
            Dim fcor As New complejos(coeffs(coeffs.Length - 1))
            coeffs(coeffs.Length - 1) = New complejos(1.0, 0.0)
            For indx As Integer = 0 To coeffs.Length - 2
                coeffs(indx) /= fcor
            Next
            Dim race As Double()() = {}
            complejos.solucionesComplejas(0, coeffs, race)
            For indx As Integer = 0 To race(0).Length - 1
                Dim r0 As Double = Math.Round(race(0)(indx), 5)
                Dim r1 As Double = Math.Round(race(1)(indx), 5)
                If r0 > 0 AndAlso r1 = 0 Then solucRealPositiva = race(0)(indx)
            Next
            If race(0).Length = 0 Then
                Try
                    solucRealPositiva = Double.Parse(ss.retEq, us)
                Catch ex As Exception
                    dlg_Log.logfile(ex, "")
                End Try

            End If
            eFactores = Split(complejos.aStrPolinomio(race, "s", True), "*")
            Array.Sort(eFactores)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim st As String = ex.ToString
        End Try
        Return Join(eFactores, "*")

    End Function
    ''' <summary>
    ''' Divides every coefficient by the last one, an, unless an is already exactly 1+0i; normed
    ''' reports which case happened and an returns the divisor. redondeo is set to False when a
    ''' divided coefficient has a nonzero real part under 0.001 in magnitude; it is never set to
    ''' True here. Example: 2, 4 becomes 0.5, 1 with normed False.
    ''' </summary>
    Public Shared Sub normalizarCoef(ByVal nID As Integer, ByRef coef() As complejos, ByRef redondeo As Boolean, ByRef an As complejos, ByRef normed As Boolean)
        Dim ii As Integer

        Dim ubCoef As Integer = coef.Length - 1
        an = coef(ubCoef)
        normed = True
        Dim redond As Boolean = redondeo
        If an.C(0) <> 0.0 AndAlso Math.Abs(an.C(0)) < 0.001 Then redond = False
        If coef(ubCoef).C(0) <> 1 OrElse coef(ubCoef).C(1) <> 0 Then
            normed = False
            For ii = 0 To ubCoef - 1
                coef(ii) = complejos.opDiv(nID, coef(ii), an)
                If coef(ii).C(0) <> 0.0 AndAlso Math.Abs(coef(ii).C(0)) < 0.001 Then redondeo = False
            Next
            coef(ubCoef) = New complejos(1.0, 0.0)
        End If


    End Sub


    Private Sub tbCalc_Click(sender As System.Object, e As System.EventArgs) Handles tbCalc.Click
        tb_F_db_TextChanged(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Direction flag for calcEpsilon: True converts from tbRipple to dB, False from tbdB1 to
    ''' epsilon. The frequency and dB box handlers set it to False, and tbRipple_TextChanged sets it
    ''' to True.
    ''' </summary>
    Dim bModifEpsilon As Boolean = True
    ''' <summary>
    ''' calcEpsilon returns before recomputing when its value is unchanged, so this handler requests
    ''' the recompute itself.
    ''' </summary>
    Private Sub tbdB2_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbdB2.TextChanged
        bModifEpsilon = False
        calcEpsilon()
        tb_F_db_TextChanged(Nothing, Nothing)


    End Sub

    ''' <summary>
    ''' Also re-parses all entries, so F and F2 reflect the new text right away.
    ''' </summary>
    Private Sub tbF2_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbF2.TextChanged
        bModifEpsilon = False
        calcEpsilon()
        getData()

    End Sub

    Private Sub tbdB1_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbdB1.TextChanged
        bModifEpsilon = False
        calcEpsilon()

    End Sub

    Private Sub tbF1_TextChanged(sender As System.Object, e As System.EventArgs) Handles tbF1.TextChanged
        bModifEpsilon = False
        calcEpsilon()

    End Sub
    ''' <summary>
    ''' Keeps tbRipple and tbdB1 consistent in the direction chosen by bModifEpsilon, then
    ''' recomputes the cutoff. Ripple to dB uses 10·log10(1+epsilon²), with a zero or negative
    ''' ripple replaced by 1. dB to ripple uses sqrt(10^(dB/10)-1); e.g. 3 dB gives about 0.9976.
    ''' The statics remember the last value written in each direction and return early when it
    ''' repeats, which ends the chain of TextChanged events between the two boxes.
    ''' </summary>
    Public Sub calcEpsilon()
        Static lastdB As Double
        Static lastEpsilon As Double
        Try
            If bModifEpsilon Then
                If IsNumeric(tbRipple.Text) Then
                    epsilon = Double.Parse(tbRipple.Text, us)
                    If epsilon <= 0 Then epsilon = 1 : tbRipple.Text = "1"
                    Dim dB2 As Double = -20 * Math.Log10(1.0 / Math.Sqrt(epsilon ^ 2 + 1))
                    If dB2 = lastdB Then Exit Sub Else lastdB = dB2
                    tbdB1.Text = Math.Round(dB2, 6).ToString(us)

                End If

            Else
                If IsNumeric(tbdB1.Text) Then
                    Dim dB As Double = Double.Parse(tbdB1.Text, us)
                    epsilon = Math.Sqrt(Math.Pow(10, 0.1 * dB) - 1)
                    If epsilon = lastEpsilon Then Exit Sub Else lastEpsilon = epsilon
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
