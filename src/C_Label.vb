' Three cooperating classes. C_Eval4 evaluates an equation for a complex value x: it walks the
' equation's bracket groups in table order and parses each group's tokens by recursive descent
' (expresio → terme → expoFactorial → factor). C_Font turns fonts into "@@"-separated text and
' back. C_Label is a Panel that paints itself onto a caller's Graphics and saves to or loads from
' "@:@@"-separated records, using C_Font for the font field. Its shared helpers do hit testing and
' selection over the label list Windipoles.vLb(Windipoles.curCirc).
Imports System.Math
Imports System.Numerics
Imports System.Threading

Imports sd=System.Drawing


Namespace WinDipoles
Public Class C_Eval4
    ''' <summary>
    ''' Working copy whose tokens eval blanks as groups are consumed, and where factor erases unary
    ''' minus signs; eval refills it from cnfcpy on each call.
    ''' </summary>
    Dim cnf As conforma
    ''' <summary>
    ''' Tokenized, parenthesized equation plus the group tables (retVal1, retVal2, retIsFn); eval
    ''' reads it but only ever writes into cnf.
    ''' </summary>
    Dim cnfcpy As conforma
    Public ret As New C_ret_Eval4
    ''' <summary>
    ''' Parallel to the token array. A non-Nothing slot holds the value of an already evaluated
    ''' group, and factor takes that value in place of the token.
    ''' </summary>
    Dim vExpr As complejos() = {}
    ''' <summary>
    ''' ini and fin bound the group being parsed; every scanning loop in the parser stops at fin.
    ''' </summary>
    Dim ini As Integer
    Dim fin As Integer
    ''' <summary>
    ''' Set by factor when it consumes a unary minus, so expoFactorial can apply the sign after the
    ''' power: -2^2 gives -(2^2) = -4.
    ''' </summary>
    Dim bMustChgSgn As Boolean
    Dim eq As String
    Dim xCjo As complejos

    Shared ops As String = "-+*/@^%!"
    Shared vOp As String = "112234560"
    Shared nums As String = "0123456789i."

    ''' <summary>
    ''' Wrapping the equation in parentheses makes the whole expression one more group in cnfcpy's
    ''' tables. cnf gets arrays of the same length, filled on every eval.
    ''' </summary>
    Sub New(sender As CSender, eq As String, bRedondeix As Boolean)
        ret.sender = sender
        ret.bRedondeix = bRedondeix
        cnfcpy = New conforma(sender.nID, "(" + eq + ")")
        cnf = New conforma
        ReDim cnf.vEqFactorType(cnfcpy.vEqFactorType.Length - 1)
        ReDim cnf.vEqFactor(cnfcpy.vEqFactor.Length - 1)
        Me.eq = Microsoft.VisualBasic.Join(cnfcpy.vEqFactor, " ")
    End Sub

    ReadOnly Property retEq As String
        Get
            Return eq
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing if any exception escapes the group loop.
    ''' </summary>
    Function eval(x As complejos) As complejos
        eval = Nothing
        ' A fresh array per call, so group values from a previous x never leak into this one.
        ReDim vExpr(cnf.vEqFactor.Length - 1)
        Me.xCjo = x
        Try
            ' "restore" equation with original values
            Array.Copy(cnfcpy.vEqFactorType, cnf.vEqFactorType, cnf.vEqFactorType.Length)
            Array.Copy(cnfcpy.vEqFactor, cnf.vEqFactor, cnf.vEqFactor.Length)

            Dim i As Integer
            Dim iRet As Integer
            Dim iCg As Integer
            ' Each pass evaluates one bracket group from ini+1 and stores the result at ini+1, or,
            ' for a function call, the function's value at the name's slot. It then blanks every
            ' other token from j1 to fin, so later groups see the group as a single value slot.
            ' The constructor wraps the equation in parentheses, so the whole expression is also a
            ' group. The result of the last group processed is returned.
            For i = 0 To cnfcpy.retVal1.Length - 1
                iRet = 9999 - cnfcpy.retValDepth(i)
                ' The group's own expression starts at ini+1. Correct results need every inner
                ' group to come earlier in the tables than its enclosing group, so its value is
                ' already in vExpr.
                ini = cnfcpy.retVal1(i)
                fin = cnfcpy.retVal2(i)
                iCg = ini + 1
                vExpr(ini + 1) = expresio(iCg)

                Dim fuctFound As Integer = -1
                Dim j1 As Integer
                Dim iCgFn As Integer
                ' For a function group the name sits just before the group. Its value replaces the
                ' name's slot, and blanking starts at the name so the outer expression sees a
                ' single operand.
                If cnfcpy.retIsFn(i) = 1 Then
                    j1 = ini - 1
                    fuctFound = j1
                    iCgFn = fuctFound
                    vExpr(fuctFound) = altresFuncions(iCgFn, vExpr(ini + 1))
                Else
                    j1 = ini
                End If


                For j As Integer = j1 To fin
                    If j <> If(fuctFound = -1, ini + 1, fuctFound) Then
                        cnf.vEqFactor(j) = ""
                    End If
                Next
            Next
            ' The wrapping group is a plain group, so its value sits at ini+1 rather than at a
            ' function-name slot.
            eval = vExpr(ini + 1)
        Catch ex As Exception
            Dim err As String = ex.ToString
        End Try
    End Function

    ''' <summary>
    ''' Sums and differences of terms, left to right, from iCg up to fin. iCg is ByRef so callers
    ''' continue after what was consumed. Example: 1 - 2 - 3 parses as (1 - 2) - 3 = -4.
    ''' </summary>
    Private Function expresio(ByRef iCg As Integer) As complejos
        expresio = Nothing
        Dim cj1 As complejos = Nothing
        Try
            cj1 = terme(iCg)
            ' Skips tokens already blanked by inner groups or by a consumed unary minus.
            While iCg < fin AndAlso cnf.vEqFactor(iCg) = ""
                iCg += 1
            End While
            While iCg < fin
                Dim oper As Char = cnf.vEqFactor(iCg)
                Select Case oper
                    Case "+"
                        iCg += 1
                        Dim cj2 As complejos = terme(iCg)
                        cj1 = complejos.opSuma(cj1, cj2)
                    Case "-"
                        iCg += 1
                        Dim cj2 As complejos = terme(iCg)
                        cj1 = complejos.opResta(cj1, cj2)
                    Case Else
                        ' Any token other than + or - ends parsing. The local Catch swallows the
                        ' exception and the sum so far is returned.
                        Throw New Exception("error")
                End Select
            End While
            While iCg < fin AndAlso cnf.vEqFactor(iCg) = ""
                iCg += 1
            End While
        Catch ex As Exception
            Dim err As String = ex.ToString
        End Try
        Return cj1
    End Function

    ''' <summary>
    ''' Products and quotients of expoFactorial results, left to right. On any other operator it
    ''' jumps to lb and leaves iCg on that token for expresio. Example: 2 * 3 / 4 gives (2 * 3) / 4
    ''' = 1.5.
    ''' </summary>
    Private Function terme(ByRef iCg As Integer) As complejos
        terme = Nothing
        Dim cj1 As complejos = Nothing
        Dim cj2 As complejos
        Try
            cj1 = expoFactorial(iCg)
            While iCg < fin AndAlso cnf.vEqFactor(iCg) = ""
                iCg += 1
            End While
            While iCg < fin
                Dim oper As Char = cnf.vEqFactor(iCg)
                Select Case oper
                    Case "*"
                        iCg += 1
                        cj2 = expoFactorial(iCg)
                        cj1 = complejos.opMult(cj1, cj2)
                    Case "/"
                        iCg += 1
                        cj2 = expoFactorial(iCg)
                        cj1 = complejos.opDiv(ret.sender.nID, cj1, cj2)
                    Case Else
                        GoTo lb
                End Select
            End While
lb:
            While iCg < fin AndAlso cnf.vEqFactor(iCg) = ""
                iCg += 1
            End While
        Catch ex As Exception
            Dim err As String = ex.ToString
        End Try
        Return cj1
    End Function

    ''' <summary>
    ''' Powers of factor results, grouped left to right: a ^ b ^ c becomes (a ^ b) ^ c.
    ''' </summary>
    Private Function expoFactorial(ByRef iCg As Integer) As complejos
        expoFactorial = Nothing
        Dim cj1 As complejos = Nothing
        Dim cj2 As complejos
        Try
            cj1 = factor(iCg)
            ' Captured now because the factor call for an exponent resets bMustChgSgn.
            Dim bChgSgnBase As Boolean = bMustChgSgn
            While iCg < fin AndAlso cnf.vEqFactor(iCg) = ""
                iCg += 1
            End While
            While iCg < fin
                Dim oper As Char = cnf.vEqFactor(iCg)
                Select Case oper
                    Case "!"
                        iCg += 1
                    Case "^"
                        iCg += 1
                        cj2 = factor(iCg)
                        ' A minus written right after ^ belongs to the exponent only: 2 ^ -3 uses
                        ' exponent -3.
                        If bMustChgSgn Then
                            cj2 = complejos.opResta(New complejos("0"), cj2)
                            bMustChgSgn = False
                        End If
                        cj1 = complejos.opPower(ret.sender.nID, cj1, cj2)

                    Case Else
                        GoTo lb
                End Select
            End While
