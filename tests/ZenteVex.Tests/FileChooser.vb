''' <summary>Answers Mono's open/save file dialog (the form holding its Open or Save button): types the path into its name box and confirms.</summary>
Public Module FileChooser

    Public Sub Choose(button As String, file As String, Optional andThen As Action = Nothing)
        DialogDriver.WhenShown(Function(c) TypeOf c Is Button AndAlso c.Text.Replace("&", "") = button,
                               Sub(c)
                                   Dim name = DialogDriver.AllControls(c.FindForm()).OfType(Of ComboBox).First(Function(b) b.DropDownStyle = ComboBoxStyle.DropDown)
                                   name.Text = file
                                   andThen?.Invoke()
                                   CType(c, Button).PerformClick()
                               End Sub)
    End Sub
End Module

''' <summary>While it lives, presses OK on any message box that shows and keeps its text (none shown: Nothing).</summary>
Public Class MessageCatcher
    Implements IDisposable

    Private ReadOnly t As New Timer With {.Interval = 150}
    Public Shown As String

    Public Sub New()
        AddHandler t.Tick, Sub()
                               For Each f In Application.OpenForms.Cast(Of Form).Where(Function(o) o.GetType().Name = "MessageBoxForm").ToArray()
                                   Shown = DialogDriver.MessageText(f)
                                   DialogDriver.AllControls(f).OfType(Of Button).First().PerformClick()
                               Next
                           End Sub
        t.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        t.Dispose()
    End Sub
End Class
