' Keeps an application log file in the temp folder and shows it in an editable dialog. The shared
' logfile method appends timestamped entries from anywhere, with no dialog instance needed. On
' load, dsp puts the head of the file into TextBox1 and keeps the remainder in sRest. OK writes
' both back, so edits to the shown lines persist and unshown lines survive.
Imports System.Windows.Forms
Imports System.IO

Namespace WinDipoles
Public Class dlg_Log
    Private Shared path As String = ""
    ' The lines of the file beyond those shown, written back after the text box on OK.
    Private sRest As String = ""

    ''' <summary>
    ''' The log name is the executable's file name plus "_Log.txt", so "app.exe" gives
    ''' "app.exe_Log.txt" in the temp directory.
    ''' </summary>
    Shared Sub New()
        Dim parts As String() = Split(Application.ExecutablePath, IO.Path.DirectorySeparatorChar)
        Dim exename As String = parts(parts.Length - 1)
        path = System.IO.Path.GetTempPath + exename + "_Log.txt"
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try

            ' OK replaces the whole file with the text box and the lines beyond those loaded.
            Dim fs As FileStream = New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.Read)
            Try
            Dim writer As StreamWriter = New StreamWriter(fs)
            writer.Write(TextBox1.Text & sRest)
            writer.Close()
            Finally
                fs.Close()
            End Try

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


    ''' <summary>
    ''' Each entry is a dashed line with date and time, then the exception text and a tab if an
    ''' exception is given, then msg.
    ''' </summary>
    Public Shared Sub logfile(ByVal ex As Exception, Optional msg As String = "")
        Try

            Dim msgout As String = "-----------------------------------  "

            msgout += Now.ToShortDateString & " " & Now.ToShortTimeString & vbCrLf

            If Not ex Is Nothing Then
                msgout += ex.ToString & "" & vbTab
            End If
            msgout += msg & vbCrLf

            Dim fs As FileStream = New FileStream(path, FileMode.Append, FileAccess.Write, FileShare.Read)
            Try
            ' Once the file exceeds 100000 bytes, it is recreated empty, so the new entry starts a
            ' fresh log.
            If fs.Length > 100000 Then
                fs.Close()
                fs = New FileStream(path, FileMode.Create, FileAccess.Write, FileShare.Read)

            End If
            Dim writer As StreamWriter = New StreamWriter(fs)
            writer.Write(msgout)
            writer.Close()
            Finally
                fs.Close()
            End Try

        Catch ex1 As Exception
            ' Failures to log are shown to the user rather than rethrown, together with the
            ' exception that was being logged.
            MessageBox.Show("Error while trying to write into logfile." & vbCrLf & ex1.ToString)
            If Not ex Is Nothing Then
                MessageBox.Show(ex.ToString, "Cause:", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
    End Sub


    Public Sub dsp()
        Try

            Dim fs As FileStream = New FileStream(path, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
            Dim reader As StreamReader = New StreamReader(fs)
            Dim str As String = ""
            Dim i As Integer = 0
            ' The counter stops after 201 lines (i runs 0 to 200), or earlier at end of file;
            ' every line gets a CrLf appended.
            Do
                str = str + reader.ReadLine() + vbCrLf

                If reader.EndOfStream Then
                    Exit Do
                End If
                i = i + 1
            Loop Until i > 200
            TextBox1.Text = str
            sRest = reader.ReadToEnd()
            reader.Close()
            fs.Close()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub dlg_DspLogFile_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        dsp()
    End Sub

    ''' <summary>
    ''' Clearing sRest too means OK then writes an empty file.
    ''' </summary>
    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClear.Click
        TextBox1.Text = ""
        sRest = ""
    End Sub
End Class
End Namespace
