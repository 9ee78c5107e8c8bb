Namespace WinDipoles
''' <summary>
''' Complex number of the later math classes (Polynomial coefficients, Chebyshev II poles and zeros,
''' the L-match check). Operations return new instances and leave their arguments alone.
''' </summary>
Public Class Complex
    Public Real As Double
    Public Imaginary As Double
    ''' <summary>
    ''' ReadOnly fixes only the reference; the fields of these shared instances stay writable, and a
    ''' write is seen by every user.
    ''' </summary>
    Public Shared ReadOnly i As New Complex(0.0, 1.0)
    Public Shared ReadOnly one As New Complex(1.0)
    Public Sub New(re As Double)
        Real = re
    End Sub
    Public Sub New(re As Double, im As Double)
        Real = re : Imaginary = im
    End Sub
    Public Sub New(c As Complex)
        Real = c.Real : Imaginary = c.Imaginary
    End Sub
    ''' <summary>
    ''' Lets a Double stand wherever a Complex is expected, so 2 * z runs as New Complex(2) * z.
    ''' </summary>
    Public Shared Widening Operator CType(d As Double) As Complex
        Return New Complex(d)
    End Operator
    Public Shared Operator +(a As Complex, b As Complex) As Complex
        Return New Complex(a.Real + b.Real, a.Imaginary + b.Imaginary)
    End Operator
    Public Shared Operator -(a As Complex, b As Complex) As Complex
        Return New Complex(a.Real - b.Real, a.Imaginary - b.Imaginary)
    End Operator
    Public Shared Operator -(a As Complex) As Complex
        Return New Complex(-a.Real, -a.Imaginary)
    End Operator
    Public Shared Operator *(a As Complex, b As Complex) As Complex
        ' (a+bi)(c+di) = (ac-bd) + (ad+bc)i; for example (1+2i)(3+4i) gives -5+10i.
        Return New Complex(a.Real * b.Real - a.Imaginary * b.Imaginary, a.Real * b.Imaginary + a.Imaginary * b.Real)
    End Operator
    Public Shared Operator /(a As Complex, b As Complex) As Complex
        ' d is |b|²; with b = 0 it is 0 and the Double divisions give infinite or NaN parts
        ' instead of an exception.
        Dim d As Double = b.Real * b.Real + b.Imaginary * b.Imaginary
        ' Numerator times the conjugate of b over |b|², e.g. (1+2i)/(3+4i): d = 25, real (3+8)/25
        ' = 0.44, imaginary (6-4)/25 = 0.08.
        Return New Complex((a.Real * b.Real + a.Imaginary * b.Imaginary) / d, (a.Imaginary * b.Real - a.Real * b.Imaginary) / d)
    End Operator
    ' The functions go through System.Numerics.Complex, whose principal branches they keep.
    Private Shared Function nc(a As Complex) As System.Numerics.Complex
        Return New System.Numerics.Complex(a.Real, a.Imaginary)
    End Function
    Private Shared Function fromNc(z As System.Numerics.Complex) As Complex
        Return New Complex(z.Real, z.Imaginary)
    End Function
    ''' <summary>asinh(z) = ln(z + √(z²+1)); asinh(1) = 0.8814.</summary>
    Public Shared Function opASinH(a As Complex) As Complex
        Dim z As System.Numerics.Complex = nc(a)
        ' The 1 widens to System.Numerics.Complex; for z = i, z²+1 = 0, the root is 0 and Log(i)
        ' gives iπ/2.
        Return fromNc(System.Numerics.Complex.Log(z + System.Numerics.Complex.Sqrt(z * z + 1)))
    End Function
    ''' <summary>
    ''' This and the next three wrap the System.Numerics.Complex function of the same name.
    ''' </summary>
    Public Shared Function opSinH(a As Complex) As Complex
        Return fromNc(System.Numerics.Complex.Sinh(nc(a)))
    End Function
    Public Shared Function opCosH(a As Complex) As Complex
        Return fromNc(System.Numerics.Complex.Cosh(nc(a)))
    End Function
    Public Shared Function opSin(a As Complex) As Complex
        Return fromNc(System.Numerics.Complex.Sin(nc(a)))
    End Function
    Public Shared Function opCos(a As Complex) As Complex
        Return fromNc(System.Numerics.Complex.Cos(nc(a)))
    End Function
End Class
End Namespace
