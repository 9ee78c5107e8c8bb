Namespace WinDipoles
''' <summary>
''' Kind of each unknown of the system: V1 node voltage, V2 current of a source, transformer,
''' coupler or S-block port, V3 the load-port unknown.
''' </summary>
Public Enum varIDs
    V1
    V2
    V3
End Enum

''' <summary>
''' Linear system built by C_Analyse.EstablishEquations (A·x = b, cells are RPN expressions in w)
''' and the curves grafico.getPoints computes from it, in panel pixels.
''' </summary>
Public Class C_AnalyseRet
    Public A(,) As RPN = New RPN(-1, -1) {}
    Public b() As RPN = {}
    Public nomVars() As Integer = {}   'one id per column
    Public vVars() As varIDs = {}
    Public nEqs As Integer = 0
    Public nomVLd As Integer = -1
    Public nomVSrc As Integer = -1
    Public ptsGanancia(), ptsRetLoss(), ptsPhase(), ptsZsrc(), ptsZload() As PointF
End Class
End Namespace
