' Builds one ordered, gap-free array of OggettoDescrittoreClassFromDatabase items that covers the
' calibration memory of a device from byte 0 upward, using the calibration rows of a DataSet.
' RicavaOggettiSenzaBuchi reads the limit, value, shared-axis, curve, map and cuboid tables in
' that order, always selecting rows through SelectionFilter, and fills one descriptor per row.
' Rows whose scale, breakpoint row, breakpoint count or array conversion fails go through
' SpostaInOggettiErrati into OggettiErrati instead. The kept items are sorted by offset, any item
' that starts inside the one before it is also moved to the error list, and every hole between
' neighbours is filled with generated spare entries. Shared-axis references are resolved by
' FactoryName twice: once on the sorted list and again on the final array, because inserting
' spares shifts every position.
Imports System.Numerics
Imports System.Math

Imports System.Drawing.Color

Imports LandaVik.SluValore
Imports LandaVik.frmASCIITableClass
Imports LandaVik.frmHexClass
Imports LandaVik.ECUMemValueClass
Imports LandaVik.ByteBitClass
Imports LandaVik.StringModule
Imports LandaVik.ClipboardModule
Imports LandaVik.SfidaParametri

Imports DWTCollLibrary
Imports TSRArrayString
Imports TSRArrayStringSorted
Imports ciCollection
Imports GallaNor.DatabaseOggettoDescrittore
Imports LandaVik.IMeasuredVariableClass
Imports ECTSCLibrary

