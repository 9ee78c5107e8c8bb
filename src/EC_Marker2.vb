' Marker parameter and trace choices are numbered as powers of two, so they can be combined
' bitwise.
Namespace WinDipoles

Public Enum Enum_Marker2_Parameter
    Gain = 1
    RetLoss = 2
    Zin = 4
    Zout = 8
    Phase = 16
End Enum

Public Enum Enum_Marker2_Trace
    Frequency = 1
    Maximum = 2
    Minimum = 4
End Enum
End Namespace
