Imports DeviceEditorControlRegistry

' The ASAP2 export (toolbar ASAP2, export dialog, Export): the device's channels written as an A2L
' file (no settings file: the generator's own header), read back with the parser the editor's A2L
' import uses.
<Collection("Device editor")>
Public Class Asap2ExportTests

    <Fact>
    Public Sub ChannelsAreExportedAsMeasurementsTheParserReadsBack()
        FullDevice.OpenFullEngine()
        Dim output = Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.A2L")
        Using dialog As New Asap2ExportForms.ExportForm(ControlRegistry.DialogKind.ASAP2)
            IxdeLio.Generico.SharedVars.CurrentForm = dialog
            dialog.LoadDescriptors()
            dialog.LABEL_OUTPPUTNAME.Text = output
            GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dialog.COMMAND_Export, {EventArgs.Empty})
        End Using
        Dim groups As New List(Of bravelia.ASAP2.A2LGROUP)
        Dim measurements = IxdeLio.ASAP2Import.Import(output, True, False, groups).OfType(Of bravelia.ASAP2.A2LMEASUREMENT)().ToList()
        Assert.Equal({"coolant", "rpm"}, measurements.Select(Function(m) m.Name).OrderBy(Function(n) n).ToArray())
        Assert.Equal(&H10000UL, CULng(measurements.Single(Function(m) m.Name = "rpm").Address))
    End Sub

    ' The export dialog's name check: a bad name is counted when the table has no check-box
    ' column, and when its export flag is empty.
    <Fact>
    Public Sub BadNameIsCountedWithoutAFlagColumnOrWithAnEmptyFlag()
        Dim table As New DataTable("Channels")
        table.Columns.Add("VarNameL1") : table.Columns.Add("Exportable", GetType(Boolean))
        table.Rows.Add("1bad", DBNull.Value)
        ControlRegistry.EditorFlagIgnoreUnexportedNames = False
        Dim name As New IxdeLio.CheckNameFormat.LegalNames With {.Name = "VarNameL1", .CheckType = IxdeLio.CheckNameFormat.Checktypeenum.checkFormEmptyNotAllowed}
        Using host As New Form, checker As New IxdeLio.CheckNameFormat With {.Tabella = table}
            host.Controls.Add(checker)
            For Each legal In {({name}), ({name, New IxdeLio.CheckNameFormat.LegalNames With {.Name = "Exportable", .DisplayIndex = 1}})}
                checker.LegalNamesList = legal
                checker.CaricaDati("")
                checker.GridErrorChecker()
                Assert.Equal(1, checker.ErrorCount())
            Next
        End Using
    End Sub
End Class
