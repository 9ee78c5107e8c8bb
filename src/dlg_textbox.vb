Namespace WinDipoles
Public Class dlg_textbox
    ''' <summary>
    ''' Set by the caller before showing to prefill the box, and read back after the dialog closes.
    ''' </summary>
    Public txt As String = ""
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        ' Pipes are stripped and empty input falls back to "label", so "a|b" gives "ab" and "|"
        ' gives "label", while the box still shows what was typed.
        txt = Replace(TextBox1.Text, "|", "")
        If txt = "" Then txt = "label"
    End Sub

    Private Sub dlg_textbox_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Assigning a different text here raises TextChanged, so a prefilled value gets the same
        ' cleanup.
        TextBox1.Text = txt
    End Sub
End Class
End Namespace
