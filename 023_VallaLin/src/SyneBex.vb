' Wraps the native client library that reaches a communication server and, through it, ECUs on
' CAN, CAN FD, ISO-CAN or K-line. It handles connecting, reading the permission key, setting line
' and bitrate per device, reading and writing ECU memory, and sending or receiving raw CAN
' packets. Device settings and state live in DevIDVAR by device name; most memory and packet calls
' first push that device's line settings and record the outcome there. The xstop field is a busy
' flag that most public entry points wait on for up to 10 s, then set, then clear, either directly
' or through ReturnWrapperForLockedStep. Optional native exports are probed once in the
' constructor, and the result picks which configuration call is used.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports GallaNor
Imports GallaNor.TimeModule
Imports GallaNor.CommonModuleAC
Imports GallaNor.MessageModule
Imports GallaNor.NetworkModule
Imports GallaNor.MathModule
Imports GallaNor.EvneZa
Imports LandaVik
Imports LandaVik.StringModule
Imports LandaVik.Folders
Imports LandaVik.ECTDeviceFunctions
Imports TelvaVik.UIAlertUtilities

''' <summary>
''' One instance holds one client connection: the busy flag, the probed native capabilities, the
''' cached permission key and the device map that the memory and packet methods index by device
''' name.
''' </summary>
Public Class SyneBex
    Implements IDisposable

    ''' <summary>
    ''' Set by ServerCallLog when it logs the firmware-name block read (the call tagged with a
    ''' trailing space) and cleared by the next logged call; the stopwatch below is started at that
    ''' moment.
    ''' </summary>
    Private LetturaFWNameInCorso As Boolean = False
    Private DebugLogger As New Stopwatch
    ''' <summary>
    ''' Set by Dispose(Boolean); nothing else in the class reads it.
    ''' </summary>
    Protected disposed As Boolean = False

    ''' <summary>
    ''' Written into every ServerDebug.log line between the timestamp and the function name, so
    ''' lines from several instances that share the log file can be told apart.
    ''' </summary>
    Public UID As String = ""
    ''' <summary>
    ''' Copied from the constructor's debugfile argument; when False, no library call is written to
    ''' ServerDebug.log and no background operation text is pushed.
    ''' </summary>
    Public log_is_enabled As Boolean
    ''' <summary>
    ''' Last interface-present code seen by SCO_InterfacciaCollegata; it is reused when the
    ''' library's last-error code is -2, so one uninformative poll does not flip the reported state.
    ''' </summary>
    Private risultato_interface_plugged As Byte

    ''' <summary>
    ''' Busy flag shared by most public methods: each one spins while it is True for at most 10000
    ''' ms, then sets it, calls the library and clears it; after the timeout the caller proceeds
    ''' even if the flag is still held.
    ''' </summary>
    Private xstop As Boolean
    ''' <summary>
    ''' Set by SCO_EnWren whatever the native call returns and cleared by SCO_DisWren, so the
    ''' disable call is only sent after an enable has been recorded.
    ''' </summary>
    Private WrenAbilitato As Boolean
    ''' <summary>
    ''' Environment.TickCount at the last successful ISO-CAN settings call from the application or
    ''' no-device helpers; a new ISO-CAN request within 2000 ms of it skips the native call and
    ''' reports success.
    ''' </summary>
    Private LineSetTimeTick As Long = 0

    'Applicazione
    Public Enum PROGRAMMER_ID
        ECT = 1
        LCT = 2
        TCT = 3
        ZCT = 4
        WEBCONT = 5
        LDAS32 = 10
        EFINET = 20
    End Enum

    ''' <summary>
    ''' Filled once by the constructor from a GetProcAddress probe; when this and the extended-ID
    ''' flag are both False, the configuration helpers fall back to the aliased old entry point.
    ''' </summary>
    Private ReadOnly Exists_SetCommInterfaceSettings_Function As Boolean '10/05/2023
    ''' <summary>
    ''' True only when the library exports the extended-ID settings call; the constructor then also
    ''' sets the flag above, because this path takes the place of the basic settings call.
    ''' </summary>
    Private ReadOnly Exists_SetCommInterfaceSettingsWithExtID_Function As Boolean '10/05/2023
    ''' <summary>
    ''' Exposes whether the line-type-aware settings export exists, the call that accepts the K-line
    ''' code 1 that the configuration helpers pass.
    ''' </summary>
    Public ReadOnly Property Exists_KLine_Handling As Boolean
        Get
            Return Exists_SetCommInterfaceSettings_Function
        End Get
    End Property
    ''' <summary>
    ''' Exposes whether 29-bit identifiers can be configured, that is, whether the extended-ID
    ''' settings export was found.
    ''' </summary>
    Public ReadOnly Property Exists_ExtendedIds_Handling As Boolean
        Get
            Return Exists_SetCommInterfaceSettingsWithExtID_Function
        End Get
    End Property

    '10/04/2024 'modificata interfaccia per particolare campagna con CAN da 2 a 8Mbit'
    Private ReadOnly Exists_ecbObj_CANInitialize_Function As Boolean
    ''' <summary>
    ''' Both the FD initialise and the FD filter exports are required; the non-short-circuit And
    ''' runs both probes even when the first one fails, and the result is the same.
    ''' </summary>
    Private Function RicercaEsistenzaFunzioniISOCANFDLine() As Boolean
        Return DeterminaEsistenzaFunzione("EcbClientDLL.dll", "ecbObj_CANInitialize") And
               DeterminaEsistenzaFunzione("EcbClientDLL.dll", "ecbObj_CANFilter")
    End Function
    ''' <summary>
    ''' Read by MYsetCANInterfaceParametersApplication to decide whether the device's separate data
    ''' bitrate is passed; otherwise the arbitration bitrate is used for both phases.
    ''' </summary>
    Public ReadOnly Property Exists_ISOCANFDLine_Handling As Boolean
        Get
            Return Exists_ecbObj_CANInitialize_Function
        End Get
    End Property
    '-------------------------------

    'lettura gestita più funzioni----10/06/2015----
    Public Structure ResetType
        Public Command_St_Address As Integer
        Public Command_ABS_Address As Integer
        Public Command_ABS_Bytes As Integer
        Public Command_Value As UInt32
        Public Command_Generic_Address_Content As String
    End Structure
    '----------------------------------------------

    Public RisultatoLetturaAutorizzazioni As Boolean
    ''' <summary>
    ''' Failure reasons for the permission key read. -1, -2 and -1000 are the library error codes
    ''' that SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni maps. The alias members at the
    ''' end reuse existing values, so RAGIONEFALLIMENTO_READTIMEOUT equals COMUNICAZIONE and both
    ''' convert to -1.
    ''' </summary>
    Public Enum RAGIONE_FALLIMENTO '10/04/2023
        NESSUNA = 0
        COMUNICAZIONE = -1
        SERVER = -2
        DLL = -1000
        CAUSA_INDETERMINATA = 100 '09/04/2023
        CHECKSUM_ERRATA = 101 '09/04/2024
        ' Reasons the ASAP3 server tells apart (messages 1401-1404).
        ASAP3_READ_WRITE = 102
        AUTHORIZATION_DENIED = 103
        PASSWORD_ERRATA = 104
        READ_DISABLED = 105
        ' Reasons the memory interface (024) tells apart for a link in GPRS transparent mode
        ' (its messages ErrComm1 to ErrComm6); the server here reports none of them.
        GPRSTRANSPARENTMODE_CHECKED_CHECKPARTITA_ONLY = 111
        GPRSTRANSPARENTMODE_CHECKED_ONLY_SIM_NOT_CONNECTED = 112
        GPRSTRANSPARENTMODE_NOTCHECKED_APN_INVALID = 113
        GPRSTRANSPARENTMODE_CHECKED_CHECKRIF_WRONG = 114
        GPRSTRANSPARENTMODE_CHECKED_CHECKPASSWORD_WRONG = 115
        GPRSTRANSPARENTMODE_NOTCHECKED_GPRS_NOT_ENABLED = 116
        ' The calibration editor's names of the reasons it tells apart (messages 1400-1403).
        RAGIONEFALLIMENTO_GENERICA = CAUSA_INDETERMINATA
        RAGIONEFALLIMENTO_NONOPCENTER = SERVER
        RAGIONEFALLIMENTO_MAINTERROR = DLL
        RAGIONEFALLIMENTO_READTIMEOUT = COMUNICAZIONE
    End Enum
    ''' <summary>
    ''' Set together with RisultatoLetturaAutorizzazioni: NESSUNA after a success or an
    ''' invalidation, otherwise the reason chosen from the library's last error code.
    ''' </summary>
    Public RisultatoLetturaAutorizzazioni_RagioneFallimento As RAGIONE_FALLIMENTO
    ''' <summary>
    ''' Key of the virtual device entry that InizializzaVariabiliComunicazioneParallela creates in
    ''' DevIDVAR; the byte below is the IDEFI value that entry gets for both kernel and application.
    ''' </summary>
    Public Const VirtualDeviceName_InterfacciaParallela As String = "_PPCI_244_"
    Public Const IDInterfacciaParallela As Byte = 244
    ''' <summary>
    ''' 32 bytes, indices 0 to 31. The key reads pass element 1 with a length of 31, so the key
    ''' occupies indices 1 to 31 as a 1-based buffer. SCO_LeggiAutorizzazioni hands this same array
    ''' object to callers.
    ''' </summary>
    Private ArrayAutorizzazioniInterno(31) As Byte '28/07/2022
    ''' <summary>
    '''  Contiene informazioni su tutti i devices ECU ammessi
    ''' </summary>
    ''' <remarks></remarks>
    Public DevIDVAR As New Dictionary(Of String, DeviceMapClass)

    ''' <summary>
    ''' Server address: set from the constructor argument, replaced by the registry value in
    ''' SCO_ApriServerComunicazione, and compared with the loopback address in LanciaServer.
    ''' </summary>
    Private NomeCosaCollegata As String
    ''' <summary>
    ''' Client id granted by ecbObj_GetID; 0 means not registered, and both SCO_InitComunicazione
    ''' and LiberaClientEChiudiServer test it.
    ''' </summary>
    Private ID_Client_Server As Short
    ''' <summary>
    ''' True between a successful GetID in SCO_ApriServerComunicazione and a close;
    ''' SCO_Server_CheckCodiceInterfacciaCan does nothing while it is False.
    ''' </summary>
    Private Stato_Client_Connesso_Server_static As Boolean

    Public ReadOnly Property Server_IP As String
        Get
            Return NomeCosaCollegata
        End Get
    End Property
    Public ReadOnly Property Exists_GetErrorCodeLastOperation_Function As Boolean
        Get
            Return Exists_ecbObj_getErrorCodeLastOperation
        End Get
    End Property
    Private ReadOnly Exists_ecbObj_getErrorCodeLastOperation As Boolean
    ''' <summary>
    ''' Stack of background operation descriptions; when its text is non-empty, ServerCallLog adds
    ''' it as an extra parameter, so each logged call shows what operation was in progress.
    ''' </summary>
    Private OperationBackgroundValue As OperationBackgroundClass
    Public Property OperationBackground As OperationBackgroundClass
        Get
            Return OperationBackgroundValue
        End Get
        Set(value As OperationBackgroundClass)
            OperationBackgroundValue = value
        End Set
    End Property

    ''' <summary>
    ''' Used only for the millisecond timestamps of the debug log lines.
    ''' </summary>
    Private Declare Sub GetLocalTime Lib "kernel32" Alias "GetLocalTime" (ByRef lpSystemTime As TimeModule.SYSTEMTIME)
    Private Declare Function ecbObj_getCANBitRateList Lib "EcbClientDLL.dll" (ByRef numBitRates As Integer) As IntPtr
    ''' <summary>
    ''' Returns a pointer to an ANSI list of servers and reports the count through numServers;
    ''' SCO_GetServerList copies the text with Marshal.PtrToStringAnsi.
    ''' </summary>
    Private Declare Function ecbObj_listaServerRemotiAttivi Lib "EcbClientDLL.dll" (ByRef numServers As Integer) As IntPtr
    Private Declare Function ecbObj_interfaceIsPresent Lib "EcbClientDLL.dll" () As Byte
    ''' <summary>
    ''' A ByRef Byte parameter passes the address of the element the caller names, so the library
    ''' writes dimArrayAutorizzazioni bytes from that element on; every caller here passes element 1
    ''' of the 32-byte internal array with a length of 31.
    ''' </summary>
    Private Declare Function ecbObj_readHwPermissionKeyWithFlag Lib "EcbClientDLL.dll" (ByRef arrayAutorizzazioni As Byte, ByVal dimArrayAutorizzazioni As Integer, ByVal realRead As Byte) As Byte
    Private Declare Function ecbObj_identificazioneInterfaccia Lib "EcbClientDLL.dll" (ByRef versioneFW_OUT As Integer, ByRef numSeriale_OUT As Integer, ByRef codiceCliente_OUT As Integer) As Byte
    Private Declare Function ecbObj_identificazioneInterfacciaExtWithFlag Lib "EcbClientDLL.dll" (ByRef versioneFW_OUT As Integer, ByRef numSeriale_OUT As Integer, ByRef codiceCliente_OUT As Integer, ByRef statusLed_OUT As Byte, ByRef temperature_OUT As Integer, ByVal flag As Byte) As Boolean
    Private Declare Function ecbObj_isConnected Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_getErrorCodeLastOperation Lib "EcbClientDLL.dll" (ByRef subCode As Integer) As Integer
    Private Declare Function ecbObj_openCommunication Lib "EcbClientDLL.dll" (ByVal ipAddress As String, ByVal port As UShort) As Byte
    Private Declare Function ecbObj_closeCommunication Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_GetID Lib "EcbClientDLL.dll" (ByVal clientName As String, ByRef client_Id As Short) As Byte
    Private Declare Function ecbObj_SetLock Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_SetUnlock Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_IsMyTurn Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_enableWrenCAN Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_disableWrenCAN Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_setSpacingTransmissionTime Lib "EcbClientDLL.dll" (ByVal spt As Integer) As Byte
    Private Declare Function ecbObj_clearBufferInterface Lib "EcbClientDLL.dll" () As Byte
    Private Declare Function ecbObj_readCanPkt Lib "EcbClientDLL.dll" (ByRef canpkt As TipoPacchettoCan_Ext) As Byte
    ''' <summary>
    ''' Same export as ecbObj_setCANInterfaceParameters, under an alias; used only when the
    ''' line-aware settings export is missing.
    ''' </summary>
    Private Declare Function ecbObj_setCANInterfaceParametersOLD Lib "EcbClientDLL.dll" Alias "ecbObj_setCANInterfaceParameters" (ByVal idCANBase As Integer, ByVal idCANMask As Integer, ByVal BaudRate As Integer, ByRef BaudrateChanged As Byte) As Byte
    ''' <summary>
    ''' The export names are spelled 'Inteface'; the constructor's probes use the same spelling, so
    ''' changing one without the other would make the probe and the call disagree.
    ''' </summary>
    Private Declare Function ecbObj_setCommIntefaceSettings Lib "EcbClientDLL.dll" (ByVal idCANBase As Integer, ByVal idCANMask As Integer, ByVal BaudRate As Integer, ByRef BaudrateChanged As Byte, ByVal outBus As Byte, ByRef busSet As Byte) As Byte
    Private Declare Function ecbObj_setCommIntefaceSettingsWithExtID Lib "EcbClientDLL.dll" (ByVal idCANBase As Integer, ByVal idCANMask As Integer, ByVal BaudRate As Integer, ByRef BaudrateChanged As Byte, ByVal outBus As Byte, ByRef busSet As Byte, ByVal ExtendedIDFlag As Byte, ByVal extID_18BitsMSB As Integer) As Byte
    ''' <summary>
    ''' Used only for the CAN FD line code 8, followed by ecbObj_CANFilter; both callers pass
    ''' enableFD as 1.
    ''' </summary>
    Private Declare Function ecbObj_CANInitialize Lib "EcbClientDLL.dll" (ByVal arbitrationBitrate As Integer, ByVal dataBitrate As Integer, ByVal enableFD As Byte) As Byte
    Private Declare Function ecbObj_CANFilter Lib "EcbClientDLL.dll" (ByVal idCan As Integer, ByVal idMask As Integer, ByVal extendedID As Byte) As Byte
    Private Declare Function ecbObj_getStaticTableStartAddress Lib "EcbClientDLL.dll" (ByVal idElveno As Byte, ByVal cpVersion As Short, ByRef startAddress As UInteger, ByVal realRead As Boolean) As Byte
    Private Declare Function ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan Lib "EcbClientDLL.dll" (ByRef varLocation As ID11BIT_SHARED_DeviceVarLocation, ByRef dimVarLocation As Integer, ByRef shortInfo As ID11BIT_SHARED_DeviceShortInfoExtended, ByVal dimShortInfo As Integer) As Byte
    ''' <summary>
    ''' For the byte-buffer calls below, ByRef As Byte receives one array element and the library
    ''' reads or writes from it onward. Callers pass element 1 for 1-based buffers and element 0 for
    ''' 0-based ones, and the array must hold enough bytes after that element.
    ''' </summary>
    Private Declare Function ecbObj_Set1_8BytesArrayToRealAddress Lib "EcbClientDLL.dll" (ByVal idElveno As Byte, ByVal address As UInteger, ByRef data As Byte, ByVal nBytes As Byte, ByVal cpVersion As Short) As Byte
    Private Declare Function ecbObj_Get1_8BytesArrayFromRealAddress Lib "EcbClientDLL.dll" (ByVal idElveno As Byte, ByVal address As UInteger, ByVal nBytes As Short, ByVal cpVersion As Short, ByVal flag As Boolean, ByRef data As Byte) As Byte
    Private Declare Function ecbObj_scritturaPacchettoCan Lib "EcbClientDLL.dll" (ByVal idElveno As Byte, ByVal comandoLunghezza As Byte, ByVal lunghezza As Integer, ByRef buffer As Byte) As Byte
    Private Declare Function ecbObj_writeBufferToCAN Lib "EcbClientDLL.dll" (ByVal idCan As Integer, ByVal extendedID As Byte, ByRef buffer As Byte, ByVal lunghezza As Integer, ByVal flags As Integer) As Byte
    Private Declare Function ecbObj_letturaBloccoMemoriaECU Lib "EcbClientDLL.dll" (ByVal idElveno As Byte, ByVal address As UInteger, ByVal lunghezza As Integer, ByVal bloccoStandard As Boolean, ByRef buffer As Byte) As Byte
    Private Declare Function ecbObj_sendCanPkts Lib "EcbClientDLL.dll" (ByVal idElveno As Byte, ByVal sizeBuff As Integer, ByRef buffer As Byte, ByVal flags As Byte) As Byte

    ''' <summary>
    ''' Probes the library before anything else, because every configuration helper branches on the
    ''' probe flags; it then stores the address, adds the virtual parallel-interface device and
    ''' clears the permission state.
    ''' </summary>
    Public Sub New(ip As String, debugfile As Boolean)
        MyBase.New()

        log_is_enabled = debugfile

        ' Created before any logging can occur, since ServerCallLog reads
        ' OperationBackground.ToString on every logged call.
        OperationBackgroundValue = New OperationBackgroundClass

        Exists_SetCommInterfaceSettings_Function = False
        Exists_SetCommInterfaceSettingsWithExtID_Function = False

        If DeterminaEsistenzaFunzione("EcbClientDLL.dll", "ecbObj_setCommIntefaceSettings") Then
            Exists_SetCommInterfaceSettings_Function = True
        End If

        If DeterminaEsistenzaFunzione("EcbClientDLL.dll", "ecbObj_setCommIntefaceSettingsWithExtID") Then
            Exists_SetCommInterfaceSettings_Function = True
            Exists_SetCommInterfaceSettingsWithExtID_Function = True
        End If

        If DeterminaEsistenzaFunzione("EcbClientDLL.dll", "ecbObj_getErrorCodeLastOperation") Then
            Exists_ecbObj_getErrorCodeLastOperation = True
        Else
            Exists_ecbObj_getErrorCodeLastOperation = False
        End If

        ' Left at its default False when either FD export is missing.
        If RicercaEsistenzaFunzioniISOCANFDLine() Then
            Exists_ecbObj_CANInitialize_Function = True
        End If

        NomeCosaCollegata = ip

        ' Registers the virtual device entry in DevIDVAR; calling it again later resets that
        ' entry's fields to the same fixed values.
        InizializzaVariabiliComunicazioneParallela()

        ' Starts with no valid key, so the first connection check performs a real read.
        Svalida_RisultatoLetturaAutorizzazioni()
    End Sub

    Public Class TimeLeftType
        Property FieldContent As String
        Property Scaling As ScaleConverter = New ScaleConverter
    End Class

    ''' <summary>
    ''' One server entry that SCO_GetServerList parses from a 'name,address' pair.
    ''' </summary>
    Public Structure PCType
        Dim Name As String
        Dim IP As String
    End Structure

    ''' <summary>
    ''' Appends one PCType per 'name,address' item of the semicolon-separated list the library
    ''' reports, without clearing the list first. For example, 'srvA,hostA;srvB,hostB' adds two
    ''' entries; an item without exactly one comma is skipped.
    ''' </summary>
    Public Sub SCO_GetServerList(ByVal ServerList As List(Of PCType))

        ' Spins without sleeping until the flag clears or 10000 ms pass; after the timeout it
        ' proceeds even though another call may still hold the flag.
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_MS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_MS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Dim N As Integer
        Dim varListOut As String = ""

        Try
            ' N is still 0 here, so the logged parameter is the value passed in, not the count
            ' returned.
            If log_is_enabled Then
                Dim params(0) As Object
                params(0) = N
                ServerCallLog("ecbObj_listaServerRemotiAttivi", params)
            End If
            ' If the call throws, varListOut stays empty and N stays 0, so the parsing below adds
            ' nothing.
            varListOut = Marshal.PtrToStringAnsi(ecbObj_listaServerRemotiAttivi(N))
            SendDebugMessage(1, "server list: " & varListOut)
            SendDebugMessage(1, "server count: " & N.ToString)
            If log_is_enabled Then
                ServerCallResult("ecbObj_listaServerRemotiAttivi", New Object() {varListOut})
            End If

        Catch ex As Exception
            SuperDebugPrint("Catch: " & ex.Message)
            SendDebugMessage(1, "Error : " + ex.Message)
        End Try

        ' The count only gates the parsing; the number of entries added comes from the split text.
        If N > 0 Then
            Dim SplittedList() As String = Split(varListOut, ";")
            For i = 0 To SplittedList.Length - 1
                Dim splittedItem() As String = Split(SplittedList(i), ",")
                If splittedItem.Length = 2 Then
                    Dim newItem As PCType = Nothing
                    newItem.Name = splittedItem(0)
                    newItem.IP = splittedItem(1)
                    ServerList.Add(newItem)
                End If
            Next
        End If
        ' Reached on every path, since neither the Try block nor the parsing has an early exit.
        xstop = False
    End Sub

    ''' <summary>
    ''' Routine to determine the static table start address
    ''' </summary>
    ''' <remarks>restituisce 1 se l'indirizzo è valido, 0 altrimenti</remarks>
    Private Function SCO_get_indirizzo_inizio_tab_statica_v5(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal RealRead As Boolean, ByRef StartAddress As AddressS, Optional ByVal DoRead32ByteID As Boolean = True) As Short 'comprende la lettura della source
        ' Configures the device's application line, asks the library for the static table start
        ' address and validates it; for ELF devices it also checks the firmware ID string read
        ' from the ECU. Returns 1 with StartAddress set, or 0 with StartAddress initialized.
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim esitoLetturaIdentificazioneFW As Byte
        Dim currentAddressValue As UInt32

        ' An empty device name cannot index DevIDVAR, so the call fails before any lookup.
        If DeviceName = "" Then
            StartAddress.Initialize()
            Return 0
        End If

        ' The line and bitrate results are written back to the device entry here, which is how
        ' AnalisiProblemiDiComunicazione later learns them.
        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        ' Either a line failure or a bitrate failure stops the call before any table request is
        ' sent.
        If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
            StartAddress.Initialize()
            Return 0
        End If

        ' Cleared before the read, so an earlier firmware mismatch does not survive a successful
        ' retry.
        DevIDVAR(DeviceName).SourceError = 0
        DevIDVAR(DeviceName).SourceErrorText = ""

        If log_is_enabled Then
            Dim params(3) As Object
            params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
            params(1) = DevIDVAR(DeviceName).CpVersion
            params(2) = currentAddressValue
            params(3) = RealRead
            ServerCallLog("ecbObj_getStaticTableStartAddress", params)
        End If
        ' currentAddressValue starts at 0; the library writes the address back through the ByRef
        ' argument.
        esitoLetturaIdentificazioneFW = ecbObj_getStaticTableStartAddress(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI,
                                                                          DevIDVAR(DeviceName).CpVersion,
                                                                          currentAddressValue,
                                                                          RealRead)
        If log_is_enabled Then
            ServerCallResult("ecbObj_getStaticTableStartAddress", New Object() {CStr(esitoLetturaIdentificazioneFW), Hex(currentAddressValue)})
        End If

        ' A zero result and an all-ones address (UInt32.MaxValue) both leave StartAddress
        ' initialized instead of setting it.
        If esitoLetturaIdentificazioneFW = 0 Then
            StartAddress.Initialize()
        ElseIf currentAddressValue <> UInt32.MaxValue Then
            StartAddress.SetAddress(currentAddressValue)
        Else
            StartAddress.Initialize()
        End If
        If Not StartAddress.IsOK Then
            Return 0
        End If

        ' AddressMapLocation 2 makes SCO_get_indirizzo_reale_da_Riferimento_v5 resolve non-numeric
        ' references through the variable map; the 0 set for non-ELF devices makes every reference
        ' a static table index.
        If DevIDVAR(DeviceName).ElfOriented Then
            DevIDVAR(DeviceName).SourceError = 0
            DevIDVAR(DeviceName).SourceErrorText = ""
            DevIDVAR(DeviceName).AddressMapLocation = 2

            ' Callers that only need the address can skip the firmware ID read.
            If Not DoRead32ByteID Then
                Return 1
            End If

            ' Without a configured ID location the check cannot run, so SourceError 2 is recorded
            ' and the address is rejected.
            If DevIDVAR(DeviceName).SourceIDAddress >= 0 And DevIDVAR(DeviceName).SourceIDSize > 0 Then

                Dim fwNameFromEcu As String = ""
                ' If the block read fails, the name stays empty and is treated below as a
                ' mismatch.
                If ReadSWNameString_Interno(DeviceName, DevIDVAR(DeviceName).SourceIDAddress, DevIDVAR(DeviceName).SourceIDSize, fwNameFromEcu) Then
                    fwNameFromEcu = PULISCI_STRINGA(fwNameFromEcu, False, False)
                End If
                ' Offline, the ID is read but not compared.
                If Not on_line_mode Then
                    Return 1
                End If
                ' AnalisiProblemiDiComunicazione formats SourceError 1, together with the ECU's
                ' text, as the expected versus the found firmware ID; an empty ECU string also
                ' counts as a mismatch.
                If fwNameFromEcu <> "" Then
                    If DevIDVAR(DeviceName).SourceIDValue <> fwNameFromEcu Then
                        DevIDVAR(DeviceName).SourceError = 1
                        DevIDVAR(DeviceName).SourceErrorText = fwNameFromEcu
                        StartAddress.Initialize()
                        Return 0
                    Else
                        DevIDVAR(DeviceName).SourceError = 0
                        DevIDVAR(DeviceName).SourceErrorText = ""
                    End If
                Else
                    DevIDVAR(DeviceName).SourceError = 1
                    DevIDVAR(DeviceName).SourceErrorText = fwNameFromEcu
                    StartAddress.Initialize()
                    Return 0
                End If
            Else
                DevIDVAR(DeviceName).SourceError = 2
                StartAddress.Initialize()
                Return 0
            End If
        Else
            ' Non-ELF devices have no firmware ID check, so any earlier source error is cleared.
            DevIDVAR(DeviceName).SourceError = 0
            DevIDVAR(DeviceName).SourceErrorText = ""
            DevIDVAR(DeviceName).AddressMapLocation = 0
        End If
        Return 1
    End Function

    ''' <summary>
    ''' Registers this client under the given name. On success it stores the id both in
    ''' ID_Client_Server and in the ByRef StartAddress and returns 1; otherwise it returns 0. Any
    ''' exception is shown in a message box and also gives 0.
    ''' </summary>
    Private Function Reading_ID_Client(ByRef inutile As String, ByRef StartAddress As Short) As Short
        'restituisce 0 se fallito, 1 se effettivamente letto!
        Dim inutile1 As Short

        Try

            If log_is_enabled Then
                Dim params(1) As Object
                params(0) = inutile
                params(1) = inutile1
                ServerCallLog("ecbObj_GetID", params)
            End If
            Dim rValue As Byte = ecbObj_GetID(inutile, inutile1)
            If log_is_enabled Then
                ServerCallResult("ecbObj_GetID", New Object() {CStr(rValue)})
            End If

            If rValue <> 0 Then
                ID_Client_Server = inutile1
                StartAddress = inutile1
                Return 1
            End If

            Reading_ID_Client = 0
        Catch ex As Exception
            MsgBox("Error: " & Err.Number & " - " & Err.Description, vbOKOnly, "!")
            Reading_ID_Client = 0
        End Try

    End Function

    ''' <summary>
    ''' Opens the server link and registers the client. The address comes from the registry and
    ''' replaces the constructor's value, and the open is attempted only if that address answers
    ''' within 1000 ms. After a successful open the client name is registered; once registered, the
    ''' permission key is read and its failure reason recorded.
    ''' </summary>
    Public Sub SCO_ApriServerComunicazione(ByVal ClientNameModifier As String)

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_MS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_MS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Dim RisultatoOpenCommunication As Byte
        Dim StringEcuClientName As String

        ' Replaces the address given to the constructor, so Server_IP reports the registry value
        ' from now on.
        NomeCosaCollegata = RegistryUtilityModule.CaricaIPClientDaRegistro("")
        ' Cleared first, so a failed attempt leaves the instance marked disconnected.
        Stato_Client_Connesso_Server_static = False

        RisultatoOpenCommunication = 0
        If VerificaSeIPRaggiungibile(NomeCosaCollegata, 1000) Then
            If log_is_enabled Then
                Dim params(1) As Object
                params(0) = NomeCosaCollegata
                params(1) = 55162
                ServerCallLog("ecbObj_openCommunication", params)
            End If
            ' The same fixed port number is used for every open.
            RisultatoOpenCommunication = ecbObj_openCommunication(NomeCosaCollegata, 55162)
            If log_is_enabled Then
                ServerCallResult("ecbObj_openCommunication", New Object() {"R" + RisultatoOpenCommunication.ToString.Trim})
            End If
        Else
            SendDebugMessage(0, "Server IP is unreacheable!")
        End If

        If RisultatoOpenCommunication <> 0 Then
            Dim titolo As String

            titolo = My.Application.Info.Title
            If ClientNameModifier <> "" Then
                titolo &= " " & ClientNameModifier
            End If
            StringEcuClientName = CurrentMachineName() + ", " + titolo + " " + Trim(Str(My.Application.Info.Version.Major)) + "." + Trim(Str(My.Application.Info.Version.Minor)) + "." + Trim(Str(My.Application.Info.Version.Build)) + "." + Trim(Str(My.Application.Info.Version.Revision))
            ' ID_Client_Server is passed as the ByRef StartAddress, so on success it is written
            ' twice with the same id; on failure it is reset to 0 here.
            If Reading_ID_Client(StringEcuClientName, ID_Client_Server) = 0 Then
                SendDebugMessage(0, "GetClientID method failed")
                ID_Client_Server = 0
            Else
                Stato_Client_Connesso_Server_static = True
                SendDebugMessage(0, "Client successfully connected to Server running on IP: " + NomeCosaCollegata)

                ' This local shadows the public field of the same name; the field is set
                ' explicitly through Me below.
                Dim RisultatoLetturaAutorizzazioni As Byte
                If log_is_enabled Then
                    Dim params(2) As Object
                    params(0) = ArrayAutorizzazioniInterno(1)
                    params(1) = 31
                    params(2) = 1
                    ServerCallLog("ecbObj_readHwPermissionKeyWithFlag", params)
                End If
                RisultatoLetturaAutorizzazioni = ecbObj_readHwPermissionKeyWithFlag(ArrayAutorizzazioniInterno(1), 31, 1)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" + RisultatoLetturaAutorizzazioni.ToString.Trim})
                End If

                Me.RisultatoLetturaAutorizzazioni = (RisultatoLetturaAutorizzazioni <> 0)

                ' Records why the read failed, or NESSUNA on success, for callers to show.
                SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
            End If
        Else
            SendDebugMessage(0, "openCommunication method failed")
        End If
        xstop = False
    End Sub

    ''' <summary>
    ''' After a failed key read, maps the library's last error code to
    ''' RisultatoLetturaAutorizzazioni_RagioneFallimento: -1000 gives DLL, 0 gives CHECKSUM_ERRATA,
    ''' -1 gives COMUNICAZIONE and -2 gives SERVER. Any other code leaves the previous reason
    ''' unchanged. Without the error-code export the reason is CAUSA_INDETERMINATA; a successful
    ''' read gives NESSUNA.
    ''' </summary>
    Public Sub SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
        If Not Me.RisultatoLetturaAutorizzazioni Then
            If Exists_ecbObj_getErrorCodeLastOperation Then
                If log_is_enabled Then
                    ServerCallLog("ecbObj_getErrorCodeLastOperation", New Object() {})
                End If
                Dim subCode As Integer = 0
                ' subCode is filled by the library but plays no part in the mapping.
                Dim rValue As Integer = ecbObj_getErrorCodeLastOperation(subCode)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_getErrorCodeLastOperation", New Object() {"E" + rValue.ToString.Trim})
                End If
                Select Case rValue
                    Case -1000
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.DLL
                    Case 0
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.CHECKSUM_ERRATA '09/04/2024
                    Case -1
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.COMUNICAZIONE
                    Case -2
                        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.SERVER
                End Select
            Else
                RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.CAUSA_INDETERMINATA
            End If
        Else
            RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.NESSUNA
        End If

    End Sub

    ''' <summary>
    ''' Close the communication with Server
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SCO_ChiudiServerComunicazione() As Boolean
        ' Returns True only if the library reports a connection and the close call returns
        ' nonzero. When not connected, nothing is closed, the permission state is kept and False
        ' is returned.
        Dim Risultato As Boolean = False
        Dim Esito As Byte
        Dim inizio_attesa As Long

        Const ATTESA_OCCUPATO_MAX_mS As Long = 10000

        If xstop Then
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        If log_is_enabled Then
            ServerCallLog("ecbObj_isConnected", New Object() {})
        End If
        Esito = ecbObj_isConnected()
        If log_is_enabled Then
            ServerCallResult("ecbObj_isConnected", New Object() {"R" + Esito.ToString.Trim})
        End If
        If Esito <> 0 Then

            If log_is_enabled Then
                ServerCallLog("ecbObj_closeCommunication", New Object() {})
            End If
            Dim resultValue As Byte = ecbObj_closeCommunication()
            If log_is_enabled Then
                ServerCallResult("ecbObj_closeCommunication", New Object() {"R" + resultValue.ToString.Trim})
            End If
            ' A closed link invalidates the cached key, so the next connection reads it again.
            Svalida_RisultatoLetturaAutorizzazioni()
            Stato_Client_Connesso_Server_static = False
            Risultato = (resultValue <> 0)
        End If

        xstop = False
        Return Risultato
    End Function

    ''' <summary>
    ''' Marks the cached permission key as not read; the next SCO_IlClientEstConnessoAlServer or
    ''' SCO_LeggiAutorizzazioni then performs a real read.
    ''' </summary>
    Public Sub Svalida_RisultatoLetturaAutorizzazioni()
        RisultatoLetturaAutorizzazioni = False
        RisultatoLetturaAutorizzazioni_RagioneFallimento = RAGIONE_FALLIMENTO.NESSUNA
    End Sub

    ''' <summary>
    ''' Gestione seguenza di byte &lt;&gt; 1
    ''' </summary>
    ''' <remarks></remarks>
    Public Function SCO_ReadCAN_ArrayBytes_Versioni(ByVal On_Line_mode As Boolean, ByVal DeviceName As String, ByVal AddToReadFrom As ULong, ByRef RetrievedBytes1BasedArray() As Byte, ByVal NByte As Integer) As Short
        ' A zero address only triggers a debug trace; the read still proceeds.
        If AddToReadFrom = 0 Then
            SuperDebugPrint("Cèps")
        End If
        ' Returns before taking the busy flag, so an empty device name never blocks other callers.
        If DeviceName = "" Then Return 0 ' dir che sono OK, così l'utente non legge variabili non esistenti
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        ' Returns NByte on success and -1 on failure or when offline; the buffer is resized to
        ' NByte + 1 elements so the data lands at indices 1 to NByte.
        If On_Line_mode Then

            If AddToReadFrom < 0 Or NByte <= 0 Then
                SCO_ReadCAN_ArrayBytes_Versioni = -1
            Else
                ReDim RetrievedBytes1BasedArray(NByte)

                MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

                If LineSet = 0 Then
                    DevIDVAR(DeviceName).LineState_Application = False
                Else
                    DevIDVAR(DeviceName).LineState_Application = True
                End If

                If BaudrateChanged = 0 Then
                    DevIDVAR(DeviceName).BitRateState_Application = False
                Else
                    DevIDVAR(DeviceName).BitRateState_Application = True
                End If

                If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
                    SCO_ReadCAN_ArrayBytes_Versioni = -1
                Else

                    If log_is_enabled Then
                        Dim params(5) As Object
                        params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                        params(1) = CUInt(AddToReadFrom)
                        params(2) = CShort(NByte)
                        params(3) = DevIDVAR(DeviceName).CpVersion
                        params(4) = False
                        params(5) = RetrievedBytes1BasedArray(1)
                        ServerCallLog("ecbObj_Get1_8BytesArrayFromRealAddress", params)
                    End If
                    ' The library fills NByte bytes starting at element 1; the address goes to a
                    ' UInteger parameter, so it must fit in 32 bits.
                    Dim ret As Byte = ecbObj_Get1_8BytesArrayFromRealAddress(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, AddToReadFrom, NByte, DevIDVAR(DeviceName).CpVersion, False, RetrievedBytes1BasedArray(1))
                    If log_is_enabled Then
                        ServerCallResult("ecbObj_Get1_8BytesArrayFromRealAddress", New Object() {"R" + ret.ToString.Trim})
                    End If
                    If ret <> 0 Then
                        SCO_ReadCAN_ArrayBytes_Versioni = NByte
                    Else
                        SCO_ReadCAN_ArrayBytes_Versioni = -1
                    End If
                End If
            End If
        Else
            SCO_ReadCAN_ArrayBytes_Versioni = -1
        End If

        ' No Return statement runs before this point, so the flag is released on every path that
        ' took it.
        xstop = False
    End Function

    ''' <summary>
    ''' Gestione seguenza di byte &lt;&gt; 2
    ''' </summary>
    ''' <param name="DeviceName"></param>
    ''' <param name="AddToWrite"></param>
    ''' <param name="BytesToWrite"></param>
    ''' <param name="StartIndex"></param>
    ''' <param name="NByte"></param>
    ''' <remarks></remarks>
    Public Sub SCO_WriteCAN_ArrayBytes_Versioni(ByVal DeviceName As String, ByVal AddToWrite As ULong, ByVal BytesToWrite() As Byte, ByVal StartIndex As Integer, ByVal NByte As Byte)
        ' Writes NByte bytes starting at BytesToWrite(StartIndex) to an absolute address; a Byte
        ' count selects this overload and an Integer count the one below. Only the bitrate result
        ' gates the write, and the library's result is only logged, so the caller gets no success
        ' indication.
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        If DeviceName = "" Then Return ' dir che sono OK, così l'utente non legge variabili non esistenti
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If DevIDVAR(DeviceName).BitRateState_Application Then

            If log_is_enabled Then
                Dim params(4) As Object
                params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                params(1) = CUInt(AddToWrite)
                params(2) = BytesToWrite(StartIndex)
                params(3) = NByte
                params(4) = DevIDVAR(DeviceName).CpVersion
                ServerCallLog("ecbObj_Set1_8BytesArrayToRealAddress", params)
            End If
            Dim ret As Byte = ecbObj_Set1_8BytesArrayToRealAddress(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, AddToWrite, BytesToWrite(StartIndex), NByte, DevIDVAR(DeviceName).CpVersion)
            If log_is_enabled Then
                ServerCallResult("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {"R" + ret.ToString.Trim})
            End If

        End If
        xstop = False
    End Sub

    ''' <summary>
    ''' Integer-count overload used by WriteCAN_XBasedBuffer and WriteCAN_numero_versioni;
    ''' CByte(NByte) raises OverflowException for counts above 255.
    ''' </summary>
    Public Sub SCO_WriteCAN_ArrayBytes_Versioni(ByVal DeviceName As String, ByVal AddToWrite As ULong, ByVal BytesToWrite() As Byte, ByVal StartIndex As Integer, ByVal NByte As Integer)
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        If DeviceName = "" Then Return ' dir che sono OK, così l'utente non legge variabili non esistenti
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If DevIDVAR(DeviceName).BitRateState_Application Then

            If log_is_enabled Then
                Dim params(4) As Object
                params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                params(1) = CUInt(AddToWrite)
                params(2) = BytesToWrite(StartIndex)
                params(3) = CByte(NByte)
                params(4) = DevIDVAR(DeviceName).CpVersion
                ServerCallLog("ecbObj_Set1_8BytesArrayToRealAddress", params)
            End If
            Dim ret As Byte = ecbObj_Set1_8BytesArrayToRealAddress(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, AddToWrite, BytesToWrite(StartIndex), CByte(NByte), DevIDVAR(DeviceName).CpVersion)
            If log_is_enabled Then
                ServerCallResult("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {"R" + ret.ToString.Trim})
            End If

        End If
        xstop = False
    End Sub

    'Versione con string per finestre analogNoEdit
    Public Sub SCO_WriteCAN_St_Versioni(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Riferimento As String, ByVal Value As ULong)
        ' Resolves the reference to an address and a size, then writes Value there through
        ' WriteVersion while holding the busy flag; nothing is written if the bitrate could not be
        ' set.
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        If DeviceName = "" Then Return ' dir che sono OK, così l'utente non legge variabili non esistenti
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If DevIDVAR(DeviceName).BitRateState_Application Then
            ' WriteVersion uses only the internal non-locking helpers, because the flag is already
            ' held here.
            WriteVersion(on_line_mode, DeviceName, Riferimento, Value)

        End If

        xstop = False
    End Sub

    ''' <summary>
    ''' Writes the low nbytes bytes of Value most significant first, whatever the device's byte
    ''' order. For nbytes 2 and Value &amp;H1234, BitConverter gives 34 12, and the loop sets
    ''' DatatoWrite(1)=&amp;H12 and DatatoWrite(2)=&amp;H34. A size outside 1 to 8 or an unresolved
    ''' reference writes nothing.
    ''' </summary>
    Private Sub WriteVersion(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Riferimento As String, ByVal Value As ULong)
        Dim IndirizzoReale As New AddressS
        Dim nbytes As Integer
        If SCO_get_indirizzo_reale_da_Riferimento_v5(on_line_mode, DeviceName, Riferimento, IndirizzoReale, nbytes, True) Then
            If nbytes > 0 And nbytes <= 8 Then
                Dim DatatoWrite(nbytes) As Byte
                Dim BytesOriginali() As Byte = BitConverter.GetBytes(Value)
                Dim i As Integer
                For i = nbytes - 1 To 0 Step -1
                    DatatoWrite(nbytes - i) = BytesOriginali(i)
                Next

                If log_is_enabled Then
                    Dim params(4) As Object
                    params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                    params(1) = CUInt(IndirizzoReale.ReadOnlyAddressValue)
                    params(2) = DatatoWrite(1)
                    params(3) = CByte(nbytes)
                    params(4) = DevIDVAR(DeviceName).CpVersion
                    ServerCallLog("ecbObj_Set1_8BytesArrayToRealAddress", params)
                End If
                Dim ret As Byte = ecbObj_Set1_8BytesArrayToRealAddress(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(IndirizzoReale.ReadOnlyAddressValue), DatatoWrite(1), CByte(nbytes), DevIDVAR(DeviceName).CpVersion)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_Set1_8BytesArrayToRealAddress", New Object() {"R" + ret.ToString.Trim})
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reading variables CAN
    ''' </summary>
    ''' <param name="AddToRead"></param>
    ''' <remarks></remarks>
    Public Function SCO_ReadCAN_versioni(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal AddToRead As ULong, ByVal nbyte As Integer, ByRef CANRxBuffer() As Byte, ByRef errore As Boolean) As Short
        ' Public read entry: holds the busy flag around ReadCAN_versioni_Interno and returns its
        ' byte count; ReturnWrapperForLockedStep clears the flag only after the inner read has
        ' finished.
        If DeviceName = "" Then Return 0 ' dir che sono OK, così l'utente non legge variabili non esistenti

        If xstop Then 'se questa routine è occupata attendo
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Dim ValoreRitornato As Short

        ' The wrapper's argument is evaluated first, so the read completes before xstop is
        ' cleared.
        ValoreRitornato = CShort(ReturnWrapperForLockedStep(ReadCAN_versioni_Interno(on_line_mode, DeviceName, AddToRead, nbyte, CANRxBuffer, errore)))
        SCO_ReadCAN_versioni = ValoreRitornato
    End Function

    ''' <summary>
    ''' get the string content of selected memory cell
    ''' </summary>
    ''' <remarks></remarks>
    Private Function ReadCAN_versioni_Interno(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal AddToRead As ULong, ByVal nbytes As Integer, ByRef CANRxBuffer() As Byte, ByRef errore As Boolean) As Short
        ' Reads nbytes from an absolute address into a 1-based buffer without touching the busy
        ' flag, so only callers that already hold the flag should use it. Returns nbytes with
        ' errore False on success. Otherwise it returns 0 with errore True; offline, or with a
        ' non-positive size, the buffer becomes two elements.
        If AddToRead = 0 Then
            SuperDebugPrint("Cèps")
        End If
        If DeviceName = "" Then Return 0 ' dir che sono OK, così l'utente non legge variabili non esistenti

        Dim BaudrateChanged As Byte
        Dim LineSet As Byte

        If on_line_mode Then

            If AddToRead >= 0 And nbytes > 0 Then
                ReDim CANRxBuffer(nbytes)

                ' The line is reconfigured before each read; the ISO-CAN path of that helper skips
                ' the native call within 2000 ms of the last successful one.
                MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

                If LineSet = 0 Then
                    DevIDVAR(DeviceName).LineState_Application = False
                Else
                    DevIDVAR(DeviceName).LineState_Application = True
                End If

                If BaudrateChanged = 0 Then
                    DevIDVAR(DeviceName).BitRateState_Application = False
                Else
                    DevIDVAR(DeviceName).BitRateState_Application = True
                End If

                If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
                    ReadCAN_versioni_Interno = 0
                    errore = True
                Else

                    If log_is_enabled Then
                        Dim params(5) As Object
                        params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                        params(1) = CUInt(AddToRead)
                        params(2) = CShort(nbytes)
                        params(3) = DevIDVAR(DeviceName).CpVersion
                        params(4) = False
                        params(5) = CANRxBuffer(1)
                        ServerCallLog("ecbObj_Get1_8BytesArrayFromRealAddress", params)
                    End If
                    ' nbytes goes to a Short parameter, and the library writes from element 1 of
                    ' the buffer that was resized just above to nbytes + 1 elements.
                    Dim ret As Byte = ecbObj_Get1_8BytesArrayFromRealAddress(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, AddToRead, nbytes, DevIDVAR(DeviceName).CpVersion, False, CANRxBuffer(1))
                    If log_is_enabled Then
                        ' Logs the returned bytes as decimal values separated by spaces.
                        Dim x As String = "  Bytes:"
                        Dim j As Integer
                        For j = 1 To nbytes
                            x &= " " & CANRxBuffer(j)
                        Next
                        ServerCallResult("ecbObj_Get1_8BytesArrayFromRealAddress", New Object() {"R" + ret.ToString.Trim, x})
                    End If
                    If ret <> 0 Then
                        ReadCAN_versioni_Interno = nbytes
                        errore = False
                    Else
                        ReadCAN_versioni_Interno = 0
                        errore = True
                    End If
                End If
            Else
                ReDim CANRxBuffer(1)
                ReadCAN_versioni_Interno = 0
                errore = True
            End If
        Else
            ReDim CANRxBuffer(1)
            ReadCAN_versioni_Interno = 0
            errore = True
        End If

    End Function

    ''' <summary>
    ''' Enable the sending of message
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SCO_EnWren()
        ' Sends the enable and marks it as enabled regardless of the library's result, which is
        ' only logged.
        Dim r As Byte
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        If log_is_enabled Then
            ServerCallLog("ecbObj_enableWrenCAN", New Object() {})
        End If
        r = ecbObj_enableWrenCAN()
        If log_is_enabled Then
            ServerCallResult("ecbObj_enableWrenCAN", New Object() {"R" + r.ToString.Trim})
        End If
        WrenAbilitato = True

        xstop = False
    End Sub

    ''' <summary>
    ''' Disable the sending of messages
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SCO_DisWren()
        ' Sends the disable only if an enable was recorded, then clears the record; otherwise the
        ' call just takes and releases the busy flag.
        Dim r As Byte
        If xstop Then 'Se questa routine è occupata attendo
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        If WrenAbilitato Then
            If log_is_enabled Then
                ServerCallLog("ecbObj_disableWrenCAN", New Object() {})
            End If
            r = ecbObj_disableWrenCAN()
            If log_is_enabled Then
                ServerCallResult("ecbObj_disableWrenCAN", New Object() {"R" + r.ToString.Trim})
            End If
            WrenAbilitato = False
        End If
        xstop = False

    End Sub

    ''' <summary>
    ''' Lettura di dati dalla ECU
    ''' </summary>
    ''' <remarks>restituisce 0 se fallito, 1 se va bene</remarks>
    Public Function SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(ByVal IN_DimBloccoLetturaStandard As Boolean, ByVal DeviceName As String, ByVal IN_Indirizzo As ULong, ByVal IN_LunghezzaTotale As Long, ByRef OUT_Vettore_dati_letti_in_ECU() As Byte) As Short
        ' Reads IN_LunghezzaTotale bytes in one library call into a 1-based buffer, resized to
        ' length + 1 when needed. Returns 1 on success; returns 0 on a line failure, on a zero
        ' length, or after two failed attempts with a 500 ms pause between them.
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ErrorDuringReading As Byte

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        'ricreo l'array di supporto se è incongruente con le dimensioni della memoria di partenza
        If OUT_Vettore_dati_letti_in_ECU.Length <> (IN_LunghezzaTotale + 1) Then
            ' ReDim without Preserve discards the caller's content; a buffer that already has the
            ' right size is reused as it is.
            ReDim OUT_Vettore_dati_letti_in_ECU(CInt(IN_LunghezzaTotale))
        End If

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
            SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0
        Else

            ' The jump to USCITA keeps the single exit that releases the busy flag.
            If IN_LunghezzaTotale = 0 Then
                SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0
                GoTo USCITA
            End If

            ' Two attempts: if the first returns 0, it waits 500 ms and retries; if the second
            ' also returns 0, the result stays 0.
            For Riprova = 0 To 1

                If log_is_enabled Then
                    Dim params(4) As Object
                    params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                    params(1) = CUInt(IN_Indirizzo)
                    params(2) = CInt(IN_LunghezzaTotale)
                    params(3) = IN_DimBloccoLetturaStandard
                    params(4) = OUT_Vettore_dati_letti_in_ECU(1)
                    ServerCallLog("ecbObj_letturaBloccoMemoriaECU", params)
                End If
                ' Offset is fixed at 0, so each attempt rereads the whole block from the start.
                Dim Offset As Integer = 0
                ' Convert.ToUInt32 raises OverflowException for addresses above the 32-bit range.
                ErrorDuringReading = ecbObj_letturaBloccoMemoriaECU(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, Convert.ToUInt32(IN_Indirizzo + Offset), CInt(IN_LunghezzaTotale - Offset), IN_DimBloccoLetturaStandard, OUT_Vettore_dati_letti_in_ECU(1 + Offset))
                If log_is_enabled Then
                    ServerCallResult("ecbObj_letturaBloccoMemoriaECU", New Object() {"R" + ErrorDuringReading.ToString.Trim})
                End If
                If ErrorDuringReading <> 0 Then
                    SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 1
                    Exit For
                Else
                    SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0
                    If Riprova = 0 Then
                        msPause(500)
                    Else
                        SCO_Download_All_From_ECU_Memory_To_Base1_Buffer = 0
                    End If
                End If
            Next
        End If

