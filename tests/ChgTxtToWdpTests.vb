Imports System.IO

Public Class ChgTxtToWdpTests
    ' The dialog's Browse and Convert open modal windows (folder browser, MsgBox); a timer running in their
    ' message loop closes each with OK and keeps the text of Mono's message boxes.
    Private ReadOnly msgs As New List(Of String)

    Private Sub CloseModal(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f.Modal Then
                Dim fi = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                If fi IsNot Nothing Then msgs.Add(CStr(fi.GetValue(f)))
                f.DialogResult = DialogResult.OK
                Exit For
            End If
        Next
    End Sub

    ' Browse to a new folder holding files (one .wdp each time), check "Create backup folder", Convert.
    Private Function Convert(ParamArray files() As String) As String
        Dim dir = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(dir)
        For Each f In files : File.WriteAllText(Path.Combine(dir, f), f) : Next
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, AddressOf CloseModal
        t.Start()
        Using d As New dlgChgTxtToWdp
            d.Show()
            d.FolderBrowserDialog1.SelectedPath = dir
            d.btnBrowse.PerformClick()
            d.chkBackup.Checked = True
            d.btnConvert.PerformClick()
            t.Stop()
            Assert.Equal(files.Length - 1, d.ListBox2.Items.Count)
        End Using
        Return dir
    End Function

    <Fact>
    Sub ConvertRenamesTxtAndKeepsBackup()
        Dim dir = Convert("a.txt", "b.TXT", "c.wdp")
        Assert.Equal({"a.wdp", "b.wdp", "c.wdp"}, Directory.GetFiles(dir).Select(AddressOf Path.GetFileName).OrderBy(Function(s) s))
        Assert.Equal("b.TXT", File.ReadAllText(Path.Combine(dir, "txtbackup", "b.TXT")))
        Assert.Equal({"Conversion has been successfull."}, msgs)
    End Sub

    <Fact>
    Sub FolderWithoutTxtIsRefused()
        Dim dir = Convert("c.wdp")
        Assert.False(Directory.Exists(Path.Combine(dir, "txtbackup")))
        Assert.Equal({"There is no .txt file or conversion " & vbCrLf & "  already has been executed."}, msgs)
    End Sub
End Class
