' Sets the logging flag, wraps the shared dialog helpers, and drives the writing of one
' calibration from the PC to the ECU. Each dialog wrapper raises a shared _dialogActive flag for
' the length of the dialog and then puts back its earlier value.
' TrasmissioneCalibrazionePrincipale reads the MemoryMap table, picks the target calibration row
' and branches on its ToDeviceVia column. Value 0 resolves addresses, size and paging and hands
' off to SendMapFromPCToECU. Value 1 collects transfer settings, pads the buffer and calls
' Client_SendFirmwareAndMapFromPCToECU while holding the communication server lock. Status texts
' come from GetMessaggio_frmStato, and Gestione_frmStato writes them into a label.
Imports GallaNor.CommonModuleAC
Imports IxneLor
Imports GallaNor
Imports VallaLin
Imports ECTDbClassLibrary
Imports Remotable32AgentInterface

Namespace TalvaLor
Partial Public Class Programming
        Implements IDisposable


#Region "Members"

#End Region



#Region "Commnad Disposed List"

    ''' <summary>
    ''' Logging is switched on when a Log.ask marker file exists in the log folder, or failing that
    ''' when CheckDev returns True. In the marker case EC.log is opened in Output mode and closed at
    ''' once, which leaves it empty for the new session.
    ''' </summary>
    Public Sub InizializzaLog()
        ' Dir$ returns an empty string when no file matches, so any non-empty result means the
        ' marker is present.
        If Dir$(LandaVik.Folders.Directory_Log_File_ECT & "\Log.ask") <> "" Then
            extern_logFlag = True
            ' File number 5 is opened and closed right away only to create or truncate the log
            ' file; nothing is written here.
            FileOpen(5, LandaVik.Folders.Directory_Log_File_ECT & "\EC.log", OpenMode.Output, OpenAccess.Default, OpenShare.Default, -1)
            FileClose(5)
        ElseIf CheckDev() Then
            extern_logFlag = True
        Else
            extern_logFlag = False

        End If

    End Sub



#End Region



#Region "proprietà"

#End Region


    ''' <summary>
    ''' The previous _dialogActive value is saved and restored rather than reset to False, so a
    ''' dialog opened while another is already flagged leaves the flag True for the outer one.
    ''' </summary>
    Public Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal Prompt As String, Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal Title As String = "") As MsgBoxResult

        Dim savedDialogActive As Boolean = _dialogActive

        _dialogActive = True
        ' Title goes before Prompt in the helper's argument order, which differs from this
        ' wrapper's own parameter order.
        Filtered_Gestione_MsgBox = IxneLor.Dialogs.Gestione_MsgBox(owner, Title, Prompt, Buttons, MessageBoxIcon.None)
        _dialogActive = savedDialogActive

    End Function

    ''' <summary>
    ''' The text comes from the menu datasets by message ID in the chosen language, with Arg
    ''' substituted into it, and the window title is always the program title.
    ''' </summary>
    Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Int16, ByVal ParamArray Arg As String()) As MsgBoxResult

        Dim savedDialogActive As Boolean = _dialogActive

        _dialogActive = True
        Filtered_Gestione_MsgBox = IxneLor.Dialogs.Gestione_MsgBox(owner, ApplicationResources.Host.ProgramInfoSource.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)
        _dialogActive = savedDialogActive

    End Function

    ''' <summary>
    ''' cancelinout is passed ByRef to the helper, so the caller learns through it whether the user
    ''' cancelled; the last two helper arguments are fixed at False and 0.
    ''' </summary>
    Function Filtered_Gestione_InputBox(ByVal owner As Form, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String,
                                      ByVal ID As Int16,
                                    ByVal Arg3() As String, ByVal defo As String, ByVal goodkey As String,
                                    Optional ByRef cancelinout As Boolean = False, Optional ByVal Parolamode As Boolean = False) As String

        Dim savedDialogActive As Boolean = _dialogActive

        _dialogActive = True


        ' Leading and trailing spaces are removed from whatever the user typed before it is
        ' returned.
        Filtered_Gestione_InputBox = Trim(IxneLor.Dialogs.Gestione_InputBox(owner, ApplicationResources.Host.ProgramInfoSource.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, ID, Arg3, defo, goodkey, cancelinout, Parolamode, False, 0))

        _dialogActive = savedDialogActive

    End Function


#Region "TrasmissioneCalibrazionePrincipale"

    ''' <summary>
    ''' The result code starts as UnableToWriteCalibrationData and becomes NoError only after a
    ''' successful ToDeviceVia 1 send. Via 0 returns whatever SendMapFromPCToECU returns. A
    ''' ToDeviceVia value other than 0 or 1, or an empty buffer on via 0, falls through with the
    ''' default. TestIdDeviceModificato and NuovoValoreTestIddevice are written only when a via 1
    ''' send succeeds and the TestIdDevice flag has changed.
    ''' </summary>
    Public Function TrasmissioneCalibrazionePrincipale(ByVal owner As Form, ByVal silent As Boolean,
                                                       ByRef CalibrationHybridData As HybridData,
                                                       ByVal NomeFileCalibrazioneOriginale As String,
                                                       ByVal NomeCompletoFileDeviceTarget As String,
                                                       ByVal Tras_database As DataSet,
                                                       ByVal databaseIsEncrypted As Boolean,
                                                       ByVal indice_progressivo_calibrazione_dest_BASE0 As Integer,
                                                       ByVal CodiceInterfacciaCan As Integer,
                                                       ByVal PROGRAMMER_ID As Integer,
                                                       ByVal SerialeECU As String,
                                                       ByVal istruzioni() As Instruction,
                                                       ByVal DeviceNameAux As String, ByVal suffissoflash As String,
                                                       ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As MEMORYINTERFACEERRORS_enum

        ' This default is what every path returns if it sets no other code.
        TrasmissioneCalibrazionePrincipale = MEMORYINTERFACEERRORS_enum.UnableToWriteCalibrationData

#Region "dichiarazione Variabili locali"

#Region "Variabili generiche"

        Dim RigaDaScrivere As DataRow
        Dim CalibrationDataTable As DataTable

#End Region

        ' Holds the calibration address measured from the start of the password-protected area;
        ' via 0 only.
        Dim CalibrationStartAddressC167 As New AddressS

#Region "Variabili per DeviceWithBlockTransferAtAddress"

        Dim passwordStartAddress As New AddressS
        Dim CalibrationFirstAddress As New AddressS

        Dim CalibrationSize As Integer
        ' Distance from the password start address to the first calibration's start address; it
        ' stays 0 when no password handling is needed.
        Dim PasswordProtectedArea As Long
        Dim PageSize As Integer
        Dim PacketPacketuSecInterval As Integer

        Dim ByteUpdateDelay As Double

#End Region

#Region "variabili per query accensione"

        Dim MAPPA As String


        Dim OkChar As String

        Dim listaOggettiTimeScalato As New SyneBex.TimeLeftType

        ' Zero-length arrays, so no switch entries are sent.
        Dim SwitchStrings(-1) As String
        Dim SwitchAddress(-1) As Integer

        ' Slots 0 to 100 are indexed by the message constants below, so every constant used must
        ' stay within that range.
        Dim Messaggio_frmStato(100) As String

        Dim ResetType As SyneBex.ResetType

        Dim AllowRetry As Boolean

        Dim SendStartAddressAndSize As Integer
        Dim SendSizeAfterACK As Integer
        Dim SendStartAddressAndSizeAfterACK As Integer
        Dim TestIdDevice As Boolean

#End Region

#Region "wPFM"

        Dim WPfmPasswordAddress As Integer

#End Region

#Region "wCAL"

        Dim calibrationPasswordAddress As Integer
        Dim CpVersion As Integer

        Dim ManualOffOn As Boolean


        Dim muSecPauseAfterACK As Double

        Dim TimeOutToCheckSum As Integer


#End Region

#Region "Write CAL table"

        ' Starts True and is given both to the page-size lookup and to SendMapFromPCToECU.
        Dim ReadCalibrationSizeFromDevice As Boolean = True

#End Region
#End Region

#Region "init messaggi stato"
        ' Section 1 messages 0 to 9 are loaded by position; the named constants below fill their
        ' own slots.
        Messaggio_frmStato(0) = GetMessaggio_frmStato(1, 0, "")
        Messaggio_frmStato(1) = GetMessaggio_frmStato(1, 1, "")
        Messaggio_frmStato(2) = GetMessaggio_frmStato(1, 2, "")
        Messaggio_frmStato(3) = GetMessaggio_frmStato(1, 3, "")
        Messaggio_frmStato(4) = GetMessaggio_frmStato(1, 4, "")
        Messaggio_frmStato(5) = GetMessaggio_frmStato(1, 5, "")
        Messaggio_frmStato(6) = GetMessaggio_frmStato(1, 6, "")
        Messaggio_frmStato(7) = GetMessaggio_frmStato(1, 7, "")
        Messaggio_frmStato(8) = GetMessaggio_frmStato(1, 8, "")
        Messaggio_frmStato(9) = GetMessaggio_frmStato(1, 9, "")
        ' The success text is the only one built with a trailing space.
        Messaggio_frmStato(Messaggio_TrasmissioneOk_Index) = GetMessaggio_frmStato(1, Messaggio_TrasmissioneOk_Index, " ")
        Messaggio_frmStato(ERRORE_Errore_in_ricezione_ENQ) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ENQ, "")
        Messaggio_frmStato(ERRORE_Errore_in_ricezione_ACK) = GetMessaggio_frmStato(1, ERRORE_Errore_in_ricezione_ACK, "")
        Messaggio_frmStato(ERRORE_Programmazione_interrotta_da_utente) = GetMessaggio_frmStato(1, ERRORE_Programmazione_interrotta_da_utente, "")
        Messaggio_frmStato(ERRORE_OperazioniConDeviceAusiliario) = GetMessaggio_frmStato(1, ERRORE_OperazioniConDeviceAusiliario, "")
        Messaggio_frmStato(ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati) = GetMessaggio_frmStato(1, ERRORE_Errore_di_timeout_durante_la_attesa_del_Frame_di_dati, "")
        Messaggio_frmStato(ERRORE_Indirizzo_di_scrittura_fuori_limiti) = GetMessaggio_frmStato(1, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
        Messaggio_frmStato(ERRORE_Scrittura_dati_fallita) = GetMessaggio_frmStato(1, ERRORE_Scrittura_dati_fallita, "")
        Messaggio_frmStato(ERRORE_Time_Out_Nessun_Checksum_ricevuto) = GetMessaggio_frmStato(1, ERRORE_Time_Out_Nessun_Checksum_ricevuto, "")
        Messaggio_frmStato(ERRORE_Errore_di_Checksum) = GetMessaggio_frmStato(1, ERRORE_Errore_di_Checksum, "")
        Messaggio_frmStato(ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri) = GetMessaggio_frmStato(1, ERRORE_Nessun_checksum_ricevuto_Ricevuto_errato_numero_caratteri, "")
        Messaggio_frmStato(Messaggio_ErroreApplicazione_Index) = GetMessaggio_frmStato(1, Messaggio_ErroreApplicazione_Index, "")
        Messaggio_frmStato(Messaggio_DisabilitazioneWren_Index) = GetMessaggio_frmStato(1, Messaggio_DisabilitazioneWren_Index, "")
        Messaggio_frmStato(Messaggio_ResetCan_Index) = GetMessaggio_frmStato(1, Messaggio_ResetCan_Index, "")
        Messaggio_frmStato(ERRORE_Timeout_Aspettando_key_on) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_on, "")
        Messaggio_frmStato(ERRORE_Timeout_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_Timeout_Aspettando_key_off, "")
        Messaggio_frmStato(ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off) = GetMessaggio_frmStato(1, ERRORE_SuperatoTempoIpotizzato_Aspettando_key_off, "")
        Messaggio_frmStato(Messaggio_AttesaAccensione_Index) = GetMessaggio_frmStato(1, Messaggio_AttesaAccensione_Index, "")
        Messaggio_frmStato(Messaggio_TempoRimastoAlloSpegnimento_Index) = GetMessaggio_frmStato(1, Messaggio_TempoRimastoAlloSpegnimento_Index, "")
        Messaggio_frmStato(Messaggio_DeviceSpento_Index) = GetMessaggio_frmStato(1, Messaggio_DeviceSpento_Index, "")
        Messaggio_frmStato(ERRORE_Trasmissione_Interrotta_per_errore_CAN) = GetMessaggio_frmStato(1, ERRORE_Trasmissione_Interrotta_per_errore_CAN, "")
        Messaggio_frmStato(ERRORE_Errore_Ricevuto_NACK) = GetMessaggio_frmStato(1, ERRORE_Errore_Ricevuto_NACK, "")
        Messaggio_frmStato(ERRORE_Errore_Imprevisto) = GetMessaggio_frmStato(1, ERRORE_Errore_Imprevisto, "")

