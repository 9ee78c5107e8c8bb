' Computes a two-element L/C impedance-matching network for the selected circuit at a frequency
' typed by the user, and inserts it into the schematic. Calculate solves the circuit's linear
' equations at that frequency in getMatchingImpedance to get the source, load, input and output
' impedances. It then picks the series/shunt order and the L and C values and leaves them in the
' dialog's fields, setting bMatchOK. Apply or OK then calls DoApply, which reads those fields,
' adds the parts, ground and connectors, and saves a " Z match" state; a second pass rescales L
' and C from the loss peak measured after drawing. The history index captured when the dialog is
' shown (iniHist) is restored before every recalculation, reapply or cancel, so the circuit goes
' back to the state it had when the dialog opened.
Imports System.Numerics
Imports System.Text.RegularExpressions

Namespace WinDipoles
Partial Public Class dlg_Match
    Public wd As Windipoles
    Private btnAdd(-1) As Button
    Private iBtn As Integer = 0
    Private posBtnAdd As Point
    ''' <summary>
    ''' Cleared at the start of every matching calculation and set by Escape in the frequency box.
    ''' </summary>
    Private bStop As Boolean = False

    ''' <summary>
    ''' C and L hold the computed matching capacitance in farads and inductance in henries; Fr is
    ''' the frequency read by getFr2 for the last circuit calculated.
    ''' </summary>
    Private C, Cb, L, Fr As Double
    ''' <summary>
    ''' Reciprocals of C and L, set only when a calculation succeeds.
    ''' </summary>
    Private AdmittP, AdmittS As Double
    Private bModifEpsilon As Boolean = True
    ''' <summary>
    ''' True once a network has been applied; a later Calculate, Apply or Cancel first returns the
    ''' history to iniHist.
    ''' </summary>
    Public bDone As Boolean = False
    Private bInit As Boolean = False

    Private iniHist As Integer      'How many items were in the historial at the beginning
    ''' <summary>
    ''' Set only at the end of a successful getMatchingImpedance; Apply refuses to run while it is
    ''' False, and DoApply clears it after a successful apply, so each apply needs a fresh
    ''' Calculate.
    ''' </summary>
    Private bMatchOK As Boolean = False

    ''' <summary>
    ''' Impedances captured by getMatchingImpedance at the match frequency; Apply reads Zload and
    ''' Zout, or Zin and Zsource when the load side is not selected.
    ''' </summary>
    Dim Zout As ComplexOld, Zload As ComplexOld, Zsource As ComplexOld
    Dim Zin As ComplexOld
    Dim Esrc As ComplexOld

    Dim agregarAlPrincipio As Boolean = False
    ''' <summary>
    ''' Set when the load side is selected and LC_load has a nonzero value; Ladd or Cadd is the
    ''' inductance or capacitance whose reactance at the frequency has that magnitude.
    ''' </summary>
    Dim agregarL As Boolean = False, Ladd As Double = 0
    Dim agregarC As Boolean = False, Cadd As Double = 0
    Dim iCurCircuit As Integer = -1
    ''' <summary>
    ''' The en-US culture makes frequencies and component values print and parse with "." as the
    ''' decimal separator, whatever the user's locale.
    ''' </summary>
    Private Shared us As System.Globalization.CultureInfo = _
        New System.Globalization.CultureInfo("en-US", False)
    ''' <summary>
    ''' Set by getMatchingImpedance; it makes Apply measure the loss peak after drawing and makes
    ''' DoApply run a second, rescaled pass.
    ''' </summary>
    Dim bRevisarMatch As Boolean = False
    ''' <summary>
    ''' Ratio of the frequency of maximum loss found after drawing to the requested Fr; DoApply
    ''' multiplies both C and L by it.
    ''' </summary>
    Dim multiplier As Double = 1

    ''' <summary>
    ''' Applies the last calculated match and returns True on success; it needs a prior successful
    ''' Calculate, because Apply checks bMatchOK.
    ''' </summary>
    Public Function DoApply() As Boolean
        DoApply = False
        Dim i As Integer

        If bDone Then 'If a previous circuit (from a previous match attempt) is present, delete them.
            i = iniHist
            Windipoles.BLSelIndex = i
            bDone = False
        End If
        If Apply() Then
            'Resume current state
            Dim str As String = Windipoles.aStrCircuito()
            ' The circuit is serialised, the history pointer is put back to iniHist and the string
            ' is parsed again, so the result is saved as one " Z match" state above the original.
            Windipoles.BLSelIndex = iniHist
            Windipoles.parseCircuitoDsp(str)
            Windipoles.state(Windipoles.curCirc).guardaEstado(" Z match", False)

            If bRevisarMatch Then
                'Para revisar las perdidas de disip y rad en el punto de frec correcta, va a haber que redisenar los Resonators y RCL
                Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)    'Historial
                i = iniHist
                Windipoles.BLSelIndex = i
                ' Cleared before the second Apply so that pass skips the loss measurement and
                ' leaves multiplier unchanged.
                bRevisarMatch = False
                ' Scaling both C and L by k divides an LC resonance 1/(2π√(LC)) by k. If the drawn
                ' network peaks at 110 MHz for Fr = 100 MHz, multiplier is 1.1 and the peak moves
                ' back to 100 MHz.
                C *= multiplier
                L *= multiplier

                Apply()

                str = Windipoles.aStrCircuito()
                Windipoles.BLSelIndex = iniHist
                Windipoles.parseCircuitoDsp(str)
                Windipoles.state(Windipoles.curCirc).guardaEstado(" Z match", False)
                ' tbResult ends with the C line, the L line, and an empty element after the final
                ' vbCrLf, hence the -3 and -2 indices.
                Dim vItems As String() = Split(Me.tbResult.Text, vbCrLf)
                vItems(vItems.Length - 3) = "C = " & C.ToString(us) & " F"
                vItems(vItems.Length - 2) = "L = " & L.ToString(us) & " H"
                Me.tbResult.Text = Join(vItems, vbCrLf)
            End If

            bDone = True
            DoApply = True
            OK_Button.Enabled = True
            ' Cleared so that another Apply requires a new Calculate.
            bMatchOK = False

        Else
            ' On failure the history goes back to iniHist, dropping any partly added parts.
            Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)    'Borrar circuitos Match fallidos
            i = iniHist
            Windipoles.BLSelIndex = i
            bDone = False
        End If
        ' The main view is redrawn whether the apply succeeded or not.
        Windipoles.wd.DSP()
    End Function

    ''' <summary>
    ''' Closes with OK only once a match is applied, applying it first if Apply was not pressed; if
    ''' that apply fails the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim bCloseForm As Boolean = False
        If Not bDone Then
            If DoApply() Then bCloseForm = True
        Else
            bCloseForm = True
        End If
        If bCloseForm Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        DoApply()
    End Sub

    ''' <summary>
    ''' If a match was applied, rolls the circuit back to the history entry recorded when the dialog
    ''' opened, then closes with Cancel.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Dim i As Integer
        If bDone Then
            Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)    'Historial
            i = iniHist
            Windipoles.BLSelIndex = i
            bDone = False
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    '==============================================================================
    Private Sub btnCalculate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCalculate.Click
        ' Recalculates the match for the current circuit and for each circuit whose iOverlap entry
        ' against it is positive, making each one the current circuit in turn; the first failed
        ' match restores curCirc and stops the loop.
        Try
            Dim i As Integer
            If bDone Then
                'Resume previous state
                Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)    'Historial
                i = iniHist
                Windipoles.BLSelIndex = i
                bDone = False
            End If
            Dim Z0 As ComplexOld    'Not used
            Dim iCirc As Integer
            Dim curCirc0 As Integer = Windipoles.curCirc
            Dim first As Boolean = False
            Dim pu As Pen, pw As Pen
            Dim complex_signal_1 As Double = 0


            tbResult.Text = ""
            For iCirc = 0 To Windipoles.oA.Length - 1
                If iCirc >= Windipoles.iOverlap.Length Then Exit For
                i = Windipoles.iOverlap(curCirc0)(iCirc)
                ' The current circuit always qualifies; red/green pens mark it and blue/pink mark
                ' the overlapping ones.
                If i > 0 OrElse iCirc = curCirc0 Then
                    i = iCirc
                    If iCirc = curCirc0 Then
                        pu = Pens.Red
                        pw = Pens.Green
                    Else
                        pu = Pens.RoyalBlue
                        pw = Pens.Pink
                    End If
                    ' vExtras below is indexed through curCirc, so curCirc is switched to each
                    ' circuit and restored on every exit path.
                    Windipoles.curCirc = iCirc

                    '==============================================================================
                    With (Windipoles.oA(i))
                        Dim alldone As Boolean = False
                        Dim alloweditoff As Boolean = False
                        Dim posVLd As Integer = -1
                        ' Rebuilds the circuit's equation system before it is solved at the match
                        ' frequency.
                        .EstablishEquations(alldone, alloweditoff, posVLd, 0)

                        '==============================================================================
                        Fr = getFr2(tbMatchFr)

                        'Store it at vExtras(i).MatchFr
                        Windipoles.vExtras(Windipoles.curCirc).MatchFr = Fr

                        iCurCircuit = i
                        Z0 = getMatchingImpedance(Windipoles.oA(i), Fr)
                        ' A failed match restores the current circuit and abandons the remaining
                        ' circuits, leaving tbResult as cleared above.
                        If bMatchOK = False Then Windipoles.curCirc = curCirc0 : Exit Sub

                    End With
                End If

            Next
            Windipoles.curCirc = curCirc0
            Me.btnApply.Focus()
        Catch ex As Exception
            ' Exceptions are caught with no message and no log entry.
            Dim s As String = ex.ToString
        End Try
    End Sub

    '==============================================================================
    Function CalcularAdaptacionRedEnL(Rsrc As Double, Rload As Double, freq As Double,
                                      ByRef L_nH As Double, ByRef C_pF As Double) As Boolean
        ' Designs an L network that turns Rload into Rsrc: a shunt capacitor across Rload, then a
        ' series inductor, with Q = √|Rload/Rsrc − 1|, Xc = Rload/Q and XL = Q·Rsrc. It then
        ' checks the result by computing the input impedance. The values written to L_nH and C_pF
        ' are in henries and farads.
        CalcularAdaptacionRedEnL = False
        ' Non-positive input returns False and leaves L_nH and C_pF untouched.
        If Rsrc <= 0 Or Rload <= 0 Or freq <= 0 Then Return False
        Dim omega As Double = 2 * Math.PI * freq
        ' For Rsrc = 50 and Rload = 200: Q = √3 ≈ 1.732, XL = 86.6 Ω and Xc = 115.5 Ω; Rload in
        ' parallel with C gives 50 − j86.6 Ω, and adding j86.6 gives 50 Ω, so the check passes.
        Dim Q As Double = Math.Sqrt(Math.Abs(Rload / Rsrc - 1))
        Dim Req As Double
        Req = Q * Rsrc
        Dim Xc As Double
        Xc = Rload / Q

        Dim C_F As Double = 1.0 / (omega * Xc)
        Dim L_H As Double = Req / omega

        Dim Zc As New Complex(0, -1.0 / (omega * C_F))
        Dim Zp As Complex = 1 / (1 / New Complex(Rload, 0) + 1 / Zc)
        Dim Zl As New Complex(0, omega * L_H)
        Dim Zin As Complex = Zp + Zl

        Dim bImpedanciaOK As Boolean = False

        ' Passes only when Zin is within 1e-6 Ω of real and within 1 mΩ of Rsrc. With Rload below
        ' Rsrc this topology misses (Rsrc = 200, Rload = 50 gives about 28.6 + j148 Ω), so the
        ' caller retries with the arguments swapped.
        If Math.Abs(Zin.Imaginary) > 1.0E-06 OrElse Math.Abs(Zin.Real - Rsrc) > 0.001 Then
        Else
            bImpedanciaOK = True
        End If
        ' The values are returned even when the check fails.
        L_nH = L_H
        C_pF = C_F

        Return bImpedanciaOK
    End Function


    Public Function getMatchingImpedance(oA As C_Analyse, fr As Double) As ComplexOld
        ' Solves the circuit at fr in three setups: as it is, with EstablishEquations(True, False)
        ' and with (False, True). These give the source and load impedances, the input impedance
        ' seen by the source and the output impedance Zo, and then an L/C match is sized between
        ' the real parts of Zsrc and Zload. Results go to the dialog fields, tbResult and
        ' bMatchOK; the return value stays Nothing.
        getMatchingImpedance = Nothing
        Dim Fmin As Double
        Dim gain As Double, retLossDb As Double
        Dim Zsrc_max As ComplexOld

        Dim oA_aux As C_Analyse = New C_Analyse()
        Dim oAcj As C_Analyse = New C_Analyse()
        Dim t1 As TimeSpan = New TimeSpan(Now.Ticks)

        Try
            bMatchOK = False
            bStop = False

            Dim posVLd As Integer
            posVLd = (oA.selRet.nomVLd)

            ' The load-node voltage of this auxiliary solve, divided by oAcj's short-circuit
            ' current, gives Zo below.
            oA_aux.EstablishEquations(True, False, posVLd, 0)

            Dim posVLdCj As Integer
            posVLdCj = (oA.selRet.nomVLd)
            oAcj.EstablishEquations(False, True, posVLdCj, 0)
            ' oAcj's load-node entry is overwritten with the value used for oA_aux.
            oAcj.selRet.nomVLd = posVLd

            Dim SL As New C_SistEcsLineales(oA.selRet.nomVars, oA.selRet.A, oA.selRet.b)
            Dim SLaux As New C_SistEcsLineales(oA_aux.selRet.nomVars, oA_aux.selRet.A, oA_aux.selRet.b)
            Dim SLaux2 As New C_SistEcsLineales(oAcj.selRet.nomVars, oAcj.selRet.A, oAcj.selRet.b)
            Dim ret As New C_SEL_ret
            ret.nomVars = oA.selRet.nomVars
            ret.nomVLd = oA.selRet.nomVLd
            ret.nomVSrc = oA.selRet.nomVSrc
            Dim ret_aux As New C_SEL_ret
            ret_aux.nomVars = oA_aux.selRet.nomVars
            ret_aux.nomVLd = oA_aux.selRet.nomVLd
            ret_aux.nomVSrc = oA_aux.selRet.nomVSrc
            Dim retcj As New C_SEL_ret
            retcj.nomVars = oAcj.selRet.nomVars
            retcj.nomVLd = oAcj.selRet.nomVLd
            retcj.nomVSrc = oAcj.selRet.nomVSrc

            Dim FrFound As Double = 0
            Dim maxFr As Double = 0
            Dim bReturn As Boolean = False

            Dim fr2 As Double = fr
            Fmin = fr2
            Dim w As New ComplexOld(2 * Math.PI * Fmin, 0)

            ' All three systems are solved at the same frequency (Fmin = fr) before any impedance
            ' is read from them.
            SL.GaussPivotTotalCjoMates6(Fmin, ret)
            oA.oAsr = ret
            SLaux.GaussPivotTotalCjoMates6(Fmin, ret_aux)
            SLaux2.GaussPivotTotalCjoMates6(Fmin, retcj)
            oA.oAsr = ret
            Dim indVarVLdAux As Integer = Array.IndexOf(ret_aux.nomVars, ret_aux.nomVLd)
            Dim indVarVLd As Integer = Array.IndexOf(ret.nomVars, ret.nomVLd)
            Dim indVarVSrc As Integer = Array.IndexOf(ret.nomVars, ret.nomVSrc)
            Dim indVarVLdcj As Integer = Array.IndexOf(retcj.nomVars, retcj.nomVLd)
            Dim posAux As Integer = ret_aux.posVLd

            oA.get_Z_src2(ret, Fmin, True)
            oA.get_Z_load2(ret, Fmin)
            oA.get_I_Src(ret)
            Dim V As ComplexOld = ret.valsCjo(indVarVSrc)
            Dim Zin As ComplexOld

            ' The source-node voltage is negated before dividing by the source current; a zero
            ' current gives V scaled by 1e6 instead of a division by zero.
            V.Re *= -1
            V.Im *= -1
            If oA.I_src.esCero() Then
                Zin = New ComplexOld(V.Re * 1000000, V.Im * 1000000)
            Else
                Zin = V / oA.I_src
            End If

            Try
            Catch ex As Exception
                bReturn = True
            End Try

            Dim idVLcj As Integer = oAcj.get_I_out_ShortCut(retcj, Fmin)
            Dim indVar_VSrc_Cj As Integer = Array.IndexOf(ret.nomVars, idVLcj)
            Dim Zsrc As ComplexOld = oA.Z_src
            Dim ZLc As ComplexOld = oA.Z_Ld
            Dim Zo As ComplexOld

            ' Otherwise Zo is the auxiliary load voltage divided by the short-circuit current.
            If oAcj.I_out_ShortCut.opNorm = 0 Then    'Circuit does not contain Src
                Zo = oA.Z_src
                oA.Z_src = Zsrc
            Else
                Zo = (ret_aux.valsCjo(indVarVLdAux) / oAcj.I_out_ShortCut)
                Zsrc = oA.Z_src
            End If

            If False Then
            Else
                Dim Zgain As ComplexOld
                Dim Pw As Double
                Dim Gamma As ComplexOld
                Dim GammaMod As Double
                ' The gain is twice the load-voltage magnitude when GainType starts with "V";
                ' otherwise it is the load power 0.5·|V²/ZL| divided by 1/(8·|Zsrc|).
                If CStr(Windipoles.GainType(0)) = "V" Then
                    Zgain = (Zsrc + ZLc) / ZLc
                    gain = 2 * ret.valsCjo(indVarVLd).opModulo
                    If gain > 1 Then gain = gain
                Else
                    Pw = 0.5 * (ret.valsCjo(indVarVLd) * ret.valsCjo(indVarVLd) / ZLc).opModulo
                    gain = Math.Abs(Pw / (1 / (8 * Zsrc.opModulo)))
                End If
                ' Γ = (Zo − ZL)/(Zo + ZL), with a zero denominator treated as |Γ| = 1e-6. Return
                ' loss is −20·|log10|Γ|| dB, floored at −120 dB; for example |Γ| = 0.1 gives −20
                ' dB.
                Gamma = Zo + ZLc
                If Gamma.esCero() Then
                    GammaMod = 0.000001
                Else
                    Gamma = (Zo - ZLc) / Gamma
                    GammaMod = Gamma.opModulo
                End If
                retLossDb = -20 * Math.Abs(Math.Log10(GammaMod))
                If retLossDb < -120 Then retLossDb = -120
            End If

            Dim st As String
            st = ""
            st += vbCrLf
            st += "Zsrc = " & oA.Z_src.aStrJ(True) & vbCrLf
            st += "Zload= " & oA.Z_Ld.aStrJ(True) & vbCrLf

            Dim Zoutc As New ComplexOld(-Zo)
            Zoutc.opChgSgn()
            Me.Zout = Zoutc
            Me.Zsource = oA.Z_src
            Me.Zload = oA.Z_Ld
            Me.Zin = Zin
            Me.Esrc = oAcj.I_out_ShortCut * Me.Zout
            Dim success As Boolean = True

            Dim maxZ1 As Double
            Dim Qinv As Double, ReqOhm As Double

            ' With the load side selected, a positive LC_load value gives Cadd = 1/(2π·fr·value)
            ' and a negative one gives Ladd = −value/(2π·fr); for example, value = 100 at 1 MHz
            ' gives Cadd ≈ 1.59 nF.
            If Windipoles.LC_load IsNot Nothing Then
                Dim valor As Double = Windipoles.LC_load.value
                If valor <> 0 Then
                    If rbLoad.Checked Then
                        If valor > 0 Then
                            Me.agregarC = True
                            Cadd = 1 / (2 * Math.PI * fr * valor)
                        Else
                            Me.agregarL = True
                            Ladd = -valor / (2 * Math.PI * fr)
                        End If
                    End If
                End If
            End If
            Dim bRetry As Boolean = True
            'Parse Fr
            Dim Fr2a As Double = 1
            Dim reg As Match
            ' The first G, M or K anywhere in the upper-cased text sets the multiplier, so "2.4
            ' GHz" gives 1e9.
            reg = Regex.Match(tbMatchFr.Text.ToUpper, "[GMK]")
            If reg.Success Then
                Select Case reg.Value
                    Case "G" : Fr2a = Fr2a * 1.0E+09
                    Case "M" : Fr2a = Fr2a * 1.0E+06
                    Case "K" : Fr2a = Fr2a * 1.0E+03
                End Select
            End If
            '======
            ' The letters are dropped except an exponent's "e" before its digits, so "2e7" reads as
            ' getFr2 reads it.
            Dim s As String = Regex.Replace(tbMatchFr.Text, "[a-df-zA-DF-Z]|[eE](?![-+]?[0-9])", "")
            Dim d As Double
            Try
                ' Parsed with en-US rules: "2.4 GHz" is stripped to "2.4 ", whose trailing space
                ' is accepted, so Fr2a becomes 2.4e9.
                d = Double.Parse(s, us)
            Catch ex As Exception
                ' A parse failure exits with bMatchOK still False, so btnCalculate_Click stops.
                MsgBox("Invalid frequency")
                Exit Function
            End Try

            Fr2a = Fr2a * d
            '=========

            If oA.Z_Ld.Im <> 0 OrElse Me.Zsource.Im <> 0 Then
                MsgBox("Warning: The source impedance includes a reactive component (imaginary part ≠ 0). Matching accuracy may be affected.")
            End If

            ' maxZ ends up as the larger real part over the smaller one; a load smaller than the
            ' source selects a shunt first element.
            Dim maxZ As Double = oA.Z_Ld.Re / Me.Zsource.Re
            Dim bFstElementLC As Boolean = maxZ < 1
            Dim bHighPasses As Boolean = bFstElementLC AndAlso rbHighPass.Checked
            If maxZ < 1 Then
                maxZ = 1 / maxZ
                rbFstElemSeries.Checked = False
                rbShunt.Checked = True
            Else
                rbFstElemSeries.Checked = True
                rbShunt.Checked = False
            End If
            Dim Gmu_x_sqrBeta As Double
            ' Equal real parts need no network, and the exit leaves bMatchOK False.
            If maxZ = 1 Then
                MsgBox("Already matched")
                Exit Function    'KO
            End If
            ' √(maxZ − 1) is the Q of the L network; 200 Ω against 50 Ω gives √3 ≈ 1.732.
            Gmu_x_sqrBeta = Math.Sqrt(maxZ - 1)

            'C) Calcular Z1 y Z2
            Dim Z1 As Double = oA.Z_Ld.Re / Gmu_x_sqrBeta
            ' These Z1/Z2-based L and C are provisional: with positive resistances,
            ' CalcularAdaptacionRedEnL below overwrites both through its ByRef arguments.
            Dim Z2 As Double = Me.Zsource.Re / Gmu_x_sqrBeta
            'The above formulas hold only if the first element found is a C_divisor or a parallel C&L.
            If rbFstElemSeries.Checked = False Then
                Z1 = oA.Z_Ld.Re / Gmu_x_sqrBeta
                Z2 = Me.Zsource.Re * Gmu_x_sqrBeta
                L = Z2 / (2 * Math.PI * fr2a)
                C = 1 / (Z1 * 2 * Math.PI * fr2a)
            Else

                Z1 = oA.Z_Ld.Re * Gmu_x_sqrBeta
                Z2 = Me.Zsource.Re / Gmu_x_sqrBeta
                L = Z2 / (2 * Math.PI * fr2a)
                C = 1 / (Z1 * 2 * Math.PI * fr2a)
            End If

            bRevisarMatch = True    'Comprobacion. En Windipoles, si bRevisarMatch, se recalculan estos valores
            ' If the check fails because the load is below the source, the second call swaps the
            ' resistances so the shunt capacitor is sized across the larger one. The topology
            ' radio buttons are then set for the filter type chosen.
            If Not CalcularAdaptacionRedEnL(Me.Zsource.Re, oA.Z_Ld.Re, fr2a, L, C) Then
                ' Si falla, probar en sentido inverso, con L en serie y C en paralelo
                CalcularAdaptacionRedEnL(oA.Z_Ld.Re, Me.Zsource.Re, fr2a, L, C)
                If rbHighPass.Checked Then
                    rbFstElemSeries.Checked = True
                    rbFstElemC.Checked = True
                    rbShunt.Checked = False
                    ' For a high pass with the load below the source, the values come from L =
                    ' Rs·Q/ω and C = 1/(ω·RL/Q), and the layout becomes shunt-first with a non-C
                    ' first element.
                    If bHighPasses Then
                        Z2 = Me.Zsource.Re * Gmu_x_sqrBeta
                        Z1 = oA.Z_Ld.Re / Gmu_x_sqrBeta
                        L = Z2 / (2 * Math.PI * fr2a)
                        C = 1 / (Z1 * 2 * Math.PI * fr2a)
                        rbFstElemSeries.Checked = False
                        rbFstElemC.Checked = False
                        bRevisarMatch = True    'Comprobacion. En Windipoles, si bRevisarMatch, se recalculan estos valores
                    End If
                ElseIf rbLowPass.Checked Then
                    rbFstElemC.Checked = True
                    rbFstElemSeries.Checked = False
                Else 'Band pass
                    rbFstElemC.Checked = True
                    rbShunt.Checked = True
                    If rbLowPass.Checked Then rbFstElemC.Checked = False
                End If
            Else
                ' For a high pass with the load not below the source, L = Z1/ω and C = 1/(Z2·ω),
                ' where Z1 = RL/Q and Z2 = Rs·Q, and a series-C-first layout is used.
                If bHighPasses = False AndAlso rbHighPass.Checked Then
                    'Si no funciona pasa alto con L en serie, probar en sentido inverso
                    Z2 = Me.Zsource.Re * Gmu_x_sqrBeta
                    Z1 = oA.Z_Ld.Re / Gmu_x_sqrBeta
                    L = Z1 / (2 * Math.PI * fr2a)
                    C = 1 / (Z2 * 2 * Math.PI * fr2a)
                    rbFstElemSeries.Checked = True
                    rbFstElemC.Checked = True
                ElseIf rbLowPass.Checked Then
                Else
                    rbFstElemSeries.Checked = True
                    rbFstElemC.Checked = True
                    rbShunt.Checked = False
                End If
            End If
            '====================================================================
            st += "C = " & C.ToString(us) & " F" & vbCrLf
            ' The result text ends with the C and L lines, each followed by vbCrLf; DoApply relies
            ' on this layout to rewrite them.
            st += "L = " & L.ToString(us) & " H" & vbCrLf
            Me.AdmittP = 1.0 / C
            Me.AdmittS = 1.0 / L
            ' Reached only after every step above succeeds, so Apply runs only on a complete
            ' result.
            bMatchOK = True
            Me.tbResult.Text = st
        Catch ex As Exception
            ' Any failure is logged and leaves bMatchOK False.
            dlg_Log.logfile(ex, "")
            Dim str As String
            str = ex.ToString
            bMatchOK = False
        End Try
    End Function

    ''' <summary>
    ''' Parses a frequency such as "2.45 GHz", "100k" or "2.4e9" into hertz. Digits and dots at the
    ''' start form the mantissa, a K, M or G anywhere scales it, and the text after an "e" is an
    ''' integer power of ten. Static fc blocks reentrant calls, which return 0.
    ''' </summary>
    Function getFr2(item As TextBox) As Decimal
        '
        'Add "E-3" support at the end in order to support "GHz"
        '
        Static fc As Boolean
        Dim s As String
        Dim v As Decimal = 0
        If fc Then GoTo EndF
        fc = True

        Try
            s = UCase(item.Text)
            ' Any "e" splits the text; the piece after it must parse as an integer, otherwise the
            ' exception leaves v at 0 and 0 is returned.
            Dim vItems As String() = Split(LCase(s), "e")
            Dim iExp As Integer = 0
            If vItems.Length > 1 Then
                iExp = Integer.Parse(vItems(1))
            End If
            ' Empty text also returns 0.
            If Len(s) = 0 Then    ' No se permite un item con texto vacio
                GoTo EndF
            End If
            s = Replace(UCase(s), " ", "")
            Dim i As Integer = 0
            Dim itemDot As Integer = -1
            ' Reads the leading run of digits and dots into an integer mantissa and remembers the
            ' last dot; "2.45GHZ" gives v = 245, i = 4 and itemDot = 1.
            While i < s.Length AndAlso (Not ((s(i) < "0") OrElse (s(i) > "9")) OrElse (s(i) = "."))
                If s(i) = "." Then
                    itemDot = i
                Else
                    v = v * 10 + Decimal.Parse(s(i))
                End If
                i += 1
            End While
            ' Divides by 10 raised to the number of digits after the dot: 245 / 10^((4 − 1) − 1) =
            ' 2.45.
            If itemDot > -1 Then
                v = v / Math.Pow(10, (i - 1) - itemDot)
            End If
            ' Checked in K, M, G order, and the first found wins: 2.45 with G becomes 2.45e9 Hz.
            If InStr(s, "K") Then
                v = v * 1000    'kHz->Hz
            ElseIf InStr(s, "M") Then
                v = v * 1000000.0    'MHz->Hz
            ElseIf InStr(s, "G") Then
                v = v * 1000000000.0    'GHz->Hz
            End If
            'Hasta aqui parsear el multiplicador
            If iExp <> 0 Then
                ' For "2.4e9" the loop stops at E with v = 2.4, and iExp = 9 gives 2.4e9.
                v = v * 10 ^ iExp
            End If
        Catch ex As Exception
        Finally
            ' Releasing the flag in Finally keeps later calls working after an exception.
            fc = False
        End Try
        getFr2 = v