lb:
            ' The base's minus is applied after all powers, so the sign wraps the whole power.
            If bChgSgnBase Then
                cj1 = complejos.opResta(New complejos("0"), cj1)
                bMustChgSgn = False

            End If
            While iCg < fin AndAlso cnf.vEqFactor(iCg) = ""
                iCg += 1
            End While
        Catch ex As Exception
            Dim err As String = ex.ToString
        End Try
        Return cj1
    End Function

    ''' <summary>
    ''' Reads one operand: a stored group value, the variable x for a var token, or a constant
    ''' parsed from the token text. One leading minus is consumed and reported through bMustChgSgn.
    ''' </summary>
    Private Function factor(ByRef iCg As Integer) As complejos
        factor = Nothing
        Dim cj As complejos = Nothing
        Dim sg As Integer = 1
        bMustChgSgn = False
        Try
            ' Blank slots with no stored value are skipped. A blank slot holding a value is a
            ' finished inner group, so the loop stops there.
            While cnf.vEqFactor(iCg) = "" AndAlso vExpr(iCg) Is Nothing
                iCg += 1
            End While
            If cnf.vEqFactor(iCg) = "-" Then
                ' The minus is blanked in cnf itself, so later blank-skipping loops pass over it.
                cnf.vEqFactor(iCg) = ""
                cnf.vEqFactorType(iCg) = enumvEqFactorType.empty
                sg *= -1
                If sg = -1 Then

                    bMustChgSgn = True
                Else
                    bMustChgSgn = False

                End If
                iCg += 1
            End If
            While cnf.vEqFactor(iCg) = "" AndAlso vExpr(iCg) Is Nothing
                iCg += 1
            End While

            If vExpr(iCg) IsNot Nothing Then
                cj = vExpr(iCg)
            Else
                If cnf.vEqFactorType(iCg) = enumvEqFactorType.var Then
                    cj = xCjo
                Else
                    cj = New complejos(cnf.vEqFactor(iCg))
                End If
            End If

            ' Moves past the operand so callers see the following operator.
            iCg += 1

        Catch ex As Exception
            Dim err As String = ex.ToString
        End Try

        Return cj
    End Function

    ''' <summary>
    ''' "e" and "pi" take no argument and advance one token. Other names skip the name and the next
    ''' token, then take arg, the value of the bracket group, as the argument.
    ''' </summary>
    Private Function altresFuncions(ByRef iCg As Integer, arg As complejos) As complejos
        altresFuncions = Nothing
        Dim kw As String
        Try
            kw = LCase(cnf.vEqFactor(iCg))
            Dim dec() As Double = Nothing
            Dim cjo As complejos = Nothing
            ' Uses a fresh CSender(0, False) for its nID, not ret.sender.
            Dim sender As New CSender(0, False)
            If kw = "e" OrElse kw = "pi" Then
                altresFuncions = formulas2.operar(sender.nID, kw, cjo)
                iCg += 1

            Else

                Try
                    ' Skips the function name and the token after it.
                    iCg += 2
                    While cnf.vEqFactor(iCg) = ""
                        iCg += 1
                    End While
                    Dim sg As Integer = 1
                    ' Each leading minus flips the sign, so two minus signs cancel.
                    While cnf.vEqFactor(iCg) = "-"
                        iCg += 1
                        sg *= -1
                    End While
                    cjo = New complejos(arg)
                    If sg = -1 Then
                        cjo.opChgSgn()
                    End If
                    While cnf.vEqFactor(iCg) = ""
                        iCg += 1
                    End While
                    iCg += 1

                    Return formulas2.operar(sender.nID, kw, cjo)
                Catch ex As Exception
                    ' Caught by the outer handler, so a failing function gives Nothing.
                    Throw New Exception("altresfuncions")
                End Try
            End If


        Catch ex As Exception
            Dim err As String = ex.ToString
        End Try

    End Function
