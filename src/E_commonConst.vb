' Numeric codes for circuit element kinds, impedance and group roles (common, source, load), and a
' point-marker shape.
Namespace WinDipoles
Public Enum enum_RLC
    empty = 0
    R = 1
    L = 2
    C = 3
    connector = 4
    oblicuo = 5
    ground = 6
    text = 7
    source = 8
    s2p = 9
    transformer = 10
    s3p = 11
    s4p = 12
    ''' <summary>
    ''' Set apart from the sequential 0–12 codes.
    ''' </summary>
    link = 100
End Enum

Public Enum enum_Z_tipo
    common = 0
    source = 1
    load = 2
End Enum

Public Enum enum_groupRLC
    common = 0
    source = 1
    load = 2
End Enum

Public Enum enum_tipoC_Pt
    square = 1
End Enum
End Namespace
