' Holds a list of complex roots and a matrix. It can report how many roots there are, treating a
' null list as none, and format the factors from the matrix.
Option Strict On
Namespace WinDipoles
Public Class retOpRoots
    Public cjo() As Complex
    Public mtx As Matrix
    Public Sub New()
    End Sub

    Public Function numRoots() As Integer
        If cjo IsNot Nothing Then
            Return cjo.Length
        End If
        Return 0
    End Function

    Public Function hasRoots() As Boolean
        If cjo IsNot Nothing AndAlso cjo.Length <> 0 Then
            Return True
        End If
        Return False
    End Function
    Public Function toStringFactors(An As Complex, sVar As String) As String
        ' This needs mtx set with at least one vVect entry. It sorts that first vector in place
        ' before formatting it.
        mtx.vVect(0) = mtx.vVect(0).sortRoots()
        Return mtx.vVect(0).ToStringFactors(An, sVar, Nothing, False)
    End Function

End Class
End Namespace
