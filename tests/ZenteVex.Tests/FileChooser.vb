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
