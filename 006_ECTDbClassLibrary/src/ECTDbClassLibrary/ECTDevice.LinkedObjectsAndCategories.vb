Imports LandaVik
Imports LandaVik.StringModule

Namespace ECTDbClassLibrary
Partial Public Class ECTDevice

    ''' <summary>
    ''' Tables of objects that can reference scalings, formulas, increments and groups.
    ''' </summary>
    Private Shared ReadOnly ObjectTables As String() = {"Channels", "VirtualChannels", "CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids", "CalibrationSharedAxes"}

    ''' <summary>
    ''' Field prefixes of the dimensions of an object: "" for single values and channels, Var_ for
    ''' the values of an array and BreakPointN_ for its axes (DimensionIndex -1, 0, 1 to 3).
    ''' </summary>
    Private Shared ReadOnly DimensionPrefixes As String() = {"", "Var_", "BreakPoint1_", "BreakPoint2_", "BreakPoint3_"}

    ''' <summary>
    ''' Adds to list one entry per object dimension whose field (prefix and fieldSuffix) satisfies
    ''' the test.
    ''' </summary>
    Private Sub ListaOggettiCollegati(ByVal fieldSuffix As String, ByVal calibrationTypeID As String, ByVal test As Func(Of String, Boolean), ByVal list As List(Of Fata))
        For Each tableName As String In ObjectTables
            If Not DeviceDataSet.Tables.Contains(tableName) Then Continue For
            Dim table As DataTable = DeviceDataSet.Tables(tableName)
            For i As Integer = 0 To table.Rows.Count - 1
                Dim row As DataRow = table.Rows(i)
                If row.RowState = DataRowState.Deleted Then Continue For
                Dim rowDescriptor As String = If(table.Columns.Contains("CalibrationTypeID"), FieldText(row, "CalibrationTypeID"), "")
                If calibrationTypeID <> "" And rowDescriptor <> "" And rowDescriptor <> calibrationTypeID Then Continue For
                For d As Integer = 0 To DimensionPrefixes.Length - 1
                    Dim field As String = DimensionPrefixes(d) & fieldSuffix
                    If Not table.Columns.Contains(field) OrElse Not test(FieldText(row, field)) Then Continue For
                    Dim fata As Fata
                    fata.FactoryName = FieldText(row, "FactoryName")
                    fata.TableName = tableName
                    fata.DimensionIndex = d - 1
                    fata.rowIndex = i
                    fata.ChannelIndex = If(tableName = "Channels", i, -1)
                    fata.CalibrationTypeID = rowDescriptor
                    fata.CalibrationOffset = CInt(Val(FieldText(row, "OffsetByte")))
                    list.Add(fata)
                Next
            Next
        Next
    End Sub

    Public Sub ListaOggettiCollegatiAQuestoIncremento(ByVal incrementID As String, ByRef list As List(Of Fata))
        ListaOggettiCollegati("IncrementID", "", Function(v) v <> "" And v = incrementID, list)
    End Sub

    Public Sub ListaOggettiCollegatiAQuestaFormula(ByVal formulaID As String, ByVal calibrationTypeID As String, ByRef list As List(Of Fata))
        ListaOggettiCollegati("FormulaID", calibrationTypeID, Function(v) v <> "" And v = formulaID, list)
    End Sub

    ''' <summary>
    ''' Objects of the group (with withSubGroups also of its sub-groups, named group.sub) go to
    ''' used; objects of no existing group go to unused.
    ''' </summary>
    Public Sub ListaOggettiCollegatiAQuestoGruppo(ByVal groupID As String, ByRef used As List(Of Fata), ByRef unused As List(Of Fata), ByVal withSubGroups As Boolean)
        ListaOggettiCollegati("GroupID", "", Function(v) v <> "" And (v = groupID Or (withSubGroups And v.StartsWith(groupID & "."))), used)
        ListaOggettiCollegatiANessunGruppo(unused)
    End Sub

    Public Sub ListaOggettiCollegatiANessunGruppo(ByRef unused As List(Of Fata))
        Dim groups As New HashSet(Of String)
        If DeviceDataSet.Tables.Contains("Groups") Then
            For Each row As DataRow In DeviceDataSet.Tables("Groups").Rows
                If row.RowState <> DataRowState.Deleted Then groups.Add(FieldText(row, "ID"))
            Next
        End If
        ListaOggettiCollegati("GroupID", "", Function(v) Not groups.Contains(v), unused)
    End Sub

    ''' <summary>
    ''' Object types and limit types the editors offer, with their names in every language: the
    ''' rows of the menu tables that carry a Type (CalibrationObjectType, LimitType).
    ''' </summary>
    Public Function CreateListsOfIDSForLimitsAndCalibrationVariables() As DataSet
        Dim lists As New DataSet("Lists")
        Dim table As DataTable = Nothing
        For Each menu As DataSet In {SharedVars.ApplicationMenu, SharedVars.CommonMenu}
            If menu Is Nothing Then Continue For
            For Each menuTable As DataTable In menu.Tables
                If Not (menuTable.Columns.Contains("Type") And menuTable.Columns.Contains("ID")) Then Continue For
                If table Is Nothing Then
                    table = menuTable.Clone()
                    table.TableName = "Types"
                    lists.Tables.Add(table)
                End If
                For Each row As DataRow In menuTable.Rows
                    table.ImportRow(row)
                Next
            Next
        Next
        If table Is Nothing Then
            table = lists.Tables.Add("Types")
            table.Columns.Add("Type")
            table.Columns.Add("ID")
            If SharedVars.Extern_LinguaSel <> "" Then table.Columns.Add(SharedVars.Extern_LinguaSel)
        End If
        Return lists
    End Function

    ''' <summary>
    ''' Fills target with the types of lists selected by filter.
    ''' </summary>
    Public Sub ApplicaFiltroAiTipiDiOggettiDiCalibrazioneGestibili(ByVal lists As DataSet, ByVal filter As String, ByVal target As DataTable)
        If lists Is Nothing OrElse lists.Tables.Count = 0 Then Return
        target.Clear()
        If target.Columns.Count = 0 Then
            For Each column As DataColumn In lists.Tables(0).Columns
                target.Columns.Add(column.ColumnName, column.DataType)
            Next
        End If
        For Each row As DataRow In lists.Tables(0).Select(filter, "ID")
            target.ImportRow(row)
        Next
    End Sub

    Private Shared Function IsCalibrationCategory(ByVal category As LorneNex.SoftwareCategory) As Boolean
        Select Case category
            Case LorneNex.SoftwareCategory.LookupCalibration, LorneNex.SoftwareCategory.NonVolatile, LorneNex.SoftwareCategory.MachineCalibration, LorneNex.SoftwareCategory.Descriptors
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' A calibration area of the memory map has the extension of its category; a different one
    ''' is replaced by it and False is returned.
    ''' </summary>
    Public Function CheckIfCalibrationExtensionMatchesTheCalibrationTypeAndIfItDoesNotSetItToPredefinedValuesInDb(ByVal memoryRow As DataRow) As Boolean
        Dim category As LorneNex.SoftwareCategory = CType(CInt(Val(FieldText(memoryRow, "Category"))), LorneNex.SoftwareCategory)
        If Not IsCalibrationCategory(category) OrElse category = LorneNex.SoftwareCategory.Descriptors Then Return True
        Dim extension As String = ZenbeDor.GetDefaultCalibrationExtensionBasedOnCategoryandExtraCustomExtension(category, "")
        If FieldText(memoryRow, "Extension").ToUpper = extension Then Return True
        memoryRow("Extension") = extension
        Return False
    End Function

    ''' <summary>
    ''' An area that is not a calibration has no calibration extension; one found is cleared and
    ''' False is returned.
    ''' </summary>
    Public Function IfMemoryAreaIsIsNotACalibrationAndCheckAndResetCalibrationOnlyParameters(ByVal memoryRow As DataRow) As Boolean
        Dim category As LorneNex.SoftwareCategory = CType(CInt(Val(FieldText(memoryRow, "Category"))), LorneNex.SoftwareCategory)
        If IsCalibrationCategory(category) OrElse Not memoryRow.Table.Columns.Contains("Extension") Then Return True
        If FieldText(memoryRow, "Extension") = "" Then Return True
        memoryRow("Extension") = ""
        Return False
    End Function

    ''' <summary>
    ''' Content checks of the whole database: channels and virtual channels, string and size rules
    ''' of calibration values, memory map, duplicate IDs. Every correction is recorded in
    ''' ModificaInizialeContenuto_string.
    ''' </summary>
    Public Sub Data_VerificaContenutoDb(ByVal userInteraction As Boolean)
        RiesaminaContenutoCampiChannels(ElfOriented, userInteraction)
        RiesaminaContenutoCampiVirtualChannels(ElfOriented)
        If DeviceDataSet.Tables.Contains("CalibrationValues") Then
            For Each row As DataRow In DeviceDataSet.Tables("CalibrationValues").Rows
                If row.RowState = DataRowState.Deleted Then Continue For
                CalibrationValue_VerificaFormatoStringhe(row)
                CalibrationValue_VerificaUseMaxSize(row)
            Next
        End If
        Dim memoryMapChanged As Boolean = False
        ZenbeDor.VerificaMemoryMap(DeviceDataSet, memoryMapChanged)
        RecordContentChange(memoryMapChanged, "MemoryMap")
        CheckTabellaIdMultipli()
        CreaMappaITS()
    End Sub

End Class
End Namespace