#End Region


        ' Cleared first; only the via 1 branch later sets it to the shutdown-time address column.
        listaOggettiTimeScalato.FieldContent = ""


        Dim AddressAndValueContent As String = ""


        ' The file name with extension and the device name without extension are used only in
        ' status texts.
        Dim NomeFileCalibrazione As String = LandaVik.FileModule.GetFileAndExt(NomeFileCalibrazioneOriginale)
        Dim NomeDeviceTarget As String = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(NomeCompletoFileDeviceTarget)


        ' Runs on the MemoryMap table before any of its rows are read.
        CallControllaCampiSpegnimento(Tras_database, "MemoryMap")

        Dim DeviceID As String = ""
        Dim DeviceExtendedAddressing As Boolean

        ' Resolves the main device from the target device file and database; DeviceID then keys
        ' every later _communication call.
        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(_remoteAgent, _devicesXml, _communication, DeviceList, False, DeviceExtendedAddressing, False, False, Tras_database, databaseIsEncrypted, NomeCompletoFileDeviceTarget, DeviceID)


        Dim MapSwitch As String = _communication.GetMapSwitchFieldContent(Tras_database)

        ' The CP version is read here but used only by the via 1 send.
        CpVersion = _communication.DevIDVAR(DeviceID).CpVersion

        MAPPA = _communication.ContenutoCampoMapDcpFromOpenedDatabase(Tras_database)

        CalibrationDataTable = Tras_database.Tables("MemoryMap")


        Dim DataRowContainer(-1) As DataRow
        Dim CalibrationTypes As CalibrationTypeCount = Nothing

        ' Collects the EEPROM-category rows of MemoryMap into DataRowContainer; position 0 is the
        ' first calibration.
        _devicesXml.RicavaInsiemi_download_upload_editable_exportable(
            Tras_database.Tables("MemoryMap"),
            LandaVik.LorneNex.SoftwareCategory.EEPROM,
            "",
            DataRowContainer,
            CalibrationTypes)

        ' The first calibration row supplies the reference start address used for the password
        ' offset.
        Dim Calibration1Row As DataRow = DataRowContainer(0)


        ' The index is zero-based, so 2 selects the third calibration row; an index beyond the
        ' collected rows throws IndexOutOfRangeException.
        RigaDaScrivere = DataRowContainer(indice_progressivo_calibrazione_dest_BASE0)

        ' ToDeviceVia selects the transfer method: 0 is the block transfer at address, 1 is the
        ' client-side firmware-and-map send.
        If CInt(RigaDaScrivere("ToDeviceVia")) = 0 Then

