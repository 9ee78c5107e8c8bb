' Reads font names and per-line font numbers from RTF text, appends font tables to a stored RTF
' string, and shows that string in a RichTextBox. getFontNames fills the arrays that
' add_rtfVar_Fnts and getFntAt_rtfVarLine read, so it must run first.
Imports System.Text.RegularExpressions

Namespace WinDipoles
Public Class rtbUtility

    Dim vFontNames(-1) As String
    Dim vFntAtVar(-1) As Integer
    Dim rtb As RichTextBox
    Dim rtf As String
    ''' <summary>
    ''' Shared by all instances; it counts segments containing "=" and indexes vFntAtVar, so it
    ''' keeps growing across getFontNames calls.
    ''' </summary>
    Private Shared rtfVarLine As Integer = 0
    ''' <summary>
    ''' Shared; index of the first font name that add_rtfVar_Fnts has not yet written.
    ''' </summary>
    Private Shared lastFntName As Integer = 0
    Dim fntSz As Integer = 11
    Dim caretPos As Integer = 0

    Sub getFontNames(ByVal rtf As String)
        Try
            Dim vRtf() As String = Split(rtf, "\")
            Dim i As Integer = Array.IndexOf(vRtf, "fonttbl{")
            Dim noFnt As Integer = 0
            Dim pos1, pos2 As Integer
            Dim fontName As String
            Do
                i += 1
                ' Segments without a space are skipped; for example, "fnil Arial;}{" yields
                ' "Arial".
                pos1 = InStr(vRtf(i), " ")
                If pos1 = 0 Then Continue Do
                pos2 = InStr(vRtf(i), ";")
                fontName = Mid(vRtf(i), pos1 + 1, pos2 - pos1 - 1)
                ReDim Preserve vFontNames(noFnt)
                vFontNames(noFnt) = Mid(vRtf(i), pos1 + 1, pos2 - pos1 - 1)
                noFnt += 1
            Loop Until InStr(vRtf(i), "}}")
            Do
                i += 1
                If i >= vRtf.Length Then Exit Do
                If Regex.IsMatch(vRtf(i), "^f([0-9])+") Then
                    ' This f-number is later used directly as an index into vFontNames.
                    noFnt = Int32.Parse(Regex.Match(vRtf(i), "^f([0-9]+)").Groups(1).Value)
                    ReDim Preserve vFntAtVar(rtfVarLine)
                    vFntAtVar(rtfVarLine) = noFnt
                End If
                If InStr(vRtf(i), "=") Then rtfVarLine += 1
            Loop Until False

        Catch ex As Exception
        End Try
    End Sub
    Sub add_rtfVar_Fnts()
        Try
            Dim msg As String = "{\fonttbl "
            For i As Integer = lastFntName To vFontNames.Length - 1
                ' Entries are numbered from 1, so the first name gets \f1.
                msg = msg & String.Format("{{\f{0} {1};}}", i + 1, vFontNames(i))
            Next
            lastFntName = vFontNames.Length
            msg = msg & "}" & vbCrLf
            rtf = rtf & msg

        Catch ex As Exception
        End Try
    End Sub
    Function getFntAt_rtfVarLine(ByVal nline As Integer) As String
        Return vFontNames(vFntAtVar(nline))
    End Function
    Sub Dsp()
        rtb.Rtf = rtf & "}"
        rtb.Select(caretPos, caretPos)
        rtb.ScrollToCaret()
    End Sub

End Class
End Namespace
