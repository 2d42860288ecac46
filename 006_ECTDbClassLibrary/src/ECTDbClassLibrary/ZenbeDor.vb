' Keeps the device database DataSet in a consistent shape and derives values from it: it adds
' missing tables and columns with defaults, copies the rows of the PrgKernelHeader, TabCanFW,
' TabCanMap, TabConfig and TabLearn tables into a single MemoryMap table, renumbers counters,
' removes duplicate groups and unreferenced scalings, and builds unique IDs for scalings, formulas
' and increments. The repair routines report whether anything changed through a ByRef flag, a
' Boolean result or flags on the device, and several commit their edits with AcceptChanges. The
' CAN ID helpers are meant to run in sequence: AggiungiCampiIdEsteso ensures the flag columns,
' AssegnaFlagIDEsteso loads and corrects the flags onto a DeviceMapClass, and
' EstrapolaDatiDaIdEsteso splits the extended IDs. Change descriptions gathered on the device, for
' instance by EliminoGruppiDuplicati, are condensed by Semplifica and shown by
' ChiediSeVuoleSalvareDopoCorrezione before it decides whether to save.
Imports GallaNor
Imports GallaNor.EvneZa
Imports LandaVik
Imports LandaVik.DataSetUtilitiesModule
Imports LandaVik.FileModule
Imports LandaVik.StringModule

