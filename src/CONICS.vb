' Recognises a real, second-degree Polynomial in two variables as a conic and describes the curve
' it draws. Conic.tryParseConic reads the terms into the general form a x² + 2h xy + b y² + 2f x +
' 2g y + c = 0, flips every sign when a is negative, and picks a type by comparing h² with a·b. It
' then passes the same Conic to circle, ellipse or Parabola, whose tryParse method writes the
' figure it builds into circle1, ellipse1 or parabola1. ToString and ToStringInfo read whichever
' of those fields matches tipo, so they give text only after a successful parse. A hyperbola is
' classified but gets no figure object.
Imports WinDipoles.Complex
Imports WinDipoles.Polynomial
Imports System.Text
Namespace WinDipoles
Public Class Conic
#Region "Data"
    ''' <summary>
    ''' The coefficients of a x² + 2h xy + b y² + 2f x + 2g y + c = 0. h, f and g hold half the
    ''' written coefficient, f goes with the first variable and g with the second.
    ''' </summary>
    Public a, h, b, g, f, c As Double
    ''' <summary>
    ''' Set by tryParseConic from comparing h² with a·b. circle.tryParseCircle sets it to err when
    ''' it fails.
    ''' </summary>
    Public tipo As conicType
    Public circle1 As circle
    Public ellipse1 As ellipse
    Public parabola1 As Parabola
    Public pA As Polynomial
    ''' <summary>
    ''' The first and second variable names of pA, copied into each figure for its equation text.
    ''' </summary>
    Public sX, sY As String
#End Region
    ''' <summary>
    ''' Returns True when pA is accepted as a conic. pA must have exactly two variables, no
    ''' PolyResto, at most six terms and degree 2, and no coefficient may have an imaginary part. A
    ''' term of any other shape, a thrown exception or an unclassifiable set of coefficients sets
    ''' result to Nothing and returns False.
    ''' </summary>
    Shared Function tryParseConic(ByVal pA As Polynomial, ByRef result As Conic) As Boolean
        Try
            Dim _exp(pA.var.Length - 1) As Integer
            Dim ieqGrado, j As Integer
            ' opDegree receives a buffer with one slot per variable, and its return value is the
            ' total degree tested below.
            ieqGrado = pA.opDegree(Nothing, pA.var, _exp, False, -1, Nothing)
            If pA.var.Length = 2 AndAlso pA.PolyResto Is Nothing AndAlso pA.cf.Length <= 6 Then
                If ieqGrado = 2 Then
                    For j = 0 To pA.cf.Length - 1
                        ' A single complex coefficient rejects the polynomial before result is
                        ' created.
                        If Not pA.cf(j).pIm.esCero Then
                            GoTo cleanup
                        End If
                    Next
                    result = New Conic
                    result.pA = pA
                    result.sX = pA.var(0)
                    result.sY = pA.var(1)
                    ' Each term is placed by its exponent pair, and a missing second exponent
                    ' counts as 0. For 3xy the pair is (1,1), so h = 1.5.
                    For j = 0 To pA.exp.Length - 1
                        Dim exp1, exp2 As Integer
                        exp1 = 0
                        exp2 = 0
                        If pA.exp(j).Length >= 1 Then
                            exp1 = pA.exp(j)(0)
                            If pA.exp(j).Length = 2 Then
                                exp2 = pA.exp(j)(1)
                            End If
                        End If
                        If exp1 = 2 AndAlso exp2 = 0 Then
                            result.a = pA.cf(j).pRe.aDouble
                        ElseIf exp1 = 1 AndAlso exp2 = 1 Then
                            result.h = pA.cf(j).pRe.aDouble / 2
                        ElseIf exp1 = 0 AndAlso exp2 = 2 Then
                            result.b = pA.cf(j).pRe.aDouble
                        ElseIf exp1 = 1 AndAlso exp2 = 0 Then
                            result.f = pA.cf(j).pRe.aDouble / 2
                        ElseIf exp1 = 0 AndAlso exp2 = 1 Then
                            result.g = pA.cf(j).pRe.aDouble / 2
                        ElseIf exp1 = 0 AndAlso exp2 = 0 Then
                            result.c = pA.cf(j).pRe.aDouble
                        Else
                            ' Any other exponent pair, such as the one for x²y, means the
                            ' polynomial is not a conic.
                            result = Nothing
                            GoTo cleanup
                        End If
                    Next
                    If result.a < 0 Then ' making a>0
                        ' Negating every coefficient describes the same curve. The flip happens
                        ' only when a < 0, so when a is zero b keeps its sign.
                        result.a *= -1
                        result.h *= -1
                        result.b *= -1
                        result.f *= -1
                        result.g *= -1
                        result.c *= -1
                        pA = -pA
                    End If
                    ' The circle test runs first, so a = b with h = 0 never reaches the ellipse
                    ' branch. For 4x² + 9y², h² = 0 < 36, which gives an ellipse. x² − 4y gives 0
                    ' = 0, a parabola, and x² − y² gives 0 > −1, a hyperbola. The final Else is
                    ' reached only when a comparison involves NaN.
                    If result.a = result.b AndAlso result.h = 0 Then
                        result.tipo = conicType.circle
                    ElseIf result.h * result.h < result.a * result.b Then
                        result.tipo = conicType.ellipse
                    ElseIf result.h * result.h = result.a * result.b Then
                        result.tipo = conicType.parabola
                    ElseIf result.h * result.h > result.a * result.b Then
                        result.tipo = conicType.hyperbola
                    Else
                        result = Nothing
                        GoTo cleanup
                    End If
                End If
            End If
        Catch ex As Exception
            result = Nothing
        End Try
cleanup:
        ' Reached both by falling through and by the GoTo jumps, and a Nothing result means the
        ' input was rejected.
        If result Is Nothing Then
            Return False
        End If
        Try
            ' Each figure parser fills its own field on the same Conic. A hyperbola falls through
            ' to the final Return True with no figure built.
            If result.tipo = conicType.circle Then
                If circle.tryParseCircle(result) Then
                    Return True
                End If
                Return False
            End If
            If result.tipo = conicType.ellipse Then
                If ellipse.tryParseEllipse(result) Then
                    Return True
                End If
                Return False
            End If
            If result.tipo = conicType.parabola Then
                If Parabola.tryParseParabola(result) Then
                    Return True
                End If
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Only a circle gives equation text. Every other type, and any exception, gives an empty
    ''' string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = ""
        Try
            Select Case tipo
                Case conicType.circle : s = circle1.ToString
                Case Else
            End Select
        Catch ex As Exception
        End Try
        Return s
    End Function
    ''' <summary>
    ''' Delegates to the matching figure. A hyperbola gives an empty string, and so does an
    ''' exception such as one from a figure field that was never filled.
    ''' </summary>
    Public Function ToStringInfo() As String
        Dim s As String = ""
        Try
            Select Case tipo
                Case conicType.circle
                    s = circle1.toStringInfo
                Case conicType.ellipse
                    s = ellipse1.toStringInfo
                Case conicType.parabola
                    s = parabola1.toStringInfo
            End Select
        Catch ex As Exception
        End Try
        Return s
    End Function
