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

    ' Runs start, which opens modal dialogs one after another (ShowDialog, MsgBox, InputBox, file
    ' dialogs): a timer tick posts each new one to the next act, run from the dialog's own message
    ' loop (so an act may open a further dialog), and closes it if the act left it open; a dialog
    ' beyond the acts is closed and fails the test.
    Sub Modal(start As Action, ParamArray acts() As Action(Of Form))
        Dim err As Exception = Nothing, n = 0, last As Form = Nothing, tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim d = Application.OpenForms.OfType(Of Form).LastOrDefault(Function(x) x.Modal AndAlso x.Visible)
                                If d Is Nothing OrElse d Is last Then Exit Sub
                                last = d : n += 1
                                Dim k = n
                                d.BeginInvoke(Sub()
                                                  Try
                                                      If k > acts.Length Then Throw New Exception("unexpected dialog " & d.Text)
                                                      acts(k - 1)(d)
                                                  Catch ex As Exception
                                                      If err Is Nothing Then err = ex
                                                  End Try
                                                  If d.Visible Then d.Close()
                                              End Sub)
                            End Sub
        tm.Start()
        start()
        tm.Dispose()
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub
    ' Clicks the menu item; the acts get the modal dialogs it opens.
    Sub ViaMenu(mi As ToolStripItem, ParamArray acts() As Action(Of Form))
        Modal(AddressOf mi.PerformClick, acts)
    End Sub

    ' A handler of the form called as its menu item or key would call it.
    Sub Handler(name As String, Optional sender As Object = Nothing, Optional e As EventArgs = Nothing)
        GetType(WinDipoles.Windipoles).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance) _
            .Invoke(Started(), {sender, If(e, EventArgs.Empty)})
    End Sub
End Module
