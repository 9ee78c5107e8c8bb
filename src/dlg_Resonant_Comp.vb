' Lets the user edit an inductor and capacitor pair from the current circuit, see their resonant
' frequency and reactances, and solve for one part from the other at a typed frequency. dblClick
' finds the two elements by ID, stores their positions in Windipoles.vRLC in res.ivRLC (index 0
' for the ID_L element, 1 for the ID_C element) and fills the value boxes; every other handler
' works through those indices. Element values are read as nanohenries and picofarads, and
' Windipoles.DSP is called after they change. bDoEventTxtCh lets code write the boxes without the
' TextChanged handler re-parsing them.
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_Resonant_Comp
    ''' <summary>
    ''' Used as the window title when the dialog is shown.
    ''' </summary>
    Public tipo As String
    Public Ntipo As Integer
    ''' <summary>
    ''' Carries the pair's element indices (ivRLC), IDs and suggested nodes that dblClick fills in.
    ''' </summary>
    Public res As New C_Resonance_Panel(New Point(0, 0))
    Dim bInit As Boolean = False
    ''' <summary>
    ''' Formats the displayed numbers with a dot decimal separator, the only separator the frequency
    ''' parser accepts.
    ''' </summary>
    Private us As New CultureInfo("en-US", False)
    ''' <summary>
    ''' dbL and dbC hold the last L in henries and C in farads taken by the TextChanged handler or
    ''' btnFres_Click; cmdCstandard_Click rounds from dbC.
    ''' </summary>
    Public dbL, dbC As Double, ID_L, ID_C As Integer

    ''' <summary>
    ''' Neither button restores element values; edits reach the circuit's elements as soon as the
    ''' boxes change.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub tbC1_TextChanged(sender As Object, e As EventArgs)

    End Sub
    Private Sub tbL1_TextChanged(sender As Object, e As EventArgs)

    End Sub

    ''' <summary>
    ''' When False, tbLCvalue_TextChanged returns at once; code clears it while it writes the boxes
    ''' itself.
    ''' </summary>
    Dim bDoEventTxtCh As Boolean = True
    ''' <summary>
    ''' Finds the L or C element with ID ID_C and then the one with ID ID_L by scanning the RLCs
    ''' attached to every point, and maps each matched name to its index in vRLC. It returns without
    ''' changing res if the ID_C or ID_L element is missing; any exception is swallowed.
    ''' </summary>
    Public Sub dblClick(ID_L As Integer, ID_C As Integer)
        Try
            Dim bRLC_found As Boolean = False, name_passed As String = ""
            Dim tipo_enc As enum_RLC,
              id_enc As Long, j As Integer,
              n As Integer, i As Integer,
              _m As Integer,
              iRL As Integer, iRL_2nd As Integer,
              nd As Integer, elm1 As C_RLC
            Dim bL As Boolean
            n = Windipoles.vPt(Windipoles.curCirc).Length - 1
            For i = 0 To n

                ' RLCs en el punto i
                _m = Windipoles.vPt(Windipoles.curCirc)(i).vRLC.Length - 1
                For j = 0 To _m

                    tipo_enc = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo
                    id_enc = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).ID
                    If (tipo_enc = enum_RLC.C) OrElse _
            ((tipo_enc = enum_RLC.L)) Then

                        nd = C_Pt.NdOpuestos(i)(j)

                        If id_enc = ID_C Then
                            name_passed = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).name
                            ' res.iLC becomes 1 only when the ID_C element really is a capacitor.
                            If tipo_enc = enum_RLC.C Then
                                bL = True
                                res.iLC = 1
                            ElseIf tipo_enc = enum_RLC.L Then
                            End If
                            bRLC_found = True
                            Exit For
                        End If
                    End If
                Next
            Next
            If Not bRLC_found Then Exit Sub
            bRLC_found = False
            n = Windipoles.vRLC(Windipoles.curCirc).Length - 1
            For i = 0 To n
                If Windipoles.vRLC(Windipoles.curCirc)(i).name = name_passed Then
                    bRLC_found = True
                    iRL = i
                    Exit For
                End If
            Next

            bRLC_found = False
            ' RLC 2
            n = Windipoles.vPt(Windipoles.curCirc).Length - 1
            For i = 0 To n

                ' RLCs en el punto i
                _m = Windipoles.vPt(Windipoles.curCirc)(i).vRLC.Length - 1
                For j = 0 To _m

                    tipo_enc = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo
                    id_enc = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).ID
                    If (tipo_enc = enum_RLC.C) OrElse _
            ((tipo_enc = enum_RLC.L)) Then
                        nd = C_Pt.NdOpuestos(i)(j)
                        If id_enc = ID_L Then
                            name_passed = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).name
                            bRLC_found = True
                            If tipo_enc = enum_RLC.C Then
                            ElseIf tipo_enc = enum_RLC.L Then
                                bL = True
                            End If
                            Exit For
                        End If
                    End If
                Next
            Next
            If Not bRLC_found Then Exit Sub
            bRLC_found = False
            n = Windipoles.vRLC(Windipoles.curCirc).Length - 1
            For i = 0 To n
                If Windipoles.vRLC(Windipoles.curCirc)(i).name = name_passed Then
                    bRLC_found = True
                    iRL_2nd = i
                    Exit For
                End If
            Next
            If Not bRLC_found Then Exit Sub

            ' Whatever their actual types, later code reads ivRLC(0) as the inductance and
            ' ivRLC(1) as the capacitance.
            res.ivRLC(1) = iRL
            res.ivRLC(0) = iRL_2nd
            res.id_RLC(0) = ID_L
            res.id_RLC(1) = ID_C
            res.sugerenciaNodos(0) = ID_L
            res.sugerenciaNodos(1) = ID_C

            ' Rellenamos los valores
            elm1 = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0))
            ' Stops the two box writes below from running the TextChanged handler against
            ' half-filled boxes.
            bDoEventTxtCh = False
            ' The boxes are filled by type, so if the ID_L element is a capacitor the two elements
            ' swap boxes.
            If elm1.tipo = enum_RLC.L Then
                tbLvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue
                tbCvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue

            Else

                tbLvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue
                tbCvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue
            End If

            bDoEventTxtCh = True

        Catch ex As Exception
            Dim a As String = ex.ToString
        End Try
    End Sub
    ''' <summary>
    ''' The first call pushes the box texts into the elements, btnFres_Click writes the resonant
    ''' frequency into tbFres, and the second call computes the reactances at that frequency;
    ''' writing tbFres does not raise this handler.
    ''' </summary>
    Private Sub dlgFrResonancia_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Text = tipo
        tbLCvalue_TextChanged(Nothing, Nothing)
        btnFres_Click(Nothing, Nothing)
        tbLCvalue_TextChanged(Nothing, Nothing)
        bInit = True
    End Sub
    ''' <summary>
    ''' Pushes both box texts into their elements, reads the values back in henries and farads, then
    ''' shows XL and XC at the frequency typed in tbFres.
    ''' </summary>
    Private Sub tbLCvalue_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbLvalue.TextChanged, tbCvalue.TextChanged
        Try
            Dim L, C, fr As Double, value As Decimal
            If Not bDoEventTxtCh Then Exit Sub
            Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).dblClick(Nothing, tbLvalue.Text)
            L = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).value
            L = L * 1.0E-9
            Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).dblClick(Nothing, tbCvalue.Text)
            C = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).value
            C = C * 1.0E-12

            dbL = L : dbC = C

            Try
                Dim j, m As Integer,
                s As String, dot As Integer
                s = UCase(tbFres.Text)
                ' An empty frequency leaves the reactance labels unchanged, since Exit Sub leaves
                ' the whole handler.
                If Len(s) = 0 Then Exit Sub
                s = Replace(UCase(s), " ", "")
                ' Reads the leading run of digits and dots into a Decimal, ignoring the dots and
                ' keeping the position of the last one; anything after the run only matters
                ' through the unit letter.
                m = 0 : dot = -1
                While (m < s.Length) AndAlso _
                ((s(m) >= "0" AndAlso s(m) <= "9") OrElse (s(m) = "."))
                    If s(m) = "." Then
                        dot = m
                    Else
                        value = value * 10 + Decimal.Parse(s(m))
                    End If
                    m += 1
                End While
                ' For "14.2 MHz": the run "14.2" gives 142, m = 4 and dot = 2, so it is divided by
                ' 10 and becomes 14.2, and the "M" makes it 14200000.
                If dot > -1 Then value /= 10 ^ (m - 1 - dot)
                If InStr(s, "K") Then
                    value *= 1000
                ElseIf InStr(s, "M") Then
                    value *= 10 ^ 6
                ElseIf InStr(s, "G") Then
                    value *= 10 ^ 9
                End If
            Catch ex As Exception

            Finally
            End Try

            fr = Convert.ToDouble(value)
            ' With L = 1000 nH and C = 1000 pF at 1 MHz this shows XL = 6.28 Ω and XC = 159.15 Ω;
            ' a frequency of zero makes XC infinite without raising an exception.
            lblXc.Text = Math.Round(1 / (2 * Math.PI * fr * C), 2).ToString(us) & " Ω"
            lblXL.Text = Math.Round(2 * Math.PI * fr * L, 2).ToString(us) & " Ω"

        Catch ex As Exception
            Dim a As String = ex.ToString
        End Try
    End Sub

    Private Sub getL_Click(sender As Object, e As EventArgs) Handles getL.Click
        getL_or_C(True)
    End Sub
    Private Sub getC_Click(sender As Object, e As EventArgs) Handles getC.Click
        getL_or_C(False)
    End Sub
    ''' <summary>
    ''' Parses tbFres as above, then uses f = 1/(2π√(LC)) to compute the capacitor from the inductor
    ''' (bGetL False) or the inductor from the capacitor, rounds the result to one decimal of pF or
    ''' nH and stores it in the element.
    ''' </summary>
    Public Sub getL_or_C(bGetL As Boolean)
        Try
            Dim L, C, fr As Double, value As Decimal
            Dim j, m As Integer,
            s As String, dot As Integer
            s = UCase(tbFres.Text)
            If Len(s) = 0 Then Exit Sub
            s = Replace(UCase(s), " ", "")
            m = 0 : dot = -1
            While (m < s.Length) AndAlso _
            ((s(m) >= "0" AndAlso s(m) <= "9") OrElse (s(m) = "."))
                If s(m) = "." Then
                    dot = m
                Else
                    value = value * 10 + Decimal.Parse(s(m))
                End If
                m += 1
            End While
            If dot > -1 Then value /= 10 ^ (m - 1 - dot)
            If InStr(s, "K") Then
                value *= 1000
            ElseIf InStr(s, "M") Then
                value *= 10 ^ 6
            ElseIf InStr(s, "G") Then
                value *= 10 ^ 9
            End If
            fr = Convert.ToDouble(value)
            Dim mult As Double = (2 * Math.PI * fr) ^ 2
            If Not bGetL Then
                L = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).value
                L = L * 1.0E-9

                ' From C = 1/((2πf)² L) scaled to picofarads; at 1 MHz with L = 1000 nH, mult·L ≈
                ' 39478418, so C ≈ 25330.3 pF.
                C = 10 ^ 12 / (mult * L)
                C = Math.Round(C, 1)
                Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).value = C
                ' The box of the computed element is written last, so the final TextChanged, when
                ' enabled, sees both boxes holding current values.
                tbLvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue
                tbCvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue
            Else
                C = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).value
                C = C * 1.0E-12
                ' Same relation solved for L and scaled to nanohenries.
                L = 10 ^ 9 / (mult * C)
                L = Math.Round(L, 1)
                Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).value = L
                tbCvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue
                tbLvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue
            End If
            Windipoles.DSP()

        Catch ex As Exception
            Dim a As String = ex.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Pushes both box texts into the elements, computes the resonant frequency and writes it to
    ''' tbFres with a unit prefix chosen by size; errors are ignored.
    ''' </summary>
    Private Sub btnFres_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFres.Click
        Try
            Dim L, C, Wo, fr As Double
            Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).dblClick(Nothing, tbLvalue.Text)
            L = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).value
            L = L * 1.0E-9
            Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).dblClick(Nothing, tbCvalue.Text)
            C = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).value
            C = C * 1.0E-12

            dbL = L : dbC = C

            ' With L = 1e-6 H and C = 25330.3e-12 F, √(LC) ≈ 1.5915e-7 and the result is about
            ' 1000000 Hz, shown as "1 MHz".
            Wo = 1 / (2 * Math.PI * Math.Sqrt(L * C))
            fr = Wo
            Dim m As String = ""
            ' Frequencies below 1000 Hz are shown in hertz with no unit; the "KHz", "MHz" and
            ' "GHz" texts carry the letters the parser scales by.
            If (fr >= 1000000000) Then
                fr /= 1000000000 : m = "GHz"
            ElseIf (fr >= 1000000) Then
                fr /= 1000000 : m = "MHz"
            ElseIf (fr >= 1000) Then
                fr /= 1000 : m = "KHz"
            End If

            tbFres.Text = Math.Round(fr, 2).ToString(us) & " " & m

            Windipoles.DSP()

        Catch ex As Exception

        End Try
    End Sub

    'Rounds C to the closest preset nominal value (10, 12, 15, 18, 22, 27, 33, 39, 47, 56, 68, 82 pF and their decades) and then recalculates L for the given f
    Private Sub cmdCstandard_Click(sender As Object, e As EventArgs) Handles cmdCstandard.Click
        ' Only the nominal values multiplied by 1, 10, 100 and 1000 are tried, so every choice
        ' lies between 10 and 82000 pF.
        Dim Cnorm() As Integer = New Integer() {10, 12, 15, 18, 22, 27, 33, 39, 47, 56, 68, 82}, ok As Boolean = True, i, j, multi As Integer, absResta As Double, menorRest As Double = Double.MaxValue,
            indx1, indx2 As Integer, j2 As Integer
        multi = 1
        Do
            For j = 0 To Cnorm.Length - 1
                ' For dbC = 25330 pF, 22000 is 3330 away and 27000 only 1670, so 27000 is chosen;
                ' on a tie the strict comparison keeps the smaller candidate.
                absResta = Math.Abs((dbC * 10 ^ 12) - (Cnorm(j) * multi))
                If absResta < menorRest Then
                    menorRest = absResta : indx1 = j : indx2 = multi
                End If
            Next
            multi *= 10
        Loop While multi <= 1000

        ' The rounded capacitance is stored first, so getL_or_C(True) computes the inductance from
        ' it.
        Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).value = Cnorm(indx1) * indx2
        ' With the handler disabled, the box writes do not re-parse the elements, and the
        ' reactance labels keep their earlier values.
        bDoEventTxtCh = False
        getL_or_C(True)
        bDoEventTxtCh = True
    End Sub
End Class
End Namespace
