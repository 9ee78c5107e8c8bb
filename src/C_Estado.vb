Namespace WinDipoles
''' <summary>
''' Undo/redo history of one tab (Windipoles.state(i)). Each entry is the circuit text given by
''' aStrCircuito; its label is listed in vLB1 of the tab on show, from where BLSelIndex copies the
''' list into the Edit menu and calls consultaEstado with the chosen index.
''' </summary>
Public Class C_Estado
    ' Undo and redo act only while this is True.
    Public Shared bDsp As Boolean = True
    ' Set while an entry is restored, so that the parts rebuilt then save no entries.
    Shared bRestoring As Boolean = False
    Dim wd As Windipoles
    Dim vEstado As New List(Of String)
    Dim iCur As Integer = 0

    ''' <summary>
    ''' The circuit on show becomes entry 0 of a new history.
    ''' </summary>
    Public Sub New(wd As Windipoles)
        Me.wd = wd
        vEstado.Add(wd.aStrCircuito())
        With Windipoles.vLB1(Windipoles.curCirc).Items
            .Clear()
            .Add("Start")
        End With
        Windipoles.BLSelIndex = 0
    End Sub

    ''' <summary>
    ''' Stores the circuit on show after the current entry, dropping the entries after it, and
    ''' makes it the current one. A circuit equal to the current entry is not stored. With canPop
    ''' a repeat of the current entry's action replaces that entry.
    ''' </summary>
    Public Sub guardaEstado(texto As String, Optional canPop As Boolean = False)
        If bRestoring Then Exit Sub
        Dim s As String = wd.aStrCircuito()
        If s = vEstado(iCur) Then Exit Sub
        With Windipoles.vLB1(Windipoles.curCirc).Items
            If canPop AndAlso iCur > 0 AndAlso iCur < .Count AndAlso CStr(.Item(iCur)) = texto Then iCur -= 1
            vEstado.RemoveRange(iCur + 1, vEstado.Count - iCur - 1)
            Do While .Count > iCur + 1
                .RemoveAt(.Count - 1)
            Loop
            vEstado.Add(s)
            .Add(texto)
        End With
        iCur = vEstado.Count - 1
        Windipoles.BLSelIndex = iCur
        wd.DSP()
    End Sub

    ''' <summary>
    ''' Restores entry index into the circuit on show, without storing a new entry. The current
    ''' entry is not reparsed, so the parts on show stay the same objects.
    ''' </summary>
    Public Sub consultaEstado(index As Integer)
        If index < 0 OrElse index >= vEstado.Count OrElse index = iCur Then Exit Sub
        iCur = index
        Try
            bRestoring = True
            wd.parseCircuitoDsp(vEstado(index))
            C_Pt.recrearC_Pt()
            Windipoles.vExtrasOrig(Windipoles.curCirc) = C_extrasCircuito.Parse(Windipoles.vExtras(Windipoles.curCirc).aStr)
        Finally
            bRestoring = False
        End Try
        wd.DSP()
    End Sub
End Class
End Namespace
