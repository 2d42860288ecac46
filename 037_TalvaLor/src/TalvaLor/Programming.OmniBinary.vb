' Builds or converts a binary for a device and hands it to an external program, reporting the
' outcome as an integer. OmniBinary works out a logical unit for the input: the extension of
' FwLikeBinaryFullFileName, or BINGEN_LogicalUnitFileBinario when no file is given. A well-formed
' HDR/CPT/HDP/CRP header goes straight to the pseudoprogrammer. Any other input reads the target
' device description and picks a branch from the ToDeviceVia value of its matching MemoryMap row.
' Device descriptions come from _devicesXml.MyRead_GENERAL_MACRO followed by
' DeviceProperties.Get_MainDevice_Properties_ByDeviceName on the same DataSet. The class-level
' members ExternalApplicationIsPseudoprogrammer, ExternalApplication,
' ExternalApplication_Parameters and ExternalApplication_PositiveResults are set here before each
' launch rather than passed as arguments.
Imports System.IO
Imports GallaNor
Imports LandaVik.LorneNex
Imports LandaVik.DecodingModule
Imports LandaVik.FileModule
Imports LandaVik.StringModule
Imports LandaVik.StringModule2
Imports LandaVik.DateTimeModule
Imports LandaVik.RegistryUtilityModule
Imports IxneLor.UtilityModuleAC
Imports GallaNor.CommonModuleAC
Imports GallaNor.BriraLix
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface

Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable

#Region "Proprieta' pubbliche"
#End Region

#Region "Costanti pubbliche"
#End Region

#Region "Variabili private al modulo ECT"
#End Region

#Region "Routines Pubbliche"

