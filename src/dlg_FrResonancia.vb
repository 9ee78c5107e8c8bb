' Edits one capacitor and one inductor of the current circuit as a resonant pair, and computes
' their resonant frequency and reactances. The pair is tracked in res: res.id_RLC holds the two
' part IDs in either order, and res.ivRLC holds their indexes into Windipoles.vRLC(curCirc).
' dblClick, dblClick2 and selectLC resolve node pairs or IDs into those parts, then load their
' values into tbCvalue and tbLvalue. btnFres_Click, tbLCvalue_TextChanged and getL_or_C scale
' stored C values by 1e-12 and L values by 1e-9 before doing the physics. Handlers set text or
' selections that fire other handlers, so static bBlock flags stop the chain from re-entering
' itself.
Imports System.Globalization

Namespace WinDipoles

Public Class dlg_FrResonancia
    ''' <summary>
    ''' Capacitors and inductors returned by C_RLC.getID_tipo, refreshed by populateCb. The combo
    ''' boxes list only entries with at least two nodes. So an index here equals the combo index
    ''' only when no earlier entry was skipped, and comboIndex converts between the two.
    ''' </summary>
    Private vRLC_C() As C_RLC = {}
    Private vRLC_L() As C_RLC = {}

    ''' <summary>
    ''' Must be assigned before the dialog is shown, because the Shown handler reads res.id_RLC
    ''' without a Nothing check. After btnFres_Click, slot 0 of ivRLC is meant to hold the capacitor
    ''' index.
    ''' </summary>
    Public res As C_Resonance_Panel
    ''' <summary>
    ''' Stays False until the Shown handler runs. While it is False, dblClick stops after the ID
    ''' scan and does not fill the node text boxes from res.getStrNodos.
    ''' </summary>
    Public bInit As Boolean = False
    ''' <summary>
    ''' Invariant en-US formatting keeps a period as the decimal separator in tbFres. That matches
    ''' the frequency parsers here, which recognise only ".".
    ''' </summary>
    Dim us As CultureInfo = New CultureInfo("en-US", False)
    ''' <summary>
    ''' Selection highlights are cleared before closing, so no part, panel or label stays selected
    ''' after OK; Cancel leaves them as they are.
    ''' </summary>
    Public Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK.Click
        deselect()
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub deselect()
        C_RLC.deselectAll(Windipoles.vRLC(Windipoles.curCirc))
        C_Resonance_Panel.deselectAll()
        C_Label.deselectAll()
    End Sub
    ''' <summary>
    ''' On leaving tbC1, rewrites "a/b" with the smaller node first, e.g. "7/3" becomes "3/7". This
    ''' is the same form populateCb puts in cbC, so IndexOf can find it. Text without a slash or
    ''' with non-numbers throws; the empty Catch swallows it and the text stays as typed.
    ''' </summary>
    Private Sub tbC1_TextChanged(sender As Object, e As EventArgs) Handles tbC1.LostFocus
        Static bBlock As Boolean = False
        Try
            If bBlock Then Exit Sub

            If Len(tbC1.Text) Then
                Dim aStr As String() = Split(tbC1.Text, "/")
                ' Only the first two parts are used, so "3/7/9" becomes "3/7".
                Dim aInt As Int32() = {Int32.Parse(aStr(0)), Int32.Parse(aStr(1))}
                Array.Sort(aInt)
                tbC1.Text = String.Format("{0}/{1}", aInt(0), aInt(1))
            End If

            ' Because tbC1 is not empty here, dblClick skips the ID scan and resolves the parts
            ' straight from the node text.
            dblClick(True, False)

            If cbC.Items.Count Then
                Dim i As Int32 = cbC.Items.IndexOf(tbC1.Text)
                If i > -1 Then
                    cbC.SelectedIndex = i
                End If
            End If

        Catch ex As Exception

        Finally
            bBlock = False
        End Try
    End Sub

    ''' <summary>
    ''' Same normalisation and combo sync as for tbC1, applied to the inductor nodes and cbL.
    ''' </summary>
    Private Sub tbL1_TextChanged(sender As Object, e As EventArgs) Handles tbL1.LostFocus
        Static bBlock As Boolean = False
        Try
            If bBlock Then Exit Sub

            If Len(tbL1.Text) Then
                Dim aStr As String() = Split(tbL1.Text, "/")
                Dim aInt As Int32() = {Int32.Parse(aStr(0)), Int32.Parse(aStr(1))}
                Array.Sort(aInt)
                tbL1.Text = String.Format("{0}/{1}", aInt(0), aInt(1))
            End If

            dblClick(True, False)

            If cbL.Items.Count Then
                Dim i As Int32 = cbL.Items.IndexOf(tbL1.Text)
                If i > -1 Then
                    cbL.SelectedIndex = i
                End If
            End If

        Catch ex As Exception

        Finally
            bBlock = False
        End Try
    End Sub

    ''' <summary>
    ''' Lets code outside the dialog read or preset the node pair text before or after showing it.
    ''' </summary>
    Public Property tbCtext() As String
        Get
            Return tbC1.Text
        End Get
        Set(value As String)
            tbC1.Text = value
        End Set
    End Property
    Public Property tbLtext() As String
        Get
            Return tbL1.Text
        End Get
        Set(value As String)
            tbL1.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Resolves the capacitor and inductor, either from the node pairs in tbC1/tbL1 or from
    ''' res.id_RLC. It then writes their IDs into res.id_RLC and their indexes into res.ivRLC, loads
    ''' their values, syncs both combos and recomputes the resonance. The static bBlock keeps the
    ''' combo handlers fired from inside from running a nested pass.
    ''' </summary>
    Public Sub dblClick(Optional bBuscarPorNodo As Boolean = False, Optional bDoPopulate As Boolean = True)
        Static bBlock As Boolean = False
        Dim aStr As String = ""
        Try
            If bBlock Then Exit Sub
            bBlock = True

            If bDoPopulate Then populateCb()

            Dim id As String = "0/1"
            Dim n, c, n2, cRLC, L_RLC As Int32
            Dim bC, bL As Boolean
            n = 0
            Dim i As Int32 = -1
            ' Searching by node with text in tbC1 leaves the ID scan out and goes straight to
            ' parsing the node text.
            If bBuscarPorNodo AndAlso tbC1.Text.Length Then

            Else

                ' When both stored IDs are above 1000, no ID scan is done; the frequency is
                ' recomputed from the current ivRLC.
                If res.id_RLC(0) > 1000 AndAlso res.id_RLC(1) > 1000 Then
                    btnFres_Click(Nothing, Nothing)
                Else

                    ' Scans the circuit for either stored ID. The capacitor's index goes to cRLC
                    ' and the other part's index to L_RLC, and i records which slot matched. Once
                    ' both are found, GoTo XX skips all node parsing because the pair is already
                    ' known.
                    For c = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                        Dim bMatch As Boolean = False

                        If Windipoles.vRLC(Windipoles.curCirc)(c).ID = res.id_RLC(0) Then
                            bMatch = True
                            i = 0
                        ElseIf Windipoles.vRLC(Windipoles.curCirc)(c).ID = res.id_RLC(1) Then
                            bMatch = True
                            i = 1
                        End If

                        If bMatch Then
                            If Windipoles.vRLC(Windipoles.curCirc)(c).tipo = enum_RLC.C Then
                                cRLC = c
                            Else
                                L_RLC = c
                            End If
                            n += 1
                            If n > 1 Then GoTo XX
                        End If
                    Next
                End If

                ' Only one of the two IDs exists in the circuit, so both slots are reset to -1 and
                ' nothing else changes.
                If n = 1 Then
                    res.id_RLC(1 - i) = -1
                    res.id_RLC(i) = -1
                    cRLC = 0
                    L_RLC = 0
                    Exit Sub
                End If

                ' No ID matched, so node text from the panel is used to fill the boxes. An entry
                ' equal to the current box text is blanked, and filling happens only when both
                ' boxes are empty.
                Dim [cStr] As String() = res.getStrNodos()
                If Not bInit Then Exit Sub

                If [cStr](0) = tbL1.Text Then [cStr](0) = ""
                If [cStr](1) = tbC1.Text Then [cStr](1) = ""
                If tbL1.Text.Length + tbC1.Text.Length = 0 Then
                    If Len([cStr](1)) Then tbL1.Text = [cStr](1)
                    If Len([cStr](0)) Then tbC1.Text = [cStr](0)
                End If
            End If

            ' "/", "-" and spaces all act as separators, e.g. "3-7" gives c = 3 and n2 = 7. With
            ' fewer than two tokens, c and n2 keep their earlier values.
            aStr = tbC1.Text
            aStr = Replace(Trim(aStr), "/", " ")
            aStr = Replace(Trim(aStr), "-", " ")
            Dim [aNd] As String() = Split(aStr, " ")
            If [aNd].Length >= 2 Then
                c = Int32.Parse([aNd](0))
                n2 = Int32.Parse([aNd](1))
            End If

            '----- buscar en este pt el otro ID de ResistenciaRLC y el nombre del ResonanceLabel
            Dim bS As Boolean = False
            Dim sName As String = ""
            ' At point c, looks for a C or L whose far end equals n2, or whose ID equals
            ' res.id_RLC(1). The far end is the NdOpuestos value divided by 1000 and floored, e.g.
            ' 7002 gives 7. Only a capacitor ends the loop and is stored in slot 0; an inductor
            ' match just updates sName.
            If c < Windipoles.vPt(Windipoles.curCirc).Length Then
                For j = 0 To Windipoles.vPt(Windipoles.curCirc)(c).vRLC.Length - 1
                    Select Case Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).tipo
                        Case enum_RLC.C, enum_RLC.L

                            Dim m As Int32 = C_Pt.NdOpuestos(c)(j)
                            If Math.Floor(m / 1000) = n2 OrElse res.id_RLC(1) = Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).ID Then

                                sName = Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).name
                                If Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).tipo = enum_RLC.C Then
                                    bC = True
                                    res.iLC = 1
                                    bS = True
                                    res.id_RLC(0) = Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).ID

                                    Exit For
                                End If

                            End If
                    End Select
                Next
            End If
            ' No capacitor at that node pair means nothing is changed.
            If bS = False Then Exit Sub
            bS = False
            ' The circuit-wide index is found by name, and the first part with that name wins.
            For c = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                If Windipoles.vRLC(Windipoles.curCirc)(c).name = sName Then
                    bS = True
                    cRLC = c
                    Exit For
                End If
            Next

            ' tbL1 is parsed only when it holds "/" or "-". TryParse sets 0 for a missing or bad
            ' token, e.g. "5-" gives c = 5 and n2 = 0.
            If tbL1 IsNot Nothing AndAlso System.Text.RegularExpressions.Regex.IsMatch(tbL1.Text, "[\/\-]") Then

                aStr = tbL1.Text
                aStr = Replace(Trim(aStr), "/", " ")
                aStr = Replace(Trim(aStr), "-", " ")
                [aNd] = Split(aStr, " ")

                Int32.TryParse([aNd](0), c)
                Int32.TryParse([aNd](1), n2)
            End If
            bS = False

            If c >= Windipoles.vPt(Windipoles.curCirc).Length Then Exit Sub
            ' Mirrors the capacitor search, with ID matching against slot 0. Only an inductor
            ' stops the loop and is stored in slot 1; a capacitor match still sets bS and sName
            ' and scanning continues.
            For j = 0 To Windipoles.vPt(Windipoles.curCirc)(c).vRLC.Length - 1
                Select Case Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).tipo
                    Case enum_RLC.C, enum_RLC.L

                        Dim m As Int32 = C_Pt.NdOpuestos(c)(j)
                        If Math.Floor(m / 1000) = n2 OrElse res.id_RLC(0) = Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).ID Then
                            sName = Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).name
                            bS = True

                            Select Case Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).tipo
                                Case enum_RLC.C
                                Case enum_RLC.L
                                    res.id_RLC(1) = Windipoles.vPt(Windipoles.curCirc)(c).vRLC(j).ID
                                    bL = True
                                    Exit For
                            End Select
                        End If
                End Select
            Next
            If Not bS Then Exit Sub

            bS = False
            For c = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                If Windipoles.vRLC(Windipoles.curCirc)(c).name = sName Then
                    bS = True
                    L_RLC = c
                    Exit For
                End If
            Next
            If Not bS Then Exit Sub

            ' Both a capacitor and an inductor must have been found before ivRLC and the value
            ' boxes are touched.
            If Not bL OrElse Not bC Then Exit Sub
' Reached either by falling through the node search or by the GoTo from the ID scan, which brings
' its own cRLC and L_RLC.
XX:
            res.ivRLC(0) = cRLC
            res.ivRLC(1) = L_RLC

            ' Whichever slot holds the capacitor decides which stored value goes into which box.
            Dim R As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0))

            If R.tipo = enum_RLC.C Then
                tbLvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue
                tbCvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue
            Else
                tbLvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue
                tbCvalue.Text = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue
            End If

            ' Setting SelectedIndex fires the combo handlers. Their call back into dblClick
            ' returns at once because this call's bBlock is still True.
            n = cbL.Items.IndexOf(tbL1.Text)
            If n > -1 Then
                cbL.SelectedIndex = n
            End If

            n = cbC.Items.IndexOf(tbC1.Text)
            If n > -1 Then
                cbC.SelectedIndex = n
            End If

            btnFres_Click(btnFres, Nothing)
        Catch ex As Exception
            Dim s = ex.ToString
            dlg_Log.logfile(ex, "")
        Finally
            ' Clearing the flag in Finally also releases it on every early Exit Sub above.
            bBlock = False
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds both combos as "low/high" node pairs from fresh lists of capacitors and inductors,
    ''' skipping parts with fewer than two nodes. Clearing the items also clears the combo
    ''' selection. Any exception is swallowed and leaves the combos as far as they got.
    ''' </summary>
    Public Sub populateCb()
        Try

            vRLC_C = C_RLC.getID_tipo(enum_RLC.C)
            vRLC_L = C_RLC.getID_tipo(enum_RLC.L)

            cbL.Items.Clear()
            Dim c As Int32
            For c = 0 To vRLC_L.Length - 1
                If vRLC_L(c).iNode.Length > 1 Then
                    Dim aInt() As Int32 = {vRLC_L(c).iNode(0), vRLC_L(c).iNode(1)}
                    Array.Sort(aInt)
                    cbL.Items.Add(String.Format("{0:#0}/{1:#0}", aInt(0), aInt(1)))
                End If
            Next
            cbC.Items.Clear()
            For c = 0 To vRLC_C.Length - 1
                If vRLC_C(c).iNode.Length > 1 Then
                    Dim aInt() As Int32 = {vRLC_C(c).iNode(0), vRLC_C(c).iNode(1)}
                    Array.Sort(aInt)
                    cbC.Items.Add(String.Format("{0:#0}/{1:#0}", aInt(0), aInt(1)))
                End If
            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Works from res.id_RLC toward the text boxes. For each stored ID it finds the part at a
    ''' circuit point and writes the point and its far end as "low/high". Slot 0 goes into tbL1,
    ''' slot 1 into tbC1, and the names found are then matched against inductors and capacitors
    ''' respectively. It then loads the two values without recomputing the frequency.
    ''' </summary>
    Public Sub dblClick2()

        Dim n, cRLC, L_RLC As Int32

        Try

            populateCb()

            Dim bS, bC, bL As Boolean
            bS = False
            Dim sName As String = ""

            ' Exit For leaves only the inner loop, so a later point holding the same ID writes the
            ' text again.
            For i = 0 To Windipoles.vPt(Windipoles.curCirc).Length - 1
                For j = 0 To Windipoles.vPt(Windipoles.curCirc)(i).vRLC.Length - 1
                    Select Case Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo
                        Case enum_RLC.C, enum_RLC.L

                            Dim m As Int32 = C_Pt.NdOpuestos(i)(j)
                            ' Example: m = 12005 at point i = 3 gives n = 12, so the box shows
                            ' "3/12".
                            n = Math.Floor(m / 1000)

                            If res.id_RLC(0) = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).ID Then
                                sName = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).name
                                If Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo = enum_RLC.C Then
                                    bC = True
                                    res.iLC = 1
                                ElseIf Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo = enum_RLC.L Then
                                End If


                                If i < n Then
                                    tbL1.Text = String.Format("{0}/{1}", i, n)
                                Else
                                    tbL1.Text = String.Format("{0}/{1}", n, i)
                                End If

                                bS = True
                                Exit For
                            End If

                    End Select
                Next

            Next
            If Not bS Then Exit Sub
            bS = False
            For c = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                If Windipoles.vRLC(Windipoles.curCirc)(c).name = sName AndAlso Windipoles.vRLC(Windipoles.curCirc)(c).tipo = enum_RLC.L Then
                    bS = True
                    L_RLC = c
                    Exit For
                End If
            Next

            bS = False
            For i = 0 To Windipoles.vPt(Windipoles.curCirc).Length - 1
                For j = 0 To Windipoles.vPt(Windipoles.curCirc)(i).vRLC.Length - 1
                    Select Case Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo
                        Case enum_RLC.C, enum_RLC.L
                            Dim m As Int32 = C_Pt.NdOpuestos(i)(j)
                            n = Math.Floor(m / 1000)

                            If res.id_RLC(1) = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).ID Then
                                sName = Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).name
                                bS = True

                                Select Case Windipoles.vPt(Windipoles.curCirc)(i).vRLC(j).tipo
                                    Case enum_RLC.C
                                    Case enum_RLC.L
                                        bL = True

                                End Select

                                If i < n Then
                                    tbC1.Text = String.Format("{0}/{1}", i, n)
                                Else
                                    tbC1.Text = String.Format("{0}/{1}", n, i)
                                End If

                                Exit For
                            End If
                    End Select
                Next
            Next
            If Not bS Then Exit Sub
            bS = False
            For c = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                If Windipoles.vRLC(Windipoles.curCirc)(c).name = sName AndAlso Windipoles.vRLC(Windipoles.curCirc)(c).tipo = enum_RLC.C Then
                    bS = True
                    cRLC = c
                    Exit For
                End If
            Next
            If Not bS Then Exit Sub

            res.ivRLC(0) = cRLC
            res.ivRLC(1) = L_RLC

            Dim R As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0))
            If R.tipo <> enum_RLC.C Then
                res.ivRLC(0) = cRLC
                res.ivRLC(1) = L_RLC
            End If
            ' Slot 1 is read as the inductor and slot 0 as the capacitor.
            Dim sL As String = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(1)).aStrValue
            Dim sC As String = Windipoles.vRLC(Windipoles.curCirc)(res.ivRLC(0)).aStrValue

            tbLvalue.Text = sL
            tbCvalue.Text = sC

        Catch ex As Exception
            Dim s = ex.ToString
            dlg_Log.logfile(ex, "")
        End Try
    End Sub


    ''' <summary>
    ''' A Nothing sender lets code rerun the calculations without repopulating, moving focus or
    ''' saving state. bInit is set first so dblClick, reached through the combos, may fill the node
    ''' boxes. tbLCvalue_TextChanged runs before and after btnFres_Click so the reactances also use
    ''' the frequency btnFres_Click just wrote into tbFres.
    ''' </summary>
    Private Sub dlgFrResonancia_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If sender IsNot Nothing Then
            populateCb()
            tbL1.Focus()
        End If

        bInit = True
        tbLCvalue_TextChanged(Nothing, Nothing)
        btnFres_Click(Nothing, Nothing)
        tbLCvalue_TextChanged(Nothing, Nothing)

        If res.id_RLC(0) > 1000 AndAlso res.id_RLC(1) > 1000 Then

        ElseIf res.id_RLC(0) = 0 Then
            If tbLvalue.Text.Length > 3 AndAlso Mid(tbLvalue.Text, 1, 3) = "50 " Then
                tbLvalue.Text = ""
            End If
        End If

        If sender IsNot Nothing Then
            If cbC.SelectedIndex = -1 AndAlso cbC.Items.Count Then
            End If
            If cbL.SelectedIndex = -1 AndAlso cbL.Items.Count Then
            End If
            Windipoles.state(Windipoles.curCirc).guardaEstado("DblClick Res.Label", False)
        End If

    End Sub

    ''' <summary>
    ''' Pushes the typed L and C text into the two parts, then parses tbFres and shows Xc = 1/(2πfC)
    ''' and XL = 2πfL, rounded to two decimals. Example: f = 1 MHz, C = 100 pF and L = 1000 nH give
    ''' 1591.55 Ω and 6.28 Ω.
    ''' </summary>
    Private Sub tbLCvalue_TextChanged(sender As Object, e As EventArgs) Handles tbLvalue.LostFocus, tbCvalue.LostFocus
        Dim dL, dC As Double
        Try
            Dim RLc, RLL As C_RLC
            RLc = Nothing
            RLL = Nothing

            ' The slots may hold C,L or L,C, so slot 0's type decides the swap. If slot 0 is not
            ' found, dC and dL stay 0, so Xc comes out infinite and XL 0.
            RLc = C_RLC.getRLCByID(res.id_RLC(0))
            If RLc IsNot Nothing Then
                If RLc.tipo = enum_RLC.L Then
                    RLL = RLc
                    RLc = C_RLC.getRLCByID(res.id_RLC(1))
                Else
                    RLL = C_RLC.getRLCByID(res.id_RLC(1))
                End If

                RLL.dblClick(Nothing, tbLvalue.Text)
                RLc.dblClick(Nothing, tbCvalue.Text)

                dC = RLc.value * 10 ^ -12
                dL = RLL.value * 10 ^ -9
            End If
            Dim decFreq As Decimal
            Try

                Dim a As String = UCase(tbFres.Text)
                ' Exit Sub here leaves the whole method, so an empty frequency leaves both
                ' reactance labels unchanged.
                If Len(a) = 0 Then Exit Sub

                a = Replace(UCase(a), " ", "")
                Dim pos As Int32 = 0
                Dim tdivisor As Int32 = -1
                ' Reads leading digits and points and stops at the first other character. Example:
                ' "2.45 GHz" becomes "2.45GHZ", giving digits 245 with the point at 1 and pos = 4,
                ' so 245 / 10^2 = 2.45, then 2.45e9. Only the last point counts, e.g. "1.2.3"
                ' gives 12.3.
                While pos < a.Length AndAlso (Not (a(pos) < "0" OrElse a(pos) > "9") OrElse a(pos) = ".")
                    If a(pos) = "." Then
                        tdivisor = pos
                    Else
                        decFreq = decFreq * 10 + Decimal.Parse(a(pos))
                    End If
                    pos += 1
                End While
                If tdivisor > -1 Then
                    decFreq = decFreq / (10 ^ (pos - 1 - tdivisor))
                End If
                ' The whole string is searched, and K takes precedence over M and M over G.
                ' Without any of them, the value is taken as plain hertz.
                If InStr(a, "K") Then
                    decFreq = decFreq * 1000
                ElseIf InStr(a, "M") Then
                    decFreq = decFreq * 10 ^ 6
                ElseIf InStr(a, "G") Then
                    decFreq = decFreq * 10 ^ 9
                End If
            Catch ex As Exception
                dlg_Log.logfile(ex, "")
            Finally

            End Try

            Dim dres As Double = decFreq

            lblXc.Text = Math.Round((1 / (2 * Math.PI * dres * dC)), 2).ToString(us) & " Ω"
            lblXL.Text = Math.Round(2 * Math.PI * dres * dL, 2).ToString(us) & " Ω"

        Catch ex As Exception
            Dim s As String = ex.ToString()
            dlg_Log.logfile(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Solves for the inductance that resonates with the current capacitor at the frequency in
    ''' tbFres.
    ''' </summary>
    Private Sub getL_Click(sender As Object, e As EventArgs) Handles getL.Click
        getL_or_C(True)
    End Sub
    ''' <summary>
    ''' Solves for the capacitance that resonates with the current inductor at the frequency in
    ''' tbFres.
    ''' </summary>
    Private Sub getC_Click(sender As Object, e As EventArgs) Handles getC.Click
        getL_or_C(False)
    End Sub
    ''' <summary>
    ''' From ω²LC = 1, the unknown part is 1/(ω²·known), scaled back to the stored units and written
    ''' straight into the part's value. Example: 1 MHz with L = 1000 nH gives u2f2 ≈ 3.948e13 and C
    ''' ≈ 25330.3 pF. If slot 0's ID is not found, RLc is Nothing and the exception is logged.
    ''' </summary>
    Public Sub getL_or_C(bGetL As Boolean)

        Dim RLc, RLL As C_RLC
        RLc = Nothing
        RLL = Nothing
        Dim decFreq As Decimal
        Try
            Dim a As String = UCase(tbFres.Text)
            If Len(a) = 0 Then Exit Sub
            Dim dres, dL, dC As Double
            a = Replace(UCase(a), " ", "")
            Dim pos As Int32 = 0
            Dim divisor As Int32 = -1
            While pos < a.Length AndAlso (Not (a(pos) < "0" OrElse a(pos) > "9") OrElse a(pos) = ".")
                If a(pos) = "." Then
                    divisor = pos
                Else
                    decFreq = decFreq * 10 + Decimal.Parse(a(pos))
                End If
                pos += 1
            End While
            If divisor > -1 Then
                decFreq = decFreq / (10 ^ (pos - 1 - divisor))
            End If
            If InStr(a, "K") Then
                decFreq = decFreq * 1000
            ElseIf InStr(a, "M") Then
                decFreq = decFreq * 10 ^ 6
            ElseIf InStr(a, "G") Then
                decFreq = decFreq * 10 ^ 9
            End If
            dres = Decimal.ToDouble(decFreq)

            Dim u2f2 As Double = (2 * Math.PI * dres) ^ 2
            RLc = C_RLC.getRLCByID(res.id_RLC(0))
            If RLc.tipo = enum_RLC.L Then
                RLL = RLc
                RLc = C_RLC.getRLCByID(res.id_RLC(1))
            Else
                RLL = C_RLC.getRLCByID(res.id_RLC(1))
            End If

            If Not bGetL Then
                dL = RLL.value * 10 ^ -9
                dC = (10 ^ 12) / (u2f2 * dL)
                ' Values above 1 are rounded to one decimal; smaller ones keep full precision.
                If dC > 1 Then dC = Math.Round(dC, 1)
                RLc.value = dC
                tbCvalue.Text = RLc.aStrValue
            Else
                ' cambia L
                dC = RLc.value * 10 ^ -12
                dL = 10 ^ 9 / (u2f2 * dC)
                If dL > 1 Then dL = Math.Round(dL, 1)
                RLL.value = dL
                tbLvalue.Text = RLL.aStrValue

            End If
            Windipoles.DSP()
        Catch ex As Exception
            Dim s As String = ex.ToString
            dlg_Log.logfile(ex, "")
        End Try


    End Sub
    ''' <summary>
    ''' First reorders ivRLC so slot 0 is the capacitor, swapping when slot 1 holds a C; the empty
    ''' ElseIf covers the already ordered case. It then selects the combos from the stored IDs and
    ''' computes f = 1/(2π√(LC)). Example: L = 1000 nH and C = 100 pF give LC = 1e-16, √ = 1e-8, f ≈
    ''' 1.5915e7, shown as "15.92 MHz".
    ''' </summary>
    Public Sub btnFres_Click(sender As Object, e As EventArgs) Handles btnFres.Click
        Try
            If res Is Nothing OrElse res.ivRLC.Length < 2 Then Exit Sub
            Dim dL, dC, dFres As Double
            Dim c As Int32

            Dim L As Int32 = res.ivRLC(1)
            Dim iC As Int32 = res.ivRLC(0)
            If L > -1 AndAlso L < Windipoles.vRLC(Windipoles.curCirc).Length AndAlso Windipoles.vRLC(Windipoles.curCirc)(L).tipo = enum_RLC.C Then
                Dim ixx As Int32 = res.ivRLC(1)
                res.ivRLC(1) = res.ivRLC(0)
                res.ivRLC(0) = ixx
            ElseIf iC > -1 AndAlso iC < Windipoles.vRLC(Windipoles.curCirc).Length AndAlso Windipoles.vRLC(Windipoles.curCirc)(iC).tipo = enum_RLC.C Then
            End If

            Dim RLC, RLL As C_RLC
            RLC = Nothing
            RLL = Nothing
            ' Repopulating clears any selection, so it is done only when one of the combos has
            ' nothing selected.
            If cbC.SelectedIndex > -1 AndAlso cbL.SelectedIndex > -1 Then

            Else
                populateCb()
            End If


            L = 0
            ' First pass tries slot 0 as the capacitor and slot 1 as the inductor. If no capacitor
            ' entry got selected, the second pass tries the opposite order. Matching against
            ' vRLC_C and vRLC_L is what filters out the wrong type.
            Do
                RLC = C_RLC.getRLCByID(res.id_RLC(L))
                If RLC IsNot Nothing Then
                    For c = 0 To vRLC_C.Length - 1 'choque entre los RLC y las C
                        If vRLC_C(c).ID = RLC.ID AndAlso vRLC_C(c).iNode.Length > 1 Then
                            Dim n1, n2 As Int32
                            n1 = vRLC_C(c).iNode(0)
                            n2 = vRLC_C(c).iNode(1)
                            If n1 > n2 Then
                                Dim zz = n2 : n2 = n1 : n1 = zz
                            End If
                            Dim sData As String = String.Format("{0}/{1}", n1.ToString(), n2.ToString())
                            ' FindStringExact returns -1 when the text is not found, which clears the
                            ' selection.
                            cbC.SelectedIndex = cbC.FindStringExact(sData)
                            Exit For
                        ElseIf vRLC_C(c).ID = RLC.ID Then
                            ' A part with fewer than two nodes gets a two-slot array (missing ones 0), so later reads
                            ' of iNode(0) and iNode(1) stay in range.
                            ReDim Preserve vRLC_C(c).iNode(1)
                        End If
                    Next

                End If
                RLL = C_RLC.getRLCByID(res.id_RLC(1 - L))
                If RLL IsNot Nothing Then
                    For c = 0 To vRLC_L.Length - 1
                        If vRLC_L(c).ID = RLL.ID AndAlso vRLC_L(c).iNode.Length > 1 Then 'hallamos el nodo
                            Dim n1, n2 As Int32
                            n1 = vRLC_L(c).iNode(0)
                            n2 = vRLC_L(c).iNode(1)
                            If n1 > n2 Then
                                Dim zz = n2 : n2 = n1 : n1 = zz
                            End If
                            Dim sData As String = String.Format("{0}/{1}", n1.ToString(), n2.ToString())
                            cbL.SelectedIndex = cbL.FindStringExact(sData)
                            Exit For
                        ElseIf vRLC_L(c).ID = RLL.ID Then
                            ReDim Preserve vRLC_L(c).iNode(1)
                        End If
                    Next

                End If
                If cbC.SelectedIndex > -1 Then Exit Do
                L += 1
            Loop While L <= 1


            ' Both parts first take the value text from the boxes, so typed but unconfirmed values
            ' are used.
            If RLL IsNot Nothing Then
                RLL.dblClick(Nothing, tbLvalue.Text)
                dL = RLL.value * 10 ^ -9
                RLC.dblClick(Nothing, tbCvalue.Text)
                dC = RLC.value * 10 ^ -12

                dFres = 1 / (2 * Math.PI * Math.Sqrt(dL * dC))

                Dim dF As Double = dFres
                Dim s As String = ""
                ' Below 1000 Hz no unit is added and the number is followed by a bare space.
                If dF >= 10 ^ 9 Then
                    dF /= 10 ^ 9
                    s = "GHz"
                ElseIf dF >= 10 ^ 6 Then
                    dF /= 10 ^ 6
                    s = "MHz"
                ElseIf dF >= 1000 Then
                    dF /= 1000
                    s = "KHz"
                End If

                tbFres.Text = Math.Round(dF, 2).ToString(us) & " " & s
            End If
            Windipoles.DSP()
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Orders the ID pair so slot 1 is the capacitor and slot 0 the inductor; the swap is written
    ''' into the caller's array. It then selects both combos and loads both values. When either part
    ''' is not in the lists, only tbCvalue is cleared.
    ''' </summary>
    Public Sub selectLC(ByRef ID_vRLC() As Int64)
        Dim L As Int32 = 1
        populateCb()

        Dim resLc As C_RLC = C_RLC.getRLCByID(ID_vRLC(L))
        Dim resLL As C_RLC = C_RLC.getRLCByID(ID_vRLC(1 - L))
        If resLc IsNot Nothing AndAlso resLc.tipo = enum_RLC.L Then
            Dim zz As Int64 = ID_vRLC(0)
            ID_vRLC(0) = ID_vRLC(1)
            ID_vRLC(1) = zz
            resLc = C_RLC.getRLCByID(ID_vRLC(L))
            resLL = C_RLC.getRLCByID(ID_vRLC(1 - L))
        End If

        Dim indC As Int32 = -1
        Dim indL As Int32
        If resLc Is Nothing Then

        Else
            For indL = 0 To vRLC_C.Length - 1
                If resLc.ID = vRLC_C(indL).ID Then
                    indC = indL
                    Exit For
                End If
            Next
        End If

        Dim indLL As Int32 = -1

        For indL = 0 To vRLC_L.Length - 1
            If resLL IsNot Nothing AndAlso resLL.ID = vRLC_L(indL).ID Then
                indLL = indL
                Exit For
            End If
        Next
        If indC > -1 AndAlso indLL > -1 Then
            ' Maps the vRLC_C/vRLC_L indexes to combo box indexes. See the note on vRLC_C.
            cbC.SelectedIndex = comboIndex(vRLC_C, indC)
            cbL.SelectedIndex = comboIndex(vRLC_L, indLL)
            tbCvalue.Text = resLc.aStrValue
            tbLvalue.Text = resLL.aStrValue
        Else
            tbCvalue.Text = ""
        End If

    End Sub
    ''' <summary>
    ''' Counts earlier entries that have at least two nodes, since only those got a combo item.
    ''' Example: node counts [2,1,2] and i = 2 give combo index 1. An entry with fewer than two
    ''' nodes has no item, so it returns -1, which clears the selection.
    ''' </summary>
    Private Function comboIndex(v() As C_RLC, i As Int32) As Int32
        If v(i).iNode.Length < 2 Then Return -1
        Dim n As Int32 = 0
        For k As Int32 = 0 To i - 1
            If v(k).iNode.Length > 1 Then n += 1
        Next
        Return n
    End Function
    ''' <summary>
    ''' Copies the chosen pair into tbL1 and re-resolves the parts without repopulating, which would
    ''' wipe this selection, then refreshes the reactances. bBlock ignores the change event that
    ''' dblClick itself raises by setting cbL.SelectedIndex.
    ''' </summary>
    Private Sub cbL_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbL.SelectedIndexChanged
        Static bBlock As Boolean = False
        If bBlock Then Exit Sub
        Try
            bBlock = True
            If cbL.SelectedIndex > -1 Then
                tbL1.Text = cbL.Items(cbL.SelectedIndex)
                dblClick(True, False)
                tbLCvalue_TextChanged(Nothing, Nothing)
            End If

        Catch ex As Exception

        Finally
            bBlock = False
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the inductor combo: copy the chosen pair into tbC1, re-resolve without
    ''' repopulating, refresh the reactances.
    ''' </summary>
    Private Sub cbC_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbC.SelectedIndexChanged
        Static bBlock As Boolean = False
        If bBlock Then Exit Sub
        Try
            bBlock = True
            If cbC.SelectedIndex > -1 Then
                tbC1.Text = cbC.Items(cbC.SelectedIndex)
                dblClick(True, False)
                tbLCvalue_TextChanged(Nothing, Nothing)
            End If

        Catch ex As Exception

        Finally
            bBlock = False
        End Try
    End Sub
End Class
End Namespace
