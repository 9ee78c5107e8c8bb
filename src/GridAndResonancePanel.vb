' Draws dot grids for a drawing surface and provides floating labels that show the LC resonance
' frequency of a capacitor and inductor pair. C_Rejilla builds a cached GraphicsPath of 1x1
' squares spaced in millimetres, or a bitmap tile with a dot every 10 pixels that lines up with
' absolute coordinates. C_Resonance_Panel refers to its two components either by ID (id_RLC) or by
' index into vRLC(curCirc) (ivRLC), computes f = 1/(2π√(LC)), paints itself onto a Graphics it is
' given, and round-trips through a CRLF-joined string with aStr and Parse. The first
' getFrResonance on the index path writes the IDs, so later calls take the ID path. Shared helpers
' act on vFr(curCirc) for hit-testing, selection and removal.
Imports WinDipoles.Windipoles
Imports System.Math
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO

Namespace WinDipoles
Public Class C_Rejilla

    Dim d As Integer
    ''' <summary>
    ''' Pixels per millimetre, set by getRejilla as ppix / 25.4 (96 dpi gives about 3.78).
    ''' </summary>
    Public ppmm As Double
    Dim twipsPerPoint As Double
    Dim DBimg As String = Directory.GetCurrentDirectory & "\Imagen.mdb"
    Private WithEvents printDoc As PrintDocument
    Dim us As New CultureInfo("en-US", False)
    ''' <summary>
    ''' bRejilla and distRejilla are set only after getRejilla finishes building a grid.
    ''' </summary>
    Public bRejilla As Boolean = False
    Public distRejilla As Integer = -1
    Public bAjustarARejilla As Boolean = False
    Public Const docWidth As Double = 210
    Public Const docHeight As Double = 297
    ''' <summary>
    ''' Shared cache: once it is set, every getRejilla call on any instance returns this path and
    ''' ignores its arguments.
    ''' </summary>
    Private Shared grRejilla1 As Drawing2D.GraphicsPath

    ''' <summary>
    ''' Builds one 1x1 rectangle per grid point. Example: ppix 96 and dist 5 give paso ≈ 18.9 px and
    ''' an A4 width of about 793.7 px. Because x is an Integer, the inner loop rounds paso and maxW
    ''' to whole pixels (18.9 becomes 19), while y keeps the fractional step. On an exception the
    ''' partly built path is returned but not cached.
    ''' </summary>
    Public Function getRejilla(ByVal ppix As Double, ByVal ppiy As Double, ByVal docWidth As Double, ByVal docHeigth As Double, ByVal dist As Integer) As Drawing2D.GraphicsPath
        Dim grPath As New Drawing2D.GraphicsPath
        Try
            If grRejilla1 IsNot Nothing Then Return grRejilla1
            Dim d As Integer = dist
            Dim gr As Graphics
            twipsPerPoint = ppix * 1440
            ppmm = CSng(ppix / 25.4)
            ' A distance outside 1..100 mm returns Nothing and leaves the cache and the flags
            ' untouched.
            If d < 1 OrElse d > 100 Then Return Nothing
            Dim paso As Double = Double.Parse(CStr(d), us) * ppmm
            Dim step2 As Double = Double.Parse(CStr(d), us) * ppmm
            ' maxH reads the docHeigth parameter and maxW reads the docWidth parameter, which
            ' hides the constant.
            Dim maxH As Double = docHeigth * ppmm
            Dim maxW As Double = docWidth * ppmm
            Dim anchuraLin As Integer = 192
            Dim x As Integer
            Dim y As Double
            x = 0
            grPath.Reset()
            For y = 0 To maxH Step paso
                For x = 0 To maxW Step paso
                    grPath.AddRectangle(New Rectangle(New Point(x, y), New Size(1, 1)))
                    grPath.CloseFigure()
                Next
            Next
            ' Records the grid state and caches the path, so later calls skip the rebuild.
            distRejilla = d
            bRejilla = True
            grRejilla1 = grPath
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try
        Return grPath
    End Function

    ''' <summary>
    ''' Draws the bottom-right pixel of a 10x10 bitmap and saves it as a BMP to a fixed file path;
    ''' errors are only logged.
    ''' </summary>
    Public Shared Sub rejilla10pixels()
        Try
            Dim bmp As New Bitmap(10, 10, Imaging.PixelFormat.Format24bppRgb)
            Dim gr As Graphics = Graphics.FromImage(bmp)
            Dim pt As Point
            pt = New Point(9, 9)
            gr.DrawLine(Pens.Black, pt, pt)
            bmp.Save("E:\new\Norvitia\Filtros\Windipoles\WindipolosF - VistaNEW\WinDipolosF\rejilla.bmp", Imaging.ImageFormat.Bmp)
        Catch ex As Exception
            dlg_Log.logfile(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Returns a white tile the size of rct with a black pixel every 10 pixels, placed on absolute
    ''' coordinates that are multiples of 10 so adjacent tiles line up. The bitmap is returned even
    ''' if drawing fails.
    ''' </summary>
    Public Shared Function getGridBmp(ByVal rct As Rectangle) As Image
        Dim grid As New Bitmap(rct.Width, rct.Height)
        Try
            Dim ppmm As Double = 1 / 0.1
            Dim gr As Graphics = Graphics.FromImage(grid)
            gr.Clear(Color.FromArgb(200, 200, 200))
            gr.Clear(Color.White)
            gr.Dispose()
            Dim step1 As Double = ppmm
            Dim step2 As Double = ppmm
            Dim x, init As Integer

            ' Example: rct.X = 23 gives 10*Floor(2.3) = 20, the Mod test raises it to 30, and
            ' subtracting 23 gives local x 7. For rct.X = -23 the result is -30, then -20, then
            ' local 3. An exact multiple such as 20 gives local 0.
            init = ppmm * Math.Floor(rct.X / ppmm)
            Dim y As Integer = ppmm * Math.Floor(rct.Y / ppmm)

            If rct.X Mod ppmm <> 0 Then init += ppmm
            If rct.Y Mod ppmm <> 0 Then y += ppmm
            init -= rct.X
            y -= rct.Y
            Dim arPt As Point() = {}
            For x = init To rct.Width - 1 Step step1
                For y2 As Integer = y To rct.Height - 1 Step step2
                    grid.SetPixel(x, y2, Color.Black)
                Next
            Next

        Catch ex As Exception
            dlg_Log.logfile(ex, "")
            Dim s As String = ex.ToString
            Dim q As String = s
        End Try
        Return grid
    End Function

End Class
''' <summary>
''' A Panel subclass whose visible form is drawn by pinta onto a Graphics the caller supplies, at
''' its Location in that Graphics' coordinates.
''' </summary>
Public Class C_Resonance_Panel
    Inherits Panel

    Dim value As Double
    Dim us As New CultureInfo("en-US", False)
    Dim fnt As New Font("Arial", 9, FontStyle.Regular, GraphicsUnit.Point)
    ''' <summary>
    ''' Which slot holds L and which holds C depends on iLC: when iLC = 0, ivRLC(0) is the inductor.
    ''' -1 means unset.
    ''' </summary>
    Public ivRLC(1) As Integer   ' 0->C   1->L
    ''' <summary>
    ''' Component IDs, -1 when unset. Once both are set they take precedence over ivRLC, and slot 0
    ''' holds the capacitor.
    ''' </summary>
    Public id_RLC(1) As Long
    Public iLC As Integer
    Public sugerenciaNodos(1) As String
    Public bSelected1 As Boolean
    Dim locMouse As Point
    ''' <summary>
    ''' BLSelIndex saved by dblClick and restored if the dialog is cancelled.
    ''' </summary>
    Dim iniHist As Integer
    Public Sub New(ByVal pos As Point)
        ' This initial size is temporary; pinta resizes the panel to fit its text.
        Size = New Size(100, 15)  ' size + d
        Dim d As Integer = 6
        BackColor = Color.FromKnownColor(KnownColor.Info)
        Me.Location = pos
        ivRLC(0) = -1
        ivRLC(1) = -1
        id_RLC(0) = -1
        id_RLC(1) = -1
    End Sub
    ''' <summary>
    ''' Writes nine lines in the fixed order that Parse reads. Nothing suggestions are joined as
    ''' empty lines.
    ''' </summary>
    Public Function aStr() As String
        Dim sF As String
        Dim sArr() As String = {Location.X.ToString, Location.Y.ToString, iLC.ToString, ivRLC(0).ToString, _
                        ivRLC(1).ToString, sugerenciaNodos(0), sugerenciaNodos(1), _
                        id_RLC(0).ToString, id_RLC(1).ToString}
        sF = Join(sArr, vbCrLf)
        Return sF
    End Function
    ''' <summary>
    ''' Needs at least five lines. The suggestions are read only when there are more than six lines,
    ''' and the IDs only when there are at least nine; otherwise the IDs stay -1 from the
    ''' constructor.
    ''' </summary>
    Public Shared Function Parse(ByVal e2 As String) As C_Resonance_Panel
        Dim loc As Point
        Dim iLC As Integer
        Dim ixRes(1) As Integer
        Dim sugerencia(1) As String
        Dim s() As String = Split(e2, vbCrLf)
        loc = New Point(Integer.Parse(s(0)), Integer.Parse(s(1)))
        iLC = Integer.Parse(s(2))
        ixRes(0) = Integer.Parse(s(3))
        ixRes(1) = Integer.Parse(s(4))
        If s.Length > 6 Then
            sugerencia(0) = s(5)
            sugerencia(1) = s(6)
        End If
        Dim res As New C_Resonance_Panel(loc)
        res.iLC = iLC
        res.ivRLC(0) = ixRes(0)
        res.ivRLC(1) = ixRes(1)
        res.sugerenciaNodos(0) = sugerencia(0)
        res.sugerenciaNodos(1) = sugerencia(1)
        If s.Length >= 9 Then
            res.id_RLC(0) = Long.Parse(s(7))
            res.id_RLC(1) = Long.Parse(s(8))
        End If
        Return res
    End Function
    Public Property bSelected As Boolean
        Get
            Return bSelected1
        End Get
        Set(ByVal v As Boolean)
            bSelected1 = v
        End Set
    End Property
    ''' <summary>
    ''' Formats the frequency with a unit letter in place of the decimal point. Example: 50,329,212
    ''' Hz / 1e6 gives "50.33", which becomes "50M33". Below 1000 Hz the n format is used, so 456.5
    ''' becomes "456.50". A zero frequency shows a prompt instead.
    ''' </summary>
    Public Sub pinta(ByVal gr As Graphics)
        Dim flStr As New StringFormat
        flStr.Alignment = StringAlignment.Center
        Dim frs As Double = getFrResonance()
        Dim fre As String = String.Format(us, "{0:n}", frs)
        If frs = 0 Then
            fre = "double click..."
        Else
            If frs >= 1000000000 Then
                fre = String.Format(us, "{0:###.00}", frs / 1000000000)
                fre = Replace(fre, ".", "G")
            ElseIf frs >= 1000000 Then
                fre = String.Format(us, "{0:###.00}", frs / 1000000)
                fre = Replace(fre, ".", "M")
            ElseIf frs >= 1000 Then
                fre = String.Format(us, "{0:###.00}", frs / 1000)
                fre = Replace(fre, ".", "K")
            End If
            ' When the global flag is set, adds a second line with the node pair of each component
            ' found by ID. If the first ID is not found, nothing is added.
            If bShowResLabelsNodes Then
                Dim ic As Integer = curCirc
                Dim rlc As C_RLC = C_RLC.getRLCByID(id_RLC(0))
                If rlc IsNot Nothing Then
                    Dim s As String = String.Format("{0}/{1}", rlc.iNode(0), rlc.iNode(1))
                    rlc = C_RLC.getRLCByID(id_RLC(1))
                    If rlc IsNot Nothing Then s += "  " & String.Format("{0}/{1}", rlc.iNode(0), rlc.iNode(1))
                    fre &= vbCrLf & s
                End If
            End If
        End If
        ' Measures the text on a throwaway bitmap and resizes the panel to the text width plus 6
        ' and the text height, so its size follows its content on every paint.
        Dim bmp As New Bitmap(Width, Height)
        Dim gr2 As Graphics = Graphics.FromImage(bmp)
        Dim sizeS As SizeF = gr2.MeasureString(fre, fnt)
        gr2.Dispose()
        bmp.Dispose()
        Width = sizeS.Width + 6
        Height = sizeS.Height
        ' Paints off-screen with a red border when selected and black otherwise, centres the text
        ' at Width / 2, then copies the result to the caller's Graphics at Location.
        Dim bmp2 As New Bitmap(Width, Height)
        Dim gr3 As Graphics = Graphics.FromImage(bmp2)
        gr3.Clear(Color.FromKnownColor(KnownColor.Info))
        If Me.bSelected Then
            gr3.DrawRectangle(Pens.Red, New Rectangle(0, 0, bmp2.Width - 1, bmp2.Height - 1))
        Else
            gr3.DrawRectangle(Pens.Black, New Rectangle(0, 0, bmp2.Width - 1, bmp2.Height - 1))
        End If
        gr3.DrawString(fre, fnt, Brushes.Red, Width / 2, 0, flStr)
        gr.DrawImage(bmp2, Location)
        gr3.Dispose()
        bmp2.Dispose()
    End Sub
    ''' <summary>
    ''' Values are scaled as nanohenries (1e-9) and picofarads (1e-12). Example: L = 100 and C = 100
    ''' give √(1e-17) ≈ 3.162e-9, so f ≈ 1/1.987e-8 ≈ 50.3 MHz. Any exception, such as a bad index,
    ''' returns 0, which pinta shows as the prompt.
    ''' </summary>
    Public Function getFrResonance() As Double
        Dim locValue, Ch, Lh As Double
        Try
            ' ID path: each component sets Ch or Lh by its type, whichever slot it is in. If a
            ' component is missing, or both are the same type, one value stays 0 and the result is
            ' 0.
            If id_RLC(0) > -1 AndAlso id_RLC(1) > -1 Then
                Dim i As Integer = 0
                Do
                    Dim r As C_RLC = C_RLC.getRLCByID(id_RLC(i))
                    If r IsNot Nothing Then
                        If r.tipo = enum_RLC.C Then
                            Ch = r.value
                            ivRLC(i) = i
                        ElseIf r.tipo = enum_RLC.L Then
                            Lh = r.value
                            ivRLC(i) = i
                        End If
                    End If
                    i += 1
                Loop Until i > 1
                If Lh = 0 OrElse Ch = 0 Then Return 0
                value = 1 / (2 * PI * Sqrt(Lh * 0.000000001 * Ch * 0.000000000001))
            Else
                ' Index path: after reading the values by iLC order, it stores the capacitor ID in
                ' id_RLC(0) and the inductor ID in id_RLC(1), which switches later calls to the ID
                ' path.
                If ivRLC(0) = -1 OrElse ivRLC(1) = -1 Then Return 0
                If iLC = 0 Then
                    Lh = vRLC(curCirc)(ivRLC(0)).value
                    Ch = vRLC(curCirc)(ivRLC(1)).value
                    id_RLC(0) = vRLC(curCirc)(ivRLC(1)).ID
                    id_RLC(1) = vRLC(curCirc)(ivRLC(0)).ID
                Else
                    Ch = vRLC(curCirc)(ivRLC(0)).value
                    Lh = vRLC(curCirc)(ivRLC(1)).value
                    id_RLC(0) = vRLC(curCirc)(ivRLC(0)).ID
                    id_RLC(1) = vRLC(curCirc)(ivRLC(1)).ID
                End If

                value = 1 / (2 * PI * Sqrt(Lh * 0.000000001 * Ch * 0.000000000001))
            End If
        Catch ex As Exception
            Return 0
        End Try
        Return value
    End Function
    ''' <summary>
    ''' Returns "a/b" node strings for slot 0 and slot 1, each with the smaller number first. The
    ''' second number is the point index i; the first is C_Pt.NdOpuestos(i)(j) divided by 1000 and
    ''' floored. Example: i = 3 and a stored 7002 give "7/3", which is reordered to "3/7".
    ''' </summary>
    Public Function getStrNodos() As String()
        Dim s(1) As String
        s(0) = ""
        s(1) = ""
        Try
            If id_RLC(0) > -1 AndAlso id_RLC(1) > -1 Then
                'Recorremos los RLC por módulo de pt
                For i As Integer = 0 To vPt(curCirc).Length - 1
                    For j As Integer = 0 To vPt(curCirc)(i).vRLC.Length - 1
                        If vPt(curCirc)(i).vRLC(j).ID = id_RLC(0) Then
                            Dim ndOp As Integer = C_Pt.NdOpuestos(i)(j)
                            ndOp = Math.Floor(ndOp / 1000)
                            s(0) = String.Format("{1}/{0}", i, ndOp)
                            ' Exit For leaves only the inner loop once both strings are filled.
                            ' The outer loop keeps scanning, so a later match can overwrite a
                            ' string.
                            If Len(s(0)) * Len(s(1)) Then Exit For
                        ElseIf vPt(curCirc)(i).vRLC(j).ID = id_RLC(1) Then
                            Dim ndOp As Integer = C_Pt.NdOpuestos(i)(j)
                            ndOp = Math.Floor(ndOp / 1000)
                            s(1) = String.Format("{1}/{0}", i, ndOp)
                            If Len(s(0)) * Len(s(1)) Then Exit For
                        End If
                    Next
                Next
            ElseIf ivRLC(0) > -1 AndAlso ivRLC(1) > -1 Then
                'Recorremos los RLC por nombre de pt
                Dim nm() As String = {LCase(vRLC(curCirc)(ivRLC(0)).name), LCase(vRLC(curCirc)(ivRLC(1)).name)}
                For i As Integer = 0 To vPt(curCirc).Length - 1
                    For j As Integer = 0 To vPt(curCirc)(i).vRLC.Length - 1
                        Dim rlc As String = LCase(vPt(curCirc)(i).vRLC(j).name)
                        If rlc = nm(0) Then
                            Dim ndOp As Integer = C_Pt.NdOpuestos(i)(j)
                            ndOp = Math.Floor(ndOp / 1000)
                            s(0) = String.Format("{1}/{0}", i, ndOp)
                            If Len(s(0)) * Len(s(1)) Then Exit For
                        ElseIf rlc = nm(1) Then
                            Dim ndOp As Integer = C_Pt.NdOpuestos(i)(j)
                            ndOp = Math.Floor(ndOp / 1000)
                            s(1) = String.Format("{1}/{0}", i, ndOp)
                            If Len(s(0)) * Len(s(1)) Then Exit For
                        End If
                    Next
                Next
            End If
            ' If a slot is still empty, Split returns one element, so ns(1) throws. The catch then
            ' returns both strings empty.
            Dim ns() As String = Split(s(0), "/")
            Dim n1, n2 As Integer
            n1 = 0
            n2 = 0
            If Integer.TryParse(ns(0), n1) AndAlso _
                Integer.TryParse(ns(1), n2) Then
                If n1 > n2 Then
                    s(0) = n2.ToString & "/" & n1.ToString
                End If
            End If
            ns = Split(s(1), "/")
            If Integer.TryParse(ns(0), n1) AndAlso _
                Integer.TryParse(ns(1), n2) Then
                If n1 > n2 Then
                    s(1) = n2.ToString & "/" & n1.ToString
                End If
            End If
        Catch ex As Exception
            s = New String() {"", ""}
        End Try
        Return s
    End Function


    ''' <summary>
    ''' Prefills the dialog with node strings, putting slot 1 in tbL1 and slot 0 in tbC1. dlgres is
    ''' ByRef, so the caller gets the dialog even when bShow is False; in that case it is neither
    ''' shown nor disposed.
    ''' </summary>
    Public Sub dblClick(Optional ByVal bShow As Boolean = True, Optional ByRef dlgres As dlg_FrResonancia = Nothing)
        Dim s As String = "0/1"
        dlgres = New dlg_FrResonancia
        iniHist = BLSelIndex
        dlgres.res = Me

        With dlgres
            Dim ssel() As String = getStrNodos()
            If True Then
                If Len(ssel(1)) Then
                    .tbL1.Text = ssel(1)
                End If
                If Len(ssel(0)) Then
                    .tbC1.Text = ssel(0)
                End If
            Else
                Array.Copy(id_RLC, dlgres.res.id_RLC, 2)
            End If
        End With
        If bShow Then
            dlgres.dblClick(True, True)
            If id_RLC(0) > 1000 OrElse id_RLC(1) > 1000 Then
                Array.Copy(id_RLC, dlgres.res.id_RLC, 2)
            Else
                dlgres.dblClick(True, True)
            End If
            dlgres.btnFres_Click(Nothing, Nothing)
            ' Cancel rolls back by restoring the history index, sending Escape to wd.All_KeyDown,
            ' and resetting BLSelIndex to the value saved on entry.
            Dim res As DialogResult = dlgres.ShowDialog
            If res = DialogResult.Cancel Then
                Dim evt As New KeyEventArgs(Keys.Escape)
                wd.iHist = iniHist
                wd.All_KeyDown(Nothing, evt)
                BLSelIndex = iniHist
            End If
            dlgres.Dispose()
        Else
        End If
    End Sub
    ''' <summary>
    ''' Panel bounds in parent coordinates, used by enRect for hit-testing.
    ''' </summary>
    Public ReadOnly Property cliRct() As Rectangle
        Get
            Return New Rectangle(Location.X + Me.ClientRectangle.X, _
                                Location.Y + Me.ClientRectangle.Y, _
                                Me.ClientRectangle.Width, _
                                Me.ClientRectangle.Height)
        End Get
    End Property
    ''' <summary>
    ''' Adds the scroll offset to turn a view point into document coordinates. Returns the first
    ''' panel in vFr(curCirc) whose bounds contain it, or -1 if there is none or the array is
    ''' Nothing.
    ''' </summary>
    Public Shared Function enRect(ByVal pt As Point) As Integer
        Dim ic As Integer = curCirc
        If vFr(ic) Is Nothing Then Return -1
        pt = Point.Add(pt, New Point(Windipoles.scroll.X, Windipoles.scroll.Y))
        For i As Integer = 0 To vFr(ic).Length - 1
            If vFr(ic)(i) IsNot Nothing Then
                If vFr(ic)(i).cliRct.Contains(pt) Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Shifts later entries left and shrinks the caller's array by one. Example: removing index 1
    ''' from [a,b,c,d] leaves [a,c,d]. i must be a valid index.
    ''' </summary>
    Public Shared Sub remove(ByRef vFr() As C_Resonance_Panel, ByVal i As Integer)
        For j As Integer = i To vFr.Length - 2
            vFr(j) = vFr(j + 1)
        Next
        ReDim Preserve vFr(vFr.Length - 2)
    End Sub
    ''' <summary>
    ''' Inclusive on every edge, unlike Rectangle.Contains. With Location (10,10) and size 100x15,
    ''' the point (110,25) counts as inside.
    ''' </summary>
    Public Function rctContienePt(ByVal pt As Point) As Boolean
        Dim rct As New Rectangle(Location, Size)
        With rct
            If .X <= pt.X AndAlso pt.X <= .X + .Width AndAlso _
                .Y <= pt.Y AndAlso pt.Y <= .Y + .Height Then
                Return True
            End If
        End With
        Return False
    End Function
    ''' <summary>
    ''' Returns True when any corner of either rectangle lies inside the other, using
    ''' Rectangle.Contains, which excludes the right and bottom edges.
    ''' </summary>
    Public Function rctContieneRct(ByVal rct As Rectangle) As Boolean
        Dim rct2 As New Rectangle(Me.Location.X, Me.Location.Y, Me.Width, Me.Height)
        If rct2.Contains(rct.Location) Then
            Return True
        ElseIf rct2.Contains(New Point(rct.Location.X + rct.Width, rct.Location.Y)) Then
            Return True
        ElseIf rct2.Contains(New Point(rct.Location.X, rct.Location.Y + rct.Height)) Then
            Return True
        ElseIf rct2.Contains(New Point(rct.Location.X + rct.Width, rct.Location.Y + rct.Height)) Then
            Return True
        ElseIf rct.Contains(rct2.Location) Then
            Return True
        ElseIf rct.Contains(New Point(rct2.Location.X + rct2.Width, rct2.Location.Y)) Then
            Return True
        ElseIf rct.Contains(New Point(rct2.Location.X, rct2.Location.Y + Me.Height)) Then
            Return True
        ElseIf rct.Contains(New Point(rct2.Location.X + rct2.Width, rct2.Location.Y + Me.Height)) Then
            Return True
        End If
        Return False
    End Function

    Private Sub C_Label_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            locMouse = e.Location
            ' Stores the grab point for dragging and records this panel in the shared ultObj.
            ultObj = Me
        ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
        End If
    End Sub
    Private Sub C_Label_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Cursor.Current = Cursors.Hand
            ' The move offset is taken from the stored grab point; a zero offset leaves Location
            ' unchanged.
            Dim desp As Point = New Point(e.Location.X - locMouse.X + 1, e.Location.Y - locMouse.Y + 1)
            Dim s As String
            With sender
                s = LCase(.parent.name)
            End With
            If desp.X = 0 AndAlso desp.Y = 0 Then Exit Sub
            Location = New Point(Location.X + desp.X, Location.Y + desp.Y)
        End If
    End Sub
    Private Sub C_Label_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Guards against a missing vFr, a curCirc out of range and Nothing entries before clearing
    ''' selection.
    ''' </summary>
    Public Shared Sub deselectAll()
        If vFr Is Nothing OrElse Not curCirc < vFr.Length OrElse _
            vFr(curCirc) Is Nothing Then Exit Sub
        For i As Integer = 0 To vFr(curCirc).Length - 1
            If vFr(curCirc)(i) IsNot Nothing Then vFr(curCirc)(i).bSelected = False
        Next
    End Sub
    ''' <summary>
    ''' Adds to the current selection and never clears it; any panel that overlaps rct is selected.
    ''' Expects vFr(curCirc) and all its entries to be non-null.
    ''' </summary>
    Public Shared Sub selectRectangle(ByVal rct As Rectangle)
        For j As Integer = 0 To vFr(curCirc).Length - 1
            With vFr(curCirc)(j)
                Dim rct2 As New Rectangle(.Location, .Size)
                If rct2.IntersectsWith(rct) Then
                    .bSelected = True
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Selects only panels that lie wholly inside rct.
    ''' </summary>
    Public Shared Sub selectInsideRectangle(ByVal rct As Rectangle)
        For j As Integer = 0 To vFr(curCirc).Length - 1
            With vFr(curCirc)(j)
                Dim rct2 As New Rectangle(.Location, .Size)
                If rct.Contains(rct2) Then
                    .bSelected = True
                End If
            End With
        Next
    End Sub
    ''' <summary>
    ''' Grows the result by one element per selected panel and keeps the input order; an empty
    ''' result is a zero-length array.
    ''' </summary>
    Public Shared Function vSelected(ByVal vFr() As C_Resonance_Panel) As C_Resonance_Panel()
        Dim vF() As C_Resonance_Panel = {}
        For i As Integer = 0 To vFr.Length - 1
            If vFr(i).bSelected Then
                ReDim Preserve vF(vF.Length)
                vF(vF.Length - 1) = vFr(i)
            End If
        Next
        Return vF
    End Function
End Class

End Namespace
