' Kinds of factor in a parsed expression, numbered from 100, with zero meaning empty.
Namespace WinDipoles

Public Enum enumvEqFactorType
        empty = 0
        number = 100
        iComplexOld = 101
        [operator] = 102
        fn = 103
        userFn = 104
        var = 105
        array = 106
        chSgn = 107
    End Enum

End Namespace
