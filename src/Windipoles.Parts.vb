' Places circuit elements on the drawing panel, changes the type of the selected element, converts
' the current circuit to and from text, and saves and opens circuit files. Toolbar buttons and
' menu items go to btn_Click, which reduces the sender's name to a short key, picks an enum_RLC
' kind and orientation, and asks nouRLC to build a C_RLC or C_S2P. The form fields vRLC, vExtras,
' vFr and vLb are jagged arrays indexed by curCirc, so every step works on the circuit of the
' active tab. cur_vRLC holds the element being placed or edited, and iMouse holds the current
' mouse mode.
Imports WinDipoles.enum_RLC
Imports WinDipoles.enum_groupRLC
Imports System.Threading
Imports System.Math
Imports System.Drawing.Printing

Namespace WinDipoles
Partial Public Class Windipoles
    Inherits System.Windows.Forms.Form



    '------------------------------------------------------------------------------------------------------btnR.Click
    Private Sub btn_Click(sender As Object, e As System.EventArgs) Handles btnR.Click,
        btnRv.Click, btnL.Click, btnLv.Click, btnC.Click, btnCv.Click, btnSelect.Click,
        btnLnOblicua.Click, btnGround.Click, AddConectorToolStripMenuItem.Click, AddRToolStripMenuItem.Click, AddLToolStripMenuItem.Click, AddCToolStripMenuItem.Click,
        AddgroundToolStripMenuItem.Click, AddS2PToolStripMenuItem.Click, AddTransformerToolStripMenuItem.Click, AddS4PToolStripMenuItem.Click, AddS3PToolStripMenuItem.Click,
        AddInductiveCouplerToolStripMenuItem.Click, btnWire.Click
        Dim stip As enum_RLC
        Dim Name As String, bOblicuo As Boolean, Hor As Boolean
        Dim pt() As Point

        ' iMouse is reset before the mode is chosen: the select button sets it to 10, and the
        ' oblique line and toolbar placements set it to 6.
        iMouse = 0
        Name = LCase(sender.name)
        bOblicuo = False
        ' The name is lowercased, so orientation is vertical whenever it contains a "v". For
        ' example "btnrv" is vertical and "btnr" is horizontal. Some cases below then force Hor.
        Hor = IIf(InStr(Name, "v") = 0, True, False)

        ' nombre largo, se hace corto
        If InStr(Name, "addconector") <> 0 Then
            Name = "lnrecta"
        ElseIf InStr(Name, "adds2p") <> 0 Then
            Name = "btnS2P"
        ElseIf InStr(Name, "adds3p") <> 0 Then
            Name = "btnS3P"
        ElseIf InStr(Name, "adds4p") <> 0 Then
            Name = "btnS4P"
        ElseIf InStr(Name, "addtransf") <> 0 Then
            Name = "btntransf"
        ElseIf InStr(Name, "addr") <> 0 Then
            Name = "btnr"
        ElseIf InStr(Name, "addl") <> 0 Then
            Name = "btnl"
        ElseIf InStr(Name, "addc") <> 0 Then
            Name = "btnc"
        ElseIf InStr(Name, "addg") <> 0 Then
            Name = "btnground"
        ElseIf InStr(Name, "addinduc") <> 0 Then
            Name = "btninductivecoupler"
        End If

        ' The mixed-case keys such as "btnS2P" are only reached through the menu mapping above,
        ' because sender names were lowercased. Select and oblique-line return here, so the final
        ' bSelected line never sees a Nothing cur_vRLC.
        Select Case Name
            Case "btnselect" : iMouse = 10
                Return
            Case "btnwire" : Hor = True : stip = enum_RLC.connector
            Case "lnrecta" : stip = enum_RLC.connector
            Case "btnlnoblicua" : bOblicuo = True : iMouse = 6 : cur_vRLC = Nothing : Return
            Case "btnr" : stip = enum_RLC.R
            Case "btnrv" : stip = enum_RLC.R
            Case "btnl" : Hor = True : stip = enum_RLC.L
            Case "btnlv" : stip = enum_RLC.L
            Case "btnc" : Hor = True : stip = enum_RLC.C
            Case "btncv" : stip = enum_RLC.C
            Case "btnground" : Hor = False : stip = enum_RLC.ground
            Case "btnS2P" : stip = enum_RLC.s2p
            ' S3P, S4P and transformer also use s2p as the kind so that nouRLC builds a C_S2P.
            ' They are told apart by tipo2, which is passed in and set again on the object.
            Case "btnS3P" : stip = enum_RLC.s2p
            Case "btnS4P" : stip = enum_RLC.s2p
            Case "btntransf" : stip = enum_RLC.s2p
            Case "btninductivecoupler" : stip = enum_RLC.link
        End Select

        If Hor Then
            pt = {New Point(0, 0), New Point(ln, 0)}
        Else
            pt = {New Point(0, 0), New Point(0, ln)}
        End If

        ' desplazado por el scroll?
        posMouse.X += panel1.HorizontalScroll.Value
        posMouse.Y += panel1.VerticalScroll.Value
        ' The second point is provisional, because nouRLC recomputes pos(1) from the orientation
        ' unless the element is oblique.
        pt = {posMouse, Point.Add(posMouse, New Point(0, ln))}

        Select Case Name
            ' nouRLC already stores the new element in cur_vRLC, so the transformer branch does
            ' not assign it again. Each S-parameter block then runs its double-click handler as if
            ' the user had double-clicked it.
            Case "btnS2P" : Dim c As C_S2P = nouRLC(pt, stip, bOblicuo, Hor, , enum_RLC.s2p) : c.dblClick(Nothing) : cur_vRLC = c
            Case "btnS3P" : Dim c As C_S2P = nouRLC(pt, stip, bOblicuo, Hor, , enum_RLC.s3p) : c.tipo2 = enum_RLC.s3p : c.dblClick(Nothing) : cur_vRLC = c
            Case "btnS4P" : Dim c As C_S2P = nouRLC(pt, stip, bOblicuo, Hor, , enum_RLC.s4p) : c.tipo2 = enum_RLC.s4p : c.dblClick(Nothing) : cur_vRLC = c
            Case "btntransf" : Dim c As C_S2P = nouRLC(pt, stip, bOblicuo, Hor, , enum_RLC.transformer) : c.tipo2 = enum_RLC.transformer : c.dblClickTransf(Nothing)
            Case Else
                ' This test uses the original-case name. Toolbar buttons create the element
                ' without adding it to vRLC and switch to mouse mode 6, while menu items add it to
                ' the circuit at once.
                If Mid(sender.name, 1, 3) = "btn" Then
                    cur_vRLC = nouRLC(pt, stip, bOblicuo, Hor, , enum_RLC.empty, False)
                    iMouse = 6
                Else
                    cur_vRLC = nouRLC(pt, stip, bOblicuo, Hor, , enum_RLC.empty)
                End If

        End Select
        cur_vRLC.bSelected = True
    End Sub

    '------------------------------------------------------------------------------------------------nouRLC
    Public Function nouRLC(pos() As Point, tipo As enum_RLC, bOblicuo As Boolean, bHoriz As Boolean,
                                  Optional bBlockPosition As Boolean = False,
                                  Optional tipo2 As enum_RLC = enum_RLC.empty,
                                  Optional AddToCircuit As Boolean = True,
                                  Optional bExtensionSrcLoad As Boolean = False, Optional value As Double = -1) As C_RLC
        Dim i As Integer, n As Integer

        ' Reserves the new slot before the element exists. If no circuit array exists yet, one
        ' empty circuit is created first. For example, with 3 elements the array grows to length 4
        ' and index 3 is filled below.
        If AddToCircuit Then
            If vRLC.Length = 0 Then
                ReDim vRLC(0)
                ReDim vRLC(0)(-1)
            End If
            i = vRLC(curCirc).Length
            ReDim Preserve vRLC(curCirc)(i)
        End If

        ' An oblique element keeps the points it was given, except when pos(0).X is 0, where both
        ' points are shifted by (150,30). Otherwise pos(1) is rebuilt ln pixels right or down.
        ' Arrays are reference types, so these writes also change the caller's array.
        If bOblicuo Then
            If pos(0).X = 0 Then pos(0) = Point.Add(pos(0), New Point(150, 30)) : pos(1) = Point.Add(pos(1), New Point(150, 30))
        ElseIf bHoriz Then
            pos(1) = Point.Add(pos(0), New Point(ln, 0))
        Else
            pos(1) = Point.Add(pos(0), New Point(0, ln))
        End If

        ' Only s2p produces a C_S2P, so callers that assign the result to C_S2P depend on passing
        ' that kind.
        If tipo = enum_RLC.s2p Then
            Dim c As C_S2P = New C_S2P(SplitContainer1.Panel1, 0, tipo, pos(0), pos(1), bBlockPosition, tipo2)
            cur_vRLC = c
        Else
            cur_vRLC = New C_RLC(SplitContainer1.Panel1, 0, tipo, pos(0), pos(1), bBlockPosition, tipo2)
        End If
        ' Fills the slot reserved above, marks the element selected, and for L, s2p and
        ' transformer copies the circuit's default Q from vExtras.
        If AddToCircuit Then
            If bExtensionSrcLoad Then cur_vRLC.bExtensionSrcLd = True
            n = vRLC(curCirc).Length - 1
            vRLC(curCirc)(n) = cur_vRLC
            cur_vRLC.bSelected = True ' selected 
            If tipo = L OrElse tipo = s2p OrElse tipo = transformer Then cur_vRLC.Q = vExtras(curCirc).Q ' q de la inductancia
            Dim rct As Rectangle = vRLC(curCirc)(n).rctPinta(,)
        End If
        ' DSP runs whether or not the element was added, and the result is also left in cur_vRLC.
        DSP()
        nouRLC = cur_vRLC
    End Function

    '-------------------------------------------------------------------------------------------ToolStripMenuItem_Click
    Private Sub ToolStripMenuItem_Click(sender As Object, e As System.EventArgs) Handles ConectorToolStripMenuItem.Click, ResistanceToolStripMenuItem.Click,
        InductancToolStripMenuItem.Click, CapacitanceToolStripMenuItem.Click
        Dim Name As String
        Dim NewTipo As enum_RLC, bSrcLd As Boolean = False ' not come from menu onSourceLoad 

        ' Changes the kind of the selected element in place. Source and load elements may only
        ' switch between L and C, so bSrcLd makes the R and connector targets exit.
        If cur_vRLC Is Nothing Then Exit Sub
        If cur_vRLC.group = enum_groupRLC.source OrElse cur_vRLC.group = enum_groupRLC.load Then
            If cur_vRLC.tipo = enum_RLC.C OrElse cur_vRLC.tipo = enum_RLC.L Then
                bSrcLd = True
            Else
                Exit Sub
            End If
        End If
        Select Case cur_vRLC.tipo
            Case enum_RLC.oblicuo
                Return
        End Select
        '--------- 1-Primer paso, averiguar la NewTipo (enum_RLC) ------------'
        Name = LCase(sender.name)
        If InStr(Name, "resistance") <> 0 Then
            NewTipo = R
            If bSrcLd Then Exit Sub
        ElseIf InStr(Name, "inductan") <> 0 Then
            NewTipo = L
        ElseIf InStr(Name, "capacitance") <> 0 Then
            NewTipo = C
        ElseIf InStr(Name, "connector") <> 0 OrElse InStr(Name, "conector") <> 0 Then
            NewTipo = connector
            If bSrcLd Then Exit Sub
        Else
            Exit Sub
        End If
        '--------- 2-Segundo paso, igual que antes ------------'
        If cur_vRLC.tipo = NewTipo Then Exit Sub
        wd.panel1.invalida(cur_vRLC.rctPinta(, Nothing))
        cur_vRLC.tipo = NewTipo
        cur_vRLC.Nuevo2(Point.Add(cur_vRLC.location, cur_vRLC.ptLinea(0)), Point.Add(cur_vRLC.location, cur_vRLC.ptLinea(1)))
        wd.panel1.invalida(cur_vRLC.rctPinta(, Nothing))
        state(curCirc).guardaEstado(sender.text)

    End Sub

    '------------------------------------------------------------------------------------------------EstablishEquations
    Public Sub EstablishEquations()
    End Sub

    '-------------------------------------------------------------------------------------------aStrCircuito
    Public Function aStrCircuito() As String
        Dim t As String
        aStrCircuito = ""
        ' Any exception from serialization leaves the result as an empty string.
        Try
            t = C_Panel.aStrCircuitRLC(vRLC(curCirc), vExtras(curCirc), vFr(curCirc), vLb(curCirc))
            ' text to string
            aStrCircuito = t
        Catch ex As Exception
        End Try
    End Function

    '-------------------------------------------------------------------------------------------parseCircuito
    Public Sub parseCircuitoDsp(ByVal e1 As String)
        ' Parsing replaces the elements and extras of the active circuit. vFr and vLb are grown
        ' with empty inner arrays when curCirc is past their end, so the assignments below have a
        ' slot.
        Dim c As C_Circuito_Ret = C_Panel.parseCircuitRLC(e1, SplitContainer1.Panel1)
        vRLC(curCirc) = c.rlc
        vExtras(curCirc) = c.vExtras
        If curCirc >= vFr.Length Then
            ReDim Preserve vFr(curCirc)
            ReDim vFr(curCirc)(-1)
            If vLb.Length <= curCirc Then ReDim Preserve vLb(curCirc)
            ReDim vLb(curCirc)(-1)
        End If
        vFr(curCirc) = c.vFres
        '---------- correct ----------------
        Dim j As Integer, k As Integer
        ' Compacts every circuit's vFr, not only the current one, by shifting entries left over
        ' each Nothing and shrinking by one. j is not advanced after a removal, so runs of Nothing
        ' are handled: {a, Nothing, Nothing, b} becomes {a, b}.
        For i As Integer = vFr.GetLength(0) - 1 To 0 Step -1
            j = 0
            Do While j <= vFr(i).Length - 1
                If vFr(i)(j) Is Nothing Then
                    ' debe eliminarse
                    For k = j To vFr(i).Length - 2
                        vFr(i)(k) = vFr(i)(k + 1)
                    Next
                    ReDim Preserve vFr(i)(vFr(i).Length - 2)
                Else
                    j += 1
                End If
            Loop
        Next

        vLb(curCirc) = c.vLB
        '-----------fin correct-----------------
        Dim l As C_RLC() = C_RLC.getID_tipo(enum_RLC.link)
        For i As Integer = 0 To l.Length - 1
            Dim a As C_Link = l(i).oLink
            a.dblClickLink(Nothing)
        Next
    End Sub

