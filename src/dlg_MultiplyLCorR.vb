' Scales component values in the current circuit: inductors and capacitors outside the load and
' source groups each by their own factor, and every resistor by a third factor. When the dialog is
' shown, it records the history selection and takes a snapshot of all L, C and R values in element
' order. Each apply first restores that snapshot, then multiplies, rebuilds the circuit, saves a
' history state and sets bDone. Cancel and later applies use bDone to move the history selection
' back to the recorded index.
Namespace WinDipoles
Public Class dlg_MultiplyLCorR

    Public Shared us As New System.Globalization.CultureInfo("en-US")
    Public bDone As Boolean = False
    Dim bInit As Boolean = False
    ''' <summary>
    ''' History selection index taken when the dialog is shown; -1 is stored as 0.
    ''' </summary>
    Dim iniHist As Integer
    Dim multValueL As Double = 1
    Dim multValueC As Double = 1
    Dim multValueR As Double = 1

    ''' <summary>
    ''' Snapshot of L, C and R values in element order. ic is its fill and read cursor.
    ''' </summary>
    Dim curValues() As Double = {}
    Dim ic As Integer = 0

    Public Function DoApply() As Boolean
        Dim wasOK As Boolean = False

        ' After an earlier successful apply, the history selection goes back to the index recorded
        ' on Shown before the values are multiplied again.
        If bDone Then
            Call Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
            Dim h = iniHist
            Windipoles.BLSelIndex = h
            bDone = False
        End If

        Dim bRet As Boolean = False

        ' Restoring first makes the factors act on the original values: applying 2 and then 3
        ' gives three times the original, not six.
        resetOriginalValues()

        Try
            ' The text is evaluated by formulas2 and its result is parsed with en-US rules, so
            ' "1.5" uses a dot as the decimal separator. If parsing fails or an exception is
            ' thrown, bRet stays False.
            Dim ico As New formulas2(0, Replace(Me.tbMultL.Text, vbCrLf, ""), False)
            If Double.TryParse(ico.retEq, Globalization.NumberStyles.Number, us, multValueL) Then
                bRet = True
            Else
                GoTo ult0
            End If
        Catch ex As Exception

        End Try
ult0:
        Dim bRet2 As Boolean = False
        Try
            Dim ico As New formulas2(0, Replace(Me.tbMultC.Text, vbCrLf, ""), False)
            If Double.TryParse(ico.retEq, Globalization.NumberStyles.Number, us, multValueC) Then
                bRet2 = True
            End If
        Catch ex As Exception

        End Try

        Dim bRet3 As Boolean = False
        Try
            Dim ico As New formulas2(0, Replace(Me.tbMultR.Text, vbCrLf, ""), False)
            If Double.TryParse(ico.retEq, Globalization.NumberStyles.Number, us, multValueR) Then
                bRet3 = True
            End If
        Catch ex As Exception

        End Try

        ' Nothing is multiplied unless all three factors parse, but the values have already been
        ' restored from the snapshot.
        If bRet AndAlso bRet2 AndAlso bRet3 Then

            Dim h = Windipoles.BLSelIndex

            doMultiplyL()
            doMultiplyC()
            doMultiplyR()

            ' The circuit is turned into a string and parsed again so the new values take effect.
            ' h keeps the selection across the parse, and h + 1 then selects the entry that
            ' guardaEstado just saved.
            Dim strCirc As String = Windipoles.aStrCircuito()
            Windipoles.BLSelIndex = h
            Windipoles.parseCircuitoDsp(strCirc)

            Windipoles.state(Windipoles.curCirc).guardaEstado("Multiply values", False)

            Windipoles.BLSelIndex = h + 1

            bDone = True
            wasOK = True
        End If

        ' The display is refreshed whether or not the apply succeeded.
        Windipoles.wd.DSP()

        Return wasOK
    End Function

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Dim bOK As Boolean = False
        ' OK applies only if nothing has been applied yet; after Apply it just closes.
        If bDone = False Then
            If Me.DoApply Then bOK = True
        Else
            bOK = True
        End If
        If bOK Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnApply_Click(sender As Object, e As EventArgs) Handles btnApply.Click
        DoApply()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Moves the history selection back to iniHist so that a successful apply is undone on
        ' cancel.
        If bDone Then
            Call Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
            Dim h = iniHist
            Windipoles.BLSelIndex = h
            bDone = False
        End If
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlg_MultiplyLCorR_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        bInit = True
    End Sub

    Private Sub dlg_MultiplyLCorR_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            iniHist = Windipoles.BLSelIndex

            If iniHist = -1 Then iniHist = 0

            getCurrentValues()

        Catch ex As Exception
            Dim st = ex.ToString
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    Sub getCurrentValues()
        Try
            Dim i As Integer

            ' The same L/C/R filter and order are used in resetOriginalValues, so each snapshot
            ' entry goes back to the element it came from.
            For i = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                Dim c As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)

                If c.tipo = enum_RLC.L OrElse c.tipo = enum_RLC.C OrElse c.tipo = enum_RLC.R Then

                    ReDim Preserve curValues(ic)
                    curValues(ic) = c.value
                    ic += 1
                End If
            Next
        Catch ex As Exception
            Dim st = ex.ToString
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub
    Sub resetOriginalValues()
        Try
            ic = 0
            Dim i As Integer

            For i = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                Dim c As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)

                If c.tipo = enum_RLC.L OrElse c.tipo = enum_RLC.C OrElse c.tipo = enum_RLC.R Then
                    c.value = curValues(ic)
                    ic += 1
                End If
            Next
        Catch ex As Exception
            Dim st = ex.ToString
            MsgBox(ex.Message)
            Exit Sub
        End Try
    End Sub

    Private Sub doMultiplyL()
        Try
            For i As Integer = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1

                Dim c As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)

                ' Elements in the load and source groups keep their inductance.
                If c.group <> enum_groupRLC.load AndAlso c.group <> enum_groupRLC.source Then

                    If c.tipo = enum_RLC.L Then

                        c.value *= multValueL

                    End If

                End If

            Next
        Catch ex As Exception
            Dim st = ex.ToString
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub
    Private Sub doMultiplyC()
        Try
            For i As Integer = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1

                Dim c As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)

                ' Elements in the load and source groups keep their capacitance.
                If c.group <> enum_groupRLC.load AndAlso c.group <> enum_groupRLC.source Then

                    If c.tipo = enum_RLC.C Then

                        c.value *= multValueC

                    End If

                End If

            Next
        Catch ex As Exception
            Dim st = ex.ToString
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub
    Private Sub doMultiplyR()
        Try
            For i As Integer = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1

                Dim c As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(i)

                ' There is no group check here, so resistors in every group are scaled, including
                ' load and source.
                If c.tipo = enum_RLC.R Then

                    c.value *= multValueR

                End If

            Next
        Catch ex As Exception
            Dim st = ex.ToString
            MsgBox(ex.Message)
            Exit Sub
        End Try

    End Sub


End Class
End Namespace
