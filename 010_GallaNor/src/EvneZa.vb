' Shared helpers for a calibration tool: an opt-in error log, menu and language text read from XML
' DataSets, temporary text viewing, a fixed byte layout for calibration-editing data, and the
' arithmetic that turns raw binary values into engineering ranges. Menu lookups go through
' GetMenuItem, which VoceDiDatabaseMenu wraps. RicavaVariabiliFormule builds the variable
' dictionary that GetFormulaScaling substitutes into {name} placeholders before it evaluates the
' formula with the module's single Evaluator. Range work starts in MinMaxIngCalcolato, which hands
' float types to MinMaxIngCalcolato_float and otherwise maps sample points through
' ForcePositiveAbsolute into a ScaleConverter such as the one GetScalingParameters builds.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports LandaVik

Public Module EvneZa
    Public extern_Display_Is_DPIAWARE As Boolean = False

    ''' <summary>
    ''' Single Evaluator instance shared by every GetFormulaScaling call; each Eval call there
    ''' receives a freshly created list.
    ''' </summary>
    Private WithEvents EvaluatorTest As Evaluator = New Evaluator

    ''' <summary>
    ''' Eight 16-bit fields in the order Windows uses for SYSTEMTIME (year, month, day of week, day,
    ''' hour, minute, second, milliseconds); InstantErrorLog fills the TimeModule version, not this
    ''' one.
    ''' </summary>
    Public Structure SYSTEMTIME
        Dim wYear As Short
        Dim wMonth As Short
        Dim wDayOfWeek As Short
        Dim wDay As Short
        Dim wHour As Short
        Dim wMinute As Short
        Dim wSecond As Short
        Dim wMilliseconds As Short
    End Structure

    ''' <summary>
    ''' Two integer indexes carried together as one entry of the Selezionati lists in
    ''' DatiInterpolazioneType and SituazioneArrayCalibrazioneType.
    ''' </summary>
    Public Structure GridBPsIndexes
        Dim Bp2Index_Base1 As Integer
        Dim Bp1Index_Base1 As Integer
    End Structure
    ''' <summary>
    ''' One byte change: its offset plus the value before and after.
    ''' </summary>
    Public Structure ModifiedByteInfo
        Dim offset As Integer
        Dim valueBefore As Byte
        Dim valueAfter As Byte
    End Structure


    ''' <summary>
    ''' Appends one line to ErrorLog.log in the log directory, but only when a file named
    ''' ErrorLog.ask exists there, so logging is switched on by creating that file. With timeflag
    ''' set, the line starts with the local time as yyyy/MM/dd HH.mm.ss.fff followed by a space;
    ''' otherwise the text is written alone. Open, write and close are each retried for up to one
    ''' second of tick count, so a log file briefly held elsewhere delays the caller instead of
    ''' failing.
    ''' </summary>
    Public Sub InstantErrorLog(stringa As String, timeflag As Boolean)
        ' TimeModule.SYSTEMTIME is used because that is the type GetLocalTime below is declared
        ' with.
        Dim systime As TimeModule.SYSTEMTIME
        Dim s As String = ""
        If File.Exists(Folders.Directory_Log_File_ECT() & "\ErrorLog.ask") = True Then
            If timeflag = True Then
                GetLocalTime(systime)
                s = systime.wYear.ToString("0000") & "/" & systime.wMonth.ToString("00") & "/" & systime.wDay.ToString("00") & " " &
                               systime.wHour.ToString("00") & "." & systime.wMinute.ToString("00") & "." & systime.wSecond.ToString("00") & "." & systime.wMilliseconds.ToString("000") & " "
            End If
            Dim successo As Boolean = False
            ' FreeFile hands out an unused legacy VB file number; the same number must be passed
            ' to PrintLine and FileClose.
            Dim hd As Integer = FreeFile()
            Dim timebegin As Long
            timebegin = My.Computer.Clock.TickCount
            ' Exceptions are swallowed and the open is retried until 1000 ms have passed; if it
            ' never succeeds, successo stays False and nothing is written.
            Do
                Try
                    FileOpen(hd, Folders.Directory_Log_File_ECT() & "\ErrorLog.log", OpenMode.Append)
                    successo = True
                    Exit Do
                Catch ex As Exception

                End Try
            Loop While My.Computer.Clock.TickCount - timebegin < 1000

            ' Write and close are attempted only after a successful open; the close loop runs even
            ' if every write attempt failed, so the file number is released.
            If successo = True Then
                timebegin = My.Computer.Clock.TickCount
                Do
                    Try
                        PrintLine(hd, s & stringa)
                        Exit Do
                    Catch ex As Exception

                    End Try
                Loop While My.Computer.Clock.TickCount - timebegin < 1000
                timebegin = My.Computer.Clock.TickCount
                Do
                    Try
                        FileClose(hd)
                        Exit Do
                    Catch ex As Exception

                    End Try
                Loop While My.Computer.Clock.TickCount - timebegin < 1000
            End If
        End If
    End Sub

    ''' <summary>
    ''' Windows call that fills the structure with the current local date and time.
    ''' </summary>
    Private Declare Sub GetLocalTime Lib "kernel32" (ByRef lpSystemTime As TimeModule.SYSTEMTIME)

    ''' <summary>
    ''' Calibration entry: an ID, Partenza and Arrivo as 64-bit unsigned values, and three text
    ''' fields.
    ''' </summary>
    Public Structure CalibraType
        Dim ID As Integer
        Dim Partenza As ULong
        Dim Arrivo As ULong
        Dim fbs As String
        Dim source As String
        Dim Description As String
    End Structure

    ''' <summary>
    ''' Bundles the inputs and results of one interpolation edit: the object being edited, the
    ''' selected cells, value limits, two reference cells with their values, variable names and
    ''' formats for the two breakpoint sets, and a cancel flag.
    ''' </summary>
    Public Structure DatiInterpolazioneType
        Dim Prompt As String
        Dim OggettoInModifica As OggettoDescrittoreClass
        Dim Selezionati As List(Of GridBPsIndexes)
        Dim val_min As Double
        Dim val_max As Double
        Dim VALORE_RC1 As Double
        Dim VALORE_RC2 As Double
        Dim RigCell1 As Integer
        Dim ColCell1 As Integer
        Dim RigCell2 As Integer
        Dim ColCell2 As Integer
        Dim VarName_BP1RC1 As String
        Dim VarName_BP1RC2 As String
        Dim Formato_BP1 As String
        Dim Valore_BP1RC() As Double
        Dim VarName_BP2RC1 As String
        Dim VarName_BP2RC2 As String
        Dim Formato_BP2 As String
        Dim Valore_BP2RC() As Double
        Dim Formato_VALORI As String
        Dim cancel As Boolean
        Dim AsseCondiviso As Boolean
    End Structure

    ''' <summary>
    ''' Carries a default index, the first free one, the chosen result and a cancel flag.
    ''' </summary>
    Public Structure FrmAddressSpace_var_type
        Dim DefaultIndex As Integer
        Dim FirstAvailableIndex As Integer
        Dim ResultIndex As Integer
        Dim cancel As Boolean
    End Structure

    ''' <summary>
    ''' Colours and line thickness stored as plain Integer values.
    ''' </summary>
    Public Structure Graph_variables
        Dim background_color As Integer
        Dim Grid_color As Integer
        Dim llines_color As Integer
        Dim hline_color As Integer
        Dim hline_thickness As Integer
        Dim cursor_color As Integer
        Dim currentvalue_color As Integer
    End Structure

    ''' <summary>
    ''' Reads lang\&lt;nome&gt;.SDBX from the installation directory into the DataSet passed in.
    ''' Returns False only when the file exists but ReadXml throws; a missing file leaves menudb
    ''' untouched and still returns True, so the result does not reveal a missing language file.
    ''' </summary>
    Public Function CaricaFileMenu(nome As String, ByRef menudb As DataSet) As Boolean
        Dim esito As Boolean = True
        Dim fullfilename As String = Folders.GET_Directory_Installation_ECT("") & "\lang\" & nome & ".SDBX"
        If IO.File.Exists(fullfilename) Then
            Try
                menudb.ReadXml(fullfilename)
            Catch
                esito = False
            End Try
        End If
        Return esito
    End Function

    ''' <summary>
    ''' Writes to the same path CaricaFileMenu reads, including the schema so column types survive
    ''' the round trip; any I/O exception reaches the caller.
    ''' </summary>
    Public Sub SalvaMenuInXML(nome As String, menudb As DataSet)
        Dim fullfilename As String = Folders.GET_Directory_Installation_ECT("") & "\lang\" & nome & ".SDBX"
        menudb.WriteXml(fullfilename, XmlWriteMode.WriteSchema)
    End Sub

    ''' <summary>
    ''' Adds column NomeCampo to the named table when absent, created by
    ''' CommonModuleAC.AggiungiCampo from tipo, and sets defaultValue in every existing row unless
    ''' it is Nothing. Returns False when the column had to be added and True when it was already
    ''' there; the table must exist in db.
    ''' </summary>
    Public Function Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto(db As DataSet, Nometabella As String, NomeCampo As String, tipo As Integer, defaultValue As Object) As Boolean
        If db.Tables(Nometabella).Columns.Contains(NomeCampo) = False Then
            db.Tables(Nometabella).Columns.Add(CommonModuleAC.AggiungiCampo(NomeCampo, tipo, Nothing))
            If defaultValue IsNot Nothing Then
                If db.Tables(Nometabella).Rows.Count > 0 Then
                    For ii As Integer = 1 To db.Tables(Nometabella).Rows.Count
                        db.Tables(Nometabella).Rows(ii - 1)(NomeCampo) = defaultValue
                    Next
                End If
            End If
            Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto = False
            Exit Function
        End If
        Check_generico_se_manca_campo_e_lo_aggiungo_db_aperto = True
    End Function

    ''' <summary>
    ''' Writes contenuto to a temporary .TXT file, shows it with
    ''' ShowTextfileInDefaultApplicationOrECTRTFEditor waiting for exit, then deletes the file.
    ''' Because waitforexit is True the default-application branch there is skipped, so the result
    ''' is True only when the editor executable exists and was launched; a failure creating the
    ''' temporary file returns False straight away.
    ''' </summary>
    Public Function ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit(contenuto As String) As Boolean
        Dim ris As Boolean = False
        Dim nomefile As String
        Try
            ' GetTempFileName creates an empty .tmp file; it is renamed to the same name with a
            ' .TXT extension, and nomefile is rebuilt to point at the renamed file.
            nomefile = Path.GetTempFileName()
            File.Move(nomefile, Path.GetDirectoryName(nomefile) & "\" & Path.GetFileNameWithoutExtension(nomefile) & ".TXT")
            nomefile = Path.GetDirectoryName(nomefile) & "\" & Path.GetFileNameWithoutExtension(nomefile) & ".TXT"
        Catch ex As Exception
            Return ris
        End Try
        If nomefile <> "" Then
            Try
                ' Raw UTF-8 bytes are written with no byte-order mark; the encoding given to
                ' BinaryWriter applies only to string writes, not to this byte-array write.
                Dim scrittore As New BinaryWriter(File.Open(nomefile, FileMode.Create, FileAccess.Write), Encoding.UTF8)
                scrittore.Write(Encoding.UTF8.GetBytes(contenuto))
                scrittore.Close()
                ris = ShowTextfileInDefaultApplicationOrECTRTFEditor(nomefile, True)
            Catch ex As Exception
            End Try
        End If
        ' The file is removed only after the viewer returned, since the call above waited for it;
        ' a failed delete leaves it in the temp folder.
        If File.Exists(nomefile) Then
            Try
                File.Delete(nomefile)
            Catch ex As Exception
            End Try
        End If
        Return ris
    End Function

    ''' <summary>
    ''' Tries two ways to show filename and returns True on the first that starts. With waitforexit
    ''' False the shell opens the file with its associated program; when that fails, or whenever
    ''' waitforexit is True, ECTRTFEditor.exe in the data directory's Bin folder is run with the
    ''' quoted file name and waitforexit passed on. Returns False if neither route works, including
    ''' when the editor file is absent.
    ''' </summary>
    Public Function ShowTextfileInDefaultApplicationOrECTRTFEditor(filename As String, waitforexit As Boolean) As Boolean
        Dim ris As Boolean
        ris = False
        If waitforexit = False Then
            Try
                Process.Start(filename)
                ris = True
            Catch ex As Exception
                ris = False
            End Try
        End If
        If ris = False Then
            Try
                If IO.File.Exists(Path.Combine(Folders.GET_Directory_Data_ECT(""), "Bin", "ECTRTFEditor.exe")) = True Then
                    ' Switches /SLAVEMODE, /HIDDENNAME and /ENCODING_UTF8 precede the quoted path;
                    ' UTF-8 matches how
                    ' ShowTemporaryTextContentInDefaultApplicationOrECTRTFEditorAndWaitForExit
                    ' writes its file.
                    ProcessAndWindowModule.ExecProcess(Path.Combine(Folders.GET_Directory_Data_ECT(""), "Bin", "ECTRTFEditor.exe"), _
                                    " /SLAVEMODE /HIDDENNAME /ENCODING_UTF8 " & StringModule.Virgolette() & filename & StringModule.Virgolette(), waitforexit)
                    ris = True
                End If
            Catch ex As Exception
                ris = False
            End Try
        End If
        ShowTextfileInDefaultApplicationOrECTRTFEditor = ris
    End Function

    ''' <summary>
    ''' Splits an extended identifier into its low 11 bits and the next 18 bits: 2047 masks bits 0
    ''' to 10, and 536868864 masks bits 11 to 28, which the right shift by 11 brings down to bit 0.
    ''' Example: id = 4101 (4096 + 5) gives id11bit = 5 and MS18bit = 2. Bits 29 and above are
    ''' dropped.
    ''' </summary>
    Public Sub EstrapolaDatiDaIdEstesoSingolo(ByVal id As Integer, ByRef id11bit As Integer, ByRef MS18bit As Integer)
        id11bit = id And 2047
        MS18bit = (id And 536868864) >> 11
    End Sub

    ''' <summary>
    ''' Sends WM_ECTDN_RESET_MAIN_DEVICE to each of four message-manager windows found by title,
    ''' with senderAppID as first parameter and 1 as second. A window that is not found yields a
    ''' zero handle and is skipped; On Error Resume Next keeps a failure with one window from
    ''' stopping the others.
    ''' </summary>
    Public Sub Reset_Main_Device_Request(senderAppID As Integer)
        On Error Resume Next
        Dim ha As IntPtr
        ha = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DEVICELIST_MSG_MANAGER")
        If ha.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(ha, LorneNex.WM_ECTDN_RESET_MAIN_DEVICE, senderAppID, 1)
        End If

        ha = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_DISPLAY_MSG_MANAGER")
        If ha.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(ha, LorneNex.WM_ECTDN_RESET_MAIN_DEVICE, senderAppID, 1)
        End If

        ha = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_CALIBRATION_MSG_MANAGER")
        If ha.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(ha, LorneNex.WM_ECTDN_RESET_MAIN_DEVICE, senderAppID, 1)
        End If

        ha = ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, "TELLARODN_PROGRAMMER_MSG_MANAGER")
        If ha.ToInt32 <> 0 Then
            MessageModule.SuperSendMessage(ha, LorneNex.WM_ECTDN_RESET_MAIN_DEVICE, senderAppID, 1)
        End If
    End Sub

    ''' <summary>
    ''' Builds an ID-to-text map for one language column of a menu table. A missing table gives an
    ''' empty dictionary; a repeated ID makes Dictionary.Add throw, so IDs must be unique within the
    ''' table.
    ''' </summary>
    Public Function MenuTableCurrentLanguageAsDictionary(MenuDb As DataSet, tableName As String, languageFieldName As String) As Dictionary(Of String, String)
        Dim dict As New Dictionary(Of String, String)
        If MenuDb.Tables.Item(tableName) Is Nothing Then
            Return dict
        End If
        For Each riga As DataRow In MenuDb.Tables.Item(tableName).Rows
            dict.Add(StringModule.StringaNonNull(riga("ID")), StringModule.StringaNonNull(riga(languageFieldName)))
        Next
        Return dict
    End Function

    ''' <summary>
    ''' Returns the text in column lingua for the row whose ID equals ID, falling back to IDDefault
    ''' when no row matches and IDDefault is not empty; only the first matching row counts. trovato
    ''' reports whether either row was found, and an empty string comes back for a missing DataSet,
    ''' table or row. When arg is given the text goes through CommonModuleAC.DatoCondito with those
    ''' arguments, after which every doubled apostrophe becomes a single one.
    ''' </summary>
    Public Function GetMenuItem(MenuDb As DataSet, ByVal tableName As String, ByVal lingua As String, ByVal ID As String, Optional ByVal IDDefault As String = "", Optional ByVal arg() As String = Nothing, Optional ByRef trovato As Boolean = False) As String
        trovato = False
        If MenuDb Is Nothing Then
            Return ""
        End If
        If MenuDb.Tables(tableName) Is Nothing Then
            Return ""
        End If
        ' The ID is placed inside single quotes in a DataTable.Select filter expression.
        Dim righe() As DataRow = MenuDb.Tables(tableName).Select("ID = '" & ID & "'")
        If righe.Length > 0 Then
            trovato = True
            Dim testo As String = StringModule.StringaNonNull(righe(0).Item(lingua))
            If arg Is Nothing Then
                Return testo
            Else
                Return CommonModuleAC.DatoCondito(testo, arg).Replace("''", "'")
            End If
        Else
            If IDDefault <> "" Then
                Dim righedefault() As DataRow = MenuDb.Tables(tableName).Select("ID = '" & IDDefault & "'")
                If righedefault.Length > 0 Then
                    trovato = True
                    Dim testodefault As String = StringModule.StringaNonNull(righedefault(0).Item(lingua))
                    If arg Is Nothing Then
                        Return testodefault
                    Else
                        Return CommonModuleAC.DatoCondito(testodefault, arg).Replace("''", "'")
                    End If
                Else
                    Return ""
                End If
            Else
                Return ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Same lookup as GetMenuItem with no fallback ID; the found flag is discarded because a
    ''' literal is passed for the ByRef argument, and newline escapes in the text become
    ''' Environment.NewLine.
    ''' </summary>
    Public Function VoceDiDatabaseMenu(db As DataSet, ByVal TABELLA As String, ByVal VOCE As String, ByVal LinguaSel As String, Optional ByVal arg() As String = Nothing) As String
        Return StringModule.ReplaceNewLineEscapeWithEnvironmentNewLine(GetMenuItem(db, TABELLA, LinguaSel, VOCE, "", arg, False))
    End Function

    ''' <summary>
    ''' Chooses, among files in the same folder sharing the base name of FullFileName, the most
    ''' recently written one with extension .WDB or .CDB (case-insensitive) and returns its full
    ''' path. With manageDisplayInXMLFormat set, a .WDBX file written at the same time or later
    ''' replaces that choice. FullFileName itself comes back when the folder does not exist or no
    ''' file qualifies, and an empty input gives an empty result.
    ''' </summary>
    Public Function GetLastVersionDb(ByVal FullFileName As String, ByVal manageDisplayInXMLFormat As Boolean) As String
        'RESTITUISCE IL NOME COMPLETO, DRIVE DI INSTALLAZIONE, PATH E NOME DEL FILE DA APRIRE
        'INCLUSA ESTENSIONE
        If FullFileName = "" Then
            Return ""
        Else
            Dim Directory As String
            Directory = IO.Path.GetDirectoryName(FullFileName)
            Dim filename = IO.Path.GetFileName(FullFileName)
            GetLastVersionDb = FullFileName

            Dim MyDirectoryInfo As New DirectoryInfo(Directory)
            If MyDirectoryInfo.Exists = True Then
                Dim filelist() As IO.FileInfo
                Dim fileItem As IO.FileInfo
                Dim DataLavoro As Date
                ' Starting point earlier than ordinary file times, so any qualifying file written
                ' after it becomes the first candidate.
                DataLavoro = New DateTime(1601, 1, 1)
                ' The base.* pattern matches every extension; the loops below filter them.
                ' Example: for C:\d\car.wdb with car.WDB older and car.CDB newer, car.CDB is
                ' returned.
                filelist = MyDirectoryInfo.GetFiles(IO.Path.GetFileNameWithoutExtension(FullFileName) & ".*")

                For Each fileItem In filelist
                    If IO.Path.GetExtension(fileItem.Name).ToUpper = ".WDB" _
                    Or IO.Path.GetExtension(fileItem.Name).ToUpper = ".CDB" Then
                        Dim DataUltimaModifica As Date
                        DataUltimaModifica = File.GetLastWriteTime(Directory & "\" & fileItem.Name)
                        If DataUltimaModifica > DataLavoro Then
                            DataLavoro = DataUltimaModifica
                            GetLastVersionDb = fileItem.FullName
                        End If
                    End If
                Next

                If manageDisplayInXMLFormat = True Then
                    For Each fileItem In filelist
                        If IO.Path.GetExtension(fileItem.Name).ToUpper = ".WDBX" Then
                            Dim DataUltimaModifica As Date
                            DataUltimaModifica = File.GetLastWriteTime(Directory & "\" & fileItem.Name)
                            ' Uses >= rather than >, so on equal timestamps the XML file is
                            ' preferred over the binary one.
                            If DataUltimaModifica >= DataLavoro Then
                                DataLavoro = DataUltimaModifica
                                GetLastVersionDb = fileItem.FullName
                            End If
                        End If
                    Next
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The answer comes entirely from CommonModuleAC.CheckDev.
    ''' </summary>
    Public Function ACustomReferenceChannelCanBeSetForCurveOrMapWithSharedAxisWithoutReferenceChannel() As Boolean
        Return CommonModuleAC.CheckDev()
    End Function
    ''' <summary>
    ''' Calibration-edit record with four text fields declared as fixed 256-character arrays for
    ''' marshalling, converted to and from a flat buffer of StructureSize bytes by ToByteArray and
    ''' FromByteArray. Both methods walk the fields in the same order, which differs from the
    ''' declaration order, so a field added or removed must be handled in ToByteArray, FromByteArray
    ''' and StructureSize alike.
    ''' </summary>
    Public Structure PassaggioDatiEditazioneCalibrazione
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public FullDeviceNameWithMultiIDAndElf() As Char
        Dim CalibrationCategory As Integer
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public CalibrationDescriptor() As Char
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public CalibrationExtensionWithoutStartingDot() As Char
        Dim AbsoluteNotFilteredMemoryMapCalibration1BasedIndex As Integer
        Dim CalibrationStartAddress As ULong
        Dim CalibrationSize As Integer
        Dim DD_ByteUpdateDelay As Integer
        Dim DD_PageSize As Integer
        Dim ChangedMemoryAreaStartAddress As ULong
        Dim ChangedMemoryAreaSize As Integer
        Dim ECTModifierClientID As Integer
        <VBFixedString(256), System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256)> Public ECTObjectGUID() As Char
        Dim StartTick As Long
        Dim Index As Integer

        ''' <summary>
        ''' Serialises into a buffer of StructureSize bytes using the running offset t. Each text
        ''' field is cut or space-padded to 256 characters and encoded as UTF-8 into its 256-byte
        ''' slot, one byte per character for single-byte text; numbers are written with BitConverter
        ''' in the machine's byte order, each advancing t by its Len size. Offsets: device name 0,
        ''' category 256, descriptor 260, extension 516, index 772, start address 776, size 784,
        ''' delay 788, page size 792, changed address 796, changed size 804, GUID 808, client ID
        ''' 1064, StartTick 1068, Index 1076.
        ''' </summary>
        Public Function ToByteArray() As Byte()
            Dim arione(StructureSize() - 1) As Byte
            Dim t As Integer = 0
            Dim arraput() As Byte
            ReDim arraput(255)
            '''''''''''''''''
            '''''''''''''''''
            Dim Stringa As String
            ' New String on a Nothing array gives an empty string, so an unset field is written as
            ' 256 spaces.
            Stringa = New String(Me.FullDeviceNameWithMultiIDAndElf)
            If Stringa.Length > 256 Then
                Stringa = Stringa.Substring(0, 256)
            End If
            Stringa = Stringa.PadRight(256)
            Encoding.UTF8.GetBytes(Stringa).CopyTo(arione, t)
            t += 256
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.CalibrationCategory) - 1)
            BitConverter.GetBytes(Me.CalibrationCategory).CopyTo(arione, t)
            t += Len(Me.CalibrationCategory)
            '''''''''''''''''
            '''''''''''''''''
            ReDim arraput(255)
            '''''''''''''''''
            '''''''''''''''''
            Stringa = New String(Me.CalibrationDescriptor)
            If Stringa.Length > 256 Then
                Stringa = Stringa.Substring(0, 256)
            End If
            Stringa = Stringa.PadRight(256)
            Encoding.UTF8.GetBytes(Stringa).CopyTo(arione, t)
            t += 256
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(255)
            '''''''''''''''''
            '''''''''''''''''
            Stringa = New String(Me.CalibrationExtensionWithoutStartingDot)
            If Stringa.Length > 256 Then
                Stringa = Stringa.Substring(0, 256)
            End If
            Stringa = Stringa.PadRight(256)
            Encoding.UTF8.GetBytes(Stringa).CopyTo(arione, t)
            t += 256
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex) - 1)
            BitConverter.GetBytes(Me.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex).CopyTo(arione, t)
            t += Len(Me.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.CalibrationStartAddress) - 1)
            BitConverter.GetBytes(Me.CalibrationStartAddress).CopyTo(arione, t)
            t += Len(Me.CalibrationStartAddress)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.CalibrationSize) - 1)
            BitConverter.GetBytes(Me.CalibrationSize).CopyTo(arione, t)
            t += Len(Me.CalibrationSize)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.DD_ByteUpdateDelay) - 1)
            BitConverter.GetBytes(Me.DD_ByteUpdateDelay).CopyTo(arione, t)
            t += Len(Me.DD_ByteUpdateDelay)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.DD_PageSize) - 1)
            BitConverter.GetBytes(Me.DD_PageSize).CopyTo(arione, t)
            t += Len(Me.DD_PageSize)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.ChangedMemoryAreaStartAddress) - 1)
            BitConverter.GetBytes(Me.ChangedMemoryAreaStartAddress).CopyTo(arione, t)
            t += Len(Me.ChangedMemoryAreaStartAddress)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.ChangedMemoryAreaSize) - 1)
            BitConverter.GetBytes(Me.ChangedMemoryAreaSize).CopyTo(arione, t)
            t += Len(Me.ChangedMemoryAreaSize)
            '''''''''''''''''''''''''''''''''
            ReDim arraput(255)
            '''''''''''''''''
            '''''''''''''''''
            Stringa = New String(Me.ECTObjectGUID)
            ' ECTObjectGUID is written at offset 808, before ECTModifierClientID at 1064, although
            ' it is declared after it; FromByteArray reads in the same order.
            If Stringa.Length > 256 Then
                Stringa = Stringa.Substring(0, 256)
            End If
            Stringa = Stringa.PadRight(256)
            Encoding.UTF8.GetBytes(Stringa).CopyTo(arione, t)
            t += 256
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.ECTModifierClientID) - 1)
            BitConverter.GetBytes(Me.ECTModifierClientID).CopyTo(arione, t)
            t += Len(Me.ECTModifierClientID)
            ''''''''''''''''''''''''''''''''''
            ReDim arraput(Len(Me.StartTick) - 1)
            BitConverter.GetBytes(Me.StartTick).CopyTo(arione, t)
            t += Len(Me.StartTick)
            ReDim arraput(Len(Me.Index) - 1)
            BitConverter.GetBytes(Me.Index).CopyTo(arione, t)
            t += Len(Me.Index)
            ''''''''''''''''''''''''''''''''''
            ToByteArray = arione
        End Function

        ''' <summary>
        ''' Fills the fields from a buffer laid out by ToByteArray; a buffer whose length differs
        ''' from StructureSize leaves the structure unchanged. Text slots are decoded from 256 bytes
        ''' each and keep their padding spaces, which is why UguaglianzaDatiEditazioneCalibrazione
        ''' trims before comparing.
        ''' </summary>
        Public Sub FromByteArray(arione() As Byte)
            Dim t As Integer = 0
            If arione.Length <> StructureSize() Then Exit Sub
            '''''''''''''''''
            Me.FullDeviceNameWithMultiIDAndElf = Encoding.UTF8.GetString(arione, t, 256)
            t += 256
            ''''''''''''''''''''''''''''''''''
            Me.CalibrationCategory = BitConverter.ToInt32(arione, t)
            t += Len(Me.CalibrationCategory)
            '''''''''''''''''
            Me.CalibrationDescriptor = Encoding.UTF8.GetString(arione, t, 256)
            t += 256
            '''''''''''''''''
            Me.CalibrationExtensionWithoutStartingDot = Encoding.UTF8.GetString(arione, t, 256)
            t += 256
            ''''''''''''''''''''''''''''''''''
            Me.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = BitConverter.ToInt32(arione, t)
            t += Len(Me.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex)
            ''''''''''''''''''''''''''''''''''
            Me.CalibrationStartAddress = BitConverter.ToUInt64(arione, t)
            t += Len(Me.CalibrationStartAddress)
            ''''''''''''''''''''''''''''''''''
            Me.CalibrationSize = BitConverter.ToInt32(arione, t)
            t += Len(Me.CalibrationSize)
            ''''''''''''''''''''''''''''''''''
            Me.DD_ByteUpdateDelay = BitConverter.ToInt32(arione, t)
            t += Len(Me.DD_ByteUpdateDelay)
            ''''''''''''''''''''''''''''''''''
            Me.DD_PageSize = BitConverter.ToInt32(arione, t)
            t += Len(Me.DD_PageSize)
            ''''''''''''''''''''''''''''''''''
            Me.ChangedMemoryAreaStartAddress = BitConverter.ToUInt32(arione, t)
            t += Len(Me.ChangedMemoryAreaStartAddress)
            ''''''''''''''''''''''''''''''''''
            Me.ChangedMemoryAreaSize = BitConverter.ToInt32(arione, t)
            t += Len(Me.ChangedMemoryAreaSize)
            '''''''''''''''''
            Me.ECTObjectGUID = Encoding.UTF8.GetString(arione, t, 256)
            t += 256
            ''''''''''''''''''''''''''''''''''
            Me.ECTModifierClientID = BitConverter.ToInt32(arione, t)
            t += Len(Me.ECTModifierClientID)
            ''''''''''''''''''''''''''''''''''
            Me.StartTick = BitConverter.ToInt64(arione, t)
            t += Len(Me.StartTick)
            ''''''''''''''''''''''''''''''''''
            Me.Index = BitConverter.ToInt32(arione, t)
            t += Len(Me.Index)
            ''''''''''''''''''''''''''''''''''
        End Sub
        ''' <summary>
        ''' Total buffer size from Len of each numeric field: four text slots of 256 bytes, eight
        ''' 4-byte Integers, two 8-byte ULongs and one 8-byte Long, i.e. 1024 + 32 + 16 + 8 = 1080.
        ''' </summary>
        Public Function StructureSize() As Integer
            StructureSize = 256 + Len(CalibrationCategory) + 256 + 256 + Len(AbsoluteNotFilteredMemoryMapCalibration1BasedIndex) +
                    Len(CalibrationStartAddress) + Len(CalibrationSize) + Len(DD_ByteUpdateDelay) + Len(DD_PageSize) +
                    Len(ChangedMemoryAreaStartAddress) + Len(ChangedMemoryAreaSize) + 256 + Len(ECTModifierClientID) +
                    Len(StartTick) + Len(Index)
        End Function
        ''' <summary>
        ''' Text fields become empty and numbers zero, except DD_PageSize, which starts at 1.
        ''' </summary>
        Public Sub Initialize()
            Me.FullDeviceNameWithMultiIDAndElf = ""
            Me.CalibrationCategory = 0
            Me.CalibrationDescriptor = ""
            Me.CalibrationExtensionWithoutStartingDot = ""
            Me.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = 0
            Me.CalibrationStartAddress = 0
            Me.CalibrationSize = 0
            Me.DD_ByteUpdateDelay = 0
            Me.DD_PageSize = 1
            Me.ChangedMemoryAreaStartAddress = 0
            Me.ChangedMemoryAreaSize = 0
            Me.ECTObjectGUID = ""
            Me.ECTModifierClientID = 0
            Me.StartTick = 0
            Me.Index = 0
        End Sub
    End Structure

    ''' <summary>
    ''' Treats two records as the same calibration when device name and extension match after
    ''' trimming and category and index are equal; descriptor, addresses, sizes, GUID and the other
    ''' fields are not compared.
    ''' </summary>
    Public Function UguaglianzaDatiEditazioneCalibrazione(ByVal dati1 As PassaggioDatiEditazioneCalibrazione, ByVal dati2 As PassaggioDatiEditazioneCalibrazione) As Boolean
        If New String(dati1.FullDeviceNameWithMultiIDAndElf).Trim = New String(dati2.FullDeviceNameWithMultiIDAndElf).Trim _
            And dati1.CalibrationCategory = dati2.CalibrationCategory _
            And New String(dati1.CalibrationExtensionWithoutStartingDot).Trim = New String(dati2.CalibrationExtensionWithoutStartingDot).Trim _
            And dati1.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = dati2.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex Then
            Return True
        End If
        Return False
    End Function
    Public Structure GRUPPO_TIPO
        Dim nome() As String
        Dim numero_oggetti As Integer
        Dim GroupISVisible As Boolean
        Dim ID_Db As String
        Dim NodeTag As Integer
        Dim ChildrenIndexes As List(Of Integer)
        Dim Notes As String

        ''' <summary>
        ''' Prepares a new group: nome gets 11 empty entries (indexes 0 to 10), and ID, notes and
        ''' the child list start empty.
        ''' </summary>
        Public Sub Initialize()
            ID_Db = ""
            ReDim Me.nome(10)
            For ii = 0 To Me.nome.Length - 1
                If Me.nome(ii) Is Nothing Then
                    Me.nome(ii) = ""
                End If
            Next
            ChildrenIndexes = New List(Of Integer)
            Notes = ""
        End Sub

        ''' <summary>
        ''' Replaces Nothing strings with empty ones; nome must already be allocated, as Initialize
        ''' does, and ChildrenIndexes is left as it is.
        ''' </summary>
        Public Sub FixNothing()
            If Me.ID_Db Is Nothing Then
                Me.ID_Db = ""
            End If
            For ii = 0 To Me.nome.Length - 1
                If Me.nome(ii) Is Nothing Then
                    Me.nome(ii) = ""
                End If
            Next

            If Me.Notes Is Nothing Then
                Me.Notes = ""
            End If
        End Sub

    End Structure
    Public Structure SituazioneArrayCalibrazioneType
        Dim Currow As Integer
        Dim CurCol As Integer

        Dim Selezionati As List(Of GridBPsIndexes)
    End Structure

    ''' <summary>
    ''' Full path of ConversionFormulas.XML in the common directory.
    ''' </summary>
    Public Function Nome_File_Memorizzazione_ConversionFormulas() As String
        Nome_File_Memorizzazione_ConversionFormulas = Folders.Directory_Common_ECT() & "\ConversionFormulas.XML"
    End Function
    ''' <summary>
    ''' Works out the engineering range of a formula over the raw range of NByteSingleValue bytes.
    ''' Each {name} placeholder is replaced by the Value of that entry in ListaVariabiliFormule, as
    ''' built by RicavaVariabiliFormule; a missing dictionary or unknown name returns False with the
    ''' outputs untouched. #B is then replaced by 0 and by MathModule.MAXINTERO(NByteSingleValue),
    ''' both versions are evaluated, and the lower result becomes MinEdit and the higher maxedit.
    ''' Example: "{K}*#B" with K = 2 gives 0 and 2·M for maximum M.
    ''' </summary>
    Public Function GetFormulaScaling(formula As String, ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), NByteSingleValue As Integer, ByRef MinEdit As Double, ByRef maxedit As Double, ByRef scaling As ScaleConverter) As Boolean
        Dim cont As Integer
        Dim con As Integer
        Dim formula1 As String
        Dim formula2 As String
        Dim ciccio As String
        Dim minimo As Double
        Dim massimo As Double
        Dim giuseppe As Object
        Dim Variabili_in_formule As List(Of String)

        cont = 0
        con = 0
        ' Loops while an opening brace has a closing brace after it; each pass replaces every
        ' occurrence of one placeholder, so the loop ends when none remain.
        Do While InStr(formula, "{", CompareMethod.Binary) > 0 And InStr(formula, "}", CompareMethod.Binary) > InStr(formula, "{", CompareMethod.Binary)
            Dim NomeVariabileECT As String = ""
            StringModule.EstrapolaStringaFraDelimitatori(1, formula, "{", "}", NomeVariabileECT, cont, con, StringComparison.Ordinal)
            If ListaVariabiliFormule IsNot Nothing Then
                If ListaVariabiliFormule.ContainsKey(NomeVariabileECT) Then
                    formula = Replace(formula, "{" & NomeVariabileECT & "}", ListaVariabiliFormule.Item(NomeVariabileECT).Value)
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Loop
        minimo = 0
        massimo = 0
        Dim B As ULong = MathModule.MAXINTERO(NByteSingleValue)
        Dim min As Double
        Dim max As Double
        min = 0
        max = B
        'devo risolvere una eventuale formula condizionale ed ottengo una formula matematica pura
        ciccio = Replace(formula, "#B", CStr(min).Trim)
        formula1 = formula
        formula2 = Replace(formula, "#B", CStr(max).Trim)
        Variabili_in_formule = New List(Of String)
        giuseppe = EvaluatorTest.Eval(ciccio, Variabili_in_formule)
        Try
            ' Val turns the evaluator result into a number; an exception here is ignored and the
            ' value stays 0.
            minimo = Val(giuseppe)
        Catch
        End Try
        Variabili_in_formule = New List(Of String)
        giuseppe = EvaluatorTest.Eval(formula2, Variabili_in_formule)
        Try
            massimo = Val(giuseppe)
        Catch
        End Try

        ' Ordering after evaluation covers decreasing formulas, e.g. "100-#B" gives 100 at 0 and a
        ' smaller value at the maximum.
        If massimo < minimo Then
            MathModule.Swap(massimo, minimo)
        End If
        maxedit = massimo
        MinEdit = minimo
        ' The first two arguments are a gain of (massimo − minimo)/255 and an offset of minimo;
        ' for a range of 0 to 510 that is 2 and 0, whatever NByteSingleValue was.
        scaling = New ScaleConverter((massimo - minimo) / 255, minimo, 0, 1, 1, 0, 1, 0, 0, 0, 0)
        Return True
    End Function
    ''' <summary>
    ''' Builds a fresh dictionary of the variables referenced by formulas in table
    ''' CalibrationFormulas, restricted to CalibrationTypeID when it is not empty. For each {name}
    ''' not yet collected, CalibrationValues is searched for a row with that FactoryName and the
    ''' same CalibrationTypeID; only a unique match is added, and names with zero or several matches
    ''' are skipped. Without a CalibrationFormulas table the result is empty.
    ''' </summary>
    Public Sub RicavaVariabiliFormule(DeviceDataSet As DataSet, ByRef ListaVariabiliFormule As Dictionary(Of String, CalibrationValueStructureAndContent), CalibrationTypeID As String)
        ListaVariabiliFormule = New Dictionary(Of String, CalibrationValueStructureAndContent)
        If DeviceDataSet.Tables.Contains("CalibrationFormulas") Then
            Dim SELEZIONEFORMULELEGATE As String = ""
            If CalibrationTypeID <> "" Then
                SELEZIONEFORMULELEGATE = "(CalibrationTypeID = '" & CalibrationTypeID & "')"
            End If
            Dim RigheFormule() As DataRow = DeviceDataSet.Tables("CalibrationFormulas").Select(SELEZIONEFORMULELEGATE)
            For Each RigaFormula As DataRow In RigheFormule
                Dim Formula As String = StringModule.StringaNonNull(RigaFormula("Formula"))
                Dim cont As Integer = 0
                Dim con As Integer = 0
                Do While InStr(Formula, "{") > 0 And InStr(Formula, "}") > InStr(Formula, "{")
                    Dim NomeVariabileECT As String = ""
                    StringModule.EstrapolaStringaFraDelimitatori(1, Formula, "{", "}", NomeVariabileECT, cont, con, StringComparison.Ordinal)
                    If ListaVariabiliFormule.ContainsKey(NomeVariabileECT) = False Then
                        ' The type condition is applied here even when CalibrationTypeID is empty
                        ' and the formula query above ran without a filter.
                        Dim SelectString As String = "(CalibrationTypeID='" & CalibrationTypeID & "') AND (FactoryName='" & NomeVariabileECT & "')"
                        Dim RigheVariabile() As DataRow = DeviceDataSet.Tables("CalibrationValues").Select(SelectString)
                        If RigheVariabile.Length = 1 Then
                            Dim NuovoValoreCalibrazione As New CalibrationValueStructureAndContent
                            ' The stored row is a detached copy: NewRow is never added to the
                            ' table and the item values are cloned, so changes to it do not touch
                            ' CalibrationValues.
                            Dim NuovaRigaCalibrazione As DataRow = DeviceDataSet.Tables("CalibrationValues").NewRow
                            NuovaRigaCalibrazione.ItemArray = CType(RigheVariabile(0).ItemArray.Clone, Object())
                            NuovoValoreCalibrazione.Valuerow = NuovaRigaCalibrazione
                            ListaVariabiliFormule.Add(NomeVariabileECT, NuovoValoreCalibrazione)
                        End If
                    End If
                    ' Removing the placeholder, whether or not it was found, shortens the formula
                    ' each pass so the loop terminates.
                    Formula = Replace(Formula, "{" & NomeVariabileECT & "}", "")
                Loop
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the stored field unless it is empty, in which case the fixed default "*133" is
    ''' returned.
    ''' </summary>
    Public Function GetMapDcpOrLegacyDefault(MapDcpFieldContentFromDb As String) As String
        If MapDcpFieldContentFromDb <> "" Then
            Return MapDcpFieldContentFromDb
        Else
            Return "*133"
        End If
    End Function

    ''' <summary>
    ''' Largest unsigned value of n bytes, 256^n − 1: 1 byte gives 255, 2 give 65535, 4 give
    ''' 4294967295. When the result does not fit a Long (n of 8 or more) CLng throws and the 4-byte
    ''' maximum is returned instead.
    ''' </summary>
    Public Function MAXBYTEWORD(BytesSingolaVar As Byte) As Long
        Try
            Return CLng(256 ^ BytesSingolaVar - 1)
        Catch ex As Exception
            Return 4294967295L
        End Try
    End Function

    ''' <summary>
    ''' True for a non-negative numeric string holding a whole number: "12" passes, "-1" fails, and
    ''' "2.5" fails because CLng rounds it to 2. Non-numeric text fails.
    ''' </summary>
    Public Function IsLegalTs(riferimento As String) As Boolean
        If IsNumeric(riferimento) AndAlso Val(riferimento) >= 0 Then
            Return Val(riferimento) = CLng(riferimento)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds a default display format of '#' characters ending in one '0'. For ELFVarType 3 with
    ''' conversion type 0, 4- and 8-byte values get six decimals and other sizes just "0". Otherwise
    ''' the total length depends on the conversion type: signed codes (see IsSigned) and 0 use
    ''' 2·NByte+1, 512 and 1280 use 2·NByte+2, 768 uses 10·NByte and 1024 uses NByte; other codes
    ''' return "0". Example: NByte 2 with type 0 gives "####0".
    ''' </summary>
    Public Function DeterminaFormatDefault(ELFVarType As Byte, CustomConversionANDType As Integer, NByte As Integer) As String
        Dim zeri As String
        zeri = "0"
        If ELFVarType = 3 And CustomConversionANDType = 0 Then
            Select Case NByte
                Case Is = 4
                    Return "#0.000000"
                Case Is = 8
                    Return "#0.000000"
                Case Else
                    Return zeri
            End Select
        End If
        Dim lunghezza As Integer
        If IsSigned(CustomConversionANDType) = True Then
            lunghezza = NByte * 2 + 1
        Else
            Select Case CustomConversionANDType
                Case 0
                    lunghezza = NByte * 2 + 1
                Case 512, 1280 'meno 1 byte senno non ci sta
                    lunghezza = NByte * 2 + 2
                Case 768
                    lunghezza = NByte * 10
                Case 1024 'esadecimale
                    lunghezza = NByte
                Case Else
                    Return zeri
            End Select
        End If
        ' PadLeft with a length of 1 or less returns "0" unchanged, e.g. type 1024 with NByte 1.
        Return zeri.PadLeft(lunghezza, "#"c)
    End Function
    ''' <summary>
    ''' Same idea keyed on variable type: ELFVartype 3 gives six-decimal formats for 4 and 8 bytes,
    ''' types 6 and 50 use NByte characters and the rest 2·NByte+1; NByte 4 with type 6 gives
    ''' "###0".
    ''' </summary>
    Public Function DeterminaFormatDefaultVarCalibrazione(TipoVAriabile As Integer, ELFVartype As Byte, NByte As Integer) As String
        Dim zeri As String
        zeri = "0"
        If ELFVartype = 3 Then
            Select Case NByte
                Case Is = 4
                    Return "#0.000000"
                Case Is = 8
                    Return "#0.000000"
                Case Else
                    Return zeri
            End Select
        End If

        Dim lunghezza As Integer
        Select Case TipoVAriabile
            Case 6, 50 'meno 1 byte senno non ci sta
                lunghezza = NByte
            Case Else
                lunghezza = NByte * 2 + 1
        End Select
        Return zeri.PadLeft(lunghezza, "#"c)
    End Function

    ''' <summary>
    ''' Converts a possibly negative raw value into the unsigned value stored in memory: for signed
    ''' data a negative input has the full range added, then the result is clamped to
    ''' 0..ULong.MaxValue. With a range of 256, −1 becomes 255 and −128 becomes 128; −300 becomes
    ''' −44 and is clamped to 0. Unsigned negatives also clamp to 0.
    ''' </summary>
    Public Function ForcePositiveAbsolute(signedbin As Double, maxbinassoluto As ULong, signed As Boolean) As ULong
        If signed = True AndAlso signedbin < 0 Then
            signedbin = signedbin + maxbinassoluto
        End If
        If signedbin < 0 Then
            signedbin = 0
        ElseIf signedbin > ULong.MaxValue Then
            signedbin = ULong.MaxValue
        End If
        ForcePositiveAbsolute = CULng(signedbin)
    End Function

    ''' <summary>
    ''' Range 256^bytes for 1, 2 or 4 bytes; any other size returns 0.
    ''' </summary>
    Public Function ForcePositive(signedbin As Double, bytes As Integer, signed As Boolean) As ULong
        Select Case bytes
            Case 1, 2, 4
                Return ForcePositiveAbsolute(signedbin, CULng(256 ^ bytes), signed)
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' Reads an unsigned raw value as two's complement when Signed: for one byte, values above 127
    ''' lose 256, so 200 becomes −56 while 127 stays.
    ''' </summary>
    Public Function Segnato(unsignedbin As Double, nbyte As Integer, Signed As Boolean) As Double
        Dim risultato As Double = unsignedbin
        If Signed AndAlso risultato > 256 ^ nbyte / 2 - 1 Then
            risultato = risultato - 256 ^ nbyte
        End If
        Return risultato
    End Function

    ''' <summary>
    ''' Returns BASE^esponente for exponents 1 to 8. An exponent of 0 is treated as 1, and exponents
    ''' above 8 or a result that overflows Long return BASE itself; SafePot(10, 0) = 10 and
    ''' SafePot(10, 3) = 1000.
    ''' </summary>
    Public Function SafePot(BASE As Short, esponente As Short) As Long
        If esponente = 0 Then
            esponente = 1
        End If
        If esponente <= 8 Then
            Try
                Return CLng(CLng(BASE) ^ CLng(esponente))
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint("catch")
                Return BASE
            End Try
        Else
            Return BASE
        End If
    End Function

    ''' <summary>
    ''' Long counterpart of Segnato for up to 4 bytes: with Signed, values above the positive
    ''' maximum wrap down, so for 2 bytes 65535 becomes −1 and 32767 stays. Larger sizes are
    ''' returned as given.
    ''' </summary>
    Public Function SegnaBinario(valore As Long, Nbyte As Integer, Signed As Boolean) As Long
        If Nbyte > 4 Then
            Return valore
        End If
        If Signed Then
            Dim minimo As Long = -CLng(256 ^ Nbyte / 2)
            Dim massimo As Long = -minimo - 1
            If valore > massimo Then
                valore = valore - CLng(256 ^ Nbyte)
            End If
        End If
        Return valore
    End Function

    ''' <summary>
    ''' Same conversion taking size and sign from the descriptor object.
    ''' </summary>
    Public Function SegnaBinario(valore As Long, oggetto As OggettoDescrittoreClass) As Long
        If oggetto.BytesSingolaVar > 4 Then
            Return valore
        End If
        If oggetto.Signed Then
            Dim minimo As Long = -CLng(256 ^ oggetto.BytesSingolaVar / 2)
            Dim massimo As Long = -minimo - 1
            If valore > massimo Then
                valore = valore - CLng(256 ^ oggetto.BytesSingolaVar)
            End If
        End If
        Return valore
    End Function

    ''' <summary>
    ''' True for codes 255, 256 and 257, the only integers within 1 of 256.
    ''' </summary>
    Public Function IsSigned(ConversionANDType As Integer) As Boolean
        Return Math.Abs(ConversionANDType - 256) <= 1
    End Function

    ''' <summary>
    ''' Type code 3 marks floating-point data, the same value the format helpers test directly.
    ''' </summary>
    Public Function IsFloat(ELVENOVarType As Byte) As Boolean
        Return ELVENOVarType = 3
    End Function

    ''' <summary>
    ''' Estimates the engineering min and max for float data of 4 or 8 bytes by converting a few
    ''' sample points and keeping the extremes of the finite results: the point where the binary
    ''' line crosses zero (−O2/G2) and its two neighbours, then the lower and upper limits of the
    ''' type. Results start inverted so the first finite sample sets both. Any other size yields 0
    ''' and 0.
    ''' </summary>
    Public Sub MinMaxIngCalcolato_float(Scaling As ScaleConverter, BytesIn As Integer, ByRef MinimoCalcolato As Double, ByRef MassimoCalcolato As Double)
        Dim trovatoPrima As Boolean
        trovatoPrima = False
        Dim valoretemp As Double
        Dim vv As Double
        Dim mindimensione As Double
        Dim maxdimensione As Double
        Select Case BytesIn
            Case Is = 4
                mindimensione = -3.4028234663852886E+38
                maxdimensione = 3.4028234663852886E+38
                MinimoCalcolato = 3.4028234663852886E+38
                MassimoCalcolato = -3.4028234663852886E+38
            Case Is = 8
                mindimensione = Double.MinValue
                maxdimensione = Double.MaxValue
                MinimoCalcolato = Double.MaxValue
                MassimoCalcolato = Double.MinValue
            Case Else
                mindimensione = 0
                maxdimensione = 0
                MinimoCalcolato = 0
                MassimoCalcolato = 0
        End Select
        If Scaling.G2 <> 0 Then
            'punto piu a sinistra retta binariovalore
            Try
                ' The zero crossing is rounded to a whole value; G2 = 2 and O2 = −10 give 5, and
                ' 4, 5 and 6 are sampled when inside the type's limits.
                vv = CLng(-Scaling.O2 / Scaling.G2)
                If vv >= mindimensione And vv <= maxdimensione Then
                    'ora provo a vedere se il valore sta nell'intervallo degli assi ingegneristici
                    Select Case BytesIn
                        Case Is = 4
                            valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(vv))
                        Case Is = 8
                            valoretemp = Scaling.IngOrigToScaledIng_X_Double(vv)
                    End Select
                    If Double.IsInfinity(valoretemp) = False Then
                        If valoretemp < MinimoCalcolato Then
                            MinimoCalcolato = valoretemp
                        End If
                        If valoretemp > MassimoCalcolato Then
                            MassimoCalcolato = valoretemp
                        End If
                        trovatoPrima = True
                    End If
                    If vv - 1 >= mindimensione Then
                        Select Case BytesIn
                            Case Is = 4
                                valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(vv - 1))
                            Case Is = 8
                                valoretemp = Scaling.IngOrigToScaledIng_X_Double(vv - 1)
                        End Select
                        If Double.IsInfinity(valoretemp) = False Then
                            If valoretemp < MinimoCalcolato Then
                                MinimoCalcolato = valoretemp
                            End If
                            If valoretemp > MassimoCalcolato Then
                                MassimoCalcolato = valoretemp
                            End If
                            trovatoPrima = True
                        End If
                    End If
                    If vv + 1 <= maxdimensione Then
                        Select Case BytesIn
                            Case Is = 4
                                valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(vv + 1))
                            Case Is = 8
                                valoretemp = Scaling.IngOrigToScaledIng_X_Double(vv + 1)
                        End Select
                        If Double.IsInfinity(valoretemp) = False Then
                            If valoretemp < MinimoCalcolato Then
                                MinimoCalcolato = valoretemp
                            End If
                            If valoretemp > MassimoCalcolato Then
                                MassimoCalcolato = valoretemp
                            End If
                            trovatoPrima = True
                        End If
                    End If
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            End Try
        End If
        'punto piu a sinistra asseingegneristico
        Select Case BytesIn
            Case Is = 4
                valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(mindimensione))
            Case Is = 8
                valoretemp = Scaling.IngOrigToScaledIng_X_Double(mindimensione)
        End Select
        ' If the lower limit converts to infinity the next value up is tried; if that is infinite
        ' too, a negative infinity pins the minimum at the type's lower limit and a positive one
        ' pins the maximum at the upper limit.
        If Double.IsInfinity(valoretemp) = False Then
            If valoretemp < MinimoCalcolato Then
                MinimoCalcolato = valoretemp
            End If
            If valoretemp > MassimoCalcolato Then
                MassimoCalcolato = valoretemp
            End If
            trovatoPrima = True
        Else
            'devo vedere se mindimensione comunque è dentro il dominio della funzione di conversione
            Select Case BytesIn
                Case Is = 4
                    valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(mindimensione + 1))
                Case Is = 8
                    valoretemp = Scaling.IngOrigToScaledIng_X_Double(mindimensione + 1)
            End Select
            If Double.IsInfinity(valoretemp) = False Then
                If valoretemp < MinimoCalcolato Then
                    MinimoCalcolato = valoretemp
                End If
                If valoretemp > MassimoCalcolato Then
                    MassimoCalcolato = valoretemp
                End If
                trovatoPrima = True
            Else
                If valoretemp < mindimensione Then
                    MinimoCalcolato = mindimensione
                End If
                If valoretemp > mindimensione Then
                    MassimoCalcolato = maxdimensione
                End If
                trovatoPrima = True
            End If
        End If
        'punto simmetrico a destra asseingegneristico
        Try
            Select Case BytesIn
                Case Is = 4
                    valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(maxdimensione))
                Case Is = 8
                    valoretemp = Scaling.IngOrigToScaledIng_X_Double(maxdimensione)
            End Select
            ' Same treatment for the upper limit, stepping one value down; an exception at this
            ' stage resets both results to 0.
            If Double.IsInfinity(valoretemp) = False Then
                If valoretemp < MinimoCalcolato Then
                    MinimoCalcolato = valoretemp
                End If
                If valoretemp > MassimoCalcolato Then
                    MassimoCalcolato = valoretemp
                End If
                trovatoPrima = True
            Else
                Try
                    Select Case BytesIn
                        Case Is = 4
                            valoretemp = Scaling.IngOrigToScaledIng_X_Single(CSng(maxdimensione - 1))
                        Case Is = 8
                            valoretemp = Scaling.IngOrigToScaledIng_X_Double(maxdimensione - 1)
                    End Select
                    If Double.IsInfinity(valoretemp) = False Then
                        If valoretemp < MinimoCalcolato Then
                            MinimoCalcolato = valoretemp
                        End If
                        If valoretemp > MassimoCalcolato Then
                            MassimoCalcolato = valoretemp
                        End If
                        trovatoPrima = True
                    Else
                        If valoretemp < mindimensione Then
                            MinimoCalcolato = mindimensione
                        End If
                        If valoretemp > mindimensione Then
                            MassimoCalcolato = maxdimensione
                        End If
                        trovatoPrima = True
                    End If
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    trovatoPrima = False
                End Try
            End If
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            MinimoCalcolato = 0
            MassimoCalcolato = 0
            trovatoPrima = False
        End Try
        ' When no sample gave a usable value both outputs fall back to 0.
        If trovatoPrima = False Then
            'ARRENDEVOLISMO
            MinimoCalcolato = 0
            MassimoCalcolato = 0
        End If
    End Sub

    ''' <summary>
    ''' Computes the engineering range reachable by a raw value and, for 1-, 2- and 4-byte integers,
    ''' the raw unsigned values giving that min and max. Float data go to MinMaxIngCalcolato_float;
    ''' a scaling with G2 and O2 both 0 gives 0 and 0, as do sizes other than 1, 2, 4 or 8. The
    ''' integer path samples the same points as the float version, converting each through
    ''' ForcePositiveAbsolute and Bintoing_X_Absolute.
    ''' </summary>
    Public Sub MinMaxIngCalcolato(scaling As ScaleConverter, BytesIn As Integer, BitIn As Byte, Signed As Boolean, Floatvalue As Boolean,
                                  ByRef MinimoCalcolato As Double, ByRef MassimoCalcolato As Double,
                                  Optional ByRef ValoreBinarioCorrispondenteAlMinimoCalcolato As ULong = 0,
                                  Optional ByRef ValoreBinarioCorrispondenteAlMassimoCalcolato As ULong = 0)
        If Floatvalue = True Then
            MinMaxIngCalcolato_float(scaling, BytesIn, MinimoCalcolato, MassimoCalcolato)
            Exit Sub
        End If

        If scaling.G2 = 0 And scaling.O2 = 0 Then
            MinimoCalcolato = 0
            MassimoCalcolato = 0
            Exit Sub
        End If

        Dim mindimensione As Double
        Dim maxdimensione As Double
        Dim valoretemp As Double
        Dim trovatoPrima As Boolean
        If BytesIn = 8 Then
            'non faccio quelli che ho fatto in concetto di sopra perche raramente si visualizzano dati in doppidati
            If Signed = True Then
                MinimoCalcolato = -2 ^ 63
                MassimoCalcolato = 2 ^ 63
            Else
                MinimoCalcolato = 0
                MassimoCalcolato = (2 ^ 64) - 1
            End If
            ' For 8 bytes only the two ends of the signed or unsigned range are converted; a
            ' decreasing scaling makes the swap below necessary, and the raw binary outputs are
            ' left as passed.
            MinimoCalcolato = scaling.IngOrigToScaledIng_X_Double(MinimoCalcolato)
            MassimoCalcolato = scaling.IngOrigToScaledIng_X_Double(MassimoCalcolato)
            If MinimoCalcolato > MassimoCalcolato Then
                MathModule.Swap(MinimoCalcolato, MassimoCalcolato)
            End If
        ElseIf BytesIn = 1 Or BytesIn = 2 Or BytesIn = 4 Then
            trovatoPrima = False
            MinimoCalcolato = Double.MaxValue
            MassimoCalcolato = Double.MinValue
            Dim BIN_AS_ULONG As ULong
            ' BitIn > 0 narrows the domain to that many bits: a string of BitIn ones marked binary
            ' is converted through StringModule and incremented, so BitIn = 3 gives 8 values.
            ' Otherwise the domain is 256^BytesIn values.
            If BitIn > 0 Then
                Try
                    Dim s As String = ""
                    s = s.PadLeft(BitIn, "1"c) & "b"
                    BIN_AS_ULONG = Convert.ToUInt64(StringModule.ValEsa("0x" & StringModule.BIN_TO_ESA(s)) + 1)
                Catch ex As Exception
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    Exit Sub
                End Try
            Else
                Try
                    BIN_AS_ULONG = CULng(256 ^ BytesIn)
                Catch ex As Exception
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    Exit Sub
                End Try
            End If
            ' Signed domains are centred on zero: one byte gives −128..127, unsigned gives 0..255.
            If Signed = True Then
                mindimensione = -(BIN_AS_ULONG / 2)
            Else
                mindimensione = 0
            End If
            maxdimensione = CLng(mindimensione + BIN_AS_ULONG - 1)
            If scaling.G2 <> 0 Then
                'punto piu a sinistra retta binariovalore
                Try
                    Dim vv As Double
                    ' Same zero-crossing sampling as the float version; each sample is passed in
                    ' raw form through ForcePositiveAbsolute, so for one signed byte −128 is
                    ' passed as 128.
                    vv = CLng(-scaling.O2 / scaling.G2)
                    If vv >= mindimensione And vv <= maxdimensione Then
                        'ora provo a vedere se il valore sta nell'intervallo degli assi ingegneristici
                        valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(vv, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
                        If Double.IsInfinity(valoretemp) = False Then
                            If valoretemp < MinimoCalcolato Then
                                MinimoCalcolato = valoretemp
                                ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(vv, BIN_AS_ULONG, Signed)
                            End If
                            If valoretemp > MassimoCalcolato Then
                                MassimoCalcolato = valoretemp
                                ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(vv, BIN_AS_ULONG, Signed)
                            End If
                            trovatoPrima = True
                        End If
                        If vv - 1 >= mindimensione Then
                            valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(vv - 1, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
                            If Double.IsInfinity(valoretemp) = False Then
                                If valoretemp < MinimoCalcolato Then
                                    MinimoCalcolato = valoretemp
                                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(vv - 1, BIN_AS_ULONG, Signed)
                                End If
                                If valoretemp > MassimoCalcolato Then
                                    MassimoCalcolato = valoretemp
                                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(vv - 1, BIN_AS_ULONG, Signed)
                                End If
                                trovatoPrima = True
                            End If
                        End If
                        If vv + 1 <= maxdimensione Then
                            valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(vv + 1, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
                            If Double.IsInfinity(valoretemp) = False Then
                                If valoretemp < MinimoCalcolato Then
                                    MinimoCalcolato = valoretemp
                                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(vv + 1, BIN_AS_ULONG, Signed)
                                End If
                                If valoretemp > MassimoCalcolato Then
                                    MassimoCalcolato = valoretemp
                                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(vv + 1, BIN_AS_ULONG, Signed)
                                End If
                                trovatoPrima = True
                            End If
                        End If
                    End If
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                End Try
            End If
            'punto piu a sinistra asseingegneristico
            valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(mindimensione, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
            ' Lower end of the domain; when it converts to infinity the next raw value up is used
            ' instead.
            If Double.IsInfinity(valoretemp) = False Then
                If valoretemp < MinimoCalcolato Then
                    MinimoCalcolato = valoretemp
                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(mindimensione, BIN_AS_ULONG, Signed)
                End If
                If valoretemp > MassimoCalcolato Then
                    MassimoCalcolato = valoretemp
                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(mindimensione, BIN_AS_ULONG, Signed)
                End If
                trovatoPrima = True
            Else
                'devo vedere se mindimensione comunque è dentro il dominio della funzione di conversione
                valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(mindimensione + 1, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
                If Double.IsInfinity(valoretemp) = False Then
                    If valoretemp < MinimoCalcolato Then
                        MinimoCalcolato = valoretemp
                        ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(mindimensione + 1, BIN_AS_ULONG, Signed)
                    End If
                    If valoretemp > MassimoCalcolato Then
                        MassimoCalcolato = valoretemp
                        ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(mindimensione + 1, BIN_AS_ULONG, Signed)
                    End If
                    trovatoPrima = True
                End If
            End If
            ' Upper end of the domain, stepping one raw value down if infinite; an exception
            ' converting it sets both results to 0 and clears the found flag before the check
            ' below.
            Try
                valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(maxdimensione, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                MinimoCalcolato = 0
                MassimoCalcolato = 0
                trovatoPrima = False
            End Try

            If Double.IsInfinity(valoretemp) = False Then
                If valoretemp < MinimoCalcolato Then
                    MinimoCalcolato = valoretemp
                    ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(maxdimensione, BIN_AS_ULONG, Signed)
                End If
                If valoretemp > MassimoCalcolato Then
                    MassimoCalcolato = valoretemp
                    ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(maxdimensione, BIN_AS_ULONG, Signed)
                End If
                trovatoPrima = True
            Else
                Try
                    valoretemp = scaling.Bintoing_X_Absolute(ForcePositiveAbsolute(maxdimensione - 1, BIN_AS_ULONG, Signed), BIN_AS_ULONG, Signed)
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
                    MinimoCalcolato = 0
                    MassimoCalcolato = 0
                    trovatoPrima = False
                End Try
                If Double.IsInfinity(valoretemp) = False Then
                    If valoretemp < MinimoCalcolato Then
                        MinimoCalcolato = valoretemp
                        ValoreBinarioCorrispondenteAlMinimoCalcolato = ForcePositiveAbsolute(maxdimensione - 1, BIN_AS_ULONG, Signed)
                    End If
                    If valoretemp > MassimoCalcolato Then
                        MassimoCalcolato = valoretemp
                        ValoreBinarioCorrispondenteAlMassimoCalcolato = ForcePositiveAbsolute(maxdimensione - 1, BIN_AS_ULONG, Signed)
                    End If
                    trovatoPrima = True
                End If
            End If
            ' Without any finite sample every output, binary ones included, becomes 0.
            If trovatoPrima = False Then
                'ARRENDEVOLISMO
                MinimoCalcolato = 0
                MassimoCalcolato = 0
                ValoreBinarioCorrispondenteAlMinimoCalcolato = 0
                ValoreBinarioCorrispondenteAlMassimoCalcolato = 0
            End If
        Else
            MinimoCalcolato = 0
            MassimoCalcolato = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills scaling from gains and offsets G1, O1, G2, O2 and the optional G3 and O3, which
    ''' default to 1 and 0. If riga's table has column scalingid, its value is looked up as ID in
    ''' calibrationscalingtable and exactly one match is required; otherwise the row must carry G1,
    ''' O1, G2 and O2 itself. Returns False when neither source is usable, leaving scaling
    ''' unchanged.
    ''' </summary>
    Public Function GetScalingParameters(riga As DataRow, calibrationscalingtable As DataTable, scalingid As String, ByRef scaling As ScaleConverter) As Boolean
        Dim G1 As Double
        Dim O1 As Double
        Dim G2 As Double
        Dim O2 As Double
        Dim G3 As Double = 1
        Dim O3 As Double = 0
        If riga.Table.Columns.Contains(scalingid) Then
            ' With zero or several matching IDs the function returns False even if riga has its
            ' own gain columns; the row's values are used only when the scalingid column is
            ' absent.
            Dim righe() As DataRow = calibrationscalingtable.Select("ID = '" & CStr(riga(scalingid)) & "'")
            If righe.Length = 1 Then
                G1 = righe(0).Item("G1")
                O1 = righe(0).Item("O1")
                G2 = righe(0).Item("G2")
                O2 = righe(0).Item("O2")
                If calibrationscalingtable.Columns.Contains("G3") Then
                    G3 = righe(0).Item("G3")
                End If
                If calibrationscalingtable.Columns.Contains("O3") Then
                    O3 = righe(0).Item("O3")
                End If
                scaling = New ScaleConverter(G1, O1, G2, O2, G3, O3, 1, 0, 0, 0, 0)
                Return True
            Else
                Return False
            End If
        ElseIf riga.Table.Columns.Contains("G1") And riga.Table.Columns.Contains("O1") And riga.Table.Columns.Contains("G2") And riga.Table.Columns.Contains("O2") Then
            G1 = riga.Item("G1")
            O1 = riga.Item("O1")
            G2 = riga.Item("G2")
            O2 = riga.Item("O2")
            If riga.Table.Columns.Contains("G3") Then
                G3 = riga.Item("G3")
            End If
            If riga.Table.Columns.Contains("O3") Then
                O3 = riga.Item("O3")
            End If
            scaling = New ScaleConverter(G1, O1, G2, O2, G3, O3, 1, 0, 0, 0, 0)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' DataRowView variant: an exception during the lookup, such as a missing scalingid column,
    ''' falls back to the row's own G1 to O3 values, while zero or several matches still return
    ''' False. With no scaling table only G1, O1, G2 and O2 are read from the row, so G3 and O3 stay
    ''' at 1 and 0.
    ''' </summary>
    Public Function GetScalingParameters(riga As DataRowView, calibrationscalingtable As DataTable, scalingid As String, ByRef scaling As ScaleConverter) As Boolean
        Dim G1 As Double
        Dim O1 As Double
        Dim G2 As Double
        Dim O2 As Double
        Dim G3 As Double = 1
        Dim O3 As Double = 0
        If calibrationscalingtable IsNot Nothing Then
            Try
                Dim righe() As DataRow = calibrationscalingtable.Select("ID = '" & CStr(riga(scalingid)) & "'")
                If righe.Length = 1 Then
                    G1 = righe(0).Item("G1")
                    O1 = righe(0).Item("O1")
                    G2 = righe(0).Item("G2")
                    O2 = righe(0).Item("O2")
                    If calibrationscalingtable.Columns.Contains("G3") Then
                        G3 = righe(0).Item("G3")
                    End If
                    If calibrationscalingtable.Columns.Contains("O3") Then
                        O3 = righe(0).Item("O3")
                    End If
                    scaling = New ScaleConverter(G1, O1, G2, O2, G3, O3, 1, 0, 0, 0, 0)
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Try
                    G1 = riga.Item("G1")
                    O1 = riga.Item("O1")
                    G2 = riga.Item("G2")
                    O2 = riga.Item("O2")
                    If riga.DataView.Table.Columns.Contains("G3") Then
                        G3 = riga.Item("G3")
                    End If
                    If riga.DataView.Table.Columns.Contains("O3") Then
                        O3 = riga.Item("O3")
                    End If
                    scaling = New ScaleConverter(G1, O1, G2, O2, G3, O3, 1, 0, 0, 0, 0)
                    Return True
                Catch ex2 As Exception
                    Return False
                End Try

            End Try
        Else
            Try
                G1 = riga.Item("G1")
                O1 = riga.Item("O1")
                G2 = riga.Item("G2")
                O2 = riga.Item("O2")
                scaling = New ScaleConverter(G1, O1, G2, O2, G3, O3, 1, 0, 0, 0, 0)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End If
    End Function

End Module
