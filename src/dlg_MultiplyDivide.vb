' Multiplies the value of each inductor and capacitor in the current circuit by a number typed
' into the dialog. DoApply turns the expression in tbExpression into that number, scales the
' components with doMultiply, reparses the circuit, records a history state and redraws. On load
' the dialog saves Windipoles.BLSelIndex in iniHist. A second Apply, or Cancel after an Apply,
' sets BLSelIndex back to that saved index first.
Imports System.Globalization

Namespace WinDipoles
Public Class dlg_MultiplyDivide
    Public Shared us As New System.Globalization.CultureInfo("en-US")
    ''' <summary>
    ''' Set after a successful apply. OK and Cancel read it to decide what to do.
    ''' </summary>
    Public bDone As Boolean = False
    Dim bInit As Boolean = False
    Dim iniHist As Integer
    Dim multValue As Double = 1

    Public Function DoApply() As Boolean
        Dim lastBL As Integer
        Dim ret As Boolean = False
        If bDone Then
            lastBL = iniHist
            Windipoles.BLSelIndex = lastBL
            bDone = False
        End If
        Dim bValidOperation As Boolean = False
        Try
            Dim f2 As New formulas2(0, Replace(tbExpression.Text, vbCrLf, ""), False)

            ' Uses the en-US culture so a dot is always the decimal separator. If the expression
            ' throws or its result is not numeric, nothing is multiplied and DoApply returns
            ' False.
            If Double.TryParse(f2.retEq, NumberStyles.Number, us, multValue) Then
                bValidOperation = True
            End If

        Catch ex As Exception
        End Try
        If bValidOperation Then
            doMultiply()
            Dim nuCircuito As String = Windipoles.aStrCircuito
            Windipoles.BLSelIndex = iniHist
            Windipoles.parseCircuitoDsp(nuCircuito)
            Windipoles.state(Windipoles.curCirc).guardaEstado("Multiply values", False)
            ret = True
            bDone = ret
        End If
        Windipoles.wd.DSP()
        Return ret
    End Function

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Dim bCloseOK As Boolean = False
        ' OK applies only if no apply has succeeded yet. After an Apply it just closes, so the
        ' factor is not applied twice.
        If bDone = False Then
            If DoApply() Then bCloseOK = True
        Else
            bCloseOK = True
        End If
        If bCloseOK Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub
    Private Sub btnApply_Click(sender As System.Object, e As System.EventArgs) Handles btnApply.Click
        DoApply()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        If bDone Then
            Windipoles.wd.HistorialToolStripMenuItem_DropDownOpening(Nothing, Nothing)
            Dim lastIdx As Integer = iniHist
            Windipoles.BLSelIndex = lastIdx
            bDone = False
        End If
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlg_design_Butterworth_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        bInit = True
        ' Captured once, when the form loads. DoApply and Cancel reset the history selection to
        ' this index.
        iniHist = Windipoles.BLSelIndex
    End Sub
    Private Sub doMultiply()

        Try
            Dim n As Integer
            For n = 0 To Windipoles.vRLC(Windipoles.curCirc).Length - 1
                Dim myC As C_RLC = Windipoles.vRLC(Windipoles.curCirc)(n)
                ' Loads and sources are skipped, and resistors are left unchanged. With a factor
                ' of 2, an inductor of 10 becomes 20.
                If (myC.group <> enum_groupRLC.load) And (myC.group <> enum_groupRLC.source) Then
                    If (myC.tipo = enum_RLC.C) Or (myC.tipo = enum_RLC.L) Then    ' inductancia, capacitancia
                        If myC.tipo = enum_RLC.L Then
                            myC.value *= multValue
                        Else
                            myC.value *= multValue
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            Dim s As String = ex.ToString
            ' Components scaled before the exception keep their new values.
            MsgBox(ex.Message)
        End Try
    End Sub


End Class
End Namespace
