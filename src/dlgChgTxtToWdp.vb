' Lets the user pick a folder, lists every file in it whose name ends in .txt in any letter case,
' and renames each one to the same name ending in .wdp, first copying the originals into a fresh
' backup folder if the user asks. Browsing fills txtFilesPath and ListBox1 in step. Convert
' requires the two to hold the same number of entries, then empties txtFilesPath so a second
' Convert is refused until the folder is browsed again. The shared path field sets the browser's
' starting folder, the backup location, the prefix cut from displayed names and the folder opened
' in Explorer.
Imports System.IO

Namespace WinDipoles
Public Class dlgChgTxtToWdp

    ''' <summary>
    ''' Full paths of the matched .txt files; index i matches ListBox1 item i.
    ''' </summary>
    Dim txtFilesPath() As String
    ''' <summary>
    ''' Target names built by Convert, index-aligned with txtFilesPath.
    ''' </summary>
    Dim wdpFilesPath() As String
    Dim path As String = ""

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub bntConvert_Click(sender As Object, e As EventArgs) Handles btnConvert.Click

        Dim oldCursor As Cursor = Nothing

        Dim numErrors As Integer

        Try

            oldCursor = Cursor.Current

            ' txtFilesPath is emptied after each conversion, so this also stops the same list from
            ' being converted twice.
            If txtFilesPath Is Nothing OrElse txtFilesPath.Length < 1 OrElse ListBox1.Items.Count <> txtFilesPath.Length Then
                MsgBox("There is no .txt file or conversion " & vbCrLf & "  already has been executed.")
                Exit Try
            End If

            Dim newBackupFolder As String
            Dim backupFoderRoot As String = IO.Path.Combine(path, "txtbackup")
            Dim l As Integer = 1
            Dim suffix As String = ""

            ' disable the controls
            chkBackup.Enabled = False
            btnConvert.Enabled = False
            btnBrowse.Enabled = False
            tbPath.Enabled = False
            Cursor.Current = Cursors.WaitCursor

            ' create backup folder
            Do
                ' Tries "txtbackup", then "txtbackup_1", "txtbackup_2" and so on until a name does
                ' not exist. When backup is unchecked, the loop still stops at the first free name
                ' but creates nothing.
                newBackupFolder = backupFoderRoot & suffix
                If (Not System.IO.Directory.Exists(newBackupFolder)) Then

                    If chkBackup.Checked Then
                        System.IO.Directory.CreateDirectory(newBackupFolder)
                    End If

                    Exit Do

                Else
                    suffix = "_" & l.ToString
                    l = l + 1
                End If

            Loop

            ReDim wdpFilesPath(txtFilesPath.Length - 1)

            numErrors = 0

            For i As Integer = 0 To txtFilesPath.Length - 1

                wdpFilesPath(i) = txtFilesPath(i)
                ' Drops the last four characters and appends ".wdp", so "C:\data\a.TXT" becomes
                ' "C:\data\a.wdp". Browse only keeps paths longer than four characters that end in
                ' ".txt".
                wdpFilesPath(i) = Mid(wdpFilesPath(i), 1, Len(wdpFilesPath(i)) - 4) & ".wdp"

                Try
                    If chkBackup.Checked Then
                        ' The copy's file name comes from ListBox1 item i, so the list must still
                        ' match txtFilesPath. A failed copy is counted, but that file is still
                        ' renamed below.
                        File.Copy(txtFilesPath(i), newBackupFolder & IO.Path.DirectorySeparatorChar & ListBox1.Items(i).ToString)
                    End If
                Catch ex As Exception
                    numErrors = numErrors + 1
                End Try

            Next

            ListBox2.Items.Clear()

            For i As Integer = 0 To txtFilesPath.Length - 1

                Try
                    ' Each rename is tried on its own. A failure is shown as an "error:" entry and
                    ' counted, and the loop carries on with the next file.
                    File.Move(txtFilesPath(i), wdpFilesPath(i))
                    ListBox2.Items.Add(Replace(wdpFilesPath(i), path, "", 1, 1))
                Catch ex As Exception
                    ListBox2.Items.Add("error: " & txtFilesPath(i))
                    numErrors = numErrors + 1
                End Try

            Next

            txtFilesPath = New String() {}

            If numErrors <> 0 Then
                MsgBox(numErrors.ToString & " errors where found.")
            Else
                MsgBox("Conversion has been successfull.")
            End If

        Catch ex As Exception
            MsgBox("Conversion aborted: " & ex.Message)
        Finally

            ' re enable the controls
            chkBackup.Enabled = True
            btnConvert.Enabled = True
            btnBrowse.Enabled = True
            tbPath.Enabled = True

            ' oldCursor stays Nothing only if an exception came before the cursor was saved.
            If Not oldCursor Is Nothing Then
                Try
                    ' restore original cursor
                    Cursor.Current = oldCursor
                Catch ex As Exception

                End Try
            End If

        End Try

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnBrowse_Click(sender As System.Object, e As System.EventArgs) Handles btnBrowse.Click
        Try

            If System.IO.Directory.Exists(path) Then
                FolderBrowserDialog1.SelectedPath = path
            End If

            Dim result As System.Windows.Forms.DialogResult = FolderBrowserDialog1.ShowDialog()

            ' Both OK and Yes are treated as acceptance.
            If result = System.Windows.Forms.DialogResult.Yes _
            OrElse result = System.Windows.Forms.DialogResult.OK Then

                Dim fileList() As String

                path = FolderBrowserDialog1.SelectedPath
                tbPath.Text = path

                fileList = Nothing

                ' Leaving here keeps the previous lists and txtFilesPath unchanged.
                If Not System.IO.Directory.Exists(path) Then
                    Exit Try
                End If

                ListBox1.Items.Clear()
                ListBox2.Items.Clear()

                fileList = System.IO.Directory.GetFiles(FolderBrowserDialog1.SelectedPath)

                ' Resets txtFilesPath to an empty array so the growth below starts from zero.
                ReDim Preserve txtFilesPath(-1)

                ' select all files with txt extension
                For Each s As String In fileList

                    ' LCase makes ".TXT" and ".Txt" match as well.
                    If Len(s) > 4 AndAlso Strings.Right(LCase(s), 4) = ".txt" Then
                        ListBox1.Items.Add(Replace(s, path, "", 1, 1))
                        ' Grows the array by one slot per match, so its length always equals the
                        ' number of ListBox1 items added.
                        ReDim Preserve txtFilesPath(txtFilesPath.Length)
                        txtFilesPath(txtFilesPath.Length - 1) = s
                    End If

                Next

            End If

        Catch ex As Exception
            MsgBox("Unable to read the folder: " & ex.Message)

        End Try


    End Sub

    Private Sub btnOpenFolder_Click(sender As Object, e As EventArgs) Handles btnOpenFolder.Click

        Try

            ' Opens Explorer only for a folder that was chosen and still exists; any error from
            ' starting it is ignored.
            If Len(path) <> 0 AndAlso System.IO.Directory.Exists(path) Then
                Process.Start("explorer.exe", path)
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub
End Class
End Namespace