#Region "DeviceWithBlockTransferAtAddress"

            Dim StaticTableAddress As New AddressS

            ' Environment.TickCount is in milliseconds, so the loop below retries for about two
            ' seconds.
            Dim t As Long = Environment.TickCount

            Do

                ' The static table address is only checked for IsOK; its value is not used later,
                ' so the loop serves as a check that the device answers.
                StaticTableAddress = _communication.SCO_get_indirizzo_inizio_tab_statica(UseExtendedAddressing, DeviceID, False, True)

            Loop While Not StaticTableAddress.IsOK AndAlso Environment.TickCount - t < 2000

            ' Still failing after the deadline counts as a communication error.
            If Not StaticTableAddress.IsOK Then

                If silent = False Then

                    ' silent only hides the message; the error code is returned either way.
                    _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, "", False)
                End If

                Return MEMORYINTERFACEERRORS_enum.CommunicationError
            End If

            'comincio con le nuove routine in stile richiesta
            'routine che gestice tutti i casi con relcord incorporati nel database

            Dim CalibrationStartAddress As AddressS = _communication.Get_XA_AMMStartAddress(UseExtendedAddressing, DeviceID, Calibration1Row, "XA_AMMStartAddress" & suffissoflash)

            ' Failing to read the first calibration's start address stops the transfer before
            ' anything is sent.
            If Not CalibrationStartAddress.IsOK Then

                If silent = False Then
                    _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", LanguageCode, Nothing), False)
                End If

                Return MEMORYINTERFACEERRORS_enum.UnableToGetPasswordAddress

            End If


            ' Decides whether the password-area offset applies; passwordStartAddress is checked
            ' right after, so this call is where it gets its value.
            Dim TrasmettiEprom As Boolean = _communication.CheckEuroCondition(RigaDaScrivere, DeviceID, GetMapDcpOrLegacyDefault(MAPPA), passwordStartAddress)


            If TrasmettiEprom Then


                If Not passwordStartAddress.IsOK Then

                    If silent = False Then
                        _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, "", False)
                    End If

                    Return MEMORYINTERFACEERRORS_enum.UnableToGetPasswordAddress

                End If

                ' Example: calibration start 0x8000 and password start 0x6000 give a protected
                ' area of 0x2000 bytes.
                PasswordProtectedArea = CLng(CalibrationStartAddress.ReadOnlyAddressValue) - CLng(passwordStartAddress.ReadOnlyAddressValue)

            End If


            ' With no buffer or an empty one nothing is sent, and the default error code is
            ' returned.
            If CalibrationHybridData IsNot Nothing AndAlso CalibrationHybridData.Buffer.Length <> 0 Then

                ' The first calibration reuses the address already read; any other index reads the
                ' start address from its own row.
                If (indice_progressivo_calibrazione_dest_BASE0) = 0 Then

                    CalibrationFirstAddress = CalibrationStartAddress
                Else
                    CalibrationFirstAddress = _communication.Get_XA_AMMStartAddress(UseExtendedAddressing, DeviceID, RigaDaScrivere, "XA_AMMStartAddress" & suffissoflash)
                    If Not CalibrationFirstAddress.IsOK Then

                        If silent = False Then

                            _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", LanguageCode, Nothing), False)
                        End If

                        Return MEMORYINTERFACEERRORS_enum.UnableToGetCalibrationAddress
                    End If

                End If


                If TrasmettiEprom Then

                    ' Example: first address 0xA000 minus area 0x2000 gives a relative address of
                    ' 0x8000. An address below the area size would give a negative value, so the
                    ' relative address is reset instead.
                    If CDec(CalibrationFirstAddress.ReadOnlyAddressValue) >= CDec(PasswordProtectedArea) Then
                        CalibrationStartAddressC167.SetAddress(CULng(CDec(CalibrationFirstAddress.ReadOnlyAddressValue) - CDec(PasswordProtectedArea)))
                    Else
                        CalibrationStartAddressC167.Initialize()
                    End If
                Else
                    CalibrationStartAddressC167.Initialize()
                End If


                ' The size is taken from the row's start, stop and size columns, each with the
                ' flash suffix; False means it could not be found.
                If Not _communication.GetLunghezzaTabella(UseExtendedAddressing,
                                                        RigaDaScrivere, DeviceID,
                                                        "XA_AMMStartAddress" & suffissoflash,
                                                        "XA_AMMStopAddress" & suffissoflash,
                                                        "XAV_SizeValue" & suffissoflash,
                                                        CalibrationSize, False) Then

                    If silent = False Then

                        _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", LanguageCode, Nothing), False)
                    End If

                    Return MEMORYINTERFACEERRORS_enum.UnableToGetCalibrationSize
                ElseIf CalibrationSize <= 0 Then

                    ' A size of zero or less is rejected before the map is opened.
                    If silent = False Then

                        Dim arguments(0) As String
                        arguments(0) = Str(CalibrationSize)
                        ' Message 89 shows the bad size; Str puts a leading space before
                        ' non-negative numbers, so 0 appears as " 0".
                        Filtered_Gestione_MsgBox(owner, _applicationMenu, _commonMenu, LanguageCode, MsgBoxStyle.OkOnly, 89, arguments)

                    End If

                    Return MEMORYINTERFACEERRORS_enum.UnableToGetCalibrationSize

                Else

                    ' Page size comes from the selected row with the flash suffix.
                    PageSize = ZenbeDor.PageSizeFromOpenedDatabase(RigaDaScrivere, suffissoflash, ReadCalibrationSizeFromDevice)

                    ' Maps are numbered from 1, so index 0 opens map 1; failure means the
                    ' protected calibration area could not be reached.
                    If Not _communication.ApriMappa(DeviceID, MapSwitch, indice_progressivo_calibrazione_dest_BASE0 + 1, UseExtendedAddressing) Then

                        If silent = False Then

                            _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_ReadableCalibration", LanguageCode, Nothing), False)
                        End If

                        Return MEMORYINTERFACEERRORS_enum.UnableToAccessProtectedCalibrationMemoryArea
                    End If

                    ' Byte update delay comes from the same row and is passed straight on to the
                    ' transfer.
                    ByteUpdateDelay = ZenbeDor.ByteUpdateDelayFromOpenedDatabase(RigaDaScrivere, suffissoflash)

                    ' The actual write and its result code come entirely from SendMapFromPCToECU.
                    Return SendMapFromPCToECU(owner, silent, CalibrationHybridData, NomeFileCalibrazioneOriginale, DeviceID,
                                              CalibrationFirstAddress, CalibrationSize, CalibrationStartAddressC167, PageSize, ByteUpdateDelay, ReadCalibrationSizeFromDevice)

                End If
            End If


