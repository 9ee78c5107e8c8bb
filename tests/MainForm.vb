Imports System.Reflection
Imports WinDipoles.Windipoles

' The main form as Windipoles.Main starts it: My.Forms' default instance, shown once for the whole
' run (the program keeps its circuits in Shared fields, so the tests run one at a time).
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Module MainForm
    Private f As WinDipoles.Windipoles

    Function Started() As WinDipoles.Windipoles
        If f Is Nothing Then
            Dim forms = GetType(WinDipoles.Windipoles).Assembly.GetType("My.MyProject") _
                .GetProperty("Forms", BindingFlags.Static Or BindingFlags.NonPublic).GetValue(Nothing)
            f = forms.GetType().GetProperty("Windipoles").GetValue(forms)
            f.Show()
            Application.DoEvents()
        End If
        Return f
    End Function

    ' Tab 0 back on the default circuit and data (Q, frequencies, scales) with a new history whose
    ' only entry is "Start".
    Function Fresh() As WinDipoles.Windipoles
        Dim w = Started()
        w.TabControl1.SelectedIndex = 0 : curCirc = 0
        state(0) = Nothing
        vExtras(0) = New C_extrasCircuito
        w.initCircuit(0)
        w.initExtras()
        w.mnGain.SelectedIndex = 0
        state(0) = New C_Estado(w)
        Return w
    End Function

    ' A handler of the form called as its menu item or key would call it.
    Sub Handler(name As String, Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        GetType(WinDipoles.Windipoles).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance) _
            .Invoke(Started(), {sender, If(e, EventArgs.Empty)})
    End Sub
End Module