End Class
''' <summary>
''' Centre and radius form of a conic already classified as a circle, so a equals b and h is 0.
''' </summary>
Public Class circle
#Region "data"
    Private Radius As Double
    Private center As PointF
    ''' <summary>
    ''' Centre x, centre y and radius as Complex values, used for all text output.
    ''' </summary>
    Private cjoA, cjoB, cjoR As Complex
    Public sX, sY As String
#End Region
    ''' <summary>
    ''' Fills cnc.circle1 from the coefficients. Any exception changes the Conic's tipo to err,
    ''' which this method turns into a False return.
    ''' </summary>
    Shared Function tryParseCircle(ByRef cnc As Conic) As Boolean
        Try
            cnc.circle1 = New circle
            With cnc.circle1
                ' center and the radius take the exact centre. For x^2+y^2-4x+6y-12=0, f=-2 and g=3, so the centre is
                ' (2,-3) and the radius is sqrt(4+9+12)=5.
                Dim cx As Double = -cnc.f / cnc.a
                Dim cy As Double = -cnc.g / cnc.a
                ' center is single precision and only drives the sign choices in ToString, while
                ' the printed numbers come from the Double-based Complex values.
                .center = New PointF(CSng(cx), CSng(cy))
                ' Math.Sqrt returns NaN for a negative argument, so x² + y² + 1 = 0 gives a NaN
                ' radius rather than an exception, and the method still returns True.
                .Radius = Math.Sqrt(cx * cx + cy * cy - cnc.c / cnc.a)
                .cjoA = New Complex(cx)
                .cjoB = New Complex(cy)
                .cjoR = New Complex(.Radius)
                .sX = cnc.sX
                .sY = cnc.sY
            End With
        Catch ex As Exception
            ' A failure is recorded here.
            cnc.tipo = conicType.err
        End Try
        If cnc.tipo = conicType.err Then
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Writes (x − cx)² + (y − cy)² = r², where a negative coordinate is printed as "+" with its
    ''' magnitude and a zero coordinate drops the parentheses. For centre (2, −3) and radius 5 the
    ''' result follows the pattern (x - 2)^2 + (y + 3)^2 = 25. On an exception the text built so far
    ''' is returned.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = ""
        Try
            If center.X = 0 Then
                s = " " & sX & "^2 "
            ElseIf center.X > 0 Then
                s = " (" & sX & " - " & cjoA.ToString & ")^2 "
            Else
                s = " (" & sX & " + " & (-cjoA).ToString & ")^2 "
            End If
            If center.Y = 0 Then
                s &= " + " & sY & "^2 "
            ElseIf center.Y > 0 Then
                s &= " + (" & sY & " - " & cjoB.ToString & ")^2 "
            Else
                s &= " + (" & sY & " + " & (-cjoB).ToString & ")^2 "
            End If
            s &= " = " & (cjoR * cjoR).ToString
        Catch ex As Exception
        End Try
        Return s
    End Function
    ''' <summary>
    ''' Lists the equation, radius, centre, circumference 2πr and area πr², one per line. For r = 5
    ''' the last two are about 31.4159 and 78.5398. The letters L and S are wrapped in HTML font
    ''' tags inside otherwise plain lines.
    ''' </summary>
    Public Function toStringInfo() As String
        Dim s As New StringBuilder(200)
        Try
            s.Append("Conic figure: circumference" & vbNewLine)
            s.Append("----------------" & vbNewLine)
            s.Append("Equation: " & ToString() & vbNewLine)
            s.Append("Radius = " & cjoR.ToString & vbNewLine)
            s.Append("Center at point: ( " & cjoA.ToString & ", " & cjoB.ToString & ")" & vbNewLine)
            Dim c As New Complex(2 * Math.PI * Radius)
            s.Append("<font color=""red""><b>L</b></font>ength = 2*pi*Radius = " & c.ToString & vbNewLine)
            Dim sup As New Complex(Math.PI * Radius * Radius)
            s.Append("Circle <font color=""red""><b>S</b></font>urface= pi * R^2 = " & sup.ToString & vbNewLine)
            s.Append("----------------" & vbNewLine)
        Catch ex As Exception
        End Try
        Return s.ToString
    End Function
