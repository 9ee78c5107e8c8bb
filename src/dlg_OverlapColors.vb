' Lets the user pick one color per tab page for drawing overlaps, writing the picks into the
' shared Windipoles.overlappingclrs array and redrawing through wd.DSP. Load snapshots that array
' and fills a grid with each tab's name and a color swatch. Each swatch click and the apply button
' copy the working colors into the shared array at once, so changes show live. Cancel puts the
' snapshot back, and OK applies once more before closing. The caller sets wd, and optionally
' overlapClrs, before the form loads.
Namespace WinDipoles
Public Class dlg_OverlapColors
    Public wd As Windipoles
    Public overlapClrs() As Color = {}
    Dim clrs() As Color = {}
    Dim clrsOld() As Color = {}
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Apply()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        ' Apply may have resized the shared array, so it is resized back to the snapshot's length
        ' before the copy.
        ReDim Windipoles.overlappingclrs(clrsOld.Length - 1)
        Array.Copy(clrsOld, Windipoles.overlappingclrs, clrsOld.Length)
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
        ' Redraws after the restore so the display drops any colors previewed while the dialog was
        ' open.
        wd.DSP()
    End Sub
    Private Sub dlg_OverlapColors_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The snapshot is taken before anything is applied, so Cancel can restore the state
            ' from before the dialog opened.
            ReDim clrsOld(Windipoles.overlappingclrs.Length - 1)
            Array.Copy(Windipoles.overlappingclrs, clrsOld, clrsOld.Length)
            For k As Integer = 0 To wd.TabControl1.TabCount - 1
                Dim clr As Color
                ' Each row's color comes from overlapClrs if it has an entry at k, otherwise from
                ' the shared array, otherwise blue. For example, with three tabs, one preset and
                ' two shared colors, the rows get preset 0, shared 1 and blue.
                If k < overlapClrs.Length Then
                    clr = overlapClrs(k)
                Else
                    If k < Windipoles.overlappingclrs.Length Then
                        clr = Windipoles.overlappingclrs(k)
                    Else
                        clr = System.Drawing.Color.Blue
                    End If
                End If
                ' clrs grows by one entry per tab, so its index k matches the grid row k added
                ' below.
                ReDim Preserve clrs(k)
                clrs(k) = clr
                Dim img As New Bitmap(45, 15, Imaging.PixelFormat.Format32bppRgb)
                Dim g As Graphics = Graphics.FromImage(img)
                g.Clear(clr)
                g.Dispose()
                With DataGridView1
                    .Rows.Add()
                    .Rows(k).Cells(0).Value = wd.TabControl1.TabPages(k).Text
                    .Rows(k).Cells(1).Value = img
                End With
            Next

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
    End Sub
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If e.ColumnIndex = 1 AndAlso e.RowIndex >= 0 Then
            With ColorDialog1
                Dim rowIndx As Integer = e.RowIndex
                Select Case .ShowDialog()
                    Case System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Yes
                        Dim img As New Bitmap(45, 15, Imaging.PixelFormat.Format32bppRgb)
                        Dim g As Graphics = Graphics.FromImage(img)
                        g.Clear(.Color)
                        g.Dispose()
                        ' The old swatch bitmap is fetched before it is replaced so it can be
                        ' disposed afterwards.
                        Dim oldImg As Image = TryCast(DataGridView1.Rows(rowIndx).Cells(1).Value, Image)
                        DataGridView1.Rows(rowIndx).Cells(1).Value = img
                        If oldImg IsNot Nothing Then oldImg.Dispose()
                        clrs(rowIndx) = .Color
                        Apply()
                End Select
            End With
        End If
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Apply()
    End Sub
    Sub Apply()
        With DataGridView1
            Dim i As Integer
            ' Preserve keeps existing entries while the array is fitted to the grid's row count.
            ReDim Preserve Windipoles.overlappingclrs(.Rows.Count - 1)
            For i = 0 To .Rows.Count - 1
                ' Stops copying once clrs runs out, leaving later entries as they already were.
                If i >= clrs.Length Then Exit For
                Windipoles.overlappingclrs(i) = clrs(i)
            Next
        End With
        wd.DSP()
    End Sub
End Class
End Namespace
