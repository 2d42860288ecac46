' Brings a loaded device's DataSet up to the current database structure and records each change it
' makes. The constructor keeps the shared variables and device, then reads the stored version into
' FileVers. DatabaseStructureMainCheck then runs a fixed chain of checks. Each check that alters
' the structure sets ModificaInizialeStruttura and appends a label to
' ModificaInizialeStruttura_string, and the method ends by rebuilding the device's list of used
' symbols. The version helpers share the "Version" table's single row and FileVers, so
' EnsureVersionTable must run before UpdateDatabaseVersion.
Imports GallaNor


Namespace ECTDbClassLibrary
Partial Public Class ReadVersionAndCheckDevice
    ''' <summary>
    ''' IN_currentLoadedDevice is kept in _device, and every later check works on its DeviceDataSet,
    ''' so the device must already hold its loaded DataSet here.
    ''' </summary>
    Public Sub New(ByVal IN_sharedvars As IxdeLioSharedVariablesClass, ByRef IN_currentLoadedDevice As ECTDevice)
        SharedVariables = IN_sharedvars
        _device = IN_currentLoadedDevice

        ' Reads the version before any check runs; a missing or unreadable Version table leaves
        ' FileVers initialized instead of raising an error.
        LoadFileVersion()

    End Sub
    ''' <summary>
    ''' Returns True when at least one step reported a structural change. Plain Or, unlike OrElse,
    ''' still calls every step after one has returned True, so all checks run on every call in the
    ''' order written.
    ''' </summary>
    Public Function DatabaseStructureMainCheck(MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface) As Boolean
        Dim ReturnValue As Boolean = False

        'Se una di queste funzioni è a zero significa che non ho fatto alcuna modifica perciò mi sono già occupato del controllo e quindi esco subito dalla controparte connected
        ReturnValue = ReturnValue Or EnsureVersionTable()

        ' Runs after EnsureVersionTable, which guarantees that row 0 of Version exists and is
        ' readable before this step writes to it.
        ReturnValue = ReturnValue Or UpdateDatabaseVersion()

        ReturnValue = ReturnValue Or ConvertDecimalColumnsToDouble()

        ReturnValue = ReturnValue Or ChangeDefaultColumnType()

        ReturnValue = ReturnValue Or FixDataSetName()

        ReturnValue = ReturnValue Or FixGroupsTable()

        ReturnValue = ReturnValue Or EnsureCalibrationSchema()

        ReturnValue = ReturnValue Or UpgradeChannelScalings()

        ReturnValue = ReturnValue Or RiesaminaStrutturaCampiChannels()

        ReturnValue = ReturnValue Or CheckVirtualChannelsTable()

        ReturnValue = ReturnValue Or RemoveObsoleteTablesAndColumns()

        ReturnValue = ReturnValue Or AddMissingColumns()

        ReturnValue = ReturnValue Or NoChanges()

        ReturnValue = ReturnValue Or UpgradeMemoryMapSchema()

        ReturnValue = ReturnValue Or AddDownloadAddressColumns()

        ReturnValue = ReturnValue Or UpgradeTabDiagResetColumns()

        ReturnValue = ReturnValue Or RemoveProgrammerHeaderColumns()

        ReturnValue = ReturnValue Or ApplyPendingStructureChanges()

        ReturnValue = ReturnValue Or EnsureValidationResultTable()

        ReturnValue = ReturnValue Or RemoveLsbMsbColumns()

        ReturnValue = ReturnValue Or RemoveDuplicateCalibrationScalings()

        ReturnValue = ReturnValue Or ClearCalibrationValueScalingIds()

        ReturnValue = ReturnValue Or ResetCalibrationValueByteFields()

        ReturnValue = ReturnValue Or EnsureDeviceInformationTable()

        ReturnValue = ReturnValue Or CheckLanguageManagement()

        Dim text1, text2 As String
        Dim param1, param2, param3, param4, param5, param6 As Integer
        Dim bitRateChanged As Boolean

        ' A failed LSB/MSB verification also sets LogicallyDeclaredChangeFlag, which none of the
        ' version or name steps in this class set.
        If Not ZenbeDor.Verifica_LSBMSB(_device.DeviceDataSet) Then
            ReturnValue = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "Microchip"
        End If

        ' The text and bit-rate values are reset before the call; afterwards only bitRateChanged
        ' is read, and the other outputs are discarded.
        text1 = ""
        text2 = ""
        bitRateChanged = False
        SharedVariables.JalvaNoObj.Carica_BitRate(MyRemotable32AgentInterfaceObj, _device.DeviceDataSet, param1, param2, param3, param4, text1, text2, param5, param6, bitRateChanged)
        ' A bit-rate change flags the device and records a label, but it leaves ReturnValue
        ' unchanged.
        If bitRateChanged Then
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "CommunicationLineSettings"
        End If

        ' Runs last, so the symbol list reflects the structure as it stands after every step
        ' above.
        _device.CreazioneListaSimboliUtilizzati(True, True)
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Only raises the stored version, never lowers it. A stored version that is already equal or
    ''' newer passes the comparison, so nothing is written. FileVers is not updated here and keeps
    ''' the version read from the file.
    ''' </summary>
    Private Function UpdateDatabaseVersion() As Boolean
        Dim ReturnValue As Boolean = False
        If Not LandaVik.VersionModule.VersioneMaggioreOUguale_COMPLETA(_device.FileVers, BriraLix.DeviceDatabaseEvolutionVersion()) Then
            _device.DeviceDataSet.Tables("Version").Rows(0)("Major") = BriraLix.DeviceDatabaseEvolutionVersion().Major
            _device.DeviceDataSet.Tables("Version").Rows(0)("Minor") = BriraLix.DeviceDatabaseEvolutionVersion().Minor
            _device.DeviceDataSet.Tables("Version").Rows(0)("Build") = BriraLix.DeviceDatabaseEvolutionVersion().Build
            _device.DeviceDataSet.Tables("Version").Rows(0)("Revision") = BriraLix.DeviceDatabaseEvolutionVersion().Revision
            ReturnValue = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "Version"
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Reads all four parts from row 0. The Catch covers a table with no rows, null cells or values
    ''' CInt cannot convert, and in each case FileVers falls back to Initialize.
    ''' </summary>
    Private Sub LoadFileVersion()
        If Not _device.DeviceDataSet.Tables.Contains("Version") Then
            _device.FileVers.Initialize()
            Return
        End If
        Try
            _device.FileVers.Major = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Major"))
            _device.FileVers.Minor = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Minor"))
            _device.FileVers.Build = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Build"))
            _device.FileVers.Revision = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Revision"))
        Catch ex As Exception
            _device.FileVers.Initialize()
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the read done by LoadFileVersion, but here a failure counts as a change. The
    ''' unreadable table is dropped and rebuilt with the current version, and the step returns True.
    ''' </summary>
    Private Function EnsureVersionTable() As Boolean
        Dim ReturnValue As Boolean = False
        If Not _device.DeviceDataSet.Tables.Contains("Version") Then
            CreateVersionTable()
            ReturnValue = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table Version"
            _device.FileVers.Initialize()
        Else
            Try
                _device.FileVers.Major = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Major"))
                _device.FileVers.Minor = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Minor"))
                _device.FileVers.Build = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Build"))
                _device.FileVers.Revision = CInt(_device.DeviceDataSet.Tables("Version").Rows(0)("Revision"))
            Catch ex As Exception
                ' The table must be removed first, because CreateVersionTable does nothing when a
                ' table named Version already exists.
                _device.DeviceDataSet.Tables.Remove("Version")
                CreateVersionTable()
                ReturnValue = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & "add table Version"
                _device.FileVers.Initialize()
            End Try
        End If
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Builds the table with four columns and exactly one row, and fills it with the current
    ''' evolution version. Every read in this class relies on that row being at index 0.
    ''' </summary>
    Private Sub CreateVersionTable()
        If Not _device.DeviceDataSet.Tables.Contains("Version") Then
            _device.DeviceDataSet.Tables.Add("Version")
            _device.DeviceDataSet.Tables("Version").Columns.Add(CommonModuleAC.AggiungiCampo("Major", 4, Nothing))
            _device.DeviceDataSet.Tables("Version").Columns.Add(CommonModuleAC.AggiungiCampo("Minor", 4, Nothing))
            _device.DeviceDataSet.Tables("Version").Columns.Add(CommonModuleAC.AggiungiCampo("Build", 4, Nothing))
            _device.DeviceDataSet.Tables("Version").Columns.Add(CommonModuleAC.AggiungiCampo("Revision", 4, Nothing))
            _device.DeviceDataSet.Tables("Version").Rows.Add()
            _device.DeviceDataSet.Tables("Version").Rows(0)("Major") = BriraLix.DeviceDatabaseEvolutionVersion().Major
            _device.DeviceDataSet.Tables("Version").Rows(0)("Minor") = BriraLix.DeviceDatabaseEvolutionVersion().Minor
            _device.DeviceDataSet.Tables("Version").Rows(0)("Build") = BriraLix.DeviceDatabaseEvolutionVersion().Build
            _device.DeviceDataSet.Tables("Version").Rows(0)("Revision") = BriraLix.DeviceDatabaseEvolutionVersion().Revision
        End If
    End Sub

    Private Function FixDataSetName() As Boolean
        Dim ReturnValue As Boolean = False
        ' Compares the name with the base name for the device's index and overwrites it on any
        ' mismatch. An unchanged name makes this step return False.
        If _device.DeviceDataSet.DataSetName <> SharedVariables.JalvaNoObj.GetDevice_BaseName_FromDeviceIndex(_device.IndiceDevice) Then
            _device.DeviceDataSet.DataSetName = SharedVariables.JalvaNoObj.GetDevice_BaseName_FromDeviceIndex(_device.IndiceDevice)
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string = _device.ModificaInizialeStruttura_string & vbCrLf & "fixed internal name"
            ReturnValue = True
        End If
        Return ReturnValue
    End Function

End Class
End Namespace
