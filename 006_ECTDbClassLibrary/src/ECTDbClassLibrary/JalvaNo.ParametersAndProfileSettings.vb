' Keeps per-profile settings in a database file at User\<name>.USR\<name>.PDBX under the ECT data
' folder, applies unit-conversion formulas to calibration data in a DataSet, and copies
' source-identity fields into a device map. Each settings read, write or delete loads the whole
' file through MyRead_GENERAL_MACRO, works on its Settings table by Section and Variable, and
' saves the whole dataset back through MyWrite_GENERAL_MACRO. When the file is absent,
' CheckProfileDatabaseFileName tries to build it before the read is retried.
' ApplyConversionFormulas reads a GroupID setting, loads the formula database and passes matching
' formulas to ApplyFormulaToScalings, which swaps scaling IDs through GetOrAddScalingId.
Imports GallaNor.CommonModuleAC
Imports GallaNor.MapInfoModuleAC
Imports GallaNor.FileLogger
Imports GallaNor.EvneZa

Imports GallaNor.ClearMemoryModule
Imports LandaVik.RegistryUtilityModule
Imports LandaVik.StringModule


Imports Microsoft.VisualBasic.CallType
Imports LandaVik.PasswordModule
Imports LorneDor.ELVENODbModule

Namespace ECTDbClassLibrary

