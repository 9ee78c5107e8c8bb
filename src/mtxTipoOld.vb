Namespace WinDipoles

Public Enum mtxTipoOld
        ''' <summary>
        ''' Same numbers as mtxTipo, so a value casts between the two unchanged.
        ''' </summary>
        empty = 1 'm.tipo=1   vEmpty
        real = 2 'm.tipo=2    vreal(1 value, 1 unit, factor =1/0)
        ComplexOld = 4 'm.tipo=4    complex (1 value, 1 unit, factor =1/0)
        PolyOld = 8 'm.tipo=8    polinomio ax+b (2 x 1)
        polyMultiVar = 16 'm.tipo=16   polinomio ax+by=0  (1 x 1)
        VectorOld = 32 'm.tipo=32   vector (n x 1)
        MatrixOld = 64 'm.tipo=64   matriz (n x m)
    End Enum

    Public Enum mtxTipo
        ''' <summary>
        ''' Distinct bits, so sets of kinds can be tested with And. For example, vector Or matrix =
        ''' 96.
        ''' </summary>
        empty = 1 'm.tipo=1   
        real = 2 'm.tipo=2    
        complex = 4 'm.tipo=4    
        polynomial = 8 'm.tipo=8    polinomio ax+b (2 x 1)
        polyMultiVar = 16 'm.tipo=16   polinomio ax+by=0  (1 x 1)
        vector = 32 'm.tipo=32   vector (n x 1)
        matrix = 64 'm.tipo=64   matriz (n x m)
    End Enum
    Public Enum formulaType
        ''' <summary>
        ''' Sequential values, not bits, so these cannot be combined.
        ''' </summary>
        nul = 0
        real = 1
        ComplexOld = 2
        var = 3
        aprox = 4
        VectorOld = 5
    End Enum

    Public Enum tipoUsoFormulas2
        ''' <summary>
        ''' Starts at 10, so a default 0 is none of these.
        ''' </summary>
        usaArroba = 10
        conformar = 11
        conformar2 = 12
        conformar3 = 13
        conformar4 = 14
    End Enum

    Public Enum eqSysType
        isAPolynomial = 1
        linear = 2
        nonLinear = 4
    End Enum

    Public Enum systemOfLinearEquations
        ''' <summary>
        ''' No zero member. Bits can combine, for example Determined Or Compatible = 20.
        ''' </summary>
        Determined = 4
        OverDetermined = 8
        Compatible = 16
        Uncompatible = 32
    End Enum


End Namespace
