Imports GallaNor
Imports LandaVik
Imports LandaVik.StringModule
Imports LandaVik.VersionModule

Namespace ECTDbClassLibrary
''' <summary>
''' The device database loaded for editing or validation (older name BRISATIXDevice): the data set
''' read through the database server for one entry of the device list, the names and paths of that
''' entry, the device properties in DevIDVAR, and the change and validation state the editor and
''' the checks keep on it.
''' </summary>
Partial Public Class ECTDevice
    Implements IDisposable

    ''' <summary>
    ''' One object that uses a scaling, formula, increment or group: its table and row, the
    ''' dimension (-1 single value or channel, 0 value of an array, 1 to 3 breakpoints) and the
    ''' descriptor it belongs to.
    ''' </summary>
    Public Structure Fata
        Public FactoryName As String
        Public TableName As String
        Public DimensionIndex As Integer
        Public rowIndex As Integer
        Public ChannelIndex As Integer
        Public CalibrationTypeID As String
        Public CalibrationOffset As Integer
    End Structure

    ''' <summary>
    ''' Address range of a descriptor: partenza is its first byte, arrivo its last one.
    ''' </summary>
    Public Structure Range_Type
        Public id As String
        Public partenza As Long
        Public arrivo As Long
    End Structure

    ''' <summary>
    ''' One symbol the database uses, as listed by CreazioneListaSimboliUtilizzati.
    ''' </summary>
    Public Structure ElementoVolatileInUso
        Public Address As String
        Public NByteSingleValue As Integer
        Public UsedInInternalName As String
    End Structure

    ''' <summary>
    ''' Outcome of the last validation of one table; the editor shows 1 as an error and 2 as valid.
    ''' </summary>
    Public Enum ValidationErrorTypeBitField As Integer
        Nothing_ = 0
        OutsideElfBounds = 1
        Non_Arrays = 2
        InsideExcludedAreas = 4
    End Enum

    Public DeviceDataSet As DataSet = New DataSet
    Public DevIDVAR As New Dictionary(Of String, DeviceMapClass)
    Public DeviceKeyWithOrWithoutMultiDeviceId As String = ""
    Public FullPathDeviceNameWithOrWithoutMultiDeviceId As String = ""
    Public NomeBaseDeviceCorrente As String = ""
    Public PercorsoBaseDeviceCorrente As String = ""
    Public IndiceDevice As Integer = -1

    Public Loaded As Boolean
    Public DatabaseIsEncrypted As Boolean
    Public StatoCryptPrimaDiLettura As Boolean
    Public StatoCryptDopoLettura As Boolean
    Public StatoCPPrimaDiLettura As Boolean
    Public StatoCPDopoLettura As Boolean
    Public SignatureIsOk As Boolean
    Public FileVers As ECTVersion

    Public ElfOriented As Boolean
    Public ELFESTExists As Boolean
    Public SameElfNameButNewer As Boolean
    Public SameElfNameButOlder As Boolean
    Public Device_da_editare_compatibile_ASAP_3 As Boolean

    Public LogicallyDeclaredChangeFlag As Boolean
    Public TheDeviceDatabaseFileIsOpenAndChecked As Boolean
    Public ModificaInizialeStruttura As Boolean
    Public ModificaInizialeStruttura_string As String = ""
    Public ModificaInizialeContenuto As Boolean
    Public ModificaInizialeContenuto_string As String = ""

    ''' <summary>
    ''' Descriptor (CalibrationTypes ID) and category the editor works on.
    ''' </summary>
    Public NomeDesAttivo As String = ""
    Public CategoriaDesAttivo As LorneNex.SoftwareCategory

    ''' <summary>
    ''' State of the ELF symbols check dialog.
    ''' </summary>
    Public ELFCheck_Table As DataTable
    Public ELFCheck_TipoDefault As Integer = -1
    Public ELFCheck_CalibrationTypeID As String = ""
    Public ELFCheck_indirizzoMinimo As Long
    Public ELFCheck_indirizzoMassimo As Long
    Public ELFCheck_Modifiche As Boolean
    Public ELFCheck_PointToRecord As Boolean
    Public ELFCheck_RiordinoConsentito As Boolean

    ''' <summary>
    ''' Object types the editors offer for each kind of calibration object (filled by
    ''' ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili).
    ''' </summary>
    Public ValuesTypes As New DataTable("ValuesTypes")
    Public CurvesTypes As New DataTable("CurvesTypes")
    Public MapsTypes As New DataTable("MapsTypes")
    Public CuboidsTypes As New DataTable("CuboidsTypes")
    Public SharedAxesTypes As New DataTable("SharedAxesTypes")
    Public LimitsTypes As New DataTable("LimitsTypes")

    Public ContenitoreVolatileGenerale As New Dictionary(Of String, ElementoVolatileInUso)

    Private ReadOnly SharedVars As IxdeLioSharedVariablesClass

    ''' <summary>
    ''' Reads the device at IN_IndiceDevice of the device list through the database server.
    ''' IN_doUnprotect asks for the password of a protected database and stores it unprotected.
    ''' Loaded tells whether the read succeeded; the encryption states before and after the read
    ''' are kept, and a changed state is written back to the device list.
    ''' </summary>
    Public Sub New(ByVal IN_SharedVars As IxdeLioSharedVariablesClass, ByRef IN_doUnprotect As Boolean, ByVal IN_IndiceDevice As Integer)
        SharedVars = IN_SharedVars
        IndiceDevice = IN_IndiceDevice
        FileVers.Initialize()
        Dim jalvano As JalvaNo = SharedVars.JalvaNoObj
        If Not jalvano.ValidDeviceIndex(IndiceDevice) Then Return

        FullPathDeviceNameWithOrWithoutMultiDeviceId = jalvano.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(IndiceDevice)
        NomeBaseDeviceCorrente = jalvano.GetDevice_BaseName_FromDeviceIndex(IndiceDevice)
        PercorsoBaseDeviceCorrente = jalvano.GetDevice_FullDeviceFolderPath_FromDeviceDatabaseIndex(IndiceDevice)
        Dim map As New DeviceMapClass
        map.SetDevice(FullPathDeviceNameWithOrWithoutMultiDeviceId)
        DeviceKeyWithOrWithoutMultiDeviceId = map.GetDeviceKeyWithOrWithoutMultiDeviceId

        jalvano.GetDevice_IsEncrypted(IndiceDevice, StatoCryptPrimaDiLettura, StatoCPPrimaDiLettura)
        Dim isLocked, signatureExists As Boolean
        Dim signatureValue As String = ""
        Loaded = jalvano.MyRead_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj,
                                             SharedVars.MyAlterParameter, DeviceDataSet, FullPathDeviceNameWithOrWithoutMultiDeviceId,
                                             isLocked, signatureExists, SignatureIsOk, signatureValue, True,
                                             StatoCryptDopoLettura, StatoCPDopoLettura, IN_doUnprotect)
        If Not Loaded Then
            ' An unreadable file keeps the states recorded in the list.
            StatoCryptDopoLettura = StatoCryptPrimaDiLettura
            StatoCPDopoLettura = StatoCPPrimaDiLettura
        ElseIf StatoCryptDopoLettura <> StatoCryptPrimaDiLettura Or StatoCPDopoLettura <> StatoCPPrimaDiLettura Then
            jalvano.SetdatabaseIsEncrypted(IndiceDevice, StatoCryptDopoLettura, StatoCPDopoLettura)
        End If
        DatabaseIsEncrypted = StatoCryptDopoLettura
        If Loaded Then LoadFileVersion()
    End Sub

    ''' <summary>
    ''' Text of a field, "" when the row's table has no such column (older layouts lack many).
    ''' </summary>
    Private Shared Function FieldText(ByVal row As DataRow, ByVal field As String) As String
        If Not row.Table.Columns.Contains(field) Then Return ""
        Return StringaNonNull(row, field)
    End Function

    Private Sub LoadFileVersion()
        FileVers.Initialize()
        If DeviceDataSet.Tables.Contains("Version") AndAlso DeviceDataSet.Tables("Version").Rows.Count > 0 Then
            Dim r As DataRow = DeviceDataSet.Tables("Version").Rows(0)
            FileVers = New ECTVersion(CInt(Val(FieldText(r, "Major"))), CInt(Val(FieldText(r, "Minor"))), CInt(Val(FieldText(r, "Build"))), CInt(Val(FieldText(r, "Revision"))))
        End If
    End Sub

    ''' <summary>
    ''' A device database has the tables every tool reads by index: TabCan and Microchip with one row
    ''' each, and the channels.
    ''' </summary>
    Public Function TheCurrentLoadedDbDataSetIsAValidDevice() As Boolean
        If DeviceDataSet Is Nothing Then Return False
        For Each tableName As String In {"TabCan", "Microchip"}
            If Not DeviceDataSet.Tables.Contains(tableName) Then Return False
            If DeviceDataSet.Tables(tableName).Rows.Count = 0 Then Return False
        Next
        Return DeviceDataSet.Tables.Contains("Channels")
    End Function

    ''' <summary>
    ''' Brings the data set to the current layout (ReadVersionAndCheckDevice), then reads the device
    ''' properties, which need that layout.
    ''' </summary>
    Public Sub CheckDeviceDatabaseStructure(ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, ByVal UltimoIndicelingua As Integer)
        SharedVars.extern_UltimoIndicelingua = UltimoIndicelingua
        Dim check As New ReadVersionAndCheckDevice(SharedVars, Me)
        If check.DatabaseStructureMainCheck(MyRemotable32AgentInterfaceObj) Then LogicallyDeclaredChangeFlag = True
        LoadFileVersion()
        GetDevicePropertiesMACRO()
    End Sub

    ''' <summary>
    ''' Reads the communication and ELF properties of the device from its data set into
    ''' DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceId), as the agent and the tools use them.
    ''' </summary>
    Public Sub GetDevicePropertiesMACRO()
        If Not TheCurrentLoadedDbDataSetIsAValidDevice() Then Return
        Dim map As DeviceMapClass = Nothing
        If Not DevIDVAR.TryGetValue(DeviceKeyWithOrWithoutMultiDeviceId, map) Then
            map = New DeviceMapClass
            DevIDVAR(DeviceKeyWithOrWithoutMultiDeviceId) = map
        End If
        map.SetDevice(FullPathDeviceNameWithOrWithoutMultiDeviceId)

        Dim bitRate, dataBitRate, kernelBitRate, kernelDataBitRate, baud, dataBaud As Integer
        Dim lineApp As String = "", lineKernel As String = ""
        Dim bitRateMissing As Boolean
        SharedVars.JalvaNoObj.Carica_BitRate(SharedVars.MyRemotable32AgentInterfaceObj, DeviceDataSet, bitRate, dataBitRate, kernelBitRate, kernelDataBitRate, lineApp, lineKernel, baud, dataBaud, bitRateMissing)
        map.BitRate_Application = bitRate
        map.DataBitRate_Application = dataBitRate
        map.BitRate_Kernel = kernelBitRate
        map.DataBitRate_Kernel = kernelDataBitRate
        map.LineString_Application = lineApp
        map.LineString_Kernel = lineKernel

        If DeviceDataSet.Tables.Contains("CAN_Id") AndAlso DeviceDataSet.Tables("CAN_Id").Rows.Count > 0 Then
            Dim canIds As DataRow = DeviceDataSet.Tables("CAN_Id").Rows(0)
            Dim changed As Boolean
            ZenbeDor.AggiungiCampiIdEsteso(DeviceDataSet, changed)
            ZenbeDor.AssegnaFlagIDEsteso(DeviceDataSet, map, lineApp, lineKernel, changed)
            map.AskBaseCANId_Application = ValEsa(FieldText(canIds, "ToEcu_App_CAN_Id"))
            map.AnswerBaseCANId_Application = ValEsa(FieldText(canIds, "App_CAN_Id"))
            map.AskBaseCANId_Kernel = ValEsa(FieldText(canIds, "ToEcu_Kernel_CAN_Id"))
            map.AnswerBaseCANId_Kernel = ValEsa(FieldText(canIds, "Kernel_CAN_Id"))
            ZenbeDor.EstrapolaDatiDaIdEsteso(map)
        End If
        map.AskBaseCANId_Application_IDEFI = CInt(map.AskBaseCANId_Application / 8)
        map.AskBaseCANId_Kernel_IDEFI = CInt(map.AskBaseCANId_Kernel / 8)

        If DeviceDataSet.Tables.Contains("PrgProgrammerHeader") AndAlso DeviceDataSet.Tables("PrgProgrammerHeader").Rows.Count > 0 Then
            Dim header As DataRow = DeviceDataSet.Tables("PrgProgrammerHeader").Rows(0)
            map.KernelID = CByte(Val(FieldText(header, "KernelID")) And &HFF)
            map.ProtocolType = CByte(Val(FieldText(header, "PhysicalLayer")) And &HFF)
            map.FrameDelay = CInt(Val(FieldText(header, "FrameDelay")))
            map.EcuInfo = FieldText(header, "EcuInfo")
            map.NewKernel = True
        Else
            map.NewKernel = False
        End If

        ZenbeDor.Verifica_LSBMSB(DeviceDataSet)
        map.LSBMSB = CBool(DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB"))
        map.ForceTSAddressToMSBLSB = CBool(DeviceDataSet.Tables("Microchip").Rows(0)("MC_ForceTSAddressToMSBLSB"))

        SharedVars.JalvaNoObj.DefineSourceRelatedParameters(DeviceDataSet, DatabaseIsEncrypted, map)
        ElfOriented = map.ElfOriented
        ELFESTExists = ElfOriented AndAlso System.IO.File.Exists(GetCompletoELFESTNameAndData(Nothing))
        Device_da_editare_compatibile_ASAP_3 = DeviceDataSet.Tables("Channels").Columns.Contains("ASAPName")
    End Sub

    ''' <summary>
    ''' Writes the data set to the device file through the database server. With collapsed
    ''' translations every language first takes the texts of the selected one. On success the
    ''' change state is cleared; with IN_MostraErrore a failure is reported to the user.
    ''' </summary>
    Public Function SimpleDeviceDatabaseSave(ByVal IN_MostraErrore As Boolean, ByVal TraslationsAreCollapsed As Boolean) As Boolean
        If TraslationsAreCollapsed Then
            Dim differences, empties As Integer
            ZenbeDor.AlignTranslatableTextsIfTranslationsAreCollapsed(Me, SharedVars.LanguageNames, SharedVars.extern_Selected_Language, True, differences, empties)
        End If
        Dim isLocked, encrypted, protectedDb As Boolean
        Dim saved As Boolean = SharedVars.JalvaNoObj.MyWrite_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj,
                                                                         DeviceDataSet, IndiceDevice, True, False, "", isLocked, encrypted, protectedDb)
        If saved Then
            DeviceDataSet.AcceptChanges()
            LogicallyDeclaredChangeFlag = False
            ModificaInizialeStruttura = False
            ModificaInizialeStruttura_string = ""
            ModificaInizialeContenuto = False
            ModificaInizialeContenuto_string = ""
        ElseIf IN_MostraErrore Then
            CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, FullPathDeviceNameWithOrWithoutMultiDeviceId, MsgBoxStyle.OkOnly, My.Application.Info.Title)
        End If
        Return saved
    End Function

    ''' <summary>
    ''' The stored checksum of the calibration areas (counter memory map) is valid, or it is fixed
    ''' here: with user interaction the user may save the fixed database or continue without it.
    ''' </summary>
    Public Function ChecksumIsOkOrItHasBeenFixedBySavingDatabaseOrUserDecidedToContinueAnyway(ByVal userInteractionIsEnabled As Boolean) As Boolean
        Dim changed As Boolean = False
        ZenbeDor.ValidazioneCounterMemoryMap(DeviceDataSet, changed)
        If Not changed Then Return True
        LogicallyDeclaredChangeFlag = True
        ModificaInizialeContenuto = True
        ModificaInizialeContenuto_string &= vbCrLf & "MemoryMap"
        If Not userInteractionIsEnabled Then Return True
        Select Case CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, 46)
            Case MsgBoxResult.Yes
                Return SimpleDeviceDatabaseSave(True, SharedVars.extern_TraslationsAreCollapsed)
            Case MsgBoxResult.No
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Full path of the device's ELF file (device folder \ELF\ name .ELF) and, in DataElf, the
    ''' date stored for it; "" when the device has no ELF.
    ''' </summary>
    Public Function GetCompletoELFESTNameAndData(ByRef DataElf As Date) As String
        If Not DeviceDataSet.Tables.Contains("ELFData") OrElse DeviceDataSet.Tables("ELFData").Rows.Count = 0 Then Return ""
        Dim row As DataRow = DeviceDataSet.Tables("ELFData").Rows(0)
        Dim name As String = FieldText(row, JalvaNo.ElfEstNameIndevices)
        If name = "" Then Return ""
        Dim fullName As String = GetNomeCompletoELF(name)
        If row.Table.Columns.Contains("ELFDate") AndAlso FieldText(row, "ELFDate") <> "" Then
            DataElf = TimeModule.GetDateFromSwedishString(FieldText(row, "ELFDate"))
        ElseIf System.IO.File.Exists(fullName) Then
            DataElf = System.IO.File.GetLastWriteTime(fullName)
        End If
        Return fullName
    End Function

    Public Function GetNomeCompletoELF(ByVal ELFName As String) As String
        Return PercorsoBaseDeviceCorrente & "\ELF\" & ELFName & ".ELF"
    End Function

    ''' <summary>
    ''' The ELF file to bind: the one named on the command line, or the one the user picks in the
    ''' device's ELF folder; FileName stays "" when none is chosen.
    ''' </summary>
    Public Sub DeterminaNomeFileELF(ByRef CommandLineArgs As String, ByRef FileName As String)
        FileName = ""
        If CommandLineArgs <> "" Then
            FileName = CommandLineArgs
            Return
        End If
        Using dialog As New OpenFileDialog
            dialog.InitialDirectory = PercorsoBaseDeviceCorrente & "\ELF"
            dialog.Filter = "ELF (*.elf;*.a;*.est)|*.elf;*.a;*.est|*.*|*.*"
            dialog.Title = IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(SharedVars, "ELF")
            If dialog.ShowDialog(SharedVars.CurrentForm) = DialogResult.OK Then FileName = dialog.FileName
        End Using
    End Sub

    ''' <summary>
    ''' Records in ELFData the ELF the device was validated against: its name, date, the value and
    ''' address of the identification symbol. The callers record whenever the ELF file exists, also
    ''' when this session did not read it (automatic validation off): the symbol then comes back
    ''' empty and the stored one stays. ELFFileOnlyNameString returns the ELF name.
    ''' </summary>
    Public Sub RecordELFDataToDatabase(ByVal sharedvarsIn As IxdeLioSharedVariablesClass, ByVal NomeCompletoELF As String, ByVal VarDaIndividuare As String, ByVal AddressOfVarDaIndividuare As Long, ByVal DataElf As Date, ByRef ELFFileOnlyNameString As String)
        ELFFileOnlyNameString = UCase(System.IO.Path.GetFileNameWithoutExtension(NomeCompletoELF))
        Dim row As DataRow = DeviceDataSet.Tables("ELFData").Rows(0)
        SetIfDifferent(row, JalvaNo.ElfEstNameIndevices, ELFFileOnlyNameString, "ELFData")
        SetIfDifferent(row, "ELFDate", TimeModule.DataFormattata(DataElf), "ELFData")
        If VarDaIndividuare <> "" Then
            SetIfDifferent(row, "ELFIDStringValue", VarDaIndividuare, "ELFData")
            SetIfDifferent(row, "ELFIDStringAddress", CStr(AddressOfVarDaIndividuare), "ELFData")
        End If
        sharedvarsIn.JalvaNoObj.SetDtbElfEstName(sharedvarsIn.MyRemotableDatabaseManagementInterfaceObj, IndiceDevice, ELFFileOnlyNameString)
    End Sub

    ''' <summary>
    ''' Writes a field only when its text differs, and records the correction.
    ''' </summary>
    Private Sub SetIfDifferent(ByVal row As DataRow, ByVal field As String, ByVal value As Object, ByVal tableName As String)
        If Not row.Table.Columns.Contains(field) Then row.Table.Columns.Add(CommonModuleAC.AggiungiCampo(field, 10, Nothing))
        If FieldText(row, field) <> CStr(value) Then
            row(field) = value
            LogicallyDeclaredChangeFlag = True
            ModificaInizialeContenuto = True
            ModificaInizialeContenuto_string &= vbCrLf & tableName & "  " & field
        End If
    End Sub

    ''' <summary>
    ''' Stores a new description of the device (TabCan) and in the device list.
    ''' </summary>
    Public Sub AggiornaDescrizioneDevice(ByVal descrizione As String)
        Dim row As DataRow = DeviceDataSet.Tables("TabCan").Rows(0)
        If FieldText(row, "Descrizione") <> StringaNonNull(descrizione) Then
            row("Descrizione") = StringaNonNull(descrizione)
            LogicallyDeclaredChangeFlag = True
        End If
        SharedVars.JalvaNoObj.SetDtbDescription(SharedVars.MyRemotableDatabaseManagementInterfaceObj, IndiceDevice, StringaNonNull(descrizione))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If DeviceDataSet IsNot Nothing Then DeviceDataSet.Dispose()
        DeviceDataSet = Nothing
        DevIDVAR.Clear()
        ContenitoreVolatileGenerale.Clear()
        Loaded = False
        TheDeviceDatabaseFileIsOpenAndChecked = False
    End Sub

End Class
End Namespace
