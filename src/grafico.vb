' Builds a frequency-response chart and the data points drawn on it. setParameters stores the
' frequency and value ranges and the scale factors. getBackground allocates a white bitmap and
' calls inicio, which derives linear pixel-to-value maps for both axes and then draws the grid and
' labels through drawAll (the dB chart, tipo 0) or drawAll_Tipo_1 (the Ω chart, tipo 1). getPoints
' uses the same maps to sweep one frequency per plot column, solving three equation systems at
' each one, and turns gain, return loss, impedance and phase into screen points on the analysis
' object and in shared Windipoles arrays; the impedance points use the maps of Windipoles.grfB.
' mouseTip inverts the maps to show the values under the cursor. The maps and margins are set only
' in inicio, so setParameters and getBackground must run before getPoints or mouseTip.
Imports System.Windows.Forms
Imports System.Globalization
Imports System.Drawing.Drawing2D

Namespace WinDipoles
Public Class grafico

    Dim wd As Windipoles
    ''' <summary>
    ''' Set by getBackground before inicio runs; inicio derives every margin from these two fields.
    ''' </summary>
    Dim h As Integer, w As Integer 'Tamaño de la imagen
    ''' <summary>
    ''' In tipo 0, inicio puts yi at the top row and yf at the bottom row; tipo 1 does the reverse.
    ''' </summary>
    Public xi As Double, xf As Double, yi As Double, yf As Double 'Rango X, Rango Y
    ''' <summary>
    ''' These factors multiply the bitmap size and the right and bottom plot edges, and each unit
    ''' adds ten grid divisions.
    ''' </summary>
    Public xAxis As Double, yAxis As Double 'Margen inferior y derecho
    Public fn As String 'valor de la frecuencia máxima a mostrar (pto inferior derecho)
    Public f2 As String
    Public f3 As String ' frecuencias fijas para zona inferior izquierda
    Public yAuto As Double 'divisiones automaticas del eje Y
    ''' <summary>
    ''' Plot edges in bitmap pixels, set by inicio; getPoints samples one frequency per column from
    ''' xLeft up to xRight.
    ''' </summary>
    Public xLeft As Double, xRight As Double, xCenter As Double, yTop As Double, yBottom As Double, yCenter As Double
    ''' <summary>
    ''' frequency = pixel*xtg + xa. x1, y1, x2 and y2 are scratch points used to build the maps in
    ''' inicio.
    ''' </summary>
    Public x1 As Double, y1 As Double, x2 As Double, y2 As Double, xtg As Double, xa As Double, ytg As Double, ya As Double
    ''' <summary>
    ''' Pixel spacing between grid lines; yDiv is negative because yTop lies above yBottom.
    ''' </summary>
    Public xDiv As Double, yDiv As Double, nCnt As Double 'normalizados
    ''' <summary>
    ''' lgxtg and lgxa form the same kind of map, but on log10 of the frequency; it is used wherever
    ''' blog is set.
    ''' </summary>
    Public lgytg, lgya, lgxtg, lgxa As Double

    Private repeat As Integer

    Dim yMin As Double, yMax As Double
    ''' <summary>
    ''' value = pixel*ytg2 + ya2; getPoints inverts this as (value - ya2)/ytg2 to find a row.
    ''' </summary>
    Public ya2 As Double, ytg2 As Double, lgya2 As Double, lgytg2 As Double

    ''' <summary>
    ''' The en-US culture keeps "." as the decimal separator, which the X labels rely on when they
    ''' replace it with a unit letter.
    ''' </summary>
    Dim us As New CultureInfo("en-US", False)
    Dim fnt As New Font("Arial", 10, FontStyle.Regular, GraphicsUnit.Point)
    Dim bmp As Bitmap

    Dim YVectorOldFn(2)() As Point
    Public nID As Integer

    Dim tipo As Integer ' 0: tipo dipolo circuito ; 1: tipo res.ub 50 ohm

    ''' <summary>
    ''' Selects the logarithmic frequency map for the grid labels, the getPoints sweep and mouseTip.
    ''' </summary>
    Public blog As Boolean = False

    Sub New(wd As Windipoles) 'constructor explicito
        Me.wd = wd
    End Sub

    ''' <summary>
    ''' Only stores the values; nothing is derived until getBackground calls inicio, so changes show
    ''' after the next getBackground.
    ''' </summary>
    Sub setParameters(redondeo As Boolean, _
                      xi As Double, xf As Double, _
                      yi As Double, yf As Double, _
                      yAuto As Double, _
                      xAxis As Double, yAxis As Double, tipo As Integer, bLog As Boolean)
        Me.xi = xi
        Me.xf = xf
        Me.yi = yi
        Me.yf = yf
        Me.yAuto = yAuto
        Me.xAxis = xAxis
        Me.yAxis = yAxis
        Me.tipo = tipo
        Me.blog = bLog
        ' The first two slots become empty arrays (upper bound -1), not Nothing.
        ReDim YVectorOldFn(0)(-1)
        ReDim YVectorOldFn(1)(-1)

        Return
    End Sub

    ''' <summary>
    ''' Returns Nothing when the area is zero or negative, or when anything throws; the exception is
    ''' swallowed.
    ''' </summary>
    Public Function getBackground(w As Integer, h As Integer) As Bitmap

        Try
            If h * w <= 0 Then Return Nothing

            Me.h = h
            Me.w = w
            ' The bitmap is w*xAxis by h*yAxis pixels; for example, w=600, h=400 and both factors
            ' 1 give 600 by 400.
            bmp = New Bitmap(w * xAxis, h * yAxis, Imaging.PixelFormat.Format32bppArgb) ' bitmap de fondo

            h *= 0.95
            Dim gr As Graphics = Graphics.FromImage(bmp)
            gr.SmoothingMode = SmoothingMode.Default
            gr.Clear(Color.White)

            ' inicio computes all the maps first and then draws the grid onto gr.
            inicio(gr)
            gr.Dispose()
            Return bmp
        Catch ex As Exception
            ex.ToString()
        End Try
        Return Nothing
    End Function


    Private Function inicio(ByRef gr As Graphics) As Boolean
        Try
            yMin = Double.MaxValue
            yMax = Double.MinValue
            ' yAuto is capped at 1 before it is copied to repeat.
            If yAuto > 1 Then yAuto = 1
            repeat = yAuto
            ' Example: w=600 and xAxis=1 give xLeft=round(40)+20=60 and xRight=round(540)=540, a
            ' plot 480 pixels wide.
            xLeft = Math.Round(w / 15)
            xLeft += 20

            xRight = Math.Round(w - w / 10) * xAxis
            xCenter = (xRight + xLeft) / 2
            yTop = 40
            ' Tipo 0 leaves h/20 below the plot; tipo 1 leaves h/10.
            yBottom = Math.Floor(h * yAxis) - h / 20
            yCenter = (yBottom + yTop) / 2

            If tipo = 0 Then

                ' xi and xf must be positive here: Log10 of 0 gives -Infinity and of a negative
                ' number gives NaN.
                x1 = xLeft : y1 = Math.Log10(xi)
                x2 = xRight : y2 = Math.Log10(xf)
                xtg = (y2 - y1) / (x2 - x1)
                ' This intercept makes pixel x1 map exactly to y1. Example: xi=1 MHz, xf=30 MHz,
                ' xLeft=60, xRight=540 give xtg≈60416.67 Hz per pixel and xa≈-2.625 MHz, so pixel
                ' 60 gives 1 MHz and pixel 540 gives 30 MHz.
                xa = (x1 * y2 - x2 * y1) / (x1 - x2)
                lgxtg = xtg
                lgxa = xa

                x1 = xLeft : y1 = xi
                x2 = xRight : y2 = xf
                xtg = (y2 - y1) / (x2 - x1)
                xa = (x1 * y2 - x2 * y1) / (x1 - x2)

                x1 = yf : y1 = yTop
                x2 = yi : y2 = yBottom

                x2 = yTop : y1 = yf
                x1 = yBottom : y2 = yi
                ' Example: yi=0, yf=-60, yTop=40, yBottom=360 give ytg2=-0.1875 and ya2=7.5, so
                ' row 40 reads 0 dB and row 360 reads -60 dB.
                ytg2 = (yf - yi) / (yBottom - yTop)
                ytg = (yTop - yBottom) / (yf - yi)
                ya2 = yi - yTop * (yf - yi) / (yBottom - yTop)
                ya = yTop - yi * (yf - yi) / (yBottom - yTop)

                ' Example: 480 pixels with xAxis=1 gives 48 pixels between vertical grid lines.
                xDiv = (xRight - xLeft) / (xAxis * 10)
                yDiv = (yTop - yBottom) / (yAxis * 10)
                lgytg2 = 10 ^ ytg2
                lgya2 = 10 ^ ya2
            Else

                ' Unlike tipo 0, xCenter is taken here before the 20-pixel shift of xLeft.
                xLeft = Math.Round(w / 15)
                xRight = Math.Round(w - w / 10) * xAxis
                xCenter = (xRight + xLeft) / 2
                xLeft += 20
                yTop = 40
                yBottom = Math.Floor(h * yAxis) - h / 10
                yCenter = (yBottom + yTop) / 2

                x1 = xLeft : y1 = Math.Log10(xi)
                x2 = xRight : y2 = Math.Log10(xf)
                xtg = (y2 - y1) / (x2 - x1)
                xa = (x1 * y2 - x2 * y1) / (x1 - x2)
                lgxtg = xtg
                lgxa = xa

                x1 = xLeft : y1 = xi
                x2 = xRight : y2 = xf
                xtg = (y2 - y1) / (x2 - x1)
                xa = (x1 * y2 - x2 * y1) / (x1 - x2)

                x1 = yf : y1 = yTop
                x2 = yi : y2 = yBottom
                ' In tipo 1, yf maps to yTop and yi maps to yBottom, so larger values sit higher
                ' on the chart.
                ytg = (y2 - y1) / (x2 - x1)
                ya = (x1 * y2 - x2 * y1) / (x1 - x2)

                x1 = yTop : y1 = yf
                x2 = yBottom : y2 = yi
                ' ytg2 and ya2 form the inverse map, from row to value, which getPoints and
                ' mouseTip use.
                ytg2 = (y2 - y1) / (x2 - x1)
                ya2 = (x1 * y2 - x2 * y1) / (x1 - x2)

                xDiv = (xRight - xLeft) / (xAxis * 10)
                yDiv = (yTop - yBottom) / (yAxis * 10)
            End If

            ' Any tipo other than 0 or 1 still gets its maps set, but no grid is drawn.
            If tipo = 0 Then
                drawAll(gr)
            ElseIf tipo = 1 Then
                drawAll_Tipo_1(gr)
            End If

            Return True
        Catch ex As Exception
            ex.ToString()
        End Try
        Return False
    End Function


    Private Function drawAll(ByRef gr As Graphics) As Boolean
        Dim isYDiv As Boolean
        If Math.Abs(yDiv) > 0.001 Then isYDiv = True Else isYDiv = False 'No se calibra el canvaoscilo cuando es menor de 1mv de escala

        Dim yCalib As Double
        Dim cuantas As Double, xCalib As Double
        ' Light gray pen, used for every grid line.
        Dim p6 As Pen = New Pen(Color.FromArgb(208, 208, 208))

        'DRAW SCALE Y
        yCalib = yTop - 2
        Try

            Dim cont As Double = 0
            Dim pa As Double = 0
            Dim yVal As Double

            ' Scans down the plot in steps of 0.0005 pixel and draws a line and label wherever the
            ' value crosses a multiple of 10. A 320-pixel plot takes about 640,000 steps.
            Do
                yVal = yCalib * ytg2 + ya2
                ' The remainder is under 0.01 only in the band just at or above a multiple of ten.
                ' Values fall as rows go down, so the scan enters that band from above. Example:
                ' with ytg2=-0.1875 each step changes the value by about 0.00009 dB, so no band is
                ' skipped.
                If Math.Abs(yVal - (10 * Math.Floor(yVal / 10))) < 0.01 Then
                    If Math.Abs(pa) > 0.05 Then
                        yVal = Math.Round(yVal, 2)
                    End If
                    If Math.Abs(Math.Abs(yMax) - Math.Abs(yMin)) >= 2 Then
                        yVal = Math.Round(yVal, 2)
                    End If
                    gr.DrawLine(p6, CSng(xLeft), CSng(yCalib), CSng(xRight), CSng(yCalib))

                    Dim fmt As New StringFormat
                    fmt.Alignment = StringAlignment.Near
                    ' The label is rounded to a whole number and drawn with its right edge at
                    ' xLeft.
                    Dim sText As String = String.Format(us, "{0:##0}", Math.Round(yVal))
                    Dim sze As SizeF = gr.MeasureString(sText, fnt)
                    Dim rect As New Rectangle(0, yCalib, sze.Width + 20, sze.Height)
                    gr.DrawString(sText, fnt, Brushes.Black, xLeft - sze.Width, yCalib - 6)
                    cont += 1
                    ' Jumping one pixel past the band stops the same multiple from being drawn
                    ' again. This holds while the 0.01 band is narrower than one pixel, i.e. while
                    ' |ytg2| exceeds 0.01 per pixel.
                    yCalib += 1
                End If
                yCalib += 0.0005
                pa = yVal

            Loop While (yBottom + 1 >= Math.Round(yCalib))
            ' The unit label sits under the Y labels, below the plot.
            gr.DrawString("dB", fnt, Brushes.Black, xLeft - 6 - 15, yBottom + 13)

            ' Scale X
            If Math.Abs(xDiv) > 0.001 Then isYDiv = True Else isYDiv = False 'No se calibra el canvaoscilo cuando es menor de 1mv de escala

            ' One vertical line and label per xDiv, starting at xLeft.
            xCalib = xLeft
            cuantas = 0
            pa = 0
            Do
                Dim xVal As Double
                xVal = xCalib * xtg + xa
                If blog Then xVal = 10 ^ (xCalib * lgxtg + lgxa)
                ' After the first label, values are rounded to two decimals.
                If Math.Abs(pa) > 0.05 Then xVal = Math.Round(xVal, 2)
                gr.DrawLine(p6, CSng(xCalib), CSng(yTop), CSng(xCalib), CSng(yBottom))

                Dim fmt As New StringFormat
                fmt.Alignment = StringAlignment.Center
                cuantas += 1

                ' Example: 14,250,000 becomes "14.25" and then "14M25"; 3,000,000 becomes "3.0"
                ' and then "3M0". The format always keeps a decimal point for the letter to
                ' replace.
                Dim sText As String = String.Format(us, "{0:n}", xVal)
                If xVal >= 1000000000 Then
                    sText = String.Format(us, "{0:###.0##}", xVal / 1000000000)
                    ' Narrow charts (w < 550) put a line break after the unit letter, giving
                    ' two-line labels.
                    If w < 550 Then sText = Replace(sText, ".", "G" & vbNewLine) Else sText = Replace(sText, ".", "G")
                ElseIf xVal >= 1000000 Then
                    sText = String.Format(us, "{0:###.0##}", xVal / 1000000)
                    If w < 550 Then sText = Replace(sText, ".", "M" & vbNewLine) Else sText = Replace(sText, ".", "M")
                ElseIf xVal >= 1000 Then
                    sText = String.Format(us, "{0:###.0##}", xVal / 1000)
                    If w < 550 Then sText = Replace(sText, ".", "K" & vbNewLine) Else sText = Replace(sText, ".", "K")
                Else

                    sText = String.Format(us, "{0:###.0##}", xVal / 1)
                    If w < 550 Then sText = Replace(sText, ".", "Hz" & vbNewLine) Else sText = Replace(sText, ".", "Hz")
                End If

                Dim sze As SizeF = gr.MeasureString(sText, fnt)
                ' The measured width is widened by a third before the label is centered on the
                ' line.
                sze.Width *= 1.3333333333333333 / 1

                Dim rect As New Rectangle(xCalib - sze.Width / 2, yTop - 20, sze.Width, sze.Height)
                ' Two-line labels are raised to yTop-35 so they stay above the plot.
                If w < 550 Then
                    rect = New Rectangle(xCalib - sze.Width / 2, yTop - 35, sze.Width, sze.Height)
                End If
                gr.DrawString(sText, fnt, Brushes.Black, rect, fmt)
                ' The position is recomputed from the count rather than added up, so rounding does
                ' not drift; the 2000 cap bounds the loop.
                xCalib = xDiv * cuantas + xLeft
                pa = xVal
            Loop While (Math.Round(xCalib) <= xRight) AndAlso cuantas < 2000

            ' The "Freq." caption goes 85 pixels above the plot, to the right of it.
            Dim charW As Integer = 85 / 1.0
            gr.DrawString("Freq.", fnt, Brushes.Black, xRight + 5, yTop - charW)

            Dim x0 As Integer = 85 / 1.0
            ' The legend below the plot is a black line for |G| and a red line for return loss.
            gr.DrawLine(Pens.Black, CSng(xLeft + x0), CSng(yBottom + 5), CSng(xLeft + x0 + 45), CSng(yBottom + 5))
            gr.DrawString("|G|", fnt, Brushes.Black, xLeft + x0 + 15, yBottom + 10)
            gr.DrawLine(Pens.Red, CSng(xLeft + x0 + 60), CSng(yBottom + 5), CSng(xLeft + x0 + 60 + 45), CSng(yBottom + 5))
            gr.DrawString("Ret. loss", fnt, Brushes.Black, xLeft + x0 + 60 + 10, yBottom + 10)
            p6.Dispose()

            Return True

        Catch ex As Exception

            ex.ToString()
            ' The exception text is shown in a message box, and False is returned to inicio.
            MsgBox(ex.ToString)

            Return False
        End Try
    End Function

    Private Function drawAll_Tipo_1(ByRef gr As Graphics) As Boolean
        Dim isYDiv As Boolean
        If Math.Abs(yDiv) > 0.001 Then isYDiv = True Else isYDiv = False 'No se calibra el canvaoscilo cuando es menor de 1mv de escala

        Dim yCalib As Double
        Dim cuantas As Double, xCalib As Double
        Dim p6 As Pen = New Pen(Color.FromArgb(208, 208, 208))

        'DRAW SCALE Y
        yCalib = yTop
        Try
            Dim cont As Double = 0
            Dim pa As Double = 0
            Dim yVal As Double

            Dim bucle As Integer = 0

            ' Unlike drawAll, lines are placed at fixed pixel steps and each label shows the value
            ' at that row.
            Do
                yVal = yCalib * ytg2 + ya2

                If Math.Abs(pa) > 0.05 Then
                    yVal = Math.Round(yVal, 2)
                End If

                If Math.Abs(Math.Abs(yMax) - Math.Abs(yMin)) >= 2 Then
                    yVal = Math.Round(yVal, 2)
                End If


                gr.DrawLine(p6, CSng(xLeft), CSng(yCalib), CSng(xRight), CSng(yCalib))

                Dim fmt As New StringFormat
                fmt.Alignment = StringAlignment.Near
                ' Labels use thousands separators, and non-negative values get a leading space to
                ' line up with the minus sign; for example, 1200 becomes " 1,200".
                Dim sText As String = String.Format(us, "{0:#,##0}", yVal)
                If yVal >= 0 Then sText = " " & sText
                Dim sze As SizeF = gr.MeasureString(sText, fnt)
                Dim rect As New Rectangle(0, yCalib, sze.Width + 20, sze.Height)
                gr.DrawString(sText, fnt, Brushes.Black, xLeft + 1 - sze.Width, yCalib - 6)
                cont += 1
                ' -yDiv is positive. Example: a 320-pixel plot with yAxis=1 gives yDiv=-32 and
                ' lines at rows 40, 72, … 360, eleven in all.
                yCalib = -yDiv * cont + yTop
                pa = yVal
                bucle += 1
            Loop While yBottom + 1 >= Math.Round(yCalib) AndAlso bucle < 2000

            ' The legend below the plot is red for Zin and green for Zout.
            Dim x0 As Integer = 85 / 1.0
            gr.DrawLine(Pens.Red, CSng(xLeft + x0), CSng(yBottom + 5), CSng(xLeft + x0 + 45), CSng(yBottom + 5))
            gr.DrawString("Zin", fnt, Brushes.Black, xLeft + x0 + 15, yBottom + 10)
            gr.DrawLine(Pens.Green, CSng(xLeft + x0 + 60), CSng(yBottom + 5), CSng(xLeft + x0 + 60 + 45), CSng(yBottom + 5))
            gr.DrawString("Zout", fnt, Brushes.Black, xLeft + x0 + 60 + 10, yBottom + 10)


            ' Scale X
            If Math.Abs(xDiv) > 0.001 Then isYDiv = True Else isYDiv = False 'No se calibra el canvaoscilo cuando es menor de 1mv de escala

            xCalib = xLeft
            cuantas = 0
            pa = 0
            bucle = 0
            Do

                Dim xVal As Double
                xVal = xCalib * xtg + xa
                If blog Then xVal = 10 ^ (xCalib * lgxtg + lgxa)
                If Math.Abs(pa) > 0.05 Then xVal = Math.Round(xVal, 2)


                gr.DrawLine(p6, CSng(xCalib), CSng(yTop), CSng(xCalib), CSng(yBottom))

                Dim fmt As New StringFormat
                fmt.Alignment = StringAlignment.Center
                cuantas += 1

                ' There is no Hz branch here, so values under 1000 keep the "{0:n}" form; for
                ' example, 500 becomes "500.00".
                Dim sText As String = String.Format(us, "{0:n}", xVal)
                If xVal >= 1000000000 Then
                    sText = String.Format(us, "{0:###.0##}", xVal / 1000000000)
                    If w < 550 Then sText = Replace(sText, ".", "G" & vbNewLine) Else sText = Replace(sText, ".", "G")
                ElseIf xVal >= 1000000 Then
                    sText = String.Format(us, "{0:###.0##}", xVal / 1000000)
                    If w < 550 Then sText = Replace(sText, ".", "M" & vbNewLine) Else sText = Replace(sText, ".", "M")
                ElseIf xVal >= 1000 Then
                    sText = String.Format(us, "{0:###.0##}", xVal / 1000)
                    If w < 550 Then sText = Replace(sText, ".", "K" & vbNewLine) Else sText = Replace(sText, ".", "K")
                End If

                Dim sze As SizeF = gr.MeasureString(sText, fnt)
                sze.Width *= 1.3333333333333333 / 1

                Dim rect As New Rectangle(xCalib - sze.Width / 2, yTop - 20, sze.Width, sze.Height)
                If w < 550 Then
                    rect = New Rectangle(xCalib - sze.Width / 2, yTop - 35, sze.Width, sze.Height)
                End If
                gr.DrawString(sText, fnt, Brushes.Black, rect, fmt)
                xCalib = xDiv * cuantas + xLeft
                pa = xVal
                bucle += 1
            Loop While (Math.Round(xCalib) <= xRight) AndAlso bucle < 2000

            x0 = 85
            p6.Dispose()

            Return True

        Catch ex As Exception

            ex.ToString()
            MsgBox(ex.ToString)

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the time since t1 in milliseconds, where t1 holds the ticks of an earlier Now().
    ''' </summary>
    Public Function tiempo(ntiempo As Integer, t1 As TimeSpan) As Integer
        Dim t2 As New TimeSpan(Now().Ticks - t1.Ticks)
        ntiempo += 1

        ' Only the seconds and milliseconds parts are combined, so 61.5 s yields 1500.
        Dim val As Integer = t2.Seconds * 1000 + t2.Milliseconds
        Return val
    End Function

    ''' <summary>
    ''' Returns the same oA with its point arrays filled, or Nothing when the plot has no width.
    ''' Errors are logged and rethrown.
    ''' </summary>
    Public Function getPoints(oA As C_Analyse) As C_Analyse 'todos los puntos de Ganancia, RL, ZinCh(cmdZin), ZoutCh, phase

        Dim i As Integer
        Dim Frec As Double, Gan As Double, RetLoss As Double
        Dim oA1 As New C_Analyse, oA2 As New C_Analyse

        Dim t1 As TimeSpan
        ' Only the last tiempo result, stored in grfTime, is kept; the other calls discard theirs.
        t1 = Windipoles.tsDebug
        ' The current circuit's yf is the lowest dB value plotted; gain and return loss are
        ' clamped to it.
        Dim yFloor As Integer = Windipoles.vExtras(Windipoles.curCirc).yf
        Dim realsRatio As Boolean = False
        Dim mka As Integer = 0
        Dim g0 As New ComplexOld(1.0#, 0.0#)
        Try
            tiempo(1, t1)
            Windipoles.tsDebug = New TimeSpan(Now().Ticks)

            t1 = Windipoles.tsDebug


            With oA

                ' The main system is set up first, and its equation count mka is passed to the
                ' other two. oA1 takes oA's load index, and oA2 takes the load index read again
                ' from oA after oA1 is set up.
                .EstablishEquations(False, False, -1, mka)
                mka = oA.selRet.nEqs
                Dim nomVI0 As Integer = .selRet.nomVLd

                With oA1
                    .EstablishEquations(True, False, nomVI0, mka)
                End With
                tiempo(1, t1)
                Dim nomVI1 As Integer = .selRet.nomVLd
                With oA2
                    .EstablishEquations(False, True, nomVI1, mka) ' numero de bloques de matrices dobladas
                    ' oA2's load id is then set back to the value first read from oA.
                    .selRet.nomVLd = nomVI0
                End With
                tiempo(2, t1)

                ' One linear-system solver per setup, built from its names, matrix A and vector b.
                Dim cSL As C_SistEcsLineales = New C_SistEcsLineales(.selRet.nomVars, .selRet.A, .selRet.b)
                Dim vjuncol() As String = {}
                Dim V3Col As Integer = Array.IndexOf(.selRet.vVars, varIDs.V3)

                tiempo(3, t1)
                Dim cSL1 As C_SistEcsLineales = New C_SistEcsLineales(oA1.selRet.nomVars, oA1.selRet.A, oA1.selRet.b)
                Dim cSL2 As C_SistEcsLineales = New C_SistEcsLineales(oA2.selRet.nomVars, oA2.selRet.A, oA2.selRet.b)

                ' Result holders copy the variable names and the load and source ids; their value
                ' and name arrays are sized further down.
                Dim selRetZin As New C_SEL_ret
                selRetZin.nomVars = .selRet.nomVars
                selRetZin.nomVLd = .selRet.nomVLd
                selRetZin.nomVSrc = .selRet.nomVSrc

                Dim selRet_ABCD As New C_SEL_ret
                selRet_ABCD.nomVars = oA1.selRet.nomVars
                selRet_ABCD.nomVLd = oA1.selRet.nomVLd
                selRet_ABCD.nomVSrc = oA1.selRet.nomVSrc

                Dim selRet_ZoutCh As New C_SEL_ret
                selRet_ZoutCh.nomVars = oA2.selRet.nomVars
                selRet_ZoutCh.nomVLd = oA2.selRet.nomVLd
                selRet_ZoutCh.nomVSrc = oA2.selRet.nomVSrc

                Dim marksFr(-1) As C_Marker2
                Dim cntAllFr As Integer = 0

                Dim routinesDone(-1) As Boolean
                Dim Nmarks As Integer = 0

                ' Makes sure vMrk2 has a slot for curCirc; a new slot starts as an empty array.
                If Windipoles.curCirc >= Windipoles.vMrk2.Length Then
                    ReDim Preserve Windipoles.vMrk2(Windipoles.curCirc)
                    ReDim Windipoles.vMrk2(Windipoles.curCirc)(-1)
                End If

                If Not Windipoles.vMrk2(Windipoles.curCirc) Is Nothing Then
                    For i = 0 To Windipoles.vMrk2(Windipoles.curCirc).Length - 1
                        Dim mrk As C_Marker2 = Windipoles.vMrk2(Windipoles.curCirc)(i)
                        ' Only displayed markers with the Frequency flag are used. Each one adds
                        ' one extra sample to the sweep (cntAllFr), and routinesDone ensures each
                        ' is inserted only once.
                        If mrk.bDsp AndAlso (mrk.trace And Enum_Marker2_Trace.Frequency) Then
                            ReDim Preserve marksFr(Nmarks)
                            ReDim Preserve routinesDone(Nmarks)
                            marksFr(Nmarks) = mrk
                            routinesDone(Nmarks) = False
                            Nmarks += 1
                            cntAllFr += 1
                        End If
                    Next
                End If

                ' One entry per plot column (480 in the earlier example). The shared arrays are
                ' reallocated only when ptFr's length differs.
                Dim arraySize As Integer = xRight - xLeft
                If Windipoles.ptFr.Length <> arraySize Then
                    ReDim Windipoles.ptFr(arraySize - 1)
                    ReDim Windipoles.ptZin(arraySize - 1), Windipoles.ptZout(arraySize - 1), Windipoles.ptRL(arraySize - 1), Windipoles.ptG(arraySize - 1), Windipoles.ptPh(arraySize - 1)
                End If

                Dim ptsG(Windipoles.ptG.Length - 1), ptsRL(Windipoles.ptRL.Length - 1), ptsZout(Windipoles.ptZout.Length - 1), ptsZin(Windipoles.ptZin.Length - 1), ptsPh(Windipoles.ptPh.Length - 1) As PointF
                Dim FrAtGmax As Double = 0, FrAtGmin As Double = 0
                yMax = -1000
                yMin = Windipoles.vExtras(Windipoles.curCirc).yf

                ' The impedance points use grfB's row map and rectangle, not this chart's.
                Dim yaB As Double = Windipoles.grfB.ya2, ytgB As Double = Windipoles.grfB.ytg2
                Dim Rct3D As New Rectangle(Windipoles.grfB.xLeft, Windipoles.grfB.yTop, Windipoles.grfB.xRight - Windipoles.grfB.xLeft, Windipoles.grfB.yBottom - Windipoles.grfB.yTop)
                If xRight - xLeft <= 0 Then Return Nothing

                ' kx3D scales a column of this plot to grfB's width; for example, 240 against 480
                ' pixels gives 0.5.
                Dim kx3D As Double = Rct3D.Width / (xRight - xLeft), xL00 As Double = Rct3D.Left
                ' The extremes start at sentinel values and hold (column offset, value) pairs.
                Windipoles.Gmn = New PointF(0.0, 100.0)
                Windipoles.Gmx = New PointF(0.0, -200.0)
                Windipoles.RLmn = New PointF(0.0, 100.0)
                Windipoles.RLmx = New PointF(0.0, Single.MinValue)
                Windipoles.Phmn = New PointF(0.0, 360.0)
                Windipoles.Phmx = New PointF(0.0, -200.0)
                Windipoles.ZinMn = New PointF(0.0, 1000000.0)
                Windipoles.ZinMx = New PointF(0.0, 0.0)
                Windipoles.ZoutMn = New PointF(0.0, 1000000.0)
                Windipoles.ZoutMx = New PointF(0.0, 0.0)

                i = xLeft
                Dim curMrk As Integer = 0, i1 As Integer = 0

                ' Each result holder gets one slot per equation of its own system.
                selRetZin.valsCjo = New ComplexOld(oA.selRet.nEqs - 1) {}
                selRetZin.nomVars = New Integer(oA.selRet.nEqs - 1) {}

                selRet_ABCD.valsCjo = New ComplexOld(oA1.selRet.nEqs - 1) {}
                selRet_ABCD.nomVars = New Integer(oA1.selRet.nEqs - 1) {}

                selRet_ZoutCh.valsCjo = New ComplexOld(oA2.selRet.nEqs - 1) {}
                selRet_ZoutCh.nomVars = New Integer(oA2.selRet.nEqs - 1) {}

                Do
                    ' Subtracting curMrk shifts the sampled frequency back one column for each
                    ' marker that landed exactly on a column frequency.
                    Frec = (i - curMrk) * xtg + xa
                    If blog Then Frec = 10 ^ ((i - curMrk) * lgxtg + lgxa)

                    Dim Frec1 As Single = (i - curMrk + 1) * xtg + xa
                    If blog Then Frec1 = 10 ^ ((i - curMrk + 1) * lgxtg + lgxa)
                    For imk As Integer = 0 To Nmarks - 1
                        If Not routinesDone(imk) Then
                            ' A marker in [Frec, Frec1) replaces this sample's frequency; Exit For
                            ' lets at most one marker take each sample.
                            If Frec <= marksFr(imk).FrFrom AndAlso marksFr(imk).FrFrom < Frec1 Then
                                routinesDone(imk) = True
                                If Frec = marksFr(imk).FrFrom Then curMrk += 1
                                Frec = marksFr(imk).FrFrom
                                Exit For
                            End If
                        End If
                    Next


                    ' Extra marker samples can run past the allocated length, so the arrays grow
                    ' by one.
                    If i - xLeft >= Windipoles.ptFr.Length Then
                        arraySize += 1
                        ReDim Preserve ptsG(arraySize - 1), ptsRL(arraySize - 1), ptsZin(arraySize - 1), ptsZout(arraySize - 1), Windipoles.ptFr(arraySize - 1), ptsPh(arraySize - 1)
                    End If
                    Windipoles.ptFr(i - xLeft) = Frec
                    Dim time1 As New TimeSpan(Now().Ticks)

                    Dim Omega As Double = 2 * Math.PI * Frec

                    Dim Frec0 As ComplexOld = New ComplexOld(Omega, 0.0)

                    ' The variable order is copied back from the originals before every solve at
                    ' the new frequency.
                    Array.Copy(oA.selRet.nomVars, cSL.nomVars, oA.selRet.nomVars.Length)



                    Array.Copy(oA1.selRet.nomVars, cSL1.nomVars, oA1.selRet.nomVars.Length)
                    Array.Copy(oA2.selRet.nomVars, cSL2.nomVars, oA2.selRet.nomVars.Length)

                    ' The three systems are solved at Frec; the valsCjo entries of their selRet
                    ' holders are read below.
                    cSL.GaussPivotTotalCjoMates6(Frec, selRetZin)
                    cSL1.GaussPivotTotalCjoMates6(Frec, selRet_ABCD)
                    cSL2.GaussPivotTotalCjoMates6(Frec, selRet_ZoutCh)

                    oA.oAsr = selRetZin



                    ' Positions of the load and source variables in the result arrays, found by
                    ' name.
                    Dim j0 = Array.IndexOf(selRet_ABCD.nomVars, selRet_ABCD.nomVLd)
                    Dim j0dSTN = Array.IndexOf(oA.selRet.nomVars, selRetZin.nomVLd)
                    Dim j0G = Array.IndexOf(oA.selRet.nomVars, selRetZin.nomVSrc)

                    Dim j0abcd = Array.IndexOf(selRet_ZoutCh.nomVars, selRet_ZoutCh.nomVLd)

                    Dim ILd = selRet_ABCD.posVLd

                    oA.get_Z_src2(selRetZin, Frec, True)

                    Dim Z_src0 As ComplexOld = oA.Z_src
                    oA.get_Z_load2(selRetZin, Frec)

                    Dim Z_Ld As ComplexOld = oA.Z_Ld

                    ' The source value is negated before it is scaled.
                    Dim IsrASI As ComplexOld = selRetZin.valsCjo(j0G)
                    IsrASI.Re *= -1
                    IsrASI.Im *= -1

                    Dim ISrc As ComplexOld
                    ' ISrc is the negated source value divided by I_src. When I_src is zero, the
                    ' value is scaled by 1e6 instead of divided.
                    If oA.I_src.esCero() Then ISrc = New ComplexOld(IsrASI.Re * 1000000.0R, IsrASI.Im * 1000000.0R) Else ISrc = IsrASI / oA.I_src

                    Dim IOutShortCut = oA2.get_I_out_ShortCut(selRet_ZoutCh, Frec)
                    Dim jIoutShortCut As Integer = Array.IndexOf(selRetZin.nomVars, IOutShortCut)

                    Dim Z_SrcShortCut As ComplexOld
                    Dim ImpAux As ComplexOld

                    ' With zero short-circuit current, the source impedance from oA is used and
                    ' oA.Z_src is put back. Otherwise the impedance is the ABCD load value over
                    ' that current.
                    If oA2.I_out_ShortCut.opNorm = 0 Then
                        Z_SrcShortCut = oA.Z_src
                        oA.Z_src = Z_src0
                    Else
                        Z_SrcShortCut = selRet_ABCD.valsCjo(j0) / oA2.I_out_ShortCut

                        Z_src0 = oA.Z_src
                    End If


                    Dim S11 As Double
                    If Windipoles.GainType(0) = "V" Then
                        ImpAux = (Z_src0 + Z_Ld) / Z_Ld
                        ' Voltage gain is twice the load voltage modulus.
                        Gan = 2 * selRetZin.valsCjo(j0dSTN).opModulo
                    Else 'Gan = potencia
                        Dim PLoad As Double = 0.5 * (selRetZin.valsCjo(j0dSTN) * (selRetZin.valsCjo(j0dSTN) / Z_Ld)).opModulo
                        ' This equals the available power for a unit source amplitude; for
                        ' example, Re=50 gives 1/400 = 0.0025.
                        Dim PAvail As Double = 1.0 / (8.0 * Z_src0.Re)
                        Gan = Math.Abs(PLoad / PAvail)
                    End If

                    Dim num, den As ComplexOld

                    ' S11 = |(Zs - ZL)/(Zs + ZL)|. Example: Zs=100 and ZL=50 give 1/3, so return
                    ' loss is about -9.54 dB. A match gives Log10(0) = -Infinity, which is clamped
                    ' to yFloor.
                    den = Z_SrcShortCut + Z_Ld
                    If den.esCero() Then
                        ' A zero denominator sets S11 so that return loss equals yFloor; for
                        ' example, yFloor=-60 gives 0.001.
                        S11 = 10 ^ (yFloor / 20)
                    Else
                        num = (Z_SrcShortCut - Z_Ld) / den
                        S11 = num.opModulo
                    End If
                    RetLoss = -20.0 * Math.Abs(Math.Log10(S11))
                    If RetLoss < yFloor Then RetLoss = yFloor

                    ' The return loss is kept only if its row is at or below grf.yTop; otherwise
                    ' the point is pinned to that top row.
                    Dim y0 As Double = (RetLoss - ya2) / ytg2
                    If y0 >= Windipoles.grf.yTop Then
                        If RetLoss < Windipoles.RLmn.Y Then Windipoles.RLmn = New PointF(i - xLeft, RetLoss)
                        If RetLoss > Windipoles.RLmx.Y Then Windipoles.RLmx = New PointF(i - xLeft, RetLoss)

                        If RetLoss < yMin Then
                            yMin = RetLoss
                        End If
                        If RetLoss > yMax Then
                            yMax = RetLoss
                        End If
                        ptsRL(i - xLeft) = New Point(i, (RetLoss - ya2) / ytg2)
                    Else
                        ptsRL(i - xLeft) = New Point(i, Windipoles.grf.yTop)
                    End If


                    ' DGain
                    If Windipoles.GainType(0) = "V" Then
                        ' Voltage ratios use 20·log10 and power ratios use 10·log10. A zero gain
                        ' gives -Infinity, which the clamp below raises to yFloor.
                        Gan = 20 * Math.Log10(Gan)
                    Else
                        Gan = 10.0 * Math.Log10(Gan)
                    End If

                    ' The gain extremes are recorded before the clamp to yFloor.
                    If Gan < Windipoles.Gmn.Y Then Windipoles.Gmn = New PointF(i - xLeft, Gan)
                    If Gan > Windipoles.Gmx.Y Then Windipoles.Gmx = New PointF(i - xLeft, Gan)
                    If Gan < yFloor Then Gan = yFloor

                    If Gan < yMin Then
                        yMin = Gan
                        FrAtGmin = Frec
                    End If
                    If Gan > yMax Then
                        yMax = Gan
                        FrAtGmax = Frec
                    End If

                    ' mrk keeps the lowest gain (its ymax field holds that minimum) and mrkG the
                    ' highest; both store the column i, not the frequency.
                    With oA.mrk
                        If Gan < .ymax Then
                            .fr = i
                            .ymax = Gan
                            .dbG = Gan
                            .dbRloss = RetLoss
                        End If
                    End With

                    With oA.mrkG
                        If Gan > .ymax Then
                            .ymax = Gan
                            .fr = i
                            .dbG = Gan
                            .dbRloss = RetLoss
                        End If
                    End With

                    ' When ytg2 is zero the gain point is left at its default value.
                    If ytg2 <> 0 Then ptsG(i - xLeft) = New Point(i, (Gan - ya2) / ytg2)


                    Dim y1 As Double

                    ' ISrc's modulus is placed on grfB's row map. Its extremes are stored as rows,
                    ' before clamping.
                    If Windipoles.grfB.ytg2 <> 0 Then y1 = (ISrc.opModulo - Windipoles.grfB.ya2) / Windipoles.grfB.ytg2 Else y1 = 0
                    If y1 < Windipoles.ZinMn.Y Then Windipoles.ZinMn = New PointF(i - xLeft, y1)
                    If y1 > Windipoles.ZinMx.Y Then Windipoles.ZinMx = New PointF(i - xLeft, y1)

                    ' The row is clamped into grfB's plot rectangle.
                    If y1 < Rct3D.Top Then y1 = Rct3D.Top Else If y1 > Rct3D.Bottom Then y1 = Rct3D.Bottom
                    'su ptos Z's
                    Dim ptAux As New Point(0, 0)
                    ' The conversion to Point can overflow for huge values; the catch leaves
                    ' (0,0).
                    Try
                        ptAux = New Point(xL00 + kx3D * (i - xLeft), y1)
                    Catch ex As Exception
                    End Try
                    ' ISrc points go into ptsZout, which is stored as ptsZsrc; Z_SrcShortCut
                    ' points go into ptsZin, which is stored as ptsZload.
                    ptsZout(i - xLeft) = ptAux

                    y1 = (Z_SrcShortCut.opModulo - Windipoles.grfB.ya2) / Windipoles.grfB.ytg2
                    If y1 < Windipoles.ZoutMn.Y Then Windipoles.ZoutMn = New PointF(i - xLeft, y1)
                    If y1 > Windipoles.ZoutMx.Y Then Windipoles.ZoutMx = New PointF(i - xLeft, y1)
                    If y1 < Rct3D.Top Then y1 = Rct3D.Top Else If y1 > Rct3D.Bottom Then y1 = Rct3D.Bottom
                    'su ptos Z's
                    ptAux = New Point(xL00 + kx3D * (i - xLeft), y1)
                    ptsZin(i - xLeft) = ptAux

                    ' phase
                    Dim Phase As Double = Math.Atan2(selRetZin.valsCjo(j0dSTN).Im, selRetZin.valsCjo(j0dSTN).Re)
                    ' Atan2 gives (-180°, 180°], so the phase lands in [0°, 360°): +90° becomes
                    ' 90, -90° becomes 270, and 0° becomes 180.
                    Phase = 180 - 180 * Phase / Math.PI
                    ' Maps 0° to yTop and 360° to yBottom, so 180° falls mid-plot.
                    Dim y2 As Double = yTop + Phase * (yBottom - yTop) / (360)
                    Dim pt As Point = New Point((i - xLeft), y2)
                    If Phase < Windipoles.Phmn.Y Then Windipoles.Phmn = New Point(i - xLeft, Phase)
                    If Phase > Windipoles.Phmx.Y Then Windipoles.Phmx = New Point(i - xLeft, Phase)

                    ptsPh(i - xLeft) = New Point(i, y2)
                    i += 1
                Loop While i < xRight + cntAllFr

                ' Stores the sweep time in milliseconds since the restart of t1.
                Windipoles.grfTime = tiempo(6, t1)

                ' Hands the extreme and all point arrays to the caller through oA.
                .yMin = yMin
                .selRet.ptsGanancia = ptsG
                .selRet.ptsRetLoss = ptsRL
                .selRet.ptsZsrc = ptsZout
                .selRet.ptsZload = ptsZin

                .selRet.ptsPhase = ptsPh

            End With
        Catch ex As Exception
            ' Logs the exception and rethrows it to the caller.
            dlg_Log.logfile(ex, "getPoints")
            ex.ToString()
            Throw ex
        End Try

        Return oA
    End Function


    ''' <summary>
    ''' Inverts the chart maps. The middle line is shown in dB for tipo 0 and in Ω otherwise.
    ''' </summary>
    Public Function mouseTip(e As MouseEventArgs, tipo0_o_1 As Integer) As String
        Dim Fr As Double = e.X * xtg + xa
        If blog Then Fr = 10 ^ (e.X * lgxtg + lgxa)
        Dim Gan As Double = e.Y * ytg2 + ya2
        Dim strFrec As String = ""
        ' Example: 14,250 Hz gives "14K250 Hz" and 14,250,000 Hz gives "14M250 Hz".
        If Fr < 1000000 Then
            strFrec &= String.Format("{0}K{1:000} Hz", (Math.Floor(Fr / 1000)), Math.Floor(Fr Mod 1000))
        Else
            strFrec &= String.Format("{0}M{1:000} Hz", (Math.Floor(Fr / 1000000)), Math.Floor((Fr Mod 1000000) / 1000))
        End If


        Dim s As String

        strFrec &= vbNewLine
        If tipo0_o_1 = 0 Then
            s = String.Format(us, "{0:0.0} dB", Gan)
        Else
            s = String.Format(us, "{0:0.0} Ω", Gan)
        End If
        strFrec &= s

        If Windipoles.bDspPhase AndAlso e.X >= xLeft Then
            strFrec &= vbNewLine
            ' When no phase point exists for this column, the whole tip is dropped and an empty
            ' string is returned.
            If Windipoles.oA(Windipoles.curCirc).selRet.ptsPhase Is Nothing OrElse e.X - xLeft < 0 OrElse e.X - xLeft >= Windipoles.oA(Windipoles.curCirc).selRet.ptsPhase.Length Then Return ""
            Dim p As PointF = Windipoles.oA(Windipoles.curCirc).selRet.ptsPhase(e.X - xLeft)
            ' Inverts getPoints' phase mapping: yTop reads 0°, and the plot midpoint reads 180°.
            Dim phs As Double = (p.Y - yTop) * 360 / (yBottom - yTop)
            strFrec &= String.Format(us, "{0:##0.0}º", phs)
        End If

        Return strFrec
    End Function

End Class
End Namespace
