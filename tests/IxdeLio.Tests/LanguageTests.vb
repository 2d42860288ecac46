' Values are caught into locals inside callbacks that run while the editor is open, and asserted
' only after the Using block has closed it. Expert mode is switched on before the ELF binding. The
' check window's handler is registered before the navigator click that opens it.
Imports DeviceContext
Imports DeviceEditorControlRegistry

' Texts the editor looks up in data/lang/IxdeLio.SDBX: its title, a Descriptors tooltip, the identification-symbol
' list's headings (table Fields), the ELF symbol check's search modes (by their tags) and its question before
' deleting the rows in error.
<Collection("Device editor")>
Public Class LanguageTests

    <Fact>
    Public Sub EditorAndElfWindowsReadTheirTexts()
        ' These stay Nothing if a callback never runs, so the final equality checks then fail.
        Dim headers As String() = Nothing
        Dim modes As String() = Nothing
        Dim shown As New List(Of String)
        Using form = EditorForm.Open()
            Assert.StartsWith("Device editor", form.Text)
            Assert.StartsWith("Maximum size of the descriptor", ControlRegistry.GetTypes().GetToolTip().GetToolTip(ControlRegistry.GetTypes().TYPE_MAXSIZE))
            form.ExpertMode.PerformClick()
            ' Only visible columns count, taken from the first grid found under the list.
            ElfBindingTests.BindElf(form, seen:=Sub(list) headers = AllControls(list).OfType(Of DataGridView).First().Columns.Cast(Of DataGridViewColumn).
                                                                        Where(Function(c) c.Visible).Select(Function(c) c.HeaderText).ToArray())
            IxdeLio.Generico.ApplicationLevelSettingsObj = New LandaVik.ECTGPSettings(Environment.SpecialFolder.ApplicationData, "IxdeLio")
            DialogDriver.WhenShown(Function(c) c.Name = "EliminaErrori" AndAlso c.FindForm().Visible,
                Sub(delete)
                    Dim check = CType(delete.FindForm(), IxdeLio.FrmELFSymbolsCheck)
                    modes = {check.SearchModePrefix.Text, check.SearchModeRegExp.Text}
                    ' Answering No records the question's text in shown and leaves the rows in
                    ' error. The delete click below raises that question.
                    ImportExportTests.AnswerMessages(shown, "No")
                    CType(delete, Button).PerformClick()
                    check.Close()
                End Sub)
            ' This click opens the ELF check window, which fires the handler registered above.
            ControlRegistry.GetChannels().ChannelsNavigator_GestioneVariabiliELF.PerformClick()
        End Using
        Assert.Equal({"Name", "Address"}, headers)
        Assert.Equal({"Prefix", "Regular expression"}, modes)
        Assert.Equal({"Delete the rows with errors?"}, shown)
    End Sub
End Class