EndF:
    End Function

    '==============================================================================
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    Private Function Apply() As Boolean
        ' Inserts the calculated network into the current circuit's schematic. It makes room
        ' between source and load and adds two L/C parts in the order the topology radio buttons
        ' choose, with a ground and connector under the shunt one. It attaches resonance panels to
        ' the parts and, when bRevisarMatch is set, redraws and measures the loss peak to set
        ' multiplier.
        Apply = False
        Dim rlcShunt As C_RLC, rlcPar As C_RLC
        Dim rlc As C_RLC

        Try
            If bMatchOK = False Then
                MsgBox("First click 'Calculate'")
                Return False
            End If
            Dim pos As Point
            Dim i As Integer, j As Integer

            ' Zero-offset calls read the current positions; unless hay_RLC_nuevos is set, the load
            ' is shifted left by its horizontal distance from the source (300 units for a load at
            ' x = 400 and a source at x = 100).
            pos = Windipoles.desplazarRLC_src(0, 0)

            Dim moveX As Integer = 0    'Space required at the left of the circuit
            Dim posMin As Point = New Point(0, 0)
            If Not Windipoles.hay_RLC_nuevos Then    'If there is a component at position x=0, shift right the input
                posMin = Windipoles.desplazarRLC_load(0, 0)
                posMin.X = posMin.X - pos.X
            End If
            pos = Windipoles.desplazarRLC_load(moveX - posMin.X, 0)

            ' Three resonance panels, indices 0 to 2. The loop makes the first two and grows the
            ' current circuit's vFr by one slot each; the statement after it uses j = 2, the
            ' loop's exit value, for the third.
            Dim vRlx(2) As C_Resonance_Panel '0=series, 1=parallel
            For j = 0 To 1
                Dim ptx As Point = New Point(0, 0)
                vRlx(j) = New C_Resonance_Panel(ptx)
                ReDim Preserve Windipoles.vFr(Windipoles.curCirc)(Windipoles.vFr(Windipoles.curCirc).Length)
            Next
            Dim LC_load_is_earth As Boolean = True
            Dim pt_lc As Point = New Point(0, 0)
            vRlx(j) = New C_Resonance_Panel(pt_lc)

            Dim pointList() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}

            Dim iP As Integer = 0
            ' With the source side selected, everything but the source moves right by 2·ln;
            ' otherwise a connector is placed and the insertion point advances one step.
            If rbSrc.Checked Then
                pos = Windipoles.desplazarRLC_Except_src(Windipoles.ln * 2)
            Else
                'Link input and output loads

                addConnector(pos)
                pos.X += Windipoles.ln
            End If

            Dim tmp As New Polynomial(0)
            Dim sXc As String = "_Xc", sXL As String = "_XL"

            '------------------------------------------------------------------------
            'Compute the matching values
            '   L/C CONNECTED TO THE SOURCE
            '------------------------------------------------------------------------

            Dim R1 As Double = Me.Zload.Re, X1 As Double = Me.Zload.Im
            ' R1/X1 come from Zload and R2/X2 from Zout, or from Zin and Zsource when the load
            ' side is not selected; equal resistances stop the apply.
            Dim R2 As Double = Me.Zout.Re, X2 As Double = Me.Zout.Im
            If rbLoad.Checked = False Then  'Iquierda a derecha
                R1 = Me.Zin.Re : X1 = Me.Zin.Im
                R2 = Me.Zsource.Re : X2 = Me.Zsource.Im
            End If
            Dim Rld As New Polynomial(R1)
            Dim Xld As New Polynomial(X1)
            Dim Rsrc As New Polynomial(R2)
            Dim Xsrc As New Polynomial(X2)
            Dim XsrcC As ComplexOld = Nothing
            Dim Xsrc_selfC As ComplexOld = Nothing
            Dim w As Double = 2 * System.Math.PI * Fr
            If R2 = R1 Then
                MsgBox("Source and load have equal value.")
                Return False
            End If

            Dim i_ As Integer = 0
            ' Each branch places two parts left to right, advancing pos.X by ln per part. Series
            ' parts are horizontal (bHoriz True) and shunt parts vertical, with a ground one ln
            ' below and a connector, and each part's ID goes to the next resonance panel.
            If rbCdivisor.Checked Then 'Cdivisor vs. L vs. C
                If rbFstElemSeries.Checked Then
                    'Cb
                    j = 0
                    rlc = add_LC(j, pos, C, True)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    i_ += 1
                    pos.X += Windipoles.ln
                    j = 0
                    'Ld
                    rlc = add_LC(j, pos, Cb, False)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    'Connect and add mass
                    addGround(pos)
                    addConnector(pos)
                    pos.X += Windipoles.ln

                Else
                    j = 0
                    'Cb
                    rlc = add_LC(j, pos, C, False)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    'Connect and add mass
                    addGround(pos)
                    addConnector(pos)
                    pos.X += Windipoles.ln
                    i_ += 1
                    'Ld
                    If True Then
                        j = 0
                        rlc = add_LC(j, pos, Cb, True)
                        vRlx(i_).id_RLC(j) = rlc.ID
                        vRlx(i_).Location = New Point(pos.X + Windipoles.ln, pos.Y + Windipoles.ln)
                        pos.X += Windipoles.ln
                    End If
                End If
            Else    'El 1er elemento no es Cdiv: L, C o L//C
                ' Series C first, then shunt L.
                If rbFstElemSeries.Checked AndAlso rbFstElemC.Checked Then
                    j = 0
                    rlc = add_LC(j, pos, Me.C, True)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    i_ += 1
                    pos.X += Windipoles.ln
                    j = 1
                    rlc = add_LC(j, pos, Me.L, False)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    'Connect and add mass
                    addGround(pos)
                    addConnector(pos)
                    pos.X += Windipoles.ln

                ElseIf rbFstElemSeries.Checked AndAlso rbFstElemC.Checked = False Then
                    'L
                    j = 1
                    ' Series L first, then shunt C.
                    rlc = add_LC(j, pos, Me.L, True)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    i_ += 1
                    pos.X += Windipoles.ln
                    j = 0
                    'C
                    rlc = add_LC(j, pos, Me.C, False)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    'Connect and add mass
                    addGround(pos)
                    addConnector(pos)
                    pos.X += Windipoles.ln

                ElseIf rbFstElemSeries.Checked = False AndAlso rbFstElemC.Checked = False Then

                    'Primer componente Shunt C, segundo elemento L.  (L//C)
                    'Shunt L
                    j = 1
                    ' Shunt L first, then series C; the second panel's location is set twice, and
                    ' the later one, two steps right, is the one kept.
                    rlc = add_LC(j, pos, Me.L, False)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    rlcShunt = rlc
                    'Connect and add mass
                    addGround(pos)
                    addConnector(pos)
                    pos.X += Windipoles.ln
                    i_ += 1 'C parallel
                    j = 0
                    rlc = add_LC(j, pos, Me.C, True)
                    rlcPar = rlc
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X + Windipoles.ln, pos.Y + Windipoles.ln)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X + Windipoles.ln * 2, pos.Y + Windipoles.ln)
                    pos.X += Windipoles.ln
                Else
                    'Primer componente capacitor Shunt, si faltan X.      (C//L)
                    'Shunt C

                    j = 0
                    ' Shunt C first, then series L.
                    rlc = add_LC(j, pos, Me.C, False)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X, pos.Y + Windipoles.ln)
                    'Connect and add mass
                    addGround(pos)
                    addConnector(pos)
                    pos.X += Windipoles.ln
                    i_ += 1
                    'LC parallel
                    'L
                    j = 1
                    rlc = add_LC(j, pos, Me.L, True)
                    vRlx(i_).id_RLC(j) = rlc.ID
                    vRlx(i_).Location = New Point(pos.X + Windipoles.ln, pos.Y + Windipoles.ln)
                    pos.X += Windipoles.ln
                End If
            End If

            'At this point, vRlx() contains 3 oResonator items
            For j = 0 To vRlx.Length - 1
                ' Each panel is nudged 4 units right and double-clicked; a failure is logged per
                ' panel so the others still run.
                If vRlx(j) IsNot Nothing Then
                    Try
                        Dim bMoveImg As Boolean = False
                        vRlx(j).Location = New Point(vRlx(j).Location.X + 4, vRlx(j).Location.Y)
                        vRlx(j).dblClick(bMoveImg, Nothing)
                    Catch ex As Exception
                        dlg_Log.logfile(ex, "")
                    End Try
                End If
            Next

            ' Point data are rebuilt and the selection cleared once the new parts exist.
            Call C_Pt.recrearC_Pt()
            Call C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))

            ' With the load side selected, the load is moved to the insertion point reached after
            ' the new parts.
            If rbLoad.Checked Then
                Dim posLoad As Point = Windipoles.desplazarRLC_load(0, 0)
                posLoad = Windipoles.desplazarRLC_load(pos.X - posLoad.X, 0)
                Call C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
            End If

            If bRevisarMatch Then
                'Actualizar enfrente C_PanelA (Redibujar nuevos comp).
                Dim bm As Bitmap
                ' Painting goes to a bitmap copy of the panel background, so nothing is drawn on
                ' screen here.
                bm = New Bitmap(Windipoles.panelA.Width, Windipoles.panelA.Height)
                Dim g As Graphics
                g = Graphics.FromImage(bm)
                g.DrawImage(Windipoles.panelA.BackgroundImage, New Point(0, 0))
                Dim Rect As Rectangle
                Rect = New Rectangle(0, 0, Windipoles.panelA.Width, Windipoles.panelA.Height)
                Dim pa As PaintEventArgs
                pa = New PaintEventArgs(g, Rect)

                Windipoles.panelA.pinta(Nothing, pa)
                Windipoles.grf.getPoints(Windipoles.oA(Windipoles.curCirc))
                'Fr del máx Qrad (y pérdidas dieléctrica).
                Windipoles.ToolStripMenuItem2_Click(Nothing, Nothing)
                'Pintar las 3 resonancias que hemos añadido para adaptación.
                Windipoles.panelA.pinta(Nothing, pa)
                Windipoles.grf.getPoints(Windipoles.oA(Windipoles.curCirc))
                Windipoles.ToolStripMenuItem2_Click(Nothing, Nothing)
                ' With FrMaxRLoss = 105 MHz and Fr = 100 MHz, multiplier is 1.05.
                multiplier = C_PanelA.FrMaxRLoss / Fr    'De momento, el factor multiplicador no incluye las pérdidas dieléctricas.

            End If

            Apply = True
        Catch ex As Exception
            ' Exceptions are logged and reported as False, so DoApply rolls the history back.
            dlg_Log.logfile(ex, "")
            Apply = False
        End Try
    End Function
    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~


    Function add_LC(index As Integer, ByRef pos As Point, value As Double, bHoriz As Boolean) As C_RLC
        ' Adds one part at pos. Index 1 makes an inductor stored in nH rounded to 4 decimals; any
        ' other index makes a capacitor stored in pF rounded to 3. For example, 1.3783e-7 H
        ' becomes 137.83 nH and 1.3783e-11 F becomes 13.783 pF.
        Dim pointList() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        If index = 1 Then    'Inductor
            add_LC = Windipoles.nouRLC(pointList, enum_RLC.L, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            add_LC.value = Math.Round(value * 1.0E+09, 4)
        Else    'Capacitor
            add_LC = Windipoles.nouRLC(pointList, enum_RLC.C, False, bHoriz, False, enum_RLC.empty, True, False, -1)
            add_LC.value = Math.Round(value * 1.0E+12, 3)
        End If
    End Function

    Sub addConnector(ByRef pos As Point)
        Dim pointList() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(pointList, enum_RLC.connector, False, True, False, enum_RLC.empty, True, False, -1)
    End Sub

    Sub addVerticalConnector(ByRef pos As Point)
        Dim pointList() As Point = {New Point(pos.X, pos.Y), New Point(0, 0)}
        Windipoles.nouRLC(pointList, enum_RLC.connector, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub

    Sub addGround(ByRef pos As Point)
        ' The ground sits one ln below pos, under the shunt part placed there.
        Dim pointList() As Point = {New Point(pos.X, pos.Y + Windipoles.ln), New Point(0, 0)}
        Windipoles.nouRLC(pointList, enum_RLC.ground, False, False, False, enum_RLC.empty, True, False, -1)
    End Sub

    '==============================================================================
    '==============================================================================
    Private Sub dlg_Match_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        '
        'Retrasar el inicio de las cosas hasta que la pantalla que pide approx_frec esté visible y activa
        '
        Try
            Me.iniHist = Windipoles.BLSelIndex    'How many items were in the historial at the beginning
            If Me.iniHist = -1 Then Me.iniHist = 0
            ' A MatchFr stored for the current circuit is written into the box, so pressing Enter
            ' reuses it.
            If Windipoles.vExtras(Windipoles.curCirc).MatchFr <> 0 Then
                setFr(tbMatchFr, Windipoles.vExtras(Windipoles.curCirc).MatchFr)
            End If
            With tbMatchFr
                .SelectionStart = 0
                ' Selects all but the last character of the text.
                .SelectionLength = .Text.Length - 1
                .Focus()
            End With
        Catch ex As Exception
            Dim s As String = ex.ToString
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Enter runs Calculate and is marked handled; Escape only sets bStop.
    ''' </summary>
    Private Sub tbMatchFr_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbMatchFr.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            e.Handled = True
            btnCalculate_Click(Nothing, Nothing)

        ElseIf e.KeyCode = System.Windows.Forms.Keys.Escape Then
            bStop = True
        End If
    End Sub
    '==============================================================================
    Sub setFr(ByVal tb As TextBox, ByVal value As Double)
        ' Formats a frequency in Hz with a GHz, MHz or KHz suffix and up to 4 decimals, so
        ' 2450000000 becomes "2.45 GHz"; values under 1000 get no suffix. getFr2's K/M/G scan
        ' reverses the scaling. Static fd ignores reentrant calls.
        Static fd As Boolean
        If fd Then Exit Sub
        fd = True
        Dim valueAdjusted As Double = value
        Dim s As String = ""
        Try
            If valueAdjusted >= 1.0E+09 Then
                valueAdjusted = valueAdjusted / 1.0E+09
                s = "GHz"
            ElseIf valueAdjusted >= 1.0E+06 Then
                valueAdjusted = valueAdjusted / 1.0E+06
                s = "MHz"
            ElseIf valueAdjusted >= 1.0E+03 Then
                valueAdjusted = valueAdjusted / 1.0E+03
                s = "KHz"
            End If
            tb.Text = Math.Round(valueAdjusted, 4).ToString(us) & " " & s
        Catch ex As Exception
        Finally
            fd = False
        End Try
    End Sub

End Class
End Namespace
