' Holds everything needed to program a device: the injected communication object, remote database
' manager, remote agent, menus, language, and settings for an optional external application. It
' also defines a shared table of integer message and error codes. The constructor stores these
' collaborators and derives CommErrorCode from an "L<number>" language code. It then builds the
' list of communication line type names, adding CAN ISO FD only when the agent reports support for
' it. OmniProgram is the entry point: a binary file name or logical unit sends the request to
' OmniBinary, otherwise non-null hybrid data sends it to OmniCalibration, and if neither applies
' it returns 10300.
Imports DevComponents.DotNetBar.Controls
Imports System.IO
Imports System.Runtime.InteropServices
Imports TalvaLor.BaseClass_File
Imports LandaVik
Imports IxneLor
Imports GallaNor.HybridData
Imports GallaNor.CommonModuleAC
Imports GallaNor.ModuloLowAC
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentInterface
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports TalvaLor.Programming
Imports LandaVik.LorneNex

Namespace TalvaLor
Partial Public Class Programming
    Implements IDisposable
    ''' <summary>
    ''' Line type names in a fixed order: COM, USB, ETH, then CANISOFD when the agent handles it.
    ''' They are filled once in the constructor.
    ''' </summary>
    Private DeviceList As List(Of String)

    ' Dichiarazione evento FreedEvent
    Public Event Freed As FreedEventHandler
    ''' <summary>
    ''' Created in the constructor, so it is non-null for the object's whole life, even though
    ''' nothing is started there.
    ''' </summary>
    Private _externalProcess As Process
    Private _isExternalRunning As Boolean
    Public ExternalApplicationIsPseudoprogrammer As Boolean
    Public ExternalApplication As String
    Public ExternalApplication_Parameters As String
    ''' <summary>
    ''' Starts empty; being public, it is filled only by code outside this class.
    ''' </summary>
    Public ExternalApplication_PositiveResults As New List(Of Integer)

#Region "Id comandi per Interfaccia Agent + Modem"
    ' ''COMANDI
    Public Const Messaggio_Dispositivo_Index As Integer = 0 'PROGRAMMAZIONE DEL DISPOSITIVO
    Public Const Messaggio_SpegnereChiave_Index As Integer = 1 'SPEGNERE LA CHIAVE
    Public Const Messaggio_AccendereChiave_Index As Integer = 2 'ACCENDERE LA CHIAVE
    Public Const Messaggio_AzzeramentoFlash_Index As Integer = 3 'AZZERAMENTO MEMORIA FLASH?
    Public Const Messaggio_TrasmissioneInCorso_Index As Integer = 4 'TRASMISSIONE FILE IN CORSO
    Public Const Messaggio_Avanzamento_Index As Integer = 5 'AVANZAMENTO IN CORSO
    Public Const Messaggio_PremereEsc_Index As Integer = 6 'PREMERE ESC
    Public Const Messaggio_SpegnereEAccendereChiave_Index As Integer = 7 'SPEGNERE E RIACCENDERE LA CHIAVE
    Public Const Messaggio_AbilitazioneWren_Index As Integer = 8 'ABILITAZIONE WREN
    Public Const Messaggio_SimulazioneSpegnimento_Index As Integer = 9 'SIMULAZIONE SPEGNIMENTO
    Public Const Messaggio_TrasmissioneOk_Index As Integer = 10 'TRASMISSIONE FINITA CON SUCCESSO
    ' ''ERRORI
    Public Const ERRORE_Errore_in_ricezione_ENQ As Integer = 11 'ERRORE IN RICEZIONE ENQ
    Public Const ERRORE_Errore_in_ricezione_ACK As Integer = 12 'ERRORE IN RICEZIONE ACK
    Public Const ERRORE_Programmazione_interrotta_da_utente As Integer = 13 'PROGRAMMAZIONE INTERROTTA DA UTENTE
    ''' <summary>
    ''' Codes 15 and 17 are not assigned, so the numbering is not contiguous.
    ''' </summary>
    Public Const ERRORE_OperazioniConDeviceAusiliario As Integer = 14
    Public Const ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati As Integer = 16
    Public Const ERRORE_Indirizzo_di_scrittura_fuori_limiti As Integer = 18 'INDIRIZZO DI SCRITTURA FUORI LIMITI
    Public Const ERRORE_Scrittura_dati_fallita As Integer = 19 'SCRITTURA DATI FALLITA
    Public Const ERRORE_Time_Out_Nessun_Checksum_ricevuto As Integer = 20 'TIME OUT NESSUN CHEKSUM RICEVUTO
    Public Const ERRORE_Errore_di_Checksum As Integer = 21 'ERRORE DI CHEKSUM
    Public Const ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri As Integer = 22
    ''' <summary>
    ''' Message indexes 23 to 25 and 31 to 33 are interleaved with error codes in the same number
    ''' space, so only the prefix of a name, not its numeric range, tells a message from an error.
    ''' </summary>
    Public Const Messaggio_ErroreApplicazione_Index As Integer = 23
    Public Const Messaggio_DisabilitazioneWren_Index As Integer = 24 'DISABILITAZIONE WREN
    Public Const Messaggio_ResetCan_Index As Integer = 25
    Public Const ERRORE_Timeout_Aspettando_key_on As Integer = 26
    Public Const ERRORE_Timeout_Aspettando_key_off As Integer = 27
    Public Const ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off As Integer = 28
    Public Const Messaggio_AttesaAccensione_Index As Integer = 31
    Public Const Messaggio_TempoRimastoAlloSpegnimento_Index As Integer = 32
    Public Const Messaggio_DeviceSpento_Index As Integer = 33
    Public Const ERRORE_Trasmissione_Interrotta_per_errore_CAN As Integer = 34


    ''' <summary>
    ''' Codes jump from 34 to 50, leaving 35 to 49 unassigned.
    ''' </summary>
    Public Const ERRORE_Errore_Ricevuto_NACK As Integer = 50
    Public Const ERRORE_Errore_Imprevisto As Integer = 51

#End Region

    Private ReadOnly ApplicationIndex As Byte = 0
    Private ReadOnly ActiveBitRate As Byte = 1
#Region "Dichiarazione di Variabili Generiche"

    Protected disposed As Boolean = False

    Private _dialogActive As Boolean = False
    Private UseExtendedAddressing As Boolean = True

#End Region
    Private _devicesXml As BRISATIXDbClassLibrary.JalvaNo
    Private ProgrammingForm As BitRateDisplay.ProgramInterfaceForm
    Private _progressBar As BarForm
    Private _applicationMenu As DataSet
    Private _commonMenu As DataSet
    Private LanguageCode As String
    ''' <summary>
    ''' Set only when the language code is "L" followed by a number; otherwise it keeps the Integer
    ''' default of 0.
    ''' </summary>
    Private CommErrorCode As Integer
    Public extern_ErroreCanUsb As Boolean
    Public extern_logFlag As Boolean
    Private _communication As BRISATIXCommLibrary.SyneBex
    Private _remoteDatabaseManager As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
    Private _remoteAgent As Remotable32AgentInterface.IRemotable32AgentInterface
    Private _windowState As System.Windows.Forms.FormWindowState

    ''' <summary>
    ''' The upper bound is ERRORE_Programmazione_interrotta_da_utente - 1 = 13 - 1 = 12, so the
    ''' array has 13 elements, indexed 0 through 12.
    ''' </summary>
    Public MeseInglese(ERRORE_Programmazione_interrotta_da_utente - 1) As String
    Public LastSerialNumberStart As Integer

    ''' <summary>
    ''' In_LinguaSel and in_MyRemotable32AgentInterfaceObj must not be Nothing, because the body
    ''' reads LanguageCode.Length and _remoteAgent.CANISOFD_Is_Handled directly. The other
    ''' references are stored without being used here.
    ''' </summary>
    Public Sub New(ByVal In_ApplicationMenu As DataSet, ByVal In_CommonMenu As DataSet, ByVal In_LinguaSel As String, ByVal in_BRISATIXCommObj As BRISATIXCommLibrary.SyneBex, ByVal in_JalvaNoObj As BRISATIXDbClassLibrary.JalvaNo, ByVal in_MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal in_MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface)
        _communication = in_BRISATIXCommObj
        _remoteDatabaseManager = in_MyRemotableDatabaseManagementInterfaceObj
        _remoteAgent = in_MyRemotable32AgentInterfaceObj
        _applicationMenu = In_ApplicationMenu
        _commonMenu = In_CommonMenu
        LanguageCode = In_LinguaSel
        ' The `And` evaluates both operands, which is harmless here since both read the same
        ' non-null string. A code of just "L" has length 1 and is skipped, leaving CommErrorCode
        ' at 0.
        If LanguageCode.Length > 1 And LanguageCode.StartsWith("L") Then
            ' Takes everything after the leading "L". For "L3": Substring(1, 2 - 1) = "3", so
            ' CommErrorCode = 3. A suffix that is not numeric, such as "LX", makes CInt throw
            ' InvalidCastException out of the constructor.
            CommErrorCode = CInt(LanguageCode.Substring("L".Length, LanguageCode.Length - "L".Length))
        End If
        _devicesXml = in_JalvaNoObj
        _externalProcess = New Process()

        DeviceList = New List(Of String) From {
            LorneNex.CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.cltCOM),
            LorneNex.CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.cltUSB),
            LorneNex.CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.cltETH)
            }
        ' The agent is asked only once, at construction, so a later change in its CAN ISO FD
        ' support is not reflected in DeviceList.
        If _remoteAgent.CANISOFD_Is_Handled Then
            'NOTA: Se la progDll supporta la modalità canisofd 
            DeviceList.Add(LorneNex.CommunicationLineTypeHelper.FromCodeToString(CommunicationLineType.cltCANISOFD))
        End If
    End Sub

    ''' <summary>
    ''' Win32 IsWindow returns nonzero when the handle still identifies an existing window.
    ''' </summary>
    Private Declare Function IsWindow Lib "user32" Alias "IsWindow" (ByVal p0 As IntPtr) As Integer

    ''' <summary>
    ''' Fills the SYSTEMTIME structure passed by reference with the current local date and time.
    ''' </summary>
    Private Declare Sub GetLocalTime Lib "kernel32" Alias "GetLocalTime" (ByRef p0 As SYSTEMTIME)

    ''' <summary>
    ''' PostMessageA queues the message to the window's thread and returns without waiting for it to
    ''' be processed.
    ''' </summary>
    Private Declare Function PostMessageA Lib "user32" Alias "PostMessageA" (ByVal p0 As IntPtr, ByVal p1 As Integer, ByVal p2 As Integer, ByVal p3 As Integer) As IntPtr

    ''' <summary>
    ''' GetKeyState sets the high bit of the returned Short, making it negative, when the key is
    ''' down.
    ''' </summary>
    Private Declare Function GetKeyState Lib "user32" Alias "GetKeyState" (ByVal p0 As Integer) As Short

    Public Const PACCHETTI_IN_1_WRITEFILE As Int16 = 200

    ''' <summary>
    ''' Chooses one of two programming paths and returns that path's result unchanged.
    ''' GenericHybridData, TestIdDeviceModificato and NuovoValoreTestIddevice are ByRef and
    ''' forwarded as such, so changes the called method makes reach this method's caller.
    ''' TipologiaCalibrazione and AbsoluteNotFilteredMemoryMapCalibration0BasedIndex are forwarded
    ''' only on the calibration path.
    ''' </summary>
    Public Function OmniProgram(ByVal owner As Form, _
                                ByVal MyRemotableDatabasemanagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, _
                                ByVal AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, _
                                ByVal DaLineaDiComando As Boolean, _
                                ByVal FwLikeBinaryFullFileName As String, _
                                ByVal BINGEN_ContenutoFileBinario As String, _
                                ByVal BINGEN_SizeFileBinario As UInt32, _
                                ByVal BINGEN_LogicalUnitFileBinario As String, _
                                ByVal BINGEN_Filler As Byte, _
                                ByRef GenericHybridData As GallaNor.HybridData, _
                                ByVal OriginalCalibrationFullFileName As String, _
                                ByVal TipologiaCalibrazione As LandaVik.LorneNex.SoftwareCategory, _
                                ByVal AbsoluteNotFilteredMemoryMapCalibration0BasedIndex As Integer, _
                                ByVal NomeCompletoFileDeviceTarget As String, _
                                ByVal NomeCompletoFileDeviceAux As String, _
                                ByVal CodiceInterfacciaCan As Integer, _
                                ByVal PROGRAMMER_ID As Integer, _
                                ByVal ForcedIP As String, _
                                ByVal SerialeECU As String, _
                                ByVal CRP_output_is_ignored As Integer, _
                                ByVal istruzioni As Instruction(), _
                                ByVal enviro() As KeyValue, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer

        ' Returned unchanged when both file-name inputs are empty and GenericHybridData is
        ' Nothing, so neither path runs.
        Dim out As Integer = 10300
        ' VB string comparison treats Nothing as equal to "", so a Nothing file name counts as
        ' empty. When binary input is present this branch wins, even if hybrid data is also
        ' supplied.
        If FwLikeBinaryFullFileName <> "" Or BINGEN_LogicalUnitFileBinario <> "" Then
            'non faccio alcun controllo sul device, poichè ExeProgram_bin(..., ....) ci pensa da solo 
            out = OmniBinary(owner, _
                             MyRemotableDatabasemanagementInterfaceObj, _
                             MyRemotable32AgentInterfaceObj, _
                             AlterParameter, _
                             DaLineaDiComando, _
                             FwLikeBinaryFullFileName, _
                             BINGEN_ContenutoFileBinario, _
                             BINGEN_SizeFileBinario, _
                             BINGEN_LogicalUnitFileBinario, _
                             BINGEN_Filler, _
                             GenericHybridData, _
                             OriginalCalibrationFullFileName, _
                             NomeCompletoFileDeviceTarget, _
                             NomeCompletoFileDeviceAux, _
                             CodiceInterfacciaCan, _
                             PROGRAMMER_ID, _
                             ForcedIP, _
                             SerialeECU, _
                             CRP_output_is_ignored, _
                             istruzioni, _
                             enviro, TestIdDeviceModificato, NuovoValoreTestIddevice)
        ElseIf GenericHybridData IsNot Nothing Then
            ' Reached only when there is no binary file name or logical unit and hybrid data is
            ' present.
            out = OmniCalibration(owner, _
                                  MyRemotableDatabasemanagementInterfaceObj, _
                                  MyRemotable32AgentInterfaceObj, _
                                  AlterParameter, _
                                  DaLineaDiComando, _
                                  GenericHybridData, _
                                  OriginalCalibrationFullFileName, _
                                  TipologiaCalibrazione, _
                                  AbsoluteNotFilteredMemoryMapCalibration0BasedIndex, _
                                  NomeCompletoFileDeviceTarget, _
                                  NomeCompletoFileDeviceAux, _
                                  CodiceInterfacciaCan, _
                                  PROGRAMMER_ID, _
                                  ForcedIP, _
                                  SerialeECU, _
                                  CRP_output_is_ignored, _
                                  istruzioni, _
                                  enviro, TestIdDeviceModificato, NuovoValoreTestIddevice)
        End If
        ' Either the chosen path's result or the 10300 default set at the start.
        Return out
    End Function


End Class
End Namespace
