' Conic section kinds, with zero reserved for an error result.
Namespace WinDipoles
Public Enum conicType
    err = 0
    circle = 1
    ellipse = 2
    parabola = 3
    hyperbola = 4
End Enum
End Namespace
