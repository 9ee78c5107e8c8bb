' Event handlers for the main form's menu, timer and recent-file actions. Menu items open modal
' dialogs, and each timer runs its action once and then stops itself. Every exception raised
' inside the handlers is caught and discarded.
Imports System.Drawing.Drawing2D
Imports System.Numerics


Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The index comes from the first space-separated word of the menu text, minus one. For
    ''' example, "3 name.wdp" gives n = 2, which opens recentFiles(2). Non-numeric text or an
    ''' out-of-range index ends in the empty Catch.
    ''' </summary>
    Private Sub recentFile_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim clicked As ToolStripItem = CType(sender, ToolStripItem)
            Dim ss() = Split(clicked.Text, " ")
            Dim n As Integer = Integer.Parse(ss(0)) - 1
            Dim fname = recentFiles(n)
            Me.OpenFile(True, fname)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Stopping right after Dsp2 makes each Start run the display once, after the interval.
    ''' </summary>
    Private Sub Timer2_Tick(sender As System.Object, e As System.EventArgs) Handles Timer2.Tick
        Dsp2()
        Me.Timer2.Stop()
    End Sub

    Private Sub MultiplydivideByToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles MultiplydivideByToolStripMenuItem.Click
        Try
            Dim dlg As New dlg_MultiplyDivide
            Dim dr As DialogResult = dlg.ShowDialog()
            If dr = Windows.Forms.DialogResult.OK Then
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub MultiplyLCorR_Click(sender As System.Object, e As System.EventArgs) Handles MultiplyLCorR.Click
        Try
            Dim dlg As New dlg_MultiplyLCorR
            Dim dr As DialogResult = dlg.ShowDialog()
            ' The index is read after the dialog closes, and on Cancel it is written back to
            ' ToolStripLB1.
            Dim n = BLSelIndex

            If dr = Windows.Forms.DialogResult.OK Then
            ElseIf dr = Windows.Forms.DialogResult.Cancel Then
                wd.ToolStripLB1.SelectedIndex = n
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The timer is stopped first, so tooltips are re-enabled only once per Start, after its delay.
    ''' </summary>
    Private Sub Timer3_Tick(sender As System.Object, e As System.EventArgs) Handles Timer3.Tick
        Me.Timer3.Stop()
        ToolTip1.Active = True
    End Sub


    Private Sub ChangetxtTowdpToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ChangetxtTowdpToolStripMenuItem.Click
        Try
            Dim dlg As New dlgChgTxtToWdp
            Dim dr As DialogResult
            dr = dlg.ShowDialog()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Follows the Win32 MSG layout, with the point split into two integers.
    ''' </summary>
    Private Structure MSG
        Public hwnd As IntPtr
        Public message As Integer
        Public wParam As IntPtr
        Public lParam As IntPtr
        Public time As Integer
        Public ptX As Integer
        Public ptY As Integer
    End Structure

    ''' <summary>
    ''' The signature takes the message text and a colour given by name.
    ''' </summary>
    Public Delegate Sub delDspMsg(ByVal e1 As String, ByVal nomColor As String)
End Class

End Namespace