USCITA:
        xstop = False
    End Function

    ''' <summary>
    ''' Questo metodo coincide con SCO_Download_All_From_ECU_Memory_To_Base1_Buffer con la sola differenza che in questo caso
    ''' il buffer vien riempito proprio dalla prima posizione zero e non dalla posizione 1.
    ''' </summary>
    ''' <param name="IN_DimBloccoLetturaStandard"></param>
    ''' <param name="DeviceName"></param>
    ''' <param name="IN_Indirizzo"></param>
    ''' <param name="IN_LunghezzaTotale"></param>
    ''' <param name="OUT_Vettore_dati_letti_in_ECU"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_Download_All_From_ECU_Memory_To_Base0_Buffer(ByVal IN_DimBloccoLetturaStandard As Boolean, ByVal DeviceName As String, ByVal IN_Indirizzo As ULong, ByVal IN_LunghezzaTotale As Long, ByRef OUT_Vettore_dati_letti_in_ECU() As Byte) As Short
        'restituisce 0 se fallito.1 se va bene
        Dim BaudrateChanged As Byte
        ' Same as the 1-based download, but the data starts at element 0 and the buffer is exactly
        ' IN_LunghezzaTotale long; Array.Resize keeps the existing bytes up to the new length.
        Dim LineSet As Byte
        Dim ErrorDuringReading As Byte

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        'ricreo l'array di supporto se è incongruente con le dimensioni della memoria di partenza
        If OUT_Vettore_dati_letti_in_ECU.Length <> (IN_LunghezzaTotale) Then
            Array.Resize(OUT_Vettore_dati_letti_in_ECU, CInt(IN_LunghezzaTotale))
        End If

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
            SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
        Else

            If IN_LunghezzaTotale = 0 Then
                SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
                GoTo USCITA
            End If

            For Riprova = 0 To 1

                If log_is_enabled Then
                    Dim params(4) As Object
                    params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                    params(1) = CUInt(IN_Indirizzo)
                    params(2) = CInt(IN_LunghezzaTotale)
                    params(3) = IN_DimBloccoLetturaStandard
                    params(4) = OUT_Vettore_dati_letti_in_ECU(0)
                    ServerCallLog("ecbObj_letturaBloccoMemoriaECU", params)
                End If
                Dim Offset As Integer = 0
                ' Element Offset, which is 0, is passed, so the library writes from the first
                ' element.
                ErrorDuringReading = ecbObj_letturaBloccoMemoriaECU(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, Convert.ToUInt32(IN_Indirizzo + Offset), CInt(IN_LunghezzaTotale - Offset), IN_DimBloccoLetturaStandard, OUT_Vettore_dati_letti_in_ECU(Offset))
                If log_is_enabled Then
                    ServerCallResult("ecbObj_letturaBloccoMemoriaECU", New Object() {"R" + ErrorDuringReading.ToString.Trim})
                End If
                If ErrorDuringReading <> 0 Then
                    SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 1
                    Exit For
                Else
                    SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
                    If Riprova = 0 Then
                        msPause(500)
                    Else
                        SCO_Download_All_From_ECU_Memory_To_Base0_Buffer = 0
                    End If
                End If
            Next
        End If

USCITA:
        xstop = False

    End Function

    ''' <summary>
    ''' Requests the lock, then polls IsMyTurn for up to 5000 ms and returns 1 only if the turn is
    ''' granted. If the lock request returns 0, it returns 0 at once; if the turn never comes, the
    ''' lock is released again and 0 is returned.
    ''' </summary>
    Public Function SCO_Client_LockForMe() As Short 'restituisce 1 se ha impegnato il canale di comunicazione
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Dim LockValue As Byte
        If log_is_enabled Then
            ServerCallLog("ecbObj_SetLock", New Object() {})
        End If
        LockValue = ecbObj_SetLock()
        If log_is_enabled Then
            ServerCallResult("ecbObj_SetLock", New Object() {"R" + LockValue.ToString.Trim})
        End If

        If LockValue = 0 Then
            SCO_Client_LockForMe = 0
        Else
            ' Default result before polling, so a timeout falls through with 0.
            SCO_Client_LockForMe = 0 'modifica del 27/05/2013
            Dim sw As Stopwatch = Stopwatch.StartNew()
            If log_is_enabled Then
                OperationBackground.AddOperation("Checking if lock is effective")
            End If
            ' A tight polling loop, with no pause between IsMyTurn calls.
            Do
                If SCO_ServerIsAccessible() Then
                    SCO_Client_LockForMe = 1 'modifica del 27/05/2013
                    ' Skips the unlock below, so the lock stays held for the caller.
                    GoTo JUMPLINE ' possibilita la condivisione del server modifica del 27/05/2013
                End If

            Loop While sw.ElapsedMilliseconds <= 5000
            ' Reached only on timeout: releases the lock request so other clients can get their
            ' turn.
            If log_is_enabled Then
                ServerCallLog("ecbObj_SetUnlock", New Object() {})
            End If
            ecbObj_SetUnlock()
            If log_is_enabled Then
                ServerCallResult("ecbObj_SetUnlock", New Object() {"R" + LockValue.ToString.Trim})
            End If