End Class
''' <summary>
''' Ellipse moved to centre (h, k) and turned by alpha radians, with a and b the semi-axes along the
''' turned axes.
''' </summary>
Public Class ellipse
#Region "data"
    Private a, b, h, k, eccentricity, distFocal, alpha As Double
    Private cjoA, cjoB, cjoH, cjoK, cjoEccentricity, cjoDistFocal As Complex
    Private center As Point
    Public sX, sY As String
#End Region
    ''' <summary>
    ''' Fills cnc.ellipse1 and returns False on an exception, which leaves ellipse1 partly filled.
    ''' dt is positive for a conic classified as an ellipse, so the Cramer's-rule division for the
    ''' centre is defined.
    ''' </summary>
    Shared Function tryParseEllipse(ByRef cnc As Conic) As Boolean
        Try
            With cnc
                .ellipse1 = New ellipse
                With .ellipse1
                    ' The centre solves a*h + cnc.h*k = -f and cnc.h*h + b*k = -g. The axes are turned
                    ' by alpha, which clears the cross term; with no cross term alpha is 0.
                    Dim dt As Double = cnc.a * cnc.b - cnc.h * cnc.h
                    .h = (cnc.h * cnc.g - cnc.b * cnc.f) / dt
                    .k = (cnc.h * cnc.f - cnc.a * cnc.g) / dt
                    ' When a equals b and the cross term is not zero, 2h/0 is plus or minus
                    ' infinity in Double arithmetic, so Atan returns ±π/2 and alpha is ±π/4 with
                    ' no exception.
                    .alpha = Math.Atan(2 * cnc.h / (cnc.a - cnc.b)) / 2
                    ' aX is the x² coefficient after turning by alpha. Because a + b does not
                    ' change under rotation, a + b − aX is the y² coefficient used for the second
                    ' semi-axis.
                    Dim aX As Double = cnc.a * Math.Cos(.alpha) ^ 2 + cnc.h * Math.Sin(2 * .alpha) + cnc.b * Math.Sin(.alpha) ^ 2
                    ' c0 is the value of the quadratic at the centre, where the linear terms
                    ' vanish, so it is the constant once the origin moves there.
                    Dim c0 As Double = cnc.c + cnc.f * .h + cnc.g * .k
                    ' For 4x^2+9y^2-16x+18y-11=0: h=2, k=-1, c0=-36, so a = sqrt(36/4) = 3 and
                    ' b = sqrt(36/9) = 2, giving eccentricity sqrt(1-4/9) ≈ 0.745.
                    .a = Math.Sqrt(-c0 / aX)
                    ' A positive c0, as in 4x² + 9y² + 1 = 0, makes both roots NaN rather than
                    ' throwing, so the method still returns True.
                    .b = Math.Sqrt(-c0 / (cnc.a + cnc.b - aX))
                    .cjoA = New Complex(.a)
                    .cjoB = New Complex(.b)
                    .cjoH = New Complex(.h)
                    .cjoK = New Complex(.k)
                    ' The smaller semi-axis is always divided by the larger, so the eccentricity
                    ' stays between 0 and 1 whichever axis is major.
                    If .a > .b Then
                        .eccentricity = Math.Sqrt(1 - Math.Pow(.b / .a, 2))
                    Else
                        .eccentricity = Math.Sqrt(1 - Math.Pow(.a / .b, 2))
                    End If
                    .cjoEccentricity = New Complex(.eccentricity)
                    ' center holds h and k rounded.
                    .center = New Point(CInt(.h), CInt(.k))
                    ' The focal distance is sqrt(|a² − b²|). For semi-axes 3 and 2 it is sqrt 5 ≈
                    ' 2.236.
                    .distFocal = Math.Sqrt(Math.Abs(.a * .a - .b * .b))
                    .cjoDistFocal = New Complex(.distFocal)
                    .sX = cnc.sX
                    .sY = cnc.sY
                End With
            End With
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Writes (x − h)²/a² + (y − k)²/b² = 1, so the 4x² + 9y² − 16x + 18y − 11 example gives (x -
    ''' 2)^2 / 9 + (y + 1)^2 / 4 = 1. The rotation is not part of this text. Exceptions are rethrown
    ''' here, and toStringInfo catches them.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = ""
        Try
            If h = 0 Then
                s = " " & sX & "^2 "
            ElseIf h > 0 Then
                s = " (" & sX & " - " & cjoH.ToString & ")^2 "
            Else
                s = " (" & sX & " + " & (-cjoH).ToString & ")^2 "
            End If
            s &= " / " & (cjoA * cjoA).ToString
            If k = 0 Then
                s &= " + " & sY & "^2 "
            ElseIf k > 0 Then
                s &= " + (" & sY & " - " & cjoK.ToString & ")^2 "
            Else
                s &= " + (" & sY & " + " & (-cjoK).ToString & ")^2 "
            End If
            s &= " / " & (cjoB * cjoB).ToString & " = 1"
        Catch ex As Exception
            Throw ex
        End Try
        Return s
    End Function
    Public Function toStringInfo() As String
        Dim s As New StringBuilder(200)
        Try
            s.Append("Conic figure: ellipse" & vbNewLine)

            s.Append("----------------" & vbNewLine)
            s.Append("Equation: " & ToString() & vbNewLine)
            ' The printed values are the semi-axis lengths, ordered so that the larger one is
            ' labelled major.
            If a > b Then
                s.Append("Major axis = " & cjoA.ToString & vbNewLine)
                s.Append("Minor axis = " & cjoB.ToString & vbNewLine)
            Else
                s.Append("Major axis = " & cjoB.ToString & vbNewLine)
                s.Append("Minor axis = " & cjoA.ToString & vbNewLine)
            End If
            s.Append("Center at point: ( " & cjoH.ToString & ", " & cjoK.ToString & ")" & vbNewLine)
            ' Shown only when a cross term made alpha nonzero.
            If alpha <> 0 Then s.Append("Rotation: " & (New Complex(alpha)).ToString & " radians" & vbNewLine)
            s.Append("Linear eccentricity = " & cjoDistFocal.ToString & vbNewLine)
            s.Append("Eccentricity = " & cjoEccentricity.ToString & vbNewLine)
        Catch ex As Exception
        End Try
        Return s.ToString
    End Function
End Class
''' <summary>
''' Parabola described by a rotation alpha, a parameter p and a vertex (x0, y0) in the turned frame.
''' cnc keeps the source Conic for the equation text and the variable names.
''' </summary>
Public Class Parabola
#Region " data "
    Private alpha, p, x0, y0, directriz As Double
    Private cnc As Conic
    Private cjoX0, cjoY0, cjoAlpha, cjoP, cjoDirectriz As Complex
#End Region
    ''' <summary>
    ''' Assigns cnc.parabola1 only after every value is computed, so a failure leaves that field
    ''' unchanged. Returns False when h² differs from a·b or an exception occurs.
    ''' </summary>
    Shared Function tryParseParabola(ByRef cnc As Conic) As Boolean
        Dim pbla As New Parabola
        Try
            ' The same test as the classification: h is half the cross coefficient, so h*h = a*b.
            If cnc.h * cnc.h <> cnc.a * cnc.b Then Return False
            Dim sc As Double = cnc.a + cnc.b
            With pbla
                .cnc = cnc
                ' The coefficients are divided by a + b, so the argument of Asin lies within 0
                ' to 1.
                .alpha = Math.Asin(Math.Sqrt(cnc.a / sc)) - Math.PI / 2
                ' A positive cross term turns the axis the other way.
                If cnc.h > 0 Then .alpha = -.alpha
                ' For x² − 4y + 8 = 0, a = 1, b = 0, g = −2, c = 8 and sc = 1, so alpha = asin(1)
                ' − π/2 = 0 and y0 = 0. Then p = (0 − (−2)·1)/1 = 2, x0 = (0 − 8)·0.5/2 = −2 and
                ' directriz = 2 − 1 = 1. This matches x² = 4(y − 2), with vertex (0, 2) and
                ' directrix y = 1.
                .y0 = (cnc.f / sc + cnc.g / sc * Math.Tan(.alpha)) / (Math.Cos(.alpha) + Math.Sin(.alpha) * Math.Tan(.alpha))
                .p = (cnc.f * Math.Sin(.alpha) - cnc.g * Math.Cos(.alpha)) / sc
                .x0 = (.y0 * .y0 - cnc.c / sc) * 0.5 / .p
                .directriz = -.x0 - .p / 2
                .cjoAlpha = New Complex(.alpha)
                .cjoDirectriz = New Complex(.directriz)
                ' The vertex coordinates shown are the negated x0 and y0, and cjoP drops the sign
                ' of p.
                .cjoP = New Complex(Math.Abs(.p))
                .cjoX0 = New Complex(-.x0)
                .cjoY0 = New Complex(-.y0)
            End With
            cnc.parabola1 = pbla
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Prints the source polynomial followed by "= 0" instead of a derived form. An exception gives
    ''' an empty string.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s As String = ""
        Try
            With cnc
                s = cnc.pA.toStrPoly(Nothing) & " = 0"
            End With
        Catch ex As Exception
        End Try
        Return s
    End Function
    Public Function toStringInfo() As String
        Dim s As New StringBuilder(200)
        Try
            s.Append("Conic figure: parabola" & vbNewLine)
            s.Append("----------------" & vbNewLine)
            s.Append("Equation: " & ToString() & vbNewLine)
            ' The vertex line depends on the variable order. With y first and x second it prints
            ' the pair (cjoX0, cjoY0). Otherwise it names the variables and pairs the first with
            ' cjoY0, so x² − 4y + 8 = 0 prints 0 for x and 2 for y.
            If LCase(cnc.pA.var(0)) = "y" AndAlso LCase(cnc.pA.var(1)) = "x" Then
                s.Append("Vertex at point: ( " & cjoX0.ToString & ", " & cjoY0.ToString & ")" & vbNewLine)
            Else
                s.Append("Vertex at point: " & cnc.pA.var(0) & " = " & cjoY0.ToString & ", " & cnc.pA.var(1) & " = " & cjoX0.ToString & vbNewLine)
            End If
            ' Given as an equation in the second variable, which for the example reads y = 1.
            s.Append("Directrix: " & cnc.pA.var(1) & " = " & cjoDirectriz.ToString & vbNewLine)
            ' Printed even when alpha is 0.
            s.Append("Rotation: " & cjoAlpha.ToString & " radians" & vbNewLine)
            s.Append("distance(Focus,Directrix) = " & cjoP.ToString & vbNewLine)
        Catch ex As Exception
        End Try
        Return s.ToString
    End Function
End Class
End Namespace
