' Keeps a device's calibration grid within the limits its object descriptor allows, and loads a
' calibration table into the shared per-device state. ClampGridValues reads each cell's text and
' clamps it to the engineering range the scaling can represent, narrowed by the row's edit limits.
' It then round-trips the value through the binary conversion so that it lands on a value the
' encoding can hold. It stores that raw value in StartupModule.ContentArray and rewrites the cell
' only when its formatted text changed. LoadCalibrationTable reads the device macro into a DataSet
' and, once the version check and LoadCalibrationInfo succeed, fills the descriptor, checksum and
' chart views according to the table type.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.Timers

Imports SicTypePrj

Imports LandaVik.FileModule
Imports LandaVik.DirectoryModule
Imports LandaVik.StringModule
Imports LandaVik.ECTDeviceFunctions
Imports ECTDbClassLibrary
Imports IxneLor
Imports CalibECTDeviceManagementXML


Imports VallaLin
Imports GallaNor
Imports GallaNor.EvneZa
Imports GallaNor.LOWCommonModule
Imports GallaNor.ECTCommonClass
Imports GallaNor.ECTCodeModule
Imports ECTBaseClassLibrary.BASECommonEnums

Imports System.Security.AccessControl
Imports ECTCommLibrary.ComportModule

Imports ECTTabOrder

