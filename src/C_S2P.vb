' Models a circuit element that is either backed by a Touchstone s-parameter file (2, 3 or 4
' ports) or acts as an ideal transformer, extending C_RLC with a second C_RLC, L1, built from the
' same constructor arguments. A double-click opens a file dialog, reads the text with line endings
' normalised to LF, sets tipo2 from the extension and calls getFreq, which fills the parallel
' arrays fr and S, the header's Zo and the frMin/frMax range. The user may then copy that range
' into the current circuit's extras and attach a filename label, tracked through lbl_ID.
' Double-clicks when tipo2 is transformer, and drawing and mouse-down when tipo is s2p, go to the
' Transformer Support region, where the N1:N2 ratio is edited and drawn.
Imports System.Drawing.Drawing2D
Imports System.IO
Imports System.Text.RegularExpressions

Namespace WinDipoles
Public Class C_S2P
    Inherits C_RLC

    'for ideal 2-winding Transformer
    Public L1 As C_RLC
    ''' <summary>
    ''' Winding counts of the ideal transformer, shown as "N1:N2" by pintaTransf and edited in
    ''' dblClickTransf.
    ''' </summary>
    Public N1 As Double = 1      'N1:N2 ratio
    Public N2 As Double = 1      'N1:N2 ratio
    ''' <summary>
    ''' Cleared to 0 on every mouse-down.
    ''' </summary>
    Public incr1 As Double = 0	 'increment of the minor steps

    ''' <summary>
    ''' Fixed en-US culture so numbers with a dot as decimal separator parse the same whatever the
    ''' user's locale is.
    ''' </summary>
    Private us As New System.Globalization.CultureInfo("en-US", False)
    ''' <summary>
    ''' fr(k) is the frequency in Hz of the sample whose matrix is S(k); the two arrays are grown
    ''' and trimmed together in getFreq.
    ''' </summary>
    Public fr() As Double = {}         'frequency points
    Public Zo As Double               'characteristic impedance
    Public ZoCjo As ComplexOld   'characteristic impedance
    ''' <summary>
    ''' Each S(k) holds 4, 9 or 16 entries for a 2-, 3- or 4-port row.
    ''' </summary>
    Public S()() As ComplexOld = {}    's-params
    Public frMin As Double = 0
    Public frMax As Double = 0
    Public filePath As String = ""
    Public nomFile As String = ""
    ''' <summary>
    ''' Zero means no filename label is linked; otherwise it is the ID passed to
    ''' C_Label.getLabelByID.
    ''' </summary>
    Public lbl_ID As Long = 0   'label identifier

    ''' <summary>
    ''' Both constructors build the base and L1 from identical arguments, force both values to 1,
    ''' and call get_Transf_S_and_Yparams only for a transformer.
    ''' </summary>
    Sub New(ByVal panel1 As System.Windows.Forms.SplitterPanel, ByVal value As Decimal, ByVal tipo As enum_RLC, ByVal pA As Point, ByVal pB As Point, ByVal bBlocked As Boolean, tipo2 As enum_RLC)
        MyBase.new(panel1, value, tipo, pA, pB, bBlocked, tipo2)
        L1 = New C_RLC(panel1, value, tipo, pA, pB, bBlocked, tipo2)

        Me.value = 1
        L1.value = 1
        If tipo2 = enum_RLC.transformer Then
            get_Transf_S_and_Yparams()
        End If
    End Sub

    Sub New(ByVal panel1 As System.Windows.Forms.SplitterPanel, ByVal value As Decimal, ByVal tipo As enum_RLC, ByVal pA As Point, ByVal pB As Point, ByVal bBlocked As Boolean, ByVal index As Integer, tipo2 As enum_RLC)
        MyBase.new(panel1, value, tipo, pA, pB, bBlocked, index, tipo2)
        L1 = New C_RLC(panel1, value, tipo, pA, pB, bBlocked, index, tipo2)

        Me.value = 1
        L1.value = 1
        If tipo2 = enum_RLC.transformer Then
            get_Transf_S_and_Yparams()
        End If
    End Sub

    ''' <summary>
    ''' Parses the Touchstone text in text into fr, S, Zo, frMin and frMax, producing five samples
    ''' per data row by linear interpolation toward the next row.
    ''' </summary>
    Public Sub getFreq()
        ' Empty or missing text leaves all arrays and limits unchanged.
        If text Is Nothing OrElse text = "" Then Exit Sub
        Dim i As Integer
        Dim cont As Integer
        Dim i_end As Integer

        '# GHZ S RI R 50
        '1   0.00000000000000E+000 9.97780981732577E-001  0.00000000000000E+000 -2.01964190792019E-002  0.00000000000000E+000 9.97780981732577E-001  0.00000000000000E+000 0.00000000000000E+000  0.00000000000000E+000
        '5   4.67401562651753E-005 6.05418017797514E-001 -1.68422573222919E-003 -4.16265539974735E-001  3.55865306069558E-002 6.05418017797514E-001  1.68422573222919E-003 0.00000000000000E+000  0.00000000000000E+000

        Dim bNoS4P As Boolean = True
        Dim bNoS2P As Boolean = True
        Dim azCoef As Double


        'Parsing of S2P file...
        'look for variable limits
        Try
            ' Splitting on LF alone relies on dblClick having turned CRLF and CR into LF.
            Dim vLines = Split(text, vbLf)
            'total Number of frequency points=vLines.Length-first&final comment lines
            Dim Nlines As Integer = vLines.Length * 5
            ' Generous preallocation: with Nlines = lines*5, each array gets lines*25+1 slots (100
            ' lines give 2501), while each data row uses only five; the excess is trimmed after
            ' the loop.
            ReDim Preserve fr(Nlines * 5)   'frequencies
            ReDim Preserve S(Nlines * 5)    'S parameters
            Nlines = 0
            Dim bDB As Boolean = False
            Dim bMA As Boolean = False
            Dim bRI As Boolean = False
            frMin = 0
            frMax = 0
            ' Scale from the header's unit to Hz; stays 1 when no GHZ, MHZ or KHZ token is
            ' present.
            Dim multiplier As Integer = 1
            Dim vData As String()


            For i = 0 To vLines.Length - 1
                ' Everything after "!" is a Touchstone comment, so only the part before it is
                ' tokenised.
                vData = Split(vLines(i), "!")
                If Len(vData(0)) = 0 Then Continue For

                'Look for comment lines
                Dim vToken() As String

                vToken = Regex.Split(Trim(vData(0)), "\s+")
                If vToken(0).Length = 0 Then Continue For
                ' Option line, e.g. "# GHZ S RI R 50" gives tokens #, GHZ, S, RI, R, 50: bRI is
                ' set, multiplier becomes 1e9 and the last token gives Zo = 50.
                If vToken(0)(0) = "#" Then 'Line corresponding to MagPhase or RealImag

                    vToken = Regex.Split(Trim(UCase(vData(0))), "\s+")
                    'Find unit type (GHz, MHz...) and format type
                    If Array.IndexOf(vToken, "RI") > -1 Then                 'real/imaginary
                        bRI = True
                    ElseIf Array.IndexOf(vToken, "DB") > -1 Then             'log Mag/phase
                        bDB = True
                    ElseIf Array.IndexOf(vToken, "MA") > -1 Then             'lin Mag/phase
                        bMA = True
                    End If
                    ' Walks back past empty tokens so cont points at the last real token, which is
                    ' read as the reference impedance.
                    cont = vToken.Length - 1
                    While (vToken(cont) = "")
                        cont -= 1
                    End While

                    If Array.IndexOf(vToken, "GHZ") > -1 Then               'GHz
                        multiplier = 1.0E+09
                    ElseIf Array.IndexOf(vToken, "MHZ") > -1 Then             'MHz
                        multiplier = 1.0E+06
                    ElseIf Array.IndexOf(vToken, "KHZ") > -1 Then             'kHz
                        multiplier = 1.0E+03
                    End If
                    ' If the last token is not numeric (a header ending in "R" with no value,
                    ' say), Zo falls back to 50.
                    If Double.TryParse(vToken(cont), Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, us, Nothing) Then 'look for Zo impedance
                        Zo = Double.Parse(vToken(cont), us)
                    Else
                        Zo = 50 'system's default value
                    End If
                    azCoef = Math.Sqrt(Zo)
                    ZoCjo = New ComplexOld(Zo, 0)
                Else                                                        'Found line corresponding to params
                    ' A 3-port row spans three physical lines and a 4-port row four, so they are
                    ' joined into one token list and i skips past the extra lines.
                    If tipo2 = enum_RLC.s3p Then
                        Dim str4P As String = ""
                        For k = i To i + 2
                            str4P += " " & vLines(k)
                        Next
                        i = i + 2
                        vToken = Regex.Split(Trim(UCase(str4P)), "\s+")
                    ElseIf tipo2 = enum_RLC.s4p Then
                        Dim str4P As String = ""
                        For k = i To i + 3
                            str4P += " " & vLines(k)
                        Next
                        i = i + 3
                        vToken = Regex.Split(Trim(UCase(str4P)), "\s+")
                    End If

                    Dim vToken2 As String() = Nothing
                    ' Looks ahead to the next data row (joined the same way for 3 and 4 ports) so
                    ' the current row can be interpolated toward it; on the last line vToken2
                    ' stays Nothing.
                    If i < vLines.Length - 1 Then
                        'Look if next line corresponds to params line
                        vData = Split(vLines(i + 1), "!")
                        vToken2 = Regex.Split(Trim(vData(0)), "\s+")
                        If tipo2 = enum_RLC.s3p Then
                            Dim str4P As String = ""
                            For k = i + 1 To Math.Min(i + 3, vLines.Length - 1)
                                str4P += " " & vLines(k)
                            Next
                            vToken2 = Regex.Split(Trim(UCase(str4P)), "\s+")
                        ElseIf tipo2 = enum_RLC.s4p Then
                            Dim str4P As String = ""
                            For k = i + 1 To Math.Min(i + 4, vLines.Length - 1)
                                str4P += " " & vLines(k)
                            Next
                            vToken2 = Regex.Split(Trim(UCase(str4P)), "\s+")
                        End If
                    End If

                    ' A trailing empty token makes counts of 10, 20 or 34; dropping it leaves the
                    ' expected 9, 19 or 33.
                    If vToken.Length = 10 AndAlso vToken(9) = "" Then ReDim Preserve vToken(8) 'If I have x..x vTokens -> use x..x-1 vTokens
                    If vToken.Length = 20 AndAlso vToken(19) = "" Then ReDim Preserve vToken(18) 'If I have x..x vTokens -> use x..x-1 vTokens
                    If vToken.Length = 34 AndAlso vToken(33) = "" Then ReDim Preserve vToken(32) 'If I have x..x vTokens -> use x..x-1 vTokens
                    ' 9 tokens = frequency + 4 complex pairs (2-port), 19 = frequency + 9 pairs
                    ' (3-port), 33 = frequency + 16 pairs (4-port); rows with any other count are
                    ' skipped.
                    If ((vToken.Length = 9) OrElse (vToken.Length = 19)) OrElse (vToken.Length = 33) Then 'If I have x..x vTokens -> use x..x-1 vTokens

                        ' Index 0 of mls is never filled; the frequency in token 0 is parsed
                        ' separately below.
                        Dim mls(vToken.Length - 1) As Double
                        Dim mlsNext(vToken.Length - 1) As Double
                        ' Each data row yields five samples stored at Nlines*5 + ip_, i.e. slots
                        ' 0..4 for the first row, 5..9 for the second.
                        For ip_ As Integer = 0 To 4
                            Dim cont_ As Integer = (Nlines * 5) + ip_
                            Try
                                Dim Sre() As Double = {}   's-param real part
                                Dim Sim() As Double = {}   's-param. imaginary part

                                If vToken.Length = 9 Then
                                    ' i_end is the last S index for the port count, and
                                    ' bNoS2P/bNoS4P record which row sizes were seen, for the
                                    ' tipo2 correction after the loop.
                                    ReDim S(cont_)(3)
                                    bNoS2P = False
                                    i_end = 3
                                ElseIf vToken.Length = 19 Then
                                    ReDim S(cont_)(8)
                                    bNoS4P = False
                                    i_end = 8
                                ElseIf vToken.Length = 33 Then
                                    ReDim S(cont_)(15)
                                    bNoS4P = False
                                    i_end = 15
                                End If

                                ReDim Sre(i_end)
                                ReDim Sim(i_end)

                                ' Weights (4-ip_)/4 and ip_/4: for values 1 and 5, ip_ = 0..4
                                ' gives 1, 2, 3, 4, 5, so the fifth sample equals the next row's
                                ' value.
                                If (vToken.Length = vToken2.Length) AndAlso i < vLines.Length - 1 Then
                                    'Interpolate: I have a second line with the params
                                    For iip As Integer = 1 To vToken.Length - 1
                                        mlsNext(iip) = Double.Parse(vToken2(iip), Globalization.NumberStyles.Number Or Globalization.NumberStyles.AllowExponent, us)
                                        mls(iip) = (((4 - ip_) * Double.Parse(vToken(iip), Globalization.NumberStyles.Number Or Globalization.NumberStyles.AllowExponent, us)) + (ip_ * mlsNext(iip))) / 4
                                    Next
                                Else
                                    ' Without a usable next row, all five samples repeat this
                                    ' row's values.
                                    For ii As Integer = 1 To vToken.Length - 1
                                        'Last row, do not interpolate
                                        mls(ii) = Double.Parse(vToken(ii), Globalization.NumberStyles.Number Or Globalization.NumberStyles.AllowExponent, us)
                                    Next
                                End If
                                ' Pairs are read as (mls(2n+1), mls(2n+2)); if the header named no
                                ' format, Sre and Sim stay all zeros.
                                If bMA Then
                                    For ii As Integer = 0 To i_end
                                        Sre(ii) = mls(ii * 2 + 1) * Math.Cos(mls(ii * 2 + 2) * (Math.PI / 180))
                                        Sim(ii) = mls(ii * 2 + 1) * Math.Sin(mls(ii * 2 + 2) * (Math.PI / 180))
                                    Next
                                ElseIf bDB Then
                                    ' Decibels become linear magnitude via 10^(dB/20), e.g. -6 dB
                                    ' gives about 0.501, then the angle in degrees is projected
                                    ' onto real and imaginary parts.
                                    For ii As Integer = 0 To i_end
                                        Sre(ii) = (10 ^ (mls(ii * 2 + 1) * 0.05)) * Math.Cos(mls(ii * 2 + 2) * (Math.PI / 180))
                                        Sim(ii) = (10 ^ (mls(ii * 2 + 1) * 0.05)) * Math.Sin(mls(ii * 2 + 2) * (Math.PI / 180))
                                    Next
                                ElseIf bRI Then
                                    For ii As Integer = 0 To i_end
                                        Sre(ii) = mls(ii * 2 + 1)
                                        Sim(ii) = mls(ii * 2 + 2)
                                    Next
                                End If

                                ' Touchstone lists 2-port pairs as S11, S21, S12, S22; swapping
                                ' the second and third stores S in order S11, S12, S21, S22, while
                                ' 3- and 4-port rows keep file order.
                                If tipo2 = enum_RLC.s2p Then
                                    'retard in LineA has to correspond to retard in LinkBA!!!!
                                    S(cont_)(0) = New ComplexOld(Sre(0), Sim(0))
                                    S(cont_)(1) = New ComplexOld(Sre(2), Sim(2))
                                    S(cont_)(2) = New ComplexOld(Sre(1), Sim(1))
                                    S(cont_)(3) = New ComplexOld(Sre(3), Sim(3))
                                Else
                                    For ii As Integer = 0 To S(cont_).Length - 1
                                        S(cont_)(ii) = New ComplexOld(Sre(ii), Sim(ii))
                                    Next
                                End If

                                ' Frequency uses the same interpolation weights as the parameters,
                                ' then is scaled to Hz by multiplier.
                                If (vToken.Length = vToken2.Length) AndAlso i < vLines.Length - 1 Then
                                    'Interpolate: I have a second line with the params
                                    fr(cont_) = (((4 - ip_) * Double.Parse(vToken(0), us)) + (ip_ * Double.Parse(vToken2(0), us))) / 4 * multiplier
                                Else
                                    fr(cont_) = Double.Parse(vToken(0), us) * multiplier
                                End If
                                ' frMin takes the first stored frequency; while it is still zero,
                                ' each later sample replaces it, so a leading 0 Hz point gives way
                                ' to the next one.
                                If frMin = 0 Then
                                    frMin = fr(cont_)
                                End If
                                If frMax < fr(cont_) Then
                                    frMax = fr(cont_)
                                End If
                            Catch ex As Exception
                                ' error parsing table...
                            End Try
                        Next
                        ' Counts only rows whose token count matched one of the three port sizes.
                        Nlines += 1
                    End If
                End If
            Next
            'forget last line
            Nlines -= 1
            ' Trims both arrays to five slots per counted row, less the last row: 11 counted rows
            ' give Nlines 10, upper bound 49, 50 samples.
            Nlines = (Nlines * 5) - 1
            ReDim Preserve fr(Nlines)
            ReDim Preserve S(Nlines)
            ' If the file contains no 3/4-port rows, an s4p element is switched to s2p; if it
            ' contains no 2-port rows, an s2p element is switched to s4p.
            If bNoS4P AndAlso tipo2 = enum_RLC.s4p Then
                tipo2 = enum_RLC.s2p
            ElseIf bNoS2P AndAlso tipo2 = enum_RLC.s2p Then
                tipo2 = enum_RLC.s4p
            End If
        Catch ex As Exception
            'frequencies
            fr = {}         'frequencies
            ' On an unexpected error fr is emptied; S and the limits keep whatever the loop had
            ' set.
            MsgBox("Can't parse s-parameters.", vbExclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Loads a Touchstone file through the main form's open dialog, parses it, offers to adopt its
    ''' frequency range and manages the filename label; transformers go to dblClickTransf instead.
    ''' </summary>
    Public Overrides Function dblClick(ByVal e As MouseEventArgs, Optional ByVal newValue As String = "") As Boolean
        If tipo2 = enum_RLC.transformer Then
            Return dblClickTransf(e, newValue)
        End If


        Dim ofd = Windipoles.wd.OpenFileDialog1
        Dim dlg As Windows.Forms.DialogResult
        Try
            Dim actualFilePath As String
            ' A stored path that still exists is preselected; otherwise only its name after the
            ' last backslash is offered.
            If Me.filePath.Length <> 0 Then
                'Fix path
                actualFilePath = Me.filePath
                If File.Exists(actualFilePath) Then
                    ofd.FileName = actualFilePath
                Else
                    If InStr(actualFilePath, "\") Then
                        Dim vP As String() = Split(actualFilePath, "\")
                        actualFilePath = vP(vP.Length - 1)
                        ofd.FileName = actualFilePath
                    End If
                End If
            Else
                ofd.FileName = ""
            End If


            ' Remembers the preselected name so the shared dialog can be restored to it after a
            ' load.
            actualFilePath = ofd.FileName
            'Filter the files
            If tipo2 = enum_RLC.s2p Then ofd.Filter = "S2P files |*.S2P|All files|*.*"
            If tipo2 = enum_RLC.s3p Then ofd.Filter = "S3P files |*.S3P|All files|*.*"
            If tipo2 = enum_RLC.s4p Then ofd.Filter = "S4P files |*.S4P|All files|*.*"
            dlg = ofd.ShowDialog()
            If dlg = Windows.Forms.DialogResult.Yes OrElse dlg = Windows.Forms.DialogResult.OK Then
                'Read the file. Replace \r\n to \n
                Dim file_stream As FileStream
                Dim stream_reader As StreamReader
                file_stream = New FileStream(ofd.FileName, FileMode.Open, FileAccess.Read)
                stream_reader = New StreamReader(file_stream)
                Me.text = stream_reader.ReadToEnd()
                ' Normalising CRLF and lone CR to LF lets getFreq split lines on LF alone.
                Me.text = Replace(Me.text, ControlChars.CrLf, ControlChars.Lf)
                Me.text = Replace(Me.text, ControlChars.Cr, ControlChars.Lf)
                stream_reader.Close()
                file_stream.Close()
                Me.filePath = ofd.FileName
                Dim vP_ As String() = Split(filePath, IO.Path.DirectorySeparatorChar)
                Me.nomFile = vP_(vP_.Length - 1)

                ofd.FileName = actualFilePath

                ' tipo2 is set from the extension before getFreq because getFreq groups rows by it
                ' (three lines per 3-port row, four per 4-port row).
                If LCase(Right(Me.filePath, 4)) = ".s2p" Then tipo2 = enum_RLC.s2p
                If LCase(Right(Me.filePath, 4)) = ".s3p" Then tipo2 = enum_RLC.s3p
                If LCase(Right(Me.filePath, 4)) = ".s4p" Then tipo2 = enum_RLC.s4p

                'Parse file, read frequency limits
                getFreq()

                'Ask if limits must be set
                Dim aFr = Windipoles.vExtras(Windipoles.curCirc)
                ' Prompts only when the file's range differs from the current circuit's
                ' StartFr/StopFr; actualFilePath is reused to hold the prompt text.
                If aFr.StartFr <> frMin OrElse aFr.StopFr <> frMax Then
                    actualFilePath = String.Format("File's Freq.min={0} and Freq.max={1}. " & vbCrLf & _
                                        "Do you want to set graph's max. & minimum freq. to those?", frMin, frMax)
                    dlg = MsgBox(actualFilePath, MsgBoxStyle.YesNo, "Set to S2P's max.& min. frequency.")
                    If dlg = Windows.Forms.DialogResult.Yes Then
                        With Windipoles.wd
                            Windipoles.vExtras(Windipoles.curCirc).StartFr = frMin
                            Windipoles.vExtras(Windipoles.curCirc).StopFr = frMax
                            Call .setFr(.tbStartFr, Windipoles.vExtras(Windipoles.curCirc).StartFr)
                            ' vExtrasOrig is rebuilt by parsing the current extras' aStr, between
                            ' the start and stop setFr calls.
                            Windipoles.vExtrasOrig(Windipoles.curCirc) = C_extrasCircuito.Parse(Windipoles.vExtras(Windipoles.curCirc).aStr)
                            Call .setFr(.tbStopFr, Windipoles.vExtras(Windipoles.curCirc).StopFr)
                        End With
                    End If
                End If

                'Save state
                If Me.tipo2 = enum_RLC.s2p Then
                    Windipoles.state(Windipoles.curCirc).guardaEstado("Load S2P file", False)
                ElseIf Me.tipo2 = enum_RLC.s3p Then
                    Windipoles.state(Windipoles.curCirc).guardaEstado("Load S3P file", False)
                ElseIf Me.tipo2 = enum_RLC.s4p Then
                    Windipoles.state(Windipoles.curCirc).guardaEstado("Load S4P file", False)
                End If

                Windipoles.DSP()
            End If

            'Add label with filename
            dlg = MsgBox("Display File Name", MsgBoxStyle.YesNo, "Add a label with file name?")
            If dlg = DialogResult.Yes Then
                'Look for active label ID
                Dim lbl As C_Label = Nothing
                ' A lookup failure leaves lbl as Nothing, so a new label is created below.
                If Me.lbl_ID <> 0 Then
                    Try
                        lbl = C_Label.getLabelByID(Me.lbl_ID)
                    Catch ex As Exception

                    End Try
                End If
                Try
                    If lbl Is Nothing OrElse Me.lbl_ID = 0 Then
                        'If there is not existing label, add one
                        Windipoles.wd.AddTextLableToolStripMenuItem_Click(Nothing, Nothing)
                        lbl = Windipoles.ultObj
                        lbl.Location = Point.Add(Me.location, New Size(10, 30))
                        Me.lbl_ID = lbl.ID
                    End If
                    If lbl IsNot Nothing Then 'Existing or created label
                        lbl.Str = nomFile
                        lbl.Text = nomFile
                    End If
                Catch ex As Exception
                    ' Any failure while creating or updating the label unlinks it by clearing
                    ' lbl_ID.
                    Me.lbl_ID = 0
                End Try
            Else
                ' Declining removes a linked label by making it ultObj and invoking the
                ' delete-label menu handler, then unlinks it.
                If Me.lbl_ID <> 0 Then
                    Windipoles.ultObj = C_Label.getLabelByID(Me.lbl_ID)
                    Windipoles.wd.mnuDeleteLabel_Click(Nothing, Nothing)
                    Me.lbl_ID = 0
                    Windipoles.state(Windipoles.curCirc).guardaEstado("Add label", False)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbExclamation, "Error")
        End Try
    End Function

    ''' <summary>
    ''' Draws the base element; when tipo is s2p the whole drawing is delegated to pintaTransf.
    ''' </summary>
    Public Overrides Function pinta(ByRef e As System.Windows.Forms.PaintEventArgs, ByVal loc2 As System.Drawing.Point, ByVal hscroll As Integer, ByVal vscroll As Integer, ByVal bPrint As Boolean, ByVal bDrawOnlyValue As Boolean) As System.Drawing.Point
        If tipo = enum_RLC.s2p Then
            Return pintaTransf(e, loc2, hscroll, vscroll, bPrint, bDrawOnlyValue)
        End If
        Dim offset As Point = MyBase.pinta(e, loc2, hscroll, vscroll, bPrint, bDrawOnlyValue)
        Dim br As Brush = brBlack
        Dim p As Pen = blackPen
        With e.Graphics
            .CompositingQuality = CompositingQuality.HighQuality
            .TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            .TextContrast = 5
            If bSelected Then br = brRed : p = redPen
            Dim szF As SizeF = .MeasureString(L1.aStrValue, fnt)
            Dim pt As New Point(rctML.Left - szF.Width - 3, (rctML.Top + rctML.Bottom - szF.Height) / 2)
            Dim rct As New Rectangle(pt.X, pt.Y, szF.Width, szF.Height)
            br = brBlack
            If bSelected Then br = brRed : p = redPen
            L1.rctValue = New Rectangle(0, 0, 0, 0)
            Return offset
        End With
    End Function


    ''' <summary>
    ''' Mouse-down relative to the element: inside rctML it sets L1.Incr and returns rctValue in
    ''' panel coordinates, otherwise defers to the base; when tipo is s2p mouseDownTransf handles
    ''' it.
    ''' </summary>
    Public Overrides Function mouseDown(ByVal wd As Windipoles, ByVal e As System.Windows.Forms.MouseEventArgs) As System.Drawing.Rectangle
        If tipo = enum_RLC.s2p Then
            Return mouseDownTransf(wd, e)
        End If
        Dim rct As New Rectangle(0, 0, 0, 0)
        Dim nl As New Point
        nl = Point.Subtract(e.Location, location)
        incr1 = 0       'reset adjust
        If rctML.Contains(nl) Then
            ' Compares nl.X with (rctML.X + rctML.Width)/2: with X = 10 and Width = 40 the
            ' threshold is 25, so x of 25 or less gives -1, larger x gives +1.
            L1.Incr = IIf(nl.X <= (rctML.X + rctML.Width) / 2, -1, 1)
            rct = rctValue
            rct.X += location.X
            rct.Y += location.Y
        Else
            rct = MyBase.mouseDown(wd, e)
        End If
        Return rct
    End Function

#Region "Transformer Support"
    ''' <summary>
    ''' Asks for the winding ratio, then records state, calls Windipoles.DSP and
    ''' get_Transf_S_and_Yparams in that order.
    ''' </summary>
    Public Function dblClickTransf(ByVal e As MouseEventArgs, Optional ByVal newValue As String = "") As Boolean
        'Load an ideal transformer
        Try
            With Windipoles.wd
                Dim st As String = InputBox("Transformer N1:N2 ratio is...?: ", "Transformer winding ratio", String.Format("{0}:{1}", N1, N2))
                ' Reset to 1:2 before parsing, so a cancelled or empty input, or one that does not
                ' split into exactly two parts, leaves the ratio 1:2.
                N1 = 1      'N1:N2 ratio
                N2 = 2      'N1:N2 ratio
                If Len(st) Then
                    'Example: "12:25", "50.2  25"
                    st = Regex.Replace(st, "[^\d\.]", " ") 'reemplaza cualquier caracter que no sea un dígito o un punto por un espacio
                    st = Regex.Replace(st, "\s+", ":") 'reemplaza los espacios múltiples por ":"
                    If st(0) = ":" Then st = Mid(st, 2)
                    st = Replace(st, "::", ":")
                    Dim vTMP As String() = Split(st, ":")
                    ' A trailing non-digit leaves a trailing colon and three parts, so the 1:2
                    ' default is kept; a part that fails TryParse sets its ratio to 0.
                    If vTMP.Length = 2 Then
                        Double.TryParse(vTMP(0), Globalization.NumberStyles.Number, us, Me.N1)
                        Double.TryParse(vTMP(1), Globalization.NumberStyles.Number, us, Me.N2)
                    End If
                End If
                Windipoles.state(Windipoles.curCirc).guardaEstado("Add Transformer", False)
                Windipoles.DSP()
                get_Transf_S_and_Yparams()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, vbExclamation, "Error")
        End Try
    End Function
    ''' <summary>
    ''' Same base drawing as pinta, plus, for a transformer, the text "N1:N2" (e.g. "1:2") centred
    ''' horizontally between ptLinea(0) and ptLinea(3) and drawn one text height above y = 0.
    ''' </summary>
    Public Function pintaTransf(ByRef e As System.Windows.Forms.PaintEventArgs, ByVal loc2 As System.Drawing.Point, ByVal hscroll As Integer, ByVal vscroll As Integer, ByVal bPrint As Boolean, ByVal bDrawOnlyValue As Boolean) As System.Drawing.Point
        Dim offset As Point = MyBase.pinta(e, loc2, hscroll, vscroll, bPrint, bDrawOnlyValue)
        Dim br As Brush = brBlack
        Dim p As Pen = blackPen
        With e.Graphics
            .CompositingQuality = CompositingQuality.HighQuality
            .TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAliasGridFit
            .TextContrast = 5
            If bSelected Then br = brRed : p = redPen
            Dim szF As SizeF = .MeasureString(L1.aStrValue, fnt)
            Dim pt As New Point(rctML.Left - szF.Width - 3, (rctML.Top + rctML.Bottom - szF.Height) / 2)
            Dim rct As New Rectangle(pt.X, pt.Y, szF.Width, szF.Height)
            br = brBlack
            If bSelected Then br = brRed : p = redPen
            L1.rctValue = New Rectangle(0, 0, 0, 0)
            If tipo2 = enum_RLC.transformer Then
                Dim strTrafo As String = String.Format("{0}:{1}", N1, N2)
                Dim szF_ As SizeF = .MeasureString(strTrafo, fnt)
                Dim pI_ As New Point((ptLinea(0).X + ptLinea(3).X - szF_.Width) / 2, -szF_.Height)
                .DrawString(strTrafo, fnt, br, pI_.X, pI_.Y)
            End If
            Return offset
        End With
    End Function
    Public Sub get_Transf_S_and_Yparams()
    End Sub
    ''' <summary>
    ''' Same hit logic as mouseDown: a click in rctML sets L1.Incr to -1 or +1 by side and returns
    ''' rctValue offset by the element's location; any other click goes to the base handler.
    ''' </summary>
    Public Function mouseDownTransf(ByVal wd As Windipoles, ByVal e As System.Windows.Forms.MouseEventArgs) As System.Drawing.Rectangle
        Dim rct As New Rectangle(0, 0, 0, 0)
        Dim nl As New Point
        nl = Point.Subtract(e.Location, location)
        incr1 = 0       'reset adjust
        If rctML.Contains(nl) Then
            L1.Incr = IIf(nl.X <= (rctML.X + rctML.Width) / 2, -1, 1)
            rct = rctValue
            rct.X += location.X
            rct.Y += location.Y
        Else
            rct = MyBase.mouseDown(wd, e)
        End If
        Return rct
    End Function
#End Region

End Class
End Namespace