End Class
''' <summary>
''' Holds the values the C_Eval4 constructor receives; terme and expoFactorial pass sender.nID to
''' division and power.
''' </summary>
Public Class C_ret_Eval4
    Public sender As CSender
    Public bRedondeix As Boolean
End Class

Public Class C_Font
    Shared us As New System.Globalization.CultureInfo("en-US", False)
    Shared Function Parse(e1 As String) As sd.Font
        Dim v = Strings.Split(e1, "@@")
        Dim f As sd.Font
        Dim vv(v.Length - 1) As Single

        Try
            ' Changes the culture of the calling thread for all later formatting and parsing on
            ' it, not only for this call.
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US", False)
            Dim fst As sd.FontStyle
            Dim pt As sd.GraphicsUnit
            Dim bNumeric As Boolean
            bNumeric = IsNumeric(v(2))
            If bNumeric Then
                f = New sd.Font(v(0), Single.Parse(v(1), us), CType(v(2), sd.FontStyle), CType(v(3), sd.GraphicsUnit))

            Else
                ' Enum values pass through the Single array vv and are cast back to the enum
                ' types.
                vv(2) = [Enum].Parse(sd.FontStyle.Regular.GetType, v(2), True)
                vv(3) = [Enum].Parse(sd.GraphicsUnit.Pixel.GetType, v(3), True)

                f = New sd.Font(v(0), Single.Parse(v(1), us), CType(vv(2), sd.FontStyle), CType(vv(3), sd.GraphicsUnit))
            End If

        Catch ex As Exception
            Try
                vv(2) = [Enum].Parse(sd.FontStyle.Regular.GetType, v(2), True)
                vv(3) = [Enum].Parse(sd.GraphicsUnit.Pixel.GetType, v(3), True)

            Catch ex2 As Exception
                ' Last resort converts the raw text to Single. A record with fewer than four
                ' fields fails here too and the exception leaves Parse.
                vv(2) = (v(2))
                vv(3) = (v(3))
            End Try
            f = New sd.Font(v(0), Single.Parse(v(1), us), CType(vv(2), sd.FontStyle), CType(vv(3), sd.GraphicsUnit))


        End Try


        Return f
    End Function
    ''' <summary>
    ''' Late bound so it can take either a System.Drawing font or another object whose type name
    ''' contains "com". The size uses en-US formatting so Parse can read it back. An exception
    ''' inside is swallowed and the partly built string is returned.
    ''' </summary>
    Shared Function aStrFont(fnt As Object) As String
        Dim str As String
        str = ""
        str += fnt.Name
        str += "@@" + String.Format(us, "{0}", fnt.Size)
        str += "@@"
        Try
            If InStr(LCase(fnt.GetType.Name), "com") Then
                Dim bold As Integer
                bold = 0
                ' For the "com" object the style is rebuilt as FontStyle flags from its bold,
                ' underline and fontstyle members, and the unit is always written as Pixel.
                ' Parse's numeric branch reads the flags back.
                If CBool(fnt.bold) Then bold = FontStyle.Bold
                Dim undrln As Integer
                undrln = 0
                Dim italic As Integer
                italic = 0
                ' Any underline value other than -4142 counts as underlined.
                If fnt.underline <> -4142 Then undrln = FontStyle.Underline
                Dim FntStyl As String
                FntStyl = LCase(fnt.fontstyle)
                If InStr(FntStyl, "ital") OrElse InStr(FntStyl, "curs") Then
                    italic = FontStyle.Italic
                End If

                str += String.Format(us, "{0}", 0 Or bold Or undrln Or italic)
                str += "@@"
                str += "Pixel"
            Else

                ' Enum text such as "Bold, Italic" round-trips, because Parse's Enum.Parse accepts
                ' comma-separated flag names.
                str += String.Format(us, "{0}", fnt.Style)
                str += "@@"
                str += String.Format(us, "{0}", fnt.Unit)
            End If
        Catch ex As Exception

        End Try


        Return str
    End Function
    ''' <summary>
    ''' Nothing falls back to fntDefecto. The result is always a new Font instance built from name,
    ''' size, style and unit.
    ''' </summary>
    Shared Function copyFont(fnt As sd.Font) As sd.Font
        If fnt Is Nothing Then fnt = fntDefecto
        Return New sd.Font(fnt.Name, fnt.Size, fnt.Style, fnt.Unit)
    End Function

    Public Shared fntDefecto As New sd.Font("Arial", 16, sd.FontStyle.Regular, sd.GraphicsUnit.Pixel)
    Public Shared sFontDefecto As String = ""

End Class

Public Class C_Label
    Inherits Panel
    ''' <summary>
    ''' Among these are "@:@@" and "@@", the separators aStr and aStrFont write. Label text
    ''' containing them would split into the wrong fields on Parse.
    ''' </summary>
    Public Shared secuenciasNoPermitidas As String() = {"@:@@", "^@#", "@@", "@:@" _
                                                       , "*]]", "[[*", "[:[:", "[[*", "]]]]" _
                                                       , "#::#"
                                                       }

    Public loc As Point
    Public iMouse As Integer
    Dim locMouse As Point
    Dim us As New System.Globalization.CultureInfo("en-US", False)
    Public f1 As C_Panel
    Dim iElem1 As Integer
    ''' <summary>
    ''' Shared counter behind default names lbl0, lbl1, ...; shown code never decrements it.
    ''' </summary>
    Shared nElem As Integer = 0
    Public bBorde1 As Boolean = False
    Dim bBordeChg As Boolean = False
    Public formula As String = ""
    Public formato As String
    Public value As String
    Dim SEG As Integer = -20   ' NumSegmentos
    Dim bSelected1 As Boolean = False
    Public fnt As Font
    Public zOrder As String = "2"
    Public align As String = "center"
    Public valign As String = "vcenter"
    Public bPinta As Boolean = False
    Public nCuenta As Integer = 0
    Dim ts As TimeSpan
    Dim bgColor As Color = Color.White
    Dim str1 As String
    Public ID As Long

    ''' <summary>
    ''' Time of the last bSelected assignment, used to ignore a deselect that comes within 0.2 s.
    ''' </summary>
    Dim ts_selected As New TimeSpan(0)

    Sub New(f1 As C_Panel, txt As String, fnt As Font)
        Me.Size = New Size(100, 25)
        Me.BackColor = Color.FromKnownColor(KnownColor.White)

        Str = txt
        Me.fnt = C_Font.copyFont(fnt)
        iElem1 = nElem
        Me.Name = "lbl" + iElem1.ToString
        nElem += 1
        Me.f1 = f1

        ' IDs are clock ticks. If two labels share one, getLabelByID returns the first in the
        ' list.
        ID = Now.Ticks

    End Sub

    ''' <summary>
    ''' On OK or Yes, the new text is stored and shown, and a state labelled "Edit label" is
    ''' recorded.
    ''' </summary>
    Sub EditarEtiquta()
        Dim f As New dlg_textbox
        f.txt = Str
        Select Case f.ShowDialog
            Case DialogResult.OK, DialogResult.Yes
                Str = f.txt
                Me.Text = Str
                Windipoles.state(Windipoles.curCirc).guardaEstado("Edit label", False)
        End Select
        Exit Sub    '_____________________________________________________
    End Sub
    
    Property Str As String
        Get
            Return str1
        End Get
        Set(value As String)
            str1 = value
        End Set
    End Property

    Sub DblClick()
        EditarEtiquta()
    End Sub

    ''' <summary>
    ''' A label with empty text gives "", so it produces no record. The field order must match the
    ''' indices Parse reads, 0 to 14.
    ''' </summary>
    Function aStr() As String
        If Str.Length = 0 Then
            Return ""
        End If
        Dim vStr() As String = {Me.Name,
                    Str,
                    Me.Location.X.ToString(),
                    Me.Location.Y.ToString(),
                    Me.ForeColor.ToArgb.ToString,
                    Me.Tag,
                    C_Font.aStrFont(fnt),
                    formula,
                    formato,
                    value,
                    align,
                    valign,
                    Me.BackColor.ToArgb.ToString,
                    zOrder.ToString,
                    ID.ToString
                            }
        If formula.Length <> 0 Then
        End If
        Return Join(vStr, "@:@@")
    End Function

    ''' <summary>
    ''' Fields 0–8 are required. Each later field is read only if present, so shorter records keep
    ''' the defaults (align "center", valign "vcenter", zOrder "2").
    ''' </summary>
    Shared Function Parse(f1 As C_Panel, txt As String) As C_Label
        Dim vStr() As String = Strings.Split(txt, "@:@@")
        Dim lbl = New C_Label(f1, vStr(1), C_Font.Parse(vStr(6)))
        lbl.Name = vStr(0)
        lbl.Str = vStr(1)
        lbl.Location = New Point(Integer.Parse(vStr(2)), Integer.Parse(vStr(3)))
        lbl.ForeColor = Color.FromArgb(Integer.Parse(vStr(4)))
        lbl.Tag = vStr(5)
        lbl.formula = vStr(7)
        lbl.formato = vStr(8)
        If vStr.Length > 9 Then
            lbl.value = vStr(9)
            If vStr.Length > 10 Then
                lbl.align = vStr(10)
                If vStr.Length > 11 Then
                    lbl.valign = vStr(11)
                    If vStr.Length > 12 Then
                        lbl.bgColor = Color.FromArgb(Integer.Parse(vStr(12)))
                        lbl.BackColor = lbl.bgColor
                        If vStr.Length > 13 Then
                            ' zOrder is a String, so the text goes through Integer and back: "02"
                            ' is stored as "2".
                            lbl.zOrder = Integer.Parse(vStr(13))
                            If vStr.Length > 14 Then
                                lbl.ID = Long.Parse(vStr(14))
                                If vStr.Length > 15 Then

                                End If
                            End If

                        End If

                    End If

                End If
            End If
        End If

        ' Replaces the copy made by the constructor with the parsed font object itself.
        lbl.fnt = C_Font.Parse(vStr(6))
        lbl.entrarEnZonaVisible()
        Return lbl

    End Function

    ''' <summary>
    ''' A False set within 0.2 s of the previous set is dropped and the timestamp reset to zero, so
    ''' the next False goes through. Example: select at t=0 and deselect at t=0.1 s; the label stays
    ''' selected.
    ''' </summary>
    Property bSelected As Boolean
        Get
            Return bSelected1
        End Get
        Set(value As Boolean)
            If value = False Then
                Dim ts2 As TimeSpan
                ts2 = New TimeSpan(Now.Ticks - ts_selected.Ticks)
                If ts2.TotalSeconds <> 0.0 AndAlso ts2.TotalSeconds < 0.2 Then
                    ts_selected = New TimeSpan(0)
                    Return
                End If
            End If
            ts_selected = New TimeSpan(Now.Ticks)
            bSelected1 = value
        End Set
    End Property

    ''' <summary>
    ''' Linear search of the current circuit's labels; returns Nothing when no ID matches.
    ''' </summary>
    Shared Function getLabelByID(ID As Long) As C_Label
        For i = 0 To Windipoles.vLb(Windipoles.curCirc).Length - 1
            If ID = Windipoles.vLb(Windipoles.curCirc)(i).ID Then
                Return Windipoles.vLb(Windipoles.curCirc)(i)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' First resizes the control to the measured text plus 6 px. It then draws into an offscreen
    ''' bitmap and copies it to gr at Location, so gr must use the parent surface's coordinates.
    ''' Example: text measured 53.4 wide gives Width 59.
    ''' </summary>
    Public Sub pinta(gr As Graphics)
        Dim stringFormat As New System.Drawing.StringFormat()
        stringFormat.Alignment = sd.StringAlignment.Center

        Dim tempMap As New System.Drawing.Bitmap(Me.Width, Me.Height)
        Dim tempMapGraphics As Graphics = Graphics.FromImage(tempMap)
        Dim sz As SizeF

        sz = tempMapGraphics.MeasureString(Str, fnt)
        tempMapGraphics.Dispose()
        tempMap.Dispose()

        Me.Width = sz.Width + 6
        Me.Height = sz.Height + 6

        Dim map As New System.Drawing.Bitmap(Me.Width, Me.Height)
        Dim mapGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(map)
        mapGraphics.Clear(Color.FromKnownColor(KnownColor.White))

        ' A selected label gets a red 1-px frame on white instead of its BackColor fill.
        If (bSelected) Then
            mapGraphics.DrawRectangle(Pens.Red, New sd.Rectangle(0, 0, map.Width - 1, map.Height - 1))
        Else
            Using bgBrush As New sd.SolidBrush(Me.BackColor)
                mapGraphics.FillRectangle(bgBrush, New sd.Rectangle(0, 0, map.Width - 1, map.Height - 1))
            End Using
        End If
        Dim mySolidBrush As New System.Drawing.SolidBrush(Me.ForeColor)
        ' With Center alignment, the x of Width / 2 centres the text horizontally; its top is at y
        ' 0.
        mapGraphics.DrawString(Str, fnt, mySolidBrush, Me.Width / 2, 0, stringFormat)
        gr.DrawImage(map, Me.Location)
        mapGraphics.Dispose()
        map.Dispose()
        mySolidBrush.Dispose()
        stringFormat.Dispose()
        Exit Sub  '*******************************************************
    End Sub

    ''' <summary>
    ''' ClientRectangle shifted by Location, so it is in the same coordinates as the other labels'
    ''' rectangles.
    ''' </summary>
    ReadOnly Property cliRct As Rectangle
        Get
            'return the true rectangle
            Dim rt As New Rectangle(Location.X + ClientRectangle.X, Location.Y + ClientRectangle.Y, ClientRectangle.Width, ClientRectangle.Height)
            Return rt
        End Get
    End Property

    Shared Function enRect(pt As Point) As Integer
        Dim cc = Windipoles.curCirc
        If Windipoles.vLb(cc) Is Nothing Then Return -1


        ' Adds the scroll offset so a view point compares against label locations. The result is
        ' the index of the first label containing it, or -1.
        pt = pt + New Point(Windipoles.scroll.X, Windipoles.scroll.Y)
        For i = 0 To Windipoles.vLb(cc).Length - 1
            If Windipoles.vLb(cc)(i) Is Nothing Then Continue For
            If Windipoles.vLb(cc)(i).cliRct.Contains(pt) Then
                Return i
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Shifts later entries down one place and shrinks the array by one; needs a non-empty array
    ''' and 0 ≤ i &lt; Length.
    ''' </summary>
    Shared Sub remove(ByRef vFr As C_Resonance_Panel(), i As Integer)
        For j = i To vFr.Length - 2
            vFr(j) = vFr(j + 1)
        Next
        ReDim Preserve vFr(vFr.Length - 2)
    End Sub

    Public Function rctContienePt(ByVal pt As System.Drawing.Point) As Boolean
        Dim rct = New System.Drawing.Rectangle(Me.Location, Me.Size)
        ' Inclusive on all edges, unlike Rectangle.Contains, which excludes the right and bottom
        ' edges.
        If rct.X <= pt.X AndAlso pt.X <= rct.X + rct.Width AndAlso rct.Y <= pt.Y AndAlso pt.Y <= rct.Y + rct.Height Then

            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when either rectangle contains a corner of the other. Two rectangles crossing
    ''' like a plus sign, with no corner inside the other, give False.
    ''' </summary>
    Public Function rctContieneRct(ByVal rct As System.Drawing.Rectangle) As Boolean
        Dim rctEti = New System.Drawing.Rectangle(Me.Location.X, Me.Location.Y, Me.Width, Me.Height)

        If rctEti.Contains(rct.Location) Then
            Return True
        ElseIf rctEti.Contains(New Point(CInt(rct.Location.X + rct.Width), rct.Location.Y)) Then
            Return True
        ElseIf rctEti.Contains(New Point(CInt(rct.Location.X), rct.Location.Y + rct.Height)) Then
            Return True
        ElseIf rctEti.Contains(New Point(CInt(rct.Location.X + rct.Width), rct.Location.Y + rct.Height)) Then
            Return True

        ElseIf rct.Contains(rctEti.Location) Then
            Return True
        ElseIf rct.Contains(New Point(CInt(rctEti.Location.X + rctEti.Width), rctEti.Location.Y)) Then
            Return True
        ElseIf rct.Contains(New Point(CInt(rctEti.Location.X), rctEti.Location.Y + Me.Height)) Then
            Return True
        ElseIf rct.Contains(New Point(CInt(rctEti.Location.X + rctEti.Width), rctEti.Location.Y + Me.Height)) Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Goes through the bSelected setter, so the 0.2 s rule can keep a label that was just
    ''' selected.
    ''' </summary>
    Shared Sub deselectAll()
        If Windipoles.vLb IsNot Nothing AndAlso Windipoles.curCirc < Windipoles.vLb.Length Then
            If Windipoles.vLb(Windipoles.curCirc) Is Nothing Then Exit Sub
            For i = 0 To Windipoles.vLb(Windipoles.curCirc).Length - 1
                If Windipoles.vLb(Windipoles.curCirc)(i) IsNot Nothing Then
                    Windipoles.vLb(Windipoles.curCirc)(i).bSelected = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Any overlap selects. Labels already selected stay selected.
    ''' </summary>
    Shared Sub selectRectangle(rct As Rectangle)
        For i = 0 To Windipoles.vLb(Windipoles.curCirc).Length - 1
            Dim lbl = Windipoles.vLb(Windipoles.curCirc)(i)
            Dim rct2 = New Rectangle(lbl.Location, lbl.Size)
            If rct2.IntersectsWith(rct) Then
                lbl.bSelected = True
            End If
            lbl = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Selects only labels lying wholly inside rct; others keep their state.
    ''' </summary>
    Shared Sub selectInsideRectangle(rct As Rectangle)
        For i = 0 To Windipoles.vLb(Windipoles.curCirc).Length - 1
            Dim lbl = Windipoles.vLb(Windipoles.curCirc)(i)
            Dim rct2 = New Rectangle(lbl.Location, lbl.Size)
            If rct.Contains(rct2) Then
                lbl.bSelected = True
            End If
            lbl = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Returns the selected labels in list order, growing the result by one slot per match.
    ''' </summary>
    Public Shared Function vSelected(vLb As C_Label()) As C_Label()
        Dim vSel As C_Label() = {}
        For i = 0 To vLb.Length - 1
            If vLb(i).bSelected Then
                ReDim Preserve vSel(vSel.Length)
                vSel(vSel.Length - 1) = vLb(i)
            End If
        Next
        Return vSel
    End Function

    ''' <summary>
    ''' A negative coordinate is replaced by a random value from 0 to 15, rounded to an integer by
    ''' the Point conversion.
    ''' </summary>
    Sub entrarEnZonaVisible()
        If Me.Location.X < 0 Then
            Dim rnd As New System.Random
            Me.Location = New Point(rnd.NextDouble * 15, Me.Location.Y)
        End If
        If Me.Location.Y < 0 Then
            Dim rnd As New System.Random
            Me.Location = New Point(Me.Location.X, rnd.NextDouble * 15)
        End If
    End Sub

    ''' <summary>
    ''' On OK or Yes, stores the chosen font, records a state labelled "Label's font" and redraws
    ''' through Windipoles.DSP.
    ''' </summary>
    Public Sub setFont()
        Dim dlg As New FontDialog
        Select Case dlg.ShowDialog()
            Case DialogResult.OK, DialogResult.Yes
                fnt = dlg.Font
                Windipoles.state(Windipoles.curCirc).guardaEstado("Label's font", False)
                Windipoles.DSP()
        End Select
        Exit Sub '****************************************************
    End Sub
End Class
End Namespace