#Region "Thread DspMsg"

    Public Sub DspMsg(ByVal e1 As String, ByVal nomColor As String)
        ' Calls from other threads are marshalled to the UI thread with Invoke, because the status
        ' label may only be touched from the thread that owns it. The color is looked up by its
        ' name.
        If Me.InvokeRequired Then
            Dim mdlg As New Windipoles.delDspMsg(AddressOf DspMsg)
            Me.Invoke(mdlg, e1, nomColor)
        Else
            Me.StatusLabel1.ForeColor = Drawing.Color.FromName(nomColor)
            StatusLabel1.Text = e1
        End If
    End Sub

#End Region
    '----------------------------------------------------------------------------------VarsAdd()
    Public Function VarsAdd(ByRef vars As String(), sNum As String) As Integer
        Dim i As Integer = -1
        If vars.Length <> 0 Then
            i = Array.IndexOf(vars, sNum)
        End If
        If i = -1 Then
            '-----------------------Ara buscamos XXXX i el valor tParam o el n?mero--------------------------'
            i = vars.Length
            ReDim Preserve vars(i)
            vars(i) = sNum
        End If
        VarsAdd = i
    End Function

    '----------------------------------------------------------------------SaveToolStripMenuItem_Click
    Private Sub SaveToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SaveToolStripMenuItem.Click
        SaveAs()
    End Sub

    '-------------------------------------------------------------------------SaveAs
    Public Sub SaveAs(Optional bAsk As Boolean = True)
        Dim s As String, sDirName As String, aDir() As String, aFile() As String
        Try
            If Len(rutaenCurso) Then SaveFileDialog1.FileName = rutaenCurso
            SaveFileDialog1.Filter = "Windipoles files (*.wdp)|*.wdp|All files (*.*)|*.*"
            SaveFileDialog1.FileName = fileName(curCirc)
            sDirName = ""
            ' Splits the stored path on "\" to seed the dialog. For example "C:\x\y.wdp" gives
            ' InitialDirectory "C:\x" and FileName "y.wdp", and rutaenCurso becomes "C:\x".
            If fileName(curCirc) IsNot Nothing Then
                aDir = Split(fileName(curCirc), "\")
                If aDir.Length > 1 Then
                    sDirName = aDir(aDir.Length - 1)
                    ReDim Preserve aDir(aDir.Length - 2)
                    SaveFileDialog1.InitialDirectory = Join(aDir, "\")
                    SaveFileDialog1.FileName = sDirName
                    rutaenCurso = Join(aDir, "\")
                End If
            End If

            ' With bAsk False the dialog is skipped and the circuit's stored file name is used. A
            ' cancelled dialog exits without writing.
            If bAsk Then
                Select Case SaveFileDialog1.ShowDialog()
                    Case Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Yes
                        ' guarda con otro nombre
                    Case Else : Exit Sub
                End Select
            Else
                SaveFileDialog1.FileName = fileName(curCirc)
            End If
            ' The circuit is serialized with the same routine as aStrCircuito, and FileMode.Create
            ' overwrites any existing file.
            s = C_Panel.aStrCircuitRLC(vRLC(curCirc), vExtras(curCirc), vFr(curCirc), vLb(curCirc))
            Dim ap() As String
            ap = Split(System.Windows.Forms.Application.ExecutablePath, "\")
            ReDim Preserve ap(ap.Length - 2)
            Dim fullPath As String = SaveFileDialog1.FileName
            aFile = Split(fullPath, IO.Path.DirectorySeparatorChar)
            Dim fs As New System.IO.FileStream(fullPath, IO.FileMode.Create)
            Dim w As System.IO.StreamWriter = New System.IO.StreamWriter(fs)
            w.Write(s)
            w.Close()
            fs.Close()
            fileName(curCirc) = SaveFileDialog1.FileName
            ' The last path part becomes the tab title, and the saved text is kept per circuit in
            ' oldCircuit, which is grown when needed.
            wd.TabControl1.SelectedTab.Text = aFile(aFile.Length - 1)
            If oldCircuit.Length <= curCirc Then
                ReDim Preserve oldCircuit(curCirc)
            End If
            oldCircuit(curCirc) = s
            recentFilesAdd(SaveFileDialog1.FileName)
            MenuStrip1_Update()
        Catch ex As Exception
            dlg_Log.logfile(ex)
            Dim e1 As String = ex.ToString
            MsgBox(e1)
        End Try
    End Sub

    '----------------------------------------------------------------------OpenToolStripMenuItem_Click
    Private Sub OpenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        Try
            ' ArefilesSaved runs for the current circuit before the open dialog appears.
            ArefilesSaved(curCirc)
            Open(False)
        Catch ex As System.Exception
            dlg_Log.logfile(ex)
        End Try
    End Sub

    Public Sub Open(bNewTab As Boolean)
        Try
            If Len(rutaenCurso) Then OpenFileDialog1.FileName = rutaenCurso
            OpenFileDialog1.Filter = "Windipoles files |*.wdp|All files|*.*"
            OpenFileDialog1.FileName = fileName(curCirc)
            Dim aOk As System.Windows.Forms.DialogResult = OpenFileDialog1.ShowDialog
            Select Case aOk
                Case Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.Yes
                Case Else : Exit Sub
            End Select
            ' OpenFile receives bNewTab. The recent-files list, the menu and rutaenCurso are
            ' updated only after a confirmed dialog, with rutaenCurso set to the chosen file's
            ' directory.
            OpenFile(bNewTab, OpenFileDialog1.FileName)
            recentFilesAdd(OpenFileDialog1.FileName)
            MenuStrip1_Update()
            Dim p() As String = Split(OpenFileDialog1.FileName, "\")
            If p.Length > 1 Then
                ReDim Preserve p(p.Length - 2)
                rutaenCurso = Join(p, "\")
            End If
        Catch ex As Exception
            dlg_Log.logfile(ex)
        End Try
    End Sub

End Class

End Namespace
