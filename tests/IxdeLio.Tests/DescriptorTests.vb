' Exercises the descriptor commands of CalibrationTypeTools: create, refuse a duplicate name,
' delete a descriptor's data, and rename. Each test opens a device and registers an editor as both
' the current form and the current descriptor. It then queues DialogDriver handlers for the
' prompts before calling a command that shows them. Finally it checks the CalibrationTypes and
' calibration tables and the device's change flag. The editor field links OpenEditor to Dispose,
' which xUnit calls after each test. The rename test instead loads its editor through FullDevice
' and closes that itself.
Imports CalibrationTypeEditor

' Descriptors (Calibrations tab, Descriptors): a new descriptor by name and category, a name already
' used refused with its message, a descriptor renamed with its objects, its data deleted from every
' calibration table.
<Collection("Device editor")>
Public Class DescriptorTests
    Implements IDisposable

    ' the editor whose views the descriptor commands refresh
    Private editor As CanIdEditor.DeviceEditorForm

    ''' <summary>
    ''' Must run before any command: it stores the editor in the field, so Dispose can release it,
    ''' and points both globals at it.
    ''' </summary>
    Private Function OpenEditor() As ECTDbClassLibrary.ECTDevice
        Dim device = EditorSession.OpenEngine()
        editor = New CanIdEditor.DeviceEditorForm
        IxdeLio.Generico.SharedVars.CurrentForm = editor
        DeviceEditorHost.EditorStartup.CurrentDescriptor = editor
        Return device
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The null check covers the rename test, which never calls OpenEditor and leaves editor as
        ' Nothing.
        editor?.Dispose()
    End Sub

    ''' <summary>Types the name into the input box once shown, then takes the first category listed.</summary>
    Private Shared Sub AnswerNameAndCategory(name As String)
        ' Both presses happen inside the handler, so they act on the prompts while they are shown,
        ' in this order.
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = name
                                   DialogDriver.Press("ok")
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
    End Sub

    <Fact>
    Public Sub NewDescriptorIsAddedUnderItsNameAndCategory()
        Dim device = OpenEditor()
        AnswerNameAndCategory("MAIN")
        ' The command asks first for the name, then for the category, matching the two presses
        ' queued above.
        CalibrationTypeTools.SelectAndImportCalibrationType()
        Dim row = device.DeviceDataSet.Tables("CalibrationTypes").Select("ID = 'MAIN'").Single()
        ' Category is stored as an integer, so it is cast to SoftwareCategory before it is
        ' compared.
        Assert.Equal(LandaVik.LorneNex.SoftwareCategory.DES, CType(CInt(row("Category")), LandaVik.LorneNex.SoftwareCategory))
        Assert.True(device.LogicallyDeclaredChangeFlag)
    End Sub

    <Fact>
    Public Sub NameAlreadyUsedIsRefusedAndAskedAgain()
        Dim device = OpenEditor()
        AnswerNameAndCategory("MAIN")
        ' The first call creates MAIN, so the second attempt below meets an existing name.
        CalibrationTypeTools.SelectAndImportCalibrationType()
        Dim refused As Boolean
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = "MAIN"
                                   ' In this input box _comandi_0 confirms the typed name, and
                                   ' _comandi_1 further on cancels the box.
                                   DialogDriver.Press("_comandi_0")
                                   ' message 26 (the name exists), then the name is asked again: cancelled
                                   DialogDriver.WhenShown(Function(b) TypeOf b Is Button AndAlso b.FindForm().GetType().Name = "MessageBoxForm",
                                                          Sub(b)
                                                              ' The handler for the second input box is queued
                                                              ' before the message's button is clicked, so it is
                                                              ' waiting when the name is asked again.
                                                              refused = True
                                                              DialogDriver.WhenShown(Function(t) TypeOf t Is TextBox AndAlso t.Name = "Testo", Sub(t) DialogDriver.Press("_comandi_1"))
                                                              CType(b, Button).PerformClick()
                                                          End Sub)
                               End Sub)
        ' Cancelling the second request makes the command return False.
        Assert.False(CalibrationTypeTools.SelectAndImportCalibrationType())
        Assert.True(refused)
        ' The refused attempt added no second MAIN row.
        Assert.Single(device.DeviceDataSet.Tables("CalibrationTypes").Select("ID = 'MAIN'"))
    End Sub

    <Fact>
    Public Sub DeletedDescriptorLeavesNoRowInAnyCalibrationTable()
        Dim device = OpenEditor()
        Dim ds = device.DeviceDataSet
        For Each id In {"MAIN", "LEARN"}
            Dim value = ds.Tables("CalibrationValues").NewRow()
            value("FactoryName") = "IDLE_" & id : value("CalibrationTypeID") = id
            ds.Tables("CalibrationValues").Rows.Add(value)
        Next
        Dim formula = ds.Tables("CalibrationFormulas").NewRow()
        ' The formula's type is written as Main, so only a match that ignores case removes it.
        formula("ID") = "F1" : formula("CalibrationTypeID") = "Main"
        ds.Tables("CalibrationFormulas").Rows.Add(formula)
        ' The flag is cleared first, so the later assertion shows that the delete itself set it.
        device.LogicallyDeclaredChangeFlag = False
        ' the type's name is matched whatever its case
        CalibrationTypeTools.DeleteCalibrationTypeData("MAIN")
        ' Only the LEARN value is left, which shows the delete does not touch other descriptors'
        ' rows.
        Assert.Equal({"IDLE_LEARN"}, ds.Tables("CalibrationValues").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("FactoryName"))).ToArray())
        Assert.Empty(ds.Tables("CalibrationFormulas").Rows)
        Assert.True(device.LogicallyDeclaredChangeFlag)
    End Sub

    <Fact>
    Public Sub RenamedDescriptorTakesItsObjectsAlong()
        Dim device = FullDevice.OpenFullEngine()
        Dim loaded = FullDevice.LoadEditor(device)
        FullDevice.NewDescriptor(device, "MAIN")
        ' MAIN is made the active descriptor, which is the one the rename below is expected to act
        ' on.
        device.NomeDesAttivo = "MAIN"
        Dim value = device.DeviceDataSet.Tables("CalibrationValues").NewRow()
        ' The value's descriptor is written as main, in lower case, for the case-insensitive match
        ' checked below.
        value("FactoryName") = "IDLE_SPEED" : value("CalibrationTypeID") = "main"
        device.DeviceDataSet.Tables("CalibrationValues").Rows.Add(value)
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = "LEARN"
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
        ' the panel is not on screen: its button is clicked as the window would
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(DeviceEditorControlRegistry.ControlRegistry.GetTypes().RenameDescriptor, {EventArgs.Empty})
        ' MAIN is the only descriptor in CalibrationTypes, so its row is row 0.
        Assert.Equal("LEARN", device.DeviceDataSet.Tables("CalibrationTypes").Rows(0)("ID"))
        ' the objects' descriptor is matched whatever its case
        Assert.Equal("LEARN", value("CalibrationTypeID"))
        Assert.True(device.LogicallyDeclaredChangeFlag)
        ' Releases what LoadEditor opened for this test.
        FullDevice.CloseEditor(loaded)
    End Sub
End Class