#End Region

        ElseIf Val(RigaDaScrivere("ToDeviceVia")) = 1 Then

            ' The transfer settings below are optional columns; when a column is missing the value
            ' falls back to 0, empty or False.
            If CalibrationDataTable.Columns.Contains("SendStartAddressAndSize") Then

                ' The row value is converted to Integer implicitly, so a DBNull in this column
                ' throws.
                SendStartAddressAndSize = RigaDaScrivere("SendStartAddressAndSize")

            Else
                SendStartAddressAndSize = 0

            End If

            If CalibrationDataTable.Columns.Contains("SendSizeAfterACK") Then

                SendSizeAfterACK = RigaDaScrivere("SendSizeAfterACK")
            Else
                SendSizeAfterACK = 0
            End If

            If CalibrationDataTable.Columns.Contains("SendStartAddressAndSizeAfterACK") Then

                SendStartAddressAndSizeAfterACK = RigaDaScrivere("SendStartAddressAndSizeAfterACK")

            Else
                SendStartAddressAndSizeAfterACK = 0
            End If

            If CalibrationDataTable.Columns.Contains("FWSelectorChar") Then

                OkChar = RigaDaScrivere("FWSelectorChar")

            Else
                OkChar = ""
            End If

            If CalibrationDataTable.Columns.Contains("TestIdDevice") Then

                TestIdDevice = RigaDaScrivere("TestIdDevice")

            Else
                TestIdDevice = False
            End If

            If CalibrationDataTable.Columns.Contains("PacketPacketuSecInterval") Then

                PacketPacketuSecInterval = Val(RigaDaScrivere("PacketPacketuSecInterval"))
            Else


                ' When the column is missing it is added to the open database with default text
                ' 750, and the row is then read again.
                Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(Tras_database, CalibrationDataTable.TableName, "PacketPacketuSecInterval", 4, "750")


                PacketPacketuSecInterval = Val(RigaDaScrivere("PacketPacketuSecInterval"))

            End If

            ' Absolute flash start address; only its numeric value is passed to the send.
            Dim FlashStartAddress As AddressS = _communication.IndirizzoSToAssoluto(UseExtendedAddressing, DeviceID, "", "", RigaDaScrivere, "XA_FlashStartAddress", 0)

            ' Without a valid flash address the transfer stops before locking the server.
            If Not FlashStartAddress.IsOK Then

                If silent = False Then

                    _communication.MessaggioProblemaComunicazione(DeviceID, _commonMenu, CommErrorCode, GallaNor.EvneZa.VoceDiDatabaseMenu(_commonMenu, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", LanguageCode, Nothing), False)
                End If

                Return MEMORYINTERFACEERRORS_enum.UnableToGetCalibrationAddress
            End If

            ' Val returns 0 for empty or non-numeric text, so a blank column gives a zero shutdown
            ' time.
            Dim MaxShutDownTime As Double = Val(RigaDaScrivere("MaxShutDownTime"))


            ' The shutdown-time address plus its two gain and offset pairs from the row form the
            ' scaled time object passed to the send.
            listaOggettiTimeScalato.FieldContent = RigaDaScrivere("XA_ShutDownTimeAddress")

            listaOggettiTimeScalato.Scaling = New GallaNor.ScaleConverter(
                                                                CSng(Val(RigaDaScrivere("G1ScalingShutDownTime"))),
                                                                CSng(Val(RigaDaScrivere("O1ScalingShutDownTime"))),
                                                                CSng(Val(RigaDaScrivere("G2ScalingShutDownTime"))),
                                                                CSng(Val(RigaDaScrivere("O2ScalingShutDownTime"))),
                                                                1, 0,
                                                                1,
                                                                0, 0, 0, 0)

            If CalibrationDataTable.Columns.Contains("mSecPauseAfterACK") Then

                ' Read from the mSecPauseAfterACK column and passed on as muSecPauseAfterACK.
                muSecPauseAfterACK = Val(RigaDaScrivere("mSecPauseAfterACK"))

            Else
                muSecPauseAfterACK = 0
            End If

            If CalibrationDataTable.Columns.Contains("TimeOutToCheckSum") Then

                TimeOutToCheckSum = Val(RigaDaScrivere("TimeOutToCheckSum"))
            Else
                ' 5000 is used when the table has no TimeOutToCheckSum column.
                TimeOutToCheckSum = 5000
            End If

            If CalibrationDataTable.Columns.Contains("ManualOffOn") Then

                ManualOffOn = RigaDaScrivere("ManualOffOn")
            Else
                ManualOffOn = False
            End If

            If CalibrationDataTable.Columns.Contains("AllowRetry") Then

                AllowRetry = RigaDaScrivere("AllowRetry")
            Else
                AllowRetry = False
            End If

#Region "inizializzazione"
            ' Both password addresses are set to -1 here and passed unchanged to the send.
            calibrationPasswordAddress = -1
            WPfmPasswordAddress = -1

#End Region

#Region "Preparazione della calibrazione da inviare"

            ' The bytes to send come straight from the hybrid data buffer.
            Dim moduloCalibrazione() As Byte = CalibrationHybridData.Buffer

            Dim IndiceDiPosizione As Integer = moduloCalibrazione.Length
            ' The length is made even. Example: 7 bytes become 8 via ReDim Preserve to upper bound
            ' 7, and the new last byte is set to 0.
            If IndiceDiPosizione Mod 2 = 1 Then
                ReDim Preserve moduloCalibrazione(IndiceDiPosizione)
                moduloCalibrazione(IndiceDiPosizione) = 0
            End If

            ' Status texts 90 and 91 are each followed by a space and then the device name or the
            ' file name.
            Dim MessaggioIniziale As String = GetMessaggio_frmStato(1, 90, " ") & NomeDeviceTarget
            Dim MessaggioIniziale2 As String = GetMessaggio_frmStato(1, 91, " ") & NomeFileCalibrazione

#End Region

#Region "Preparazione del reset"

            Dim AddressAndValueOffset As ULong
            Dim gotoOffLineAddressFromContent As Boolean = False

            ' Reset parameters for the device are read from the database into ResetType.
            LeggiParametriReset(Tras_database, ResetType)
            Dim t2 As String = ResetType.Command_Generic_Address_Content
            Dim t3 As Int64 = -1


            ' Splits the generic reset address content into its content text and offset; t3 starts
            ' at -1.
            LandaVik.ECTDeviceFunctions.GetOfflineAddressFromContent(t2, AddressAndValueContent, AddressAndValueOffset, t3)


            ' AddressAndValueOffset is a ULong, so the offset test always holds and the flag is
            ' True exactly when the content text is not empty.
            gotoOffLineAddressFromContent = AddressAndValueContent <> "" And AddressAndValueOffset >= 0

#End Region

            ' A return value of 1 means the lock was taken; otherwise nothing is sent and the lock
            ' error is returned.
            If _communication.SCO_Client_LockForMe = 1 Then

                ' Kept so a change made to TestIdDevice during the send can be detected
                ' afterwards.
                Dim OldTestIdDevice As Boolean = TestIdDevice

                ' Only a True result here sets NoError; a False result leaves
                ' UnableToWriteCalibrationData.
                If Client_SendFirmwareAndMapFromPCToECU(owner,
                                                        moduloCalibrazione, NomeDeviceTarget, MessaggioIniziale, MessaggioIniziale2, gotoOffLineAddressFromContent,
                                                        ResetType, MaxShutDownTime, listaOggettiTimeScalato,
                                                        WPfmPasswordAddress, FlashStartAddress.ReadOnlyAddressValue, calibrationPasswordAddress,
                                                        OkChar,
                                                        DeviceID,
                                                        SendStartAddressAndSize, SendSizeAfterACK, SendStartAddressAndSizeAfterACK,
                                                        TestIdDevice, CpVersion, PacketPacketuSecInterval, muSecPauseAfterACK,
                                                        LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(CalibrationHybridData.Filename(False, "")),
                                                        "",
                                                        CodiceInterfacciaCan, PROGRAMMER_ID,
                                                        SerialeECU,
                                                        SwitchAddress, SwitchStrings,
                                                        AllowRetry,
                                                        Messaggio_frmStato,
                                                        TimeOutToCheckSum,
                                                        ManualOffOn,
                                                        istruzioni, DeviceNameAux, 0) Then

                    ' The new TestIdDevice value is reported to the caller through the ByRef
                    ' parameters only when it differs.
                    If OldTestIdDevice <> TestIdDevice Then
                        TestIdDeviceModificato = True
                        NuovoValoreTestIddevice = TestIdDevice
                    End If

                    TrasmissioneCalibrazionePrincipale = MEMORYINTERFACEERRORS_enum.NoError

                End If

                ' The lock is released after the send whether it succeeded or not.
                _communication.SCO_Client_UnLockForMe()

            Else
                Return MEMORYINTERFACEERRORS_enum.UnableToLockCommunicationServer

            End If
        End If
    End Function
#End Region

#Region "musica commons da chiamate da programmaing e da frmStato"
    ''' <summary>
    ''' The lookup key is "MSG" followed by the title ID and message ID, so title 1 and message 5
    ''' give MSG15. The "#0" format always gives at least one digit. When the lookup returns nothing
    ''' the text becomes "-" plus TestoAggiuntivo, so callers never get an empty string.
    ''' </summary>
    Public Function GetMessaggio_frmStato(ByVal IDTit As Int16, ByVal IDMsg As Int16, ByVal TestoAggiuntivo As String) As String


        GetMessaggio_frmStato = GetMenuItem(_applicationMenu,
                                             "MsgStato",
                                             LanguageCode,
                                             "MSG" & IDTit.ToString("#0") & IDMsg.ToString("#0"),
                                             "", Nothing, False)
        If GetMessaggio_frmStato <> "" Then
            GetMessaggio_frmStato &= TestoAggiuntivo
        Else
            GetMessaggio_frmStato = "-" & TestoAggiuntivo
        End If


    End Function

    ''' <summary>
    ''' Modo "APPEND", matched case-sensitively, keeps the existing text and adds the new text on a
    ''' line below it. Any other mode replaces the label text. Neither ByRef argument is changed.
    ''' </summary>
    Public Sub Gestione_frmStato(ByVal TestoStato As Label, ByRef Modo As String, ByRef Testoin As String)

        ' gestisce la label di frmStato (di questo progetto frmStatoAC che non
        ' fà da  globalstato (frmStato) ma solo da appoggio per la programmazione della calibrazione
        ' ha cosí una sua label  dove vengono messi messaggi di stato o tempi da attendere per
        ' reinserire la chiave

        Dim Testo As String = Testoin

        If Modo = "APPEND" Then
            Testo = TestoStato.Text & Environment.NewLine & Testo

        End If

        TestoStato.Text = Testo

        ' Refresh repaints the label at once, so the text shows even while the calling code keeps
        ' the UI thread busy.
        TestoStato.Refresh()


    End Sub

#End Region

End Class
End Namespace