#Region "Routines su BINARY File"
    ''' <summary>
    ''' Returns ERROR_SUCCESS, a value returned by the launch or conversion helpers, or one of the
    ''' 103xx codes set below. The ByRef CalibrationHybridData, TestIdDeviceModificato and
    ''' NuovoValoreTestIddevice, plus OriginalCalibrationFullFileName, CodiceInterfacciaCan and
    ''' istruzioni, are only passed on in the ToDeviceVia 1/3 branch. CRP_output_is_ignored and the
    ''' BINGEN_* values are only used in the ToDeviceVia 2 branch. When silent is True, every
    ''' message box is skipped, but the same result codes are still set.
    ''' </summary>
    Public Function OmniBinary(owner As Form, MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, AlterParameter As AlterDeviceEnum, silent As Boolean, FwLikeBinaryFullFileName As String, BINGEN_ContenutoFileBinario As String, BINGEN_SizeFileBinario As UInt32, BINGEN_LogicalUnitFileBinario As String, BINGEN_filler As Byte, ByRef CalibrationHybridData As GallaNor.HybridData, OriginalCalibrationFullFileName As String, NomeCompletoFileDeviceTarget As String, NomeCompletoFileDeviceAux As String, CodiceInterfacciaCan As Integer, PROGRAMMER_ID As Integer, ForcedIP As String, SerialeECU As String, CRP_output_is_ignored As Integer, istruzioni() As Instruction, enviro() As KeyValue, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer
        ' Holds the code returned at Exitfunct; each branch overwrites it only on the outcomes it
        ' handles.
        Dim myResult As Integer
        ' Passed as False to both device reads below. It is never changed in this method.
        Dim NONInvalidareCacheStrutturaDBKey As Boolean

        ' Default result. It is kept whenever no branch assigns one. Examples: the target device
        ' read fails, ToDeviceVia is not 1, 2, 3, 4 or 22, the 1/3 helper returns False, or the
        ' PrgProgrammerHeader table is missing for 2 or 22.
        myResult = 10300

        NONInvalidareCacheStrutturaDBKey = False

        ' Class-level flag, reset on each call so a value left by an earlier call does not carry
        ' into this one's branches.
        ExternalApplicationIsPseudoprogrammer = False

        Dim AuxReadFlag As Boolean
        Dim AuxIsAutorunApplication As Boolean
        Dim DeviceDs As New DataSet
        Dim AuxListaCodificheOBD As String
        ' Stays empty when no auxiliary device is named or its read fails. The value is only
        ' consumed by the ToDeviceVia 1/3 helper.
        AuxListaCodificheOBD = ""
        If NomeCompletoFileDeviceAux <> "" Then
            ' The read fills DeviceDs and AuxReadFlag. The properties lookup then runs only on a
            ' successful read, and uses that DataSet and flag to fill AuxListaCodificheOBD through
            ' its last argument.
            If _devicesXml.MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 1, AlterParameter, DeviceDs, NomeCompletoFileDeviceAux, NONInvalidareCacheStrutturaDBKey, AuxReadFlag, AuxIsAutorunApplication) Then
                Dim AuxFlag As Boolean

                'se il target è OBDII BIN carico la lista delle codifiche
                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, _devicesXml, _communication, DeviceList, False, AuxFlag, False, False, DeviceDs, AuxReadFlag, NomeCompletoFileDeviceAux, AuxListaCodificheOBD)
            End If
        End If

        Dim LogicalUnitFileBinarioDaElaborare As String
        ' A file name takes precedence over BINGEN_LogicalUnitFileBinario. For example,
        ' "C:\x\fw.hdr" gives the logical unit "HDR" whatever BINGEN_LogicalUnitFileBinario holds.
        If FwLikeBinaryFullFileName <> "" Then
            LogicalUnitFileBinarioDaElaborare = UCase(GetFileExtWithoutDot(FwLikeBinaryFullFileName))
        Else
            LogicalUnitFileBinarioDaElaborare = BINGEN_LogicalUnitFileBinario
        End If

        ' Starts at 5 and is replaced by the header checks below or by the MemoryMap lookup. Only
        ' the header checks compare it against the named error constant.
        Dim RxChecksumType As Integer = 5       'Nessun checksum ricevuto
        ' First pass, done before any target device is read. Only the four header extensions are
        ' examined; any other unit leaves RxChecksumType unchanged and goes to the target device
        ' path.
        Select Case UCase(LogicalUnitFileBinarioDaElaborare)
            Case "HDR", "CPT"
                ' A well-formed header marks RxChecksumType so that the pseudoprogrammer branch
                ' below runs and the target device is never read.
                If HDR_Or_CPT_IsWellFormed(FwLikeBinaryFullFileName) Then
                    'ho ricevuto un header fw come processing code
                    RxChecksumType = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                Else
                    ' A malformed header is fatal only when no target device is named. With a
                    ' target, control falls through and the MemoryMap lookup decides.
                    If NomeCompletoFileDeviceTarget.Trim = "" Then
                        'Caso device target > <target HDR CPT>
                        If Not silent Then
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 198, LogicalUnitFileBinarioDaElaborare)
                        End If
                        ' Returned when a header-type unit is malformed and cannot be resolved
                        ' through a target device. The same code is used in the second pass below.
                        myResult = 10316
                        GoTo Exitfunct
                    End If
                End If

            Case "HDP", "CRP"
                If HDP_Or_CRP_IsWellFormed(FwLikeBinaryFullFileName) Then
                    'ho ricevuto un header prg come processing code
                    RxChecksumType = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                Else
                    ' Same rule as the HDR/CPT case: a malformed HDP/CRP with no target device
                    ' ends the call with 10316.
                    If NomeCompletoFileDeviceTarget.Trim = "" Then
                        'Caso device target > <target HDP CRP>
                        If Not silent Then
                            Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 198, LogicalUnitFileBinarioDaElaborare)
                        End If
                        myResult = 10316
                        GoTo Exitfunct
                    End If
                End If
        End Select

        ' Gates the launch. It is set True only when the pseudoprogrammer is configured in the
        ' registry and not already running.
        Dim aucun As Boolean

        ' The header path launches the pseudoprogrammer with the protocol argument fixed to 1 and
        ' ignores any target device description.
        If RxChecksumType = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri Then
            'creo il binario attraverso il pseudoprogrammer, senza prendere in considerazione il Ctable
            ExternalApplicationIsPseudoprogrammer = True
            aucun = False

            ' An empty registry FileName value means no pseudoprogrammer is configured, giving
            ' 10310. A running instance gives 10311. Only when neither applies is the launch
            ' allowed.
            If GetPseudoProgrammerRegistryValue("FileName") = "" Then
                If Not silent Then
                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 195)
                End If
                myResult = 10310
            ElseIf PseudoProgrammerIsRunning() Then
                If Not silent Then
                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 194)
                End If
                myResult = 10311      'L'applicazione esterna è attiva: impossibilitato a procedere con la costruzione di un nuovo firmware
            Else
                aucun = True
            End If

            If aucun Then
                ' HybridData is disposed as soon as the launch returns. Path.GetExtension keeps
                ' the dot, so "fw.hdr" passes ".hdr".
                Using CalibrationDev As New HybridData(FwLikeBinaryFullFileName)

                    myResult = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, CalibrationDev, Path.GetExtension(FwLikeBinaryFullFileName), enviro, PROGRAMMER_ID, 1, ForcedIP, silent)

                End Using
            End If

        Else
            ' Holds the target device description. It is disposed only when control reaches the
            ' end of this block, not on the GoTo Exitfunct exits.
            Dim DeviceTargetDs As New DataSet

            Dim TargetReadFlag As Boolean, IsAutorunApplication As Boolean
            ' If this read fails, the whole target branch is skipped and myResult stays 10300.
            If _devicesXml.MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, 1, AlterParameter, DeviceTargetDs, NomeCompletoFileDeviceTarget, NONInvalidareCacheStrutturaDBKey, TargetReadFlag, IsAutorunApplication) Then

                Dim DeviceTarget_ObdType$ = ""
                Dim TargetFlag As Boolean
                ' Fills DeviceTarget_ObdType. The 4 and 2 branches later use it as the key into
                ' _communication.DevIDVAR to get the ProtocolType passed to the launcher.
                DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, _devicesXml, _communication, DeviceList, False, TargetFlag, False, False, DeviceTargetDs, TargetReadFlag, NomeCompletoFileDeviceTarget, DeviceTarget_ObdType)

                'output:
                '- DeviceTarget_MemoryMapRecord
                '- DeviceTarget_RXChecksumType

                Dim MemoryMapTable As DataTable = DeviceTargetDs.Tables("MemoryMap")
                ' Looks up the MemoryMap row whose ID equals the logical unit. For example, unit
                ' "bin" produces the filter ID='BIN'. Later branches read columns from the first
                ' matching row only.
                Dim DeviceTarget_MemoryMapRecord() As DataRow = MemoryMapTable.Select("ID='" & UCase(LogicalUnitFileBinarioDaElaborare) & "'")
                ' With a matching row, the ToDeviceVia column becomes the checksum type. Without
                ' one, only header-type units can continue.
                If DeviceTarget_MemoryMapRecord.Length > 0 Then
                    'sono su target generico DEVICE_MEMORY_MAP
                    'prelevo le informazioni sulla Xchecksum type direttamente dal MemoryMap
                    RxChecksumType = CType(DeviceTarget_MemoryMapRecord(0)("ToDeviceVia"), Integer)
                Else
                    'sono su target HDR HDP
                    Select Case UCase(LogicalUnitFileBinarioDaElaborare)
                        Case "HDR", "CPT"
                            If HDR_Or_CPT_IsWellFormed(FwLikeBinaryFullFileName) Then
                                'ho ricevuto un header fw come processing code
                                RxChecksumType = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                                ' The label sits right after this Select, so the jump behaves like
                                ' falling through to the dispatch.
                                GoTo ElaboraDopoDetectionRxChecksumType
                            Else
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 198, LogicalUnitFileBinarioDaElaborare)
                                End If
                                myResult = 10316
                                GoTo Exitfunct
                            End If

                        Case "HDP", "CRP"
                            If HDP_Or_CRP_IsWellFormed(FwLikeBinaryFullFileName) Then
                                'ho ricevuto un header prg come processing code
                                RxChecksumType = ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri
                                GoTo ElaboraDopoDetectionRxChecksumType
                            Else
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 198, LogicalUnitFileBinarioDaElaborare)
                                End If
                                myResult = 10316
                                GoTo Exitfunct
                            End If

                        ' A unit that has no MemoryMap row and is not a header type ends the call
                        ' with 10312.
                        Case Else
                            If Not silent Then
                                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 192, LogicalUnitFileBinarioDaElaborare)
                            End If
                            myResult = 10312
                            GoTo Exitfunct

                    End Select
                End If