JUMPLINE:
            If log_is_enabled Then OperationBackground.RemoveLastOperation()
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Releases the server lock; returns 1 when the library reports success and 0 otherwise.
    ''' </summary>
    Public Function SCO_Client_UnLockForMe() As Short 'restituisce 0 se non l'ha fatto
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Dim LockValue As Byte

        If log_is_enabled Then
            ServerCallLog("ecbObj_SetUnlock", New Object() {})
        End If
        LockValue = ecbObj_SetUnlock()
        If log_is_enabled Then
            ServerCallResult("ecbObj_SetUnlock", New Object() {"R" + LockValue.ToString.Trim})
        End If
        If LockValue = 0 Then
            SCO_Client_UnLockForMe = 0
        Else
            SCO_Client_UnLockForMe = 1
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Phisical Writing on CAN_Bus call to DLL
    ''' </summary>
    ''' <param name="DeviceName"></param>
    ''' <param name="ComandoLunghezza"></param>
    ''' <param name="lunghezza"></param>
    ''' <param name="TrasBuf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_GenericaScritturaPacchettoCan_ker(ByRef DeviceName As String, ByRef ComandoLunghezza As Byte, ByRef lunghezza As Integer, ByRef TrasBuf() As Byte) As Short
        'versione 0
        Dim BaudrateChanged As Byte
        ' Configures the kernel line, using the device's 18 high ID bits for the direction towards
        ' the ECU, then sends one packet with the kernel IDEFI id. Only the bitrate result gates
        ' the send. TrasBuf is read from element 0; the result is 1 on success and 0 otherwise.
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersKernel(DeviceName, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Kernel_ToECU, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LIneState_Kernel = False
        Else
            DevIDVAR(DeviceName).LIneState_Kernel = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Kernel = False
        Else
            DevIDVAR(DeviceName).BitRateState_Kernel = True
        End If

        If Not DevIDVAR(DeviceName).BitRateState_Kernel Then
            SCO_GenericaScritturaPacchettoCan_ker = 0
        Else

            If log_is_enabled Then
                Dim params(3) As Object
                params(0) = DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI
                params(1) = ComandoLunghezza
                params(2) = lunghezza
                params(3) = TrasBuf(0)
                ServerCallLog("ecbObj_scritturaPacchettoCan", params)
            End If
            ' ComandoLunghezza and lunghezza are passed through unchanged; the library reads the
            ' buffer starting at TrasBuf(0).
            ValoreRitornato = ecbObj_scritturaPacchettoCan(DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI, ComandoLunghezza, lunghezza, TrasBuf(0))
            If log_is_enabled Then
                ServerCallResult("ecbObj_scritturaPacchettoCan", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                SCO_GenericaScritturaPacchettoCan_ker = 1
            Else
                SCO_GenericaScritturaPacchettoCan_ker = 0
            End If
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Application-side counterpart of the kernel write: both the line result and the bitrate
    ''' result must succeed before the packet is sent.
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettoCan_app(ByVal DeviceName As String, ByRef ComandoLunghezza As Byte, ByRef Lunghezza As Integer, ByRef TrasBuf() As Byte) As Short
        'versione 0
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
            SCO_GenericaScritturaPacchettoCan_app = 0
        Else

            If log_is_enabled Then
                Dim params(3) As Object
                params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
                params(1) = ComandoLunghezza
                params(2) = Lunghezza
                params(3) = TrasBuf(0)
                ServerCallLog("ecbObj_scritturaPacchettoCan", params)
            End If
            ValoreRitornato = ecbObj_scritturaPacchettoCan(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, ComandoLunghezza, Lunghezza, TrasBuf(0))
            If log_is_enabled Then
                ServerCallResult("ecbObj_scritturaPacchettoCan", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                SCO_GenericaScritturaPacchettoCan_app = 1
            Else
                SCO_GenericaScritturaPacchettoCan_app = 0
            End If
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Sends SizeBuff bytes of packet data from Buff(0) in one library call with flags 0, after
    ''' configuring the kernel line; only the bitrate result gates it. Unlike the single-packet
    ''' kernel write, this call does not record the line state.
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettiCan(ByVal DeviceName As String, ByVal SizeBuff As Integer, ByRef Buff() As Byte) As Short
        'versione 0
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersKernel(DeviceName, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Kernel_ToECU, BaudrateChanged, LineSet)

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Kernel = False
        Else
            DevIDVAR(DeviceName).BitRateState_Kernel = True
        End If

        If DevIDVAR(DeviceName).BitRateState_Kernel Then

            If log_is_enabled Then
                Dim params(3) As Object
                params(0) = DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI
                params(1) = SizeBuff
                params(2) = Buff(0)
                params(3) = 0
                ServerCallLog("ecbObj_sendCanPkts", params)
            End If
            ValoreRitornato = ecbObj_sendCanPkts(DevIDVAR(DeviceName).AskBaseCANId_Kernel_IDEFI, SizeBuff, Buff(0), 0)
            If log_is_enabled Then
                ServerCallResult("ecbObj_sendCanPkts", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                SCO_GenericaScritturaPacchettiCan = 1
            Else
                SCO_GenericaScritturaPacchettiCan = 0
            End If
        Else

            SCO_GenericaScritturaPacchettiCan = 0
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Sends one raw frame without a device entry; the caller supplies the bitrates, mask, line
    ''' type and identifier. An extended id is split into its low 11 bits and the 18 bits above
    ''' them: id &amp;H12345 gives &amp;H345 and &amp;H24. Only the 18-bit part goes to the
    ''' configuration call, with answer id 0.
    ''' </summary>
    Public Function SCO_GenericaScritturaPacchettoCan_nodevice(ByVal bitrate As Integer, ByVal databitrate As Integer, ByVal MyMask As Integer, ByVal linestring As String, ByVal flag_id_esteso As Boolean, ByVal id As UInteger, ByVal Lunghezza As Integer, ByVal TrasBuf() As Byte) As Short
        'versione 0
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte
        Dim id_threebytes_18msbits As Integer
        Dim id_11lsbbits As Integer
        Dim lineok As Boolean
        Dim baudrateok As Boolean

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        id_threebytes_18msbits = 0
        If flag_id_esteso Then
            id_11lsbbits = id And &H7FF
            id_threebytes_18msbits = (id And &H1FFFF800) >> 11
        Else
            id_11lsbbits = id
            id_threebytes_18msbits = 0
        End If

        MYsetCANInterfaceParameters_nodevice(bitrate, databitrate, 0, MyMask, linestring, flag_id_esteso, id_threebytes_18msbits, BaudrateChanged, LineSet)

        ' Byte to Boolean: any nonzero value becomes True.
        lineok = LineSet
        baudrateok = BaudrateChanged

        If Not lineok Or Not baudrateok Then
            SCO_GenericaScritturaPacchettoCan_nodevice = 0
        Else

            If log_is_enabled Then
                Dim params(4) As Object
                params(0) = CInt(id)
                params(1) = flag_id_esteso
                params(2) = TrasBuf(0)
                params(3) = Lunghezza
                params(4) = 0
                ServerCallLog("ecbObj_writeBufferToCAN", params)
            End If
            Dim fl_esteso_per_diagnosi As Byte = 0
            If flag_id_esteso Then fl_esteso_per_diagnosi = 1
            ' CInt(id) needs the id to fit in an Int32, which a 29-bit extended identifier does.
            ValoreRitornato = ecbObj_writeBufferToCAN(CInt(id), fl_esteso_per_diagnosi, TrasBuf(0), Lunghezza, 0)
            If log_is_enabled Then
                ServerCallResult("ecbObj_writeBufferToCAN", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                SCO_GenericaScritturaPacchettoCan_nodevice = 1
            Else
                SCO_GenericaScritturaPacchettoCan_nodevice = 0
            End If
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Scrive n byte, poi attende la risposta filtrando l'id.
    ''' Si azzera il buffer in ricezione e si aspetta
    ''' che arrivi un pacchetto entro il timeout.
    ''' </summary>
    ''' <param name="bitrate"></param>
    ''' <param name="databitrate"></param>
    ''' <param name="AnswerBaseCANId"></param>
    ''' <param name="MyMask"></param>
    ''' <param name="linestring"></param>
    ''' <param name="flag_id_esteso"></param>
    ''' <param name="id"></param>
    ''' <param name="Lunghezza"></param>
    ''' <param name="TrasBuf"></param>
    ''' <param name="timeout"></param>
    ''' <param name="pacchettoLetto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_GenericaScritturaELetturaPacchettoCan_nodevice(ByVal bitrate As Integer, ByVal databitrate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal linestring As String, ByVal flag_id_esteso As Boolean, ByVal id As UInteger, ByVal Lunghezza As Integer, ByVal TrasBuf() As Byte, ByVal timeout As UInteger, ByRef pacchettoLetto As TipoPacchettoCan) As Short
        'versione 0
        Dim BaudrateChanged As Byte
        ' Configures the receive side with AnswerBaseCANId and MyMask, sends the frame, then polls
        ' until a frame with data arrives or timeout milliseconds pass. Returns 1 when the send
        ' succeeded and the last read call returned nonzero; otherwise returns 0.
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte
        Dim lineok As Boolean
        Dim baudrateok As Boolean
        Dim id_threebytes_18msbits As Integer
        Dim id_11lsbbits As Integer

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        id_threebytes_18msbits = 0
        If flag_id_esteso Then
            id_11lsbbits = id And &H7FF
            id_threebytes_18msbits = (id And &H1FFFF800) >> 11
        Else
            id_11lsbbits = id
            id_threebytes_18msbits = 0
        End If

        MYsetCANInterfaceParameters_nodevice(bitrate, databitrate, AnswerBaseCANId, MyMask, linestring, flag_id_esteso, id_threebytes_18msbits, BaudrateChanged, LineSet)

        lineok = LineSet
        baudrateok = BaudrateChanged

        If Not lineok Or Not baudrateok Then
            SCO_GenericaScritturaELetturaPacchettoCan_nodevice = 0
        Else

            If log_is_enabled Then
                Dim params(4) As Object
                params(0) = CInt(id)
                params(1) = flag_id_esteso
                params(2) = TrasBuf(0)
                params(3) = Lunghezza
                params(4) = 0
                ServerCallLog("ecbObj_writeBufferToCAN", params)
            End If
            Dim fl_esteso_per_diagnosi As Byte = 0
            If flag_id_esteso Then fl_esteso_per_diagnosi = 1
            ValoreRitornato = ecbObj_writeBufferToCAN(CInt(id), fl_esteso_per_diagnosi, TrasBuf(0), Lunghezza, 0)
            If log_is_enabled Then
                ServerCallResult("ecbObj_writeBufferToCAN", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            Dim ValoreRitornato2 As Byte = 0
            If ValoreRitornato <> 0 Then
                ' Polls without pausing; a timeout of 0 still makes one read, since the condition
                ' is tested after each pass.
                Dim sw As New Stopwatch
                sw.Start()
                Do
                    ' Fresh structures on each pass, so a frame from an earlier pass cannot leak
                    ' into the result.
                    Dim pacchettoLettoU As New TipoPacchettoCan_Ext
                    Dim pacchettoLettoK As New TipoPacchettoCan ''----10/06/2015----
                    pacchettoLettoK.Initialize()
                    Dim PacchettoVuoto As New TipoPacchettoCan ''----10/06/2015----
                    PacchettoVuoto.Initialize()

                    If log_is_enabled Then
                        ServerCallLog("ecbObj_readCanPkt", New Object() {})
                    End If
                    ValoreRitornato2 = ecbObj_readCanPkt(pacchettoLettoU)
                    If log_is_enabled Then
                        ServerCallResult("ecbObj_readCanPkt", New Object() {"R" + ValoreRitornato.ToString.Trim})
                    End If

                    If ValoreRitornato2 <> 0 Then
                        ' Only a frame with at least one data byte ends the wait; the native
                        ' structure's named byte fields are copied into the AByte array.
                        If pacchettoLettoU.Nbytes > 0 Then 'Sia parziali che totali
                            pacchettoLettoK.Idr0 = pacchettoLettoU.Idr0
                            pacchettoLettoK.Idr1 = pacchettoLettoU.Idr1
                            pacchettoLettoK.Idr2 = pacchettoLettoU.Idr2
                            pacchettoLettoK.Idr3 = pacchettoLettoU.Idr3
                            pacchettoLettoK.Nbytes = pacchettoLettoU.Nbytes
                            pacchettoLettoK.AByte(0) = pacchettoLettoU.aByte_B0
                            pacchettoLettoK.AByte(1) = pacchettoLettoU.aByte_B1
                            pacchettoLettoK.AByte(2) = pacchettoLettoU.aByte_B2
                            pacchettoLettoK.AByte(3) = pacchettoLettoU.aByte_B3
                            pacchettoLettoK.AByte(4) = pacchettoLettoU.aByte_B4
                            pacchettoLettoK.AByte(5) = pacchettoLettoU.aByte_B5
                            pacchettoLettoK.AByte(6) = pacchettoLettoU.aByte_B6
                            pacchettoLettoK.AByte(7) = pacchettoLettoU.aByte_B7

                            pacchettoLetto.Initialize()
                            pacchettoLetto = pacchettoLettoK
                            Exit Do
                        Else
                            ' Until a frame arrives, the output holds an initialized empty packet.
                            pacchettoLetto = PacchettoVuoto
                        End If
                    Else
                        pacchettoLetto = PacchettoVuoto
                    End If

                Loop Until sw.ElapsedMilliseconds >= CLng(timeout)
                sw.Stop()
            End If

            If ValoreRitornato <> 0 And ValoreRitornato2 <> 0 Then
                SCO_GenericaScritturaELetturaPacchettoCan_nodevice = 1
            Else
                SCO_GenericaScritturaELetturaPacchettoCan_nodevice = 0
            End If
        End If

        xstop = False
    End Function

    ''' <summary>
    ''' Reads at most one frame, without waiting, after configuring the application line. Returns an
    ''' initialized empty packet if the bitrate could not be set or no frame was available. Each
    ''' return goes through ReturnWrapperForLockedStep, which releases the busy flag.
    ''' </summary>
    Public Function SCO_GenericaLetturaPacchettoCan_app(ByVal DeviceName As String) As TipoPacchettoCan
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte
        Dim pacchettoLetto_Ext As New TipoPacchettoCan_Ext
        Dim pacchettoLett As New TipoPacchettoCan
        pacchettoLett.Initialize()
        Dim PacchettoVuoto_Shared As New TipoPacchettoCan ''----10/06/2015----
        PacchettoVuoto_Shared.Initialize()

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        pacchettoLett.Initialize() ''----10/06/2015----
        PacchettoVuoto_Shared.Initialize() ''----10/06/2015----

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If DevIDVAR(DeviceName).BitRateState_Application Then
            If log_is_enabled Then
                ServerCallLog("ecbObj_readCanPkt", New Object() {})
            End If
            ValoreRitornato = ecbObj_readCanPkt(pacchettoLetto_Ext)
            If log_is_enabled Then
                ServerCallResult("ecbObj_readCanPkt", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                pacchettoLett.Idr0 = pacchettoLetto_Ext.Idr0
                pacchettoLett.Idr1 = pacchettoLetto_Ext.Idr1
                pacchettoLett.Idr2 = pacchettoLetto_Ext.Idr2
                pacchettoLett.Idr3 = pacchettoLetto_Ext.Idr3
                pacchettoLett.Nbytes = pacchettoLetto_Ext.Nbytes
                pacchettoLett.AByte(0) = pacchettoLetto_Ext.aByte_B0
                pacchettoLett.AByte(1) = pacchettoLetto_Ext.aByte_B1
                pacchettoLett.AByte(2) = pacchettoLetto_Ext.aByte_B2
                pacchettoLett.AByte(3) = pacchettoLetto_Ext.aByte_B3
                pacchettoLett.AByte(4) = pacchettoLetto_Ext.aByte_B4
                pacchettoLett.AByte(5) = pacchettoLetto_Ext.aByte_B5
                pacchettoLett.AByte(6) = pacchettoLetto_Ext.aByte_B6
                pacchettoLett.AByte(7) = pacchettoLetto_Ext.aByte_B7
                Return CType(ReturnWrapperForLockedStep(pacchettoLett), TipoPacchettoCan)

            Else
                Return CType(ReturnWrapperForLockedStep(PacchettoVuoto_Shared), TipoPacchettoCan)
            End If
        Else

            Return CType(ReturnWrapperForLockedStep(PacchettoVuoto_Shared), TipoPacchettoCan)
        End If
    End Function

    ''' <summary>
    ''' No-device read: the answer identifier is split into its low 11 bits and, for extended ids,
    ''' the 18 bits above them; both go to the configuration helper before one frame is read. Only
    ''' the bitrate result gates the read.
    ''' </summary>
    Public Function SCO_GenericaLetturaPacchettoCan_nodevice(ByVal BitRate As Integer, ByVal DataBitrate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal LineString As String, ByVal flag_id_esteso As Boolean) As TipoPacchettoCan
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte
        Dim pacchettoLetto_Ext As New TipoPacchettoCan_Ext
        Dim pacchettoLett As New TipoPacchettoCan
        pacchettoLett.Initialize()
        Dim PacchettoVuoto_app As New TipoPacchettoCan ''----10/06/2015----
        PacchettoVuoto_app.Initialize()
        Dim baudrateok As Boolean
        Dim id_threebytes_18msbits As Integer
        Dim id_11lsbbits As Integer

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        pacchettoLett.Initialize() ''----10/06/2015----
        PacchettoVuoto_app.Initialize() ''----10/06/2015----

        id_11lsbbits = 0
        id_threebytes_18msbits = 0
        If flag_id_esteso Then
            id_11lsbbits = AnswerBaseCANId And &H7FF
            id_threebytes_18msbits = (AnswerBaseCANId And &H1FFFF800) >> 11
        Else
            id_11lsbbits = AnswerBaseCANId
            id_threebytes_18msbits = 0
        End If

        MYsetCANInterfaceParameters_nodevice(BitRate, DataBitrate, id_11lsbbits, MyMask, LineString, flag_id_esteso, id_threebytes_18msbits, BaudrateChanged, LineSet)

        'Se il baudrate non è stato cambiato allora ne esco senza fare nulla
        baudrateok = BaudrateChanged

        If baudrateok Then
            If log_is_enabled Then
                ServerCallLog("ecbObj_readCanPkt", New Object() {})
            End If
            ValoreRitornato = ecbObj_readCanPkt(pacchettoLetto_Ext)
            If log_is_enabled Then
                ServerCallResult("ecbObj_readCanPkt", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                pacchettoLett.Idr0 = pacchettoLetto_Ext.Idr0
                pacchettoLett.Idr1 = pacchettoLetto_Ext.Idr1
                pacchettoLett.Idr2 = pacchettoLetto_Ext.Idr2
                pacchettoLett.Idr3 = pacchettoLetto_Ext.Idr3
                pacchettoLett.Nbytes = pacchettoLetto_Ext.Nbytes
                pacchettoLett.AByte(0) = pacchettoLetto_Ext.aByte_B0
                pacchettoLett.AByte(1) = pacchettoLetto_Ext.aByte_B1
                pacchettoLett.AByte(2) = pacchettoLetto_Ext.aByte_B2
                pacchettoLett.AByte(3) = pacchettoLetto_Ext.aByte_B3
                pacchettoLett.AByte(4) = pacchettoLetto_Ext.aByte_B4
                pacchettoLett.AByte(5) = pacchettoLetto_Ext.aByte_B5
                pacchettoLett.AByte(6) = pacchettoLetto_Ext.aByte_B6
                pacchettoLett.AByte(7) = pacchettoLetto_Ext.aByte_B7
                Return CType(ReturnWrapperForLockedStep(pacchettoLett), TipoPacchettoCan)

            Else
                Return CType(ReturnWrapperForLockedStep(PacchettoVuoto_app), TipoPacchettoCan)
            End If
        Else

            Return CType(ReturnWrapperForLockedStep(PacchettoVuoto_app), TipoPacchettoCan)
        End If
    End Function

    ''' <summary>
    ''' Kernel read: uses the device's 18 high ID bits for the direction towards the PC, while the
    ''' kernel writes use those for the direction towards the ECU; this call does not record the
    ''' line state.
    ''' </summary>
    Public Function SCO_GenericaLetturaPacchettoCan_ker(ByVal DeviceName As String) As TipoPacchettoCan
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim ValoreRitornato As Byte
        Dim pacchettoLetto_Ext As New TipoPacchettoCan_Ext
        Dim pacchettoLett As New TipoPacchettoCan
        pacchettoLett.Initialize()
        Dim PacchettoVuoto_Shared As New TipoPacchettoCan ''----10/06/2015----
        PacchettoVuoto_Shared.Initialize()

        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        pacchettoLett.Initialize() ''----10/06/2015----
        PacchettoVuoto_Shared.Initialize() ''----10/06/2015----

        MYsetCANInterfaceParametersKernel(DeviceName, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Kernel_ToPC, BaudrateChanged, LineSet)

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Kernel = False
        Else
            DevIDVAR(DeviceName).BitRateState_Kernel = True
        End If

        If DevIDVAR(DeviceName).BitRateState_Kernel Then
            If log_is_enabled Then
                ServerCallLog("ecbObj_readCanPkt", New Object() {})
            End If
            ValoreRitornato = ecbObj_readCanPkt(pacchettoLetto_Ext)
            If log_is_enabled Then
                ServerCallResult("ecbObj_readCanPkt", New Object() {"R" + ValoreRitornato.ToString.Trim})
            End If

            If ValoreRitornato <> 0 Then
                pacchettoLett.Idr0 = pacchettoLetto_Ext.Idr0
                pacchettoLett.Idr1 = pacchettoLetto_Ext.Idr1
                pacchettoLett.Idr2 = pacchettoLetto_Ext.Idr2
                pacchettoLett.Idr3 = pacchettoLetto_Ext.Idr3
                pacchettoLett.Nbytes = pacchettoLetto_Ext.Nbytes
                pacchettoLett.AByte(0) = pacchettoLetto_Ext.aByte_B0
                pacchettoLett.AByte(1) = pacchettoLetto_Ext.aByte_B1
                pacchettoLett.AByte(2) = pacchettoLetto_Ext.aByte_B2
                pacchettoLett.AByte(3) = pacchettoLetto_Ext.aByte_B3
                pacchettoLett.AByte(4) = pacchettoLetto_Ext.aByte_B4
                pacchettoLett.AByte(5) = pacchettoLetto_Ext.aByte_B5
                pacchettoLett.AByte(6) = pacchettoLetto_Ext.aByte_B6
                pacchettoLett.AByte(7) = pacchettoLetto_Ext.aByte_B7
                Return CType(ReturnWrapperForLockedStep(pacchettoLett), TipoPacchettoCan)

            Else
                Return CType(ReturnWrapperForLockedStep(PacchettoVuoto_Shared), TipoPacchettoCan)
            End If
        Else

            Return CType(ReturnWrapperForLockedStep(PacchettoVuoto_Shared), TipoPacchettoCan)
        End If
    End Function

    ''' <summary>
    ''' Return True if it is the turn of this Client to talk with the Server
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_ServerIsAccessible() As Boolean

        ' Takes no busy flag because it is called from inside sections that already hold it: the
        ' lock request, the start-address read and the connection check. Waiting here would spin
        ' until the 10 s timeout. Only a return value of exactly 1 counts as access.
        If log_is_enabled Then
            ServerCallLog("ecbObj_IsMyTurn", New Object() {})
        End If
        Dim ret As Byte = ecbObj_IsMyTurn()
        If log_is_enabled Then
            ServerCallResult("ecbObj_IsMyTurn", New Object() {"R" + ret.ToString.Trim})
        End If
        Return ret = 1
    End Function

    ''' <summary>
    ''' Returns whether the library reports a connection, with side effects on the key. A
    ''' disconnection invalidates the cached key, and a connection without a valid key triggers a
    ''' key read. With forceread, a key already read is read again, but only when it is this
    ''' client's turn.
    ''' </summary>
    Public Function SCO_IlClientEstConnessoAlServer(Optional forceread As Boolean = False) As Boolean
        Dim Stato_Client_Connesso_Server As Boolean
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True
        If log_is_enabled Then
            ServerCallLog("ecbObj_isConnected", New Object() {})
        End If
        Dim ret As Byte = ecbObj_isConnected()
        If log_is_enabled Then
            ServerCallResult("ecbObj_isConnected", New Object() {"R" + ret.ToString.Trim})
        End If
        ' Only the value 1 counts as connected.
        Stato_Client_Connesso_Server = (ret = 1)
        If Not Stato_Client_Connesso_Server Then
            Svalida_RisultatoLetturaAutorizzazioni()
        ElseIf Not RisultatoLetturaAutorizzazioni Then
            If log_is_enabled Then
                ServerCallLog("ecbObj_readHwPermissionKeyWithFlag", New Object() {ArrayAutorizzazioniInterno(1), 31, 1})
            End If
            ret = ecbObj_readHwPermissionKeyWithFlag(ArrayAutorizzazioniInterno(1), 31, 1)
            If log_is_enabled Then
                ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" + ret.ToString.Trim})
            End If
            RisultatoLetturaAutorizzazioni = (ret <> 0)
            SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
        Else
            If forceread Then
                If log_is_enabled Then
                    OperationBackground.AddOperation("Checking the connection with forced reading")
                End If
                If SCO_ServerIsAccessible() Then
                    If log_is_enabled Then
                        ServerCallLog("ecbObj_readHwPermissionKeyWithFlag", New Object() {ArrayAutorizzazioniInterno(1), 31, 1})
                    End If
                    ret = ecbObj_readHwPermissionKeyWithFlag(ArrayAutorizzazioniInterno(1), 31, 1)
                    If log_is_enabled Then
                        ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" + ret.ToString.Trim})
                    End If
                    RisultatoLetturaAutorizzazioni = (ret <> 0)
                    SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
                End If
                If log_is_enabled Then
                    OperationBackground.RemoveLastOperation()
                End If
            End If
        End If
        ' Returns the connection state, not the result of the key read.
        Return CBool(ReturnWrapperForLockedStep(Stato_Client_Connesso_Server))
    End Function

    ''' <summary>
    ''' Asks the library whether the interface is present, without taking the busy flag. When the
    ''' answer is not 1 and the last error code is -2, the previous answer is kept: a previous 1
    ''' followed by 0 with error -2 returns True.
    ''' </summary>
    Public Function SCO_InterfacciaCollegata() As Boolean
        Dim message_interface_plugged As Byte
        If log_is_enabled Then
            ServerCallLog("ecbObj_interfaceIsPresent", New Object() {})
        End If
        message_interface_plugged = ecbObj_interfaceIsPresent()
        If log_is_enabled Then
            ServerCallResult("ecbObj_interfaceIsPresent", New Object() {"R" + message_interface_plugged.ToString.Trim})
        End If
        If message_interface_plugged <> 1 Then
            If Exists_ecbObj_getErrorCodeLastOperation Then
                If log_is_enabled Then
                    ServerCallLog("ecbObj_getErrorCodeLastOperation", New Object() {})
                End If
                Dim subCode As Integer = 0
                Dim rValue As Integer = ecbObj_getErrorCodeLastOperation(subCode)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_getErrorCodeLastOperation", New Object() {"E" + rValue.ToString.Trim})
                End If
                Select Case rValue
                    Case -2
                        'nessuna informazione precisa: deve essere considerata la precedente ottenuta
                        message_interface_plugged = risultato_interface_plugged
                End Select
            End If
        End If
        risultato_interface_plugged = message_interface_plugged
        Return message_interface_plugged = 1
    End Function

    ''' <summary>
    ''' Fills the diagnostic flags by checking, in order, the connection, the server turn, interface
    ''' presence, line and bitrate, the static table address and the firmware ID. It exits at the
    ''' first failing stage and leaves later ByRef flags with the values the caller passed in. For
    ''' this reason MessaggioProblemaComunicazione initializes them all to True.
    ''' </summary>
    Public Sub AnalisiProblemiDiComunicazione(ByVal DeviceName As String,
                                              ByRef InterfaceIsPresent As Boolean,
                                              ByRef ClientIsConnectedToServer As Boolean,
                                              ByRef DialogueWithServerIsAllowed As Boolean,
                                              ByRef LineStatus As Boolean,
                                              ByRef BitRateStatus As Boolean,
                                              ByRef StaticTableStartAddressStatus As Boolean,
                                              ByRef ELFStatus As Boolean,
                                              ByRef ELFError As String)
        Dim Start_Address As AddressS

        ' Defaults for flags that an early exit would otherwise leave unset; LineStatus and
        ' BitRateStatus are not set until their checks run.
        InterfaceIsPresent = True 'eventuali controlli futuri
        DialogueWithServerIsAllowed = True
        StaticTableStartAddressStatus = True
        ELFStatus = True
        ELFError = ""

        If SCO_IlClientEstConnessoAlServer(False) Then
            ClientIsConnectedToServer = True
        Else
            ClientIsConnectedToServer = False
            Exit Sub
        End If

        If log_is_enabled Then OperationBackground.AddOperation("Analysis of communication problems")

        ' Checked before any device-specific step; without the turn, nothing else is tested.
        DialogueWithServerIsAllowed = SCO_ServerIsAccessible() '26/04/2023

        If log_is_enabled Then OperationBackground.RemoveLastOperation()

        If Not DialogueWithServerIsAllowed Then Exit Sub

        If DeviceName = "" Then
            Exit Sub
        End If

        ' Interface presence is only asked for devices whose application line is not plain
        ' ISO-CAN.
        If DevIDVAR(DeviceName).LineString_Application <> LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan) Then
            InterfaceIsPresent = SCO_InterfacciaCollegata()
        End If

        Start_Address = New AddressS
        ' A forced read reconfigures the application line and reruns the firmware check,
        ' refreshing the application line and bitrate states and the SourceError used below; the
        ' kernel states come from the last kernel call.
        Start_Address = SCO_get_indirizzo_inizio_tab_statica(True, DeviceName, True, True)

        If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).LIneState_Kernel Then
            LineStatus = False
            Exit Sub
        Else
            LineStatus = True
        End If

        If Not DevIDVAR(DeviceName).BitRateState_Application Or Not DevIDVAR(DeviceName).BitRateState_Kernel Then
            BitRateStatus = False
            Exit Sub
        Else
            BitRateStatus = True
        End If

        ' Reads the cached address that the forced read has just stored or invalidated.
        If Not DevIDVAR(DeviceName).StaticTableStartAddress.IsOK Then
            StaticTableStartAddressStatus = False
        Else
            StaticTableStartAddressStatus = True
        End If

        If Not DevIDVAR(DeviceName).ElfOriented Then
            ELFStatus = True
            ELFError = ""
        Else
            ' SourceError 1 becomes 'DEV FW ID:' with the expected value, a line break, then 'ECU
            ' FW ID:' with the value read; SourceError 2 reports that no ID location was defined.
            If DevIDVAR(DeviceName).SourceError > 0 Then
                StaticTableStartAddressStatus = True
                ELFError = ""
                Select Case DevIDVAR(DeviceName).SourceError
                    Case 1
                        ELFError &= "DEV FW ID:" & DevIDVAR(DeviceName).SourceIDValue & vbCrLf & "ECU FW ID:" & DevIDVAR(DeviceName).SourceErrorText
                    Case 2
                        ELFError &= "DEV FW ID ?"
                End Select
            Else
                ELFError = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the cached key unless no valid read exists or ForzaLetturaReale is set. In that case
    ''' it clears the caller's array, reads the key into the internal buffer and updates the failure
    ''' reason. Either way, arrayAutorizzazioni ends up referring to the internal array itself, so
    ''' later reads change what the caller holds. The result is whether the key is valid.
    ''' </summary>
    Public Function SCO_LeggiAutorizzazioni(ByRef arrayAutorizzazioni() As Byte, ByVal ForzaLetturaReale As Boolean) As Boolean
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True
        If Me.RisultatoLetturaAutorizzazioni And Not ForzaLetturaReale Then
            arrayAutorizzazioni = ArrayAutorizzazioniInterno
        Else
            Array.Clear(arrayAutorizzazioni, 0, arrayAutorizzazioni.Length)
            If log_is_enabled Then
                ServerCallLog("ecbObj_readHwPermissionKeyWithFlag", New Object() {ArrayAutorizzazioniInterno(1), 31, 1})
            End If
            Dim risultatoOperazione As Byte = ecbObj_readHwPermissionKeyWithFlag(ArrayAutorizzazioniInterno(1), 31, 1)
            arrayAutorizzazioni = ArrayAutorizzazioniInterno
            If log_is_enabled Then
                ServerCallResult("ecbObj_readHwPermissionKeyWithFlag", New Object() {"R" + risultatoOperazione.ToString.Trim})
            End If

            Me.RisultatoLetturaAutorizzazioni = ((risultatoOperazione <> 0))
            SeNecessarioRilevaCausaFallimentoLetturaAutorizzazioni()
        End If
        Return CBool(ReturnWrapperForLockedStep(RisultatoLetturaAutorizzazioni))

    End Function

    ''' <summary>
    ''' Get the value of a a variable passing the addr#
    ''' </summary>
    ''' <param name="Riferimento"></param>
    ''' <param name="valoreTrovato"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_get_valore_da_posizione_tab_statica(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Riferimento As String, ByRef valoreTrovato As ULong) As Boolean
        ' Locking wrapper around the reference-to-value read; the flag is released after the inner
        ' read returns.
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Return CBool(ReturnWrapperForLockedStep(SCO_get_valore_da_posizione_tab_statica_v5(on_line_mode, DeviceName, Riferimento, valoreTrovato)))

    End Function

    ''' <summary>
    ''' Resolves the reference to an address and a size, then reads and decodes that many bytes.
    ''' Returns True only if both steps succeed; otherwise valoreTrovato is left untouched.
    ''' </summary>
    Private Function SCO_get_valore_da_posizione_tab_statica_v5(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Riferimento As String, ByRef valoreTrovato As ULong) As Boolean
        Dim IndirizzoReale As New AddressS
        Dim valoreLetto As ULong
        Dim nbyte As Integer
        Dim nbyteLetti As Integer
        If DeviceName = "" Then Return False
        SCO_get_valore_da_posizione_tab_statica_v5 = False
        If SCO_get_indirizzo_reale_da_Riferimento_v5(on_line_mode, DeviceName, Riferimento, IndirizzoReale, nbyte, True) Then
            ' Scratch buffer, resized by the read.
            Dim coso() As Byte = {}
            If ReadDataCAN_Interno(on_line_mode, DeviceName, IndirizzoReale.ReadOnlyAddressValue, nbyte, nbyteLetti, valoreLetto, coso) Then
                valoreTrovato = valoreLetto
                SCO_get_valore_da_posizione_tab_statica_v5 = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads and decodes Nbyte bytes from an absolute address without taking the busy flag, unlike
    ''' most public readers.
    ''' </summary>
    Public Function SCO_get_valore_da_indirizzo_assoluto(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal indirizzo_della_variabile As ULong, ByVal Nbyte As Integer, ByRef valoreTrovato As ULong) As Boolean
        Dim NbyteLetti As Integer
        Dim valoreLetto As ULong
        Dim coso() As Byte = {}
        If ReadDataCAN_Interno(on_line_mode, DeviceName, indirizzo_della_variabile, Nbyte, NbyteLetti, valoreLetto, coso) Then
            valoreTrovato = valoreLetto
            SCO_get_valore_da_indirizzo_assoluto = True
        Else
            SCO_get_valore_da_indirizzo_assoluto = False
        End If
    End Function

    ''' <summary>
    ''' Get the real address for ECU table static
    ''' </summary>
    ''' <param name="Riferimento"></param>
    ''' <returns></returns>
    Public Function SCO_get_indirizzo_reale_da_Riferimento(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Riferimento As String, ByRef IndirizzoReale As AddressS, ByRef Nbyte As Integer) As Boolean

        ' Locking wrapper for the reference-to-address resolution, with the firmware ID read
        ' enabled.
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Return CBool(ReturnWrapperForLockedStep(SCO_get_indirizzo_reale_da_Riferimento_v5(on_line_mode, DeviceName, Riferimento, IndirizzoReale, Nbyte, True)))
    End Function

    ''' <summary>
    ''' Turns a reference into an absolute address and a byte size. With AddressMapLocation 0, or 2
    ''' with a numeric reference, the reference indexes a static table of 6-byte entries: index 10
    ''' with table start &amp;H1000 reads 6 bytes at &amp;H103C. With 2 and a name, the device's
    ''' variable map gives address and size. Any other map location returns False.
    ''' </summary>
    Private Function SCO_get_indirizzo_reale_da_Riferimento_v5(ByVal ofline As Boolean, ByVal DeviceName As String, ByVal Riferimento As String, ByRef IndirizzoReale As AddressS, ByRef Nbyte As Integer, Optional ByVal DoRead32ByteID As Boolean = True) As Boolean
        Dim errore As Boolean
        Dim out_address As ULong
        If DeviceName = "" Then Return False
        Dim appo_add As Integer = 0
        Dim Dati() As Byte = {}
        SCO_get_indirizzo_reale_da_Riferimento_v5 = False
        ' Nbyte is reset first, so a failed resolution reports size 0.
        Nbyte = 0
        Select Case DevIDVAR(DeviceName).AddressMapLocation
            Case 0
                Dim StartAddress As AddressS

                StartAddress = SCO_get_indirizzo_inizio_tab_statica_v5_1(ofline, DeviceName, False, DoRead32ByteID)
                If Not StartAddress.IsOK Then Exit Function

                Dim appo_add2 As Integer
                ' Val reads the leading number of the reference, so '10' gives entry 10.
                appo_add2 = Val(Riferimento)

                ' The 6-byte entry comes back 1-based; IndirizzoCalcoloProtetto decodes the
                ' address from its first GetStaticTableAddressSize bytes.
                If ReadCAN_versioni_Interno(ofline, DeviceName, Convert.ToUInt64(StartAddress.ReadOnlyAddressValue + appo_add2 * 6), 6, Dati, errore) > 0 Then
                    IndirizzoReale = IndirizzoCalcoloProtetto(Dati, DevIDVAR(DeviceName).GetStaticTableAddressSize, DevIDVAR(DeviceName).LSBMSB, DevIDVAR(DeviceName).ForceTSAddressToMSBLSB)
                    If Not IndirizzoReale.IsOK Then Exit Function
                    SCO_get_indirizzo_reale_da_Riferimento_v5 = True
                    ' The byte after the address holds the size in its low 7 bits: with a 4-byte
                    ' address, Dati(5) = &H82 gives Nbyte 2.
                    Nbyte = CShort(Dati(DevIDVAR(DeviceName).GetStaticTableAddressSize + 1) And &H7F)
                Else
                    'messaggioerrore
                    Dim appo As String = ""
                    For i As Integer = 0 To UBound(Dati)
                        appo &= Str(Dati(i))
                    Next
                End If
            Case 2
                If IsNumeric(Riferimento) Then
                    Dim StartAddress As AddressS
                    StartAddress = SCO_get_indirizzo_inizio_tab_statica_v5_1(ofline, DeviceName, False, DoRead32ByteID)
                    If StartAddress.IsOK Then
                        Dim appo_add2 As Integer
                        appo_add2 = Val(Riferimento)

                        If ReadCAN_versioni_Interno(ofline, DeviceName, Convert.ToUInt64(StartAddress.ReadOnlyAddressValue + appo_add2 * 6), 6, Dati, errore) > 0 Then
                            IndirizzoReale = IndirizzoCalcoloProtetto(Dati, DevIDVAR(DeviceName).GetStaticTableAddressSize, DevIDVAR(DeviceName).LSBMSB, DevIDVAR(DeviceName).ForceTSAddressToMSBLSB)
                            If IndirizzoReale.IsOK Then
                                SCO_get_indirizzo_reale_da_Riferimento_v5 = True
                                Nbyte = CShort(Dati(DevIDVAR(DeviceName).GetStaticTableAddressSize + 1) And &H7F)
                            End If
                        Else
                            'messaggioerrore
                            Dim appo As String = ""
                            For i As Integer = 0 To UBound(Dati)
                                appo &= Str(Dati(i))
                            Next
                        End If
                    End If
                Else
                    Dim OffsetInMap As Integer = -1
                    ' OffsetInMap stays -1 when the name is not found. The address is set even
                    ' then, and only the return value tells the caller whether it can be used.
                    DevIDVAR(DeviceName).GetVariableMapAT(Riferimento, "", "", OffsetInMap, out_address, Nbyte, appo_add)
                    IndirizzoReale.SetAddress(out_address)
                    If OffsetInMap >= 0 And Nbyte > 0 Then
                        SCO_get_indirizzo_reale_da_Riferimento_v5 = True
                    ElseIf OffsetInMap >= 0 Then
                        If Nbyte <= 0 Then
                            'dimensione del canale non trovata nel file sorgente
                        End If
                    End If
                End If
        End Select

    End Function

    ''' <summary>
    ''' Copies EndByte - StartByte + 1 bytes, read from Byteiniziotabella + StartByte, into row
    ''' indice_finestra of the matrix, starting at column StartByte. It reads 8 bytes at a time
    ''' while at least 8 remain, then byte by byte; StartByte 2 and EndByte 20 give 19 bytes, read
    ''' as 8, 8, 1, 1, 1. Each read takes the busy flag through SCO_ReadCAN_versioni.
    ''' </summary>
    Public Function Download_From_ECU_Memory_bytes(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Byteiniziotabella As ULong, ByVal StartByte As ULong, ByVal EndByte As Long, ByRef local_tabella_array(,) As Byte, ByVal indice_finestra As Short) As Boolean
        Dim result_succeeded As Boolean
        If StartByte = 0 Then
            SuperDebugPrint("Come è potuto succedere?")
        End If

        Download_From_ECU_Memory_bytes = False
        ' Any runtime error, such as a column beyond the matrix, jumps to Error2 and returns
        ' False.
        On Error GoTo Error2

        Dim i As Long
        Dim index_matrix As Long
        Dim error_condition As Short = 10 'error_condition=10 don't do action
        Dim IniLetturaInCanByte As ULong
        Dim SizeDatiLettiBuffRx As Long

        Dim CANRxBuffer() As Byte
        Dim SizeDaLeggere As Long

        SizeDaLeggere = EndByte - StartByte + 1
        IniLetturaInCanByte = Byteiniziotabella + StartByte

        SizeDatiLettiBuffRx = 0
        ' condizione di Start
        index_matrix = StartByte

        ' Loops while at least 8 bytes remain: with 19 to read, it stops once 16 are read, since
        ' 16 is greater than 19 - 8.
        Do While (SizeDatiLettiBuffRx <= SizeDaLeggere - 8)

            'Svuoto il Buff in Ricezione
            CANRxBuffer = New Byte() {}

            If SCO_ReadCAN_versioni(on_line_mode, DeviceName, IniLetturaInCanByte, 8, CANRxBuffer, result_succeeded) <> 8 Then
                error_condition = 11
                Exit Do
            Else
                IniLetturaInCanByte = IniLetturaInCanByte + 8L
                SizeDatiLettiBuffRx = SizeDatiLettiBuffRx + 8

                For i = 1 To 8
                    local_tabella_array(indice_finestra, index_matrix) = CANRxBuffer(i)
                    index_matrix = index_matrix + 1
                Next
            End If
        Loop

        Dim resto As Long = SizeDaLeggere - SizeDatiLettiBuffRx
        For i = 1 To resto
            Dim Dato_letto() As Byte = {}

            If SCO_ReadCAN_versioni(on_line_mode, DeviceName, IniLetturaInCanByte, 1, Dato_letto, result_succeeded) <> 1 Then
                error_condition = 11
                Exit For
            Else
                IniLetturaInCanByte = IniLetturaInCanByte + 1
                SizeDatiLettiBuffRx = SizeDatiLettiBuffRx + 1
                local_tabella_array(indice_finestra, index_matrix) = Dato_letto(1)
                index_matrix = index_matrix + 1
            End If
        Next

        ' funzione terminata con successo
        If error_condition = 0 Or error_condition = 10 Then
            Return True
        End If
        Return False

Uscita:
        Exit Function

Error2:
        Resume Uscita
    End Function

    ''' <summary>
    ''' Splits DatatoWrite into NByte bytes in the order lsbmsb asks for and writes them through the
    ''' Integer overload. The start index is whatever NETsplitNumberToArrayOfBytes leaves in Index.
    ''' Any exception is swallowed, so the caller gets no feedback.
    ''' </summary>
    Public Sub WriteCAN_numero_versioni(ByVal DeviceName As String, ByVal AddToWrite As ULong, ByVal DatatoWrite As ULong, ByVal NByte As Integer, ByVal lsbmsb As Boolean)
        Try
            Dim DatatoWriteBytes((NByte)) As Byte
            Dim Index As Integer
            Index = 0
            If NETsplitNumberToArrayOfBytes(DatatoWrite, NByte, Index, DatatoWriteBytes, lsbmsb) Then
                SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, AddToWrite, DatatoWriteBytes, Index, NByte)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub WriteCAN_Hex_versioni(ByVal DeviceName As String, ByVal AddToWrite As ULong, ByVal DataToWriteHexString As String, ByVal NByte As Integer, Optional ByVal Blocksize As Integer = 4, Optional ByVal msPause As Integer = 20)
        ' Evita il rischio di scrivere ottanto, nella maniera in cui VB scrive gli interi.
        Dim BufferDaScrivere() As Byte

        ' Builds a 1-based buffer in the device's byte order, so the chunked writer below starts
        ' at index 1.
        BufferDaScrivere = ONEBASED_BUFFER_FROM_HEX(DeviceName, DataToWriteHexString, NByte)

        WriteCAN_XBasedBuffer(DeviceName, AddToWrite, BufferDaScrivere, 1, NByte, Blocksize, msPause)

    End Sub

    ''' <summary>
    ''' Writes NByte bytes from XBasedDataBuffer(StartIndex) onward. A 1-, 2-, 4- or 8-byte write
    ''' that fits the block limit goes out in one call. Otherwise the limit is clamped to 1..8, and
    ''' to at most 2 for 3, 5, 6 or 7 bytes, and the data goes out in blocks with msPause ms
    ''' (clamped to 0..1000) after each. Six bytes with limit 4 go as 2, 2, 2 at offsets 0, 2 and 4;
    ''' ten bytes go as 4, 4, 2.
    ''' </summary>
    Public Sub WriteCAN_XBasedBuffer(ByVal DeviceName As String, ByVal AddToWrite As ULong, ByVal XBasedDataBuffer() As Byte, ByVal StartIndex As Integer, ByVal NByte As Integer, Optional ByVal BlockLimitsize As Integer = 4, Optional ByVal msPause As Integer = 20)

        'esistono scritture protette su Cat, proprio causa a monte! quindi è lecito non fare controlli in più
        'dopo aver fatto le prove, il valore ideale di blocksize risulta essere 8

        If NByte <= BlockLimitsize And (NByte = 1 Or NByte = 2 Or NByte = 4 Or NByte = 8) Then
            SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, AddToWrite, XBasedDataBuffer, StartIndex, NByte)
            Exit Sub
        End If

        If BlockLimitsize < 1 Then
            BlockLimitsize = 1
        End If

        If BlockLimitsize > 8 Then
            BlockLimitsize = 8
        End If

        Select Case NByte
            Case 3, 5, 6, 7
                If BlockLimitsize > 2 Then
                    BlockLimitsize = 2
                End If
        End Select

        Dim Scrtto2 As UInt64
        If msPause < 0 Then
            msPause = 0
        End If
        If msPause > 1000 Then
            msPause = 1000
        End If

        'se non siamo in codeword è possibile avere un resto > 0 => non scritto e quindi dobbiamo
        'inviare dei messaggi per arrivare a una codeword.
        '.1.Caso in cui i byte disponibili NO_WrittenByte sono <= del BlockLimitsize
        '.2.Caso in cui i byte disponibili NO_WrittenByte sono > del BlockLimitsize
        Dim NO_WrittenByte As Integer = NByte
        Dim index_FROM_BufferDaScrivere As Integer = 1

        Do
            ' Target address of the current block; index_FROM_BufferDaScrivere is 1-based, hence
            ' the -1.
            Scrtto2 = AddToWrite + index_FROM_BufferDaScrivere - 1
            If NO_WrittenByte > BlockLimitsize Then '.2
                Dim WriteBUff(BlockLimitsize - 1) As Byte
                ' Each block is copied into a fresh 0-based array and written with start index 0.
                System.Array.ConstrainedCopy(XBasedDataBuffer, (StartIndex + index_FROM_BufferDaScrivere) - 1, WriteBUff, 0, BlockLimitsize)
                SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, Scrtto2, WriteBUff, 0, BlockLimitsize)
                ' The pause also follows the last block.
                Threading.Thread.Sleep(msPause)
                NO_WrittenByte = NO_WrittenByte - BlockLimitsize
                index_FROM_BufferDaScrivere = index_FROM_BufferDaScrivere + BlockLimitsize
            ElseIf NO_WrittenByte <= 0 Then '.1
                Exit Do
            Else '.1
                Dim WriteBUff(NO_WrittenByte - 1) As Byte
                System.Array.ConstrainedCopy(XBasedDataBuffer, (StartIndex + index_FROM_BufferDaScrivere) - 1, WriteBUff, 0, NO_WrittenByte)
                SCO_WriteCAN_ArrayBytes_Versioni(DeviceName, Scrtto2, WriteBUff, 0, NO_WrittenByte)
                Threading.Thread.Sleep(msPause)
                index_FROM_BufferDaScrivere = index_FROM_BufferDaScrivere + NO_WrittenByte
                NO_WrittenByte = 0
            End If
        Loop While NO_WrittenByte > 0
    End Sub

    ''' <summary>
    ''' Converts a hex string to a 1-based buffer of nbyte bytes in the device's byte order. Text up
    ''' to and including the first '0X' is dropped, and the rest is zero-padded on the left and cut
    ''' to its last nbyte*2 digits. For nbyte 2, '0x1A3' becomes '01A3', giving 01 A3 when LSBMSB is
    ''' False and A3 01 when it is True.
    ''' </summary>
    Public Function ONEBASED_BUFFER_FROM_HEX(ByVal devicename As String, ByVal DataToWriteString As String, ByVal nbyte As Integer) As Byte()
        Dim BufferDaScrivere() As Byte
        Dim start, index_BYTES As Short

        DataToWriteString = UCase(DataToWriteString)
        DataToWriteString = Trim(DataToWriteString)

        'verifica che l'utente non presenti uno 0x
        If InStr(DataToWriteString, "0X") <> 0 Then
            DataToWriteString = Mid(DataToWriteString, InStr(DataToWriteString, "0X") + 2)
        End If

        DataToWriteString = New String("0"c, nbyte * 2) & DataToWriteString
        ' Longer input loses its leftmost digits here.
        DataToWriteString = Right(DataToWriteString, nbyte * 2)

        ReDim BufferDaScrivere((nbyte))

        'Conversione del vettore uscente da base-0 a base-1 (c'e' un +1)
        If Not DevIDVAR(devicename).LSBMSB Then
            start = 1
            index_BYTES = 0
            ' Steps through the digit pairs from the left; a non-hex pair makes CByte raise
            ' InvalidCastException.
            Do While start < Len(DataToWriteString)
                index_BYTES = index_BYTES + 1
                BufferDaScrivere(index_BYTES) = CByte("&H" & Mid(DataToWriteString, start, 2))
                start = start + 2
            Loop
        Else
            ' Steps from the last digit pair back to the first, so the least significant byte
            ' lands at index 1.
            start = Len(DataToWriteString) - 1
            index_BYTES = 0
            Do While start > 0
                index_BYTES = index_BYTES + 1
                BufferDaScrivere(index_BYTES) = CByte("&H" & Mid(DataToWriteString, start, 2))
                start = start - 2
            Loop
        End If
        Return BufferDaScrivere

    End Function

    ''' <summary>
    ''' Lettura da base 1.
    ''' il risultato è da -1 a 2^64
    ''' </summary>
    ''' <param name="on_line_mode"></param>
    ''' <param name="DeviceName"></param>
    ''' <param name="AddToRead"></param>
    ''' <param name="NByte"></param>
    ''' <param name="NByteLetti"></param>
    ''' <param name="valoreTrovato"></param>
    ''' <param name="CANRxBuffer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_ReadDataCAN(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal AddToRead As ULong, ByVal NByte As Integer, ByRef NByteLetti As Integer, ByRef valoreTrovato As ULong, ByRef CANRxBuffer() As Byte) As Boolean
        ' Locking wrapper around ReadDataCAN_Interno; an empty device name returns before the flag
        ' is taken.
        If DeviceName = "" Then Return False ' dir che sono OK, così l'utente non legge variabili non esistenti
        If xstop Then 'se questa routine è occupata attendo
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Return CBool(ReturnWrapperForLockedStep(ReadDataCAN_Interno(on_line_mode, DeviceName, AddToRead, NByte, NByteLetti, valoreTrovato, CANRxBuffer)))

    End Function

    ''' <summary>
    ''' Reads NByte bytes and decodes them as an unsigned number. Gives True with the value for
    ''' sizes 1, 2, 4 and 8, and True with 0 for any other size, where only the raw buffer carries
    ''' the data. Gives False with 0 if the read fails or returns a different count.
    ''' </summary>
    Private Function ReadDataCAN_Interno(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal AddToRead As ULong, ByVal NByte As Integer, ByRef NByteLetti As Integer, ByRef valoreTrovato As ULong, ByRef CANRxBuffer() As Byte) As Boolean
        Dim errore As Boolean
        NByteLetti = 0
        If AddToRead < 0 Then
            valoreTrovato = 0
            Return False
        End If

        NByteLetti = ReadCAN_versioni_Interno(on_line_mode, DeviceName, AddToRead, NByte, CANRxBuffer, errore)
        If NByteLetti <= 0 Or errore Then
            valoreTrovato = 0
            Return False
        End If

        If NByte <> NByteLetti Then
            valoreTrovato = 0
            Return False
        End If

        If NByte > 8 Then
            valoreTrovato = 0
            Return True
        End If

        Dim FinalBuff() As Byte = {}
        Array.Resize(FinalBuff, NByte)

        Array.ConstrainedCopy(CANRxBuffer, 1, FinalBuff, 0, NByte)

        ' BitConverter decodes in machine order, which is little-endian on Windows x86/x64, so
        ' big-endian devices (LSBMSB False) are reversed first. Bytes 12 34 give &H1234 when
        ' LSBMSB is False and &H3412 when it is True.
        If Not DevIDVAR(DeviceName).LSBMSB Then
            Array.Reverse(FinalBuff)
        End If
        Try
            Select Case NByte
                Case 1
                    valoreTrovato = FinalBuff(0)
                    Return True
                Case 2
                    valoreTrovato = BitConverter.ToUInt16(FinalBuff, 0)
                    Return True
                Case 4
                    valoreTrovato = BitConverter.ToUInt32(FinalBuff, 0)
                    Return True
                Case 8
                    valoreTrovato = BitConverter.ToUInt64(FinalBuff, 0)
                    Return True
                Case Else
                    valoreTrovato = 0
                    Return True
            End Select
        Catch ex As Exception
            valoreTrovato = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Locking wrapper around ReadSWNameString_Interno.
    ''' </summary>
    Public Function SCO_ReadSWNAmeString(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal address As ULong, ByVal nByte As Integer, ByRef Nome As String) As Boolean
        If DeviceName = "" Then Return False ' dir che sono OK, così l'utente non legge variabili non esistenti
        If xstop Then 'se questa routine è occupata attendo
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If
        xstop = True

        Return CBool(ReturnWrapperForLockedStep(ReadSWNameString_Interno(DeviceName, address, nByte, Nome)))

    End Function

    ''' <summary>
    ''' Reads nByte bytes as a zero-terminated UTF-8 name. This call refreshes only the bitrate
    ''' state; the line state it checks is the one already stored for the device. Bytes 41 42 00 43
    ''' give the name 'AB'; with no zero byte, all nByte bytes are decoded.
    ''' </summary>
    Private Function ReadSWNameString_Interno(ByVal DeviceName As String, ByVal address As ULong, ByVal nByte As Integer, ByRef Nome As String) As Boolean
        Nome = ""
        If nByte = 0 Or address < 0 Then
            Return False
        End If
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte
        Dim BufferLetturaFWNAME() As Byte
        ReDim BufferLetturaFWNAME(nByte)
        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If

        If Not DevIDVAR(DeviceName).LineState_Application Or Not DevIDVAR(DeviceName).BitRateState_Application Then
            Return False
        End If

        If log_is_enabled Then
            Dim params(4) As Object
            params(0) = DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI
            params(1) = CUInt(address)
            params(2) = nByte
            params(3) = False
            params(4) = BufferLetturaFWNAME(1)
            ' The trailing space in this tag is what ServerCallLog matches to mark a firmware-name
            ' read.
            ServerCallLog("ecbObj_letturaBloccoMemoriaECU ReadFWName ", params)
        End If

        Dim ErrorDuringReading As Byte = ecbObj_letturaBloccoMemoriaECU(DevIDVAR(DeviceName).AskBaseCANId_Application_IDEFI, CUInt(address), nByte, False, BufferLetturaFWNAME(1))
        If log_is_enabled Then
            Dim s As String = ""
            For index = 1 To UBound(BufferLetturaFWNAME)
                s &= " " & Hex(BufferLetturaFWNAME(index)).PadLeft(2, "0"c)
            Next
            ServerCallResult("ecbObj_letturaBloccoMemoriaECU ReadFWName ", New Object() {"R" + ErrorDuringReading.ToString.Trim, s})
        End If

        If ErrorDuringReading = 0 Then
            Return False
        Else
            ' The search starts at index 1 because index 0 is not filled; if no terminator is
            ' found, the Length of nByte + 1 makes the count nByte.
            Dim indice_terminatore As Integer = Array.IndexOf(BufferLetturaFWNAME, CByte(0), 1)
            If indice_terminatore < 0 Then
                indice_terminatore = BufferLetturaFWNAME.Length
            End If
            Nome = New System.Text.UTF8Encoding(False).GetString(BufferLetturaFWNAME, 1, indice_terminatore - 1)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Lettura da base 1.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_ReadNBytesCAN(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal StartAddress As ULong, ByVal Nbyte As Integer, ByRef OneBasedReturnBuffer() As Byte) As Boolean

        ' Reads Nbyte bytes into a 1-based buffer in frames sized by FrameSizeCalculation, each
        ' frame a locking SCO_ReadCAN_versioni call, then one read for any remainder. 20 bytes go
        ' as 8, 8, 4; 6 bytes as 4, 2; 7 bytes as 4, 3. Returns False at the first frame that does
        ' not come back at its full size.
        Dim computedByteLength As Integer
        Dim ReadErrorDetected1 As Boolean
        Dim ReadErrorDetected2 As Boolean
        Dim ReadPacket() As Byte
        Dim remaining As Short
        Dim numblocks As Short
        Dim read As Short
        Dim i As Integer

        Dim res As Boolean = False

        If DeviceName = "" Then
            Return res ' dir che sono OK, così l'utente non legge variabili non esistenti
        End If
        If StartAddress = -1 Then
            Return res
        End If

        If Nbyte = 0 Then
            Return res
        End If

        ReDim OneBasedReturnBuffer(Nbyte)
        read = 0
        computedByteLength = FrameSizeCalculation(Nbyte)
        numblocks = Nbyte \ computedByteLength
        remaining = Nbyte - numblocks * computedByteLength
        If numblocks = 0 Then
            numblocks = 1
            remaining = 0
        End If
        ' One frame buffer is reused; each read resizes it to the frame size + 1.
        ReDim ReadPacket(computedByteLength)

        For i = 0 To numblocks - 1
            ReadErrorDetected1 = False
            If SCO_ReadCAN_versioni(on_line_mode, DeviceName, StartAddress, computedByteLength, ReadPacket, ReadErrorDetected1) <> computedByteLength Then
                Return res
            Else
                For i2 = 1 To computedByteLength
                    read = read + 1
                    OneBasedReturnBuffer(read) = ReadPacket(i2)
                Next
            End If
            StartAddress = StartAddress + computedByteLength
        Next
        If remaining > 0 Then
            ReadErrorDetected2 = False
            If SCO_ReadCAN_versioni(on_line_mode, DeviceName, StartAddress, remaining, ReadPacket, ReadErrorDetected2) <> remaining Then
                Return res
            Else
                For i2 = 1 To remaining
                    read = read + 1
                    OneBasedReturnBuffer(read) = ReadPacket(i2)
                Next
            End If
        End If

        res = True
        Return res

    End Function

    ''' <summary>
    ''' Returns the largest of 1, 2, 4 or 8 not above Nbyte: 3 gives 2, 5 to 7 give 4, and anything
    ''' above 8 gives 8. 0, 1, 2, 4 and 8 come back unchanged.
    ''' </summary>
    Public Function FrameSizeCalculation(ByVal Nbyte As Short) As Integer
        If Nbyte > 8 Then
            Return 8
        End If

        Select Case Nbyte
            Case 3
                Return 2
            Case 5, 6, 7
                Return 4
            Case Else
                Return Nbyte

        End Select

    End Function

    ''' <summary>
    ''' Delegates the recalculation to the control's address-and-size object, passing this instance
    ''' and the control's pure database base.
    ''' </summary>
    Public Sub SCO_Get_Indirizzo_Reale_Da_Controllo_Di_Comunicazione_2(ByVal on_line_mode As Boolean, ByRef contro As CtrlWinClass)

        contro.VarAddressAndSize.RicalcolaIndirizzoASize(Me, contro.DbMisBasePuro_get(), on_line_mode)

    End Sub

    ''' <summary>
    ''' DeviceName is passed as index of data, & it is
    ''' used to return the correct data of the describing
    ''' connected device
    ''' </summary>
    ''' <param name="on_line_mode"></param>
    ''' <param name="DeviceName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SCO_get_indirizzo_inizio_tab_statica(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal ForcedRead As Boolean, Optional ByVal DoRead32ByteID As Boolean = True) As AddressS
        ' Locking wrapper around the cached start-address read.
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        Return CType(ReturnWrapperForLockedStep(SCO_get_indirizzo_inizio_tab_statica_v5_1(on_line_mode, DeviceName, ForcedRead, DoRead32ByteID)), AddressS)
    End Function

    ''' <summary>
    ''' Returns the device's cached static table start address. Online, it rereads when the cache is
    ''' invalid or ForcedRead is set, storing the new address or invalidating the cache on failure.
    ''' Offline, it invalidates the cache and returns the invalid value. An empty device name
    ''' returns a fresh initialized address.
    ''' </summary>
    Private Function SCO_get_indirizzo_inizio_tab_statica_v5_1(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal ForcedRead As Boolean, Optional ByVal DoRead32ByteID As Boolean = True) As AddressS
        Dim StartAddress As New AddressS
        If DeviceName = "" Then
            StartAddress.Initialize()
            Return StartAddress
        End If
        If on_line_mode Then
            If Not DevIDVAR(DeviceName).StaticTableStartAddress.IsOK Or ForcedRead Then
                Dim ret As Short
                ' RealRead is passed as False on every read made from here.
                ret = SCO_get_indirizzo_inizio_tab_statica_v5(on_line_mode, DeviceName, False, StartAddress, DoRead32ByteID)
                If ret = 1 Then
                    DevIDVAR(DeviceName).StaticTableStartAddress = StartAddress
                Else
                    DevIDVAR(DeviceName).StaticTableStartAddress.Initialize()
                    If log_is_enabled Then
                        OperationBackground.AddOperation("Reading the start address of the static table failed: " & DeviceName)
                    End If

                    ' After a failure, pauses 50 ms when this client does not have the server
                    ' turn.
                    If Not SCO_ServerIsAccessible() Then
                        Threading.Thread.Sleep(50)
                    End If
                    If log_is_enabled Then
                        OperationBackground.RemoveLastOperation()
                    End If
                End If
            End If
        Else
            DevIDVAR(DeviceName).StaticTableStartAddress.Initialize()
        End If

        Return DevIDVAR(DeviceName).StaticTableStartAddress
    End Function

    ''' <summary>
    ''' Runs the full open and registration; returns True only if the instance ended up connected
    ''' with a positive client id. Exceptions count as failure.
    ''' </summary>
    Public Function SCO_InitComunicazione(ByVal ClientNameModifier As String) As Boolean
        Dim riuscita As Boolean = False

        Try
            SCO_ApriServerComunicazione(ClientNameModifier)
            If Stato_Client_Connesso_Server_static AndAlso ID_Client_Server > 0 Then
                riuscita = True
            End If

        Catch
            riuscita = False
        End Try
        Return riuscita
    End Function

    ''' <summary>
    ''' Adds the virtual parallel-interface device if it is missing and sets its fixed identifiers,
    ''' bitrates of 1000, no-line types and IDEFI 244 for both sides. Map location 0 makes its
    ''' references static table indices.
    ''' </summary>
    Public Sub InizializzaVariabiliComunicazioneParallela()
        If Not DevIDVAR.ContainsKey(VirtualDeviceName_InterfacciaParallela) Then
            Dim newElement As New DeviceMapClass
            DevIDVAR.Add(VirtualDeviceName_InterfacciaParallela, newElement)

        End If
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Application = &H7A0
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AnswerBaseCANId_Application = &H7A0

        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Kernel = &H7A0
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AnswerBaseCANId_Kernel = &H7A0
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).BitRate_Application = 1000
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).DataBitRate_Application = 1000
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).BitRate_Kernel = 1000
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).DataBitRate_Kernel = 1000
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).LineString_Application = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.noLine)
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).LineString_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.noLine)

        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Kernel_IDEFI = IDInterfacciaParallela
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AskBaseCANId_Application_IDEFI = IDInterfacciaParallela
        DevIDVAR(VirtualDeviceName_InterfacciaParallela).AddressMapLocation = 0
    End Sub

    ''' <summary>
    ''' Chiude la comunicazione col Server.
    ''' Riporta false solo se avviene qualche problema a 
    ''' chiudere il Server
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LiberaClientEChiudiServer() As Boolean
        ' Acts only when a client id was granted; the id is cleared before closing, so a second
        ' call returns False without touching the library.
        If ID_Client_Server >= 1 Then
            ID_Client_Server = 0 ' settato qui'

            Return SCO_ChiudiServerComunicazione()
        End If

        Return False

    End Function

    ''' <summary>
    ''' With the older client library and a loopback server address, makes sure the server window
    ''' exists. It starts the registered executable if needed, waits 1000 ms, then polls up to 5000
    ''' ms for the window. Returns False if the executable is missing or the window never appears;
    ''' in any other configuration it returns True without acting.
    ''' </summary>
    Public Function LanciaServer() As Boolean
        Dim classLoaded As String
        classLoaded = RegistryUtilityModule.GetEcuComServerRegistryValue("Class")
        Dim winToFind As String
        winToFind = RegistryUtilityModule.GetEcuComServerRegistryValue("WinName")
        Dim fileNameToExec As String
        fileNameToExec = RegistryUtilityModule.GetEcuComServerRegistryValue("FileName")

        If FileModule.OldEcbClientDll() And NomeCosaCollegata = "127.0.0.1" Then
            If Not LandaVik.ProcessAndWindowModule.ProcessDefinedByWindowNameExists(winToFind) Then
                If File.Exists(fileNameToExec) Then
                    LandaVik.ProcessAndWindowModule.ExecProcess(fileNameToExec, "", False)
                    msPause(1000)
                Else
                    SendDebugMessage(0, "Can't find server executable file name")
                    Return False
                End If
            End If
            Dim giv As Long = My.Computer.Clock.TickCount
            Do
                If LandaVik.ProcessAndWindowModule.ProcessDefinedByWindowNameExists(winToFind) Then
                    SendDebugMessage(0, winToFind & " up and running")
                    Return True
                End If
            Loop While My.Computer.Clock.TickCount - giv < 5000
            SendDebugMessage(0, "Could not find server window")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Sets the application line for one device and ANDs its line and bitrate results into the
    ''' caller's totals. The caller therefore starts both totals at True and loops over the devices,
    ''' and one failing device leaves a total False.
    ''' </summary>
    Public Sub SetLineAndBitRatePerLetturaFinestra(ByVal DeviceName As String, ByRef risultato_linea_globale As Boolean, ByRef risultato_bitrate_globale As Boolean)
        Dim BaudrateChanged As Byte
        Dim LineSet As Byte

        ' Application Environment
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        MYsetCANInterfaceParametersApplication(DeviceName, BaudrateChanged, LineSet)

        If BaudrateChanged = 0 Then
            DevIDVAR(DeviceName).BitRateState_Application = False
        Else
            DevIDVAR(DeviceName).BitRateState_Application = True
        End If
        risultato_bitrate_globale = risultato_bitrate_globale And DevIDVAR(DeviceName).BitRateState_Application

        If LineSet = 0 Then
            DevIDVAR(DeviceName).LineState_Application = False
        Else
            DevIDVAR(DeviceName).LineState_Application = True
        End If

        risultato_linea_globale = risultato_linea_globale And DevIDVAR(DeviceName).LineState_Application

        xstop = False

    End Sub

    ''' <summary>
    ''' Passes element 1 of each array, so both are 1-based, and passes the location count ByRef, so
    ''' the caller sees any value the library writes back. The library's result byte is returned
    ''' after the busy flag is released.
    ''' </summary>
    Public Function LetturaDatiConsistentiFinestreAttiveWithMaskCan(ByRef ID11BIT_myDevMemVARLocat() As ID11BIT_SHARED_DeviceVarLocation,
                                                                    ByRef dimVetMyDevMemAddrLocat As Integer,
                                                                    ByRef ID11BIT_myDevShortInfo() As ID11BIT_SHARED_DeviceShortInfoExtended,
                                                                    ByVal dimVetMyDevShortInfo As Integer) As Byte
        If xstop Then
            Dim inizio_attesa As Long
            Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
            inizio_attesa = My.Computer.Clock.TickCount
            Do While xstop
                If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                    Exit Do
                End If
            Loop
        End If

        xstop = True

        If log_is_enabled Then
            ServerCallLog("ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan", New Object() {ID11BIT_myDevMemVARLocat(1), dimVetMyDevMemAddrLocat, ID11BIT_myDevShortInfo(1), dimVetMyDevShortInfo})
        End If
        Dim rValue As Byte = ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan(ID11BIT_myDevMemVARLocat(1),
                                                                                    dimVetMyDevMemAddrLocat,
                                                                                    ID11BIT_myDevShortInfo(1),
                                                                                    dimVetMyDevShortInfo)
        If log_is_enabled Then
            ServerCallResult("ecbObj_letturaDatiConsistentiFinestreAttiveWithMaskCan", New Object() {"R" + rValue.ToString.Trim})
        End If
        Return CByte(ReturnWrapperForLockedStep(rValue))
    End Function

    ''' <summary>
    ''' Writes 1900 + 107 + index - 1 to the variable named in the field, then rereads it until it
    ''' equals 1900 + index - 1 or 4000 ms pass; for index 3 it writes 2009 and waits for 1902.
    ''' Returns False only on timeout; empty inputs or a field that cannot be parsed return True
    ''' without writing.
    ''' </summary>
    Public Function ApriMappa(ByVal DeviceName As String,
                              ByVal ContenutoCampoPerAperturaMappa As String,
                              ByVal ECUCalibration1basedIndex As Integer,
                              ByVal on_line_mode As Boolean) As Boolean
        ApriMappa = True
        If DeviceName = "" Then Return True
        If ContenutoCampoPerAperturaMappa = "" Then Return True

        Dim StringaVariabile As String = ""

        If GetOfflineAddressFromContent(ContenutoCampoPerAperturaMappa, StringaVariabile, Nothing, -1) Then
            If ChannelNameIsPlausible(StringaVariabile) Then
                Dim CellAddress As ULong
                CellAddress = 1900
                CellAddress += 107
                CellAddress += ECUCalibration1basedIndex - 1
                SCO_WriteCAN_St_Versioni(on_line_mode, DeviceName, StringaVariabile, CellAddress)
                Dim inizio_attesa As Long
                inizio_attesa = My.Computer.Clock.TickCount
                Dim VariableValue As ULong
                ' Each poll takes and releases the busy flag, with no pause between polls.
                Do
                    If My.Computer.Clock.TickCount - inizio_attesa > 4000 Then
                        ApriMappa = False
                        Exit Do
                    End If
                    SCO_get_valore_da_posizione_tab_statica(on_line_mode, DeviceName, StringaVariabile, VariableValue)

                Loop While VariableValue <> 1900 + (ECUCalibration1basedIndex - 1)
            End If
        End If
    End Function

    ''' <summary>
    ''' il contenuto di pausa inter pacchetto CAN viene inviato
    ''' come pausa tra un pacchetto e l'altro inviato dal kernel applicazione.
    ''' sono previsti valori compresi tra 0 e 10 msec
    ''' </summary>
    ''' <param name="pausaInterPacchettoCAN"></param>
    ''' <remarks></remarks>
    Public Sub SCO_Tempo_Scrittura_Flash_uSec(ByRef pausaInterPacchettoCAN As Integer)
        ' Passes the value unchanged to the library, with no range check and no busy flag; the
        ' library's result is only logged.
        If log_is_enabled Then
            ServerCallLog("ecbObj_setSpacingTransmissionTime", New Object() {pausaInterPacchettoCAN})
        End If
        Dim rValue As Byte = ecbObj_setSpacingTransmissionTime(pausaInterPacchettoCAN)
        If log_is_enabled Then
            ServerCallResult("ecbObj_setSpacingTransmissionTime", New Object() {"R" + rValue.ToString.Trim})
        End If
    End Sub

    ''' <summary>
    ''' Clears the interface buffer without taking the busy flag; the result is only logged.
    ''' </summary>
    Public Sub SCO_ResetBufferInterface()
        If log_is_enabled Then
            ServerCallLog("ecbObj_clearBufferInterface", New Object() {})
        End If
        Dim rValue As Byte = ecbObj_clearBufferInterface()
        If log_is_enabled Then
            ServerCallResult("ecbObj_clearBufferInterface", New Object() {"R" + rValue.ToString.Trim})
        End If
    End Sub

    Public Function IndirizzoSToAssoluto _
    (ByVal on_line_mode As Boolean,
     ByVal DeviceName As String,
     ByVal NomeTabellaDb As String,
     ByVal NomeDescrittore As String,
     ByVal Riga As DataRow,
     ByVal AddressField As String,
     ByRef Nbytes As Integer) As AddressS

        ' A missing column gives an initialized address and size 0; otherwise
        ' IndirizzoSToAssolutoDaContenuto resolves the field's text.
        IndirizzoSToAssoluto = New AddressS
        If Riga.Table.Columns.Contains(AddressField) Then
            Dim Contenuto As String = CStr(Riga.Item(AddressField))
            Return IndirizzoSToAssolutoDaContenuto(on_line_mode, DeviceName, NomeTabellaDb, NomeDescrittore, Contenuto, Nbytes)
        Else
            Nbytes = 0
            IndirizzoSToAssoluto.Initialize()
        End If

    End Function

    Public Function IndirizzoSToAssolutoDaContenuto _
    (ByVal on_line_mode As Boolean,
     ByVal DeviceName As String,
     ByVal NomeTabellaDb As String,
     ByVal NomeDescrittore As String,
     ByVal Contenuto As String,
     ByRef Nbytes As Integer) As AddressS

        ' Parses the field content into a channel name and an offline address; with no name, the
        ' offline address is returned. A non-numeric name is looked up in the device's variable
        ' map. A numeric name is a static table index, resolved online through the locking
        ' wrapper, whose result sets the OK state; a negative number or an implausible name leaves
        ' the address initialized.
        Dim ch_name As String = ""
        Dim ch_offline_address As ULong = 0
        Dim short_nbytes As Integer = 0
        IndirizzoSToAssolutoDaContenuto = New AddressS
        IndirizzoSToAssolutoDaContenuto.Initialize()

        GetOfflineAddressFromContent(Contenuto, ch_name, ch_offline_address)

        If ch_name = "" Then
            IndirizzoSToAssolutoDaContenuto.SetAddress(ch_offline_address)
            Return IndirizzoSToAssolutoDaContenuto
        End If

        Dim RisultatoRicerca As Integer

        If ChannelNameIsPlausible(ch_name) Then
            If Not IsNumeric(ch_name) Then
                RisultatoRicerca = -1
                Dim out_address As ULong
                DevIDVAR(DeviceName).GetVariableMapAT(ch_name, NomeTabellaDb, NomeDescrittore, RisultatoRicerca, out_address, Nbytes, short_nbytes)
                ' The address is set only when the name was found and has a positive size.
                If RisultatoRicerca >= 0 And out_address >= 0 And Nbytes > 0 Then
                    IndirizzoSToAssolutoDaContenuto.SetAddress(out_address)
                ElseIf RisultatoRicerca >= 0 And out_address >= 0 And Nbytes <= 0 Then

                End If
            Else
                Dim ValoreNumerico As Integer = CInt(Val(ch_name))
                If ValoreNumerico >= 0 Then
                    Dim ret As Boolean = SCO_get_indirizzo_reale_da_Riferimento(on_line_mode, DeviceName, Trim(CType((ValoreNumerico), String)), IndirizzoSToAssolutoDaContenuto, Nbytes)
                    IndirizzoSToAssolutoDaContenuto.SetOK(ret)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Picks the address source from the form of the field. For a v(...) or e(...) expression, as
    ''' the extraction helper reports it, the value from ValoreSToAssoluto is used as the address;
    ''' otherwise the field is resolved as an address reference.
    ''' </summary>
    Public Function Get_XA_AMMStartAddress(ByVal on_line_mode As Boolean, ByVal DeviceName As String, ByVal Riga As DataRow, ByVal StartAddressField As String) As AddressS
        Dim AmmStart_Add As New AddressS
        Dim contenuto As String = CStr(Riga.Item(StartAddressField))
        Dim appo_add As String = ""

        Dim detected As Integer
        Dim nchars As Integer
        EstrapolaStringaFraDelimitatori(1, contenuto, "v(", ")", appo_add, detected, nchars, StringComparison.OrdinalIgnoreCase)
        If appo_add <> "" Or detected = 3 Or nchars = Len(contenuto) - 1 Then
            Dim appo_add1 As ULong = 0
            AmmStart_Add.SetOK(ValoreSToAssoluto(on_line_mode, DeviceName, Riga, StartAddressField, appo_add1))
            AmmStart_Add.SetAddress(appo_add1)
            Return AmmStart_Add
        End If

        EstrapolaStringaFraDelimitatori(1, contenuto, "e(", ")", appo_add, detected, nchars, StringComparison.OrdinalIgnoreCase)
        If appo_add <> "" Or detected = 3 Or nchars = Len(contenuto) - 1 Then
            Dim appo_add1 As ULong = 0
            AmmStart_Add.SetOK(ValoreSToAssoluto(on_line_mode, DeviceName, Riga, StartAddressField, appo_add1))
            AmmStart_Add.SetAddress(appo_add1)
            Return AmmStart_Add
        End If

        Dim Nbyte As Integer
        AmmStart_Add = IndirizzoSToAssoluto(on_line_mode, DeviceName, "", "", Riga, StartAddressField, Nbyte)
        Return AmmStart_Add
    End Function

    ''' <summary>
    ''' Resolves a field to a number: e(...) yields its offline constant, and v(...) reads the named
    ''' variable's current value through the static table. Returns True only if the chosen source
    ''' succeeds; a missing column or any other form gives False.
    ''' </summary>
    Public Function ValoreSToAssoluto(ByVal on_line_mode As Boolean,
                                      ByVal DeviceName As String,
                                      ByVal Riga As DataRow,
                                      ByVal AddressValueField As String,
                                      ByRef valoreTrovato As ULong) As Boolean

        ValoreSToAssoluto = False
        If Riga.Table.Columns.Contains(AddressValueField) Then
            Dim ValoreTotale As String = CStr(Riga.Item(AddressValueField))
            Dim appo_add As String = ""
            Dim detected As Integer
            Dim nchars As Integer
            EstrapolaStringaFraDelimitatori(1, ValoreTotale, "e(", ")", appo_add, detected, nchars, StringComparison.OrdinalIgnoreCase)
            If appo_add <> "" Then
                Dim Name As String = ""

                Return GetOfflineAddressFromContent(appo_add, Name, valoreTrovato, -1)
            Else
                EstrapolaStringaFraDelimitatori(1, ValoreTotale, "v(", ")", appo_add, detected, nchars, StringComparison.OrdinalIgnoreCase)
                If appo_add <> "" Then
                    Dim ch_name As String = ""
                    Dim ch_offline_address As ULong = 0
                    If GetOfflineAddressFromContent(appo_add, ch_name, ch_offline_address, -1) Then
                        If ChannelNameIsPlausible(ch_name) Then
                            Dim ValoreLetto As ULong = 0
                            Dim errore As Boolean
                            errore = SCO_get_valore_da_posizione_tab_statica(on_line_mode, DeviceName, ch_name, ValoreLetto)

                            If errore Then
                                valoreTrovato = ValoreLetto
                                ValoreSToAssoluto = True
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return ValoreSToAssoluto
    End Function

    ''' <summary>
    ''' Finds a table length from the length field, either as an e(...) constant or as a v(...)
    ''' variable. Otherwise, when both address columns exist, it uses the start and stop addresses,
    ''' and a stop below the start sets calibrationSizeDefinitionError. Returns True only for a
    ''' positive length.
    ''' </summary>
    Public Function GetLunghezzaTabella(ByVal on_line_mode As Boolean,
                                        ByVal riga As DataRow,
                                    ByVal DeviceName As String,
                                    ByVal StartAddressField As String,
                                    ByVal StopAddressField As String,
                                    ByVal LengthAddressValueField As String,
                                    ByRef LunghezzaTrovata As Integer,
                                    Optional ByRef calibrationSizeDefinitionError As Boolean = False) As Boolean
        Dim startIndex As Integer
        Dim lengthofstartpercentagedef As Integer
        calibrationSizeDefinitionError = False
        LunghezzaTrovata = 0

        If riga.Table.Columns.Contains(LengthAddressValueField) Then
            Dim ValoreTotale As String = CStr(riga.Item(LengthAddressValueField))
            Dim appo_add As String = ""
            EstrapolaStringaFraDelimitatori(1, ValoreTotale, "e(", ")", appo_add, startIndex, lengthofstartpercentagedef, StringComparison.OrdinalIgnoreCase)
            If appo_add <> "" Then
                Dim ValoreCosto As Long = 0
                GetOfflineValueFromContent(appo_add, "", ValoreCosto)
                LunghezzaTrovata = ValoreCosto
                If LunghezzaTrovata <= 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                EstrapolaStringaFraDelimitatori(1, ValoreTotale, "v(", ")", appo_add, startIndex, lengthofstartpercentagedef, StringComparison.OrdinalIgnoreCase)
                ' A v(...) form returns from within this branch on every path; its offline value
                ' is replaced by the live value when the name is plausible and the read succeeds.
                If appo_add <> "" Then
                    Dim ch_name As String = ""
                    Dim ch_offline_vallue As Long = 0
                    GetOfflineValueFromContent(appo_add, ch_name, ch_offline_vallue)
                    LunghezzaTrovata = ch_offline_vallue

                    If ChannelNameIsPlausible(ch_name) Then
                        Dim ChannelValue As ULong
                        If SCO_get_valore_da_posizione_tab_statica(on_line_mode, DeviceName, ch_name, ChannelValue) Then
                            Try
                                ' Assigning the ULong to the Integer raises OverflowException for
                                ' values above Int32.MaxValue; the Catch turns that into 0 and a
                                ' False result.
                                LunghezzaTrovata = ChannelValue
                            Catch
                                LunghezzaTrovata = 0
                            End Try

                            If LunghezzaTrovata <= 0 Then
                                Return False
                            Else
                                Return True
                            End If
                        Else
                            Return False
                        End If
                    Else
                        Return False
                    End If
                End If
            End If
        End If
        If LunghezzaTrovata = 0 Then
            If riga.Table.Columns.Contains(StartAddressField) And riga.Table.Columns.Contains(StopAddressField) Then

                Dim StartAddress As AddressS
                StartAddress = Get_XA_AMMStartAddress(on_line_mode, DeviceName, riga, StartAddressField)
                If Not StartAddress.IsOK Then
                    Return False
                End If

                Dim StopAddress As AddressS
                StopAddress = Get_XA_AMMStartAddress(on_line_mode, DeviceName, riga, StopAddressField)
                If Not StopAddress.IsOK Then
                    Return False
                End If

                If StopAddress.ReadOnlyAddressValue >= StartAddress.ReadOnlyAddressValue Then
                    LunghezzaTrovata = StopAddress.ReadOnlyAddressValue - (StartAddress.ReadOnlyAddressValue + 1)
                Else
                    calibrationSizeDefinitionError = True
                    LunghezzaTrovata = 0
                End If
            End If
        End If
        Return LunghezzaTrovata > 0
    End Function

    ''' <summary>
    ''' Rejects the empty string and '-1'; any other text, numeric or not, counts as plausible.
    ''' </summary>
    Public Function ChannelNameIsPlausible(ByVal Riferimento As String) As Boolean
        If Riferimento = "-1" Then Return False
        Return Riferimento <> ""
    End Function

    ''' <summary>
    ''' ELF devices need a non-empty, non-numeric name other than '-1'; other devices need a number
    ''' above -1. '12' passes only for a non-ELF device, and 'speed' only for an ELF one.
    ''' </summary>
    Public Function StoElfNameValidoRigido(ByVal DeviceName As String, ByVal Riferimento As String) As Boolean
        If DeviceName = "" Then Return False
        If DevIDVAR(DeviceName).ElfOriented Then
            If Riferimento = "-1" Then Return False
            If IsNumeric(Riferimento) Then Return False
            Return (Riferimento <> "")
        Else
            If IsNumeric(Riferimento) Then
                Return (Val(Riferimento) > -1)
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads the first row of TabCan; a missing column gives an empty string.
    ''' </summary>
    Public Function ContenutoCampoMapDcpFromOpenedDatabase(ByRef db As DataSet) As String
        If db.Tables("TabCan").Columns.Contains("XA_MapDcp") Then
            Return CStr(db.Tables("TabCan").Rows(0).Item("XA_MapDcp"))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Applies Val and then CByte: a missing column gives 0, and a value above 255 raises
    ''' OverflowException.
    ''' </summary>
    Public Function ProtocolVersionFromOpenedDatabase(ByRef db As DataSet) As Byte
        If db.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
            Return CByte(Val(db.Tables("TabCan").Rows(0).Item("ProtocolVersion")))
        Else
            Return 0
        End If
    End Function

    Public Function GetMapSwitchFieldContent(ByVal db As DataSet) As String
        If db.Tables("TabCan").Columns.Contains("XA_MapSwitch") Then
            Return CStr(db.Tables("TabCan").Rows(0).Item("XA_MapSwitch"))
        Else
            Return ""
        End If
    End Function

    Public Function GetOffLineAddressFromDbAndField(ByVal Riga As DataRow, ByVal Campo As String, ByRef St_Address As String, ByRef Abs_Address As ULong, Optional ByRef File_Address As Long = -1) As Boolean
        Return ECTDeviceFunctions.GetOfflineAddressFromContent(CStr(Riga.Item(Campo)), St_Address, Abs_Address, File_Address)
    End Function

    ''' <summary>
    ''' For CalibrationType 1 with ToDeviceVia 0, the result is True when the default map address
    ''' resolves with a nonzero size. Otherwise ELF devices return False, and other devices return
    ''' True only when the AMM start address lies 36 or 64 bytes after the resolved map address; a
    ''' map at &amp;H2000 with the AMM at &amp;H2024 gives True.
    ''' </summary>
    Public Function CheckEuroCondition(ByVal memoryMapRow As DataRow,
                                       ByVal DeviceName As String,
                                       ByVal mapDcpOrLegacyDefault As String,
                                       ByRef mapDcpOrLegacyDefaultAddress As AddressS) As Boolean
        If CInt(memoryMapRow("CalibrationType")) = 1 AndAlso CInt(memoryMapRow("ToDeviceVia")) = 0 Then
            CheckEuroCondition = True
            Dim CAnvm As Integer = 0
            mapDcpOrLegacyDefaultAddress = IndirizzoSToAssolutoDaContenuto(True, DeviceName, "", "", mapDcpOrLegacyDefault, CAnvm)
            If CAnvm = 0 Then
                CheckEuroCondition = False
            End If
            Exit Function
        End If

        If DevIDVAR(DeviceName).ElfOriented Then Return False

        Dim CA As Integer = 0
        mapDcpOrLegacyDefaultAddress = IndirizzoSToAssolutoDaContenuto(True, DeviceName, "", "", mapDcpOrLegacyDefault, CA)
        If CA = 0 Then
            Return False
        End If
        Dim Rows() As DataRow

        ReDim Rows(0)
        Rows(0) = memoryMapRow
        Dim XA_AMMStartAddress_1 As New AddressS
        XA_AMMStartAddress_1.Initialize()
        If Rows.Length > 0 Then XA_AMMStartAddress_1 = Get_XA_AMMStartAddress(True, DeviceName, Rows(0), "XA_AMMStartAddress")
        ' An invalid AMM address leaves the function's default value, False.
        If Not XA_AMMStartAddress_1.IsOK Then Exit Function
        Select Case (CLng(XA_AMMStartAddress_1.ReadOnlyAddressValue) - CLng(mapDcpOrLegacyDefaultAddress.ReadOnlyAddressValue))
            Case 36
                Return True
            Case 64
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Decodes NByte bytes starting at Buffer(1), in the same way as ReadDataCAN_Interno, but sizes
    ''' other than 1, 2, 4 and 8 set OkValue False; the input buffer is left unchanged.
    ''' </summary>
    Public Function GeneralReadDataFromBuffer(ByVal Buffer() As Byte, ByVal NByte As Integer, ByVal LSBMSB As Boolean, ByRef OkValue As Boolean) As UInt64
        OkValue = True
        If NByte <= 0 Then
            OkValue = False
            Return 0
        End If
        Dim TempBuffer(NByte - 1) As Byte

        Array.Copy(Buffer, 1, TempBuffer, 0, NByte)
        If Not LSBMSB Then
            Array.Reverse(TempBuffer)
        End If
        Select Case NByte
            Case 1
                Return TempBuffer(0)
            Case 2
                Return BitConverter.ToUInt16(TempBuffer, 0)
            Case 4
                Return BitConverter.ToUInt32(TempBuffer, 0)
            Case 8
                Return BitConverter.ToUInt64(TempBuffer, 0)
            Case Else
                OkValue = False
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Restituisce la versione di ECB Client, vale a dire il codice interfaccia
    ''' per il controllo di tipologia di server collegata
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SCO_Server_CheckCodiceInterfacciaCan(ByRef CodiceInterfacciaCan As Integer,
                                                    Optional ByRef FWVersion As Integer = Nothing,
                                                    Optional ByRef CustomCode As Integer = Nothing)
        ' Acts only while connected: calls the extended identification with flag 0. On success it
        ' copies the serial-number output to CodiceInterfacciaCan, the firmware version to
        ' FWVersion and the customer code to CustomCode; status LED and temperature are read but
        ' not returned. The log line uses the plain identification name.
        Dim p1 As Integer
        Dim p2 As Integer
        Dim p3 As Integer
        Dim statusLed As Byte
        Dim temperature As Integer

        If Stato_Client_Connesso_Server_static Then

            If xstop Then
                Dim inizio_attesa As Long
                Const ATTESA_OCCUPATO_MAX_mS As Long = 10000
                inizio_attesa = My.Computer.Clock.TickCount
                Do While xstop
                    If My.Computer.Clock.TickCount - inizio_attesa > ATTESA_OCCUPATO_MAX_mS Then
                        Exit Do
                    End If
                Loop
            End If

            xstop = True

            If log_is_enabled Then
                ServerCallLog("ecbObj_identificazioneInterfaccia", New Object() {p1, p2, p3})
            End If
            Dim result As Boolean = ecbObj_identificazioneInterfacciaExtWithFlag(p1, p2, p3, statusLed, temperature, 0)
            If log_is_enabled Then
                ServerCallResult("ecbObj_identificazioneInterfaccia", New Object() {"R" + result.ToString.Trim})
            End If
            If result Then
                CodiceInterfacciaCan = p2
                FWVersion = p1
                CustomCode = p3
            End If

            xstop = False
        End If
    End Sub

    ''' <summary>
    ''' Clears the busy flag and returns its argument boxed. Callers put the inner call inside the
    ''' argument, so VB evaluates it before the flag is cleared; the result must be cast back to its
    ''' type.
    ''' </summary>
    Public Function ReturnWrapperForLockedStep(ByVal returnedValue As Object) As Object
        xstop = False
        Return returnedValue
    End Function

    ''' <summary>
    ''' Runs the communication analysis and shows a non-blocking orange warning with one localized
    ''' line per failing check, plus the ELF text and any extra message. With
    ''' IgnoraProblemaDiMancataComunicazione set, the warning is skipped when the listed checks
    ''' pass. An empty message is replaced by the UnknownError text.
    ''' </summary>
    Public Sub MessaggioProblemaComunicazione(ByVal DeviceName As String,
                                              ByVal CommonMenu As DataSet,
                                              ByVal Selected_Language As Integer,
                                              ByVal MessaggioAggiuntivo As String,
                                              Optional ByVal IgnoraProblemaDiMancataComunicazione As Boolean = False)
        Dim InterfaceIsPresent As Boolean = True
        Dim ClientIsConnectedToServer As Boolean = True
        Dim DialogueWithServerIsAllowed As Boolean = True
        Dim LineStatus As Boolean = True
        Dim BitRateStatus As Boolean = True
        Dim StaticTableStartAddressStatus As Boolean = True
        Dim ELFStatus As Boolean = True
        Dim ELFError As String = ""

        AnalisiProblemiDiComunicazione(DeviceName,
                                       InterfaceIsPresent,
                                       ClientIsConnectedToServer,
                                       DialogueWithServerIsAllowed,
                                       LineStatus,
                                       BitRateStatus,
                                       StaticTableStartAddressStatus,
                                       ELFStatus,
                                       ELFError)

        If IgnoraProblemaDiMancataComunicazione Then
            If InterfaceIsPresent And
               ClientIsConnectedToServer And
               DialogueWithServerIsAllowed And
               LineStatus And
               StaticTableStartAddressStatus And
               ELFError = "" Then
                Exit Sub
            End If
        End If

        Dim msg As String = ""
        ' Str adds a leading space for positive numbers, so Trim is needed: language 2 gives 'L2'.
        Dim Ln As String = "L" & Trim(Str(Selected_Language))

        Dim title As String = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "Title", "")
        Dim tmpstr As String

        If Not InterfaceIsPresent Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "InterfaceIsPresent", "")
            msg &= vbCrLf & tmpstr
        End If

        If Not ClientIsConnectedToServer Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "ClientIsConnectedToServer", "")
            msg &= vbCrLf & tmpstr
        End If

        If Not DialogueWithServerIsAllowed Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "DialogueWithServerIsAllowed", "")
            msg &= vbCrLf & tmpstr
        End If

        If Not LineStatus Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "LineStatus", "")
            msg &= vbCrLf & tmpstr
        End If

        If Not BitRateStatus Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "BitRateStatus", "")
            msg &= vbCrLf & tmpstr
        End If

        If Not StaticTableStartAddressStatus Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "StaticTableStartAddressStatus", "")
            msg &= vbCrLf & tmpstr
        End If

        If Not ELFStatus Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "ELFStatus", "")
            msg &= vbCrLf & tmpstr
        End If

        If ELFError <> "" Then
            ' The ELF error text is passed to the menu lookup inside a string array.
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "ELFError", "", New String() {ELFError})
            msg &= vbCrLf & tmpstr
        End If

        If MessaggioAggiuntivo <> "" Then
            msg &= vbCrLf & MessaggioAggiuntivo
        End If

        If msg = "" Then
            tmpstr = EvneZa.GetMenuItem(CommonMenu, "CommunicationErrorMessages", Ln, "UnknownError", "")
            msg &= vbCrLf & tmpstr
        End If

        SuperNonBlockingWarningMessage(Nothing, title & Environment.NewLine & msg, Color.Orange)

    End Sub

    ''' <summary>
    ''' Pushes the device's application line settings to the library and reports the outcome through
    ''' LineSet and BaudrateChanged, where nonzero means success. Without the settings export, the
    ''' old call is used and LineSet is 1. With it, the line string maps to code 8 (CAN FD), 4
    ''' (ISO-CAN), 0 (none) or 1 (K-line). On the extended-ID path, CAN FD runs initialise and then
    ''' filter; ISO-CAN within 2000 ms of the last success is skipped as successful; other lines use
    ''' the extended-ID settings call. ISO-CAN lines end with BaudrateChanged 1.
    ''' </summary>
    Public Sub MYsetCANInterfaceParametersApplication(ByVal DeviceName As String, ByRef BaudrateChanged As Byte, ByRef LineSet As Byte)

        Dim line_t_conv As Byte

        If Exists_SetCommInterfaceSettings_Function Then
            LineSet = 0 'N.B. NON CANCELLARE A RIGA DI COMANDO
            Dim varBaudrate As Integer = DevIDVAR(DeviceName).BitRate_Application
            ' Without the FD probe, the data phase uses the arbitration bitrate.
            Dim DatabitrateSetting As Integer = varBaudrate
            If Exists_ISOCANFDLine_Handling Then
                DatabitrateSetting = DevIDVAR(DeviceName).DataBitRate_Application
            End If
            Dim varAnswerBaseCANId As Integer = DevIDVAR(DeviceName).AnswerBaseCANId_Application
            line_t_conv = 0
            Dim varLineString As String = DevIDVAR(DeviceName).LineString_Application
            Select Case varLineString
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isoCanFd)
                    line_t_conv = 8
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan)
                    line_t_conv = 4
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.noLine)
                    line_t_conv = 0

                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.kline)
                    line_t_conv = 1

                    ' K-line rates 9600, 19200, 38400 and 57600 are replaced by 125, 250, 500 and
                    ' 1000, and other values pass unchanged. The answer id is multiplied by 8, so
                    ' &H10 becomes &H80.
                    Select Case varBaudrate
                        Case 9600
                            varBaudrate = 125
                        Case 19200
                            varBaudrate = 250
                        Case 38400
                            varBaudrate = 500
                        Case 57600
                            varBaudrate = 1000
                    End Select

                    varAnswerBaseCANId = DevIDVAR(DeviceName).AnswerBaseCANId_Application * 8
            End Select

            Dim rValue As Byte
            If Exists_SetCommInterfaceSettingsWithExtID_Function Then
                Dim fl_esteso_per_diagnosi As Byte
                fl_esteso_per_diagnosi = 0
                If DevIDVAR(DeviceName).App_Extended_CAN_Id_Flag Then
                    fl_esteso_per_diagnosi = 1
                End If

                Dim doTheCall As Boolean = True
                ' Example: with a success stored at tick 50000 and a request at tick 51500, the
                ' request falls within 2000 ms, so no call is made and success is reported.
                If line_t_conv = 4 Then 'cioè ISO CAN: non si reinizializza il server se è appena stato fatto
                    If Environment.TickCount - LineSetTimeTick < 2000 Then
                        doTheCall = False
                    End If
                End If

                If doTheCall Then

                    If line_t_conv = 8 Then
                        If log_is_enabled Then
                            ServerCallLog("ecbObj_CANInitialize", New Object() {varBaudrate, DatabitrateSetting, 1})
                        End If
                        rValue = ecbObj_CANInitialize(varBaudrate, DatabitrateSetting, 1)
                        If log_is_enabled Then
                            ServerCallResult("ecbObj_CANInitialize", New Object() {"R" + rValue.ToString.Trim})
                        End If
                        ' On FD initialise success both flags are set before the filter call. The
                        ' filter's result then becomes rValue, so a filter failure clears both
                        ' flags at the check below.
                        If rValue = 1 Then

                            LineSet = 1
                            BaudrateChanged = 1

                            Dim fl_idesteso_calcolato_per_diagnosi As Integer
                            If fl_esteso_per_diagnosi = 1 Then
                                ' Extended filters rebuild the 29-bit id from the 18 stored high
                                ' bits and the answer id: &H24 and &H345 give &H12345. The mask
                                ' argument is 0.
                                fl_idesteso_calcolato_per_diagnosi = (DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Application << 11) Or varAnswerBaseCANId
                            Else
                                fl_idesteso_calcolato_per_diagnosi = varAnswerBaseCANId
                            End If
                            Dim idCan As Integer = fl_idesteso_calcolato_per_diagnosi
                            If log_is_enabled Then
                                ServerCallLog("ecbObj_CANFilter", New Object() {idCan, 0S, fl_esteso_per_diagnosi})
                            End If
                            rValue = ecbObj_CANFilter(idCan, 0, fl_esteso_per_diagnosi)
                            If log_is_enabled Then
                                ServerCallResult("ecbObj_CANFilter", New Object() {"R" + rValue.ToString.Trim})
                            End If

                        End If

                    Else
                        If log_is_enabled Then
                            ServerCallLog("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {varAnswerBaseCANId, 0S, varBaudrate, BaudrateChanged, line_t_conv, LineSet, fl_esteso_per_diagnosi, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Application})
                        End If
                        rValue = ecbObj_setCommIntefaceSettingsWithExtID(varAnswerBaseCANId, 0, varBaudrate, BaudrateChanged, line_t_conv, LineSet, fl_esteso_per_diagnosi, DevIDVAR(DeviceName).Extended_CAN_Id_MS18BITS_Application)
                        If log_is_enabled Then
                            ServerCallResult("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {"R" + rValue.ToString.Trim})
                        End If
                        ' Only a successful ISO-CAN call restarts the 2000 ms window.
                        If rValue = 1 AndAlso
                           line_t_conv = 4 Then 'cioè ISO CAN: si memorizza l'istante dell'impostazione
                            LineSetTimeTick = Environment.TickCount
                        End If
                    End If

                Else
                    rValue = 1
                    LineSet = 1
                    BaudrateChanged = 1

                End If

            Else
                If log_is_enabled Then
                    ServerCallLog("ecbObj_setCommIntefaceSettings", New Object() {varAnswerBaseCANId, 0S, varBaudrate, BaudrateChanged, line_t_conv, LineSet})
                End If
                rValue = ecbObj_setCommIntefaceSettings(varAnswerBaseCANId, 0, varBaudrate, BaudrateChanged, line_t_conv, LineSet)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_setCommIntefaceSettings", New Object() {"R" + rValue.ToString.Trim})
                End If
            End If

            ' A zero library result overrides whatever values the ByRef flags were given.
            If rValue = 0 Then
                BaudrateChanged = 0
                LineSet = 0
            End If

            If BaudrateChanged = 0 Then
            End If
        Else  'chiamata vecchio stile
            LineSet = 1
            If log_is_enabled Then
                ServerCallLog("ecbObj_setCANInterfaceParametersOLD", New Object() {DevIDVAR(DeviceName).AnswerBaseCANId_Application, 0S, DevIDVAR(DeviceName).BitRate_Application, BaudrateChanged})
            End If
            Dim rValue As Byte = ecbObj_setCANInterfaceParametersOLD(DevIDVAR(DeviceName).AnswerBaseCANId_Application, 0, DevIDVAR(DeviceName).BitRate_Application, BaudrateChanged)
            If log_is_enabled Then
                ServerCallResult("ecbObj_setCANInterfaceParametersOLD", New Object() {"R" + rValue.ToString.Trim})
            End If

        End If
        ' For ISO-CAN the bitrate flag is set even when the settings call failed, so on this line
        ' only LineSet carries the outcome.
        If DevIDVAR(DeviceName).LineString_Application = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan) Then '15/01/2015
            BaudrateChanged = 1
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the application helper, but every setting comes from the arguments, and MyMask
    ''' reaches the extended-ID settings call. The answer id goes through CInt; a value above
    ''' Int32.MaxValue makes CInt throw, and the Sub exits with LineSet 0 and BaudrateChanged as
    ''' passed in.
    ''' </summary>
    Public Sub MYsetCANInterfaceParameters_nodevice(ByVal bitrate_or_arbitrationbitrate As Integer, ByVal databitrate As Integer, ByVal AnswerBaseCANId As UInteger, ByVal MyMask As Integer, ByVal LineString As String, ByVal Extended_CAN_Id_Flag As Boolean, ByVal Extended_CAN_Id_MS18BITS As Integer, ByRef BaudrateChanged As Byte, ByRef LineSet As Byte)
        Dim line_t_conv As Byte

        If Exists_SetCommInterfaceSettings_Function Then
            LineSet = 0 'N.B. NON CANCELLARE A RIGA DI COMANDO

            Dim varAnswerBaseCANId As Integer
            Try
                varAnswerBaseCANId = CInt(AnswerBaseCANId)
            Catch
                Exit Sub
            End Try
            line_t_conv = 0
            Select Case LineString
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isoCanFd)
                    line_t_conv = 8
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan)
                    line_t_conv = 4
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.noLine)
                    line_t_conv = 0

                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.kline)
                    line_t_conv = 1
                    Select Case bitrate_or_arbitrationbitrate
                        Case 9600
                            bitrate_or_arbitrationbitrate = 125
                        Case 19200
                            bitrate_or_arbitrationbitrate = 250
                        Case 38400
                            bitrate_or_arbitrationbitrate = 500
                        Case 57600
                            bitrate_or_arbitrationbitrate = 1000
                    End Select
                    Try
                        ' K-line multiplies the answer id by 8; an overflow exits the Sub in the
                        ' same way.
                        varAnswerBaseCANId = CInt(AnswerBaseCANId) * 8
                    Catch
                        Exit Sub
                    End Try

            End Select

            Dim rValue As Byte
            If Exists_SetCommInterfaceSettingsWithExtID_Function Then
                Dim fl_esteso_per_diagnosi As Byte
                fl_esteso_per_diagnosi = 0
                If Extended_CAN_Id_Flag Then
                    fl_esteso_per_diagnosi = 1
                End If

                Dim doTheCall As Boolean = True
                If line_t_conv = 4 Then 'cioè ISO CAN: non si reinizializza il server se è appena stato fatto
                    ' LineSetTimeTick is shared with the application helper, so an ISO-CAN setup
                    ' from either one starts the 2000 ms window for both.
                    If Environment.TickCount - LineSetTimeTick < 2000 Then
                        doTheCall = False
                    End If
                End If

                If doTheCall Then

                    If line_t_conv = 8 Then
                        If log_is_enabled Then
                            ServerCallLog("ecbObj_CANInitialize", New Object() {bitrate_or_arbitrationbitrate, databitrate, 1})
                        End If
                        rValue = ecbObj_CANInitialize(bitrate_or_arbitrationbitrate, databitrate, 1)
                        If log_is_enabled Then
                            ServerCallResult("ecbObj_CANInitialize", New Object() {"R" + rValue.ToString.Trim})
                        End If
                        If rValue = 1 Then
                            Dim fl_idesteso_calcolato_per_diagnosi As Integer

                            If fl_esteso_per_diagnosi = 1 Then
                                fl_idesteso_calcolato_per_diagnosi = (Extended_CAN_Id_MS18BITS << 11) Or varAnswerBaseCANId
                            Else
                                fl_idesteso_calcolato_per_diagnosi = varAnswerBaseCANId
                            End If

                            Dim idCan As Integer = fl_idesteso_calcolato_per_diagnosi
                            If log_is_enabled Then
                                ServerCallLog("ecbObj_CANFilter", New Object() {idCan, 0S, fl_esteso_per_diagnosi})
                            End If
                            rValue = ecbObj_CANFilter(idCan, 0, fl_esteso_per_diagnosi)
                            If log_is_enabled Then
                                ServerCallResult("ecbObj_CANFilter", New Object() {"R" + rValue.ToString.Trim})
                            End If
                        End If

                    Else
                        If log_is_enabled Then
                            ServerCallLog("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {varAnswerBaseCANId, MyMask, bitrate_or_arbitrationbitrate, BaudrateChanged, line_t_conv, LineSet, fl_esteso_per_diagnosi, Extended_CAN_Id_MS18BITS})
                        End If
                        rValue = ecbObj_setCommIntefaceSettingsWithExtID(varAnswerBaseCANId, MyMask, bitrate_or_arbitrationbitrate, BaudrateChanged, line_t_conv, LineSet, fl_esteso_per_diagnosi, Extended_CAN_Id_MS18BITS)
                        If log_is_enabled Then
                            ServerCallResult("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {"R" + rValue.ToString.Trim})
                        End If
                        If rValue = 1 AndAlso
                           line_t_conv = 4 Then 'cioè ISO CAN: si memorizza l'istante dell'impostazione
                            LineSetTimeTick = Environment.TickCount
                        End If
                    End If

                Else
                    rValue = 1
                    LineSet = 1
                    BaudrateChanged = 1

                End If

            Else
                If log_is_enabled Then
                    ServerCallLog("ecbObj_setCommIntefaceSettings", New Object() {varAnswerBaseCANId, 0S, bitrate_or_arbitrationbitrate, BaudrateChanged, line_t_conv, LineSet})
                End If
                rValue = ecbObj_setCommIntefaceSettings(varAnswerBaseCANId, 0, bitrate_or_arbitrationbitrate, BaudrateChanged, line_t_conv, LineSet)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_setCommIntefaceSettings", New Object() {"R" + rValue.ToString.Trim})
                End If
            End If
            If rValue = 0 Then
                BaudrateChanged = 0
                LineSet = 0
            End If

            If BaudrateChanged = 0 Then
            End If
        Else  'chiamata vecchio stile
            LineSet = 1

            Dim varAnswerBaseCANId As Integer
            Try
                varAnswerBaseCANId = CInt(AnswerBaseCANId)
            Catch
                Exit Sub
            End Try
            If log_is_enabled Then
                ServerCallLog("ecbObj_setCANInterfaceParametersOLD", New Object() {AnswerBaseCANId, 0S, bitrate_or_arbitrationbitrate, BaudrateChanged})
            End If
            Dim rValue As Byte = ecbObj_setCANInterfaceParametersOLD(varAnswerBaseCANId, 0, bitrate_or_arbitrationbitrate, BaudrateChanged)
            If log_is_enabled Then
                ServerCallResult("ecbObj_setCANInterfaceParametersOLD", New Object() {"R" + rValue.ToString.Trim})
            End If
        End If
        If LineString = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan) Then
            BaudrateChanged = 1
        End If

    End Sub

    ''' <summary>
    ''' Kernel-side settings: uses the device's kernel bitrate, answer id, line string and extended
    ''' flag, with the caller's 18 high ID bits. Unlike the application helper, it has no CAN FD
    ''' initialise path and no 2000 ms skip, so the settings call is made every time. ISO-CAN lines
    ''' still end with BaudrateChanged 1.
    ''' </summary>
    Public Sub MYsetCANInterfaceParametersKernel(ByVal DeviceName As String, ByVal MS18bits As Integer, ByRef BaudrateChanged As Byte, ByRef LineSet As Byte)
        ' indipendentemente dal fatto che si parli di linea K o digitale
        ' dentro questa routine andranno tutte le varianti in grado di gestire ambo le situazioni.
        Dim line_t_conv As Byte
        If Exists_SetCommInterfaceSettings_Function Then
            LineSet = 0 'N.B. NON CANCELLARE A RIGA DI COMANDO
            Dim varBaudrate As Integer = DevIDVAR(DeviceName).BitRate_Kernel
            Dim varAnswerBaseCANId As Integer = DevIDVAR(DeviceName).AnswerBaseCANId_Kernel
            line_t_conv = 0
            Dim varLineString As String = DevIDVAR(DeviceName).LineString_Kernel
            Select Case varLineString
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isoCanFd)
                    line_t_conv = 8

                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan)
                    line_t_conv = 4
                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.noLine)
                    line_t_conv = 0

                Case LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.kline)

                    line_t_conv = 1
                    Select Case varBaudrate
                        Case 9600
                            varBaudrate = 125
                        Case 19200
                            varBaudrate = 250
                        Case 38400
                            varBaudrate = 500
                        Case 57600
                            varBaudrate = 1000
                    End Select
                    varAnswerBaseCANId = DevIDVAR(DeviceName).AnswerBaseCANId_Kernel * 8

            End Select

            Dim rValue As Byte
            If Exists_SetCommInterfaceSettingsWithExtID_Function Then
                Dim fl_esteso_per_diagnosi As Byte
                fl_esteso_per_diagnosi = 0
                If DevIDVAR(DeviceName).Kernel_Extended_CAN_Id_Flag Then
                    fl_esteso_per_diagnosi = 1
                End If

                If log_is_enabled Then
                    ServerCallLog("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {varAnswerBaseCANId, 0S, varBaudrate, BaudrateChanged, line_t_conv, LineSet, fl_esteso_per_diagnosi, MS18bits})
                End If
                rValue = ecbObj_setCommIntefaceSettingsWithExtID(varAnswerBaseCANId, 0, varBaudrate, BaudrateChanged, line_t_conv, LineSet, fl_esteso_per_diagnosi, MS18bits)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_setCommIntefaceSettingsWithExtID", New Object() {"R" + rValue.ToString.Trim})
                End If
            Else
                If log_is_enabled Then
                    ServerCallLog("ecbObj_setCommIntefaceSettings", New Object() {varAnswerBaseCANId, 0S, varBaudrate, BaudrateChanged, line_t_conv, LineSet})
                End If
                rValue = ecbObj_setCommIntefaceSettings(varAnswerBaseCANId, 0, varBaudrate, BaudrateChanged, line_t_conv, LineSet)
                If log_is_enabled Then
                    ServerCallResult("ecbObj_setCommIntefaceSettings", New Object() {"R" + rValue.ToString.Trim})
                End If
            End If

            If rValue = 0 Then
                BaudrateChanged = 0
                LineSet = 0
            End If

            ' Only a debug trace; the caller reads the flag itself.
            If BaudrateChanged = 0 Then
                SuperDebugPrint("impossibile settare baudrate K")
            End If

        Else  'chiamata vecchio stile
            LineSet = 1

            If log_is_enabled Then
                ServerCallLog("ecbObj_setCANInterfaceParametersOLD", New Object() {DevIDVAR(DeviceName).AnswerBaseCANId_Kernel, 0S, DevIDVAR(DeviceName).BitRate_Kernel, BaudrateChanged})
            End If
            Dim rValue As Byte = ecbObj_setCANInterfaceParametersOLD(DevIDVAR(DeviceName).AnswerBaseCANId_Kernel, 0, DevIDVAR(DeviceName).BitRate_Kernel, BaudrateChanged)
            If log_is_enabled Then
                ServerCallResult("ecbObj_setCANInterfaceParametersOLD", New Object() {"R" + rValue.ToString.Trim})
            End If

        End If
        If DevIDVAR(DeviceName).LineString_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.isocan) Then
            BaudrateChanged = 1
        End If
    End Sub

    ''' <summary>
    ''' Only records disposal; the server link is closed by SCO_ChiudiServerComunicazione or
    ''' LiberaClientEChiudiServer, not here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
        End If
        disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Appends one line of the form 'hh:mm:ss.mmm UID name(p1, p2, ...)' to ServerDebug.log in the
    ''' log directory before a library call. Strings, bytes, 16- and 32-bit integers and booleans
    ''' are written as text; any other type, such as ULong, Long or a structure, appears as '?'.
    ''' Write errors go to the debug output and are not raised.
    ''' </summary>
    Private Sub ServerCallLog(ByVal callingFunction As String, ByVal allParamsToRecord As Object())
        If callingFunction = "ecbObj_letturaBloccoMemoriaECU ReadFWName " Then
            LetturaFWNameInCorso = True
            DebugLogger.Start()
        ElseIf LetturaFWNameInCorso Then
            LetturaFWNameInCorso = False
        End If

        If OperationBackground.ToString <> "" Then
            ' The current background operation becomes an extra parameter, such as
            ' 'Background=Checking if lock is effective'.
            allParamsToRecord = allParamsToRecord.Concat(New Object() {"Background=" & OperationBackground.ToString}).ToArray
        End If

        Dim Logfname As String = Directory_Log_File_ECT() & "\ServerDebug.log"
        Dim TimestampString As String
        Dim t As TimeModule.SYSTEMTIME
        Call GetLocalTime(t)
        ' GetLocalTime supplies the milliseconds the timestamp needs, padded to three digits.
        TimestampString = VB6_Formatxx(t.wHour, "00") & ":" & VB6_Formatxx(t.wMinute, "00") & ":" & VB6_Formatxx(t.wSecond, "00") &
        "." & VB6_Formatxx(t.wMilliseconds, "000")

        ' Costruzione della stringa relativa ai parametri, usati nella chiamata
        Dim paramString As String = ""
        For i As Integer = 0 To UBound(allParamsToRecord)
            Dim cellstring As String
            If TypeOf allParamsToRecord(i) Is String Then
                cellstring = allParamsToRecord(i)
            ElseIf TypeOf allParamsToRecord(i) Is Byte Then
                cellstring = allParamsToRecord(i)
            ElseIf TypeOf allParamsToRecord(i) Is Short Then
                cellstring = allParamsToRecord(i)
            ElseIf TypeOf allParamsToRecord(i) Is UInt16 Then
                cellstring = allParamsToRecord(i)
            ElseIf TypeOf allParamsToRecord(i) Is Integer Then
                cellstring = allParamsToRecord(i)
            ElseIf TypeOf allParamsToRecord(i) Is UInt32 Then
                cellstring = allParamsToRecord(i)
            ElseIf TypeOf allParamsToRecord(i) Is Boolean Then
                cellstring = allParamsToRecord(i)
            Else
                cellstring = "?"
            End If
            paramString &= cellstring
            If i < UBound(allParamsToRecord) Then
                paramString &= ", "
            End If
        Next
        paramString = "(" & paramString & ")"

        Try
            ' AppendAllText opens, appends to and closes the file for each line.
            File.AppendAllText(Logfname, TimestampString & " " & UID & " " & callingFunction & paramString & vbCrLf)
        Catch ew As Exception
            SuperDebugPrint(ew.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the matching result line, for example 'hh:mm:ss.mmm   UID name = (R1)', with the same
    ''' type formatting as ServerCallLog; callers prefix result codes with 'R' or 'E'.
    ''' </summary>
    Public Sub ServerCallResult(ByVal functionName As String, ByVal arg() As Object)
        Dim Logfname As String = Directory_Log_File_ECT() & "\ServerDebug.log"
        Dim TimestampString As String
        Dim t As TimeModule.SYSTEMTIME
        Call GetLocalTime(t)
        TimestampString = VB6_Formatxx(t.wHour, "00") & ":" & VB6_Formatxx(t.wMinute, "00") & ":" & VB6_Formatxx(t.wSecond, "00") &
        "." & VB6_Formatxx(t.wMilliseconds, "000")

        Dim logParamStrEl As String = ""
        For i As Integer = 0 To UBound(arg)
            Dim cellstring As String
            If TypeOf arg(i) Is String Then
                cellstring = arg(i)
            ElseIf TypeOf arg(i) Is Byte Then
                cellstring = arg(i)
            ElseIf TypeOf arg(i) Is Short Then
                cellstring = arg(i)
            ElseIf TypeOf arg(i) Is UInt16 Then
                cellstring = arg(i)
            ElseIf TypeOf arg(i) Is Integer Then
                cellstring = arg(i)
            ElseIf TypeOf arg(i) Is UInt32 Then
                cellstring = arg(i)
            ElseIf TypeOf arg(i) Is Boolean Then
                cellstring = arg(i)
            Else
                cellstring = "?"
            End If
            logParamStrEl &= cellstring
            If i < UBound(arg) Then
                logParamStrEl &= ", "
            End If
        Next
        logParamStrEl = "(" & logParamStrEl & ")"
        Try
            File.AppendAllText(Logfname, TimestampString & "   " & UID & " " & functionName & " = " & logParamStrEl & vbCrLf)
        Catch ew As Exception
            SuperDebugPrint(ew.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Lists every byte of the two hex strings, changed or not, as an offset with its before and
    ''' after values; both strings are converted in the device's byte order. For nbyte 2, offset 10,
    ''' '0102' before and '01FF' after on a big-endian device, it gives offset 10: 01 to 01, and
    ''' offset 11: 02 to FF. nbyte 0 gives an empty array.
    ''' </summary>
    Public Function GetChangedBufferInfo(ByVal devicename As String, ByVal nbyte As Integer, ByVal OffsetIniziale As Integer, ByVal TestoEsaPrimaDiScrittura As String, ByVal TestoEsaDaInviareAScrittura As String) As EvneZa.ModifiedByteInfo()
        Dim ElementiModificati() As EvneZa.ModifiedByteInfo
        ReDim ElementiModificati(-1)
        Dim BaseZeroBufPrimaDiScrittura() As Byte
        Dim BaseZeroBufDaInviareAScrittura() As Byte
        BaseZeroBufPrimaDiScrittura = ONEBASED_BUFFER_FROM_HEX(devicename, TestoEsaPrimaDiScrittura, nbyte)
        BaseZeroBufDaInviareAScrittura = ONEBASED_BUFFER_FROM_HEX(devicename, TestoEsaDaInviareAScrittura, nbyte)

        If BaseZeroBufPrimaDiScrittura.Length < 2 Then
            Return ElementiModificati
        End If

        If BaseZeroBufPrimaDiScrittura.Length <> BaseZeroBufDaInviareAScrittura.Length Then
            ReDim Preserve BaseZeroBufPrimaDiScrittura(UBound(BaseZeroBufDaInviareAScrittura))
        End If

        ' Both buffers are 1-based with nbyte + 1 elements, so the list has nbyte entries, read
        ' from index i + 1.
        ReDim ElementiModificati(UBound(BaseZeroBufPrimaDiScrittura) - 1)
        For i As Integer = 0 To UBound(ElementiModificati)
            ElementiModificati(i).offset = OffsetIniziale + i
            ElementiModificati(i).valueBefore = BaseZeroBufPrimaDiScrittura(i + 1)
            ElementiModificati(i).valueAfter = BaseZeroBufDaInviareAScrittura(i + 1)
        Next
        Return ElementiModificati

    End Function

    ''' <summary>
    ''' Decodes a 2- or 4-byte address starting at CANRxBuffer(1); other sizes give 0. When the
    ''' device is big-endian or forced to MSB-first, the bytes are reversed in the caller's buffer
    ''' itself: 00 01 20 00 becomes 00 20 01 00 and reads as &amp;H00012000. The size byte after the
    ''' address lies outside the reversed range.
    ''' </summary>
    Public Function IndirizzoCalcoloProtetto(ByVal CANRxBuffer() As Byte, ByVal AddressSize As Integer, ByVal datainv As Boolean, ByVal ForceTSAddressToMSBLSB As Boolean) As AddressS
        IndirizzoCalcoloProtetto = New AddressS
        If datainv = False Or ForceTSAddressToMSBLSB Then
            Array.Reverse(CANRxBuffer, 1, AddressSize)
        End If
        Dim appo_addr As ULong
        If AddressSize = 4 Then
            appo_addr = BitConverter.ToUInt32(CANRxBuffer, 1)
        ElseIf AddressSize = 2 Then
            appo_addr = BitConverter.ToUInt16(CANRxBuffer, 1)
        Else
            appo_addr = 0
        End If
        IndirizzoCalcoloProtetto.SetAddress(appo_addr)

    End Function

    ''' <summary>
    ''' Passes the signed engineering value, 2 raised to the variable's custom size, and the
    ''' control's signedness to EvneZa.ForcePositiveAbsolute.
    ''' </summary>
    Public Function ForcePositive(ByVal signedbin As Double, ByVal Contro As CtrlWinClass) As UInt64
        Return EvneZa.ForcePositiveAbsolute(signedbin,
                                                     2 ^ (Contro.VarAddressAndSize.VarSource.CustomSize(Contro.ComLanguage)),
                                                     EvneZa.IsSigned(Contro.RepresentationAndControlType))
    End Function

    ''' <summary>
    ''' Converts a raw value using the control's scaling, the size from its variable source and its
    ''' signedness.
    ''' </summary>
    Public Function Bintoing_X(ByVal valorebin As ULong, ByVal Contro As CtrlWinClass) As Double
        Return Contro.CustomScaling.BintoingDouble_X(valorebin,
                                                     Contro.VarAddressAndSize.VarSource.CustomSize(Contro.ComLanguage),
                                                     EvneZa.IsSigned(Contro.RepresentationAndControlType))
    End Function

    ''' <summary>
    ''' Converts an engineering value to a raw value, using the byte count chosen by
    ''' NumeroByteFiltratoPerVarPotenziometro.
    ''' </summary>
    Public Function Ingtobin_X(ByVal valoreing As Double, ByVal Contro As CtrlWinClass, ByVal elforiented As Boolean) As ULong

        Return Contro.CustomScaling.Ingtobin_X(valoreing,
                                               NumeroByteFiltratoPerVarPotenziometro(Contro, elforiented),
                                               EvneZa.IsSigned(Contro.RepresentationAndControlType))
    End Function

    ''' <summary>
    ''' For potentiometer controls the byte count is the variable's custom size. When that size is 0
    ''' (and, for non-ELF devices, DtbNByte is also 0), it starts at 1 and doubles until the custom
    ''' limits fit the structural range of that size, stopping at 4. With identity scaling, unsigned
    ''' limits 0 to 300 do not fit 0..255 but fit 0..65535, giving 2. Other controls take the custom
    ''' size directly.
    ''' </summary>
    Public Function NumeroByteFiltratoPerVarPotenziometro(ByVal contro As CtrlWinClass, ByVal elforiented As Boolean) As Integer
        Dim nbytes As Integer
        Select Case contro.tipo
            Case CtrlWinClass.Types.MisuratorePotenziometro
                Dim set_to_one As Boolean = False
                If elforiented Then
                    nbytes = contro.VarAddressAndSize.VarSource.CustomSize(contro.ComLanguage)
                Else
                    nbytes = contro.VarAddressAndSize.VarSource.CustomSize(contro.ComLanguage)
                    If nbytes = 0 Then
                        set_to_one = True
                        nbytes = contro.DtbNByte
                        If nbytes = 0 Then
                            nbytes = 1
                        End If
                    End If
                End If
                If nbytes = 0 Then
                    set_to_one = True
                    nbytes = 1
                End If
                If set_to_one Then
                    While True
                        'Potenziometro
                        Dim strutt_copy As CtrlWinClass = CType((contro.Clone), CtrlWinClass)
                        ' Works on a clone, so the control's own limits are untouched; signed
                        ' sizes span -256^n/2 to 256^n/2 - 1, which is -128 to 127 for one byte.
                        strutt_copy.PotMinStrutturale_ING_scaled = 0
                        If EvneZa.IsSigned(strutt_copy.RepresentationAndControlType) Then
                            strutt_copy.PotMinStrutturale_ING_scaled = -EvneZa.SafePot(CShort((256)), CShort((nbytes))) / 2
                        End If
                        strutt_copy.PotMaxStrutturale_ING_scaled = EvneZa.SafePot(CShort((256)), CShort((nbytes))) - 1
                        If EvneZa.IsSigned(strutt_copy.RepresentationAndControlType) Then
                            strutt_copy.PotMaxStrutturale_ING_scaled = EvneZa.SafePot(CShort((256)), CShort((nbytes))) / 2 - 1
                        End If

                        Dim Incr_pot_min_mem_shared As Double
                        Incr_pot_min_mem_shared = strutt_copy.CustomScaling.BintoingDouble_X(EvneZa.ForcePositiveAbsolute(strutt_copy.PotMinStrutturale_ING_scaled,
                                                                                                                                    nbytes,
                                                                                                                                    EvneZa.IsSigned(strutt_copy.RepresentationAndControlType)),
                                                                                            nbytes,
                                                                                            EvneZa.IsSigned(strutt_copy.RepresentationAndControlType))
                        Dim Incr_pot_max_mem_shared As Double
                        Incr_pot_max_mem_shared = strutt_copy.CustomScaling.BintoingDouble_X(EvneZa.ForcePositiveAbsolute(strutt_copy.PotMaxStrutturale_ING_scaled,
                                                                                                                                    nbytes,
                                                                                                                                    EvneZa.IsSigned(strutt_copy.RepresentationAndControlType)),
                                                                                            nbytes,
                                                                                            EvneZa.IsSigned(strutt_copy.RepresentationAndControlType))
                        Dim IncrPotLimMinCust_mem_shared As Double
                        IncrPotLimMinCust_mem_shared = strutt_copy.CustomScaling.BintoingDouble_X(strutt_copy.PotLimMinCustom_NOT_scaled,
                                                                                                  nbytes,
                                                                                                  EvneZa.IsSigned(strutt_copy.RepresentationAndControlType))
                        Dim IncrPotLimMaxCust_mem_shared As Double
                        IncrPotLimMaxCust_mem_shared = strutt_copy.CustomScaling.BintoingDouble_X(strutt_copy.PotLimMaxCustom_NOT_scaled,
                                                                                                  nbytes,
                                                                                                  EvneZa.IsSigned(strutt_copy.RepresentationAndControlType))

                        ' Exits when both custom limits lie within the structural range, compared
                        ' in engineering units.
                        If (Not (IncrPotLimMinCust_mem_shared < Incr_pot_min_mem_shared Or IncrPotLimMinCust_mem_shared > Incr_pot_max_mem_shared Or
                            IncrPotLimMaxCust_mem_shared > Incr_pot_max_mem_shared Or IncrPotLimMaxCust_mem_shared < Incr_pot_min_mem_shared)) Then
                            Exit While
                        ElseIf nbytes = 4 Then 'è l'ultimo possibile aumento di byte rimasto
                            Exit While
                        End If
                        nbytes = nbytes * 2
                    End While
                End If
            Case Else
                nbytes = contro.VarAddressAndSize.VarSource.CustomSize(contro.ComLanguage)
        End Select
        Return nbytes

    End Function

    ''' <summary>
    ''' The ANSI LoadLibrary, matching the plain string argument.
    ''' </summary>
    Private Declare Function LoadLibrary Lib "kernel32.dll" Alias "LoadLibraryA" (ByVal dllToLoad As String) As IntPtr
    Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal moduleHandle As IntPtr, ByVal methodName As String) As UIntPtr
    Private Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Boolean

    ''' <summary>
    ''' Loads the library, looks up the export by name and frees the library again; returns False if
    ''' either step fails or throws. The constructor uses it to probe each optional export once.
    ''' </summary>
    Private Function DeterminaEsistenzaFunzione(ByVal dllname As String, ByVal functionName As String) As Boolean
        Dim dll_handle As IntPtr
        Dim functionaddress As UIntPtr
        Dim result As Boolean = False
        Try
            dll_handle = LoadLibrary(dllname)
            If dll_handle <> IntPtr.Zero Then
                functionaddress = GetProcAddress(dll_handle, functionName)
                If functionaddress = UIntPtr.Zero Then
                    result = False
                Else
                    result = True
                End If
                FreeLibrary(dll_handle)
            End If
        Catch ex As Exception

        End Try

        Return result
    End Function

End Class
