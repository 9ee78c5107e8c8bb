Namespace WinDipoles
''' <summary>
''' Carries the window number (nID) that the engine passes to messages.msg, and a rounding flag.
''' </summary>
Public Class CSender
    Public nID As Integer
    Public redondeo As Boolean
    Public Sub New(nID As Integer, redondeo As Boolean)
        Me.nID = nID
        Me.redondeo = redondeo
    End Sub
End Class
End Namespace