ElaboraDopoDetectionRxChecksumType:
                ' Dispatches on ToDeviceVia, or on the header marker from the second pass.
                Select Case RxChecksumType
                    Case 1, 3
                        ' Success is reported only when the helper returns True. Otherwise
                        ' myResult remains 10300.
                        If Gestione_frmTrasTable_GO_FIRMWARE_BOTH(owner, NomeCompletoFileDeviceTarget, DeviceTargetDs, TargetReadFlag, FwLikeBinaryFullFileName, CalibrationHybridData, OriginalCalibrationFullFileName, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, AuxListaCodificheOBD, TestIdDeviceModificato, NuovoValoreTestIddevice) Then
                            myResult = ERROR_SUCCESS
                        End If

                    Case 4
                        'creo il binario attraverso una applicazione esterna in grado di convertire i binari nel formato richiesto

                        ExternalApplicationIsPseudoprogrammer = False
                        ' The external program and its arguments come from the MemoryMap row. If
                        ' the column is absent or empty, ExternalApplication is not assigned here,
                        ' and File.Exists below tests the value it already holds.
                        If MemoryMapTable.Columns.Contains("ExtApp_FileName") Then
                            If StringaNonNull(DeviceTarget_MemoryMapRecord(0), "ExtApp_FileName") <> "" Then
                                ExternalApplication = TranslatedFileName(CType(DeviceTarget_MemoryMapRecord(0)("ExtApp_FileName"), String))
                                ExternalApplication_Parameters = StringaNonNull(DeviceTarget_MemoryMapRecord(0), "ExtApp_Parameters")

                                ' Every {d} in the arguments becomes the target device file name.
                                ' For example, "-i {d}" becomes "-i C:\dev\t.xml".
                                ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                                'Alcune applicazioni potrebbero restituire uno specifico codice sw per dire che sono andate in porto.
                                'Storicamente ci si aspetta che ritornino 0, ma mettendo in ExternalApp_PositiveResults i codici che
                                'sono consentiti, rendo anche customizzabile questa lista
                                ExternalApplication_PositiveResults.Clear()
                                ' The list is cleared first so codes from a previous call do not
                                ' remain. Without the column, the list defaults to {0}.
                                If MemoryMapTable.Columns.Contains("ExtApp_PositiveResults") Then
                                    ' Each comma-separated entry that IsNumeric accepts becomes a
                                    ' code, and any other entry is dropped. For example, "0, 3,x"
                                    ' yields {0, 3} because " 3" still converts with CInt. A
                                    ' column whose entries are all non-numeric leaves the list
                                    ' empty.
                                    Dim AuxList As List(Of String) = CType(DeviceTarget_MemoryMapRecord(0)("ExtApp_PositiveResults"), String).Split(",").ToList
                                    For Each Valore As String In AuxList
                                        If IsNumeric(Valore) Then
                                            ExternalApplication_PositiveResults.Add(CInt(Valore))
                                        End If
                                    Next
                                Else
                                    ExternalApplication_PositiveResults.Add(0)
                                End If
                            End If

                        End If

                        Dim AbilitaSistemaEstinzione As Boolean
                        AbilitaSistemaEstinzione = False

                        ' The launch is enabled only when the configured program file exists.
                        ' Otherwise the result is 10313.
                        If File.Exists(ExternalApplication) Then
                            AbilitaSistemaEstinzione = True
                        Else
                            If Not silent Then
                                Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 196, ExternalApplication)
                            End If
                            myResult = 10313
                        End If

                        If AbilitaSistemaEstinzione Then
                            Using CalibrationDev As New HybridData(FwLikeBinaryFullFileName)

                                ' Unlike the header path, the protocol argument is the
                                ' ProtocolType registered for the target device's OBD type.
                                myResult = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, CalibrationDev, Path.GetExtension(FwLikeBinaryFullFileName), enviro, PROGRAMMER_ID, _communication.DevIDVAR(DeviceTarget_ObdType).ProtocolType, ForcedIP, silent)

                            End Using
                        End If

                    Case 22
                        ' This branch requires a PrgProgrammerHeader table in the target
                        ' description. Without it, nothing runs and myResult stays 10300.
                        If DeviceTargetDs.Tables.Contains("PrgProgrammerHeader") Then

                            ExternalApplicationIsPseudoprogrammer = True

                            Dim AbilitaSistemaEstinzione As Boolean
                            AbilitaSistemaEstinzione = False

                            ' Same registry and running checks as the header path, with the same
                            ' 10310/10311 results and the fixed protocol argument 1.
                            If GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 195)
                                End If
                                myResult = 10310
                            ElseIf PseudoProgrammerIsRunning() Then
                                If Not silent Then
                                    Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 194)
                                End If
                                myResult = 10311      'L'applicazione esterna è attiva: impossibilitato a procedere con la costruzione di un nuovo firmware
                            Else
                                AbilitaSistemaEstinzione = True
                            End If

                            If AbilitaSistemaEstinzione Then
                                Using CalibrationDev As New HybridData(FwLikeBinaryFullFileName)

                                    myResult = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, CalibrationDev, Path.GetExtension(FwLikeBinaryFullFileName), enviro, PROGRAMMER_ID, 1, ForcedIP, silent)

                                End Using
                            End If

                        End If

                    Case 2
                        ' The pseudoprogrammer is the default here. A non-empty ExtApp_FileName in
                        ' the MemoryMap row switches this branch to that program, with its
                        ' {d}-substituted arguments.
                        If DeviceTargetDs.Tables.Contains("PrgProgrammerHeader") Then
                            ExternalApplicationIsPseudoprogrammer = True
                            If MemoryMapTable.Columns.Contains("ExtApp_FileName") Then
                                If StringaNonNull(DeviceTarget_MemoryMapRecord(0), "ExtApp_FileName") <> "" Then
                                    ExternalApplication = TranslatedFileName(CType(DeviceTarget_MemoryMapRecord(0)("ExtApp_FileName"), String))
                                    ExternalApplication_Parameters = StringaNonNull(DeviceTarget_MemoryMapRecord(0), "ExtApp_Parameters")

                                    ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)

                                    ExternalApplicationIsPseudoprogrammer = False
                                End If
                            End If

                            Dim AbilitaSistemaEstinzione As Boolean
                            AbilitaSistemaEstinzione = False

                            ' The checks depend on the chosen program. The pseudoprogrammer needs
                            ' the registry entry and must not be running. An external program only
                            ' needs its file to exist.
                            If ExternalApplicationIsPseudoprogrammer Then
                                If GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                    If Not silent Then
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 195)
                                    End If
                                    myResult = 10310
                                ElseIf PseudoProgrammerIsRunning() Then
                                    If Not silent Then
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 194)
                                    End If
                                    myResult = 10311      'L'applicazione esterna è attiva: impossibilitato a procedere con la costruzione di un nuovo firmware
                                Else
                                    AbilitaSistemaEstinzione = True
                                End If
                            Else
                                If File.Exists(ExternalApplication) Then
                                    AbilitaSistemaEstinzione = True
                                Else
                                    If Not silent Then
                                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 196, ExternalApplication)
                                    End If
                                    myResult = 10313
                                End If
                            End If

                            If AbilitaSistemaEstinzione Then
                                Dim UltimoIndice As Integer

                                ' When a BINGEN logical unit is supplied, the input file name is
                                ' replaced by a temporary tmp.<unit> file. Its extension then
                                ' drives the Select below.
                                If BINGEN_LogicalUnitFileBinario <> "" Then
                                    'preparo un binario fittizio tmp.xxx con il nome del file fqualcosa che poi ripasso a frmTrasTable per il calcolo delle Area
                                    FwLikeBinaryFullFileName = GetTemporaryDirectory() & "\tmp." & BINGEN_LogicalUnitFileBinario
                                    'A causa di problemi storici si ha la seguente anomalia quando GetTemporaryDirectory è C:\\Windows\\AppData
                                    FwLikeBinaryFullFileName = Replace(FwLikeBinaryFullFileName, "\\", "\")

                                    ' The index of the last byte of the file to write. For
                                    ' example, a size of 8 gives 7.
                                    UltimoIndice = CInt(BINGEN_SizeFileBinario - 1)
                                    If UltimoIndice >= 0 Then
                                        'inizialmente BINGEN_ContenutoFileBinario  contiene tutto il contenuto del file: lo elimino e lo ridefinisco correttamente
                                        BINGEN_ContenutoFileBinario = Trim(BINGEN_ContenutoFileBinario)
                                        ' Text longer than the requested size is cut to that size
                                        ' after trimming. For example, "ABCDEFGHIJ" with size 8
                                        ' keeps "ABCDEFGH".
                                        If Len(BINGEN_ContenutoFileBinario) > BINGEN_SizeFileBinario Then
                                            If BINGEN_SizeFileBinario = 0 Then
                                                BINGEN_ContenutoFileBinario = ""
                                            Else
                                                BINGEN_ContenutoFileBinario = Left(BINGEN_ContenutoFileBinario, CInt(BINGEN_SizeFileBinario))
                                            End If
                                        End If

                                        Dim PrgAsciiBinaryStringArray() As Byte = (New System.Text.ASCIIEncoding).GetBytes(BINGEN_ContenutoFileBinario)
                                        ' Grows or shrinks the ASCII bytes to exactly the
                                        ' requested size. Positions after the text are then set to
                                        ' BINGEN_filler. For example, "ABC" with size 8 keeps
                                        ' bytes 0-2 and fills indices 3-7.
                                        ReDim Preserve PrgAsciiBinaryStringArray(UltimoIndice)
                                        For Indice As Integer = Len(BINGEN_ContenutoFileBinario) To UltimoIndice
                                            PrgAsciiBinaryStringArray(Indice) = BINGEN_filler
                                        Next
                                        ' Any existing temporary file is deleted first so the new
                                        ' content fully replaces it.
                                        If File.Exists(FwLikeBinaryFullFileName) Then File.Delete(FwLikeBinaryFullFileName)
                                        File.WriteAllBytes(FwLikeBinaryFullFileName, PrgAsciiBinaryStringArray)

                                    Else
                                        ' When UltimoIndice is negative, an empty file with the
                                        ' temporary name is created instead of a padded one.
                                        If File.Exists(FwLikeBinaryFullFileName) Then File.Delete(FwLikeBinaryFullFileName)
                                        Dim fNum As Integer = FreeFile()
                                        FileOpen(fNum, FwLikeBinaryFullFileName, OpenMode.Output)
                                        FileClose(fNum)

                                    End If

                                End If

                                ' Header-type files go straight to the launcher. Every other unit
                                ' is first converted by Gestione_frmTrasTable_SAVE_FIRMWARE_NK.
                                Select Case UCase(GetFileExtWithoutDot(FwLikeBinaryFullFileName))
                                    Case "HDR", "CPT", "HDP", "CRP"
                                        Using CalibrationDev As New HybridData(FwLikeBinaryFullFileName)
                                            myResult = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, CalibrationDev, Path.GetExtension(FwLikeBinaryFullFileName), enviro, PROGRAMMER_ID, _communication.DevIDVAR(DeviceTarget_ObdType).ProtocolType, ForcedIP, silent)
                                        End Using

                                    Case Else

                                        'PrgBinaryFullFileName = contenuto del binario del programmer restituito
                                        Dim PrgBinaryFullFileName() As Byte = {}

                                        ' Its ".xxx" extension is what the launcher receives for
                                        ' converted content.
                                        Dim TempPrgFileName As String = GetTemporaryDirectory() & "\tmp.xxx"
                                        ' Applied to the temporary name with the same separator
                                        ' pair as the Replace on the BINGEN file name.
                                        SostituisciStringa(TempPrgFileName, "\\", "\")

                                        Dim LabelDaRipristinare As New List(Of String)
                                        Dim DeviceTarget_Is_Eseguibile As Boolean
                                        Using CalibrationDev As New HybridData(FwLikeBinaryFullFileName)
                                            ' The conversion result becomes myResult, and the
                                            ' launch below runs only when it equals ERROR_SUCCESS.
                                            myResult = Gestione_frmTrasTable_SAVE_FIRMWARE_NK(owner,
                                                                                              StringToInt32(SerialeECU),
                                                                                              DeviceTargetDs,
                                                                                              TargetReadFlag,
                                                                                              NomeCompletoFileDeviceTarget,
                                                                                              CalibrationDev,
                                                                                              CRP_output_is_ignored,
                                                                                              PrgBinaryFullFileName,
                                                                                              TempPrgFileName,
                                                                                              DeviceTarget_Is_Eseguibile,
                                                                                              LabelDaRipristinare,
                                                                                              silent)
                                        End Using

                                        If myResult = ERROR_SUCCESS Then

                                            ' The second HybridData is built from the converted
                                            ' bytes rather than a file. The temporary file is
                                            ' removed with SafeKill before this object is
                                            ' disposed.
                                            Using CalibrationDev As New HybridData(PrgBinaryFullFileName)
                                                myResult = LanciaPseudoProgrammerOAltraAppicazioneEsternaConfigurataNelDevice(owner, CalibrationDev, Path.GetExtension(TempPrgFileName), enviro, PROGRAMMER_ID, _communication.DevIDVAR(DeviceTarget_ObdType).ProtocolType, ForcedIP, silent)
                                                SafeKill(TempPrgFileName)
                                            End Using

                                        End If

                                End Select

                            End If
                        End If


                End Select

                DeviceTargetDs.Dispose()


            End If
        End If

Exitfunct:

        ' The function returns through its name, so every GoTo Exitfunct exit returns whatever
        ' myResult held at that point.
        OmniBinary = myResult


    End Function
#End Region

#End Region

End Class
End Namespace
