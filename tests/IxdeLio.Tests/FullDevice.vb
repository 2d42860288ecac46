Imports ECTDbClassLibrary

' The ENGINE device with the channel fields the A2L import writes (the layout the editor's
' channel panel and the ASAP2 export read) and its interface colours, opened again and saved as the editor saves it.
Public Module FullDevice

    Public Function OpenFullEngine() As ECTDevice
        Dim device = EditorSession.OpenEngine()
        Dim channels = device.DeviceDataSet.Tables("Channels")
        For Each c In {"VarNameL1", "DescL1", "ASAPName", "Notes", "Source", "Channel_ScalingID"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c).DefaultValue = ""
        Next
        For Each c In {"IsArray", "UseMaxSize", "Signed", "WriteDefaultValueIfDisabled", "Logger", "Exportable", "Open"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c, GetType(Boolean)).DefaultValue = False
        Next
        For Each c In {"ELFVarType", "NByteSingleValue", "CorrectionType", "LoggerNBytes", "LoggerMaxPer"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c, GetType(Integer)).DefaultValue = 0
        Next
        For Each c In {"Min", "Max", "MinGraph", "MaxGraph"}
            If Not channels.Columns.Contains(c) Then channels.Columns.Add(c, GetType(Double)).DefaultValue = 0.0
        Next
        If Not channels.Columns.Contains("Default") Then channels.Columns.Add("Default", GetType(Single)).DefaultValue = 0.0F
        For Each row As DataRow In channels.Rows
            For Each c As DataColumn In channels.Columns
                If row.IsNull(c) AndAlso c.DefaultValue IsNot DBNull.Value Then row(c) = c.DefaultValue
            Next
            row("NByteSingleValue") = row("NByte") : row("Max") = 10000 : row("MaxGraph") = 10000
            row("Exportable") = True : row("Open") = True
        Next
        ' the interface colours (text and background of measures and values)
        Dim tabCan = device.DeviceDataSet.Tables("TabCan")
        For Each c In {"ColoreTestoMisure", "ColoreTestoValori", "ColoreSfondoMisure", "ColoreSfondoValori"}
            If Not tabCan.Columns.Contains(c) Then tabCan.Columns.Add(c)
            tabCan.Rows(0)(c) = If(c.StartsWith("ColoreTesto"), "0", "16777215")
        Next
        ' opened again in the editor: the tables the first check made get their later fields
        device.CheckDeviceDatabaseStructure(IxdeLio.Generico.SharedVars.MyRemotable32AgentInterfaceObj, 1)
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
        Return device
    End Function

    ''' <summary>The editor's window on the device open in it, loaded as its Load does after the start
    ''' (the start itself reads the command line and is not run).</summary>
    Friend Function LoadEditor(device As ECTDevice) As CanIdEditor.DeviceEditorForm
        Dim editor As New CanIdEditor.DeviceEditorForm
        DeviceEditorHost.EditorStartup.CurrentDescriptor = editor
        DeviceEditorHost.EditorStartup.InitializeForm(editor)
        For Each name In {"ResetSessionFlags", "ConfigureMenusAndTooltips", "LoadDatabaseContent", "UpdateWindowTitle", "PopulateCanIdFields"}
            GetType(CanIdEditor.DeviceEditorForm).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static).Invoke(editor, Nothing)
        Next
        DeviceCalibration.CalibrationImporter.ResetCalibrationViews()
        DeviceCalibration.CalibrationImporter.RefreshCalibrations()
        DeviceCalibration.CalibrationImporter.RefreshChannels()
        DeviceCalibration.CalibrationImporter.RefreshSignals()
        DeviceCalibration.CalibrationImporter.RefreshVirtualChannels()
        DeviceCalibration.CalibrationImporter.InitializeCalibration()
        DeviceCalibration.CalibrationImporter.AddDeviceInfoTab()
        DeviceCalibration.CalibrationImporter.LoadCanIdList()
        device.TheDeviceDatabaseFileIsOpenAndChecked = True
        DeviceCalibration.CalibrationImporter.UpdateDescriptorButtons()
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        Return editor
    End Function

    ''' <summary>Closes the editor loaded by LoadEditor: its panels leave the registry, so the next
    ''' device's tests meet none of them.</summary>
    Friend Sub CloseEditor(editor As CanIdEditor.DeviceEditorForm)
        Dim fields = GetType(DeviceEditorControlRegistry.ControlRegistry).GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
        For Each f In fields.Where(Function(x) GetType(Control).IsAssignableFrom(x.FieldType))
            CType(f.GetValue(Nothing), Control)?.Dispose()
            f.SetValue(Nothing, Nothing)
        Next
        ' and the flags the loaded panels set
        For Each f In fields.Where(Function(x) x.Name.StartsWith("EditorFlag") AndAlso x.FieldType Is GetType(Boolean))
            f.SetValue(Nothing, False)
        Next
        editor.Dispose()
    End Sub

    ''' <summary>A new descriptor (its name, the first category), made the active one.</summary>
    Public Sub NewDescriptor(device As ECTDevice, descriptor As String)
        DialogDriver.WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo",
                               Sub(c)
                                   c.Text = descriptor
                                   DialogDriver.Press("ok")
                                   DialogDriver.Press("_comandi_0")
                               End Sub)
        DeviceCalibration.CalibrationImporter.ImportDescriptor(False)
        device.NomeDesAttivo = descriptor
    End Sub
End Module