Partial Public Class JalvaNo
    Implements IDisposable

    ''' <summary>
    ''' Fills the source fields of devidvar_TMP from the first row of the ELFData table and sets the
    ''' ELF-orientation and validation flags. When that table is absent, or its source name is
    ''' empty, every source field is cleared and the address-map location is set to unknown. The
    ''' code expects ELFData, when present, to hold at least one row, because Rows(0) is read
    ''' without a count check.
    ''' </summary>
    Sub DefineSourceRelatedParameters(ByRef MyDataSet As DataSet, ByVal databaseIsEncrypted As Boolean, ByRef devidvar_TMP As GallaNor.DeviceMapClass)
        If MyDataSet.Tables.Contains("ELFData") Then
            ' StringaNonNull reads the named column of row 0 as text. The column name comes from
            ' ElfEstNameIndevices.
            Dim devidvar_SourceName As String = LandaVik.StringModule.StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), ElfEstNameIndevices)

            Dim devidvar_SourceIDName As String = LandaVik.StringModule.StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
            ' Val parses only the leading numeric part of the text and yields 0 for non-numeric
            ' text. For example, "16" gives 16 and "abc" gives 0. The Double result is then
            ' narrowed to Integer.
            Dim devidvar_SourceIDSize As Integer = Val(LandaVik.StringModule.StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize"))
            Dim devidvar_SourceIDValue As String = LandaVik.StringModule.StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringValue")
            Dim devidvar_SourceIDAddress As ULong
            ' Val returns a Double, and assigning it to a ULong fails for a negative or
            ' out-of-range value. The catch turns any such failure into address 0 instead of
            ' aborting the whole method.
            Try
                devidvar_SourceIDAddress = Val(LandaVik.StringModule.StringaNonNull(MyDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress"))
            Catch ex As Exception
                devidvar_SourceIDAddress = 0
            End Try

            ' The memory map is reloaded and the ID fields are replaced only when the source name
            ' changes. A repeated call with the same name keeps the already loaded map and the
            ' earlier ID values.
            If devidvar_TMP.SourceName <> devidvar_SourceName Then

                ' The map is loaded before SourceName is updated. If the load throws, SourceName
                ' keeps its old value, and the next call sees a mismatch and tries again.
                devidvar_TMP.ELVENODtbLoadMemoryMap(MyDataSet, databaseIsEncrypted)
                devidvar_TMP.SourceName = devidvar_SourceName

                devidvar_TMP.SourceIDName = devidvar_SourceIDName
                devidvar_TMP.SourceIDSize = devidvar_SourceIDSize
                devidvar_TMP.SourceIDValue = devidvar_SourceIDValue
                devidvar_TMP.SourceIDAddress = devidvar_SourceIDAddress

            End If

            ' This test reads the device map's SourceName, not the row value. After the block
            ' above the two are equal, so an empty source name in the data leads to the reset
            ' branch.
            If devidvar_TMP.SourceName <> "" Then
                devidvar_TMP.ElfOriented = True

                ' Both validation flags are reset on every call. They become True only when the
                ' ValidationResult data says so, so stale True values from an earlier dataset
                ' cannot survive.
                devidvar_TMP.ElfIsFullyValidated = False
                devidvar_TMP.DescriptorsAreValidated = False

                ' AndAlso stops before Rows(0) is touched when the table is missing or empty. In
                ' that case both flags stay False.
                If MyDataSet.Tables.Contains("ValidationResult") AndAlso _
                      MyDataSet.Tables("ValidationResult").Rows.Count > 0 Then

                    ' The column check runs before the cell is read, and the cell value is used
                    ' directly as the Boolean condition.
                    If MyDataSet.Tables("ValidationResult").Columns.Contains("OverallValidationResult") AndAlso
                        MyDataSet.Tables("ValidationResult").Rows(0).Item("OverallValidationResult") Then

                        devidvar_TMP.ElfIsFullyValidated = True
                    End If

                    If MyDataSet.Tables("ValidationResult").Columns.Contains("CalibrationsValidationResult") AndAlso
                        MyDataSet.Tables("ValidationResult").Rows(0).Item("CalibrationsValidationResult") Then

                        devidvar_TMP.DescriptorsAreValidated = True
                    End If

                End If

                ' A named source means the address map is taken from the ELF file.
                devidvar_TMP.AddressMapLocation = AddressMapLocationStatus.AddressMapOnElfFile
            Else
                ' With no source name the map is marked ELF-less with an unknown map location. All
                ' identity fields are zeroed so no values from an earlier source remain.
                devidvar_TMP.ElfOriented = False

                devidvar_TMP.AddressMapLocation = AddressMapLocationStatus.AddressMapOnElfFileUnknownLocation

                devidvar_TMP.SourceName = ""

                devidvar_TMP.SourceIDName = ""
                devidvar_TMP.SourceIDSize = 0
                devidvar_TMP.SourceIDValue = ""
                devidvar_TMP.SourceIDAddress = 0

            End If
        Else

            ' A dataset without an ELFData table gets the same full reset as an empty source name.
            devidvar_TMP.ElfOriented = False

            devidvar_TMP.AddressMapLocation = AddressMapLocationStatus.AddressMapOnElfFileUnknownLocation

            devidvar_TMP.SourceName = ""

            devidvar_TMP.SourceIDName = ""
            devidvar_TMP.SourceIDSize = 0
            devidvar_TMP.SourceIDValue = ""
            devidvar_TMP.SourceIDAddress = 0

        End If

    End Sub
    ''' <summary>
    ''' Returns the application bit rate unchanged. Callers get the applied value through this
    ''' method rather than from the input directly.
    ''' </summary>
    Function Applied_BitRate_Application_Calculation(ByVal BitRate_Application As Integer) As Integer
        Return BitRate_Application
    End Function

    ''' <summary>
    ''' Returns the kernel bit rate unchanged, in the same way as the application variant above.
    ''' </summary>
    Function Applied_BitRate_Kernel_Calculation(ByVal BitRate_Kernel As Integer) As Integer
        Return BitRate_Kernel
    End Function


    ''' <summary>
    ''' Returns True only when all of these hold: the three calibration tables exist, a profile name
    ''' is found, its ConversionFormula/GroupID setting is an integer, the formula database file
    ''' exists and reads successfully, and the formulas have been applied. Any earlier failure
    ''' returns False and leaves myDataSet untouched.
    ''' </summary>
    Private Function ApplyConversionFormulas(ByRef myDataSet As DataSet, ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                                AlterParameter As LandaVik.LorneNex.AlterDeviceEnum) As Boolean

        Dim Result As Boolean = False

        If myDataSet.Tables.Contains("Channels") AndAlso myDataSet.Tables.Contains("CalibrationTypes") AndAlso myDataSet.Tables.Contains("CalibrationScalings") Then

            Dim profileName As String = ""
            Try
                ' Reads the current profile name from the client registry settings, with "DEFAULT"
                ' as the fallback value. A registry exception is swallowed and leaves the name
                ' empty, which ends the method with False on the next line.
                profileName = LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "UserName", "DEFAULT")
            Catch ex As Exception

            End Try

            If profileName = "" Then Return Result

            Dim valueLoaded As Boolean
            Dim tmpValue As String
            ' valueLoaded is False when the profile has no such setting. Its tmpValue is then
            ' empty and is ignored.
            tmpValue = Carica_SingoloSettaggio(MyRemotableDatabaseManagementInterfaceObj, AlterParameter, profileName, "ConversionFormula", "GroupID", valueLoaded)

            If valueLoaded Then
                If IsInt(tmpValue) Then

                    Dim GroupIDInt As Integer = Convert.ToInt32(tmpValue)

                    If FileIO.FileSystem.FileExists(Nome_File_Memorizzazione_ConversionFormulas()) Then
                        Dim myFormulaDataSet As New DataSet With {.DataSetName = "ConversionFormulaDb"}
                        Dim databaseIsEncrypted As Boolean = False
                        Dim DatabaseIsPatchedValue As Boolean = False
                        Dim encryptionLevelValue As Boolean = False

                        ' Reads the conversion-formula database into myFormulaDataSet. The
                        ' encryption and patch flags are passed along with the dataset but are not
                        ' used afterwards in this method.
                        If MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.ConversionFormula, AlterParameter, myFormulaDataSet, Nome_File_Memorizzazione_ConversionFormulas, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) Then

                            ' Only formula rows whose GroupID equals the profile's group are
                            ' applied.
                            ApplyFormulaToScalings(myDataSet, myFormulaDataSet, GroupIDInt)

                            myFormulaDataSet.Dispose()

                            Result = True
                        End If
                    End If
                End If
            End If

        End If

        Return Result

    End Function

    ''' <summary>
    ''' Rewrites every calibrated column set in myDataSet whose unit matches a formula's source
    ''' unit. The unit becomes the target unit, the four limit values are mapped through value *
    ''' Gain + Offset, and the scaling ID is swapped for one that carries the formula gain and
    ''' offset as G3 and O3.
    ''' </summary>
    Private Sub ApplyFormulaToScalings(ByRef myDataSet As DataSet, ByRef myFormulaDataSet As DataSet, ByVal GroupIDValue As Integer)
        Dim Calibration_CalibrationScalingsDataTable As DataTable
        Dim G3Column As DataColumn
        Dim O3Column As DataColumn

        Calibration_CalibrationScalingsDataTable = myDataSet.Tables("CalibrationScalings")
        ' Missing G3 and O3 columns are added with defaults 1 and 0, the identity gain and offset.
        ' Existing scaling rows therefore behave as if no third stage were applied, and
        ' GetOrAddScalingId can store G3/O3 in new rows.
        If Not Calibration_CalibrationScalingsDataTable.Columns.Contains("G3") Then
            G3Column = New DataColumn("G3", Type.GetType("System.Double"))
            G3Column.DefaultValue = 1
            Calibration_CalibrationScalingsDataTable.Columns.Add(G3Column)
        End If
        If Not Calibration_CalibrationScalingsDataTable.Columns.Contains("O3") Then
            O3Column = New DataColumn("O3", Type.GetType("System.Double"))
            O3Column.DefaultValue = 0
            Calibration_CalibrationScalingsDataTable.Columns.Add(O3Column)
        End If

        Dim Calibration_FormulaDataRows() As DataRow
        ' The numeric GroupID is compared without quotes. For example, group 5 gives the filter
        ' "GroupID = 5".
        Calibration_FormulaDataRows = myFormulaDataSet.Tables("Formula").Select("GroupID = " & Convert.ToString(GroupIDValue))

        ' Formula rows are processed in the order Select returns them, and each one reselects its
        ' rows by unit. A group holding both A to B and B to C formulas can therefore convert an A
        ' column twice if the A-to-B row comes first: min 10 with gains 2 then 3 and zero offsets
        ' ends as 60.
        For Each Calibration_FormulaDataRow As DataRow In Calibration_FormulaDataRows
            Dim Calibration_SourceUnitName As String = Convert.ToString(Calibration_FormulaDataRow.Item("SourceUnitName"))
            Dim Calibration_TargetUnitName As String = Convert.ToString(Calibration_FormulaDataRow.Item("TargetUnitName"))

            ' Every table in the dataset is scanned, so any table with a column ending in
            ' "ScalingID" takes part, not only Channels.
            For Each Calibration_aDataTable As DataTable In myDataSet.Tables

                'seguo il principio del lavoro modulare con oggetti, il lavoro deve essere fatto sul singolo oggetto
                Dim Calibration_CaseSensitive As Boolean = Calibration_aDataTable.CaseSensitive
                ' Unit names are matched without regard to case. The table's own setting is saved
                ' first and put back after the column loop.
                Calibration_aDataTable.CaseSensitive = False
                Try
                    For Each Calibration_aDataColumn As DataColumn In Calibration_aDataTable.Columns
                        ' For tables whose name ends in "Channels", the unit and limit columns are
                        ' the plain Unit, Min, Max, MinGraph and MaxGraph. For other tables a
                        ' prefix is taken from the column name. For example, "InputScalingID"
                        ' gives InputUnit, InputMin, InputMax, InputMinEdit and InputMaxEdit.
                        If Calibration_aDataColumn.ColumnName.EndsWith("ScalingID") Then
                            Dim Calibration_CalibrationMinColumnName As String = ""
                            Dim Calibration_CalibrationMaxColumnName As String = ""
                            Dim Calibration_CalibrationMinGraphColumnName As String = ""
                            Dim Calibration_CalibrationMaxGraphColumnName As String = ""

                            Dim Calibration_CalibrationUnitOpss As String
                            If Calibration_aDataTable.TableName().EndsWith("Channels") Then
                                Calibration_CalibrationUnitOpss = ""
                                Calibration_CalibrationMinColumnName = "Min"
                                Calibration_CalibrationMaxColumnName = "Max"
                                Calibration_CalibrationMinGraphColumnName = "MinGraph"
                                Calibration_CalibrationMaxGraphColumnName = "MaxGraph"
                            Else
                                Calibration_CalibrationUnitOpss = Calibration_aDataColumn.ColumnName.Replace("ScalingID", "")
                                Calibration_CalibrationMinColumnName = Calibration_CalibrationUnitOpss & "Min"
                                Calibration_CalibrationMaxColumnName = Calibration_CalibrationUnitOpss & "Max"
                                Calibration_CalibrationMinGraphColumnName = Calibration_CalibrationUnitOpss & "MinEdit"
                                Calibration_CalibrationMaxGraphColumnName = Calibration_CalibrationUnitOpss & "MaxEdit"
                            End If

                            Dim Calibration_CalibrationRows() As DataRow
                            ' Single quotes in the unit name are doubled so the name stays a valid
                            ' string literal inside the DataTable filter expression.
                            Calibration_CalibrationRows = Calibration_aDataTable.Select(Calibration_CalibrationUnitOpss & "Unit = '" & Replace(Calibration_SourceUnitName, "'", "''") & "'")
                            For Each Calibration_aCalibrationRow As DataRow In Calibration_CalibrationRows
                                Dim Calibration_OldCalibrationID As String = Convert.ToString(Calibration_aCalibrationRow.Item(Calibration_aDataColumn))

                                Dim Calibration_NewCalibrationID As String
                                Dim Calibration_ExistingCalibrationScalingDataRows() As DataRow
                                Dim Calibration_ExistingCalibrationScalingDataRow As DataRow
                                ' Finds the scaling row currently referenced by this calibration
                                ' row. The first match is used, and the lookup follows the
                                ' CalibrationScalings table's own CaseSensitive setting.
                                Calibration_ExistingCalibrationScalingDataRows = Calibration_CalibrationScalingsDataTable.Select("ID = '" & Replace(Calibration_OldCalibrationID, "'", "''") & "'")
                                ' If no scaling row has that ID, this index throws. The catch
                                ' below then ends all further columns of the current table,
                                ' although rows converted so far stay converted.
                                Calibration_ExistingCalibrationScalingDataRow = Calibration_ExistingCalibrationScalingDataRows(0)
                                'se il cambiamento è di unità di misura non devo alterare i valori di calibrazione
                                'riviste le interfacce. Se la trasformazione desiderata prevede di cambiare un offset ad un valore che ha moltiplicativo posso fare
                                ' un caso di trasformazione: aggiungo 10.
                                'se il moltiplicativo ed il parametro di offset sono presenti in gain e offset di formula correttamente metto gain 1 e offset 10 perché gain e offset di formula
                                'sono relativi alla curva di calibrazione senza trasformazione di unita di misura, la trasformazione successiva dell'unita di misura deve essere trasparente.
                                'nella vecchia versione invece era modificato il moltiplicativo, ma all'interfaccia grafica non arrivano i coefficienti di calibrazione ma le regressioni di secondo e terzo grado, mentre
                                'all'interfaccia grafica arrrivano i moltiplicativi e gli offset di gain e offset, in sostanza il mapping della vecchia interfaccia non era corretto anzi era incasinato.
                                Calibration_NewCalibrationID = GetOrAddScalingId(myDataSet, Convert.ToInt32(Calibration_ExistingCalibrationScalingDataRow("Type")), Convert.ToDouble(Calibration_ExistingCalibrationScalingDataRow("G1")), Convert.ToDouble(Calibration_ExistingCalibrationScalingDataRow("O1")), Convert.ToDouble(Calibration_ExistingCalibrationScalingDataRow("G2")), Convert.ToDouble(Calibration_ExistingCalibrationScalingDataRow("O2")), Convert.ToDouble(Calibration_FormulaDataRow("Gain")), Convert.ToDouble(Calibration_FormulaDataRow("Offset")), Convert.ToString(Calibration_ExistingCalibrationScalingDataRow("LimitType")), Convert.ToInt32(Calibration_ExistingCalibrationScalingDataRow("LimitMode")), Convert.ToInt32(Calibration_ExistingCalibrationScalingDataRow("RangeCorrectionModeForEquiSpacedBP")), Convert.ToInt32(Calibration_ExistingCalibrationScalingDataRow("EquiSpacedBPCount")))

                                'mettere il valore a Calibration_NewCalibrationID
                                Calibration_aCalibrationRow.Item(Calibration_aDataColumn) = Calibration_NewCalibrationID

                                'mettere a Unit il valore di Calibration_TargetUnitName
                                Calibration_aCalibrationRow.Item(Calibration_CalibrationUnitOpss & "Unit") = Calibration_TargetUnitName

                                ' Each of the four limit columns is mapped as value * Gain +
                                ' Offset. For example, with Gain 1.8 and Offset 32, a Min of 0
                                ' becomes 32 and a Max of 100 becomes 212. The limits must convert
                                ' to Double; otherwise the table is abandoned through the catch.
                                Calibration_aCalibrationRow.Item(Calibration_CalibrationMinColumnName) = Convert.ToDouble(Calibration_aCalibrationRow.Item(Calibration_CalibrationMinColumnName)) * Convert.ToDouble(Calibration_FormulaDataRow("Gain")) + Convert.ToDouble(Calibration_FormulaDataRow("Offset"))
                                Calibration_aCalibrationRow.Item(Calibration_CalibrationMaxColumnName) = Convert.ToDouble(Calibration_aCalibrationRow.Item(Calibration_CalibrationMaxColumnName)) * Convert.ToDouble(Calibration_FormulaDataRow("Gain")) + Convert.ToDouble(Calibration_FormulaDataRow("Offset"))
                                Calibration_aCalibrationRow.Item(Calibration_CalibrationMinGraphColumnName) = Convert.ToDouble(Calibration_aCalibrationRow.Item(Calibration_CalibrationMinGraphColumnName)) * Convert.ToDouble(Calibration_FormulaDataRow("Gain")) + Convert.ToDouble(Calibration_FormulaDataRow("Offset"))
                                Calibration_aCalibrationRow.Item(Calibration_CalibrationMaxGraphColumnName) = Convert.ToDouble(Calibration_aCalibrationRow.Item(Calibration_CalibrationMaxGraphColumnName)) * Convert.ToDouble(Calibration_FormulaDataRow("Gain")) + Convert.ToDouble(Calibration_FormulaDataRow("Offset"))

                                ' Commits the changed row so the conversion does not appear as a
                                ' pending edit of the dataset.
                                Calibration_aCalibrationRow.AcceptChanges()
                            Next
                        End If
                    Next
                Catch ex As Exception

                End Try

                ' Runs after both success and the swallowed exception, so each table always gets
                ' its original case-sensitivity back.
                Calibration_aDataTable.CaseSensitive = Calibration_CaseSensitive
            Next
        Next

    End Sub
    ''' <summary>
    ''' Returns the upper-cased ID of a CalibrationScalings row matching the given parameters. A new
    ''' row is created when no existing ID matches, ignoring case. Rows are shared between every
    ''' channel that needs the same scaling, so identical scalings do not multiply.
    ''' </summary>
    Private Function GetOrAddScalingId(ByRef myDataSet As DataSet, ByVal Type As Integer, ByVal G1 As Double, ByVal O1 As Double, ByVal G2 As Double, ByVal O2 As Double, ByVal G3 As Double, ByVal O3 As Double, ByVal LimitType As String, ByVal LimitMode As Integer, ByVal RangeCorrectionModeForEquiSpacedBP As Integer, ByVal EquiSpacedBPCount As Integer) As String
        Dim NewCalibrationScalingID_GenericString As String = ""
        Dim NewCalibrationScalingID_ProgramIDString As String
        Dim NewCalibrationScalingID_AlreadyDefined As Boolean

        ' For type 1 the ID encodes the type and all six gains and offsets, each formatted to 10
        ' decimals with "." as separator. For example, "S_1_<G1>_<O1>_<G2>_<O2>_<G3>_<O3>". Str
        ' puts a leading space before positive numbers, which Trim removes, so Str(1) gives "1".
        If Type = 1 Then
            NewCalibrationScalingID_ProgramIDString = "S_" & Trim(Str(Type)) & "_" & NUM_to_STRINGA_decimali_significativi(G1, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(O1, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(G2, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(O2, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(G3, 10, ".") & "_" & NUM_to_STRINGA_decimali_significativi(O3, 10, ".") & NewCalibrationScalingID_GenericString
        Else
            ' For any other type the ID carries only the limit fields, such as
            ' "S_<LimitType>_<LimitMode>_<Range>_<Count>". Calls that differ only in gains or
            ' offsets resolve to the same ID, and the row stored first under that ID is reused.
            NewCalibrationScalingID_ProgramIDString = "S_" & Trim(LimitType) & "_" & Trim(Str(LimitMode)) & "_" & Trim(Str(RangeCorrectionModeForEquiSpacedBP)) & "_" & Trim(Str(EquiSpacedBPCount)) & NewCalibrationScalingID_GenericString
        End If

        NewCalibrationScalingID_AlreadyDefined = False
        Dim Calibration_aCalibrationScalingsDataRow As DataRow
        ' This is a linear, case-insensitive scan of all scaling rows. It stops at the first row
        ' whose ID matches.
        For Each Calibration_aCalibrationScalingsDataRow In myDataSet.Tables("CalibrationScalings").Rows
            If (UCase(CStr(Calibration_aCalibrationScalingsDataRow("ID"))) = UCase(NewCalibrationScalingID_ProgramIDString)) Then
                NewCalibrationScalingID_AlreadyDefined = True
                Exit For
            End If
        Next

        ' The new row stores every passed value. AcceptChanges then commits all pending changes of
        ' the CalibrationScalings table, not only this row.
        If NewCalibrationScalingID_AlreadyDefined = False Then
            Dim Calibration_NewCalibrationScalingsDataRow As DataRow
            Calibration_NewCalibrationScalingsDataRow = myDataSet.Tables("CalibrationScalings").NewRow()
            Calibration_NewCalibrationScalingsDataRow.Item("ID") = NewCalibrationScalingID_ProgramIDString
            Calibration_NewCalibrationScalingsDataRow.Item("Type") = Type
            Calibration_NewCalibrationScalingsDataRow.Item("G1") = G1
            Calibration_NewCalibrationScalingsDataRow.Item("O1") = O1
            Calibration_NewCalibrationScalingsDataRow.Item("G2") = G2
            Calibration_NewCalibrationScalingsDataRow.Item("O2") = O2
            Calibration_NewCalibrationScalingsDataRow.Item("G3") = G3
            Calibration_NewCalibrationScalingsDataRow.Item("O3") = O3
            Calibration_NewCalibrationScalingsDataRow.Item("LimitType") = LimitType
            Calibration_NewCalibrationScalingsDataRow.Item("LimitMode") = LimitMode
            Calibration_NewCalibrationScalingsDataRow.Item("RangeCorrectionModeForEquiSpacedBP") = RangeCorrectionModeForEquiSpacedBP
            Calibration_NewCalibrationScalingsDataRow.Item("EquiSpacedBPCount") = EquiSpacedBPCount
            myDataSet.Tables("CalibrationScalings").Rows.Add(Calibration_NewCalibrationScalingsDataRow)
            myDataSet.Tables("CalibrationScalings").AcceptChanges()
        End If
        ' The row is stored with the ID as built, but the return value is upper-cased. The two can
        ' differ in case, so lookups by the returned ID must ignore case, as the scan above does.
        Return NewCalibrationScalingID_ProgramIDString.ToUpper
    End Function


    ''' <summary>
    ''' Returns an independent copy of the profile's Settings table. The result is an empty
    ''' DataTable when the file is missing, cannot be read, or has no Settings table. Unlike
    ''' ReadSettingValues, it makes no attempt to create a missing file.
    ''' </summary>
    Function GetAllProfileSettings(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                   ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, _
                                   ByVal AlterParameter As LandaVik.LorneNex.AlterDeviceEnum,
                                   ByVal ProfileName As String) As DataTable
        Dim Result As New DataTable

        Dim aDatabaseName As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\User\" & ProfileName & ".USR" & "\" & ProfileName & ".PDBX"
        Dim myDataSet As New DataSet

        Dim Result_Tmp As Boolean = False
        Dim databaseIsEncrypted As Boolean = False
        Dim DatabaseIsPatchedValue As Boolean = False
        Dim encryptionLevelValue As Boolean = False

        If FileIO.FileSystem.FileExists(aDatabaseName) Then
            If MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) Then
                Result_Tmp = True
            Else
                Result_Tmp = False
            End If
        End If

        If myDataSet IsNot Nothing And Result_Tmp Then
            If myDataSet.Tables.Contains("Settings") Then
                ' Copy gives the caller a table detached from myDataSet, so the caller can change
                ' it without affecting the loaded dataset.
                Result = myDataSet.Tables("Settings").Copy
            End If
        End If

        myDataSet = Nothing

        Return Result

    End Function

    ''' <summary>
    ''' Checks only that the profile folder User\&lt;name&gt;.USR exists in the data folder. It does
    ''' not check the .PDBX file inside it.
    ''' </summary>
    Function ProfileFolderExists(ByVal profilename As String) As Boolean
        Dim Result As Boolean = False

        Result = IO.Directory.Exists(LandaVik.Folders.GET_Directory_Data_ECT("") & "\User\" & profilename & ".USR")

        Return Result
    End Function

    ''' <summary>
    ''' Repairs a profile database in place by deleting a file that cannot be used, so later reads
    ''' can rebuild it through CheckProfileDatabaseFileName. A missing file is left alone.
    ''' </summary>
    Public Sub CheckProfileDatabaseFileHealth(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                         ByVal MyRemotable32AgentInterfaceObj As Remotable32AgentInterface.IRemotable32AgentInterface, _
                                         ByVal AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal ProfileName As String)

        Dim aDatabaseName As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\User\" & ProfileName & ".USR" & "\" & ProfileName & ".PDBX"
        Dim myDataSet As New DataSet

        If FileIO.FileSystem.FileExists(aDatabaseName) Then
            'c'è e funziona per adesso non dovrei cancellare il file di configurazione, poi vediamo
            Dim Result_Text2 As String

            Dim databaseIsEncrypted As Boolean = False
            Dim DatabaseIsPatchedValue As Boolean = False
            Dim encryptionLevelValue As Boolean = False

            ' The whole file is read as text before any parse. An I/O exception here is not caught
            ' and reaches the caller.
            Result_Text2 = IO.File.ReadAllText(aDatabaseName)
            ' A file whose text begins with "<Nini>" is deleted unconditionally, and no read
            ' attempt is made. A failed delete is only logged.
            If Result_Text2.StartsWith("<Nini>") Then
                Try
                    FileIO.FileSystem.DeleteFile(aDatabaseName)
                Catch ex As Exception
                    SuperDebugPrint("catch: " & ex.Message)
                End Try

                Return
            End If

            If (MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) = False) Then

                ' One retry after a one-second pause means a single failed read never deletes the
                ' file.
                GallaNor.TimeModule.msPause(1000)
                ' se non riesco a leggerlo elimino il file
                If (MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) = False) Then
                    ' After the second failed read, the file is deleted only when the read did not
                    ' report it as encrypted. An encrypted file that fails to read is kept.
                    If (databaseIsEncrypted = False) Then
                        Try
                            FileIO.FileSystem.DeleteFile(aDatabaseName)
                        Catch ex As Exception

                            SuperDebugPrint("catch: " & ex.Message)
                        End Try
                    End If

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True when databaseFileName exists or could be created. Creation first tries
    ''' converting a sibling .PDB file with the same base name into an XML settings file. Failing
    ''' that, it copies the installation template Templates\Template.XDBX to the target. All
    ''' exceptions are swallowed and leave the result False unless a step before them succeeded.
    ''' </summary>
    Function CheckProfileDatabaseFileName(ByVal databaseFileName As String)
        Dim Result As Boolean = False

        Dim Ext As String = IO.Path.GetExtension(databaseFileName).ToUpper.Trim

        If FileIO.FileSystem.FileExists(databaseFileName) Then
            Result = True
        Else

            Try

                If Not FileIO.FileSystem.FileExists(databaseFileName) Then
                    ' Builds the sibling .PDB path. For example, "...\User\x.USR\x.PDBX" becomes
                    ' "...\User\x.USR\x.PDB".
                    Dim DATABASE_WITHOUT_EXTENSION_AndOrExtension As String = IO.Path.GetDirectoryName(databaseFileName) & "\" & IO.Path.GetFileNameWithoutExtension(databaseFileName) & ".PDB"

                    If FileIO.FileSystem.FileExists(DATABASE_WITHOUT_EXTENSION_AndOrExtension) Then
                        Dim TextToEncrypt As New LorneDor.EFITBaseNET

                        ' Loads the .PDB text database with an empty second argument. Conversion
                        ' goes on only when this load reports success.
                        Dim EncryptChangeResult As Boolean = TextToEncrypt.ELVENODtbLoad(DATABASE_WITHOUT_EXTENSION_AndOrExtension, "")

                        If EncryptChangeResult = True Then
                            'adesso carico il dataset dal testo
                            Dim myDataSet As New DataSet
                            CaricaDatabaseTestoInDataSet(TextToEncrypt, {}, myDataSet)
                            myDataSet.AcceptChanges()

                            Dim DataTableTmp As New DataTable
                            ' The conversion needs a Settings table in the loaded dataset. Without
                            ' one, this line throws and the outer catch returns False.
                            DataTableTmp = myDataSet.Tables("Settings").Copy

                            LandaVik.DataSetUtilitiesModule.CopyTables(myDataSet.Tables("Settings"), DataTableTmp, "")

                            ' The new dataset is named after the target file's base name, for
                            ' example "x" for x.PDBX. It holds only the copied Settings table.
                            Dim cfgDataSet As New DataSet With {.DataSetName = IO.Path.GetFileNameWithoutExtension(databaseFileName)}
                            cfgDataSet.Tables.Add(DataTableTmp)

                            ' The schema is written with the data, so column types survive when
                            ' the file is read back.
                            cfgDataSet.WriteXml(databaseFileName, System.Data.XmlWriteMode.WriteSchema)
                            Result = True

                        End If
                    End If

                    ' The template is used only when the conversion did not produce the target
                    ' file. CopyFile overwrites any existing target.
                    If Not FileIO.FileSystem.FileExists(databaseFileName) Then
                        'provo a cercarlo nell'installation path
                        Dim installationFolder As String = LandaVik.Folders.GET_Directory_Installation_ECT("")
                        If FileIO.FileSystem.FileExists(installationFolder & "\" & "Templates" & "\" & "Template.XDBX") Then
                            Try
                                FileIO.FileSystem.CopyFile(installationFolder & "\" & "Templates" & "\" & "Template.XDBX", databaseFileName, True)
                                Result = True

                            Catch ex As Exception
                                Dim myerror As String = ex.Message
                            End Try

                        End If

                    End If
                End If

            Catch ex As Exception
                Dim myerror As String = ex.Message
            End Try

        End If

        Return Result
    End Function

#Region "setting single entities"
    ''' <summary>
    ''' Reads one Section/Element value for the given profile. Trovato is set to whether the value
    ''' was found. A blank or whitespace user name returns "" with Trovato False and does not touch
    ''' the disk.
    ''' </summary>
    Function Carica_SingoloSettaggio(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, Optional ByRef Trovato As Boolean = False) As String
        Dim Result As String = ""

        Trovato = False

        If Trim(username) <> "" Then

            Dim SearchStringTuple As New List(Of Tuple(Of String, String))
            SearchStringTuple.Add(New Tuple(Of String, String)(Sezione, Elemento))

            Dim CaricaResult As List(Of Tuple(Of String, Boolean))

            CaricaResult = ReadSettingValues(MyRemotableDatabaseManagementInterfaceObj, AlterParameter, username, SearchStringTuple)

            ' Index 0 always exists, because ReadSettingValues pads its result to one entry per
            ' requested pair.
            Result = CaricaResult(0).Item1
            Trovato = CaricaResult(0).Item2

        End If
        Return Result
    End Function

    ''' <summary>
    ''' Reads several Section/Variable values at once. The result has one (value, found) tuple per
    ''' input pair, in the same order.
    ''' </summary>
    Function Carica_NSettaggi(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface,
                                AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal username As String, ByVal SectionNameVariableNameTupleList As List(Of Tuple(Of String, String))) As List(Of Tuple(Of String, Boolean))
        Dim Result As New List(Of Tuple(Of String, Boolean))

        If Trim(username) <> "" Then
            Result = ReadSettingValues(MyRemotableDatabaseManagementInterfaceObj, AlterParameter, username, SectionNameVariableNameTupleList)
        Else
            ' With a blank user name, each request still gets a ("", False) entry, so results stay
            ' aligned with the input positions.
            For Each SectionNameVariableNameTuple In SectionNameVariableNameTupleList
                Result.Add(New Tuple(Of String, Boolean)("", False))
            Next
        End If

        Return Result

    End Function
#End Region

#Region "setting single and multiple (selectnumoreset, separatevaluepipeline, getsinglevalue, getmanyvalues)"

    ''' <summary>
    ''' Loads the profile database once and answers every requested pair from its Settings table.
    ''' Each pair yields the first matching row's Value with True, or ("", False) when there is no
    ''' match. The list always has exactly as many entries as pairs requested.
    ''' </summary>
    Private Function ReadSettingValues(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal username As String, ByVal SectionNameVariableNameTupleList As List(Of Tuple(Of String, String))) As List(Of Tuple(Of String, Boolean))
        Dim mylist As New List(Of Tuple(Of String, Boolean))

        Dim aDatabaseName As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\User\" & username & ".USR" & "\" & username & ".PDBX"
        Dim myDataSet As New DataSet

        Dim Result_Tmp As Boolean = False
        Dim databaseIsEncrypted As Boolean = False
        Dim DatabaseIsPatchedValue As Boolean = False
        Dim encryptionLevelValue As Boolean = False

        If FileIO.FileSystem.FileExists(aDatabaseName) Then
            If MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) Then
                Result_Tmp = True
            Else
                Result_Tmp = False
            End If
        End If

        ' A failed read leads to recreation only when the file is missing. An existing file that
        ' fails to read gives all ("", False) entries and is left as it is.
        If Not Result_Tmp Then
            'provo col nome originario
            If Not FileIO.FileSystem.FileExists(aDatabaseName) Then
                Result_Tmp = CheckProfileDatabaseFileName(aDatabaseName)
                If Result_Tmp Then
                    Result_Tmp = MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue)
                End If
            End If
        End If

        If myDataSet IsNot Nothing And Result_Tmp Then
            If myDataSet.Tables.Contains("Settings") Then
                For Each SectionNameVariableNameTuple In SectionNameVariableNameTupleList
                    Dim SectionName As String = SectionNameVariableNameTuple.Item1
                    Dim VariableName As String = SectionNameVariableNameTuple.Item2
                    ' Section and Variable must both match exactly, with quotes escaped for the
                    ' filter. If duplicates exist, only the first match is used.
                    Dim DataRowList() As DataRow = myDataSet.Tables("Settings").Select("Section='" & Replace(SectionName, "'", "''") & "' AND Variable='" & Replace(VariableName, "'", "''") & "'")

                    If DataRowList.Length > 0 Then
                        Dim ValueTuple As New Tuple(Of String, Boolean)(DataRowList(0).Item("Value"), True)
                        mylist.Add(ValueTuple)
                    Else
                        Dim ValueTuple As New Tuple(Of String, Boolean)("", False)
                        mylist.Add(ValueTuple)

                    End If

                Next

            End If
        End If

        ' Pads the list when the database could not be read or had no Settings table. For example,
        ' with 3 pairs requested and 0 produced, remaingNotFound is 2 and the loop adds 3 entries.
        ' With all produced it is -1 and nothing is added.
        Dim remaingNotFound As Integer = SectionNameVariableNameTupleList.Count - mylist.Count - 1
        For u As Integer = 0 To remaingNotFound
            Dim ValueTuple As New Tuple(Of String, Boolean)("", False)
            mylist.Add(ValueTuple)
        Next

        myDataSet = Nothing

        Return mylist

    End Function

    ''' <summary>
    ''' Sets one Section/Element value and saves the whole database only when something changed.
    ''' Loading and recreating the file work the same way as in ReadSettingValues. It returns True
    ''' when an existing row was found, changed or not. Adding a new row also saves the file, but
    ''' the result stays False.
    ''' </summary>
    Private Function WriteSettingValue(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String, ByVal Valore As String) As Boolean

        Dim Result As Boolean = False
        Dim aDatabaseName As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\User\" & username & ".USR" & "\" & username & ".PDBX"
        Dim myDataSet As New DataSet

        Dim read_Result_Tmp As Boolean = False
        Dim databaseIsEncrypted As Boolean = False
        Dim DatabaseIsPatchedValue As Boolean = False
        Dim encryptionLevelValue As Boolean = False

        If FileIO.FileSystem.FileExists(aDatabaseName) Then
            If MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) Then
                read_Result_Tmp = True
            Else
                read_Result_Tmp = False
            End If
        End If

        If Not read_Result_Tmp Then
            'provo col nome originario
            If Not FileIO.FileSystem.FileExists(aDatabaseName) Then
                read_Result_Tmp = CheckProfileDatabaseFileName(aDatabaseName)
                If read_Result_Tmp Then
                    read_Result_Tmp = MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue)
                End If
            End If
        End If

        If myDataSet IsNot Nothing And read_Result_Tmp Then
            If myDataSet.Tables.Contains("Settings") Then

                Dim DataRowList() As DataRow = myDataSet.Tables("Settings").Select("Section='" & Replace(Sezione, "'", "''") & "' AND Variable='" & Replace(Elemento, "'", "''") & "'")
                If DataRowList.Length > 0 Then
                    ' An unchanged value causes no write, which avoids rewriting the file for
                    ' repeated identical sets.
                    If CStr(DataRowList(0).Item("Value")) <> Valore Then
                        'devo modificare il valore
                        DataRowList(0).Item("Value") = Valore

                        ' Before each save the dataset is renamed to the user name and its changes
                        ' are committed.
                        If myDataSet.DataSetName <> username Then myDataSet.DataSetName = username
                        myDataSet.AcceptChanges()
                        MyWrite_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, myDataSet, LandaVik.LorneNex.DatabaseTypeEnum.Settings, aDatabaseName, databaseIsEncrypted)
                    End If
                    Result = True

                Else
                    ' A missing entry is appended as a new Section/Variable/Value row and then
                    ' saved like an update.
                    Dim myrow As DataRow = myDataSet.Tables("Settings").NewRow
                    myrow.Item("Section") = Sezione
                    myrow.Item("Variable") = Elemento
                    myrow.Item("Value") = Valore
                    myDataSet.Tables("Settings").Rows.Add(myrow)

                    If myDataSet.DataSetName <> username Then myDataSet.DataSetName = username
                    myDataSet.AcceptChanges()
                    MyWrite_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, myDataSet, LandaVik.LorneNex.DatabaseTypeEnum.Settings, aDatabaseName, databaseIsEncrypted)
                End If
            End If
        End If

        myDataSet = Nothing

        Return Result
    End Function

    ''' <summary>
    ''' Removes the first Settings row matching Section and Element, then saves the database. It
    ''' returns True only when a row was found and removed. Further duplicate rows stay in place.
    ''' </summary>
    Private Function DeleteSettingValue(ByVal MyRemotableDatabaseManagementInterfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, _
                                AlterParameter As LandaVik.LorneNex.AlterDeviceEnum, ByVal username As String, ByVal Sezione As String, ByVal Elemento As String) As Boolean

        Dim Result As Boolean = False
        Dim aDatabaseName As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\User\" & username & ".USR" & "\" & username & ".PDBX"
        Dim myDataSet As New DataSet

        Dim read_Result_Tmp As Boolean = False
        Dim databaseIsEncrypted As Boolean = False
        Dim DatabaseIsPatchedValue As Boolean = False
        Dim encryptionLevelValue As Boolean = False

        If FileIO.FileSystem.FileExists(aDatabaseName) Then
            If MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue) Then
                read_Result_Tmp = True
            Else
                read_Result_Tmp = False
            End If
        End If

        If Not read_Result_Tmp Then
            'provo col nome originario
            If Not FileIO.FileSystem.FileExists(aDatabaseName) Then
                read_Result_Tmp = CheckProfileDatabaseFileName(aDatabaseName)
                If read_Result_Tmp Then
                    read_Result_Tmp = MyRead_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, LandaVik.LorneNex.DatabaseTypeEnum.Settings, AlterParameter, myDataSet, aDatabaseName, databaseIsEncrypted, DatabaseIsPatchedValue, encryptionLevelValue)
                End If
            End If
        End If

        If myDataSet IsNot Nothing And read_Result_Tmp Then
            If myDataSet.Tables.Contains("Settings") Then
                Dim DataRowList() As DataRow = myDataSet.Tables("Settings").Select("Section='" & Replace(Sezione, "'", "''") & "' AND Variable='" & Replace(Elemento, "'", "''") & "'")
                If DataRowList.Length > 0 Then
                    ' Delete only marks the row. The AcceptChanges below then removes it from the
                    ' table, so the saved dataset no longer contains it.
                    DataRowList(0).Delete()

                    If myDataSet.DataSetName <> username Then myDataSet.DataSetName = username
                    myDataSet.AcceptChanges()
                    MyWrite_GENERAL_MACRO(MyRemotableDatabaseManagementInterfaceObj, myDataSet, LandaVik.LorneNex.DatabaseTypeEnum.Settings, aDatabaseName, databaseIsEncrypted)

                    Result = True
                End If
            End If
        End If

        myDataSet = Nothing

        Return Result
    End Function

#End Region

End Class

End Namespace
