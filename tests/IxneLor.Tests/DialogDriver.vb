''' <summary>Drives modal dialogs without a person: a timer on the test's thread acts on the first open form that has what it looks for.</summary>
Public Module DialogDriver

    ' The timers armed whose form has not come yet; Disarm stops them as a test ends, so that none acts in a later test.
    Private ReadOnly Armed As New List(Of Timer)

    ''' <summary>Once a form is open holding a control for which found returns True, runs act on it (once).</summary>
    Public Sub WhenShown(found As Func(Of Control, Boolean), act As Action(Of Control))
        Dim t As New Timer With {.Interval = 150}
        Armed.Add(t)
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   Dim c = AllControls(f).FirstOrDefault(found)
                                   If c IsNot Nothing Then
                                       t.Stop()
                                       t.Dispose()
                                       Armed.Remove(t)
                                       act(c)
                                       Return
                                   End If
                               Next
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Stops the timers still armed (those whose form never came).</summary>
    Public Sub Disarm()
        Armed.ForEach(Sub(t) t.Dispose())
        Armed.Clear()
    End Sub

    ''' <summary>Presses the button of the given name once shown.</summary>
    Public Sub Press(name As String)
        WhenShown(Function(c) TypeOf c Is Button AndAlso c.Name = name, Sub(c) CType(c, Button).PerformClick())
    End Sub

    ''' <summary>The text a message box shows (Mono's MessageBoxForm keeps it in a private field).</summary>
    Public Function MessageText(box As Form) As String
        Return CStr(box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box))
    End Function

    Public Function AllControls(parent As Control) As IEnumerable(Of Control)
        Return parent.Controls.Cast(Of Control).SelectMany(Function(c) {c}.Concat(AllControls(c)))
    End Function

    ''' <summary>A menu DataSet as the language files hold it: one table per section, rows by ID, one column per language.</summary>
    Public Function Menu(table As String, ParamArray rows()() As String) As DataSet
        Dim ds As New DataSet
        Dim t = ds.Tables.Add(table)
        For Each col In {"ID", "L1", "TYPE", "ICON"}
            t.Columns.Add(col)
        Next
        For Each r In rows
            t.Rows.Add(r)
        Next
        Return ds
    End Function
End Module
