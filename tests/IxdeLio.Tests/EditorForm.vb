Imports System.Reflection
Imports CanIdEditor
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry

' The editor's main form on the device ENGINE, opened as its Load opens the device after the start
' (StartupModule.InitializeApplication, whose services EditorSession holds and whose command line
' /EDIT n the test hands over as the index).
Friend Module EditorForm

    ''' <summary>The columns a device of the device list holds and OpenEngine's hand-made one lacks:
    ''' the channels' default and graph range, the interface colours.</summary>
    Public Sub CompleteEngine(Optional more As Action(Of DataSet) = Nothing)
        Dim device = EditorSession.OpenEngine()
        more?.Invoke(device.DeviceDataSet)
        With device.DeviceDataSet.Tables("Channels")
            For Each c In {"Default", "MinGraph", "MaxGraph"}
                .Columns.Add(c, GetType(Single)).DefaultValue = 0.0F
            Next
            .Columns.Add("Oscilloscope", GetType(Boolean)).DefaultValue = False
            .Columns.Add("ASAPName").DefaultValue = ""
            For Each r As DataRow In .Rows
                For Each c In {"Default", "MinGraph", "MaxGraph", "Oscilloscope", "ASAPName"}
                    r(c) = .Columns(c).DefaultValue
                Next
            Next
        End With
        With device.DeviceDataSet.Tables("TabCan")
            For Each c In {"ColoreTestoMisure", "ColoreSfondoMisure", "ColoreTestoValori", "ColoreSfondoValori"}
                .Columns.Add(c).DefaultValue = If(c.StartsWith("ColoreSfondo"), "16777215", "0")
                .Rows(0)(c) = .Columns(c).DefaultValue
            Next
        End With
        Assert.True(device.SimpleDeviceDatabaseSave(False, False))
    End Sub

    ''' <summary>The panels and state flags of a form an earlier test opened (one form per process in the program).</summary>
    Public Sub ClearEarlierForm()
        For Each flag In GetType(ControlRegistry).GetFields().Where(Function(f) f.Name.StartsWith("EditorFlag"))
            flag.SetValue(Nothing, False)
        Next
        ControlRegistry.ExpertModeActive = False
        For Each panel In {"Channels", "VirtualChannels", "Types", "Values", "Memory", "CurvesMain", "MapsMain", "CuboidsMain", "SharedAxesMain"}
            GetType(ControlRegistry).GetMethod("Set" & panel).Invoke(Nothing, {Nothing})
        Next
    End Sub

    ''' <summary>The form, its device opened by its index as /EDIT n opens it, the panels filled
    ''' (HandleFormLoad from the start on, without the ELF validation of an ELF-bound device).</summary>
    Public Function Open(Optional more As Action(Of DataSet) = Nothing) As DeviceEditorForm
        CompleteEngine(more)
        Dim sv = IxdeLio.Generico.SharedVars
        Dim index = sv.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm("ENGINE")
        Dim form As New DeviceEditorForm
        DeviceEditorHost.EditorStartup.CurrentDescriptor = form
        [Call](form, "UpdateCanIsoHandledFlag")
        DeviceEditorHost.EditorStartup.InitializeForm(form)
        [Call](form, "ResetSessionFlags")
        [Call](form, "ConfigureMenusAndTooltips")
        Assert.True(CBool([Call](form, "OpenDeviceByIndex", index)))
        [Call](form, "LoadDatabaseContent")
        [Call](form, "UpdateWindowTitle")
        [Call](form, "PopulateCanIdFields")
        CalibrationImporter.ResetCalibrationViews()
        CalibrationImporter.RefreshCalibrations()
        CalibrationImporter.RefreshChannels()
        CalibrationImporter.RefreshSignals()
        CalibrationImporter.RefreshVirtualChannels()
        CalibrationImporter.InitializeCalibration()
        CalibrationImporter.AddDeviceInfoTab()
        CalibrationImporter.LoadCanIdList()
        CalibrationImporter.LoadTranslationsCollapsedState()
        AddHandler form.TranslationDisabled.CheckedChanged, CType([Delegate].CreateDelegate(GetType(EventHandler), form, "OnTranslationDisabledCheckedChanged"), EventHandler)
        form.RefreshElfState()
        ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = True
        If ActiveDevice.CurrentDevice.DeviceDataSet.HasChanges() Or ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag Then
            Assert.True(ActiveDevice.CurrentDevice.SimpleDeviceDatabaseSave(False, False))
        End If
        CalibrationImporter.UpdateDescriptorButtons()
        CalibrationImporter.CheckExpertModeAccess()
        form.UpdateTranslationVisibility()
        form.RefreshElfState()
        CalibrationImporter.UpdateAsap2MenuEnabled()
        CalibrationImporter.UpdateChangeFlagAndRefresh()
        [Call](form, "SetBusy", True)
        Return form
    End Function

    ''' <summary>A private step of the form, run as its own code runs it.</summary>
    Public Function [Call](form As DeviceEditorForm, name As String, ParamArray args() As Object) As Object
        Try
            Return GetType(DeviceEditorForm).GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(If(GetType(DeviceEditorForm).GetMethod(name, BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public) Is Nothing, form, Nothing), args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ''' <summary>Answers the next input boxes the program shows with the texts, one after the other.</summary>
    Public Sub AnswerInputBoxes(ParamArray texts() As String)
        AnswerInputBoxes(New HashSet(Of Form), texts)
    End Sub

    ' (a box of a form that is not shown is not shown either: the boxes answered are told apart by their form)
    Private Sub AnswerInputBoxes(answered As HashSet(Of Form), texts() As String)
        If texts.Length = 0 Then Return
        WhenShown(Function(c) TypeOf c Is TextBox AndAlso c.Name = "Testo" AndAlso Not answered.Contains(c.FindForm()),
                  Sub(c)
                      answered.Add(c.FindForm())
                      c.Text = texts(0)
                      AnswerInputBoxes(answered, texts.Skip(1).ToArray())
                      AllControls(c.FindForm()).OfType(Of Button).First(Function(b) b.Name = "_comandi_0").PerformClick()
                  End Sub)
    End Sub

    ''' <summary>The device as saved, read back from its file.</summary>
    Public Function Saved() As DataSet
        Dim sv = IxdeLio.Generico.SharedVars
        sv.MyRemotableDatabaseManagementInterfaceObj.ClearDatasetDictionary()
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(LandaVik.Folders.GET_Directory_Data_ECT("DEVICE"), "ENGINE.DEV", "ENGINE.XML"))
        Return ds
    End Function
End Module
