Namespace WinDipoles
Public Class C_retMult
    Public facs As ArrayList
    ''' <summary>
    ''' Starts empty, so it is never Nothing until assigned.
    ''' </summary>
    Public sVerb As String = ""
End Class
End Namespace
