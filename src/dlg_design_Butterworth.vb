' Designs a Butterworth low pass, high pass, band pass or stop band LC ladder and inserts it into
' the current Windipoles circuit ahead of its loads. Edits in the four text boxes go through
' getData into the shared fields F, A and the order N, and AddButterworth later reads those
' fields, so the boxes must be parsed before a design is built. The filter type S is 1 for low
' pass, -1 for high pass, 2 for band pass and -3 for stop band. S chooses which boxes are read,
' how element values are computed and how they are laid out. DoApply builds the ladder, saves a
' history state and redraws. bDone and iniHist record how to undo that step: Apply and Cancel undo
' an earlier apply first, and OK applies only when nothing is applied yet.
Imports System.Globalization
Imports System.Math

Namespace WinDipoles
Public Class dlg_design_Butterworth

    Dim sqr2 As Double = Sqrt(2)
    ''' <summary>
    ''' Row n-1 holds the n prototype values for order n and is read as tbl(N - 1)(i - 1), which is
    ''' why the order is limited to 1 through 10. Each value equals 2·sin((2k - 1)π/(2n)) for
    ''' element k, so order 3 gives 1, 2, 1, and every row is symmetric.
    ''' </summary>
    Dim tbl()() As Double =
{
New Double() {2},
New Double() {sqr2, sqr2},
New Double() {1, 2, 1}, ' tabla de 3
New Double() {0.7654, 1.8478, 1.8478, 0.7654},  ' 4
New Double() {0.618, 1.618, 2, 1.618, 0.618},   ' 5
New Double() {0.5176, sqr2, 1.9319, 1.9319, sqr2, 0.5176},
New Double() {0.4450, 1.2470, 1.8019, 2, 1.8019, 1.2470, 0.4450}, ' 7
New Double() {0.3902, 1.1111, 1.6629, 1.9616, 1.9616, 1.6629, 1.1111, 0.3902},
New Double() {0.3473, 1, 1.5321, 1.8794, 2, 1.8794, 1.5321, 1, 0.3473},
New Double() {0.3129, 0.9080, sqr2, 1.782, 1.9754, 1.9754, 1.782, sqr2, 0.908, 0.3129} ' 10
    }

    ' Coma del sistema
    Dim us As New CultureInfo("en-US", False)

    ''' <summary>
    ''' 0 for low and high pass, 1 for band pass and stop band; set together with S in
    ''' rb_CheckedChanged.
    ''' </summary>
    Dim Q As Integer
    ''' <summary>
    ''' F(1) and F(2) are the two frequencies in Hz parsed from tbF1 and tbF2; index 0 is unused. In
    ''' band modes they are the center frequency and the bandwidth.
    ''' </summary>
    Dim F(2) As Double
    ''' <summary>
    ''' For low and high pass, A(1) and A(2) are attenuations in dB. In band modes they are the F
    ''' Low and F High frequencies in Hz parsed from tbdB1 and tbdB2. Index 0 stays zero after every
    ''' getData.
    ''' </summary>
    Dim A(2) As Double
    ''' <summary>
    ''' First load-group resistor found on Shown. Every element value is multiplied or divided by
    ''' it, so it stays zero when the circuit has no such resistor.
    ''' </summary>
    Dim R As Double
    ''' <summary>
    ''' Filter order, kept as a Double though it only takes whole values; AddButterworth sets it to
    ''' -1 until an order is found.
    ''' </summary>
    Dim N As Double
    ' Tipo de filtro
    Dim S As Integer = 1
    ''' <summary>
    ''' True while a ladder built by this dialog is in the circuit; DoApply and the cancel buttons
    ''' undo it before doing anything else.
    ''' </summary>
    Public bDone As Boolean = False

    ' valores iniciales de los textbox
    Dim cpytb(3) As String ' cuando cargo el dlg
    ''' <summary>
    ''' Band pass and stop band texts; cpytb holds the low and high pass set.
    ''' </summary>
    Dim cpytb2(3) As String ' cuando selecciono banda pasante
    Dim bInit As Boolean = False ' sólo es cierto cuando isnicializo la ventana
    ''' <summary>
    ''' History index taken on Shown, with -1 mapped to 0; each undo sets BLSelIndex back to it.
    ''' </summary>
    Dim iniHist As Integer ' indice del primer elemento del historial

    ''' <summary>
    ''' Until Load sets bInit, rb_CheckedChanged only updates S and Q, so radio changes made while
    ''' the form is built don't swap the text sets.
    ''' </summary>
    Private Sub dlg_design_Butterworth_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bInit = True
    End Sub

    ''' <summary>
    ''' Runs once the form is visible: reads the load resistance, takes the starting texts for both
    ''' text sets and records the history index used for undo.
    ''' </summary>
    Private Sub dlg_design_Butterworth_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' busco R ya que la añado con el escalado
            For i As Integer = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                With Windipoles.vRLC(Windipoles.curCirc)(i)
                    If .group = enum_groupRLC.load AndAlso .tipo = enum_RLC.R Then
                        R = .value
                        Exit For
                    End If
                End With
            Next

            cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            ' The band set starts from the same texts but gets a 0.3 MHz bandwidth default.
            cpytb2 = {tbF1.Text, "0.3 MHz", tbdB1.Text, tbdB2.Text}

            iniHist = Windipoles.BLSelIndex
            If iniHist = -1 Then
                iniHist = 0
            End If

        Catch ex As Exception
            Dim e1 As String = ex.ToString
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes any earlier apply, builds the ladder and returns True on success. On failure it
    ''' reparses the snapshot taken before the build, so the circuit is left as it was. It redraws
    ''' in both cases.
    ''' </summary>
    Public Function DoApply() As Boolean
        Dim res As Boolean = False

        If bDone Then
            ' si ya está aplicado, lo deshago
            Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
            ' After the history menu call, BLSelIndex goes back to the index saved on Shown, which
            ' undoes the earlier design.
            Dim bl As Integer = iniHist
            Windipoles.BLSelIndex = bl
            bDone = False
        End If
        Dim sBefore As String = Windipoles.aStrCircuito()

        ' S < 2 also covers stop band (-3). Both branches end in AddButterworth and differ only in
        ' which wrapper they call.
        If S < 2 Then
            Dim bl As Integer = Windipoles.BLSelIndex
            If AddButterworth() Then
                Dim a_str As String = Windipoles.aStrCircuito()
                ' The BLSelIndex read before the build is put back before the new circuit text is
                ' parsed and saved as a history state.
                Windipoles.BLSelIndex = bl
                Windipoles.parseCircuitoDsp(a_str)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Butterworth", False)
                bDone = True
                res = True
            End If
        Else
            Dim bl As Integer = Windipoles.BLSelIndex
            If Add_PassBand_Butterworth() Then
                Dim a_str As String = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = bl
                Windipoles.parseCircuitoDsp(a_str)
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Butterworth", False)
                bDone = True
                res = True
            End If
        End If

        If Not res Then Windipoles.parseCircuitoDsp(sBefore)
        Windipoles.wd.DSP()
        Return res
    End Function

    ''' <summary>
    ''' Handles both OK_Button and Button1. An applied design closes the dialog at once; otherwise
    ''' the dialog closes only if DoApply succeeds, so an incomplete spec keeps it open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click, Button1.Click
        Dim bRes As Boolean = False

        ' Compares the Boolean with 0, which is true when bDone is False.
        If bDone = 0 Then
            If DoApply() Then
                bRes = True
            End If
        Else
            bRes = True
        End If

        If bRes Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        DoApply()
    End Sub

    ''' <summary>
    ''' Handles both cancel buttons. An applied design is undone, so the circuit returns to the
    ''' history entry recorded on Shown.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click, btnCancel.Click
        If bDone Then
            ' si ya está aplicado, lo deshago
            Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
            Dim bl As Integer = iniHist
            Windipoles.BLSelIndex = bl
            bDone = False
        End If
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Forwards to rb_CheckedChanged with the check box as sender. Unchecking returns early there,
    ''' and checking reruns the save and restore for the current type, which leaves the boxes
    ''' unchanged.
    ''' </summary>
    Private Sub chk_Shunt_Series_CheckedChanged(sender As Object, e As EventArgs) Handles chkShunt.CheckedChanged, chkSeries.CheckedChanged
        rb_CheckedChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Maps the checked radio button to S and Q, then swaps the text sets once bInit is set. An
    ''' unchecked sender returns at once, so each switch is handled by the newly checked button
    ''' only.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbLP.CheckedChanged, rbHP.CheckedChanged, rbPB.CheckedChanged, rbSB.CheckedChanged
        Static bMod As Boolean = False
        ' Static, so oldS keeps the type from before this change across calls.
        Static oldS As Integer = -100

        Try
            If sender IsNot Nothing AndAlso
                Not sender.checked Then Return

            If bMod Then Return
            bMod = True

            Dim a() As Boolean = {rbLP.Checked, rbHP.Checked, rbPB.Checked, rbSB.Checked}
            ' Index of the first checked button in the order LP, HP, PB, SB. If none is checked,
            ' an error is raised and shown in a message box.
            Dim i As Integer = Array.IndexOf(a, True)
            If i < 0 Then
                Throw New Exception("Couldn't find filter type")
            End If

            oldS = S

            If i = 0 Then
                ' low pass
                S = 1
            ElseIf i = 1 Then
                ' high pass
                S = -1
            ElseIf i = 2 Then
                ' band pass
                S = 2
            ElseIf i = 3 Then
                ' stop band
                S = -3
            End If
            If i < 2 Then
                Q = 0
            Else
                Q = 1
            End If

            If Not bInit Then
                Exit Sub
            End If

            ' cpytb keeps the low/high pass texts and cpytb2 the band texts. Each set is saved
            ' when leaving its family, and the current one also when staying in it.
            If S = 1 OrElse S = -1 Then
                ' para el filtro " de bajos " o "de altos"
                If Not (oldS = 1 OrElse oldS = -1) Then
                    ' Leaving a band type saves its texts.
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                Else
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If

                lblFrAtt.Text = "Frequency    Attenuation"
                lblF1.Text = "        F1"
                lblF2.Text = "        F2"
                lbldB1.Text = "dB"
                lbldB2.Text = "dB"

                ' Setting these texts raises TextChanged, which reparses F and A under the new S.
                tbF1.Text = cpytb(0)
                tbF2.Text = cpytb(1)
                tbdB1.Text = cpytb(2)
                tbdB2.Text = cpytb(3)

            Else
                ' filtro de banda pasante
                If oldS = 1 OrElse oldS = -1 Then
                    ' Leaving low or high pass saves its texts.
                    cpytb = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                Else
                    ' For example, going from low pass (oldS 1) to band pass (S 2) stores the
                    ' boxes in cpytb and shows cpytb2, which holds the 0.3 MHz bandwidth the first
                    ' time.
                    cpytb2 = {tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
                End If

                ' The band labels show that F1 and F2 now mean center and bandwidth, and the dB
                ' boxes mean F Low and F High.
                lblFrAtt.Text = ""
                lblF1.Text = "Fcenter"
                lblF2.Text = "Bandwidth"
                lbldB1.Text = "F Low"
                lbldB2.Text = "F High"

                tbF1.Text = cpytb2(0)
                tbF2.Text = cpytb2(1)
                tbdB1.Text = cpytb2(2)
                tbdB2.Text = cpytb2(3)
            End If

        Catch ex As Exception
            Dim e1 As String = ex.ToString
            MsgBox(ex.ToString)
        Finally
            bMod = False
        End Try

    End Sub

    ''' <summary>
    ''' Fills F and A from the text boxes. Frequency fields take an optional K, M or G multiplier;
    ''' low and high pass attenuations are read as en-US numbers.
    ''' </summary>
    Sub getData()
        Try
            Dim d As Decimal
            Dim ar() As String = {}

            ' S 1 and -1 read only the two frequency fields. Band types also read tbdB1 and tbdB2
            ' as frequencies into A(1) and A(2).
            If S < 2 AndAlso S <> -3 Then
                ar = {"", tbF1.Text, tbF2.Text}
            Else
                ar = {"", tbF1.Text, tbF2.Text, tbdB1.Text, tbdB2.Text}
            End If

            ' Clearing first means any field that is not read or does not parse counts as zero.
            Array.Clear(A, 0, A.Length)
            Array.Clear(F, 0, F.Length)

            For i As Integer = 1 To ar.Length - 1
                ' cargo en F y A los dos factores K M G
                Try
                    Dim v As String = UCase(ar(i))

                    ' Exit For here leaves the outer loop, so an empty field and every later field
                    ' stay zero.
                    If Len(v) = 0 Then Exit For

                    v = Replace(UCase(v), " ", "")

                    Dim dot_i As Integer = -1
                    Dim j As Integer

                    ' All digits are gathered into one integer and the last dot position is kept.
                    ' The loop stops at the first other character, or with j equal to the length.
                    For j = 0 To v.Length() - 1
                        If (v(j) < "0" OrElse v(j) > "9") AndAlso v(j) <> "." Then
                            Exit For
                        End If
                        If v(j) = "." Then
                            dot_i = j
                        Else
                            d = d * 10 + Decimal.Parse(v(j))
                        End If
                    Next

                    If dot_i > -1 Then
                        ' Example: "1.5 MHz" becomes "1.5MHZ". The digits give 15, dot_i is 1 and
                        ' the loop stops at j = 3, so the value is 15 / 10^(3-1-1) = 1.5, then
                        ' scaled to 1.5e6 below.
                        d = d / (10 ^ (j - 1 - dot_i))
                    End If

                    ' The first of K, M or G found anywhere in the text scales the number. The
                    ' KHz, MHz and GHz units written by setFr fit this; a plain number is taken as
                    ' Hz.
                    If InStr(v, "K") Then
                        d = d * 1000
                    ElseIf InStr(v, "M") Then
                        d = d * 1000000.0
                    ElseIf InStr(v, "G") Then
                        d = d * 1000000000.0
                    End If

                Catch ex As Exception
                    ' A parse error is swallowed and d keeps the digits read so far, which are
                    ' still stored below.
                    Dim ex1 As String = ex.ToString()
                Finally

                End Try

                ' Fields 1 and 2 go to F(1) and F(2); fields 3 and 4 go to A(1) and A(2).
                If i < 3 Then
                    F(i) = Convert.ToDouble(d)
                Else
                    A(i - 2) = Convert.ToDouble(d)
                End If
                d = 0
            Next

            ' Only S 1 and -1 reach here. Each dB box that fails to parse leaves its cleared zero.
            If Not (S > 1 OrElse S = -3) Then
                ' quedan los dos decibelios
                Dim bRes As Boolean
                Dim valueDbl As Double

                Try
                    bRes = Double.TryParse(tbdB1.Text, Globalization.NumberStyles.Float, us, valueDbl)
                    If bRes Then
                        A(1) = valueDbl
                    End If
                Catch ex As Exception
                    Dim ex1 As String = ex.ToString()
                End Try

                Try
                    bRes = Double.TryParse(tbdB2.Text, Globalization.NumberStyles.Float, us, valueDbl)
                    If bRes Then
                        A(2) = valueDbl
                    End If
                Catch ex As Exception
                    Dim ex1 As String = ex.ToString()
                End Try
            End If

        Catch ex As Exception
            Dim e1 As String = ex.ToString
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Reparses every box on any edit. For low and high pass it recomputes the order into tbN; for
    ''' band types it derives F Low and F High from center and bandwidth.
    ''' </summary>
    Private Sub tb_F_db_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbF1.TextChanged, tbF2.TextChanged, tbdB1.TextChanged, tbdB2.TextChanged
        Try
            getData()
            Dim arNombre() As String = {"tbf1", "tbf2", "tbdb1", "tbdb2"}
            ' The sender must be one of the four boxes, matched by lower-cased name.
            Dim i As Integer = Array.IndexOf(arNombre, LCase(sender.name))
            If i = -1 Then
                Throw New Exception("Control not found")
            End If
            If S < 2 AndAlso S <> -3 Then
                ' tipo 1 o 2


                ' filtro alto o bajo paso
                If A(1) * A(2) > 0 AndAlso F(1) * F(2) > 0 Then
                    ' puedo calcular N
                    N = (10 ^ (A(1) / 10) - 1) / (10 ^ (A(2) / 10) - 1)
                    ' Example: A 3 and 20 dB at F 1 and 2 MHz gives ln(1.995/99)·0.5/ln(0.5) =
                    ' 3.32.
                    N = 0.5 * Log(N) / Log(F(1) / F(2))
                    ' A whole result is kept. Otherwise the order becomes one more than the floor
                    ' of its magnitude, so 3.32 becomes 4.
                    Dim au As Integer = Floor(Abs(N))
                    If au <> N Then
                        N = 1 + au
                    End If
                    If N >= 1 Then
                        tbN.Text = N.ToString
                    Else
                        tbN.Text = ""
                    End If
                Else
                    Try
                        ' Without a full spec, the order typed in tbN is used instead.
                        Integer.TryParse(tbN.Text, N)
                    Catch ex As Exception

                    End Try
                End If
            Else
                ' get_F_low_High returns False when center or bandwidth is zero.
                If get_F_low_High() Then
                ElseIf get_Fc_BW() Then

                End If
            End If

        Catch ex As Exception
            Dim e1 As String = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ladder from F, A, N and R, adds resonance panels and a label, and moves the loads
    ''' to the end. Returns False for a missing or out-of-range order, a zero spec or an error.
    ''' </summary>
    Public Function AddButterworth() As Boolean
        If S = 2 OrElse S = -3 Then
            ' This writes tbdB1 and tbdB2, and their TextChanged handler reruns getData. A(1) and
            ' A(2) then hold F Low and F High before they are copied below.
            get_F_low_High() ' para calcular flow y fhigh
        End If

        ' por si hay cualquier error en los cambios
        Dim res As Boolean = False

        ' In band modes, flow and fhigh are actually the center F(1) and the bandwidth F(2), and
        ' aLow and aHigh are the F Low and F High frequencies.
        Dim flow As Double = F(1)
        Dim fhigh As Double = F(2)
        Dim aLow As Double = A(1)
        Dim aHigh As Double = A(2)

        Dim fCut As Double = F(1) ' frecuencia de corte en el filtro pasa bajos constituyente
        Try
            ' salgo si no hay N
            N = -1
            ' Band types need a typed order from 1 to 10 and all four values nonzero. A non-number
            ' in tbN throws and ends in the catch that returns False.
            If S >= 2 OrElse S = -3 Then
                N = Integer.Parse(tbN.Text)
                If N < 1 OrElse N > 10 Then
                    Return False
                End If
                If flow * fhigh = 0 OrElse aLow * aHigh = 0 Then
                    Return False
                End If
            Else
                ' Same order computation as in tb_F_db_TextChanged, and it writes the result back
                ' to tbN.
                If A(1) * A(2) > 0 AndAlso F(1) * F(2) > 0 Then
                    ' puedo calcular N
                    N = (10 ^ (A(1) / 10) - 1) / (10 ^ (A(2) / 10) - 1)
                    N = 0.5 * Log(N) / Log(F(1) / F(2))
                    Dim au As Integer = Floor(Abs(N))
                    If au <> N Then
                        N = 1 + au
                    End If
                    If N >= 1 Then
                        tbN.Text = N.ToString
                    Else
                        tbN.Text = ""
                    End If
                Else
                    Try
                        ' If tbN is not a number, N stays -1 and the range check below returns
                        ' False.
                        N = Integer.Parse(tbN.Text, us)
                    Catch ex As Exception

                    End Try
                End If

            End If

            Dim x As Integer = 0
            ' pt is the drawing cursor; every element below is placed at it and it moves right by
            ' Windipoles.ln per slot.
            Dim pt As Point = Windipoles.desplazarRLC_src(0, 0)
            Dim ptFin As New Point(0, 0)
            Dim rlc As C_RLC

            ' si está vacío, no desplazo las cargas.
            If Not Windipoles.hay_RLC_nuevos() Then
                ' cojo el desplazamiento de las cargas
                ptFin = Windipoles.desplazarRLC_load(0, 0)
                ptFin.X -= pt.X
            End If

            pt = Windipoles.desplazarRLC_load(x - ptFin.X, 0) ' para dejar libre un hueco a la izquierda
            Dim arPt() As Point = {New Point(pt.X, pt.Y), New Point(0, 0)}

            ' This is the first range check for low and high pass orders.
            If N > 10 OrElse N < 1 Then
                Return False
            End If

            ' steps
            Dim iDir As Integer = IIf(A(2) > A(1), 1, 2)

            ' el step 3 es aHigh < aLow, pero da preferencia a fHigh
            Dim iStep As Integer = Array.IndexOf(A, 3.0)
            Dim fc As Double
            ' compruebo si es pasabanda o no
            If S >= 2 OrElse S = -3 Then
                ' para filtros pasabanda escojo fHigh como fc ya que es el valor que he introducido en la interfaz
                fc = fhigh
            Else
                ' para filtros pasa bajos o pasa altos la fc la calculo
                If iStep > -1 Then
                    ' aHigh == aLow
                    fc = F(iStep)
                Else
                    ' Example: A(2) 20 dB at 2 MHz with N 4 gives 2e6 / 99^0.125 ≈ 1.126 MHz.
                    fc = F(iDir) / (10 ^ (0.1 * A(iDir)) - 1) ^ (0.5 / N)
                End If
            End If

            Dim dirY As Integer
            ' dirY picks whether the first element is an inductor and flips for each element.
            If chkSeries.Checked Then
                dirY = 1
            Else
                dirY = -1
            End If

            Dim s_LP As String = "LOW "
            Dim s_HP As String = "PASS"

            If S < 0 Then
                s_LP = "HIGH "
            End If
            If Q <> 0 Then
                s_LP = "BAND"
            End If
            If (Q And (S < 0)) Then
                s_HP = "STOP"
            End If

            ' In shunt mode a horizontal connector goes first, and the cursor moves one slot
            ' right.
            If chkShunt.Checked Then
                ' añado conector negativo
                rlc = Windipoles.nouRLC(arPt, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
                arPt = {New Point(pt.X + Windipoles.ln, pt.Y), New Point(0, 0)}
                pt.X = pt.X + Windipoles.ln
            End If

            Windipoles.desplazarRLC_load(Windipoles.ln, 0)

            ' Indices 1 to N are used. arResonance has one extra slot, N + 1, because in low and
            ' high pass each element also fills the panel after it.
            Dim vOld(CInt(N)) As Double
            Dim arResonance((N + 1)) As C_Resonance_Panel
            Dim fr(CInt(N)) As Double

            Dim _dirY As Integer = dirY
            Dim i As Integer
            ' añado la parte izquierda del circuito
            For i = 1 To N
                Dim value As Double
                ' busco el valor dependiendo del filtro
                If S > 0 Then
                    ' Low pass and band pass divide the prototype value by 2π·fc.
                    value = tbl(N - 1)(i - 1) / (2 * PI * fc)
                Else
                    ' High pass and stop band invert the prototype value, which swaps L and C roles.
                    value = 1 / (tbl(N - 1)(i - 1) * 2 * PI * fc)
                End If

                ' When S·dirY > 0 the element is an inductor in henries (×R); otherwise it is a
                ' capacitor in farads (÷R). Example: low pass, series, N 3, fc 1 MHz, R 50 gives
                ' L1 = 1·50/(2π·1e6) ≈ 7.96e-6 and C2 = 2/(2π·1e6·50) ≈ 6.37e-9.
                If S * dirY > 0 Then
                    value *= R
                Else
                    value /= R
                End If

                vOld(i) = value ' actualizo valor
                If i > 0 Then
                    Dim pantFr As New Point(0, 0)
                    arResonance(i) = New C_Resonance_Panel(pantFr)
                    If i > 1 OrElse S >= 2 Then
                    End If
                End If
                ' Flipping dirY makes L and C alternate along the ladder.
                dirY = -dirY
            Next

            ' After the loop i is N + 1, so the spare panel slot is filled too.
            arResonance(i) = New C_Resonance_Panel(New Point(0, 0))

            dirY = _dirY
            ' Geometric mean of F Low and F High in band modes; it is the resonance frequency of
            ' each companion pair.
            Dim Wo As Double = Sqrt(aHigh * aLow)
            For i = 1 To N
                Dim value As Double = vOld(i)
                Dim count As Integer
                count = CInt(Log10(value))
                Dim s_pref As String = ""
                ' The companion 1/(oxp2·value) is chosen so that value·companion·(2π·Wo)² = 1,
                ' which makes each pair resonate at Wo.
                Dim oxp2 As Double = (2 * PI * Wo) ^ 2

                ' 1 selects an inductor in add_LC and 0 a capacitor; the companion uses 1 - i_LP,
                ' so it is always the other type.
                Dim i_LP As Integer = IIf(S * dirY > 0, 1, 0)

                ' añado el grafico dependiendo si es pasabanda o no
                If chkShunt.Checked Then
                    If i Mod 2 Then
                        rlc = add_LC(i_LP, pt, value, False)
                        ' Stop band adds its own ground under the companion instead.
                        If S <> -3 Then
                            addGround(pt)
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        End If
                        ' Band pass puts the companion vertically at the next slot with its own
                        ' ground, which forms a parallel tank to ground.
                        If S = 2 Then
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), False)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            addGround(pt)
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        ElseIf S = -3 Then
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            pt.Y += Windipoles.ln
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), False)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            addGround(pt)
                            pt.Y -= Windipoles.ln
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        Else
                            ' Low and high pass have no companion. The element's ID fills one slot
                            ' of both its own panel and the next one, so panel i pairs element i-1
                            ' with element i.
                            arResonance(i + 1).id_RLC(i_LP) = rlc.ID
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                        End If
                    Else
                        ' Band pass puts a connector, the element and the companion in a row, so
                        ' the pair sits in series in the line.
                        If S = 2 Then
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        End If
                        rlc = add_LC(i_LP, pt, value, True)
                        If S = 2 Then
                            pt.X += Windipoles.ln
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), True)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            pt.X += Windipoles.ln
                        ElseIf S = -3 Then
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            addVerticalConnector(pt)
                            pt.Y += Windipoles.ln
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), True)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            pt.X += Windipoles.ln
                            pt.Y -= Windipoles.ln
                            addVerticalConnector(pt)
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        Else
                            pt.X = pt.X + Windipoles.ln
                            arResonance(i + 1).id_RLC(i_LP) = rlc.ID
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                        End If
                    End If
                Else
                    ' Series mode: odd elements lie in the series line, mirroring the shunt mode
                    ' branches above.
                    If i Mod 2 Then
                        If S = 2 Then
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        End If
                        rlc = add_LC(i_LP, pt, value, True)
                        If S = 2 Then
                            pt.X += Windipoles.ln
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), True)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            pt.X += Windipoles.ln
                        ElseIf S = -3 Then
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            addVerticalConnector(pt)
                            pt.Y += Windipoles.ln
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), True)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            pt.X += Windipoles.ln
                            pt.Y -= Windipoles.ln
                            addVerticalConnector(pt)
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        Else
                            pt.X = pt.X + Windipoles.ln
                            arResonance(i + 1).id_RLC(i_LP) = rlc.ID
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                        End If
                    Else
                        ' Even elements go vertically to ground, as the odd ones do in shunt mode.
                        rlc = add_LC(i_LP, pt, value, False)
                        If S <> -3 Then
                            addGround(pt)
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        End If
                        If S = 2 Then
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), False)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            addGround(pt)
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        ElseIf S = -3 Then
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            pt.Y += Windipoles.ln
                            rlc = add_LC(1 - i_LP, pt, 1 / (oxp2 * value), False)
                            arResonance(i).id_RLC(1 - i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                            addGround(pt)
                            pt.Y -= Windipoles.ln
                            addConnector(pt)
                            pt.X += Windipoles.ln
                        Else
                            arResonance(i + 1).id_RLC(i_LP) = rlc.ID
                            arResonance(i).id_RLC(i_LP) = rlc.ID
                            arResonance(i).Location = New Point(pt.X, pt.Y + Windipoles.ln)
                        End If
                    End If
                End If
                dirY = -dirY
            Next

            ' New panels are appended after the existing ones of the current circuit.
            Dim [iF] As Integer = Windipoles.vFr(Windipoles.curCirc).Length
            For i = 0 To arResonance.Length - 1
                If arResonance(i) IsNot Nothing Then
                    ' Only panels in which neither ID slot holds -1 are registered. In low and
                    ' high pass, the first and the spare panel each get only one ID.
                    If Array.IndexOf(arResonance(i).id_RLC, CType(-1, Int64)) = -1 Then
                        ' ya cumple con todos los RLC
                        Try
                            ' Panels are nudged from the position recorded at their element; the
                            ' stop band layout uses its own offset.
                            If S <> -3 Then
                                arResonance(i).Location =
                                    New Point(arResonance(i).Location.X - Windipoles.ln + 4, arResonance(i).Location.Y)
                            Else
                                arResonance(i).Location =
                                    New Point(arResonance(i).Location.X + 4, arResonance(i).Location.Y)
                            End If
                            arResonance(i).dblClick(False, Nothing)
                            ' The array grows by one slot for each panel added.
                            ReDim Preserve Windipoles.vFr(Windipoles.curCirc)([iF])
                            Windipoles.vFr(Windipoles.curCirc)([iF]) = arResonance(i)
                            [iF] += 1
                        Catch ex As Exception

                        End Try
                    End If
                End If
            Next

            ' deselecciono todos los botones creados
            C_Pt.recrearC_Pt()
            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))

            Dim py As Point
            py = Windipoles.desplazarRLC_load(0, 0)
            ' Shifts the loads by the gap between the cursor and the point just returned.
            Windipoles.desplazarRLC_load(pt.X - py.X, 0)

            ' Añado la etiquieta
            Dim etiq As String = ""
            ' The label records topology, type and the raw F1 and F2 texts; band types show F2 as
            ' w.
            etiq += "Butterworth " + IIf(chkSeries.Checked, "Series", "Shunt") + vbNewLine
            If rbLP.Checked Then
                etiq += "Low Pass"
            ElseIf rbHP.Checked Then
                etiq += "High Pass"
            ElseIf rbPB.Checked Then
                etiq += "Band Pass"
            Else
                etiq += "Stop Band"
            End If
            etiq += vbNewLine

            If rbLP.Checked Then
                etiq += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbHP.Checked Then
                etiq += String.Format("F1={0} F2={1}", tbF1.Text, tbF2.Text)
            ElseIf rbPB.Checked Then
                etiq += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            Else
                etiq += String.Format("F1={0} w={1}", tbF1.Text, tbF2.Text)
            End If

            etiq += vbNewLine

            Dim lb As C_Label
            lb = New C_Label(Windipoles.panel1, etiq, C_Font.fntDefecto)
            ' py was read before the loads moved, so the label sits two slots below that earlier
            ' point.
            lb.Location = py + New Size(0, 2 * Windipoles.ln)

            ' añado la etiqueta al circuito
            Dim i1 As Integer = Windipoles.vLb(Windipoles.curCirc).Length
            ReDim Preserve Windipoles.vLb(Windipoles.curCirc)(i1)
            Windipoles.vLb(Windipoles.curCirc)(i1) = lb

            C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))

        Catch ex As Exception
            Dim e1 As String = ex.ToString
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Writes a frequency in Hz with the largest unit of GHz, MHz or KHz, rounded to two decimals.
    ''' Writing a box raises TextChanged, which calls back into get_F_low_High and here; the static
    ''' nolap flag stops that recursion.
    ''' </summary>
    Sub setFr(ByVal item As TextBox, ByVal value As Double)
        Static nolap As Boolean
        If nolap Then Exit Sub
        nolap = True

        Try
            Dim v_aux As Double = value
            Dim txt As String = ""
            ' Example: 6850000 becomes "6.85 MHz". Values below 1000 get no unit, which getData
            ' reads as Hz.
            If v_aux >= 1000000000 Then
                v_aux /= 1000000000
                txt = "GHz"
            ElseIf v_aux >= 1000000 Then
                v_aux /= 1000000
                txt = "MHz"
            ElseIf v_aux >= 1000 Then
                v_aux /= 1000
                txt = "KHz"
            End If
            With item
                .Text = Math.Round(v_aux, 2).ToString(us) + " " + txt
            End With
        Catch ex As Exception

        Finally
            nolap = False
        End Try
    End Sub

    ''' <summary>
    ''' Treats F(1) as center and F(2) as bandwidth. Example: 7 MHz and 0.3 MHz write 6.85 MHz and
    ''' 7.15 MHz to tbdB1 and tbdB2.
    ''' </summary>
    Function get_F_low_High() As Boolean
        Dim Fc As Double = F(1)
        Dim BW As Double = F(2)
        If Fc * BW <> 0 Then
            ' Sabemos que F(2) = bandwidth, calculamos ahora fLow y fHigh
            Dim fLow As Double = Fc - BW / 2
            Dim fHigh As Double = Fc + BW / 2
            setFr(tbdB1, fLow)
            setFr(tbdB2, fHigh)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' When the product of fLow and fHigh is nonzero, this writes their midpoint and absolute
    ''' difference into tbF1 and tbF2 through setFr and returns True; otherwise it returns False.
    ''' </summary>
    Function get_Fc_BW() As Boolean
        Dim Fc As Double = F(1)
        Dim BW As Double = F(2)

        Dim fLow As Double
        Dim fHigh As Double

        If fLow * fHigh <> 0 Then
            Fc = (fLow + fHigh) / 2
            BW = Abs(fHigh - fLow)
            setFr(tbF1, Fc)
            setFr(tbF2, BW)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Band pass and stop band go through the same builder, which branches on S.
    ''' </summary>
    Public Function Add_PassBand_Butterworth() As Boolean
        Return AddButterworth()
    End Function

    ''' <summary>
    ''' Index 1 makes an inductor and any other index a capacitor. The value is multiplied by 1e9
    ''' for inductors and 1e12 for capacitors and rounded to one decimal, so a value of 6.37e-9
    ''' becomes 6370.
    ''' </summary>
    Public Function add_LC(ByVal index As Integer, ByRef pos As Point, ByVal value As Double, ByVal bHoriz As Boolean) As C_RLC
        Dim rlc As C_RLC
        Dim arPt() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        If index = 1 Then
            rlc = Windipoles.nouRLC(arPt, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            rlc.value = Math.Round(value * 1000000000.0, 1)
        Else
            rlc = Windipoles.nouRLC(arPt, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            rlc.value = Math.Round(value * 1000000000000.0, 1)
        End If
        Return rlc
    End Function

    ''' <summary>
    ''' Horizontal connector at pos; pos is not changed.
    ''' </summary>
    Public Sub addConnector(ByRef pos As Point)
        Dim arPt() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(arPt, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
    End Sub

    ''' <summary>
    ''' Same as addConnector but vertical, for stepping between the line and the lower row.
    ''' </summary>
    Public Sub addVerticalConnector(ByRef pos As Point)
        Dim arPt() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(arPt, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub

    ''' <summary>
    ''' The ground goes one slot below pos, under the vertical element placed there.
    ''' </summary>
    Public Sub addGround(ByRef pos As Point)
        Dim arPt() As Point = {New Point(pos.X, pos.Y + Windipoles.ln), New Point(0, 0)}
        Windipoles.nouRLC(arPt, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub
End Class
End Namespace
