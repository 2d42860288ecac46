' Reads calibration limits and formula variable values straight from a connected device's memory
' and turns the raw bytes into numbers. Leggi_limiti_on_line and Leggi_valori_formula_on_line each
' load the device database and call GetCalibrationInfo_RAM to find the start address of the
' selected calibration table. They then read values at offsets from that address through
' Leggi_2_valori_per_limite or Leggi_1_valori_online. Both readers go byte by byte through
' Leggi_byte_da_tabella and RICEVI_BYTE. Calcola_limite turns each raw pair into a double
' according to its limit type. Two-byte values follow the device's LSBMSB flag for byte order.
Imports VallaLin
Imports ECTDbClassLibrary
Imports GallaNor
Imports GallaNor.MathModule
Imports LandaVik
Imports LandaVik.LorneNex
Imports LandaVik.LorneNex.CommunicationLineType
Imports LandaVik.ProcessAndWindowModule
Imports Remotable32AgentInterface
Imports RemoteDeviceManagementInterface


Namespace TalvaLor
Public Class ECTLimitsClass
    Implements IDisposable

    Protected disposed As Boolean = False

    ''' <summary>
    ''' Names of the communication line types, built once in the constructor and passed to every
    ''' Get_MainDevice_Properties_ByDeviceName call in this class.
    ''' </summary>
    Private elencolinee As List(Of String)

    Private ECTCommObj As VallaLin.SyneBex
    Private JalvaNoObj As ECTDbClassLibrary.JalvaNo
    Private MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface
    Private MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface
    Private ECTCalibrationModifier As CalibrationModifier

    Private CommonMenu As DataSet
    Private LinguaSel As String

    ''' <summary>
    ''' Only stores the injected collaborators; nothing here opens a connection, so the
    ''' communication object must be ready before any read method is called.
    ''' </summary>
    Public Sub New(in_ECTCommObj As VallaLin.SyneBex, in_JalvaNoObj As ECTDbClassLibrary.JalvaNo, in_MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, in_MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, in_ECTCalibrationModifier As CalibrationModifier, in_CommonMenu As DataSet, ByVal in_LinguaSel As String)
        ECTCommObj = in_ECTCommObj
        JalvaNoObj = in_JalvaNoObj
        MyRemotableDatabaseManagementInterfaceObj = in_MyRemotableDatabaseManagementInterfaceObj
        MyRemotable32AgentInterfaceObj = in_MyRemotable32AgentInterfaceObj
        ECTCalibrationModifier = in_ECTCalibrationModifier
        CommonMenu = in_CommonMenu
        LinguaSel = in_LinguaSel

        elencolinee = New List(Of String) From {
            CommunicationLineTypeHelper.FromCodeToString(SERIAL),
            CommunicationLineTypeHelper.FromCodeToString(DEBUGGER),
            CommunicationLineTypeHelper.FromCodeToString(CERTIFICATION)
        }

        ' The CAN ISO FD line is added only when the agent reports that it handles it, so the list
        ' has three or four entries.
        If MyRemotable32AgentInterfaceObj.CANISOFD_Is_Handled Then
            elencolinee.Add(CommunicationLineTypeHelper.FromCodeToString(CANISOFD))
        End If
    End Sub

    ''' <summary>
    ''' Fills Base with the addresses, sizes and flags of one calibration table in the device memory
    ''' map. IndiceCalibrazioneBase1 is 1-based: 1 selects filteredRows(0). Returns True only when
    ''' every step succeeds, and that is the only case in which Base.DeviceParametersOk ends up
    ''' True.
    ''' </summary>
    Public Function GetCalibrationInfo_RAM(modulename As String, moduleCodedTitle As String, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, ByVal db As DataSet, ByVal databaseIsEncrypted As Boolean, ByVal CategoriaCalibrazioneBase1 As SoftwareCategory, ByVal IndiceCalibrazioneBase1 As Integer, ByRef Base As CalibrationInfoType) As Boolean
        Dim CtrlDevicePasswordIsNeeded As Boolean
        Dim ret As Boolean = False
        ' Cleared first so that every jump to uscita leaves the flag False, whatever fields were
        ' filled before the failure.
        Base.DeviceParametersOk = False
        Dim CalibrationTypeCountObj As CalibrationTypeCount
        Dim devicename As String = ""
        Dim locked As Boolean = False

        DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, JalvaNoObj, ECTCommObj, elencolinee, False, locked, False, False, db, databaseIsEncrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, devicename)

        Base.CalibrationOpenerFieldContent = ECTCommObj.GetMapSwitchFieldContent(db)
        Base.ContenutoCampoMapDcp = ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(db)
        Base.CalibrationCategory = CategoriaCalibrazioneBase1

        Dim filteredRows(-1) As DataRow
        ' filteredRows is passed by reference and receives the MemoryMap rows that match the
        ' category and extension already held in Base. An empty result ends the method with False.
        JalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(db.Tables("MemoryMap"), Base.CalibrationCategory, Base.CalibrationExtensionWithoutStartingDot, filteredRows, CalibrationTypeCountObj)
        If filteredRows.Length = 0 Then
            GoTo uscita
        End If
        ' The first matching row always gives IndirizzoAssolutoInizioTab1, whichever table is
        ' selected later. With index 1 it is also the selected table, so both addresses match.
        Base.IndirizzoAssolutoInizioTab1 = ECTCommObj.Get_XA_AMMStartAddress(True, devicename, filteredRows(0), "XA_AMMStartAddress")

        If Not Base.IndirizzoAssolutoInizioTab1.IsOK() Then
            GoTo uscita
        End If

        ' Rejects an index past the end of the rows; for example, two matching rows and index 3
        ' jump to uscita.
        If filteredRows.Length < IndiceCalibrazioneBase1 Then
            GoTo uscita
        End If

        ' The password flag comes back through the ByRef argument and is copied into PausaFlag on
        ' the next line.
        Base.DD_PageSize = ECTDbClassLibrary.ZenbeDor.PageSizeFromOpenedDatabase(filteredRows(IndiceCalibrazioneBase1 - 1), "", CtrlDevicePasswordIsNeeded)
        Base.PausaFlag = CtrlDevicePasswordIsNeeded
        Base.MaxDownloadBuffer = CInt(filteredRows(IndiceCalibrazioneBase1 - 1)("MaxDownloadBuffer"))
        ' The ReadOnly column is optional in the database; when it is absent the table is treated
        ' as writable.
        If filteredRows(IndiceCalibrazioneBase1 - 1).Table.Columns.Contains("ReadOnly") Then
            Base.ReadOnlyFlag = CBool(filteredRows(IndiceCalibrazioneBase1 - 1)("ReadOnly"))
        Else
            Base.ReadOnlyFlag = False
        End If
        Base.DD_ByteUpdateDelay = CLng(ECTDbClassLibrary.ZenbeDor.ByteUpdateDelayFromOpenedDatabase(filteredRows(IndiceCalibrazioneBase1 - 1), ""))
        ' This address is the base that the limit and formula readers add their offsets to.
        Base.IndirizzoAssolutoInizioTabSelezionata = ECTCommObj.Get_XA_AMMStartAddress(True, devicename, filteredRows(IndiceCalibrazioneBase1 - 1), "XA_AMMStartAddress")
        If Not Base.IndirizzoAssolutoInizioTabSelezionata.IsOK() Then
            GoTo uscita
        End If

        ' GetLunghezzaTabella writes the table length into Base.num_bytes_tabella by reference; a
        ' False result leaves DeviceParametersOk False.
        If Not ECTCommObj.GetLunghezzaTabella(True, filteredRows(IndiceCalibrazioneBase1 - 1), devicename, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", Base.num_bytes_tabella, False) Then
            GoTo uscita
        End If

        Base.DeviceParametersOk = True

        ret = True

uscita:

        Return ret
    End Function


    ''' <summary>
    ''' Reads one byte at an absolute device address. It takes DataArray(1) when
    ''' SCO_ReadCAN_versioni returns 1. On any other result it sets morso to 0 and returns False.
    ''' </summary>
    Public Function RICEVI_BYTE(devicename As String, ByVal POSIZIONE As ULong, ByRef morso As Byte) As Boolean

        Dim DataArray(-1) As Byte
        Dim CheckSumPresente As Boolean
        Dim ret As Boolean

        If ECTCommObj.SCO_ReadCAN_versioni(True, devicename, POSIZIONE, 1, DataArray, CheckSumPresente) = 1 Then
            morso = DataArray(1)
            ret = True

        Else

            morso = 0
            ret = False
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns a Short so that every byte value from 0 to 255 and the failure marker -1 fit.
    ''' Callers test for a negative result instead of a Boolean.
    ''' </summary>
    Public Function Leggi_byte_da_tabella(ByVal devicename As String, ByVal iniziotabella As ULong, ByVal posizione_assoluta As ULong) As Short
        Dim morso As Byte
        If RICEVI_BYTE(devicename, iniziotabella + posizione_assoluta, morso) Then
            Leggi_byte_da_tabella = morso
        Else
            Leggi_byte_da_tabella = -1
        End If
    End Function
    ''' <summary>
    ''' Reads two adjacent values of BytesSingolaVar bytes each, starting at iniziotabella +
    ''' OffsetLimite + OFFSETESTERNO. The second value starts mybytes after the first; for 2-byte
    ''' values at offset 10, bytes 10–11 go to valore1 and 12–13 to valore2. It returns False at the
    ''' first failed byte, leaving the arrays partly filled.
    ''' </summary>
    Public Function Leggi_2_valori_per_limite(ByVal BytesSingolaVar As Integer, ByVal OffsetLimite As Integer, ByRef valore1() As Byte, ByRef valore2() As Byte, devicename As String, ByVal iniziotabella As ULong, ByVal OFFSETESTERNO As Long) As Boolean
        Dim indice As Integer
        Leggi_2_valori_per_limite = False
        Dim start1, stop1, step1 As Integer
        Dim start2, stop2 As Integer
        Dim mybytes As Integer
        Dim valore As Short

        ' Leggi i 2 VAlori

        If BytesSingolaVar = 2 Then
            mybytes = 2

            ' Picks which array slot each device byte lands in. Callers compute arr(1)*256 +
            ' arr(0), so for device bytes 0x12, 0x34 the LSBMSB order gives 0x3412 = 13330, and
            ' the other order gives 0x1234 = 4660.
            If ECTCommObj.DevIDVAR(devicename).LSBMSB Then
                start1 = 0
                stop1 = 1
                start2 = 0
                stop2 = 1
                step1 = 1
            Else
                start1 = 1
                stop1 = 0
                start2 = 1
                stop2 = 0
                step1 = -1
            End If
        Else
            ' With one-byte values the first value's byte goes to index 0 of valore1 and the
            ' second value's byte to index 0 of valore2. The second value starts one byte after
            ' the first.
            mybytes = 1
            step1 = 1
            start1 = 0
            stop1 = 0
            start2 = 0
            stop2 = 0
        End If

        ' The arrays are cleared first so that the slots not written stay zero. A one-byte value
        ' therefore leaves index 1 at 0, and arr(1)*256 + arr(0) equals the byte itself.
        System.Array.Clear(valore1, 0, valore1.Length)
        indice = -1
        For jx As Integer = start1 To stop1 Step step1
            indice += 1
            valore = Leggi_byte_da_tabella(devicename, iniziotabella, OffsetLimite + indice + OFFSETESTERNO)
            If valore < 0 Then
                Exit Function
            End If
            valore1(jx) = CByte(valore)
        Next

        System.Array.Clear(valore2, 0, valore2.Length)
        indice = -1
        For jx As Integer = start2 To stop2 Step step1
            indice += 1
            valore = Leggi_byte_da_tabella(devicename, iniziotabella, OffsetLimite + indice + mybytes + OFFSETESTERNO)
            If valore < 0 Then
                Exit Function
            End If
            valore2(jx) = CByte(valore)
        Next
        Leggi_2_valori_per_limite = True
    End Function

    ''' <summary>
    ''' Reads one pair of raw values at OffsetLimite from the table start and computes the limit for
    ''' limit type Tipo. The result is stored at limiticalcolati(Tipo), so the array must have an
    ''' index as large as Tipo. It returns False when the read fails or the type is not handled, and
    ''' limiticalcolati is then left unchanged.
    ''' </summary>
    Public Function Calcola_limite(ByVal Tipo As Integer, ByVal NByteSingleValue As Integer, ByVal OffsetLimite As Integer, ByVal XD1 As Double, ByVal XD2 As Double, ByVal ZN1 As Double, ByVal ZN2 As Double, devicename As String, ByVal iniziotabella As ULong, ByRef limiticalcolati() As Double) As Boolean
        Dim VApplSw() As Byte
        Dim VmcuSw() As Byte

        Dim denom As Double
        Dim divisore As Double


        Dim rawvalue As Double
        Dim risultato_calcolo As Double
        Dim p1 As Double
        Dim p2 As Double

        ' Four bytes each, but the readers fill only indices 0 and 1.
        ReDim VApplSw(3)
        ReDim VmcuSw(3)

        Select Case Tipo
            '#region "TIPO 22"
            Case 22
                If Not Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, VApplSw, VmcuSw, devicename, iniziotabella, 0) Then
                    Calcola_limite = False
                    Exit Function
                End If
                ' In type 22 the first value goes through CalcolavaloreDaArray and becomes the
                ' denominator; the second value is the numerator.
                p2 = CalcolavaloreDaArray(VApplSw)
                p1 = VmcuSw(1) * 256 + VmcuSw(0)

                rawvalue = p1
                denom = p2
                ' Both raw values zero gives 0. Otherwise, for example, raw 1000, denom 500, ZN1 1
                ' and ZN2 0 (divisore becomes 1) give 1.5E+07 * 1000 / (500 * 2) / 1 = 15,000,000.
                If rawvalue = 0 And denom = 0 Then
                    risultato_calcolo = 0
                Else
                    ' ** aggiunta correzione per divisore = 0 riscontrato con mhwup test.
                    divisore = ZN2
                    ' A ZN2 of zero is replaced by 1, so the last division leaves the value
                    ' unchanged.
                    If divisore = 0 Then
                        divisore = 1
                    End If
                    risultato_calcolo = 1.5E+07 * rawvalue / (denom * (2 ^ ZN1)) / divisore
                End If
                '#End Region
                '#region "TIPO 12"
            Case 12
                If Not Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, VApplSw, VmcuSw, devicename, iniziotabella, 0) Then
                    Calcola_limite = False
                    Exit Function
                End If
                ' Type 12 swaps the roles of type 22: the second value is the numerator and the
                ' first is the denominator, both decoded as plain 16-bit numbers.
                p1 = VApplSw(1) * 256 + VApplSw(0)
                p2 = VmcuSw(1) * 256 + VmcuSw(0)
                rawvalue = p2
                denom = p1

                If rawvalue = 0 And denom = 0 Then
                    risultato_calcolo = 0
                Else
                    divisore = ZN2
                    If divisore = 0 Then
                        divisore = 1
                    End If
                    risultato_calcolo = 1.5E+07 * rawvalue / (denom * (2 ^ ZN1)) / divisore
                    ' Adds a constant term to the type-22 style result. With raw 0, denom 1000,
                    ' ZN1 0 and divisore 1, the first line gives 0 and the total is 3,840,000,000
                    ' / 1000 = 3,840,000.
                    risultato_calcolo = 3840000000.0# / (denom * (2 ^ ZN1)) / divisore + risultato_calcolo
                End If
                '#End Region
                '#region "TIPO 13"
            Case 13
                If Not Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, VApplSw, VmcuSw, devicename, iniziotabella, 0) Then
                    Calcola_limite = False
                    Exit Function
                End If

                p1 = VApplSw(1) * 256 + VApplSw(0)
                p2 = VmcuSw(1) * 256 + VmcuSw(0)
                ' Joins the two 16-bit values as p1 * 256 + p2; for example, p1 1 and p2 2 give
                ' 258.
                risultato_calcolo = p1 * 256 + p2
                '#End Region
                '#region "TIPO 23"
            Case 23
                If Not Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, VApplSw, VmcuSw, devicename, iniziotabella, 0) Then
                    Calcola_limite = False
                    Exit Function
                End If
                ' Type 23 uses only the second value, without scaling.
                p2 = VmcuSw(1) * 256 + VmcuSw(0)
                risultato_calcolo = p2
                '#End Region
                '#region "TIPO 14 -15 -16 -17 -18 -19 -20  non compatto"
            Case 14 To 20
                If Not Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, VApplSw, VmcuSw, devicename, iniziotabella, 0) Then
                    Calcola_limite = False
                    Exit Function
                End If

                p1 = VApplSw(1) * 256 + VApplSw(0)
                p2 = VmcuSw(1) * 256 + VmcuSw(0)
                ' XD1 sets the sign of the second value: 0 forces it negative and 1 positive. 2
                ' hands it to CONV_COMP2_Limite_con_segno with a 65535 mask; any other value
                ' leaves it as read.
                Select Case XD1
                    Case 0
                        p2 = -Math.Abs(p2)
                    Case 1
                        p2 = Math.Abs(p2)
                    Case 2
                        Dim bits As ULong = 65535
                        CONV_COMP2_Limite_con_segno(p2, bits)
                End Select
                ' XD2 is a power-of-ten divisor; for example, p1 100, raw p2 5 with XD1 0, and XD2
                ' 1 give (100 - 5) / 10 = 9.5.
                risultato_calcolo = (p1 + p2) / (10 ^ XD2)
                '#End Region
                '#region "TIPO 24-25-26-27-28-29-30  non compatto"
            Case 24 To 30
                If Not Leggi_2_valori_per_limite(NByteSingleValue, OffsetLimite, VApplSw, VmcuSw, devicename, iniziotabella, 0) Then
                    Calcola_limite = False
                    Exit Function
                End If
                p2 = VmcuSw(1) * 256 + VmcuSw(0)
                Select Case XD1
                    Case 0
                        p2 = -Math.Abs(p2)
                    Case 1
                        p2 = Math.Abs(p2)
                    Case 2
                        Dim bits As ULong = 65535
                        CONV_COMP2_Limite_con_segno(p2, bits)
                End Select
                ' Same sign and scale handling as types 14 to 20, but only the second value
                ' counts: raw 250 with XD1 1 and XD2 2 gives 2.5.
                risultato_calcolo = p2 / (10 ^ XD2)
                '#End Region
                '#region "Altri tipi"
            Case Else
                ' deve uscire senza toccare limiticalcolati(Tipo)
                Return False
                '#End Region
        End Select
        limiticalcolati(Tipo) = risultato_calcolo
        Calcola_limite = True

    End Function
    ''' <summary>
    ''' Computes every limit row of the given descriptor from live device memory into
    ''' LimitiCalcolati, indexed by limit type from 0 to 30. The interface parameters hide the
    ''' same-named fields, so the objects passed here are used to read the database. It returns
    ''' False only when a limit calculation fails; if the database or table info cannot be read, it
    ''' still returns True with all limits at 0.
    ''' </summary>
    Public Function Leggi_limiti_on_line(modulename As String, modulecodedtitle As String, MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, descriptor_complete_name As String, calibrationCategory As SoftwareCategory, ByRef LimitiCalcolati() As Double) As Boolean

        Dim bits As GallaNor.CalibrationInfoType
        Dim devicename As String

        Dim bytesfield, Offset As Integer
        Dim ind As Integer
        Dim TipoLimite As Integer
        Dim XD1 As Double
        Dim XD2 As Double
        Dim ZN1 As Double
        Dim ZN2 As Double
        Dim selezioneFilter As DataRow()
        Dim db_is_encrypted As Boolean
        Dim CalibrationLimits As String = "CalibrationLimits"


        ' Sized 0 to 30 so that any type Calcola_limite can store has a slot; types with no row
        ' stay 0.
        ReDim LimitiCalcolati(30)
        bits = New GallaNor.CalibrationInfoType

        ' The device name is taken from the path, then passed to
        ' Get_MainDevice_Properties_ByDeviceName together with the freshly loaded database.
        devicename = JalvaNoObj.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(DeviceFileFullPathWithMultiDeviceIDIFRequired)

        Dim flagModificaPassword As Boolean = False

        Dim loaded_db As DataSet
        Dim risultato_apertura As Boolean
        Dim db_has_info As Boolean = False
        Dim has_info As Boolean = False
        Dim mydevicename As String = ""
        db_is_encrypted = False
        Dim has_agg_dll As Boolean = False
        loaded_db = New DataSet

        If JalvaNoObj.MyRead_DEVICE_MACRO(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, AlterParameter,
                                                     loaded_db, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired),
                                                     risultato_apertura,
                                                     db_has_info, has_info, mydevicename, flagModificaPassword, db_is_encrypted, has_agg_dll, False, True) Then

            Dim dummy As Boolean = False
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, JalvaNoObj, ECTCommObj, elencolinee, False, dummy, False, False, loaded_db, db_is_encrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, devicename)

            ' Calibration index 1 selects the first matching MemoryMap row as the table whose
            ' start address the offsets are relative to.
            If GetCalibrationInfo_RAM(modulename, modulecodedtitle, DeviceFileFullPathWithMultiDeviceIDIFRequired, loaded_db, db_is_encrypted, calibrationCategory, 1, bits) Then

                ' Single quotes in the descriptor name are doubled so the DataTable.Select filter
                ' stays a single string literal; Nothing is treated as an empty name.
                selezioneFilter = loaded_db.Tables(CalibrationLimits).Select("CalibrationTypeID = '" & If(descriptor_complete_name, "").Replace("'", "''") & "'")

                For ind = 0 To UBound(selezioneFilter)
                    ' Val reads the leading number of the Type text, so text that does not start
                    ' with a number becomes 0 and matches neither case below.
                    TipoLimite = CInt(Val(CStr(selezioneFilter(ind)("Type"))))
                    Select Case TipoLimite
                        ' Types 12 to 20 read their pair starting at OffsetByte itself; 21 is in
                        ' neither range and is skipped.
                        Case 12 To 20
                            Offset = CInt(selezioneFilter(ind)("OffsetByte"))
                            bytesfield = CInt(selezioneFilter(ind)("NByte"))
                            XD1 = CDbl(selezioneFilter(ind)("XD1"))
                            XD2 = CDbl(selezioneFilter(ind)("XD2"))
                            ZN1 = CDbl(selezioneFilter(ind)("ZN1"))
                            ZN2 = CDbl(selezioneFilter(ind)("ZN2"))
                            If Not Calcola_limite(TipoLimite, bytesfield, Offset, XD1, XD2, ZN1, ZN2, devicename, bits.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, LimitiCalcolati) Then
                                ' The loaded database is disposed on this early return as well as
                                ' at the end, so every exit releases it.
                                loaded_db.Dispose()
                                Return False
                            End If
                        Case 22 To 30
                            bytesfield = CInt(selezioneFilter(ind)("NByte"))
                            ' For types 22 to 30 the read starts one value width before
                            ' OffsetByte. The second value, which types 23 to 30 use alone,
                            ' therefore lands exactly at OffsetByte: with NByte 2 and OffsetByte
                            ' 20, the pair is read from bytes 18–21.
                            Offset = CInt(selezioneFilter(ind)("OffsetByte")) - bytesfield
                            XD1 = CDbl(selezioneFilter(ind)("XD1"))
                            XD2 = CDbl(selezioneFilter(ind)("XD2"))
                            ZN1 = CDbl(selezioneFilter(ind)("ZN1"))
                            ZN2 = CDbl(selezioneFilter(ind)("ZN2"))
                            If Not Calcola_limite(TipoLimite, bytesfield, Offset, XD1, XD2, ZN1, ZN2, devicename, bits.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue, LimitiCalcolati) Then
                                loaded_db.Dispose()
                                Return False
                            End If
                    End Select
                Next
            End If
        End If
        loaded_db.Dispose()
        Return True
    End Function


    ''' <summary>
    ''' Reads the current device value of every variable in ListaVariabiliFormule and writes it into
    ''' each entry's Value. Returns True only when the database, table info and static table address
    ''' all succeed and every variable is read. A failed read stops the loop, and entries already
    ''' updated keep their new values.
    ''' </summary>
    Public Function Leggi_valori_formula_on_line(modulename As String, modulecodedtitle As String, MyRemotableDatabaseManagementInterfaceObj As IRemoteDeviceManagementInterface, MyRemotable32AgentInterfaceObj As IRemotable32AgentInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String, calibrationCategory As SoftwareCategory, ByRef ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent)) As Boolean
        Dim bits As CalibrationInfoType
        Dim devicename As String
        Dim Segnato As Boolean
        Dim db_is_encrypted As Boolean
        Dim loaded_db As DataSet
        Dim risultato_apertura As Boolean
        Dim has_info As Boolean
        Dim mydevicename As String
        Dim has_agg_dll As Boolean
        Dim db_has_info As Boolean

        Dim Bytes, Offset As Integer
        Dim SignedVariable As Boolean

        bits = New CalibrationInfoType

        JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(DeviceFileFullPathWithMultiDeviceIDIFRequired)
        devicename = JalvaNoObj.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(DeviceFileFullPathWithMultiDeviceIDIFRequired)

        Dim flagModificaPassword As Boolean = False

        loaded_db = New DataSet
        db_has_info = False
        has_info = False
        mydevicename = ""
        db_is_encrypted = False
        has_agg_dll = False

        If JalvaNoObj.MyRead_DEVICE_MACRO(MyRemotableDatabaseManagementInterfaceObj, MyRemotable32AgentInterfaceObj, AlterParameter,
                                                     loaded_db, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(DeviceFileFullPathWithMultiDeviceIDIFRequired),
                                                     risultato_apertura,
                                                     db_has_info, has_info, mydevicename, flagModificaPassword, db_is_encrypted, has_agg_dll, False, True) Then


            Dim dummy As Boolean = False
            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MyRemotable32AgentInterfaceObj, JalvaNoObj, ECTCommObj, elencolinee, False, dummy, False, False, loaded_db, db_is_encrypted, DeviceFileFullPathWithMultiDeviceIDIFRequired, devicename)

            If GetCalibrationInfo_RAM(modulename, modulecodedtitle, DeviceFileFullPathWithMultiDeviceIDIFRequired, loaded_db, db_is_encrypted, calibrationCategory, 1, bits) Then

                ' Segnato becomes True only once the static table start is confirmed, so any
                ' earlier failure returns False.
                If ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, devicename, False, True).IsOK() Then
                    Segnato = True
                    ' Riempie l'elenco delle variabili
                    For Each EC1 As CalibrationValueStructureAndContent In ListaVariabiliFormule.Values
                        Offset = CType(EC1.Valuerow("OffsetByte"), Integer)
                        Bytes = CType(EC1.Valuerow("NByteSingleValue"), Integer)
                        SignedVariable = CType(EC1.Valuerow("Signed"), Boolean)
                        ' Four bytes so that BitConverter.ToUInt32 can always read a full UInt32.
                        ' The readers fill at most indices 0 and 1, and the rest stay zero.
                        Dim ValueArray(3) As Byte   'ATTENZIONE
                        If Leggi_1_valori_online(Bytes, Offset, ValueArray, devicename, bits.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue) Then
                            ' BitConverter uses the machine's byte order; on a little-endian
                            ' machine index 0 becomes the least significant byte, matching how the
                            ' reader places bytes.
                            Dim tt As UInt32 = System.BitConverter.ToUInt32(ValueArray, 0)
                            Dim Valore As Double
                            Dim CM0 As New ScaleConverter
                            ' Widths below 2 pass the value as a Byte so that BintoingDouble_X
                            ' receives a one-byte input.
                            If Bytes >= 2 Then
                                Valore = CM0.BintoingDouble_X(tt, Bytes, SignedVariable)
                            Else
                                Dim tt1 As Byte = CByte(tt)
                                Valore = CM0.BintoingDouble_X(tt1, Bytes, SignedVariable)
                            End If
                            ' The value is kept as read, so a Signed variable may be negative.
                            EC1.Value = Valore
                        Else
                            Segnato = False
                            Exit For
                        End If
                    Next
                End If
            End If
        End If
        loaded_db.Dispose()
        Return Segnato
    End Function

    ''' <summary>
    ''' Reads one value at iniziotabella + OffsetVariabile into valore, in the same byte order as
    ''' Leggi_2_valori_per_limite. A width of 2 reads two bytes; every other width reads one byte
    ''' into index 0. It returns False at the first failed byte.
    ''' </summary>
    Public Function Leggi_1_valori_online(ByVal BytesSingolaVar As Integer, ByVal OffsetVariabile As Integer, ByRef valore() As Byte, devicename As String, ByVal iniziotabella As ULong) As Boolean
        Dim indice As Integer
        Leggi_1_valori_online = False
        Dim start1, stop1, step1 As Integer
        Dim valore1 As Short

        If BytesSingolaVar = 2 Then
            If ECTCommObj.DevIDVAR(devicename).LSBMSB Then
                start1 = 0
                stop1 = 1
                step1 = 1
            Else
                start1 = 1
                stop1 = 0
                step1 = -1
            End If
        Else
            step1 = 1
            start1 = 0
            stop1 = 0
        End If
        ' Clearing keeps the bytes that are not read at zero, so a reused array never carries over
        ' an earlier value.
        System.Array.Clear(valore, 0, valore.Length)
        indice = -1
        For jx As Integer = start1 To stop1 Step step1
            indice += 1
            valore1 = Leggi_byte_da_tabella(devicename, iniziotabella, OffsetVariabile + indice)
            If valore1 < 0 Then
                Exit Function
            End If
            valore(jx) = CByte(valore1)
        Next
        Leggi_1_valori_online = True
    End Function


    ''' <summary>
    ''' Only marks the object disposed; the injected communication and database objects are not
    ''' released here and stay owned by whoever passed them in.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposed Then
        End If
        Me.disposed = True
    End Sub
    ''' <summary>
    ''' Follows the standard IDisposable pattern: GC.SuppressFinalize tells the runtime not to run a
    ''' finalizer for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


End Class
End Namespace