Imports App.State
Imports App.Data
Imports AppOptions
Imports BpGridLayout

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
	''' <summary>
	''' Data cells are clamped only when the object has no shared axis, and the header row 0 and
	''' column 0 only when the object has none of the three flags checked below. Any tipondim other
	''' than 1 or 2 leaves the grid untouched.
	''' </summary>
	Public Sub ClampGridValues(ByVal indice_device As Integer)

        Dim indice_oggetto As Integer
        Dim temp As Double
        Dim rigaDiLetturaEScrittura As Integer
        Dim minessuno As Double
        Dim maxaccessibile As Double
        Dim tempInInt As Byte
        Dim tempInLong As ULong
        Dim fuoriRange As Boolean

        ' An index of 0 means no object is selected, so nothing is clamped; every later descriptor
        ' access depends on a non-zero index.
        indice_oggetto = ApplicationState.Calibrations(indice_device).indice_oggetto
        If indice_oggetto = 0 Then Exit Sub
        Dim myoggetto As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(indice_device).OGGETTI_ARRAY(indice_oggetto)
        Select Case myoggetto.tipondim
            Case 1, 2
                ' Data cells sit at rows 1..GridTotRows and columns 1..GridTotCols; the (1, 1)
                ' passed to GetDimensionKind picks the descriptor row that governs them.
                If myoggetto.AsseCondiviso = False Then
                    rigaDiLetturaEScrittura = GetDimensionKind(indice_device, indice_oggetto, 1, 1)
                    ' Records which object was edited, so the cell writes below can be traced back
                    ' to this object.
                    ApplicationState.Calibrations(indice_device).MEMO_indice_oggetto_modificato = indice_oggetto
                    Dim rawmin As Double = Double.MaxValue
                    Dim rawmax As Double = Double.MinValue
                    ' MinMaxIngCalcolato gives the engineering values at the two ends of the raw
                    ' range. A scaling with a negative factor can return them in reverse order, so
                    ' they are sorted next.
                    MinMaxIngCalcolato(myoggetto.riga(rigaDiLetturaEScrittura).Scaling, myoggetto.BytesSingolaVar, myoggetto.lunghezza_in_bytes.QBit, myoggetto.Signed, myoggetto.FloatValue, minessuno, maxaccessibile, 0, 0)
                    ' Example: minessuno = 100 and maxaccessibile = -28 give rawmin = -28 and
                    ' rawmax = 100.
                    If minessuno < maxaccessibile Then
                        rawmin = minessuno
                        rawmax = maxaccessibile
                    Else
                        rawmin = maxaccessibile
                        rawmax = minessuno
                    End If
                    ' Edit limits take part only when MinEdit is strictly below MaxEdit, so equal
                    ' limits such as 0/0 leave the encodable range as it is. Continuing the
                    ' example, MinEdit = 0 and MaxEdit = 50 narrow the range to 0..50, and a cell
                    ' holding 60 becomes 50.
                    If Not myoggetto.riga(rigaDiLetturaEScrittura).MinEdit = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit And myoggetto.riga(rigaDiLetturaEScrittura).MinEdit < myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then
                        If rawmin < myoggetto.riga(rigaDiLetturaEScrittura).MinEdit Then rawmin = myoggetto.riga(rigaDiLetturaEScrittura).MinEdit
                        If rawmax > myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then rawmax = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit

                    End If
                    Dim mymax As Integer = ApplicationState.Calibrations(indice_device).GridTotRows
                    For r As Integer = 1 To mymax
                        Dim mymaxcols As Integer = ApplicationState.Calibrations(indice_device).GridTotCols
                        For c As Integer = 1 To mymaxcols
                            ' ParseTrailingValue turns the cell text into a number before it is
                            ' compared with the limits.
                            temp = ParseTrailingValue(ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(r, c))
                            ' An out-of-range cell is written at once with the clamped value; the
                            ' format comparison further down can write it again after
                            ' quantization.
                            If temp > rawmax Then
                                temp = rawmax
                                WriteCellValue(indice_device, r, c, temp, indice_oggetto, rigaDiLetturaEScrittura)
                            End If
                            If temp < rawmin Then
                                temp = rawmin
                                WriteCellValue(indice_device, r, c, temp, indice_oggetto, rigaDiLetturaEScrittura)
                            End If

                            ' One-byte variables go through a Byte, and wider ones through a ULong
                            ' that is narrowed to Integer for the display array.
                            If myoggetto.BytesSingolaVar = 1 Then
                                fuoriRange = False
                                ' Ingtobin_X encodes the engineering value to raw, and
                                ' BintoingDouble_X decodes it back. temp therefore ends up as the
                                ' nearest value the encoding can hold, not the typed value.
                                tempInInt = CByte(myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange))
                                ' Vettore_visualizzato keeps the raw value per device, row and
                                ' column, and is shared across the program through StartupModule.
                                StartupModule.ContentArray.Vettore_visualizzato(indice_device, r, c) = tempInInt
                                temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInInt, myoggetto.BytesSingolaVar, myoggetto.Signed)
                            Else
                                fuoriRange = False
                                tempInLong = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange)
                                StartupModule.ContentArray.Vettore_visualizzato(indice_device, r, c) = CInt(tempInLong)
                                temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInLong, myoggetto.BytesSingolaVar, myoggetto.Signed)
                            End If
                            ' The cell is rewritten only when the formatted, quantized value
                            ' differs from the trimmed cell text, which avoids redundant writes
                            ' for cells that already match.
                            If FORMATTA_VALORE(temp, myoggetto.riga(rigaDiLetturaEScrittura).Format) <> Trim(ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(r, c)) Then
                                WriteCellValue(indice_device, r, c, temp, indice_oggetto, rigaDiLetturaEScrittura)
                            End If
                            ' The tooltip is refreshed for every visited cell, whether or not its
                            ' value changed.
                            UpdateCellToolTip(indice_device, r, c, rigaDiLetturaEScrittura)
                        Next
                    Next
                End If

                ' The header row and column are clamped only for objects that have none of these
                ' three flags set.
                If myoggetto.Equispaziato = False And myoggetto.ArrayConAssiCondivisi = False And myoggetto.BpVirtuali = False Then
                    Dim riga1 As Integer = 0
                    ' With a shared axis the header values of this object sit in grid row 1
                    ' instead of row 0.
                    If myoggetto.AsseCondiviso Then
                        riga1 = 1
                    End If
                    ' tipondim 1 processes only the header row at riga1. Case Else covers tipondim
                    ' 2, whose header row is always row 0; its header column is handled after this
                    ' Select.
                    Select Case myoggetto.tipondim
                        Case 1
                            ' The descriptor row for the header comes from (riga1, 1), and its
                            ' range is computed the same way as for the data cells.
                            rigaDiLetturaEScrittura = GetDimensionKind(indice_device, indice_oggetto, riga1, 1)
                            ApplicationState.Calibrations(indice_device).MEMO_indice_oggetto_modificato = indice_oggetto
                            Dim rawmin As Double = Double.MaxValue
                            Dim rawmax As Double = Double.MinValue
                            MinMaxIngCalcolato(myoggetto.riga(rigaDiLetturaEScrittura).Scaling, myoggetto.BytesSingolaVar, myoggetto.lunghezza_in_bytes.QBit, myoggetto.Signed, myoggetto.FloatValue, minessuno, maxaccessibile, 0, 0)
                            If minessuno < maxaccessibile Then
                                rawmin = minessuno
                                rawmax = maxaccessibile
                            Else
                                rawmin = maxaccessibile
                                rawmax = minessuno
                            End If
                            If Not myoggetto.riga(rigaDiLetturaEScrittura).MinEdit = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit And myoggetto.riga(rigaDiLetturaEScrittura).MinEdit < myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then
                                If rawmin < myoggetto.riga(rigaDiLetturaEScrittura).MinEdit Then rawmin = myoggetto.riga(rigaDiLetturaEScrittura).MinEdit
                                If rawmax > myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then rawmax = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit

                            End If
                            Dim mymaxcols As Integer = ApplicationState.Calibrations(indice_device).GridTotCols
                            For c As Integer = 1 To mymaxcols
                                Dim valStr As String
                                valStr = ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(riga1, c)
                                ' Cells whose text contains "MAX" (case-sensitive) are left as
                                ' they are: no parsing, clamping, array update or tooltip.
                                If InStr(valStr, "MAX", CompareMethod.Binary) = 0 Then
                                    temp = ParseTrailingValue(valStr)
                                    ' Unlike the data cells, a clamped header value is not written
                                    ' here; the single format comparison below writes it.
                                    If temp > rawmax Then
                                        temp = rawmax
                                    End If
                                    If temp < rawmin Then
                                        temp = rawmin
                                    End If
                                    If myoggetto.BytesSingolaVar = 1 Then
                                        fuoriRange = False
                                        tempInInt = CByte(myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange))
                                        ' The raw header value is stored in the display array at
                                        ' the same row and column as the grid cell.
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_device, riga1, c) = tempInInt
                                        temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInInt, myoggetto.BytesSingolaVar, myoggetto.Signed)
                                    Else
                                        fuoriRange = False
                                        tempInLong = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_device, riga1, c) = CInt(tempInLong)
                                        temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInLong, myoggetto.BytesSingolaVar, myoggetto.Signed)
                                    End If
                                    ' The cell is written only when the quantized value's
                                    ' formatted text differs from what the cell shows.
                                    If FORMATTA_VALORE(temp, myoggetto.riga(rigaDiLetturaEScrittura).Format) <> Trim(ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(riga1, c)) Then
                                        WriteCellValue(indice_device, riga1, c, temp, indice_oggetto, rigaDiLetturaEScrittura)
                                    End If
                                    UpdateCellToolTip(indice_device, riga1, c, rigaDiLetturaEScrittura)
                                End If
                            Next

                        Case Else
                            ' For tipondim 2 the header row is always row 0, so the descriptor row
                            ' is looked up with (0, 1) whether or not the axis is shared.
                            rigaDiLetturaEScrittura = GetDimensionKind(indice_device, indice_oggetto, 0, 1)
                            ApplicationState.Calibrations(indice_device).MEMO_indice_oggetto_modificato = indice_oggetto
                            Dim rawmin As Double = Double.MaxValue
                            Dim rawmax As Double = Double.MinValue
                            MinMaxIngCalcolato(myoggetto.riga(rigaDiLetturaEScrittura).Scaling, myoggetto.BytesSingolaVar, myoggetto.lunghezza_in_bytes.QBit, myoggetto.Signed, myoggetto.FloatValue, minessuno, maxaccessibile, 0, 0)
                            If minessuno < maxaccessibile Then
                                rawmin = minessuno
                                rawmax = maxaccessibile
                            Else
                                rawmin = maxaccessibile
                                rawmax = minessuno
                            End If
                            If Not myoggetto.riga(rigaDiLetturaEScrittura).MinEdit = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit And myoggetto.riga(rigaDiLetturaEScrittura).MinEdit < myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then
                                If rawmin < myoggetto.riga(rigaDiLetturaEScrittura).MinEdit Then rawmin = myoggetto.riga(rigaDiLetturaEScrittura).MinEdit
                                If rawmax > myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then rawmax = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit

                            End If
                            Dim mymaxcols As Integer = ApplicationState.Calibrations(indice_device).GridTotCols
                            For c As Integer = 1 To mymaxcols
                                Dim valStr As String
                                ' Reads header row 0 across columns 1..GridTotCols; cell (0, 0) is
                                ' not visited.
                                valStr = ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(0, c)
                                If InStr(valStr, "MAX", CompareMethod.Binary) = 0 Then
                                    temp = ParseTrailingValue(valStr)
                                    If temp > rawmax Then
                                        temp = rawmax
                                    End If
                                    If temp < rawmin Then
                                        temp = rawmin
                                    End If
                                    If myoggetto.BytesSingolaVar = 1 Then
                                        fuoriRange = False
                                        tempInInt = CByte(myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange))
                                        ' For one-byte variables the raw Byte is stored directly
                                        ' at row 0 of the display array.
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_device, 0, c) = tempInInt
                                        temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInInt, myoggetto.BytesSingolaVar, myoggetto.Signed)
                                    Else
                                        fuoriRange = False
                                        tempInLong = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange)
                                        StartupModule.ContentArray.Vettore_visualizzato(indice_device, 0, c) = CInt(tempInLong)
                                        temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInLong, myoggetto.BytesSingolaVar, myoggetto.Signed)
                                    End If
                                    If FORMATTA_VALORE(temp, myoggetto.riga(rigaDiLetturaEScrittura).Format) <> Trim(ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(0, c)) Then
                                        WriteCellValue(indice_device, 0, c, temp, indice_oggetto, rigaDiLetturaEScrittura)
                                    End If
                                    UpdateCellToolTip(indice_device, 0, c, rigaDiLetturaEScrittura)
                                End If
                            Next
                    End Select
                    ' Two-dimensional objects also have header column 0, which is walked down rows
                    ' 1..GridTotRows.
                    If myoggetto.tipondim = 2 Then
                        ' (1, 0) selects the descriptor row for the header column, whose range and
                        ' edit limits can differ from those of the header row.
                        rigaDiLetturaEScrittura = GetDimensionKind(indice_device, indice_oggetto, 1, 0)
                        ApplicationState.Calibrations(indice_device).MEMO_indice_oggetto_modificato = indice_oggetto
                        Dim rawmin As Double = Double.MaxValue
                        Dim rawmax As Double = Double.MinValue
                        MinMaxIngCalcolato(myoggetto.riga(rigaDiLetturaEScrittura).Scaling, myoggetto.BytesSingolaVar, myoggetto.lunghezza_in_bytes.QBit, myoggetto.Signed, myoggetto.FloatValue, minessuno, maxaccessibile, 0, 0)
                        If minessuno < maxaccessibile Then
                            rawmin = minessuno
                            rawmax = maxaccessibile
                        Else
                            rawmin = maxaccessibile
                            rawmax = minessuno
                        End If
                        If Not myoggetto.riga(rigaDiLetturaEScrittura).MinEdit = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit And myoggetto.riga(rigaDiLetturaEScrittura).MinEdit < myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then
                            If rawmin < myoggetto.riga(rigaDiLetturaEScrittura).MinEdit Then rawmin = myoggetto.riga(rigaDiLetturaEScrittura).MinEdit
                            If rawmax > myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit Then rawmax = myoggetto.riga(rigaDiLetturaEScrittura).MaxEdit

                        End If
                        Dim mymax As Integer = ApplicationState.Calibrations(indice_device).GridTotRows
                        For r As Integer = 1 To mymax
                            Dim valStr As String
                            valStr = ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(r, 0)
                            ' The same "MAX" marker check applies to the header column cells.
                            If InStr(valStr, "MAX", CompareMethod.Binary) = 0 Then
                                temp = ParseTrailingValue(valStr)
                                If temp > rawmax Then
                                    temp = rawmax
                                End If
                                If temp < rawmin Then
                                    temp = rawmin
                                End If
                                If myoggetto.BytesSingolaVar = 1 Then
                                    fuoriRange = False
                                    tempInInt = CByte(myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange))
                                    ' The raw value is stored at column 0 of the display array,
                                    ' the same position as the grid cell.
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_device, r, 0) = tempInInt
                                    temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInInt, myoggetto.BytesSingolaVar, myoggetto.Signed)
                                Else
                                    fuoriRange = False
                                    tempInLong = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.Ingtobin_X(temp, myoggetto.BytesSingolaVar, myoggetto.Signed, fuoriRange)
                                    StartupModule.ContentArray.Vettore_visualizzato(indice_device, r, 0) = CInt(tempInLong)
                                    temp = myoggetto.riga(rigaDiLetturaEScrittura).Scaling.BintoingDouble_X(tempInLong, myoggetto.BytesSingolaVar, myoggetto.Signed)
                                End If
                                If FORMATTA_VALORE(temp, myoggetto.riga(rigaDiLetturaEScrittura).Format) <> Trim(ApplicationState.CalibrationEditors(indice_device).Grid_Filter.GetCelltext(r, 0)) Then
                                    WriteCellValue(indice_device, r, 0, temp, indice_oggetto, rigaDiLetturaEScrittura)
                                End If
                                UpdateCellToolTip(indice_device, r, 0, rigaDiLetturaEScrittura)
                            End If
                        Next

                    End If
                End If

            ' Other dimension kinds fall through with no changes to the grid or the display array.
            Case Else

        End Select
        ' Only the local reference is released; the descriptor itself stays in OGGETTI_ARRAY.
        myoggetto = Nothing

    End Sub

    ''' <summary>
    ''' TabelType 0 and 1 both read the device macro and load the calibration info; only type 1 goes
    ''' on to read the descriptor, read-only state and checksum. Other values do nothing.
    ''' </summary>
    Public Sub LoadCalibrationTable(ByVal indice_device As Integer)

        Select Case ApplicationState.Calibrations(indice_device).BasicCalibrationInfo.TabelType
            Case 0
                Dim myDeviceName As String = ""
                Dim myenvNamePath As String = ""
                Dim myenvName As String = ""
                ' Split_FileName_Into_Parts breaks the table file path into device name,
                ' environment path and environment name through its ByRef arguments.
                Split_FileName_Into_Parts(ApplicationState.Calibrations(indice_device).file_tabella, myDeviceName, myenvNamePath, myenvName)
                ' The DataSet is created per call and disposed once the load steps have used it.
                Dim mydataset As New DataSet
                Dim stradadescritta As Boolean
                Dim newdatasetCaricato As Boolean = False
                Dim OperazioneRaggruppataGiaArrivata As Boolean = False
                Dim firstDeviceStrings As String = ""
                Dim soloMacroVariabili As Boolean = False
                Dim macroCompleta As Boolean = False


                ' The macro is read for the selected device path after CleanMultiDeviceSuffix is
                ' applied to it, with the alter flag passed inverted. The Boolean and String
                ' locals go in initialised and are only passed along.
                If ApplicationState.Calibrations(indice_device).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, mydataset, CleanMultiDeviceSuffix(ApplicationState.Calibrations(indice_device).Device_selezionato_fullPathDeviceName), stradadescritta, newdatasetCaricato, OperazioneRaggruppataGiaArrivata, firstDeviceStrings, Not StartupModule.DeviceAlterFlag, soloMacroVariabili, macroCompleta, False, True) Then

                    ' The version check must pass before LoadCalibrationInfo reads anything from
                    ' the dataset.
                    If CalibrationManager.CheckDatabaseVersion(mydataset, False) Then
                        LoadCalibrationInfo(indice_device, mydataset)

                        ' CalibrazioneCaricata is read after LoadCalibrationInfo, so it reflects
                        ' the load that just ran; the chart is refreshed only on success and when
                        ' the vector flag is set.
                        If ApplicationState.Calibrations(indice_device).CalibrazioneCaricata Then
                            If IsVectorFlagSet(indice_device) Then
                                CalibrationCommands.RefreshChartView(indice_device)
                            End If

                        End If

                    End If

                End If
                ' Disposed on every path of this case, including when the read or the version
                ' check fails.
                mydataset.Dispose()

            Case 1


                Dim mydataset As New DataSet

                ' For type 1 the device name comes from the calibration state rather than from the
                ' table file name.
                Dim myDeviceName As String = ApplicationState.Calibrations(indice_device).NomeInCalibrazione
                Dim stradadescritta As Boolean
                Dim newdatasetCaricato As Boolean = False
                Dim OperazioneRaggruppataGiaArrivata As Boolean = False
                Dim firstDeviceStrings As String = ""
                Dim soloMacroVariabili As Boolean = False
                Dim macroCompleta As Boolean = False


                ' Same macro read, device path and flags as for type 0.
                If ApplicationState.Calibrations(indice_device).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, mydataset, CleanMultiDeviceSuffix(ApplicationState.Calibrations(indice_device).Device_selezionato_fullPathDeviceName), stradadescritta, newdatasetCaricato, OperazioneRaggruppataGiaArrivata, firstDeviceStrings, Not StartupModule.DeviceAlterFlag, soloMacroVariabili, macroCompleta, False, True) Then
                    If CalibrationManager.CheckDatabaseVersion(mydataset, False) Then
                        LoadCalibrationInfo(indice_device, mydataset)
                        If ApplicationState.Calibrations(indice_device).CalibrazioneCaricata Then
                            ' Descriptor reading, menu visibility, read-only state and checksum
                            ' run only after a successful load, and in this order, each working on
                            ' the state LoadCalibrationInfo filled in.
                            CalibrationManager.ReadCalibrationDescriptor(mydataset, indice_device)
                            ' Closemenu2 is made visible only once the type 1 calibration has
                            ' loaded.
                            ApplicationState.CalibrationEditors(indice_device).Closemenu2.Visible = True
                            CalibrationManager.UpdateReadOnlyState(indice_device)
                            ' A fresh descriptor plus the glista and AllWriteRowIndex locals are
                            ' passed to ReadChecksum, and the descriptor and AllWriteRowIndex are
                            ' then handed to ShowChecksumLabel.
                            Dim miogg As New OggettoDescrittoreClassFromDatabase()
                            Dim glista As Integer
                            Dim AllWriteRowIndex As Integer
                            ReadChecksum(indice_device, miogg, glista, AllWriteRowIndex, False)
                            ShowChecksumLabel(indice_device, miogg, AllWriteRowIndex)
                        End If
                    End If
                End If

                ' The dataset is disposed before the chart refresh, which does not read it.
                mydataset.Dispose()

                ' Unlike type 0, this refresh depends only on the vector flag and runs even when
                ' the read or the load failed.
                If IsVectorFlagSet(indice_device) Then
                    CalibrationCommands.RefreshChartView(indice_device)
                End If


        End Select

    End Sub

End Module
End Namespace
