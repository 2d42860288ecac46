' Keeps the validation state of the device's tables and checks that calibration objects lie inside
' their descriptor's address range. CreaMappaIndirizziDescrittori builds the descriptor ranges;
' EsaminaRangeIndirizzi checks a table against that list and flags RangeErrors, which
' ResetErrorRange sizes and clears and ErroreDiRange reads. The per-table outcomes in
' ValidationErrors and the Validated column of each row are reduced by
' RicalcolaStatoComplessivoDelleValidazioni to the public result fields, which ELF-bound devices
' also copy into the ValidationResult table. Other members read the symbol filters from the first
' ELFData row, list the symbols in use, and keep MappaITS in step with the channels' TabAdr
' numbers.
Imports GallaNor
Imports LandaVik
Imports LandaVik.StringModule
Imports TALDARIO.ELF.Dwarf_analyzer

Namespace ECTDbClassLibrary
Partial Public Class ECTDevice

    ''' <summary>
    ''' Tables whose validation outcome is kept in ValidationErrors, in slot order; any other
    ''' table uses the last slot.
    ''' </summary>
    Private Shared ReadOnly ValidatedTables As String() = {"Channels", "CalibrationTypes", "CalibrationValues", "CalibrationLimits", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationMaps", "CalibrationCuboids"}

    ''' <summary>
    ''' Tables checked against the descriptor ranges; their position is the first index of
    ''' ErroreDiRange.
    ''' </summary>
    Private Shared ReadOnly RangeCheckedTables As String() = {"CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes", "CalibrationLimits", "CalibrationFormulas"}

    ''' <summary>
    ''' The upper bound is ValidatedTables.Length, so there is one slot per listed table plus one
    ''' extra at the end; with eight tables the slots are 0 to 8 and slot 8 is shared by every
    ''' unlisted table.
    ''' </summary>
    Public ValidationErrors(ValidatedTables.Length) As ValidationErrorTypeBitField

    ''' <summary>
    ''' These results are derived: AzzeraValidazioni sets them all to False and
    ''' RicalcolaStatoComplessivoDelleValidazioni recomputes them from ValidationErrors and the
    ''' Validated column.
    ''' </summary>
    Public ChannelsValidationResult As Boolean
    Public Calibrations_ValidationResult As Boolean
    Public Calibrations_Types_ValidationResult As Boolean
    Public Calibrations_Values_ValidationResult As Boolean
    Public Calibrations_Limits_ValidationResult As Boolean
    Public Calibrations_Curves_ValidationResult As Boolean
    Public Calibrations_SharedAxes_ValidationResult As Boolean
    Public Calibrations_Maps_ValidationResult As Boolean
    Public Calibrations_Cuboids_ValidationResult As Boolean
    Public OverallValidationResult As Boolean

    ''' <summary>
    ''' For each range-checked table and each descriptor row: an object of that descriptor lies
    ''' outside the descriptor's address range.
    ''' </summary>
    Private RangeErrors(RangeCheckedTables.Length - 1, -1) As Boolean

    ''' <summary>
    ''' Maps a table name to its ValidationErrors slot, for example "CalibrationLimits" to 3, and
    ''' any unlisted name such as "ELFData" to 8, the shared last slot.
    ''' </summary>
    Public Function IndiceValidationResultInBaseAnome(ByVal tableName As String) As Integer
        Dim index As Integer = Array.IndexOf(ValidatedTables, tableName)
        If index < 0 Then index = ValidatedTables.Length
        Return index
    End Function

    ''' <summary>
    ''' Clears the validation outcome of every table and the results shown by the editor.
    ''' </summary>
    Public Sub AzzeraValidazioni()
        ' UBound includes the extra shared slot, so every slot is reset.
        For i As Integer = 0 To UBound(ValidationErrors)
            ValidationErrors(i) = ValidationErrorTypeBitField.Nothing_
        Next
        ' With "" the range flags are reallocated to the current descriptor count, all False.
        ResetErrorRange("")
        ChannelsValidationResult = False
        Calibrations_ValidationResult = False
        Calibrations_Types_ValidationResult = False
        Calibrations_Values_ValidationResult = False
        Calibrations_Limits_ValidationResult = False
        Calibrations_Curves_ValidationResult = False
        Calibrations_SharedAxes_ValidationResult = False
        Calibrations_Maps_ValidationResult = False
        Calibrations_Cuboids_ValidationResult = False
        OverallValidationResult = False
    End Sub

    ''' <summary>
    ''' A table is valid when its last validation reported no error and every row is Validated.
    ''' </summary>
    Private Function TableIsValid(ByVal tableName As String) As Boolean
        If Not DeviceDataSet.Tables.Contains(tableName) Then Return True
        ' Select Case compares for equality, so only a slot holding exactly OutsideElfBounds or
        ' exactly InsideExcludedAreas fails here; any other value, including both flags combined,
        ' goes on to the row check.
        Select Case ValidationErrors(IndiceValidationResultInBaseAnome(tableName))
            Case ValidationErrorTypeBitField.OutsideElfBounds, ValidationErrorTypeBitField.InsideExcludedAreas
                Return False
        End Select
        Dim table As DataTable = DeviceDataSet.Tables(tableName)
        If Not table.Columns.Contains("Validated") Then Return True
        For Each row As DataRow In table.Rows
            ' Deleted rows are skipped; a DBNull Validated counts as not validated.
            If row.RowState <> DataRowState.Deleted AndAlso Not (Not IsDBNull(row("Validated")) AndAlso CBool(row("Validated"))) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Recomputes the results of the channels, of each calibration table and the overall one.
    ''' </summary>
    Public Sub RicalcolaStatoComplessivoDelleValidazioni()
        ChannelsValidationResult = TableIsValid("Channels")
        Calibrations_Types_ValidationResult = TableIsValid("CalibrationTypes")
        Calibrations_Values_ValidationResult = TableIsValid("CalibrationValues")
        Calibrations_Limits_ValidationResult = TableIsValid("CalibrationLimits")
        Calibrations_Curves_ValidationResult = TableIsValid("CalibrationCurves")
        Calibrations_SharedAxes_ValidationResult = TableIsValid("CalibrationSharedAxes")
        Calibrations_Maps_ValidationResult = TableIsValid("CalibrationMaps")
        Calibrations_Cuboids_ValidationResult = TableIsValid("CalibrationCuboids")
        ' Every table result has already been computed above, so the non-short-circuit And only
        ' combines stored values.
        Calibrations_ValidationResult = Calibrations_Types_ValidationResult And Calibrations_Values_ValidationResult And Calibrations_Limits_ValidationResult And
            Calibrations_Curves_ValidationResult And Calibrations_SharedAxes_ValidationResult And Calibrations_Maps_ValidationResult And Calibrations_Cuboids_ValidationResult
        OverallValidationResult = ChannelsValidationResult And Calibrations_ValidationResult
    End Sub

    ''' <summary>
    ''' Recomputes the results and, for a device bound to an ELF (the only kind that is validated),
    ''' stores them in the ValidationResult table.
    ''' </summary>
    Public Sub Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()
        RicalcolaStatoComplessivoDelleValidazioni()
        ' For a device not bound to an ELF, or without the table, the results stay in memory only.
        If Not ElfOriented OrElse Not DeviceDataSet.Tables.Contains("ValidationResult") Then Return
        Dim table As DataTable = DeviceDataSet.Tables("ValidationResult")
        ' An empty table gets one row, so the results always live in row 0.
        If table.Rows.Count = 0 Then table.Rows.Add()
        Dim row As DataRow = table.Rows(0)
        Dim results As New Dictionary(Of String, Boolean) From {
            {"OverallValidationResult", OverallValidationResult}, {"ChannelsValidationResult", ChannelsValidationResult},
            {"CalibrationsValidationResult", Calibrations_ValidationResult}, {"CalibrationTypesValidationResult", Calibrations_Types_ValidationResult},
            {"CalibrationValuesValidationResult", Calibrations_Values_ValidationResult}, {"CalibrationLimitsValidationResult", Calibrations_Limits_ValidationResult},
            {"CalibrationCurvesValidationResult", Calibrations_Curves_ValidationResult}, {"CalibrationSharedAxesValidationResult", Calibrations_SharedAxes_ValidationResult},
            {"CalibrationMapsValidationResult", Calibrations_Maps_ValidationResult}, {"CalibrationCuboidsValidationResult", Calibrations_Cuboids_ValidationResult}}
        For Each result In results
            ' A value is written only when the column exists and the stored value is DBNull or
            ' different, so unchanged results leave the row as it is.
            If table.Columns.Contains(result.Key) AndAlso (IsDBNull(row(result.Key)) OrElse CBool(row(result.Key)) <> result.Value) Then
                row(result.Key) = result.Value
            End If
        Next
    End Sub

    ''' <summary>
    ''' The descriptor and every object of it are validated.
    ''' </summary>
    Public Function StatoValidazioneDescrittore(ByVal descriptorID As String) As Boolean
        ' Tables without a Validated column are skipped; an ID that matches no row in any table
        ' yields True.
        For Each table As DataTable In DeviceDataSet.Tables
            If Not table.Columns.Contains("Validated") Then Continue For
            Dim filter As String
            If table.TableName = "CalibrationTypes" Then
                filter = "ID = '" & Replace(descriptorID, "'", "''") & "'"
            ElseIf table.Columns.Contains("CalibrationTypeID") Then
                filter = "CalibrationTypeID = '" & Replace(descriptorID, "'", "''") & "'"
            Else
                Continue For
            End If
            ' DataTable.Select returns current rows only, so deleted rows do not count.
            For Each row As DataRow In table.Select(filter)
                If IsDBNull(row("Validated")) OrElse Not CBool(row("Validated")) Then Return False
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Address range of each descriptor (CalibrationTypes Address and Size).
    ''' </summary>
    Public Sub CreaMappaIndirizziDescrittori(ByRef descrittori As List(Of Range_Type))
        If descrittori Is Nothing Then descrittori = New List(Of Range_Type)
        If Not DeviceDataSet.Tables.Contains("CalibrationTypes") Then Return
        For Each row As DataRow In DeviceDataSet.Tables("CalibrationTypes").Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim range As Range_Type
            range.id = FieldText(row, "ID")
            ' Address and Size go through the tolerant converter, so they may be written in any
            ' base it accepts.
            range.partenza = CLng(ValTollerante_BinEsaDecSeparatori(FieldText(row, "Address")))
            ' The end is inclusive: Address 4096 and Size 256 give 4096 to 4351; Size 0 gives an
            ' end one below the start, a range no object fits.
            range.arrivo = range.partenza + CLng(ValTollerante_BinEsaDecSeparatori(FieldText(row, "Size"))) - 1
            descrittori.Add(range)
        Next
    End Sub

    ''' <summary>
    ''' Clears the range errors of one table, or of all with "".
    ''' </summary>
    Public Sub ResetErrorRange(ByVal tableName As String)
        Dim descriptors As Integer = 0
        If DeviceDataSet IsNot Nothing AndAlso DeviceDataSet.Tables.Contains("CalibrationTypes") Then descriptors = DeviceDataSet.Tables("CalibrationTypes").Rows.Count
        ' A full clear, or a change in the descriptor count, reallocates the whole array without
        ' Preserve, which clears every table's flags. The initial bound of -1 matches zero
        ' descriptors, so no reallocation happens then.
        If tableName = "" OrElse UBound(RangeErrors, 2) <> descriptors - 1 Then
            ReDim RangeErrors(RangeCheckedTables.Length - 1, descriptors - 1)
            Return
        End If
        ' An unknown table name leaves the flags untouched.
        Dim kind As Integer = Array.IndexOf(RangeCheckedTables, tableName)
        If kind < 0 Then Return
        For d As Integer = 0 To descriptors - 1
            RangeErrors(kind, d) = False
        Next
    End Sub

    Public Function ErroreDiRange(ByVal kind As Integer, ByVal descriptorRow As Integer) As Boolean
        ' Indices outside the array give False instead of raising an error.
        If kind < 0 Or kind > UBound(RangeErrors, 1) Or descriptorRow < 0 Or descriptorRow > UBound(RangeErrors, 2) Then Return False
        Return RangeErrors(kind, descriptorRow)
    End Function

    ''' <summary>
    ''' Checks that every object of the table lies inside the address range of its descriptor.
    ''' Objects outside mark the descriptor in ErroreDiRange; returns False if any was found.
    ''' </summary>
    Public Function EsaminaRangeIndirizzi(ByVal tableName As String, ByVal descrittori As List(Of Range_Type)) As Boolean
        ' Tables that are not range-checked, absent tables and tables lacking the needed columns
        ' count as in range.
        Dim kind As Integer = Array.IndexOf(RangeCheckedTables, tableName)
        If kind < 0 OrElse Not DeviceDataSet.Tables.Contains(tableName) Then Return True
        Dim table As DataTable = DeviceDataSet.Tables(tableName)
        If Not (table.Columns.Contains("CalibrationTypeID") And table.Columns.Contains("Address") And table.Columns.Contains("NByte")) Then Return True
        ResetErrorRange(tableName)
        Dim result As Boolean = True
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            ' Objects whose CalibrationTypeID names no descriptor in the list are skipped, not
            ' reported.
            Dim descriptorIndex As Integer = descrittori.FindIndex(Function(d) d.id = FieldText(row, "CalibrationTypeID"))
            If descriptorIndex < 0 Then Continue For
            Dim start As Long = CLng(ValTollerante_BinEsaDecSeparatori(FieldText(row, "Address")))
            ' NByte is read with Val, while Address goes through the tolerant converter. Example:
            ' a descriptor 4096 to 4351 and an object at 4350 with NByte 4 give a last byte of
            ' 4353, which is out of range.
            Dim last As Long = start + CLng(Val(FieldText(row, "NByte"))) - 1
            If start < descrittori(descriptorIndex).partenza Or last > descrittori(descriptorIndex).arrivo Then
                ' The second index is the position in descrittori; the bound check keeps an index
                ' beyond the array from raising an error, although the result is still False.
                If descriptorIndex <= UBound(RangeErrors, 2) Then RangeErrors(kind, descriptorIndex) = True
                result = False
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Recomputes OffsetByte (distance from the start of the descriptor) of the table's objects.
    ''' </summary>
    Public Sub ModificaOffset(ByVal tableName As String)
        If Not DeviceDataSet.Tables.Contains(tableName) Then Return
        Dim table As DataTable = DeviceDataSet.Tables(tableName)
        If Not (table.Columns.Contains("OffsetByte") And table.Columns.Contains("CalibrationTypeID") And table.Columns.Contains("Address")) Then Return
        Dim descrittori As New List(Of Range_Type)
        CreaMappaIndirizziDescrittori(descrittori)
        For Each row As DataRow In table.Rows
            If row.RowState = DataRowState.Deleted Then Continue For
            Dim id As String = FieldText(row, "CalibrationTypeID")
            Dim descriptorIndex As Integer = descrittori.FindIndex(Function(d) d.id = id)
            If descriptorIndex < 0 Then Continue For
            ' The offset is the object address minus the descriptor start: an object at 4120 in a
            ' descriptor starting at 4096 gets 24. It is written only when its text differs.
            Dim offset As Long = CLng(ValTollerante_BinEsaDecSeparatori(FieldText(row, "Address"))) - descrittori(descriptorIndex).partenza
            If FieldText(row, "OffsetByte") <> CStr(offset) Then row("OffsetByte") = offset
        Next
    End Sub

    ''' <summary>
    ''' Prefixes of the ELF symbols the validation skips (ELFData ExcludedPrefixes, separated by
    ''' spaces, commas or semicolons).
    ''' </summary>
    Public Function GetExcludedPrefixesList() As List(Of String)
        Dim list As New List(Of String)
        If DeviceDataSet.Tables.Contains("ELFData") AndAlso DeviceDataSet.Tables("ELFData").Rows.Count > 0 Then
            ' Only the first ELFData row is read. Empty pieces are dropped, so "a b,,c" gives
            ' three prefixes.
            For Each prefix As String In FieldText(DeviceDataSet.Tables("ELFData").Rows(0), "ExcludedPrefixes").Split({" "c, ","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
                list.Add(prefix)
            Next
        End If
        Return list
    End Function

    Public Function GetUseIncludedAddressRangesList() As Boolean
        If Not DeviceDataSet.Tables.Contains("ELFData") OrElse Not DeviceDataSet.Tables("ELFData").Columns.Contains("UseIncludedAddressRanges") Then Return False
        Dim value As Object = DeviceDataSet.Tables("ELFData").Rows(0)("UseIncludedAddressRanges")
        Return Not IsDBNull(value) AndAlso CBool(value)
    End Function

    ''' <summary>
    ''' Address ranges of the ELF symbols the validation keeps (ELFData IncludedAddressRanges,
    ''' "start-end" pairs in hex or decimal separated by commas or semicolons). A pair that cannot
    ''' be read sets isError and is left out.
    ''' </summary>
    Public Function GetAddressRangesList(Optional ByRef isError As Boolean = False) As List(Of AddressRange)
        isError = False
        Dim list As New List(Of AddressRange)
        ' With no ELFData rows the list is empty and isError stays False.
        If Not DeviceDataSet.Tables.Contains("ELFData") OrElse DeviceDataSet.Tables("ELFData").Rows.Count = 0 Then Return list
        For Each pair As String In FieldText(DeviceDataSet.Tables("ELFData").Rows(0), "IncludedAddressRanges").Split({","c, ";"c}, StringSplitOptions.RemoveEmptyEntries)
            ' Each piece must split into exactly two ends: in "100-200;300" the first pair is
            ' kept, while "300" sets isError and is skipped.
            Dim ends As String() = pair.Split("-"c)
            Dim startError, endError As Boolean
            If ends.Length <> 2 Then
                isError = True
                Continue For
            End If
            Dim startAddress As Double = ValTollerante_BinEsaDecSeparatori(ends(0).Trim, startError)
            Dim endAddress As Double = ValTollerante_BinEsaDecSeparatori(ends(1).Trim, endError)
            ' Unreadable ends, reversed pairs, negative starts and ends above UInteger.MaxValue
            ' are rejected before CUInt, so the conversion cannot overflow.
            If startError Or endError Or endAddress < startAddress Or startAddress < 0 Or endAddress > UInteger.MaxValue Then
                isError = True
                Continue For
            End If
            Dim range As AddressRange
            range.startAddress = CUInt(startAddress)
            range.endAddress = CUInt(endAddress)
            list.Add(range)
        Next
        Return list
    End Function

    Public Function Get_ArrayGroupingFlag(ByVal dataSet As DataSet) As Boolean
        ' A missing table, column or row gives False.
        If Not dataSet.Tables.Contains("ELFData") OrElse Not dataSet.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") OrElse dataSet.Tables("ELFData").Rows.Count = 0 Then Return False
        Dim value As Object = dataSet.Tables("ELFData").Rows(0)("ArrayGroupingFlag")
        Return Not IsDBNull(value) AndAlso CBool(value)
    End Function

    ''' <summary>
    ''' The symbols the database uses (FactoryName, address, element size and table), arrays only
    ''' with includeArrays and only the channels with onlyReadOnlyData.
    ''' </summary>
    Public Sub CreazioneListaSimboliUtilizzati(ByVal includeArrays As Boolean, ByVal onlyReadOnlyData As Boolean)
        ' The container is rebuilt from scratch. Tables are visited in DataSet order and the first
        ' row with a given FactoryName wins; later duplicates and empty names are ignored.
        ContenitoreVolatileGenerale.Clear()
        For Each table As DataTable In DeviceDataSet.Tables
            If Not (table.Columns.Contains("FactoryName") And table.Columns.Contains("Address")) Then Continue For
            ' With onlyReadOnlyData every table except Channels is skipped.
            If onlyReadOnlyData And table.TableName <> "Channels" Then Continue For
            For Each row As DataRow In table.Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                ' Without includeArrays, rows flagged IsArray are left out; a DBNull flag counts
                ' as not an array.
                If Not includeArrays AndAlso table.Columns.Contains("IsArray") AndAlso Not IsDBNull(row("IsArray")) AndAlso CBool(row("IsArray")) Then Continue For
                Dim name As String = FieldText(row, "FactoryName")
                If name = "" OrElse ContenitoreVolatileGenerale.ContainsKey(name) Then Continue For
                Dim element As ElementoVolatileInUso
                element.Address = FieldText(row, "Address")
                ' Tables without NByteSingleValue use NByte as the element size.
                element.NByteSingleValue = CInt(Val(FieldText(row, If(table.Columns.Contains("NByteSingleValue"), "NByteSingleValue", "NByte"))))
                element.UsedInInternalName = table.TableName
                ContenitoreVolatileGenerale.Add(name, element)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Channel of each TabAdr, rebuilt after the channels change.
    ''' </summary>
    Public ReadOnly MappaITS As New Dictionary(Of Integer, String)

    ''' <summary>
    ''' Channels are read before VirtualChannels, and the first FactoryName seen for a TabAdr is
    ''' kept. An empty TabAdr reads as 0 through Val.
    ''' </summary>
    Public Sub CreaMappaITS()
        MappaITS.Clear()
        For Each table As String In {"Channels", "VirtualChannels"}
            If Not DeviceDataSet.Tables.Contains(table) OrElse Not DeviceDataSet.Tables(table).Columns.Contains("TabAdr") Then Continue For
            For Each row As DataRow In DeviceDataSet.Tables(table).Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim tabAdr As Integer = CInt(Val(FieldText(row, "TabAdr")))
                If Not MappaITS.ContainsKey(tabAdr) Then MappaITS.Add(tabAdr, FieldText(row, "FactoryName"))
            Next
        Next
    End Sub

    ''' <summary>
    ''' Channels of an ELF-bound device are numbered by their position.
    ''' </summary>
    Public Sub RicreaTabAdrComeProgressivoSoloSeElfOriented()
        ' Devices not bound to an ELF keep their TabAdr numbers.
        If Not ElfOriented OrElse Not DeviceDataSet.Tables("Channels").Columns.Contains("TabAdr") Then Return
        Dim tabAdr As Integer = 0
        For Each row As DataRow In DeviceDataSet.Tables("Channels").Rows
            ' Deleted rows take no number: rows A, deleted B and C get 0 and 1.
            If row.RowState = DataRowState.Deleted Then Continue For
            ' The field is written only when its text differs, so rows already in sequence are not
            ' modified.
            If FieldText(row, "TabAdr") <> CStr(tabAdr) Then row("TabAdr") = tabAdr
            tabAdr += 1
        Next
        ' The map is rebuilt because the TabAdr numbers it is keyed on may have changed.
        CreaMappaITS()
    End Sub

End Class
End Namespace