Partial Public Module ECTCalibrationMethods
    ''' <summary>
    ''' Replaces both ByRef arrays rather than appending to them: OggettiErrati starts empty, and
    ''' OggettiSenzaBuchi is rebuilt with items from slot 1, leaving slot 0 unassigned.
    ''' CalibrationTypeID, OnlyOpen, OnlyWithAsapName and commonExtraFilter reach the row selection
    ''' only through SelectionFilter; CalibrationTypeID is also handed to the scale and array
    ''' helpers. SenzaChecksum drops value rows of type 10. Every table read here must exist, except
    ''' CalibrationSharedAxes, and each row must hold the columns its type reads, or the
    ''' CInt/CDbl/CStr conversions throw.
    ''' </summary>
    Public Sub RicavaOggettiSenzaBuchi(ByVal DeviceDataSet As DataSet,
                                      ByRef OggettiSenzaBuchi() As OggettoDescrittoreClassFromDatabase,
                                      ByRef OggettiErrati() As OggettoDescrittoreClassFromDatabase,
                                      ByVal CalibrationTypeID As String,
                                      ByVal OnlyOpen As Boolean,
                                      ByVal OnlyWithAsapName As Boolean,
                                      ByVal commonExtraFilter As String,
                                      Optional ByVal SenzaChecksum As Boolean = False)

        ' Index is reused for several jobs: the slot loop, the language loops, the shared-axis
        ' pass, and the cursor of the overlap scan. Its value straight after the shared-axis pass
        ' also sizes OggettiSenzaBuchi, so code placed between that loop and the ReDim changes the
        ' output capacity.
        Dim Index As Integer
        ' Starts at -1 to match the empty OggettiErrati and is handed to every
        ' SpostaInOggettiErrati call, both during row loading and during the overlap scan.
        Dim IndexErr As Integer
        Dim accessibile As Boolean
        ' Index of the last filled slot in Oggetti. Each accepted row increments it before filling
        ' its slot, and each rejection decrements it, so the next row writes into the same slot.
        ' After the last table it equals the number of kept items.
        Dim adi As Integer
        Dim Oggetti() As OggettoDescrittoreClassFromDatabase
        ' Byte and bit position where the last emitted item ends. The gap before the next item is
        ' measured from here, so starting at 0.0 means a first item at byte 5 gets a 5-byte spare
        ' in front of it.
        Dim Destinazione As ByteBitClass
        ' Distance from Destinazione to the start of the current item, counted in bytes with bits
        ' as eighths. For example, from byte 10 bit 3 to byte 12 bit 0 it is 12.0 - 10.375 =
        ' 1.625.
        Dim offset_in_bytes As Double
        ' spare counts the entries written to OggettiSenzaBuchi, both generated fillers and real
        ' items, and is the index of the last one written; count is the bit length of a bit
        ' filler.
        Dim spare, count As Integer
        ' Whole-byte length of a byte filler: the difference between the start byte of the next
        ' item and Destinazione.QByte.
        Dim spare_finale As Integer

        ' Upper bound on the number of items, summed from the selected rows of every table before
        ' any row is read.
        Dim max As Integer

        adi = 0

        IndexErr = -1


        ' Reads the first row of the Microchip table, so that table must hold at least one row and
        ' MC_LSBMSB must convert to Boolean, or the call throws before anything is built.
        accessibile = CBool(DeviceDataSet.Tables("Microchip").Rows(0)("MC_LSBMSB"))

        ' An upper bound of -1 gives an empty array, so every entry of OggettiErrati after the
        ' call comes from this run.
        ReDim OggettiErrati(-1)
        ' Counts the rows of each table using the same filter that the loops below use, so every
        ' row that can become an item has a slot. For example, 2 limits, 10 values, 4 curves, 3
        ' maps and 0 cuboids give max = 19, which means slots 1..19. Slots left unused by skipped
        ' or rejected rows are trimmed at the end of loading.
        max = DeviceDataSet.Tables("CalibrationLimits").Select(SelectionFilter(DeviceDataSet.Tables("CalibrationLimits"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length +
            DeviceDataSet.Tables("CalibrationValues").Select(SelectionFilter(DeviceDataSet.Tables("CalibrationValues"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length +
            DeviceDataSet.Tables("CalibrationCurves").Select(SelectionFilter(DeviceDataSet.Tables("CalibrationCurves"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length +
            DeviceDataSet.Tables("CalibrationMaps").Select(SelectionFilter(DeviceDataSet.Tables("CalibrationMaps"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length +
            DeviceDataSet.Tables("CalibrationCuboids").Select(SelectionFilter(DeviceDataSet.Tables("CalibrationCuboids"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length
        ' The shared-axis table is optional. It is counted only when present, matching the guarded
        ' loop that reads it further down.
        If DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
            max += DeviceDataSet.Tables("CalibrationSharedAxes").Select(SelectionFilter(DeviceDataSet.Tables("CalibrationSharedAxes"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter)).Length
        End If
        ' ReDim with max gives slots 0..max; items are kept 1-based, so slot 0 is never filled.
        ReDim Oggetti(max)

        ' Every item slot gets a fresh descriptor before any row is read; the table loops only
        ' write fields into these objects. Slot 0 stays Nothing.
        For Index = 1 To UBound(Oggetti)
            Oggetti(Index) = New OggettoDescrittoreClassFromDatabase
        Next


        ' Each limit row becomes one item: riga 2 carries the limit's FactoryName and format,
        ' while riga 3 and riga 4 hold its edit range and extra bounds. No OffsetBit or NBit
        ' columns are read here, so limits always sit on whole bytes.
        For Each CalibrationLimitsRow As DataRow In DeviceDataSet.Tables("CalibrationLimits").Select(
            SelectionFilter(DeviceDataSet.Tables("CalibrationLimits"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

            adi = adi + 1
            ' GroupID is upper-cased and then split on ";", so "a;b" becomes the two groups A and
            ' B. A single name gives a one-element list.
            Oggetti(adi).groupList = Split(StringaNonNull(CalibrationLimitsRow, "GroupID").ToUpper, ";")
            Oggetti(adi).FactoryName = CStr(CalibrationLimitsRow("FactoryName"))
            Oggetti(adi).Unita = CStr(CalibrationLimitsRow("Unit"))

            ' Exportable and Notes are optional columns. When a column is missing, the descriptor
            ' keeps whatever default it already has.
            If CalibrationLimitsRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationLimitsRow("Exportable"))
            If CalibrationLimitsRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationLimitsRow("Notes"))

            ' The raw Type is stored in tipo, and the Select Case below branches on the same
            ' column.
            Oggetti(adi).tipo = CShort(CalibrationLimitsRow("Type"))
            ' Columns DescL0..DescL(n-1) fill DescrizioneOggetto(1..n). Str puts a leading space
            ' before non-negative numbers, so Trim is needed to get "DescL0". A later language
            ' that is missing or blank falls back to slot 1: DescL0 "Pressure" with no DescL1
            ' gives slot 2 "Pressure". A blank slot 1 stays blank.
            For Index = 1 To UBound(Oggetti(adi).DescrizioneOggetto)
                Dim NomeCorrente As String = "DescL" & Trim(Str(Index - 1))
                If CalibrationLimitsRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DescrizioneOggetto(Index) = CStr(CalibrationLimitsRow(NomeCorrente))
                    ' Only slots above 1 copy the fallback, because slot 1 is the source that the
                    ' other languages copy from.
                    If Trim(Oggetti(adi).DescrizioneOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                    End If
                End If
            Next Index

            ' Same language fill and fallback to slot 1 as for descriptions, but using the
            ' VarNameL0..VarNameL(n-1) columns and DisplayIdentifierOggetto.
            For Index = 1 To UBound(Oggetti(adi).DisplayIdentifierOggetto)
                Dim NomeCorrente As String = "VarNameL" & Trim(Str(Index - 1))
                If CalibrationLimitsRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DisplayIdentifierOggetto(Index) = CStr(CalibrationLimitsRow(NomeCorrente))
                    If Trim(Oggetti(adi).DisplayIdentifierOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                    End If
                End If
            Next Index
            ' Address and ASAP3UsesELFAddress are optional; the address text goes through ValEsa
            ' before it is stored.
            If CalibrationLimitsRow.Table.Columns.Contains("Address") Then Oggetti(adi).Address = ValEsa(CStr(CalibrationLimitsRow("Address")))
            If CalibrationLimitsRow.Table.Columns.Contains("ASAP3UsesELFAddress") Then Oggetti(adi).ASAP3UsesELFAddress = CBool(CalibrationLimitsRow("ASAP3UsesELFAddress"))

            ' A limit starts at OffsetByte with bit 0 and spans NByte whole bytes with no extra
            ' bits. The overlap scan and the gap filler later read exactly these two fields.
            Oggetti(adi).byte_inizio.QByte = CInt(CalibrationLimitsRow("OffsetByte"))
            Oggetti(adi).byte_inizio.QBit = 0
            Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationLimitsRow("NByte"))
            Oggetti(adi).lunghezza_in_bytes.QBit = 0
            ' One limit is a single value, so its per-element size equals its total size. CByte
            ' throws for an NByte above 255.
            Oggetti(adi).BytesSingolaVar = CByte(CalibrationLimitsRow("NByte"))

            Oggetti(adi).riga(1).Assoluto = True                           ' riga 1: Nome sensore
            Oggetti(adi).riga(2).Assoluto = True                           ' Riga 2: ParameterLimit FactoryName
            Oggetti(adi).riga(3).Assoluto = True                           ' Riga 3: Lower Absolute Limit
            Oggetti(adi).riga(4).Assoluto = True                           ' Riga 4: Upper Absolute Limit

            ' "-" marks rows that carry no named variable; only riga 2 gets a real name, the
            ' limit's FactoryName.
            Oggetti(adi).riga(1).VarName = "-"
            Oggetti(adi).riga(2).VarName = CStr(CalibrationLimitsRow("FactoryName"))
            Oggetti(adi).riga(3).VarName = "-"
            Oggetti(adi).riga(4).VarName = "-"

            Oggetti(adi).riga(2).Format = CStr(CalibrationLimitsRow("Format"))

            ' Types 12 and 22 read the edit range into riga 3 and ZN1/ZN2 into riga 4. Types 13
            ' and 23 read only the edit range. Every other type also reads XD1/XD2 into riga 3, so
            ' those columns must exist for them.
            Select Case CInt(CalibrationLimitsRow("Type"))
                Case 12, 22
                    Oggetti(adi).riga(3).MinEdit = CDbl(CalibrationLimitsRow("MinEdit"))
                    Oggetti(adi).riga(3).MaxEdit = CDbl(CalibrationLimitsRow("MaxEdit"))
                    Oggetti(adi).riga(4).ZN1 = CDbl(CalibrationLimitsRow("ZN1"))
                    Oggetti(adi).riga(4).ZN2 = CDbl(CalibrationLimitsRow("ZN2"))
                Case 13, 23
                    Oggetti(adi).riga(3).MinEdit = CDbl(CalibrationLimitsRow("MinEdit"))
                    Oggetti(adi).riga(3).MaxEdit = CDbl(CalibrationLimitsRow("MaxEdit"))
                Case Else
                    Oggetti(adi).riga(3).MinEdit = CDbl(CalibrationLimitsRow("MinEdit"))
                    Oggetti(adi).riga(3).MaxEdit = CDbl(CalibrationLimitsRow("MaxEdit"))
                    Oggetti(adi).riga(3).XD1 = CDbl(CalibrationLimitsRow("XD1"))
                    Oggetti(adi).riga(3).XD2 = CDbl(CalibrationLimitsRow("XD2"))
            End Select
        Next

        ' Each value row becomes a single-variable item, or a string, option, bit or similar item,
        ' depending on Type; its value lives in riga 2.
        For Each CalibrationValuesRow As DataRow In DeviceDataSet.Tables("CalibrationValues").Select(
            SelectionFilter(DeviceDataSet.Tables("CalibrationValues"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

            ' With SenzaChecksum set, a type-10 row is skipped before adi advances, so it takes no
            ' slot. Its share of max simply stays unused.
            If SenzaChecksum AndAlso CShort(CalibrationValuesRow("Type")) = 10 Then Continue For

            adi = adi + 1
            Oggetti(adi).groupList = Split(StringaNonNull(CalibrationValuesRow, "GroupID").ToUpper, ";")
            Oggetti(adi).FactoryName = CStr(CalibrationValuesRow("FactoryName"))
            ' ASAPName is optional. Without the column, the descriptor keeps its default.
            If CalibrationValuesRow.Table.Columns.Contains("ASAPName") Then Oggetti(adi).ASAPName = CStr(CalibrationValuesRow("ASAPName"))

            ' Var_Unit feeds both the item unit here and riga 2's unit below.
            Oggetti(adi).Unita = CStr(CalibrationValuesRow("Var_Unit"))

            If CalibrationValuesRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationValuesRow("Exportable"))
            If CalibrationValuesRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationValuesRow("Notes"))

            Oggetti(adi).tipo = CShort(CalibrationValuesRow("Type"))
            ' SubType and Var_RepresentationType are read only when the table has these columns.
            ' The representation type also picks the edit range for type 1 further down.
            If DeviceDataSet.Tables("CalibrationValues").Columns.Contains("SubType") Then Oggetti(adi).SubType = CUShort(CalibrationValuesRow("SubType"))
            If DeviceDataSet.Tables("CalibrationValues").Columns.Contains("Var_RepresentationType") Then Oggetti(adi).Representation_for_256_type = CInt(CalibrationValuesRow("Var_RepresentationType"))
            ' Same DescL language fill as for limits: a missing or blank later language copies
            ' slot 1.
            For Index = 1 To UBound(Oggetti(adi).DescrizioneOggetto)
                Dim NomeCorrente As String = "DescL" & Trim(Str(Index - 1))
                If CalibrationValuesRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DescrizioneOggetto(Index) = CStr(CalibrationValuesRow(NomeCorrente))
                    If Trim(Oggetti(adi).DescrizioneOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                    End If
                End If
            Next Index

            ' Same VarNameL fill as for limits, into DisplayIdentifierOggetto.
            For Index = 1 To UBound(Oggetti(adi).DisplayIdentifierOggetto)
                Dim NomeCorrente As String = "VarNameL" & Trim(Str(Index - 1))
                If CalibrationValuesRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DisplayIdentifierOggetto(Index) = CStr(CalibrationValuesRow(NomeCorrente))
                    If Trim(Oggetti(adi).DisplayIdentifierOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                    End If
                End If
            Next Index
            If CalibrationValuesRow.Table.Columns.Contains("Address") Then Oggetti(adi).Address = ValEsa(CStr(CalibrationValuesRow("Address")))
            If CalibrationValuesRow.Table.Columns.Contains("ASAP3UsesELFAddress") Then Oggetti(adi).ASAP3UsesELFAddress = CBool(CalibrationValuesRow("ASAP3UsesELFAddress"))

            ' Unlike limits, value rows carry a bit offset and a bit length, which the overlap
            ' scan and the gap filler read. NByteSingleValue is the size of one element, as
            ' distinct from the total NByte.
            Oggetti(adi).byte_inizio.QByte = CInt(CalibrationValuesRow("OffsetByte"))
            Oggetti(adi).byte_inizio.QBit = CByte(CalibrationValuesRow("OffsetBit"))
            Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationValuesRow("NByte"))
            Oggetti(adi).lunghezza_in_bytes.QBit = CByte(CalibrationValuesRow("NBit"))
            Oggetti(adi).BytesSingolaVar = CByte(CalibrationValuesRow("NByteSingleValue"))
            Oggetti(adi).Signed = CBool(CalibrationValuesRow("Signed"))

            ' The four rows are marked the same way for every item kind. Only the VarName, Format
            ' and range fields set afterwards differ by type.
            Oggetti(adi).riga(1).Assoluto = True                           ' riga 1: Nome sensore
            Oggetti(adi).riga(2).Assoluto = True                           ' Riga 2: Valore della variabile
            Oggetti(adi).riga(3).Assoluto = True                           ' Riga 3: Break Point
            Oggetti(adi).riga(4).Assoluto = True                           ' Riga 4: ParameterLimit

            Oggetti(adi).riga(1).VarName = "-"
            Oggetti(adi).riga(2).VarName = "-"
            Oggetti(adi).riga(3).VarName = "-"
            Oggetti(adi).riga(4).VarName = "-"
            ' riga 2 is where the variable's value is shown, so it takes the format and unit of
            ' the value columns.
            Oggetti(adi).riga(2).Format = CStr(CalibrationValuesRow("Var_Format"))
            Oggetti(adi).riga(2).Unita = CStr(CalibrationValuesRow("Var_Unit"))

            If CalibrationValuesRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationValuesRow("Exportable"))
            If CalibrationValuesRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationValuesRow("Notes"))

            ' Branches on the stored tipo. Types not listed here keep only the common fields
            ' filled above.
            Select Case Oggetti(adi).tipo
                ' Type 1: a scale is looked up through RicavaOggettiDescrittore_GetScala with the
                ' "Var_" column prefix and written into riga 2. A False result rejects the row.
                Case 1
                    Oggetti(adi).riga(2).VarName = CStr(CalibrationValuesRow("FactoryName"))
                    If RicavaOggettiDescrittore_GetScala(
                        DeviceDataSet, CalibrationTypeID, CalibrationValuesRow, "Var_", Oggetti(adi), 2) Then
                        ' Only NByte 4 changes anything beyond what was set above, and only
                        ' together with ELFVarType 3, where it marks the value as floating point.
                        ' Because And does not short-circuit, ELFVarType is read whenever NByte is
                        ' neither 1 nor 2.
                        If CInt(CalibrationValuesRow("NByte")) = 1 Then
                            Oggetti(adi).lunghezza_in_bytes.QByte = 1
                        ElseIf CInt(CalibrationValuesRow("NByte")) = 2 Then
                            Oggetti(adi).lunghezza_in_bytes.QByte = 2
                        ElseIf CInt(CalibrationValuesRow("NByte")) = 4 And CInt(CalibrationValuesRow("ELFVarType")) = 3 Then
                            Oggetti(adi).lunghezza_in_bytes.QByte = 4
                            Oggetti(adi).FloatValue = True
                        End If
                        If CalibrationValuesRow.Table.Columns.Contains("Var_RepresentationType") Then
                            Dim ChRepresentation_t As Integer = CInt(CalibrationValuesRow("Var_RepresentationType"))
                            ' Representation 0 or 256 uses the row's own Var_MinEdit and
                            ' Var_MaxEdit. Any other representation allows the full unsigned raw
                            ' range 0..256^BytesSingolaVar - 1, for example 0..65535 for 2 bytes.
                            ' Without the column, the row's range is used.
                            If ChRepresentation_t = 0 OrElse ChRepresentation_t = 256 Then
                                Oggetti(adi).riga(2).MinEdit = CDbl(CalibrationValuesRow("Var_MinEdit"))
                                Oggetti(adi).riga(2).MaxEdit = CDbl(CalibrationValuesRow("Var_MaxEdit"))
                            Else
                                Oggetti(adi).riga(2).MinEdit = 0
                                Oggetti(adi).riga(2).MaxEdit = 256 ^ Oggetti(adi).BytesSingolaVar - 1
                            End If
                        Else
                            Oggetti(adi).riga(2).MinEdit = CDbl(CalibrationValuesRow("Var_MinEdit"))
                            Oggetti(adi).riga(2).MaxEdit = CDbl(CalibrationValuesRow("Var_MaxEdit"))
                        End If
                    Else
                        ' A rejected item is handed to SpostaInOggettiErrati, and adi steps back,
                        ' so the next row is written into slot adi again.
                        SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                        adi = adi - 1
                    End If
                ' Type 9 also takes a scale into riga 2 and is rejected when no scale is found.
                ' Its length comes from both NByte and NBit, and the edit range always comes from
                ' the row.
                Case 9
                    Oggetti(adi).riga(2).VarName = CStr(CalibrationValuesRow("FactoryName"))
                    If RicavaOggettiDescrittore_GetScala(
                        DeviceDataSet, CalibrationTypeID, CalibrationValuesRow, "Var_", Oggetti(adi), 2) Then
                        Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationValuesRow("NByte"))
                        Oggetti(adi).lunghezza_in_bytes.QBit = CByte(CalibrationValuesRow("NBit"))
                        Oggetti(adi).riga(2).MinEdit = CDbl(CalibrationValuesRow("Var_MinEdit"))
                        Oggetti(adi).riga(2).MaxEdit = CDbl(CalibrationValuesRow("Var_MaxEdit"))
                    Else
                        SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                        adi = adi - 1
                    End If
                ' Types 6 and 51 are given a byte length from NByte and a name on riga 2, with no
                ' scale lookup.
                Case 6, 51   ' Stringa, opzione generica
                    Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationValuesRow("NByte"))
                    Oggetti(adi).riga(2).VarName = CStr(CalibrationValuesRow("FactoryName"))
                ' Type 50 is handled the same way as 6 and 51: a byte length and a riga 2 name,
                ' with no scale.
                Case 50   ' factory data ecu
                    Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationValuesRow("NByte"))
                    Oggetti(adi).riga(2).VarName = CStr(CalibrationValuesRow("FactoryName"))
                ' Type 52 only takes its bit length. riga 2 keeps "-" as its name.
                Case 52   ' Bit
                    Oggetti(adi).lunghezza_in_bytes.QBit = CByte(CalibrationValuesRow("NBit"))
            End Select
        Next

        ' Shared axes are one-dimensional items flagged AsseCondiviso. Curves and maps refer to
        ' them later by FactoryName through Bp1SharedAxes_FactoryName and
        ' Bp2SharedAxes_FactoryName.
        If DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
            For Each CalibrationSharedAxesRow As DataRow In DeviceDataSet.Tables("CalibrationSharedAxes").Select(
            SelectionFilter(DeviceDataSet.Tables("CalibrationSharedAxes"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

                adi = adi + 1
                Oggetti(adi).AsseCondiviso = True
                Oggetti(adi).tipondim = 1
                Oggetti(adi).groupList = Split(StringaNonNull(CalibrationSharedAxesRow, "GroupID").ToUpper, ";")
                Oggetti(adi).FactoryName = CStr(CalibrationSharedAxesRow("FactoryName"))
                If CalibrationSharedAxesRow.Table.Columns.Contains("ASAPName") Then Oggetti(adi).ASAPName = CStr(CalibrationSharedAxesRow("ASAPName"))

                If CalibrationSharedAxesRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationSharedAxesRow("Exportable"))
                If CalibrationSharedAxesRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationSharedAxesRow("Notes"))

                Oggetti(adi).tipo = CShort(CalibrationSharedAxesRow("Type"))
                ' Same DescL language fill, with the fallback to slot 1.
                For Index = 1 To UBound(Oggetti(adi).DescrizioneOggetto)
                    Dim NomeCorrente As String = "DescL" & Trim(Str(Index - 1))
                    If CalibrationSharedAxesRow.Table.Columns.Contains(NomeCorrente) Then
                        Oggetti(adi).DescrizioneOggetto(Index) = CStr(CalibrationSharedAxesRow(NomeCorrente))
                        If Trim(Oggetti(adi).DescrizioneOggetto(Index)) = "" Then
                            If Index > 1 Then
                                Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                            End If
                        End If
                    Else
                        If Index > 1 Then
                            Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                        End If
                    End If
                Next Index

                ' Same VarNameL language fill into DisplayIdentifierOggetto.
                For Index = 1 To UBound(Oggetti(adi).DisplayIdentifierOggetto)
                    Dim NomeCorrente As String = "VarNameL" & Trim(Str(Index - 1))
                    If CalibrationSharedAxesRow.Table.Columns.Contains(NomeCorrente) Then
                        Oggetti(adi).DisplayIdentifierOggetto(Index) = CStr(CalibrationSharedAxesRow(NomeCorrente))
                        If Trim(Oggetti(adi).DisplayIdentifierOggetto(Index)) = "" Then
                            If Index > 1 Then
                                Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                            End If
                        End If
                    Else
                        If Index > 1 Then
                            Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                        End If
                    End If
                Next Index
                If CalibrationSharedAxesRow.Table.Columns.Contains("Address") Then Oggetti(adi).Address = ValEsa(CStr(CalibrationSharedAxesRow("Address")))
                If CalibrationSharedAxesRow.Table.Columns.Contains("ASAP3UsesELFAddress") Then Oggetti(adi).ASAP3UsesELFAddress = CBool(CalibrationSharedAxesRow("ASAP3UsesELFAddress"))

                ' NBit is not read for shared axes, so their bit length stays at the descriptor's
                ' default.
                Oggetti(adi).byte_inizio.QByte = CInt(CalibrationSharedAxesRow("OffsetByte"))
                Oggetti(adi).byte_inizio.QBit = CByte(CalibrationSharedAxesRow("OffsetBit"))
                Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationSharedAxesRow("NByte"))
                Oggetti(adi).BytesSingolaVar = CByte(CalibrationSharedAxesRow("NByteSingleValue"))
                Oggetti(adi).Signed = CBool(CalibrationSharedAxesRow("Signed"))

                Oggetti(adi).riga(1).Assoluto = True                           ' riga 1: Nome sensore
                Oggetti(adi).riga(2).Assoluto = True                           ' Riga 2: Valore della variabile
                Oggetti(adi).riga(3).Assoluto = True                           ' Riga 3: Break Point
                Oggetti(adi).riga(4).Assoluto = True                           ' Riga 4: ParameterLimit

                Oggetti(adi).riga(1).VarName = "-"
                Oggetti(adi).riga(2).VarName = "-"
                Oggetti(adi).riga(3).VarName = "-"
                Oggetti(adi).riga(4).VarName = "-"

                ' GetBpRow gets the "BreakPoint1_" base name and the prefix and shared-axis flag
                ' variables, and returns the row that holds the breakpoint data. Format, Unit,
                ' Count and Monotonicity are then read from that row under the NColonna prefix.
                Dim BpASAPNameBase As String = "BreakPoint1_"
                Dim NColonna As String = ""
                Dim BpArrayConAssiCondivisi As Boolean = False
                Dim CalibrationSharedAxesBpRow As DataRow = GetBpRow(CalibrationSharedAxesRow, BpASAPNameBase, NColonna, BpArrayConAssiCondivisi)

                ' With no breakpoint row the axis cannot be described, so it is moved to the
                ' errors and its slot is reused.
                If CalibrationSharedAxesBpRow Is Nothing Then

                    SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                    adi -= 1
                    Continue For

                Else
                    Oggetti(adi).riga(3).Format = CStr(CalibrationSharedAxesBpRow(NColonna & "Format"))
                    Oggetti(adi).riga(3).Unita = CStr(CalibrationSharedAxesBpRow(NColonna & "Unit"))

                    ' An axis with zero breakpoints is rejected. Format and Unit have already been
                    ' written to riga 3, but the slot is reused anyway.
                    If CInt(CalibrationSharedAxesBpRow(NColonna & "Count")) = 0 Then

                        SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                        adi -= 1
                        Continue For

                    Else

                        ' Only types 60 and 61 get a count, a monotonicity and a converted
                        ' breakpoint array in riga 3. A shared axis of any other type is kept
                        ' without array conversion.
                        Select Case Oggetti(adi).tipo

                            Case 60, 61

                                Oggetti(adi).Bp1Count = CInt(CalibrationSharedAxesBpRow(NColonna & "Count"))
                                Oggetti(adi).Bp1Monotonicity = CInt(CalibrationSharedAxesBpRow(NColonna & "Monotonicity"))
                                Oggetti(adi).riga(1).VarName = CStr(CalibrationSharedAxesRow("FactoryName"))
                                ' ConvertiRigaArray reads the breakpoint columns under NColonna
                                ' into riga 3, and a False result rejects the axis.
                                If Not ConvertiRigaArray(
                                                DeviceDataSet, CalibrationTypeID, CalibrationSharedAxesBpRow, NColonna, 3, Oggetti, adi) Then
                                    SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                    adi -= 1
                                    Continue For
                                End If

                        End Select

                    End If
                End If
            Next
        End If

        ' Each curve is a one-dimensional item: its values go into riga 2 and its single
        ' breakpoint axis into riga 3. The axis may sit in the curve row itself or in a shared
        ' axis that GetBpRow finds.
        For Each CalibrationCurvesRow As DataRow In DeviceDataSet.Tables("CalibrationCurves").Select(
            SelectionFilter(DeviceDataSet.Tables("CalibrationCurves"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

            adi = adi + 1
            Oggetti(adi).tipondim = 1
            Oggetti(adi).groupList = Split(StringaNonNull(CalibrationCurvesRow, "GroupID").ToUpper, ";")
            Oggetti(adi).FactoryName = CStr(CalibrationCurvesRow("FactoryName"))
            If CalibrationCurvesRow.Table.Columns.Contains("ASAPName") Then Oggetti(adi).ASAPName = CStr(CalibrationCurvesRow("ASAPName"))

            Oggetti(adi).Unita = CStr(CalibrationCurvesRow("Var_Unit"))

            If CalibrationCurvesRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationCurvesRow("Exportable"))
            If CalibrationCurvesRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationCurvesRow("Notes"))

            Oggetti(adi).tipo = CShort(CalibrationCurvesRow("Type"))
            ' Same DescL language fill, with the fallback to slot 1.
            For Index = 1 To UBound(Oggetti(adi).DescrizioneOggetto)
                Dim NomeCorrente As String = "DescL" & Trim(Str(Index - 1))
                If CalibrationCurvesRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DescrizioneOggetto(Index) = CStr(CalibrationCurvesRow(NomeCorrente))
                    If Trim(Oggetti(adi).DescrizioneOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                    End If
                End If
            Next Index

            ' Same VarNameL language fill into DisplayIdentifierOggetto.
            For Index = 1 To UBound(Oggetti(adi).DisplayIdentifierOggetto)
                Dim NomeCorrente As String = "VarNameL" & Trim(Str(Index - 1))
                If CalibrationCurvesRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DisplayIdentifierOggetto(Index) = CStr(CalibrationCurvesRow(NomeCorrente))
                    If Trim(Oggetti(adi).DisplayIdentifierOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                    End If
                End If
            Next Index
            If CalibrationCurvesRow.Table.Columns.Contains("Address") Then Oggetti(adi).Address = ValEsa(CStr(CalibrationCurvesRow("Address")))
            If CalibrationCurvesRow.Table.Columns.Contains("ASAP3UsesELFAddress") Then Oggetti(adi).ASAP3UsesELFAddress = CBool(CalibrationCurvesRow("ASAP3UsesELFAddress"))

            ' Byte and bit offset plus NByte length. NBit is not read for curves.
            Oggetti(adi).byte_inizio.QByte = CInt(CalibrationCurvesRow("OffsetByte"))
            Oggetti(adi).byte_inizio.QBit = CByte(CalibrationCurvesRow("OffsetBit"))
            Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationCurvesRow("NByte"))
            Oggetti(adi).BytesSingolaVar = CByte(CalibrationCurvesRow("NByteSingleValue"))
            Oggetti(adi).Signed = CBool(CalibrationCurvesRow("Signed"))

            Oggetti(adi).riga(1).Assoluto = True                           ' riga 1: Nome sensore
            Oggetti(adi).riga(2).Assoluto = True                           ' Riga 2: Valore della variabile
            Oggetti(adi).riga(3).Assoluto = True                           ' Riga 3: Break Point
            Oggetti(adi).riga(4).Assoluto = True                           ' Riga 4: ParameterLimit

            Oggetti(adi).riga(1).VarName = "-"
            Oggetti(adi).riga(2).VarName = "-"
            Oggetti(adi).riga(3).VarName = "-"
            Oggetti(adi).riga(4).VarName = "-"
            Oggetti(adi).riga(2).Format = CStr(CalibrationCurvesRow("Var_Format"))
            Oggetti(adi).riga(2).Unita = CStr(CalibrationCurvesRow("Var_Unit"))

            Dim BpASAPNameBase As String = "BreakPoint1_"
            Dim NColonna As String = ""
            Dim BpArrayConAssiCondivisi As Boolean = False
            ' The breakpoint row is looked up the same way as for shared axes.
            ' BpArrayConAssiCondivisi says whether the axis belongs to another item.
            Dim CalibrationCurvesBpRow As DataRow = GetBpRow(CalibrationCurvesRow, BpASAPNameBase, NColonna, BpArrayConAssiCondivisi)

            If CalibrationCurvesBpRow Is Nothing Then

                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                adi -= 1
                Continue For

            Else
                ' For an axis taken from a shared axis, the curve records that axis's FactoryName.
                ' The two passes after sorting turn this name into an index.
                If BpArrayConAssiCondivisi Then
                    Oggetti(adi).ArrayConAssiCondivisi = True
                    Oggetti(adi).Bp1SharedAxes_FactoryName = CStr(CalibrationCurvesBpRow("FactoryName"))
                End If

                Oggetti(adi).riga(3).Format = CStr(CalibrationCurvesBpRow(NColonna & "Format"))
                Oggetti(adi).riga(3).Unita = CStr(CalibrationCurvesBpRow(NColonna & "Unit"))

                ' A zero-length axis is rejected like a missing one.
                If CInt(CalibrationCurvesBpRow(NColonna & "Count")) = 0 Then

                    SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                    adi -= 1
                    Continue For

                Else

                    Select Case Oggetti(adi).tipo

                        ' Types 72 and 74 have virtual breakpoints, so only the value array is
                        ' converted. ris1 is fixed at True, which means only the value conversion
                        ' can reject the item.
                        Case 72, 74
                            Oggetti(adi).BpVirtuali = True
                            Oggetti(adi).Bp1Count = CInt(CalibrationCurvesBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationCurvesBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).riga(1).VarName = CStr(CalibrationCurvesRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = True
                            If Not ris Or Not ris1 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                                Continue For
                            End If
                        ' Types 2 and 62 convert the values into riga 2 and the breakpoints into
                        ' riga 3. Both conversions run before the combined check.
                        Case 2, 62

                            Oggetti(adi).Bp1Count = CInt(CalibrationCurvesBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationCurvesBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).riga(1).VarName = CStr(CalibrationCurvesRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesBpRow, NColonna, 3, Oggetti, adi)
                            If Not ris Or Not ris1 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                                Continue For
                            End If
                            ' Reached only when both conversions succeeded. The range-correction
                            ' mode stored on riga 1 defaults to 3 when it is 0, and is then copied
                            ' to the item.
                            If CBool(CalibrationCurvesRow("EquiSpaced")) Then
                                Oggetti(adi).Equispaziato = True
                                If Oggetti(adi).riga(1).RangeCorrectionModeForEquiSpacedBPInRow = 0 Then Oggetti(adi).riga(1).RangeCorrectionModeForEquiSpacedBPInRow = 3
                                Oggetti(adi).RangeCorrectionModeForEquiSpacedBP = CInt(Oggetti(adi).riga(1).RangeCorrectionModeForEquiSpacedBPInRow)

                            End If

                        ' Types 4 and 64 load values and breakpoints like 2 and 62, but without
                        ' the EquiSpaced handling. As the last statements of the iteration, the
                        ' rejection needs no Continue For.
                        Case 4, 64
                            Oggetti(adi).Bp1Count = CInt(CalibrationCurvesBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationCurvesBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).riga(1).VarName = CStr(CalibrationCurvesRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesBpRow, NColonna, 3, Oggetti, adi)
                            If Not ris Or Not ris1 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                        ' Types 7 and 67 also set Isteresi on riga 1 to 1 before converting values
                        ' and breakpoints.
                        Case 7, 67
                            Oggetti(adi).Bp1Count = CInt(CalibrationCurvesBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationCurvesBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).riga(1).Isteresi = 1    ' inc quello vero del bp non viene utilizzato in uscita
                            Oggetti(adi).riga(1).VarName = CStr(CalibrationCurvesRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCurvesBpRow, NColonna, 3, Oggetti, adi)
                            If Not ris Or Not ris1 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                    End Select

                End If
            End If

        Next

        ' Each map is a two-dimensional item. Its values go into riga 2, breakpoint axis 1 into
        ' riga 3 and breakpoint axis 2 into riga 4, and each axis can come from its own shared
        ' axis.
        For Each CalibrationMapsRow As DataRow In DeviceDataSet.Tables("CalibrationMaps").Select(
            SelectionFilter(DeviceDataSet.Tables("CalibrationMaps"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

            adi = adi + 1
            Oggetti(adi).tipondim = 2
            Oggetti(adi).groupList = Split(StringaNonNull(CalibrationMapsRow, "GroupID").ToUpper, ";")
            Oggetti(adi).FactoryName = CStr(CalibrationMapsRow("FactoryName"))
            If CalibrationMapsRow.Table.Columns.Contains("ASAPName") Then Oggetti(adi).ASAPName = CStr(CalibrationMapsRow("ASAPName"))

            Oggetti(adi).Unita = CStr(CalibrationMapsRow("Var_Unit"))

            If CalibrationMapsRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationMapsRow("Exportable"))
            If CalibrationMapsRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationMapsRow("Notes"))

            Oggetti(adi).tipo = CShort(CalibrationMapsRow("Type"))
            ' Same DescL language fill, with the fallback to slot 1.
            For Index = 1 To UBound(Oggetti(adi).DescrizioneOggetto)
                Dim NomeCorrente As String = "DescL" & Trim(Str(Index - 1))
                If CalibrationMapsRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DescrizioneOggetto(Index) = CStr(CalibrationMapsRow(NomeCorrente))
                    If Trim(Oggetti(adi).DescrizioneOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                    End If
                End If
            Next Index

            ' Same VarNameL language fill into DisplayIdentifierOggetto.
            For Index = 1 To UBound(Oggetti(adi).DisplayIdentifierOggetto)
                Dim NomeCorrente As String = "VarNameL" & Trim(Str(Index - 1))
                If CalibrationMapsRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DisplayIdentifierOggetto(Index) = CStr(CalibrationMapsRow(NomeCorrente))
                    If Trim(Oggetti(adi).DisplayIdentifierOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                    End If
                End If
            Next Index
            If CalibrationMapsRow.Table.Columns.Contains("Address") Then Oggetti(adi).Address = ValEsa(CStr(CalibrationMapsRow("Address")))
            If CalibrationMapsRow.Table.Columns.Contains("ASAP3UsesELFAddress") Then Oggetti(adi).ASAP3UsesELFAddress = CBool(CalibrationMapsRow("ASAP3UsesELFAddress"))

            Oggetti(adi).byte_inizio.QByte = CInt(CalibrationMapsRow("OffsetByte"))
            Oggetti(adi).byte_inizio.QBit = CByte(CalibrationMapsRow("OffsetBit"))
            Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationMapsRow("NByte"))
            Oggetti(adi).BytesSingolaVar = CByte(CalibrationMapsRow("NByteSingleValue"))
            Oggetti(adi).Signed = CBool(CalibrationMapsRow("Signed"))

            Oggetti(adi).riga(1).Assoluto = True                           ' riga 1: Nome sensore
            Oggetti(adi).riga(2).Assoluto = True                           ' Riga 2: Valore della variabile
            Oggetti(adi).riga(3).Assoluto = True                           ' Riga 3: Break Point
            Oggetti(adi).riga(4).Assoluto = True                           ' Riga 4: ParameterLimit

            Oggetti(adi).riga(1).VarName = "-"
            Oggetti(adi).riga(2).VarName = "-"
            Oggetti(adi).riga(3).VarName = "-"
            Oggetti(adi).riga(4).VarName = "-"
            Oggetti(adi).riga(2).Format = CStr(CalibrationMapsRow("Var_Format"))
            Oggetti(adi).riga(2).Unita = CStr(CalibrationMapsRow("Var_Unit"))

            Dim BpASAPNameBase As String = "BreakPoint1_"
            Dim NColonna As String = ""
            Dim BpArrayConAssiCondivisi As Boolean = False
            Dim CalibrationMapsBpRow As DataRow = GetBpRow(CalibrationMapsRow, BpASAPNameBase, NColonna, BpArrayConAssiCondivisi)

            ' The base name is reused for the second axis, but it gets its own prefix and flag
            ' variables, so axis 1 and axis 2 can resolve to different rows.
            BpASAPNameBase = "BreakPoint2_"
            Dim NColonnaBp2 As String = ""
            Dim BpArrayConAssiCondivisiBp2 As Boolean = False
            Dim CalibrationMapsBp2Row As DataRow = GetBpRow(CalibrationMapsRow, BpASAPNameBase, NColonnaBp2, BpArrayConAssiCondivisiBp2)

            ' The map needs both axes. If either breakpoint row is missing, the item is rejected.
            If (CalibrationMapsBpRow Is Nothing) Or (CalibrationMapsBp2Row Is Nothing) Then

                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                adi -= 1
                Continue For

            Else

                ' Each axis is flagged on its own, and either one being shared sets
                ' ArrayConAssiCondivisi. Axis 1's name goes to Bp1SharedAxes_FactoryName and axis
                ' 2's to Bp2SharedAxes_FactoryName.
                If BpArrayConAssiCondivisi Then
                    Oggetti(adi).ArrayConAssiCondivisi = True
                    Oggetti(adi).Bp1SharedAxes_FactoryName = CStr(CalibrationMapsBpRow("FactoryName"))
                End If
                If BpArrayConAssiCondivisiBp2 Then
                    Oggetti(adi).ArrayConAssiCondivisi = True
                    Oggetti(adi).Bp2SharedAxes_FactoryName = CStr(CalibrationMapsBp2Row("FactoryName"))
                End If
                Oggetti(adi).riga(3).Format = CStr(CalibrationMapsBpRow(NColonna & "Format"))
                Oggetti(adi).riga(3).Unita = CStr(CalibrationMapsBpRow(NColonna & "Unit"))
                Oggetti(adi).riga(4).Format = CStr(CalibrationMapsBp2Row(NColonnaBp2 & "Format"))
                Oggetti(adi).riga(4).Unita = CStr(CalibrationMapsBp2Row(NColonnaBp2 & "Unit"))

                ' A zero count on either axis rejects the map.
                If CInt(CalibrationMapsBpRow(NColonna & "Count")) = 0 Or
                    CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Count")) = 0 Then

                    SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                    adi -= 1
                    Continue For

                Else

                    Select Case Oggetti(adi).tipo

                        ' Types 73 and 75 have virtual breakpoints: both counts are stored but
                        ' only the value array is converted. ris1 and ris2 are fixed at True.
                        Case 73, 75
                            Oggetti(adi).BpVirtuali = True
                            Oggetti(adi).Bp1Count = CInt(CalibrationMapsBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationMapsBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).Bp2Count = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Count"))
                            Oggetti(adi).Bp2Monotonicity = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Monotonicity"))

                            Oggetti(adi).riga(1).VarName = CStr(CalibrationMapsRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = True
                            Dim ris2 As Boolean = True
                            If Not ris Or Not ris1 Or Not ris2 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                        ' Types 3 and 63 set Equispaziato before converting, so a rejected map
                        ' also carries the flag. Unlike curves, no range-correction mode is set
                        ' here.
                        Case 3, 63
                            Oggetti(adi).Bp1Count = CInt(CalibrationMapsBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationMapsBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).Bp2Count = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Count"))
                            Oggetti(adi).Bp2Monotonicity = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Monotonicity"))

                            Oggetti(adi).riga(1).VarName = CStr(CalibrationMapsRow("FactoryName"))
                            If CBool(CalibrationMapsRow("EquiSpaced")) Then
                                Oggetti(adi).Equispaziato = True
                            End If
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsBpRow, NColonna, 3, Oggetti, adi)
                            Dim ris2 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsBp2Row, NColonnaBp2, 4, Oggetti, adi)
                            If Not ris Or Not ris1 Or Not ris2 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                        ' Types 5 and 65 run the same three conversions as 3 and 63, without the
                        ' EquiSpaced flag.
                        Case 5, 65
                            Oggetti(adi).Bp1Count = CInt(CalibrationMapsBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationMapsBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).Bp2Count = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Count"))
                            Oggetti(adi).Bp2Monotonicity = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Monotonicity"))

                            Oggetti(adi).riga(1).VarName = CStr(CalibrationMapsRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsBpRow, NColonna, 3, Oggetti, adi)
                            Dim ris2 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsBp2Row, NColonnaBp2, 4, Oggetti, adi)
                            If Not ris Or Not ris1 Or Not ris2 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                        ' Types 8 and 68 are handled like 5 and 65.
                        Case 8, 68
                            Oggetti(adi).Bp1Count = CInt(CalibrationMapsBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationMapsBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).Bp2Count = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Count"))
                            Oggetti(adi).Bp2Monotonicity = CInt(CalibrationMapsBp2Row(NColonnaBp2 & "Monotonicity"))

                            Oggetti(adi).riga(1).VarName = CStr(CalibrationMapsRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsRow, "Var_", 2, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsBpRow, NColonna, 3, Oggetti, adi)
                            Dim ris2 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationMapsBp2Row, NColonnaBp2, 4, Oggetti, adi)
                            If Not ris Or Not ris1 Or Not ris2 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                    End Select

                End If
            End If

        Next
        ' A cuboid is a map with a third breakpoint axis. That axis is read from the
        ' "BreakPoint3_" columns of the cuboid row itself and stored in riga 1, next to the sensor
        ' name slot.
        For Each CalibrationCuboidsRow As DataRow In DeviceDataSet.Tables("CalibrationCuboids").Select(
            SelectionFilter(DeviceDataSet.Tables("CalibrationCuboids"), CalibrationTypeID, OnlyOpen, OnlyWithAsapName, commonExtraFilter))

            adi = adi + 1
            Oggetti(adi).tipondim = 2
            Oggetti(adi).groupList = Split(StringaNonNull(CalibrationCuboidsRow, "GroupID").ToUpper, ";")
            Oggetti(adi).FactoryName = CStr(CalibrationCuboidsRow("FactoryName"))
            If CalibrationCuboidsRow.Table.Columns.Contains("ASAPName") Then Oggetti(adi).ASAPName = CStr(CalibrationCuboidsRow("ASAPName"))

            Oggetti(adi).Unita = CStr(CalibrationCuboidsRow("Var_Unit"))

            If CalibrationCuboidsRow.Table.Columns.Contains("Exportable") Then Oggetti(adi).Exportable = CBool(CalibrationCuboidsRow("Exportable"))
            If CalibrationCuboidsRow.Table.Columns.Contains("Notes") Then Oggetti(adi).Notes = CStr(CalibrationCuboidsRow("Notes"))

            Oggetti(adi).tipo = CShort(CalibrationCuboidsRow("Type"))
            Oggetti(adi).ThreeD_type = True
            ' Same DescL language fill, with the fallback to slot 1.
            For Index = 1 To UBound(Oggetti(adi).DescrizioneOggetto)
                Dim NomeCorrente As String = "DescL" & Trim(Str(Index - 1))
                If CalibrationCuboidsRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DescrizioneOggetto(Index) = CStr(CalibrationCuboidsRow(NomeCorrente))
                    If Trim(Oggetti(adi).DescrizioneOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DescrizioneOggetto(Index) = Oggetti(adi).DescrizioneOggetto(1)
                    End If
                End If
            Next Index

            ' Same VarNameL language fill into DisplayIdentifierOggetto.
            For Index = 1 To UBound(Oggetti(adi).DisplayIdentifierOggetto)
                Dim NomeCorrente As String = "VarNameL" & Trim(Str(Index - 1))
                If CalibrationCuboidsRow.Table.Columns.Contains(NomeCorrente) Then
                    Oggetti(adi).DisplayIdentifierOggetto(Index) = CStr(CalibrationCuboidsRow(NomeCorrente))
                    If Trim(Oggetti(adi).DisplayIdentifierOggetto(Index)) = "" Then
                        If Index > 1 Then
                            Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                        End If
                    End If
                Else
                    If Index > 1 Then
                        Oggetti(adi).DisplayIdentifierOggetto(Index) = Oggetti(adi).DisplayIdentifierOggetto(1)
                    End If
                End If
            Next Index
            If CalibrationCuboidsRow.Table.Columns.Contains("Address") Then Oggetti(adi).Address = ValEsa(CStr(CalibrationCuboidsRow("Address")))
            If CalibrationCuboidsRow.Table.Columns.Contains("ASAP3UsesELFAddress") Then Oggetti(adi).ASAP3UsesELFAddress = CBool(CalibrationCuboidsRow("ASAP3UsesELFAddress"))

            Oggetti(adi).byte_inizio.QByte = CInt(CalibrationCuboidsRow("OffsetByte"))
            Oggetti(adi).byte_inizio.QBit = CByte(CalibrationCuboidsRow("OffsetBit"))
            Oggetti(adi).lunghezza_in_bytes.QByte = CInt(CalibrationCuboidsRow("NByte"))
            Oggetti(adi).BytesSingolaVar = CByte(CalibrationCuboidsRow("NByteSingleValue"))
            Oggetti(adi).Signed = CBool(CalibrationCuboidsRow("Signed"))

            Oggetti(adi).riga(1).Assoluto = True                           ' riga 1: Nome sensore
            Oggetti(adi).riga(2).Assoluto = True                           ' Riga 2: Valore della variabile
            Oggetti(adi).riga(3).Assoluto = True                           ' Riga 3: Break Point
            Oggetti(adi).riga(4).Assoluto = True                           ' Riga 4: ParameterLimit

            Oggetti(adi).riga(1).VarName = "-"
            Oggetti(adi).riga(2).VarName = "-"
            Oggetti(adi).riga(3).VarName = "-"
            Oggetti(adi).riga(4).VarName = "-"
            Oggetti(adi).riga(2).Format = CStr(CalibrationCuboidsRow("Var_Format"))
            Oggetti(adi).riga(2).Unita = CStr(CalibrationCuboidsRow("Var_Unit"))

            Dim BpASAPNameBase As String = "BreakPoint1_"
            Dim NColonna As String = ""
            Dim BpArrayConAssiCondivisi As Boolean = False
            ' The shared-axis flags returned by GetBpRow are not copied for cuboids. No
            ' shared-axis names are recorded, so the resolution passes leave cuboids alone.
            Dim CalibrationCuboidsBpRow As DataRow = GetBpRow(CalibrationCuboidsRow, BpASAPNameBase, NColonna, BpArrayConAssiCondivisi)

            BpASAPNameBase = "BreakPoint2_"
            Dim NColonnaBp2 As String = ""
            Dim BpArrayConAssiCondivisiBp2 As Boolean = False
            Dim CalibrationCuboidsBp2Row As DataRow = GetBpRow(CalibrationCuboidsRow, BpASAPNameBase, NColonnaBp2, BpArrayConAssiCondivisiBp2)

            If (CalibrationCuboidsBpRow Is Nothing) Or (CalibrationCuboidsBp2Row Is Nothing) Then

                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                adi -= 1
                Continue For

            Else

                Oggetti(adi).riga(3).Format = CStr(CalibrationCuboidsBpRow(NColonna & "Format"))
                Oggetti(adi).riga(3).Unita = CStr(CalibrationCuboidsBpRow(NColonna & "Unit"))
                Oggetti(adi).riga(4).Format = CStr(CalibrationCuboidsBp2Row(NColonnaBp2 & "Format"))
                Oggetti(adi).riga(4).Unita = CStr(CalibrationCuboidsBp2Row(NColonnaBp2 & "Unit"))
                ' riga 1 gets the third axis's format and unit, read from the cuboid row.
                Oggetti(adi).riga(1).Format = CStr(CalibrationCuboidsRow("BreakPoint3_Format"))
                Oggetti(adi).riga(1).Unita = CStr(CalibrationCuboidsRow("BreakPoint3_Unit"))

                ' Only axes 1 and 2 are checked for a zero count here. The third axis has no count
                ' check.
                If CInt(CalibrationCuboidsBpRow(NColonna & "Count")) = 0 Or
                    CInt(CalibrationCuboidsBp2Row(NColonnaBp2 & "Count")) = 0 Then

                    SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)

                    adi -= 1
                    Continue For

                Else
                    ' Only types 3 and 5 are converted: axis 1 into riga 3, axis 2 into riga 4,
                    ' axis 3 into riga 1 and the values into riga 2. Any False result rejects the
                    ' cuboid.
                    Select Case Oggetti(adi).tipo
                        Case 3, 5
                            Oggetti(adi).Bp1Count = CInt(CalibrationCuboidsBpRow(NColonna & "Count"))
                            Oggetti(adi).Bp1Monotonicity = CInt(CalibrationCuboidsBpRow(NColonna & "Monotonicity"))
                            Oggetti(adi).Bp2Count = CInt(CalibrationCuboidsBp2Row(NColonnaBp2 & "Count"))
                            Oggetti(adi).Bp2Monotonicity = CInt(CalibrationCuboidsBp2Row(NColonnaBp2 & "Monotonicity"))

                            Oggetti(adi).riga(1).VarName = CStr(CalibrationCuboidsRow("FactoryName"))
                            Dim ris As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCuboidsBpRow, NColonna, 3, Oggetti, adi)
                            Dim ris1 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCuboidsBp2Row, NColonnaBp2, 4, Oggetti, adi)
                            Dim ris2 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCuboidsRow, "BreakPoint3_", 1, Oggetti, adi)
                            Dim ris3 As Boolean = ConvertiRigaArray(
                                DeviceDataSet, CalibrationTypeID, CalibrationCuboidsRow, "Var_", 2, Oggetti, adi)

                            If Not ris3 Or Not ris Or Not ris1 Or Not ris2 Then
                                SpostaInOggettiErrati(OggettiErrati, Oggetti, adi, IndexErr)
                                adi -= 1
                            End If
                    End Select
                End If
            End If
        Next

        ' Trims the unused tail, so UBound(Oggetti) now equals the number of kept items. Slot 0 is
        ' still unused.
        ReDim Preserve Oggetti(adi)

        ' riordina gli oggetti in oggetti per offset crescente e per tipo crescente ('9 sono items di maps separati devono essere nello stesso ordine in cui sono inseriti nella base dati)
        RiordinaOggettiInBaseAOffset(Oggetti)

        '''' DirittiDiAccessoCondiviso
        For Index = 1 To UBound(Oggetti)

            ' First pass over the sorted items. It looks for the first item whose FactoryName
            ' equals the shared-axis name, so with duplicate names the lowest index wins. These
            ' indices are positions in Oggetti, and the second pass recomputes them for the final
            ' array.
            If Oggetti(Index).Bp1SharedAxes_FactoryName <> "" Then
                For j = 1 To UBound(Oggetti)
                    If Oggetti(j).FactoryName = Oggetti(Index).Bp1SharedAxes_FactoryName Then
                        Oggetti(Index).Bp1SharedAxes_Index = j
                        Exit For
                    End If
                Next j
                ' When the index still reads -1 after the search, the item is retyped to 51, the
                ' same type given to whole-byte fillers. It then no longer matches any curve or
                ' map type.
                If Oggetti(Index).Bp1SharedAxes_Index = -1 Then Oggetti(Index).tipo = 51 ' spare bit
            End If

            ' Same lookup for the second axis of a map, with the same retyping when no match is
            ' found.
            If Oggetti(Index).Bp2SharedAxes_FactoryName <> "" Then
                For j = 1 To UBound(Oggetti)
                    If Oggetti(j).FactoryName = Oggetti(Index).Bp2SharedAxes_FactoryName Then
                        Oggetti(Index).Bp2SharedAxes_Index = j
                        Exit For
                    End If
                Next j
                If Oggetti(Index).Bp2SharedAxes_Index = -1 Then Oggetti(Index).tipo = 51 ' spare bit
            End If

        Next

        ' After the For loop, Index is UBound(Oggetti) + 1: 5 items leave Index at 6, which gives
        ' slots 0..12. The unused tail is trimmed once filling ends.
        ReDim OggettiSenzaBuchi(Index * 2)

        spare = 0
        Destinazione = New ByteBitClass With {.QByte = 0, .QBit = 0}  ' all'inizio l'address iniziale vale 0

        ' The cursor starts at 1 and is raised first thing in the loop, so the first comparison is
        ' between item 2 and item 1. With 0 or 1 items the loop exits at once.
        Index = 1
        Do
            Index = Index + 1
            If Index > UBound(Oggetti) Then Exit Do

            ' Positions are compared as byte plus bit/8, so byte 10 bit 4 reads as 10.5. A
            ' previous item there with a length of 1 byte and 0 bits ends at 11.5, so an item
            ' starting at byte 11 bit 0 (11.0) counts as overlapping and goes to OggettiErrati. An item
            ' with bits (a bit field, NByte the byte holding them) ends after its bits, as the readers count it.
            ' Given the offset sort, every kept item starts at or after the end of the last kept
            ' one, so comparing neighbours is enough.
            If Oggetti(Index).byte_inizio.QByte + Oggetti(Index).byte_inizio.QBit / 8 <
                (Oggetti(Index - 1).byte_inizio.QByte + Oggetti(Index - 1).byte_inizio.QBit / 8 + If(Oggetti(Index - 1).lunghezza_in_bytes.QBit <> 0, Oggetti(Index - 1).lunghezza_in_bytes.QBit / 8, Oggetti(Index - 1).lunghezza_in_bytes.QByte)) Then       'caso in cui due oggetti sono messi sugli stessi byte
                'item error

                SpostaInOggettiErrati(OggettiErrati, Oggetti, Index, IndexErr)

                ' Closes the gap left by the removed item by moving every later item down one
                ' slot.
                For j = Index + 1 To UBound(Oggetti)
                    Oggetti(j - 1) = Oggetti(j)
                Next

                ' Drops the now-duplicated last slot, so UBound keeps matching the number of items
                ' still in play.
                ReDim Preserve Oggetti(UBound(Oggetti) - 1)

                ' Steps the cursor back so that the item now at Index is compared with the same
                ' predecessor. For example, with items at byte 0 (4 bytes), byte 2 (1 byte) and
                ' byte 4 (2 bytes), the byte-2 item is removed; the byte-4 item is then compared
                ' with the byte-0 item, 4 < 4 is false, and it is kept.
                Index = Index - 1

            End If
        Loop

        ' Walks the overlap-free items in offset order and copies each one into OggettiSenzaBuchi,
        ' preceded by filler entries that cover any gap since Destinazione.
        For Index = 1 To UBound(Oggetti)
            ' controlla se ci sono spare bytes tra una variabile e l'altra
            offset_in_bytes = Oggetti(Index).byte_inizio.QByte + Oggetti(Index).byte_inizio.QBit / 8 - (Destinazione.QByte + Destinazione.QBit / 8)
            ' A zero gap, where the item starts exactly where the previous one ended, adds no
            ' filler.
            If offset_in_bytes > 0 Then
                Dim OggettoSpare As New OggettoDescrittoreClassFromDatabase()
                ' The filler takes the group list of the item before the gap. Only a gap in front
                ' of the first item takes the group list of that first item.
                If Index = 1 Then
                    OggettoSpare.groupList = Oggetti(Index).groupList
                Else
                    OggettoSpare.groupList = Oggetti(Index - 1).groupList
                End If
                OggettoSpare.riga(1).Assoluto = True                           ' riga 1: Nome sensore
                OggettoSpare.riga(2).Assoluto = True                           ' Riga 2: Valore della variabile
                OggettoSpare.riga(3).Assoluto = True                           ' Riga 3: Break Point
                OggettoSpare.riga(4).Assoluto = True                           ' Riga 4: ParameterLimit

                OggettoSpare.riga(1).VarName = "-"
                OggettoSpare.riga(2).VarName = "-"
                OggettoSpare.riga(3).VarName = "-"
                OggettoSpare.riga(4).VarName = "-"

                ' A gap of a byte or more gets a type-51 filler named "Spare_N.0". It starts at
                ' Destinazione's byte and covers the whole-byte difference: from byte 10 bit 0 to
                ' byte 13 bit 0 the gap is 3.0, giving "Spare_3.0" at byte 10 with length 3.
                If offset_in_bytes >= 1 Then

                    spare_finale = Oggetti(Index).byte_inizio.QByte - Destinazione.QByte
                    OggettoSpare.DescrizioneOggetto(1) = "Spare_" & Trim(Str(spare_finale)) & ".0"
                    OggettoSpare.riga(2).VarName = OggettoSpare.DescrizioneOggetto(1)
                    OggettoSpare.tipo = 51
                    OggettoSpare.lunghezza_in_bytes.QByte = spare_finale

                    spare = spare + 1
                    OggettiSenzaBuchi(spare) = New OggettoDescrittoreClassFromDatabase
                    OggettiSenzaBuchi(spare) = CType(OggettoSpare.Clone, OggettoDescrittoreClassFromDatabase)
                    OggettiSenzaBuchi(spare).byte_inizio.QByte = Destinazione.QByte
                    OggettiSenzaBuchi(spare).lunghezza_in_bytes.QByte = spare_finale

                    ' A fractional gap adds a second, type-52 filler of 8 - Destinazione.QBit
                    ' bits. From byte 10 bit 3 to byte 12 bit 0 the gap is 1.625, giving
                    ' "Spare_2.0" and then a 5-bit "Spare_0.5" at bit 3. OggettoSpare is reused,
                    ' so its byte length and group list are still set when it is cloned again.
                    If offset_in_bytes <> CLng(offset_in_bytes) Then   ' in paraticolare rimangono i bit
                        count = 8 - Destinazione.QBit
                        OggettoSpare.DescrizioneOggetto(1) = "Spare_0." & Trim(Str(count))
                        OggettoSpare.riga(2).VarName = OggettoSpare.DescrizioneOggetto(1)
                        OggettoSpare.tipo = 52
                        OggettoSpare.lunghezza_in_bytes.QBit = CByte(count)

                        spare = spare + 1
                        OggettiSenzaBuchi(spare) = New OggettoDescrittoreClassFromDatabase
                        OggettiSenzaBuchi(spare) = CType(OggettoSpare.Clone, OggettoDescrittoreClassFromDatabase)
                        OggettiSenzaBuchi(spare).byte_inizio.QBit = Destinazione.QBit
                        OggettiSenzaBuchi(spare).lunghezza_in_bytes.QBit = CByte(count)

                    End If
                Else
                    ' A gap shorter than a byte gets one type-52 filler from Destinazione to the
                    ' end of that byte. From byte 10 bit 3 to byte 11 bit 0 the gap is 0.625,
                    ' giving 5 bits at byte 10 bit 3.
                    count = 8 - Destinazione.QBit
                    OggettoSpare.DescrizioneOggetto(1) = "Spare_0." & Trim(Str(count))
                    OggettoSpare.riga(2).VarName = OggettoSpare.DescrizioneOggetto(1)
                    OggettoSpare.tipo = 52
                    OggettoSpare.lunghezza_in_bytes.QBit = CByte(count)

                    spare = spare + 1
                    OggettiSenzaBuchi(spare) = New OggettoDescrittoreClassFromDatabase
                    OggettiSenzaBuchi(spare) = CType(OggettoSpare.Clone, OggettoDescrittoreClassFromDatabase)
                    OggettiSenzaBuchi(spare).byte_inizio.QByte = Destinazione.QByte
                    OggettiSenzaBuchi(spare).byte_inizio.QBit = Destinazione.QBit
                    OggettiSenzaBuchi(spare).lunghezza_in_bytes.QBit = CByte(count)
                End If
            End If


            ' The real item is appended after whatever fillers its gap needed, which keeps the
            ' output in offset order.
            spare = spare + 1
            OggettiSenzaBuchi(spare) = New OggettoDescrittoreClassFromDatabase
            OggettiSenzaBuchi(spare) = CType(Oggetti(Index).Clone, OggettoDescrittoreClassFromDatabase)
            ' A bit field keeps its start byte and moves the bit forward by its bit length: byte 4
            ' bit 2 with 3 bits ends at byte 4 bit 5. A byte item moves forward by its byte length
            ' and keeps its start bit: byte 20, 2 bytes ends at byte 22 bit 0. QBit may go past 7;
            ' the /8 arithmetic above still reads it as a later byte position.
            Destinazione.QByte = Oggetti(Index).byte_inizio.QByte + If(Oggetti(Index).lunghezza_in_bytes.QBit <> 0, 0, Oggetti(Index).lunghezza_in_bytes.QByte)
            Destinazione.QBit = CByte(Oggetti(Index).byte_inizio.QBit + Oggetti(Index).lunghezza_in_bytes.QBit)

        Next
        ' Trims to the number of entries written. Slot 0 stays unassigned.
        ReDim Preserve OggettiSenzaBuchi(spare)

        '''' DirittiDiAccessoCondiviso
        For Index = 1 To UBound(OggettiSenzaBuchi)

            ' Second pass, over the final array: the fillers inserted above shift every position,
            ' so the indices from the first pass no longer match. This pass retypes nothing, and a
            ' name with no match leaves the index as the first pass set it.
            If OggettiSenzaBuchi(Index).Bp1SharedAxes_FactoryName <> "" Then
                For j = 1 To UBound(OggettiSenzaBuchi)
                    If OggettiSenzaBuchi(j).FactoryName = OggettiSenzaBuchi(Index).Bp1SharedAxes_FactoryName Then
                        OggettiSenzaBuchi(Index).Bp1SharedAxes_Index = j
                        Exit For
                    End If
                Next j
            End If

            ' Same search against the final array for the second axis.
            If OggettiSenzaBuchi(Index).Bp2SharedAxes_FactoryName <> "" Then
                For j = 1 To UBound(OggettiSenzaBuchi)
                    If OggettiSenzaBuchi(j).FactoryName = OggettiSenzaBuchi(Index).Bp2SharedAxes_FactoryName Then
                        OggettiSenzaBuchi(Index).Bp2SharedAxes_Index = j
                        Exit For
                    End If
                Next j
            End If

        Next
    End Sub

End Module