Namespace ECTDbClassLibrary
Public Module ZenbeDor

    ''' <summary>
    ''' Plain holder of an id, a content object and a separator string; the constructor copies its
    ''' three arguments into the public fields without checking them, so any of them may be Nothing.
    ''' </summary>
    Public Class DaAggiungereType
        Public id As String
        Public content As Object
        Public separator As String
        Public Sub New(in_id As String, in_content As Object, in_separator As String)
            id = in_id
            content = in_content
            separator = in_separator
        End Sub
    End Class
    ''' <summary>
    ''' Collects DaAggiungereType entries in insertion order; entries with the same id are kept side
    ''' by side rather than merged.
    ''' </summary>
    Public Class FieldToAdd
        Private Fields_ As New List(Of DaAggiungereType)
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Returns the internal list itself rather than a copy, so a caller that adds to or removes
        ''' from it changes this FieldToAdd.
        ''' </summary>
        Public ReadOnly Property Fields As List(Of DaAggiungereType)
            Get
                Return Fields_
            End Get
        End Property
        ''' <summary>
        ''' The separator defaults to the empty string when the caller omits it.
        ''' </summary>
        Public Sub Add(id As String, content As Object, Optional separator As String = "")
            Fields.Add(New DaAggiungereType(id, content, separator))
        End Sub
    End Class


    ''' <summary>
    ''' These character sets are made of upper and lower case letters and digits and differ only in
    ''' their trailing punctuation: Increment, Scaling and Formula end with underscore and hyphen,
    ''' Group with underscore and dot, Prefix with hyphen, underscore and dot. FormulaGoodkey is the
    ''' one this module uses, passed by GetFormulasID to MASCHERA_INPUT_STRINGA_CUSTOM.
    ''' </summary>
    Public Const IncrementGoodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-"
    Public Const ScalingGoodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-"
    Public Const FormulaGoodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-"
    Public Const GroupGoodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_."
    Public Const PrefixGoodkey As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890-_."
    ''' <summary>
    ''' Letters and digits only, with no punctuation at all, not even the dot.
    ''' </summary>
    Public Const ExtensionGoodkeyWithoutDot As String = "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890"

    ''' <summary>
    ''' Ensures the CAN_Id table has the two Boolean extended-ID flag columns, defaulting to False.
    ''' Modificato is raised when the helper reports False for either column and is never cleared
    ''' here, so a caller can chain this with other checks on one flag. Run it before
    ''' AssegnaFlagIDEsteso, which reads these columns.
    ''' </summary>
    Public Sub AggiungiCampiIdEsteso(ByVal LocalDataSet As DataSet, ByRef Modificato As Boolean)

        If Not (Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "App_Extended_CAN_Id_Flag", CommonModuleAC.Valore_BOOLEAN, False)) Then Modificato = True
        If Not (Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(LocalDataSet, "CAN_Id", "Kernel_Extended_CAN_Id_Flag", CommonModuleAC.Valore_BOOLEAN, False)) Then Modificato = True

    End Sub

    ''' <summary>
    ''' Copies the two extended-ID flags from the first CAN_Id row onto devidvar_TMP, then forces a
    ''' flag back to False, in the row and in the object together, when its line string equals the
    ''' text of K_LineBidirectional. For example, with LineString_Application equal to that text and
    ''' App_Extended_CAN_Id_Flag stored as True, both the row and the object end False and
    ''' modificato becomes True; with the flag already False nothing changes. The CAN_Id table must
    ''' exist and hold at least one row.
    ''' </summary>
    Public Sub AssegnaFlagIDEsteso(ByVal LocalDataSet As DataSet, ByVal devidvar_TMP As DeviceMapClass, ByVal LineString_Application As String, ByVal LineString_Kernel As String, ByRef modificato As Boolean)

        devidvar_TMP.App_Extended_CAN_Id_Flag = CBool(LocalDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag"))
        devidvar_TMP.Kernel_Extended_CAN_Id_Flag = CBool(LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag"))


        ' The line type is compared by its string form, so the caller must pass exactly the text
        ' FromCodeToString produces.
        If LineString_Application = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LineBidirectional) Then
            If devidvar_TMP.App_Extended_CAN_Id_Flag Then
                LocalDataSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag") = False
                devidvar_TMP.App_Extended_CAN_Id_Flag = False
                modificato = True
            End If
        End If

        ' The same rule is applied to the kernel line, independently of the application line.
        If LineString_Kernel = LorneNex.CommunicationLineTypeHelper.FromCodeToString(LorneNex.CommunicationLineType.K_LineBidirectional) Then
            If devidvar_TMP.Kernel_Extended_CAN_Id_Flag Then
                LocalDataSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag") = False
                devidvar_TMP.Kernel_Extended_CAN_Id_Flag = False
                modificato = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the ask and answer base CAN IDs on devidvar_TMP and, for each side whose extended flag
    ''' is set, replaces them in place with the parts EvneZa.EstrapolaDatiDaIdEstesoSingolo returns.
    ''' Call it after AssegnaFlagIDEsteso, since the flags decide which sides are split.
    ''' </summary>
    Public Sub EstrapolaDatiDaIdEsteso(ByVal devidvar_TMP As DeviceMapClass)


        ' The IDs are saved into the DB_ fields first because the splitting below overwrites the
        ' working fields; the DB_ copies hold whatever those fields contain at call time.
        devidvar_TMP.DB_AskBaseCANId_Application = devidvar_TMP.AskBaseCANId_Application
        devidvar_TMP.DB_AnswerBaseCANId_Application = devidvar_TMP.AnswerBaseCANId_Application
        devidvar_TMP.DB_AskBaseCANId_Kernel = devidvar_TMP.AskBaseCANId_Kernel
        devidvar_TMP.DB_AnswerBaseCANId_Kernel = devidvar_TMP.AnswerBaseCANId_Kernel


        Dim AskBaseCANId_ApplicationTMP As Integer
        Dim Extended_CAN_Id_MS18BITS_ApplicationTMP As Integer

        If devidvar_TMP.App_Extended_CAN_Id_Flag Then
            EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AskBaseCANId_Application, AskBaseCANId_ApplicationTMP, Extended_CAN_Id_MS18BITS_ApplicationTMP)
            devidvar_TMP.AskBaseCANId_Application = AskBaseCANId_ApplicationTMP
            devidvar_TMP.Extended_CAN_Id_MS18BITS_Application = Extended_CAN_Id_MS18BITS_ApplicationTMP

            ' The same temporaries are reused for the answer ID; on the application side only its
            ' base part is stored, and its second part stays in the temporary and is not kept.
            EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AnswerBaseCANId_Application, AskBaseCANId_ApplicationTMP, Extended_CAN_Id_MS18BITS_ApplicationTMP)
            devidvar_TMP.AnswerBaseCANId_Application = AskBaseCANId_ApplicationTMP
        End If

        Dim AskBaseCANId_KernelTMP As Integer
        Dim Extended_CAN_Id_MS18BITS_KernelTMP As Integer

        If devidvar_TMP.Kernel_Extended_CAN_Id_Flag Then

            EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AskBaseCANId_Kernel, AskBaseCANId_KernelTMP, Extended_CAN_Id_MS18BITS_KernelTMP)
            devidvar_TMP.AskBaseCANId_Kernel = AskBaseCANId_KernelTMP
            ' On the kernel side both second parts are kept: the one from the ask ID goes to ToECU
            ' and the one from the answer ID to ToPC.
            devidvar_TMP.Extended_CAN_Id_MS18BITS_Kernel_ToECU = Extended_CAN_Id_MS18BITS_KernelTMP

            EvneZa.EstrapolaDatiDaIdEstesoSingolo(devidvar_TMP.AnswerBaseCANId_Kernel, AskBaseCANId_KernelTMP, Extended_CAN_Id_MS18BITS_KernelTMP)
            devidvar_TMP.AnswerBaseCANId_Kernel = AskBaseCANId_KernelTMP
            devidvar_TMP.Extended_CAN_Id_MS18BITS_Kernel_ToPC = Extended_CAN_Id_MS18BITS_KernelTMP

        End If

    End Sub


    ''' <summary>
    ''' Returns the ByteUpdateDelay column named with the given suffix, read through Val, or 15 when
    ''' the table has no such column. Val reads the leading number, so a stored "20" gives 20.
    ''' </summary>
    Public Function ByteUpdateDelayFromOpenedDatabase(ByVal Riga As DataRow, ByVal suffisso As String) As Double

        If Riga.Table.Columns.Contains("ByteUpdateDelay" + suffisso) Then
            Return CDbl(Val(Riga("ByteUpdateDelay" + suffisso)))
        Else
            Return 15
        End If

    End Function

    ''' <summary>
    ''' False when the table lacks a ReadOnly column, otherwise the stored value converted with
    ''' CBool.
    ''' </summary>
    Public Function ReadOnlyFromOpenedDatabase(ByVal Riga As DataRow) As Boolean

        If Riga.Table.Columns.Contains("ReadOnly") Then
            Return CBool(Riga("ReadOnly"))
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Starts from a page size of 4 with PausaFlag True; the zero and negative handling applies
    ''' only when LeggiValoreIntODec accepts the column text. An accepted zero keeps PausaFlag True
    ''' and uses 4; an accepted negative such as -1 clears PausaFlag and also uses 4. A missing
    ''' column leaves PausaFlag True.
    ''' </summary>
    Public Function PageSizeFromOpenedDatabase(ByVal Riga As DataRow, ByVal suffisso As String, ByRef PausaFlag As Boolean) As Integer
        Dim pageSize As Double = 4
        PausaFlag = True
        If LeggiValoreIntODec(Riga, "XAV_PageSizeValue" + suffisso, pageSize) Then
            If pageSize <= 0 Then
                If pageSize < 0 Then
                    PausaFlag = False
                End If
                pageSize = 4
            End If
        End If
        ' The 255 cap applies on every path, after the accepted-value check, so 300 gives 255;
        ' CInt then rounds any fractional value.
        If pageSize > 255 Then
            pageSize = 255
        End If
        Return CInt(pageSize)
    End Function

    ''' <summary>
    ''' Looks in the named column for text between "e(" and ")", matched ignoring case, and parses
    ''' it; returns True only when the enclosed text is non-empty, starts with a digit and parses.
    ''' Text beginning with 0x must also pass ValidEsa0x, otherwise valore is left as it was.
    ''' </summary>
    Private Function LeggiValoreIntODec(ByVal riga As DataRow, ByVal nomeCampo As String, ByRef valore As Double) As Boolean

        Dim trovato As Boolean = False

        If riga.Table.Columns.Contains(nomeCampo) Then

            Dim testo As String = CStr(riga.Item(nomeCampo))
            Dim inizio As Integer = 0
            Dim fine As Integer = 0
            Dim contenuto As String = ""
            EstrapolaStringaFraDelimitatori(1, testo, "e(", ")", contenuto, inizio, fine, StringComparison.OrdinalIgnoreCase)
            ' Empty enclosed text, or text whose first character is not numeric, leaves valore
            ' untouched and returns False, so the caller's default survives.
            If contenuto <> "" Then
                If IsNumeric(Left(contenuto, 1)) Then
                    If InStr(UCase(contenuto), "0X") = 1 Then
                        If ValidEsa0x(contenuto) Then
                            valore = ValTollerante_BinEsaDecSeparatori(contenuto, False)
                            trovato = True
                        End If
                    Else
                        ' In this branch valore is assigned whatever errore reports; only the
                        ' return value tells the caller whether the number was accepted.
                        Dim errore As Boolean
                        valore = ValTollerante_BinEsaDecSeparatori(contenuto, errore)
                        trovato = Not (errore)
                    End If
                End If
            End If
        End If

        Return trovato

    End Function

    ''' <summary>
    ''' When the table is missing, creates CANLineSettings with one row whose BitRate is 1000 and
    ''' returns False; when the table already exists the result is True and its contents are not
    ''' checked.
    ''' </summary>
    Public Function VerificoEsistenzaCanlineSettings(ByRef db As DataSet) As Boolean
        Dim Table_Name As String = "CANLineSettings"
        VerificoEsistenzaCanlineSettings = True
        If Not (db.Tables.Contains(Table_Name)) Then
            Dim t As DataTable = db.Tables.Add(Table_Name)
            t.Columns.Add(CommonModuleAC.AggiungiCampo("BitRate", CommonModuleAC.Valore_INTEGER, Nothing))

            Dim r As DataRow = t.NewRow
            r("BitRate") = CStr(1000)
            t.Rows.Add(r)
            VerificoEsistenzaCanlineSettings = False
        End If
    End Function

    ''' <summary>
    ''' Two naming schemes are checked. With elfOriented set, any non-empty text that starts with
    ''' neither "*" nor a character IsInt accepts is legal. Otherwise the text must be "*" followed
    ''' by something IsInt accepts, so "*12" can pass, while "*" alone fails on length and "12"
    ''' fails for lacking the star.
    ''' </summary>
    Public Function IndirizzoCanaleLegalePerInfo(ByVal Testo As String, ByVal elfOriented As Boolean) As Boolean

        If elfOriented Then
            ' nuovo algoritmo , l'idea e che i nomi dei canali non partano MAI da ! o ci sono altri caratteri

            If Testo.StartsWith("*") Then Return False        ' quello stato precedente cancellato...sigh

            ' StartsWith on an empty string is False, so empty text reaches this test and is
            ' rejected here before Substring could be called on it.
            If Len(Testo) = 0 Then Return False

            If IsInt(Testo.Substring(0, 1)) Then Return False

            Return True

        Else

            If Not (Testo.StartsWith("*")) Then Return False

            If Testo.Length < 2 Then Return False

            Return IsInt(Testo.Substring(1, Testo.Length - 1))
        End If
    End Function

    ''' <summary>
    ''' Builds or repairs the MemoryMap table, copies into it every row of the source tables not yet
    ''' marked Mapped, and keeps Counter numbered 1..n. Modificato is reset to False on entry and
    ''' set whenever anything is added or changed; in that case AcceptChanges commits everything at
    ''' the end. The local Counter starts at 0 and only numbers new rows provisionally, since the
    ''' last loop renumbers all rows by position.
    ''' </summary>
    Public Sub VerificaMemoryMap(ByVal db As DataSet, ByRef Modificato As Boolean)
        Modificato = False
        Dim Counter As Integer
        Dim ByteUpdateDelay As Long
        ' Running maximum shared by the TabCanMap, TabConfig and TabLearn loops, in that order; it
        ' never drops below 15.
        ByteUpdateDelay = 15
        If db.Tables.Contains("MemoryMap") Then
            ' A MemoryMap lacking any one of these seven columns is dropped whole and rebuilt
            ' below rather than patched column by column.
            If (Not (db.Tables("MemoryMap").Columns.Contains("CalibrationType")) _
                Or Not (db.Tables("MemoryMap").Columns.Contains("LearnEnable")) _
                Or Not (db.Tables("MemoryMap").Columns.Contains("MaxShutDownTime")) _
                Or Not (db.Tables("MemoryMap").Columns.Contains("FuelLearnValueSize")) _
                Or Not (db.Tables("MemoryMap").Columns.Contains("mSecPauseAfterACK")) _
                Or Not (db.Tables("MemoryMap").Columns.Contains("XA_FlashStartAddress")) _
                Or Not (db.Tables("MemoryMap").Columns.Contains("Counter"))) Then
                db.Tables.Remove("MemoryMap")
            End If
        End If
        If Not (db.Tables.Contains("MemoryMap")) Then

            ' EliminaCampoMapped is run on the five source tables before the empty MemoryMap is
            ' created, and those same tables are then walked by the mapping loops below against
            ' the fresh table.
            EliminaCampoMapped(db, "PrgKernelHeader")
            EliminaCampoMapped(db, "TabCanFW")
            EliminaCampoMapped(db, "TabCanMap")
            EliminaCampoMapped(db, "TabLearn")
            EliminaCampoMapped(db, "TabConfig")

            ' Every column is created by AggiungiCampoXML, so Booleans default to False, strings
            ' to "" and numbers to 0, except the two ByteUpdateDelay columns, which default to 15.
            Dim t As DataTable = db.Tables.Add("MemoryMap")
            t.Columns.Add(AggiungiCampoXML("Counter", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("ID", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("ToDeviceVia", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("FlashCodeStart", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("FlashCodeSize", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("ASCII_Format", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("Binary_Format", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("Editable", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("CalibrationType", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("TogetherWith", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_FlashStartAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_AMMStartAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_AMMStopAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_SizeValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_AMMStartAddress_PermanentWrite", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_AMMStopAddress_PermanentWrite", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_SizeValue_PermanentWrite", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("TestIdDevice", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("MaxShutDownTime", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("XA_ShutDownTimeAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("G1ScalingShutDownTime", CommonModuleAC.Valore_DOUBLE))
            t.Columns.Add(AggiungiCampoXML("O1ScalingShutDownTime", CommonModuleAC.Valore_DOUBLE))
            t.Columns.Add(AggiungiCampoXML("G2ScalingShutDownTime", CommonModuleAC.Valore_DOUBLE))
            t.Columns.Add(AggiungiCampoXML("O2ScalingShutDownTime", CommonModuleAC.Valore_DOUBLE))
            t.Columns.Add(AggiungiCampoXML("MaxSize", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("FileAddressType", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("SendStartAddressAndSize", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("SendSizeAfterACK", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("SendStartAddressAndSizeAfterACK", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("FWSelectorChar", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("TimeOutToCheckSum", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("PacketPacketuSecInterval", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("MaxDownloadBuffer", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("mSecPauseAfterACK", CommonModuleAC.Valore_DOUBLE))
            t.Columns.Add(AggiungiCampoXML("ManualOffOn", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("AllowRetry", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("Comparison", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("OutputMode", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("XAV_PageSizeValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("ByteUpdateDelay", CommonModuleAC.Valore_INTEGER, 15))
            t.Columns.Add(AggiungiCampoXML("XAV_PageSizeValue_PermanentWrite", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("ByteUpdateDelay_PermanentWrite", CommonModuleAC.Valore_INTEGER, 15))
            t.Columns.Add(AggiungiCampoXML("XA_ResetECUAddress", CommonModuleAC.Valore_STRING))

            'learn
            t.Columns.Add(AggiungiCampoXML("LearnEnable", CommonModuleAC.Valore_BOOLEAN))
            t.Columns.Add(AggiungiCampoXML("FuelLearnValueSize", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("TInjValueSize", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("XA_LearnStartAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_LearnStopAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_LearnSizeValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("OffsetTInjLim", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("OffsetTInjLearn", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("NumBrkX", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("NumBrkY", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("NumBrkT", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("NumBrkXBoost", CommonModuleAC.Valore_INTEGER))
            t.Columns.Add(AggiungiCampoXML("NumBrkYBoost", CommonModuleAC.Valore_INTEGER))

            t.Columns.Add(AggiungiCampoXML("XA_ResetAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_EnableAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMapValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMapBValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMapCValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetTInjMap3DValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetActiveTinjMapByteValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetTypeMapValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_StartBoostAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XAV_OffsetBoostMapValue", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_DefaultStatusAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_ResetFuelLearnAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_ResetBoostLearnAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_ResetKnockLearnAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_ThrottlePositionLearnAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_ResetAllAddress", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("XA_UpdateFuelLearnAddress", CommonModuleAC.Valore_STRING))

            t.Columns.Add(AggiungiCampoXML("DescL0", CommonModuleAC.Valore_STRING))
            t.Columns.Add(AggiungiCampoXML("DescL1", CommonModuleAC.Valore_STRING))

            Modificato = True
        End If

        ' Kernel headers: a Mapped column added here starts False on every row, so all rows are
        ' mapped on this pass; later calls process only rows still False.
        If db.Tables.Contains("PrgKernelHeader") Then
            If Not db.Tables("PrgKernelHeader").Columns.Contains("Mapped") Then
                db.Tables("PrgKernelHeader").Columns.Add(AggiungiCampoXML("Mapped", CommonModuleAC.Valore_BOOLEAN))
                For Each r As DataRow In db.Tables("PrgKernelHeader").Rows
                    r("Mapped") = False
                Next
                Modificato = True
            End If

            Dim PrgKernelHeaderRows() As DataRow = db.Tables("PrgKernelHeader").Select("", "ID")
            Dim riga As DataRow
            For i As Integer = 0 To PrgKernelHeaderRows.Length - 1

                riga = PrgKernelHeaderRows(i)
                Dim extField As String = StringaNonNull(riga, "Extension")
                If Not CBool(riga("Mapped")) Then
                    Dim j As Integer
                    ' Rows are walked in ascending ID order. j picks which MemoryMap row with this
                    ' extension corresponds to the header row: if at least j+1 such rows exist the
                    ' j-th is updated in place, otherwise a new row is built and added to the
                    ' table only at the end, under the same length test. For example, with two
                    ' "BIN" rows present and j equal to 2, a third row is created.
                    j = GetIDPosInStringList(db.Tables("PrgKernelHeader"), "Extension", CStr(riga("Extension")), "ID", CInt(riga("ID")))
                    Dim MemoryMapRows() As DataRow = db.Tables("MemoryMap").Select("ID='" & CStr(riga("Extension")) & "'")
                    Dim rmemorymap As DataRow
                    If MemoryMapRows.Length > j Then
                        rmemorymap = MemoryMapRows(j)
                    Else
                        rmemorymap = db.Tables("MemoryMap").NewRow
                        Counter = Counter + 1
                        rmemorymap("Counter") = Counter
                        rmemorymap("ID") = extField
                    End If
                    ' Unlike the other source tables, the kernel path sets ToDeviceVia and
                    ' CalibrationType on reused rows as well as on new ones.
                    rmemorymap("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.Bootloader)
                    rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.ApplicativeSoftware
                    ' EcuInfo of the header row is copied to the first PrgProgrammerHeader row,
                    ' adding the column with an empty default if it is missing; with several
                    ' kernel rows, the last one processed decides the stored value.
                    If db.Tables.Contains("PrgProgrammerHeader") AndAlso db.Tables("PrgProgrammerHeader").Rows.Count > 0 Then
                        If Not db.Tables("PrgProgrammerHeader").Columns.Contains("EcuInfo") Then
                            Dim dc As DataColumn = New DataColumn("EcuInfo", Type.GetType("System.String"))
                            dc.DefaultValue = ""
                            db.Tables("PrgProgrammerHeader").Columns.Add(dc)
                        End If
                        db.Tables("PrgProgrammerHeader").Rows(0)("EcuInfo") = riga("EcuInfo")
                    End If


                    rmemorymap("FlashCodeStart") = riga("FlashCodeStart")
                    rmemorymap("FlashCodeSize") = riga("FlashCodeSize")
                    If riga.Table.Columns.Contains("Binary_Format") Then
                        rmemorymap("Binary_Format") = riga("Binary_Format")
                    End If


                    rmemorymap("DescL0") = extField
                    rmemorymap("DescL1") = extField


                    If MemoryMapRows.Length <= j Then
                        db.Tables("MemoryMap").Rows.Add(rmemorymap)
                    End If


                    ' Marking the source row Mapped keeps later calls from copying it again.
                    riga("Mapped") = True
                    Modificato = True
                End If
            Next
        End If

        If db.Tables.Contains("TabCanFW") Then
            If Not db.Tables("TabCanFW").Columns.Contains("Mapped") Then
                db.Tables("TabCanFW").Columns.Add(AggiungiCampoXML("Mapped", CommonModuleAC.Valore_BOOLEAN))
                For Each r As DataRow In db.Tables("TabCanFW").Rows
                    r("Mapped") = False
                Next
                Modificato = True
            End If

            ' Firmware rows follow the same reuse-or-create rule as kernel headers, but only new
            ' rows get ToDeviceVia L5_flash and ApplicativeSoftware; reused rows keep their own
            ' values.
            Dim TabCanRows() As DataRow = db.Tables("TabCanFW").Select("", "ID")
            Dim riga As DataRow
            For i As Integer = 0 To TabCanRows.Length - 1

                riga = TabCanRows(i)
                Dim extField As String = StringaNonNull(riga, "Extension")
                If Not CBool(riga("Mapped")) Then
                    Dim j As Integer
                    j = GetIDPosInStringList(db.Tables("TabCanFW"), "Extension", CStr(riga("Extension")), "ID", CInt(riga("ID")))
                    Dim MemoryMapRows() As DataRow = db.Tables("MemoryMap").Select("ID='" & CStr(riga("Extension")) & "'")
                    Dim rmemorymap As DataRow
                    If MemoryMapRows.Length > j Then
                        rmemorymap = MemoryMapRows(j)
                    Else
                        rmemorymap = db.Tables("MemoryMap").NewRow
                        Counter = Counter + 1
                        rmemorymap("Counter") = Counter
                        rmemorymap("ID") = extField
                        rmemorymap("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.L5_flash)
                        rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.ApplicativeSoftware
                    End If

                    ' Replace strips the dot, so TogetherWith becomes "TAB" for firmware that
                    ' carries its map inside.
                    If CInt(riga("MapInsideFw")) = 1 Then
                        rmemorymap("TogetherWith") = Replace(".TAB", ".", "")
                    Else
                        rmemorymap("TogetherWith") = ""
                    End If
                    rmemorymap("XA_FlashStartAddress") = riga("XA_FWStartAddress")
                    rmemorymap("XA_AMMStartAddress") = ""
                    rmemorymap("XA_AMMStopAddress") = ""
                    rmemorymap("XAV_SizeValue") = ""
                    rmemorymap("TestIdDevice") = ContenutoCriticoIntero(riga, "TestIdDevice")
                    'hotfix per init di stop by key...se non ho maxshutdowntime metto 30
                    If db.Tables("TabCanFW").Columns.Contains("MaxShutDownTime") Then
                        If Val(riga("MaxShutDownTime")) = 0 Then
                            rmemorymap("MaxShutDownTime") = 30
                        Else
                            rmemorymap("MaxShutDownTime") = riga("MaxShutDownTime")
                        End If
                    Else
                        rmemorymap("MaxShutDownTime") = 30
                    End If
                    rmemorymap("XA_ShutDownTimeAddress") = ContenutoCriticoStringa(riga, "XA_ShutDownTimeAddress")
                    rmemorymap("G1ScalingShutDownTime") = ContenutoCriticoDouble(riga, "G1ScalingShutDownTime")
                    rmemorymap("O1ScalingShutDownTime") = ContenutoCriticoDouble(riga, "O1ScalingShutDownTime")
                    rmemorymap("G2ScalingShutDownTime") = ContenutoCriticoDouble(riga, "G2ScalingShutDownTime")
                    rmemorymap("O2ScalingShutDownTime") = ContenutoCriticoDouble(riga, "O2ScalingShutDownTime")
                    rmemorymap("MaxSize") = ContenutoCriticoIntero(riga, "MaxLength")
                    rmemorymap("FileAddressType") = ContenutoCriticoIntero(riga, "FileAddressType")
                    rmemorymap("SendStartAddressAndSize") = ContenutoCriticoIntero(riga, "SendStartAddressAndLength")
                    rmemorymap("SendSizeAfterACK") = ContenutoCriticoIntero(riga, "SendLengthAfterACK")
                    rmemorymap("SendStartAddressAndSizeAfterACK") = ContenutoCriticoIntero(riga, "SendStartAddressAndLengthAfterACK")
                    rmemorymap("FWSelectorChar") = ContenutoCriticoStringa(riga, "FWSelectorChar")
                    rmemorymap("TimeOutToCheckSum") = ContenutoCriticoIntero(riga, "TimeOutToCheckSum")
                    rmemorymap("PacketPacketuSecInterval") = ContenutoCriticoIntero(riga, "PacketPacketuSecInterval")
                    rmemorymap("MaxDownloadBuffer") = ContenutoCriticoIntero(riga, "MaxDownloadBuffer")
                    rmemorymap("mSecPauseAfterACK") = ContenutoCriticoDouble(riga, "mSecPauseAfterACK")
                    rmemorymap("ManualOffOn") = ContenutoCriticoBooleano(riga, "ManualOffOn")
                    rmemorymap("AllowRetry") = ContenutoCriticoBooleano(riga, "AllowRetry")

                    rmemorymap("DescL0") = ContenutoCriticoStringa(riga, "Description")
                    rmemorymap("DescL1") = ContenutoCriticoStringa(riga, "Description")

                    If MemoryMapRows.Length <= j Then
                        db.Tables("MemoryMap").Rows.Add(rmemorymap)
                    End If


                    riga("Mapped") = True
                    Modificato = True
                End If
            Next
        End If

        If db.Tables.Contains("TabCanMap") Then
            If Not db.Tables("TabCanMap").Columns.Contains("Mapped") Then
                db.Tables("TabCanMap").Columns.Add(AggiungiCampoXML("Mapped", CommonModuleAC.Valore_BOOLEAN))
                For Each r As DataRow In db.Tables("TabCanMap").Rows
                    r("Mapped") = False
                Next
                Modificato = True
            End If

            ' Here k comes from GetIDPosInList over the whole TabCanMap table by ID, not from the
            ' rows sharing the extension as with kernel and firmware rows.
            Dim TabCanMapRows() As DataRow = db.Tables("TabCanMap").Select("", "ID")
            Dim riga As DataRow
            For i As Integer = 0 To TabCanMapRows.Length - 1

                riga = TabCanMapRows(i)

                If Not CBool(riga("Mapped")) Then

                    Dim extField As String = ContenutoCriticoStringa(riga, "Extension")
                    ' An empty Extension falls back to "TAB", the dotless form Replace produces.
                    If extField = "" Then
                        extField = Replace(".TAB", ".", "")
                    End If

                    Dim k As Integer = GetIDPosInList(db.Tables("TabCanMap"), "ID", CInt(riga("ID")))
                    Dim MemoryMapRows() As DataRow = db.Tables("MemoryMap").Select("ID='" & extField & "'")
                    Dim rmemorymap As DataRow
                    If MemoryMapRows.Length > k Then
                        rmemorymap = MemoryMapRows(k)
                        rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.LookupCalibration
                    Else
                        rmemorymap = db.Tables("MemoryMap").NewRow
                        Counter = Counter + 1
                        rmemorymap("Counter") = Counter
                        rmemorymap("ID") = extField
                        ' For new rows the flash start address decides the route: empty means
                        ' l5_fram, any text means L5_flash. Reused rows keep their route and only
                        ' have their CalibrationType reset to LookupCalibration.
                        If ContenutoCriticoStringa(riga, "XA_FlashMapStartAddress") = "" Then
                            rmemorymap("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.l5_fram)
                        Else
                            rmemorymap("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.L5_flash)
                        End If
                        rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.LookupCalibration
                    End If
                    If CInt(riga("MapInsideFw")) = 1 Then
                        rmemorymap("TogetherWith") = "BIN"
                    Else
                        rmemorymap("TogetherWith") = ""
                    End If
                    rmemorymap("XA_FlashStartAddress") = ContenutoCriticoStringa(riga, "XA_FlashMapStartAddress")
                    rmemorymap("XA_AMMStartAddress") = riga("XA_MapStartAddress")
                    rmemorymap("XA_AMMStopAddress") = riga("XA_MapStopAddress")
                    rmemorymap("XAV_SizeValue") = riga("XAV_MapLengthValue")
                    ' The permanent-write addresses and size start as copies of the normal ones.
                    rmemorymap("XA_AMMStartAddress_PermanentWrite") = riga("XA_MapStartAddress")
                    rmemorymap("XA_AMMStopAddress_PermanentWrite") = riga("XA_MapStopAddress")
                    rmemorymap("XAV_SizeValue_PermanentWrite") = riga("XAV_MapLengthValue")
                    rmemorymap("Editable") = True
                    rmemorymap("XAV_PageSizeValue") = ContenutoCriticoStringa(riga, "XAV_PageLengthValue")
                    rmemorymap("XAV_PageSizeValue_PermanentWrite") = ContenutoCriticoStringa(riga, "XAV_PageLengthValue")

                    ' Each row gets the largest delay seen so far, not its own value: with rows
                    ' holding 10, 20 and 5 in order, MemoryMap receives 15, 20 and 20.
                    Dim cc As Long = ContenutoCriticoIntero(riga, "ByteUpdateDelay")
                    If cc > ByteUpdateDelay Then ByteUpdateDelay = cc
                    rmemorymap("ByteUpdateDelay") = ByteUpdateDelay

                    rmemorymap("TestIdDevice") = ContenutoCriticoIntero(riga, "TestIdDevice")
                    rmemorymap("XA_ShutDownTimeAddress") = ContenutoCriticoStringa(riga, "XA_ShutDownTimeAddress")
                    rmemorymap("G1ScalingShutDownTime") = ContenutoCriticoDouble(riga, "G1ScalingShutDownTime")
                    rmemorymap("O1ScalingShutDownTime") = ContenutoCriticoDouble(riga, "O1ScalingShutDownTime")
                    rmemorymap("G2ScalingShutDownTime") = ContenutoCriticoDouble(riga, "G2ScalingShutDownTime")
                    rmemorymap("O2ScalingShutDownTime") = ContenutoCriticoDouble(riga, "O2ScalingShutDownTime")
                    rmemorymap("MaxSize") = ContenutoCriticoIntero(riga, "MaxLength")
                    rmemorymap("FileAddressType") = ContenutoCriticoIntero(riga, "FileAddressType")
                    rmemorymap("SendStartAddressAndSize") = ContenutoCriticoIntero(riga, "SendStartAddressAndLength")
                    rmemorymap("SendSizeAfterACK") = ContenutoCriticoIntero(riga, "SendLengthAfterACK")
                    rmemorymap("SendStartAddressAndSizeAfterACK") = ContenutoCriticoIntero(riga, "SendStartAddressAndLengthAfterACK")

                    rmemorymap("FWSelectorChar") = ContenutoCriticoStringa(riga, "FWSelectorChar")
                    rmemorymap("TimeOutToCheckSum") = ContenutoCriticoIntero(riga, "TimeOutToCheckSum")
                    rmemorymap("PacketPacketuSecInterval") = ContenutoCriticoIntero(riga, "PacketPacketuSecInterval")
                    rmemorymap("MaxDownloadBuffer") = ContenutoCriticoIntero(riga, "MaxDownloadBuffer")


                    ' k is zero-based, so the first calibration is labelled "Calibration 1".
                    rmemorymap("DescL0") = "Calibration " & CStr(k + 1)
                    rmemorymap("DescL1") = "Calibration " & CStr(k + 1)


                    If MemoryMapRows.Length <= k Then
                        db.Tables("MemoryMap").Rows.Add(rmemorymap)
                    End If


                    riga("Mapped") = True
                    Modificato = True
                End If
            Next
        End If

        If db.Tables.Contains("TabConfig") Then
            If Not db.Tables("TabConfig").Columns.Contains("Mapped") Then
                db.Tables("TabConfig").Columns.Add(AggiungiCampoXML("Mapped", CommonModuleAC.Valore_BOOLEAN))
                For Each r As DataRow In db.Tables("TabConfig").Rows
                    r("Mapped") = False
                Next
                Modificato = True
            End If
            ' Configuration rows use the same positional matching; the extension falls back to
            ' "ECF" and new rows go via l5_fram as MachineCalibration.
            Dim TabConfigRows() As DataRow = db.Tables("TabConfig").Select("", "ID")
            Dim riga As DataRow
            For i As Integer = 0 To TabConfigRows.Length - 1

                riga = TabConfigRows(i)
                If Not CBool(riga("Mapped")) Then

                    Dim extField As String = ContenutoCriticoStringa(riga, "Extension")
                    If extField = "" Then
                        extField = Replace(".ECF", ".", "")
                    End If

                    Dim k As Integer = GetIDPosInList(db.Tables("TabConfig"), "ID", CInt(riga("ID")))
                    Dim MemoryMapRows() As DataRow = db.Tables("MemoryMap").Select("ID='" & extField & "'")
                    Dim rmemorymap As DataRow
                    If MemoryMapRows.Length > k Then
                        rmemorymap = MemoryMapRows(k)
                        rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.MachineCalibration
                    Else
                        rmemorymap = db.Tables("MemoryMap").NewRow
                        Counter = Counter + 1
                        rmemorymap("Counter") = Counter
                        rmemorymap("ID") = extField
                        rmemorymap("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.l5_fram)
                        rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.MachineCalibration
                    End If
                    rmemorymap("XA_FlashStartAddress") = ""
                    rmemorymap("XA_AMMStartAddress") = riga("XA_MapStartAddress")
                    rmemorymap("XAV_SizeValue") = riga("XAV_MapLengthValue")
                    rmemorymap("XA_AMMStartAddress_PermanentWrite") = riga("XA_MapStartAddress")
                    rmemorymap("XAV_SizeValue_PermanentWrite") = riga("XAV_MapLengthValue")
                    rmemorymap("Editable") = True
                    rmemorymap("XA_ResetECUAddress") = riga("XA_ResetECUAddress")
                    Dim cc As Long = ContenutoCriticoIntero(riga, "ByteUpdateDelay")
                    If cc > ByteUpdateDelay Then ByteUpdateDelay = cc
                    rmemorymap("ByteUpdateDelay") = ByteUpdateDelay

                    rmemorymap("DescL0") = "Setup"
                    rmemorymap("DescL1") = "Setup"


                    If MemoryMapRows.Length <= k Then
                        db.Tables("MemoryMap").Rows.Add(rmemorymap)
                    End If


                    riga("Mapped") = True
                    Modificato = True
                End If
            Next
        End If

        ' The download-address table gets three columns with fixed defaults when they are missing:
        ' ASCII 0, MaxDownloadBuffer 8192 and Comparison False. No rows are copied from this
        ' table.
        If db.Tables.Contains("TabDownloadAddresses") Then

            If Not (db.Tables("TabDownloadAddresses").Columns.Contains("ASCII")) Then
                db.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampoXML("ASCII", CommonModuleAC.Valore_INTEGER, 0))
                Modificato = True
            End If

            If Not (db.Tables("TabDownloadAddresses").Columns.Contains("MaxDownloadBuffer")) Then
                db.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampoXML("MaxDownloadBuffer", CommonModuleAC.Valore_INTEGER, 8192))
                Modificato = True
            End If

            If Not (db.Tables("TabDownloadAddresses").Columns.Contains("Comparison")) Then
                db.Tables("TabDownloadAddresses").Columns.Add(AggiungiCampoXML("Comparison", CommonModuleAC.Valore_BOOLEAN, False))
                Modificato = True
            End If

        End If

        ' Learn rows in a table without an XAV_MapStartAddress column are only marked Mapped, with
        ' nothing copied; the rest are mapped like configurations, with fallback extension "LRN"
        ' and category NonVolatile.
        If db.Tables.Contains("TabLearn") Then
            If Not db.Tables("TabLearn").Columns.Contains("Mapped") Then
                db.Tables("TabLearn").Columns.Add(AggiungiCampoXML("Mapped", CommonModuleAC.Valore_BOOLEAN))
                For Each r As DataRow In db.Tables("TabLearn").Rows
                    r("Mapped") = False
                Next
                Modificato = True
            End If
            Dim TabLearnRows() As DataRow = db.Tables("TabLearn").Select("", "ID")
            Dim riga As DataRow
            Dim j As Integer
            For j = 0 To TabLearnRows.Length - 1
                riga = TabLearnRows(j)
                If Not CBool(riga("Mapped")) Then

                    If db.Tables("TabLearn").Columns.Contains("XAV_MapStartAddress") Then
                        Dim extField As String = ContenutoCriticoStringa(riga, "Extension")
                        If extField = "" Then
                            extField = Replace(".LRN", ".", "")
                        End If

                        Dim k As Integer = GetIDPosInList(db.Tables("TabLearn"), "ID", CInt(riga("ID")))
                        Dim MemoryMapRows() As DataRow = db.Tables("MemoryMap").Select("ID='" & extField & "'")
                        Dim rmemorymap As DataRow
                        If MemoryMapRows.Length > k Then
                            rmemorymap = MemoryMapRows(k)
                            rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.NonVolatile
                        Else
                            rmemorymap = db.Tables("MemoryMap").NewRow
                            Counter = Counter + 1
                            rmemorymap("Counter") = Counter
                            rmemorymap("ID") = extField
                            rmemorymap("ToDeviceVia") = CByte(LorneNex.ToDeviceVia.l5_fram)
                            rmemorymap("CalibrationType") = LorneNex.SoftwareCategory.NonVolatile
                        End If
                        rmemorymap("XA_FlashStartAddress") = ""
                        rmemorymap("XA_AMMStartAddress") = riga("XAV_MapStartAddress")
                        rmemorymap("XA_AMMStopAddress") = ""
                        rmemorymap("XAV_SizeValue") = riga("XAV_MapLengthValue")
                        rmemorymap("XA_AMMStartAddress_PermanentWrite") = riga("XAV_MapStartAddress")
                        rmemorymap("XAV_SizeValue_PermanentWrite") = riga("XAV_MapLengthValue")
                        Dim cc As Long = ContenutoCriticoIntero(riga, "ByteUpdateDelay")
                        If cc > ByteUpdateDelay Then ByteUpdateDelay = cc
                        rmemorymap("ByteUpdateDelay") = ByteUpdateDelay
                        If Not (MemoryMapRows.Length > k) Then
                            db.Tables("MemoryMap").Rows.Add(rmemorymap)
                        End If

                        ' The learn settings are also written onto the k-th MemoryMap row whose ID
                        ' is "TAB", setting LearnEnable True there; when fewer than k+1 such rows
                        ' exist these fields are skipped, but the learn row is still marked
                        ' Mapped.
                        Dim MemoryMapRowsLearn() As DataRow = db.Tables("MemoryMap").Select("ID='TAB'")

                        If MemoryMapRowsLearn.Length > k Then
                            rmemorymap = MemoryMapRowsLearn(k)
                            rmemorymap("LearnEnable") = True

                            ' Both sizes fall back to 1 when the learn table has no such column.
                            If riga.Table.Columns.Contains("FuelLearnValueSize") Then
                                rmemorymap("FuelLearnValueSize") = riga("FuelLearnValueSize")
                            Else
                                rmemorymap("FuelLearnValueSize") = 1
                            End If
                            If riga.Table.Columns.Contains("TInjValueSize") Then
                                rmemorymap("TInjValueSize") = riga("TInjValueSize")
                            Else
                                rmemorymap("TInjValueSize") = 1
                            End If

                            rmemorymap("XA_LearnStartAddress") = riga("XAV_MapStartAddress")
                            rmemorymap("XA_LearnStopAddress") = ""
                            rmemorymap("XAV_LearnSizeValue") = riga("XAV_MapLengthValue")

                            rmemorymap("OffsetTInjLim") = ContenutoCriticoIntero(riga, "OffsetTInjLim")
                            rmemorymap("OffsetTInjLearn") = ContenutoCriticoIntero(riga, "OffsetTInjLearn")
                            rmemorymap("NumBrkX") = ContenutoCriticoIntero(riga, "NumBrkX")
                            rmemorymap("NumBrkY") = ContenutoCriticoIntero(riga, "NumBrkY")
                            rmemorymap("NumBrkT") = ContenutoCriticoIntero(riga, "NumBrkT")
                            rmemorymap("NumBrkXBoost") = ContenutoCriticoIntero(riga, "NumBrkXBoost")
                            rmemorymap("NumBrkYBoost") = ContenutoCriticoIntero(riga, "NumBrkYBoost")

                            rmemorymap("XA_ResetAddress") = ContenutoCriticoStringa(riga, "XA_ResetAddress")
                            rmemorymap("XA_EnableAddress") = ContenutoCriticoStringa(riga, "XA_EnableAddress")
                            rmemorymap("XAV_OffsetTInjMapValue") = ContenutoCriticoStringa(riga, "XAV_OffsetTInjMapValue")
                            rmemorymap("XAV_OffsetTInjMapBValue") = ContenutoCriticoStringa(riga, "XAV_OffsetTInjMapBValue")
                            rmemorymap("XAV_OffsetTInjMapCValue") = ContenutoCriticoStringa(riga, "XAV_OffsetTInjMapCValue")
                            rmemorymap("XAV_OffsetTInjMap3DValue") = ContenutoCriticoStringa(riga, "XAV_OffsetTInjMap3DValue")
                            rmemorymap("XAV_OffsetActiveTinjMapByteValue") = ContenutoCriticoStringa(riga, "XAV_OffsetActiveTinjMapByteValue")
                            rmemorymap("XAV_OffsetTypeMapValue") = ContenutoCriticoStringa(riga, "XAV_OffsetTypeMapValue")
                            rmemorymap("XA_StartBoostAddress") = ContenutoCriticoStringa(riga, "XA_StartBoostAddress")
                            rmemorymap("XAV_OffsetBoostMapValue") = ContenutoCriticoStringa(riga, "XAV_OffsetBoostMapValue")
                            rmemorymap("XA_DefaultStatusAddress") = ContenutoCriticoStringa(riga, "XA_DefaultStatusAddress")
                            rmemorymap("XA_ResetFuelLearnAddress") = ContenutoCriticoStringa(riga, "XA_ResetFuelLearnAddress")
                            rmemorymap("XA_ResetBoostLearnAddress") = ContenutoCriticoStringa(riga, "XA_ResetBoostLearnAddress")
                            rmemorymap("XA_ResetKnockLearnAddress") = ContenutoCriticoStringa(riga, "XA_ResetKnockLearnAddress")
                            rmemorymap("XA_ThrottlePositionLearnAddress") = ContenutoCriticoStringa(riga, "XA_ThrottlePositionLearnAddress")
                            rmemorymap("XA_ResetAllAddress") = ContenutoCriticoStringa(riga, "XA_ResetAllAddress")
                            rmemorymap("XA_UpdateFuelLearnAddress") = ContenutoCriticoStringa(riga, "XA_UpdateFuelLearnAddress")

                        End If
                    End If
                    riga("Mapped") = True
                    Modificato = True
                End If
            Next
        End If

        ' MemoryMap certainly exists here because it was created above when missing; these two
        ' size columns are added to tables that were kept rather than rebuilt.
        If Not db.Tables("MemoryMap").Columns.Contains("FuelLearnValueSize") Then
            db.Tables("MemoryMap").Columns.Add(CommonModuleAC.AggiungiCampo("FuelLearnValueSize", 2, Nothing))
            Modificato = True

        End If
        If Not db.Tables("MemoryMap").Columns.Contains("TInjValueSize") Then
            db.Tables("MemoryMap").Columns.Add(CommonModuleAC.AggiungiCampo("TInjValueSize", 2, Nothing))
            Modificato = True
        End If

        ' Lookup calibration rows whose two size fields read as 0 are set to "1", so no such row
        ' is left with a zero size.
        For Each r As DataRow In db.Tables("MemoryMap").Rows
            If CInt(StringaNonNull(r, "CalibrationType")) = LorneNex.SoftwareCategory.LookupCalibration Then
                If CInt(StringaNonNull(r, "FuelLearnValueSize")) = 0 Then
                    r("FuelLearnValueSize") = "1"
                    Modificato = True
                End If
                If CInt(StringaNonNull(r, "TInjValueSize")) = 0 Then
                    r("TInjValueSize") = "1"
                    Modificato = True
                End If
            End If
        Next

        'spostato qua perche' il loop sulle calibration aggiunge anche il kernel con flash start address 0 ed era shiftato lo start address
        Dim m2 As Integer

        ' Counter is rewritten to the row's 1-based position, so the provisional numbers given to
        ' new rows above and any gaps in kept rows end as 1, 2, 3 in table order.
        For m2 = 0 To db.Tables("MemoryMap").Rows.Count - 1

            Dim riga As DataRow = db.Tables("MemoryMap").Rows(m2)

            If m2 + 1 <> CInt(riga("Counter")) Then
                db.Tables("MemoryMap").Rows(m2)("Counter") = m2 + 1
                Modificato = True
            End If


        Next

        ' Changes are committed only when something was modified, so an untouched dataset keeps
        ' its row states.
        If Modificato Then
            db.AcceptChanges()
        End If

    End Sub

    ''' <summary>
    ''' Creates a column whose .NET type comes from CommonModuleAC.DBMsTypeName for the given type
    ''' code, with the caption set to the name. When no default is supplied, Boolean columns default
    ''' to False, strings to "" and any other type to 0; a supplied default is used as given.
    ''' </summary>
    Public Function AggiungiCampoXML(ByVal NameV As String, ByVal TypeV As Integer, Optional ByVal DefaultValue As Object = Nothing) As DataColumn
        Dim tipo1 As Type = Type.GetType(CommonModuleAC.DBMsTypeName(TypeV))
        Dim c As New DataColumn(NameV, tipo1)
        c.Caption = NameV
        Select Case TypeV
            Case CommonModuleAC.Valore_BOOLEAN
                If DefaultValue Is Nothing Then
                    c.DefaultValue = False
                Else
                    c.DefaultValue = DefaultValue
                End If
            Case CommonModuleAC.Valore_STRING
                If DefaultValue Is Nothing Then
                    c.DefaultValue = ""
                Else
                    c.DefaultValue = DefaultValue
                End If
            Case Else
                If DefaultValue Is Nothing Then
                    c.DefaultValue = 0
                Else
                    c.DefaultValue = DefaultValue
                End If
        End Select
        Return c
    End Function

    ''' <summary>
    ''' For each table holding VarNameL&lt;master&gt; or DescL&lt;master&gt;, compares every other
    ''' existing language column with the master, counting each differing cell in differenceCount
    ''' and those where the master is empty in emptyValueCount. With doReallyChange set, an empty
    ''' master takes the other language's text and otherwise the other language is overwritten with
    ''' the master; without it nothing is written and only the counts are produced. Language indexes
    ''' run from 0 to the upper bound of LanguageNames, skipping the master.
    ''' </summary>
    Public Sub AlignTranslatableTextsIfTranslationsAreCollapsed(ByVal localDevice As ECTDevice, ByVal LanguageNames() As String,
                                                                ByVal masterLanguage As Integer, ByVal doReallyChange As Boolean,
                                                                ByRef differenceCount As Integer, ByRef emptyValueCount As Integer)

        differenceCount = 0
        emptyValueCount = 0

        Dim fieldVarName_Joker As String = "DescL"
        Dim fieldVarName_SS_Joker As String = "VarNameL"

        For Each tab As DataTable In localDevice.DeviceDataSet.Tables

            ' Column names are built from the trimmed index because Str puts a leading space
            ' before non-negative numbers; masterLanguage 0 gives "VarNameL0".
            If tab.Columns.Contains(fieldVarName_SS_Joker & Trim(Str(masterLanguage))) Then
                For i As Integer = 0 To UBound(LanguageNames)
                    If i <> masterLanguage Then
                        Dim fieldVarName As String = fieldVarName_SS_Joker & Trim(Str(i))
                        If tab.Columns.Contains(fieldVarName) Then
                            For Each r As DataRow In tab.Rows
                                ' The master value is read again for each language, so once an
                                ' empty master has been filled from language 1, language 2 is
                                ' compared with the new text. With master 0, doReallyChange set,
                                ' L0 "", L1 "Run" and L2 "": L1 counts a difference and an empty
                                ' value and fills L0 with "Run"; L2 then counts a second
                                ' difference and receives "Run".
                                Dim newvalue As String = Convert.ToString(r(fieldVarName_SS_Joker & Trim(Str(masterLanguage))))
                                If Convert.ToString(r(fieldVarName_SS_Joker & Trim(Str(i)))) <> newvalue Then
                                    differenceCount = differenceCount + 1
                                    If newvalue = "" Then
                                        emptyValueCount = emptyValueCount + 1
                                        If doReallyChange Then
                                            r(fieldVarName_SS_Joker & Trim(Str(masterLanguage))) = r(fieldVarName_SS_Joker & Trim(Str(i)))
                                        End If
                                    Else
                                        If doReallyChange Then
                                            r(fieldVarName_SS_Joker & Trim(Str(i))) = newvalue
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

            End If

            ' The DescL columns get the same treatment, independently of the VarNameL ones.
            If tab.Columns.Contains(fieldVarName_Joker & Trim(Str(masterLanguage))) Then
                For i As Integer = 0 To UBound(LanguageNames)
                    If i <> masterLanguage Then
                        Dim fieldVarName As String = fieldVarName_Joker & Trim(Str(i))
                        If tab.Columns.Contains(fieldVarName) Then
                            For Each r As DataRow In tab.Rows
                                Dim newvalue As String = Convert.ToString(r(fieldVarName_Joker & Trim(Str(masterLanguage))))
                                If Convert.ToString(r(fieldVarName_Joker & Trim(Str(i)))) <> newvalue Then
                                    differenceCount = differenceCount + 1
                                    If newvalue = "" Then
                                        emptyValueCount = emptyValueCount + 1
                                        If doReallyChange Then
                                            r(fieldVarName_Joker & Trim(Str(masterLanguage))) = r(fieldVarName_Joker & Trim(Str(i)))
                                        End If
                                    Else
                                        If doReallyChange Then
                                            r(fieldVarName_Joker & Trim(Str(i))) = newvalue
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    End If
                Next

            End If

        Next

    End Sub

    'Verifico che Counter si sia presente e sia valorizzato
    Public Sub ValidazioneCounterMemoryMap(ByRef DeviceDataSet As DataSet, Optional ByRef modificato As Boolean = False)

        ' Ensures MemoryMap has a Counter column, gives each null Counter its 1-based row
        ' position, then renumbers all rows 1..n in ascending Counter order; counters 5, 2, 9
        ' become 2, 1, 3, because the row holding 2 sorts first. Nothing happens without a
        ' MemoryMap table, and modificato is only ever set to True here.
        If DeviceDataSet.Tables.Contains("MemoryMap") Then
            If Not (Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(DeviceDataSet, "MemoryMap", "Counter", CommonModuleAC.Valore_INTEGER, Nothing)) Then
                modificato = True
            End If
            Dim i As Integer
            For i = 0 To DeviceDataSet.Tables("MemoryMap").Rows.Count - 1
                Dim riga As DataRow

                riga = DeviceDataSet.Tables("MemoryMap").Rows(i)
                If IsDBNull(riga("Counter")) Then
                    riga("Counter") = i + 1
                    modificato = True
                End If
            Next

            ' Sorting before renumbering keeps the order the counters already express, unlike
            ' VerificaMemoryMap, which renumbers by table position.
            Dim rows() As DataRow = DeviceDataSet.Tables("MemoryMap").Select("", "Counter ASC")
            For i = 0 To rows.Length - 1
                If CInt(rows(i)("Counter")) <> i + 1 Then
                    rows(i)("Counter") = i + 1
                    modificato = True
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Deletes Groups rows whose ID is blank after trimming, and any row whose ID matches an
    ''' earlier one ignoring case, keeping the first occurrence. Each removal marks the device as
    ''' changed and appends a line to ModificaInizialeContenuto_string, which Semplifica later
    ''' condenses. The deletions are committed with AcceptChanges at the end.
    ''' </summary>
    Public Sub EliminoGruppiDuplicati(ByVal currentLoadedDevice As ECTDevice)
        Dim duplicatiEliminati As Boolean = False

        If currentLoadedDevice.DeviceDataSet.Tables.Contains("Groups") Then

            ' After a duplicate is deleted the scan starts again from the top, repeating until a
            ' full pass deletes nothing.
            Do

                duplicatiEliminati = False

                Dim iScan As Integer = 0
                For iScan = 0 To currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows.Count - 1
                    ' Rows marked Deleted stay in the collection until AcceptChanges, so they are
                    ' skipped both as candidates and as matches.
                    If currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iScan).RowState <> DataRowState.Deleted Then
                        Dim iSearch As Integer
                        If CStr(currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iScan)("ID")).Trim = "" Then
                            'Totalmente vuoto...elimino
                            currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iScan).Delete()
                            currentLoadedDevice.LogicallyDeclaredChangeFlag = True
                            currentLoadedDevice.ModificaInizialeContenuto = True
                            currentLoadedDevice.ModificaInizialeContenuto_string = currentLoadedDevice.ModificaInizialeContenuto_string & vbCrLf & "empty record Groups"
                            duplicatiEliminati = True
                        Else
                            For iSearch = iScan + 1 To currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows.Count - 1
                                If currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iSearch).RowState <> DataRowState.Deleted Then
                                    ' The third argument True makes the comparison ignore case, so
                                    ' "Engine" and "ENGINE" count as duplicates and the later row
                                    ' is removed.
                                    If String.Compare(
             CStr(currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iScan)("ID")),
             CStr(currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iSearch)("ID")) _
             , True) = 0 Then
                                        currentLoadedDevice.DeviceDataSet.Tables("Groups").Rows(iSearch).Delete()
                                        currentLoadedDevice.LogicallyDeclaredChangeFlag = True
                                        currentLoadedDevice.ModificaInizialeContenuto = True
                                        currentLoadedDevice.ModificaInizialeContenuto_string = currentLoadedDevice.ModificaInizialeContenuto_string & vbCrLf & "duplicate record Groups"
                                        duplicatiEliminati = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If duplicatiEliminati Then
                                Exit For
                            End If
                        End If
                    End If
                Next
            Loop While duplicatiEliminati

            currentLoadedDevice.DeviceDataSet.AcceptChanges()
        End If
    End Sub

    ''' <summary>
    ''' Makes sure the Microchip table, its two Boolean columns and a first row exist, with any
    ''' missing or null value set to False. Returns True only when nothing had to be added or filled
    ''' in; only the first row is checked.
    ''' </summary>
    Public Function Verifica_LSBMSB(ByRef localdataset As DataSet) As Boolean
        Verifica_LSBMSB = True
        If Not (localdataset.Tables.Contains("Microchip")) Then
            localdataset.Tables.Add("Microchip")
            Verifica_LSBMSB = False
        End If
        Dim t1 As DataTable = localdataset.Tables("Microchip")
        If Not (t1.Columns.Contains("MC_LSBMSB")) Then
            t1.Columns.Add("MC_LSBMSB", Type.GetType("System.Boolean"))
            Verifica_LSBMSB = False
        End If
        If Not (t1.Columns.Contains("MC_ForceTSAddressToMSBLSB")) Then
            t1.Columns.Add("MC_ForceTSAddressToMSBLSB", Type.GetType("System.Boolean"))
            Verifica_LSBMSB = False
        End If
        Dim MicrochipRow As DataRow


        If t1.Rows.Count = 0 Then
            MicrochipRow = t1.Rows.Add()
            MicrochipRow("MC_LSBMSB") = False
            MicrochipRow("MC_ForceTSAddressToMSBLSB") = False
            Verifica_LSBMSB = False
        End If

        MicrochipRow = t1.Rows(0)
        If IsDBNull(MicrochipRow("MC_LSBMSB")) Then
            MicrochipRow("MC_LSBMSB") = False
            Verifica_LSBMSB = False

        End If
        If IsDBNull(MicrochipRow("MC_ForceTSAddressToMSBLSB")) Then
            MicrochipRow("MC_ForceTSAddressToMSBLSB") = False
            Verifica_LSBMSB = False

        End If
    End Function

    ''' <summary>
    ''' Builds a scaling ID from the parameters and, while any CalibrationScalings row already has
    ''' it ignoring case, retries with a suffix _1, _2 and so on; the result is upper-cased. Type 1
    ''' encodes the two gain and offset pairs through NUM_to_STRINGA_decimali_significativi with "."
    ''' as separator; other types encode LimitType, LimitMode and the two breakpoint settings. If
    ''' both the base ID and base_1 are taken, base_2 is returned. The CalibrationScalings table
    ''' must exist.
    ''' </summary>
    Public Function GetNewScalingsID(ByVal localdevice As ECTDevice, ByVal Type As Integer, ByVal g1 As Double, ByVal o1 As Double, ByVal g2 As Double, ByVal o2 As Double, ByVal LimitType As String, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Integer) As String
        Const tablename As String = "CalibrationScalings"
        Dim newID As String = ""
        Dim ext As String = ""
        Dim pos As Integer = 0
        Dim foundID As Boolean

        Do
            If Type = 1 Then
                newID = "S_" & Trim(Str(Type)) & "_" & NUM_to_STRINGA_decimali_significativi(g1, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(o1, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(g2, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(o2, 10, ".")
            Else
                'Elfoni
                newID = "S_" & Trim(LimitType) & "_" & Trim(Str(LimitMode)) & "_" & Trim(Str(RangeCorrectionModeForEquiSpacedBP)) & "_" & Trim(Str(EquiSpacedBPCount))
            End If

            newID = newID & ext
            'Cerco se già c'è
            foundID = False
            For Each r As DataRow In localdevice.DeviceDataSet.Tables(tablename).Rows
                If UCase(CStr(r("ID"))) = UCase(newID) Then
                    foundID = True
                    Exit For
                End If
            Next

            ' The suffix is prepared after each try, so the first attempt has none and the second
            ' gets "_1".
            pos = pos + 1
            ext = "_" & Trim(Str(pos))
        Loop While foundID = True

        Return newID.ToUpper

    End Function

    ''' <summary>
    ''' Prefixes "F" to the formula text passed through MASCHERA_INPUT_STRINGA_CUSTOM with
    ''' FormulaGoodkey and "_", then adds a _n suffix until no CalibrationFormulas row has the same
    ''' ID ignoring case; the result is upper-cased.
    ''' </summary>
    Public Function GetFormulasID(ByVal localDevice As ECTDevice, ByVal formula As String) As String

        Const tablename As String = "CalibrationFormulas"
        Dim newID As String = ""
        Dim ext As String = ""
        Dim pos As Integer = 0
        Dim foundID As Boolean

        Do

            newID = "F" & MASCHERA_INPUT_STRINGA_CUSTOM(formula, FormulaGoodkey, "_") & ext

            'Cerco se già c'è
            foundID = False
            For Each r As DataRow In localDevice.DeviceDataSet.Tables(tablename).Rows
                If UCase(CStr(r("ID"))) = UCase(newID) Then
                    foundID = True
                    Exit For
                End If
            Next

            pos = pos + 1
            ext = "_" & Trim(Str(pos))
        Loop While foundID = True

        Return newID.ToUpper

    End Function

    ''' <summary>
    ''' Same unique-ID scheme for Increments, built from Type and the four values, each formatted
    ''' with "." as decimal separator.
    ''' </summary>
    Public Function GetIncrementsID(ByVal localDevice As ECTDevice, ByVal Type As Integer, ByVal Asc As Double, ByVal Alc As Double, ByVal Psc As Double, ByVal Plc As Double) As String

        Const tablename As String = "Increments"
        Dim newID As String = ""
        Dim ext As String = ""
        Dim pos As Integer = 0
        Dim foundID As Boolean

        Do

            newID = "I_" & Trim(Str(Type)) & "_" & NUM_to_STRINGA_decimali_significativi(Asc, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(Alc, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(Psc, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(Plc, 10, ".") & ext
            ' Every dot becomes "X", so a value rendered as 0.5 appears as 0X5; the _n suffix has
            ' no dot and is unaffected.
            newID = Replace(newID, ".", "X")

            'Cerco se già c'è
            foundID = False
            For Each r As DataRow In localDevice.DeviceDataSet.Tables(tablename).Rows
                If UCase(CStr(r("ID"))) = UCase(newID) Then
                    foundID = True
                    Exit For
                End If
            Next

            pos = pos + 1
            ext = "_" & Trim(Str(pos))
        Loop While foundID = True

        Return newID.ToUpper

    End Function

    ''' <summary>
    ''' Sends value through the scaling and back, to original units and back for floats or to the
    ''' raw form of bytesSingolaVar bytes and back for integers, and when the round trip gives a
    ''' different number stores it in value and returns True. NaN or an infinite result is replaced
    ''' by 0 before the comparison, so such a result turns any non-zero input into 0. Eight-byte
    ''' floats are checked as Double, other float sizes as Single.
    ''' </summary>
    Public Function FixValueBasedOnScaling(ByRef value As Object, ByVal scaling As ScaleConverter, ByVal bytesSingolaVar As Byte, ByVal signed As Boolean, ByVal floatvalue As Boolean) As Boolean
        FixValueBasedOnScaling = False
        Dim conversioneFallita As Boolean
        If floatvalue Then
            If bytesSingolaVar = 8 Then
                Dim value_double As Double = CDbl(value)
                conversioneFallita = False
                Dim value_intermedio As Double = scaling.IngToIng_Scaled_to_Orig_X_Double(value_double, conversioneFallita)
                Dim value_chk_double As Double = scaling.IngOrigToScaledIng_X_Double(value_intermedio)
                If Double.IsNaN(value_chk_double) Or Double.IsPositiveInfinity(value_chk_double) Or Double.IsNegativeInfinity(value_chk_double) Then value_chk_double = 0
                If value_chk_double <> value_double Then
                    FixValueBasedOnScaling = True
                    value = value_chk_double
                End If
            Else
                Dim value_single As Single = CSng(value)
                conversioneFallita = False
                Dim value_intermedio As Single = scaling.IngToIng_Scaled_to_Orig_X_Single(value_single, conversioneFallita)
                Dim value_chk_single As Single = scaling.IngOrigToScaledIng_X_Single(value_intermedio)
                If Single.IsNaN(value_chk_single) Or Single.IsPositiveInfinity(value_chk_single) Or Single.IsNegativeInfinity(value_chk_single) Then value_chk_single = 0
                If value_chk_single <> value_single Then
                    FixValueBasedOnScaling = True
                    value = value_chk_single
                End If
            End If
        Else
            ' Integer variables are checked in Double through the raw encoding of the given size
            ' and signedness.
            Dim value_double As Double = CDbl(value)
            Dim value_uint_64 As ULong
            conversioneFallita = False
            value_uint_64 = scaling.Ingtobin_X(value_double, bytesSingolaVar, signed, conversioneFallita)
            Dim value_chk_double As Double = scaling.BintoingDouble_X(value_uint_64, bytesSingolaVar, signed)
            If Double.IsNaN(value_chk_double) Or Double.IsPositiveInfinity(value_chk_double) Or Double.IsNegativeInfinity(value_chk_double) Then value_chk_double = 0
            If value_chk_double <> value_double Then
                FixValueBasedOnScaling = True
                value = value_chk_double
            End If
        End If
    End Function

    ''' <summary>
    ''' True as soon as any non-deleted row in the seven listed tables refers to the group or one of
    ''' its subgroups. GroupID may hold several IDs separated by ";"; each is upper-cased and
    ''' matches when it equals IDGruppoRadice or starts with IDGruppoRadice plus a dot. For GroupID
    ''' "eng.fuel;misc" the root "ENG" matches the first part, while "EN" matches neither.
    ''' </summary>
    Public Function EsistonoOggettiCollegatiAQuestoGruppoRadice(ByVal filteredDb As DataSet, ByVal IDGruppoRadice As String) As Boolean
        ' we filter all tables -- but notable -- to check gruops payload id fields

        For Each t As DataTable In filteredDb.Tables
            Select Case t.TableName
                Case "CalibrationLimits", "CalibrationValues", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationMaps", "CalibrationCuboids", "Channels"
                    For j As Integer = 0 To t.Rows.Count - 1
                        Dim riga As DataRow
                        riga = t.Rows(j)
                        If riga.RowState <> DataRowState.Deleted Then
                            Dim parametro As String = StringaNonNull(riga, "GroupID").ToUpper
                            'ora qui puo' essere multiplo e sep da ";"
                            Dim parametro_arr() As String = Split(parametro, ";")
                            For k As Integer = 0 To UBound(parametro_arr)
                                ' The comparison is case-sensitive against an upper-cased GroupID,
                                ' so only an upper-case IDGruppoRadice can match.
                                If (String.Compare(parametro_arr(k), IDGruppoRadice, False) = 0) Or _
                                    (parametro_arr(k).StartsWith(IDGruppoRadice & ".")) Then
                                    Return True
                                End If
                            Next
                        End If
                    Next
            End Select
        Next

        Return False
    End Function


    ''' <summary>
    ''' Deletes every CalibrationScalings row for which ListaOggettiCollegatiAQuestaScalatura finds
    ''' no user and returns True when at least one was removed. AcceptChanges runs before, so no row
    ''' is in the Deleted state during the scan, and again after, so the deletions are removed from
    ''' the table.
    ''' </summary>
    Public Function EliminaScalatureInutilizzate(ByRef LocalDataSet As DataSet) As Boolean

        EliminaScalatureInutilizzate = False
        Dim listadaeliminare As New Generic.List(Of DataRow)

        LocalDataSet.AcceptChanges()

        'Per ognuna delle scalature...
        For j As Integer = 0 To LocalDataSet.Tables("CalibrationScalings").Rows.Count - 1
            'Ricavo il suo id
            Dim id As String = CStr(LocalDataSet.Tables("CalibrationScalings").Rows(j)("ID"))
            'Chiamo la list degli oggetti collegati.
            Dim Stril As New Generic.List(Of ECTDevice.Fata)
            ListaOggettiCollegatiAQuestaScalatura(LocalDataSet, id, Stril)
            If Stril.Count = 0 Then
                listadaeliminare.Add(LocalDataSet.Tables("CalibrationScalings").Rows(j))
            End If

        Next

        ' Rows are collected first and deleted after the loop, so the index-based scan over the
        ' table is not disturbed.
        For Each r As DataRow In listadaeliminare
            Dim idScala As String = CStr(r("ID"))
            r.Delete()
            EliminaScalatureInutilizzate = True
        Next

        LocalDataSet.AcceptChanges()


    End Function

    ''' <summary>
    ''' Appends to Stril one ECTDevice.Fata entry for each place using the scaling ID, recording
    ''' FactoryName, table name, row index and dimension. DimensionIndex is -1 for single values and
    ''' channels, 0 for the main variable of curves, maps and cuboids, and 1 to 3 for breakpoint
    ''' axes. A use whose prefix also has a FormulaID is not counted, except for channels, which
    ''' have no formula check. Entries already in Stril are kept.
    ''' </summary>
    Public Sub ListaOggettiCollegatiAQuestaScalatura(ByRef localDataSet As DataSet, ByVal IDScalatura As String, ByRef Stril As List(Of ECTDevice.Fata))

        Dim i As Integer

        For i = 0 To localDataSet.Tables("CalibrationValues").Rows.Count - 1
            Dim riga As DataRow
            riga = localDataSet.Tables("CalibrationValues").Rows(i)
            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "Var_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "Var_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationValues"
                    fata_stru.DimensionIndex = -1
                    ' rowIndex is the position in the table's Rows collection, which also holds
                    ' rows marked Deleted, so it stays valid only while the table is unchanged.
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))


                    Stril.Add(fata_stru)

                End If
            End If
        Next

        For i = 0 To localDataSet.Tables("CalibrationCurves").Rows.Count - 1
            Dim riga As DataRow
            riga = localDataSet.Tables("CalibrationCurves").Rows(i)
            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "Var_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "Var_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationCurves"
                    fata_stru.DimensionIndex = 0
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))


                    Stril.Add(fata_stru)

                End If
                ' For curve types 62, 64, 67, 72 and 74 the first breakpoint scaling is not
                ' examined.
                Select Case CInt(riga("Type"))
                    Case 62, 64, 67, 72, 74
                    Case Else

                        If StringaNonNull(riga, "BreakPoint1_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint1_")) Then
                            Dim fata_stru As ECTDevice.Fata

                            fata_stru.FactoryName = CStr(riga("FactoryName"))
                            fata_stru.TableName = "CalibrationCurves"
                            fata_stru.DimensionIndex = 1
                            fata_stru.rowIndex = i

                            fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                            fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))


                            Stril.Add(fata_stru)

                        End If

                End Select
                End If
        Next

        For i = 0 To localDataSet.Tables("CalibrationSharedAxes").Rows.Count - 1
            Dim riga As DataRow
            riga = localDataSet.Tables("CalibrationSharedAxes").Rows(i)
            If (riga.RowState <> DataRowState.Deleted) Then


                If StringaNonNull(riga, "BreakPoint1_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint1_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationSharedAxes"
                    fata_stru.DimensionIndex = 1
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                    Stril.Add(fata_stru)

                End If


            End If
        Next

        For i = 0 To localDataSet.Tables("CalibrationMaps").Rows.Count - 1
            Dim riga As DataRow
            riga = localDataSet.Tables("CalibrationMaps").Rows(i)
            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "Var_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "Var_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationMaps"
                    fata_stru.DimensionIndex = 0
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                    Stril.Add(fata_stru)

                End If
                ' For map types 63, 65, 68, 73 and 75 neither breakpoint scaling is examined.
                Select Case CInt(riga("Type"))
                    Case 63, 65, 68, 73, 75
                    Case Else

                        If StringaNonNull(riga, "BreakPoint1_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint1_")) Then
                            Dim fata_stru As ECTDevice.Fata

                            fata_stru.FactoryName = CStr(riga("FactoryName"))
                            fata_stru.TableName = "CalibrationMaps"
                            fata_stru.DimensionIndex = 1
                            fata_stru.rowIndex = i

                            fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                            fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                            Stril.Add(fata_stru)
                        End If


                        If StringaNonNull(riga, "BreakPoint2_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint2_")) Then
                            Dim fata_stru As ECTDevice.Fata

                            fata_stru.FactoryName = CStr(riga("FactoryName"))
                            fata_stru.TableName = "CalibrationMaps"
                            fata_stru.DimensionIndex = 2
                            fata_stru.rowIndex = i

                            fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                            fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                            Stril.Add(fata_stru)

                        End If

                End Select

            End If
        Next

        For i = 0 To localDataSet.Tables("CalibrationCuboids").Rows.Count - 1
            Dim riga As DataRow
            riga = localDataSet.Tables("CalibrationCuboids").Rows(i)
            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "Var_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "Var_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationCuboids"
                    fata_stru.DimensionIndex = 0
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                    Stril.Add(fata_stru)

                End If
            End If

            ' Cuboids have no type exception: the main variable and all three breakpoint scalings
            ' are checked on every non-deleted row.
            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "BreakPoint1_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint1_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationCuboids"
                    fata_stru.DimensionIndex = 1
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                    Stril.Add(fata_stru)

                End If
            End If


            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "BreakPoint2_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint2_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationCuboids"
                    fata_stru.DimensionIndex = 2
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                    Stril.Add(fata_stru)


                End If
            End If

            If (riga.RowState <> DataRowState.Deleted) Then
                If StringaNonNull(riga, "BreakPoint3_ScalingID") = IDScalatura And (Not RowUsesFormula(riga, "BreakPoint3_")) Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "CalibrationCuboids"
                    fata_stru.DimensionIndex = 3
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = CStr(riga("CalibrationTypeID"))

                    fata_stru.CalibrationOffset = CInt(riga("OffsetByte"))

                    Stril.Add(fata_stru)

                End If

            End If

        Next

        ' Channels
        For i = 0 To localDataSet.Tables("Channels").Rows.Count - 1
            Dim riga As DataRow
            riga = localDataSet.Tables("Channels").Rows(i)
            If (riga.RowState <> DataRowState.Deleted) Then
                ' Channel entries carry the TabAdr value in ChannelIndex, with an empty
                ' CalibrationTypeID and offset 0.
                If StringaNonNull(riga, "Channel_ScalingID") = IDScalatura Then
                    Dim fata_stru As ECTDevice.Fata

                    fata_stru.FactoryName = CStr(riga("FactoryName"))
                    fata_stru.TableName = "Channels"
                    fata_stru.DimensionIndex = -1
                    fata_stru.rowIndex = i

                    fata_stru.CalibrationTypeID = ""
                    fata_stru.CalibrationOffset = 0



                    fata_stru.ChannelIndex = CInt(riga("TabAdr"))
                    Stril.Add(fata_stru)

                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' True only when the table has a &lt;prefix&gt;FactoryName column and the row's value in it is
    ''' non-empty.
    ''' </summary>
    Public Function SharedAxes(ByVal riga As DataRow, prefissocampo As String) As Boolean
        If riga.Table.Columns.Contains(prefissocampo + "FactoryName") Then
            Return CStr(riga(prefissocampo + "FactoryName")) <> ""
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only when the table has a &lt;prefix&gt;FormulaID column holding non-empty text; a
    ''' table without that column never counts as using a formula.
    ''' </summary>
    Public Function RowUsesFormula(riga As DataRow, prefissocampo As String) As Boolean

        If riga.Table.Columns.Contains(prefissocampo + "FormulaID") Then
            Return (CStr(riga((prefissocampo + "FormulaID"))) <> "")
        End If
        Return False

    End Function
    ''' <summary>
    ''' Condenses the CRLF-separated text in place: empty lines are dropped and each run of equal
    ''' adjacent lines becomes one line followed by its count in braces. The lines "a", "a", "",
    ''' "a", "b", "a" give "a {3}", "b {1}", "a {1}", since a blank line does not break a run. Text
    ''' with no non-empty line becomes "". Lines are split only on CRLF, so a lone LF stays inside a
    ''' line.
    ''' </summary>
    Public Sub Semplifica(ByRef Stringona As String)
        Dim Testo() As String
        Dim NuovoVettore() As NuovoVettoreStruttura
        Dim i As Integer

        Testo = Split(Stringona, vbCrLf)
        ' The array is sized to the input line count, the largest number of entries possible, and
        ' shrunk to the used count afterwards.
        ReDim NuovoVettore(UBound(Testo))
        Dim iter As Integer = -1
        For i = 0 To UBound(Testo)
            If Testo(i) <> "" Then
                If iter = -1 Then
                    iter = iter + 1
                    NuovoVettore(iter).Contenuto = Testo(i)
                    NuovoVettore(iter).Ricorrenze = 1
                Else
                    If Testo(i) = NuovoVettore(iter).Contenuto Then
                        NuovoVettore(iter).Ricorrenze += 1
                    Else
                        iter = iter + 1
                        NuovoVettore(iter).Contenuto = Testo(i)
                        NuovoVettore(iter).Ricorrenze = 1
                    End If
                End If
            End If
        Next
        If iter = -1 Then
            Stringona = ""
        Else
            ReDim Preserve NuovoVettore(iter)
            ReDim Testo(iter)
            For i = 0 To UBound(NuovoVettore)
                Testo(i) = NuovoVettore(i).Contenuto & " {" & Trim(Str(NuovoVettore(i).Ricorrenze)) & "}"
            Next
            Stringona = Join(Testo, vbCrLf)
        End If
    End Sub


    ''' <summary>
    ''' Shows the errors gathered while loading and decides whether the corrected device is saved.
    ''' For a device GetDevice_IsEncrypted reports as read-only it shows message 74 with the line
    ''' counts of the condensed change lists, when interaction is enabled, and returns Ok without
    ''' saving. Otherwise, outside slave mode, it asks with message 44, 46 or 47 depending on
    ''' whether structure, content or both changed, and returns No when there is nothing to save. In
    ''' slave mode it always saves. salvtaggioEseguito is only ever set to True, so the caller must
    ''' clear it beforehand.
    ''' </summary>
    Public Function ChiediSeVuoleSalvareDopoCorrezione(ByVal sharedvars As IxdeLioSharedVariablesClass, ByVal localdevice As ECTDevice, ByVal localelfo As ElfClass, ByVal userInteractionIsEnabled As Boolean, ByRef salvtaggioEseguito As Boolean) As MsgBoxResult


        Dim ris_msgbox As MsgBoxResult = MsgBoxResult.No

        Dim readonlyvalue As Boolean = False
        Dim driverlocked As Boolean = False

        sharedvars.JalvaNoObj.GetDevice_IsEncrypted(localdevice.IndiceDevice, readonlyvalue, driverlocked)

        VoceDiDatabaseMenu(sharedvars, "frmDeviceEditor", "LISTTITLE_FIXED_ERRORS", Nothing)

        If readonlyvalue Then

            ' Semplifica rewrites both strings on the device itself, so the condensed form remains
            ' after this call.
            Semplifica(localdevice.ModificaInizialeStruttura_string)

            Dim a As String() = Split(localdevice.ModificaInizialeStruttura_string, vbCrLf)
            Semplifica(localdevice.ModificaInizialeContenuto_string)
            Dim b As String() = Split(localdevice.ModificaInizialeContenuto_string, vbCrLf)

            Dim str_passage(1) As String

            ' The counts come from Split, which returns one element for an empty string, so an
            ' empty list is reported as 1.
            str_passage(0) = CStr(a.Length)
            str_passage(1) = CStr(b.Length)

            If userInteractionIsEnabled Then
                CymeTix.Filtered_Gestione_MsgBox(sharedvars.CurrentForm, sharedvars.extern_DialogIsActive, sharedvars.ApplicationMenu, sharedvars.CommonMenu, sharedvars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 74, str_passage)
            End If

            MostraErrori(sharedvars, localdevice)

            ChiediSeVuoleSalvareDopoCorrezione = MsgBoxResult.Ok

        Else

            MostraErrori(sharedvars, localdevice)

            If sharedvars.SlaveMode = False Then
                ' The three branches cover structure only, content only, and both; they differ
                ' only in the message number, and with interaction disabled each answers Yes
                ' without asking.
                If localdevice.ModificaInizialeStruttura And Not (localdevice.ModificaInizialeContenuto) Then
                    Dim str_passage() As String = {}
                    If userInteractionIsEnabled Then
                        ris_msgbox = CymeTix.Filtered_Gestione_MsgBox(sharedvars.CurrentForm, sharedvars.extern_DialogIsActive, sharedvars.ApplicationMenu, sharedvars.CommonMenu, sharedvars.Extern_LinguaSel, MsgBoxStyle.YesNo, 44, str_passage)
                    Else
                        ris_msgbox = MsgBoxResult.Yes
                    End If
                ElseIf Not (localdevice.ModificaInizialeStruttura) And localdevice.ModificaInizialeContenuto Then
                    Dim str_passage() As String = {}
                    If userInteractionIsEnabled Then
                        ris_msgbox = CymeTix.Filtered_Gestione_MsgBox(sharedvars.CurrentForm, sharedvars.extern_DialogIsActive, sharedvars.ApplicationMenu, sharedvars.CommonMenu, sharedvars.Extern_LinguaSel, MsgBoxStyle.YesNo, 46, str_passage)
                    Else
                        ris_msgbox = MsgBoxResult.Yes
                    End If
                ElseIf localdevice.ModificaInizialeStruttura And localdevice.ModificaInizialeContenuto Then
                    Dim str_passage() As String = {}
                    If userInteractionIsEnabled Then
                        ris_msgbox = CymeTix.Filtered_Gestione_MsgBox(sharedvars.CurrentForm, sharedvars.extern_DialogIsActive, sharedvars.ApplicationMenu, sharedvars.CommonMenu, sharedvars.Extern_LinguaSel, MsgBoxStyle.YesNo, 47, str_passage)
                    Else
                        ris_msgbox = MsgBoxResult.Yes
                    End If
                ElseIf localdevice.SameElfNameButNewer Then
                    ris_msgbox = MsgBoxResult.Yes
                Else
                    'nothing to do
                    ris_msgbox = MsgBoxResult.No
                    ChiediSeVuoleSalvareDopoCorrezione = ris_msgbox
                    Exit Function
                End If
                ' Saving happens only on Yes; a No from the prompt is returned as is and leaves
                ' salvtaggioEseguito unchanged.
                If ris_msgbox = MsgBoxResult.Yes Then
                    Data_DeviceEditor_SaveDatabase(sharedvars, localdevice, localelfo)
                    salvtaggioEseguito = True
                End If
            Else
                'SlaveMode sempre SI
                Data_DeviceEditor_SaveDatabase(sharedvars, localdevice, localelfo)
                salvtaggioEseguito = True
                ris_msgbox = MsgBoxResult.Yes
            End If
            ChiediSeVuoleSalvareDopoCorrezione = ris_msgbox
        End If

    End Function

    ''' <summary>
    ''' Returns the rows of the given category, limited to one ID when calibrationId is non-empty
    ''' after normalisation, sorted by sortOrder. Clone copies the array, not the rows it holds. A
    ''' Nothing table gives Nothing rather than an empty array.
    ''' </summary>
    Friend Function SelectCalibrationRows(ByVal table As DataTable, ByVal category As LorneNex.SoftwareCategory, ByVal calibrationId As String, ByVal sortOrder As String) As DataRow()
        calibrationId = RemoveStartingDotToExtensionIfPresentAndConvertToUpperCase(calibrationId)
        ' Trim removes the leading space Str puts before the category's numeric value.
        Dim filter As String = "CalibrationType = " & Trim(Str(category))
        If calibrationId <> "" Then
            filter = filter & " AND ID = '" & calibrationId & "'"
        End If
        If table IsNot Nothing Then
            Return CType(table.Select(filter, sortOrder).Clone(), DataRow())
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' One entry of Semplifica's output: a line's text and how many times it occurred in a row.
    ''' </summary>
    Public Structure NuovoVettoreStruttura
        Public Contenuto As String
        Public Ricorrenze As Integer
    End Structure

    ''' <summary>
    ''' Returns the extension with its leading dot: ".TAB", ".LRN" or ".ECF" for the three standard
    ''' categories; for any other category, the custom extension upper-cased with a dot added when
    ''' missing, or "" if none was given. GetDefaultCalibrationExtensionBasedOnDescriptorName
    ''' returns the standard ones without the dot.
    ''' </summary>
    Public Function GetDefaultCalibrationExtensionBasedOnCategoryandExtraCustomExtension(ByVal category As LorneNex.SoftwareCategory, ByVal extraCustomExtension As String) As String

        Dim defaultCalibrationExtension As String = ""
        Select Case category
            Case LorneNex.SoftwareCategory.LookupCalibration
                defaultCalibrationExtension = Trim(".TAB")
            Case LorneNex.SoftwareCategory.NonVolatile
                defaultCalibrationExtension = Trim(".LRN")
            Case LorneNex.SoftwareCategory.MachineCalibration
                defaultCalibrationExtension = Trim(".ECF")
            Case Else
                If extraCustomExtension <> "" Then
                    defaultCalibrationExtension = AddStartingDotToExtensionIfMissingAndConvertToUpperCase(Trim(extraCustomExtension).ToUpper)
                End If
        End Select

        Return defaultCalibrationExtension

    End Function

    ''' <summary>
    ''' Writes the default extension into the ByRef argument without a dot: "TAB", "ECF" or "LRN"
    ''' for the standard categories. For Descriptors it reads CustomDescriptorCalibrationExtension
    ''' from the CalibrationTypes row with that ID, but only when exactly one row matches and the
    ''' column exists; no match, several matches and any other category all leave "".
    ''' </summary>
    Public Sub GetDefaultCalibrationExtensionBasedOnDescriptorName(ByVal db As DataSet, ByVal category As LorneNex.SoftwareCategory, ByVal descrittoreSelezionato As String, ByRef defaultCalibrationExtension As String)

        defaultCalibrationExtension = ""

        Select Case category

            Case LorneNex.SoftwareCategory.LookupCalibration
                defaultCalibrationExtension = ".TAB".Replace(".", "").ToUpper

            Case LorneNex.SoftwareCategory.MachineCalibration
                defaultCalibrationExtension = ".ECF".Replace(".", "").ToUpper

            Case LorneNex.SoftwareCategory.NonVolatile
                defaultCalibrationExtension = ".LRN".Replace(".", "").ToUpper


            Case LorneNex.SoftwareCategory.Descriptors
                Dim rr As DataRow()
                rr = db.Tables("CalibrationTypes").Select("ID='" & descrittoreSelezionato & "'")
                If rr.Length = 1 Then
                    If rr(0).Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then
                        defaultCalibrationExtension = StringaNonNull(rr(0)("CustomDescriptorCalibrationExtension"))
                    End If
                End If

        End Select

    End Sub

End Module
End Namespace
