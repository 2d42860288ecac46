' Copies calibration rows from an imported DataSet into the active device's DataSet, then redraws
' the editor panels for the tables that gained rows. ImportTableRows walks each named table and
' skips several kinds of row: rows of another calibration type, rows not found in the ELF when
' that check is asked for, and rows whose FactoryName the device already has. It builds each new
' row from column defaults plus the imported values, and adds any scaling, increment or group rows
' it references that the device lacks. Each row added to one of the five calibration tables bumps
' that table's counter on the ImportCounter. RefreshChangedTables reads the same counters, so it
' must get the ImportCounter that the import filled. For each table with a positive count it calls
' CommitDeviceChanges, which accepts all DataSet changes, sets ImportCommitted and rebinds the
' shared lists, and only then rebuilds the panel.
Imports DeviceContext
Imports LandaVik

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Set to True by CommitDeviceChanges each time imported changes are accepted; nothing in this
    ''' module sets it back to False, so it stays True once any refresh has committed.
    ''' </summary>
    Public ImportCommitted As Boolean

#Region " Import form from other device..."


    ''' <summary>
    ''' Refreshes the panels of the calibration tables that received imported items.
    ''' </summary>
    ''' <param name="AggregatelesList">Names of the calibration tables to refresh.</param>
    ''' <remarks></remarks>
    Public Sub RefreshChangedTables(ByVal AggregatelesList As List(Of String), ByVal NewCalItemsCounts As ImportCounter)

        ' Table names are handled one at a time in list order; a name other than the five
        ' calibration tables below, such as Channels, matches no Case and gets neither a commit
        ' nor a refresh.
        For Each TableName As String In AggregatelesList
            ' Each Case tests the counter that ImportTableRows increments for that table:
            ' CalibrationValues uses UpdatedCount, CalibrationCurves DeletedCount,
            ' CalibrationSharedAxes WarningCount, CalibrationMaps SkippedCount and
            ' CalibrationCuboids ErrorCount; the pairing must match in both methods or a table
            ' with new rows will not be redrawn.
            Select Case TableName
                ' -------------------------------------------------- CalibrationValues
                Case "CalibrationValues"
                    ' Zero means no CalibrationValues row was added, so this table gets neither a
                    ' commit nor a rebuild.
                    If NewCalItemsCounts.UpdatedCount() > 0 Then
                        ' Commit the imported changes before the panel is rebuilt
                        Call CommitDeviceChanges()
                        '
                        Dim oDataTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName)
                        'CALIBRATION VALUES DISPLAY HERE
                        ' Hide the panel while it is rebuilt
                        DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL.Visible = False

                        ' Rebuilds the values panel from the already committed DataSet; Visible is
                        ' set back to True only after this call returns.
                        Call ShowCalibrationValues()

                        DeviceEditorControlRegistry.ControlRegistry.GetValues().VALUES_ALL.Visible = True
                        oDataTable = Nothing

                    End If

                    ' -------------------------------------------------- CalibrationCurves
                Case "CalibrationCurves"
                    ' A positive DeletedCount here is the number of CalibrationCurves rows added
                    ' by ImportTableRows.
                    If NewCalItemsCounts.DeletedCount() > 0 Then
                        ' Commit the imported changes before the panel is rebuilt
                        Call CommitDeviceChanges()
                        '
                        Dim oDataTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName)
                        'CalibrationCurves display here
                        ' Hide the panel while it is rebuilt
                        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ARRAY_ALL.Visible = False

                        ' Reloads the curves panel from the committed DataSet while ARRAY_ALL is
                        ' hidden.
                        Call LoadCurves()

                        DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain().ARRAY_ALL.Visible = True
                        oDataTable = Nothing

                    End If

                    ' -------------------------------------------------- CalibrationSharedAxes
                Case "CalibrationSharedAxes"
                    ' WarningCount holds the number of added CalibrationSharedAxes rows.
                    ' CommitDeviceChanges runs once for every table refreshed here, so when
                    ' several tables changed, AcceptChanges and the rebinding of scalings,
                    ' increments and groups repeat for each one.
                    If NewCalItemsCounts.WarningCount() > 0 Then
                        ' Commit the imported changes before the panel is rebuilt
                        Call CommitDeviceChanges()
                        '
                        Dim oDataTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName)
                        'CalibrationSharedAxes display here
                        ' Hide the panel while it is rebuilt
                        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ARRAY_ALL.Visible = False

                        ' The tab is set from the device's ElfOriented value first, and the
                        ' content build runs after it.
                        Call SetSharedAxesTab(ActiveDevice.CurrentDevice.ElfOriented)
                        Call CalibrationSharedAxes_build_Content_Codice()

                        DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain().ARRAY_ALL.Visible = True
                        oDataTable = Nothing

                    End If

                    ' -------------------------------------------------- CalibrationMaps
                Case "CalibrationMaps"
                    ' SkippedCount holds the number of added CalibrationMaps rows.
                    If NewCalItemsCounts.SkippedCount() > 0 Then
                        ' Commit the imported changes before the panel is rebuilt
                        Call CommitDeviceChanges()
                        '
                        Dim oDataTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName)
                        'CalibrationMaps display here
                        ' Hide the panel while it is rebuilt
                        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ARRAY_ALL.Visible = False

                        Call LoadMaps()

                        DeviceEditorControlRegistry.ControlRegistry.GetMapsMain().ARRAY_ALL.Visible = True
                        oDataTable = Nothing

                    End If

                    ' -------------------------------------------------- CalibrationCuboids
                Case "CalibrationCuboids"
                    ' ErrorCount holds the number of added CalibrationCuboids rows.
                    If NewCalItemsCounts.ErrorCount() > 0 Then
                        ' Commit the imported changes before the panel is rebuilt
                        Call CommitDeviceChanges()
                        '
                        Dim oDataTable As DataTable = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName)
                        'CalibrationCuboids display here
                        ' Hide the panel while it is rebuilt
                        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ARRAY_ALL.Visible = False

                        ' Rebuilds the cuboids view while its ARRAY_ALL panel is hidden.
                        Call RefreshCalibrationView()

                        DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain().ARRAY_ALL.Visible = True
                        oDataTable = Nothing

                    End If

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Writes a readable log into SB and adds rows to the active device's DataSet as pending
    ''' changes; nothing here accepts them, which CommitDeviceChanges does later. calType picks
    ''' which imported rows are taken by their CalibrationTypeID, and CheckIfExistsInElf only has an
    ''' effect when the device is ElfOriented. Each table in AggregatelesList is indexed by name in
    ''' both dsImport and the device DataSet without a Contains check.
    ''' </summary>
    Private Sub ImportTableRows(ByVal SB As System.Text.StringBuilder, ByVal dsImport As DataSet, ByVal calType As String, _
                            ByVal CheckIfExistsInElf As Boolean, ByVal AggregatelesList As List(Of String), ByVal NewCalItemsCounts As ImportCounter)

        ' R and i serve all loops below; i is used only as the index over the split group IDs.
        Dim R As DataRow
        Dim i As Integer

        For Each TableName As String In AggregatelesList

            ' Defaults passed to Naviga2 for tables without their own Case are ParentTypeCode 2
            ' with the name check on; Channels uses 8 and CalibrationValues 4, both with the check
            ' off.
            Dim IsMapNameCheckNeeded As Boolean = True
            Dim ParentTypeCode As Integer = 2

            Select Case TableName
                Case "Channels"
                    ParentTypeCode = 8
                    IsMapNameCheckNeeded = False
                Case "CalibrationValues"
                    ParentTypeCode = 4
                    IsMapNameCheckNeeded = False
            End Select


            For Each R In dsImport.Tables(TableName).Rows

                ' Only rows of the requested type are imported; the test compares strings, so the
                ' CStr form of CalibrationTypeID must equal calType exactly.
                If CStr(R.Item("CalibrationTypeID")) <> calType Then Continue For

                ' The ELF lookup runs only when the device is ElfOriented and the caller asked for
                ' it; otherwise every row of the right type goes straight to the duplicate check.
                If ActiveDevice.CurrentDevice.ElfOriented Then

                    If CheckIfExistsInElf Then
                        Dim NodeParentRef As Integer = -1
                        Dim NodeName As String = ""

                        Dim nodeType As ECTDbClassLibrary.ElfClass.ELFChildType
                        nodeType = New ECTDbClassLibrary.ElfClass.ELFChildType
                        nodeType.NewName = ""

                        ' NodeParentRef is -1 before this call; if it is still -1 afterwards the
                        ' row is skipped, so only a value written by Naviga2 lets the row through.
                        IxdeLio.Generico.elfo.Naviga2(CStr(R.Item("FactoryName")), IsMapNameCheckNeeded, ParentTypeCode, NodeParentRef, NodeName, nodeType)

                        If NodeParentRef = -1 Then
                            Continue For
                        End If

                    End If


                End If


                'Check if it is already present
                Dim FoundRow() As DataRow = FindCalibrationRows(CStr(R.Item("FactoryName")), ActiveDevice.CurrentDevice.NomeDesAttivo)
                ' Rows are matched by FactoryName under the active NomeDesAttivo; a match drops
                ' the imported row without any log line, so rows the device already has are left
                ' as they are.
                If FoundRow.Length > 0 Then
                    'Ignore this report
                    Continue For
                End If

                ' Logged only for rows that are really added: a blank line, then the name, with
                ' any scaling and increment messages following beneath it.
                SB.AppendLine("")
                SB.AppendLine("Adding variable " & CStr(R.Item("FactoryName")) & "...")

                ' The new row follows the device table's schema, not the import table's.
                Dim RowN As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName).NewRow

                'Fill it with default values
                For Each C As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName).Columns
                    ' Every device column gets a value first: its DefaultValue when set and not
                    ' DBNull, else "" for String, False for Boolean and 0 for any other type.
                    ' Columns the import lacks, and scaling or increment columns whose ID is empty
                    ' or unresolved, keep this value.
                    If C.DataType.Name.Equals("String") Then
                        If C.DefaultValue IsNot Nothing AndAlso Not IsDBNull(C.DefaultValue) Then
                            RowN.Item(C.ColumnName) = C.DefaultValue
                        Else
                            RowN.Item(C.ColumnName) = ""
                        End If

                    ElseIf C.DataType.Name.Equals("Boolean") Then
                        If C.DefaultValue IsNot Nothing AndAlso Not IsDBNull(C.DefaultValue) Then
                            RowN.Item(C.ColumnName) = C.DefaultValue
                        Else
                            RowN.Item(C.ColumnName) = False
                        End If
                    Else
                        If C.DefaultValue IsNot Nothing AndAlso Not IsDBNull(C.DefaultValue) Then
                            RowN.Item(C.ColumnName) = C.DefaultValue
                        Else
                            RowN.Item(C.ColumnName) = 0
                        End If

                    End If
                Next

                ' Only columns present in both tables are copied; import columns the device table
                ' lacks are ignored. The tests run in order, so a column whose name contains
                ' "_ScalingID" is never handled as an increment or group column.
                For Each C As DataColumn In dsImport.Tables(TableName).Columns


                    Dim newID As String


                    'Find the scaling ID and its values
                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName).Columns.Contains(C.ColumnName) Then
                        If C.ColumnName.Contains("_ScalingID") Then

                            'Try to find the name of the ScalingID, maybe it's already present into the xdf file
                            Dim scalingID As String
                            ' The ID is upper-cased before every lookup and is also the ID written
                            ' to the device, so an imported "ab1" is looked up and stored as
                            ' "AB1"; quotes are doubled to keep the Select filter valid.
                            scalingID = StringaNonNull(R.Item(C.ColumnName)).ToUpper

                            ' With an empty ID the column keeps the default set by the fill loop.
                            If scalingID <> "" Then

                                Dim V1 As Double
                                Dim V2 As Double
                                Dim V3 As Double
                                Dim V4 As Double
                                ' G1, O1, G2 and O2 come from the first matching import scaling;
                                ' if the import has none, the values 1, 0, 0 and 1 are used
                                ' instead.
                                Dim FoundRowCalSc() As DataRow = dsImport.Tables("CalibrationScalings").Select("ID='" & scalingID.Replace("'", "''") & "'")
                                If FoundRowCalSc.Length > 0 Then
                                    V1 = CDbl(FoundRowCalSc(0).Item("G1"))
                                    V2 = CDbl(FoundRowCalSc(0).Item("O1"))
                                    V3 = CDbl(FoundRowCalSc(0).Item("G2"))
                                    V4 = CDbl(FoundRowCalSc(0).Item("O2"))
                                Else
                                    V1 = 1
                                    V2 = 0
                                    V3 = 0
                                    V4 = 1
                                End If


                                'Check Now if the file already contains that scalingID or a different one with the same values
                                'Ok Step 1
                                'See if exists a scalingID into the xdf file with the same values passed here
                                Dim foundScalingID As String
                                Dim isTheSameScalingID As Boolean = False
                                foundScalingID = ""
                                ' Matches by exact ID string and stops at the first hit; the four
                                ' values are compared only to choose the log message.
                                For Each rowScaling As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows
                                    If CStr(rowScaling.Item("ID")) = scalingID Then
                                        foundScalingID = CStr(rowScaling.Item("ID"))

                                        If CDbl(rowScaling.Item("G1")) = V1 And _
   CDbl(rowScaling.Item("O1")) = V2 And _
   CDbl(rowScaling.Item("G2")) = V3 And _
   CDbl(rowScaling.Item("O2")) = V4 Then
                                            isTheSameScalingID = True
                                        End If

                                        Exit For
                                    End If
                                Next

                                ' An existing scaling always wins: the row points at the device's
                                ' ID and the imported values are dropped even when they differ.
                                ' Scalings added for earlier rows are already in the table, so a
                                ' second imported row with the same new ID lands here and is
                                ' logged as existing.
                                If foundScalingID <> "" Then
                                    SB.AppendLine(" Scaling " & scalingID & " exists in the current device")
                                    If isTheSameScalingID Then
                                        SB.AppendLine("  and the Scalings of the 2 devices have the same parameters")
                                    Else
                                        SB.AppendLine("  but the Scaling of the imported device has different parameters.")
                                        SB.AppendLine("  The parameters of the Scaling of the current device will be used instead.")
                                    End If


                                    RowN.Item(C.ColumnName) = foundScalingID

                                Else
                                    SB.AppendLine(" Scaling " & scalingID & " do NOT exist in the current device and will be added to the Scaling list.")

                                    'Check for errors
                                    'See if exists a scalingID into the xdf file with the same values passed here
                                    For Each rowScaling As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows
                                        ' Warning only: when a device scaling under another ID has
                                        ' identical values, the first such ID is logged, but a new
                                        ' scaling is still added below.
                                        If CDbl(rowScaling.Item("G1")) = V1 And _
   CDbl(rowScaling.Item("O1")) = V2 And _
   CDbl(rowScaling.Item("G2")) = V3 And _
   CDbl(rowScaling.Item("O2")) = V4 Then
                                            SB.AppendLine("  warning error. The Scaling " & CStr(rowScaling.Item("ID")) & " of the current device has the same parameters as Scaling " & scalingID & " of the imported device")
                                            Exit For
                                        End If

                                    Next

                                    newID = scalingID
                                    Dim newRowScaling As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").NewRow
                                    newRowScaling.Item("ID") = newID
                                    ' Type is stored as the string "1"; Str(1) gives " 1" with a
                                    ' leading sign space, and Trim removes it.
                                    newRowScaling.Item("Type") = Trim(Str(1))
                                    newRowScaling.Item("LimitType") = ""
                                    newRowScaling.Item("LimitMode") = 0
                                    newRowScaling.Item("RangeCorrectionModeForEquiSpacedBP") = 0
                                    newRowScaling.Item("EquiSpacedBPCount") = 0

                                    newRowScaling.Item("G1") = V1
                                    newRowScaling.Item("O1") = V2
                                    newRowScaling.Item("G2") = V3
                                    newRowScaling.Item("O2") = V4

                                    ' The scaling is added before the row points at it, so later
                                    ' imported rows in this call find it as existing.
                                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows.Add(newRowScaling)
                                    RowN.Item(C.ColumnName) = newID

                                End If

                            End If


                        ElseIf C.ColumnName.Contains("Var_IncrementID") Then

                            'Get the Increment name
                            Dim incrID As String
                            ' Upper-cased the same way as scaling IDs, for lookup and for storage.
                            incrID = StringaNonNull(R.Item(C.ColumnName)).ToUpper

                            If incrID <> "" Then

                                Dim incType As Integer
                                Dim algSmallInc As Double
                                Dim algBigInc As Double
                                Dim percSmallInc As Double
                                Dim percBigInc As Double
                                Dim FoundRowsINC() As DataRow = dsImport.Tables("Increments").Select("ID='" & incrID.Replace("'", "''") & "'")
                                ' Unlike scalings there is no fallback: if the import has no
                                ' Increments row with this ID, nothing is logged or added and the
                                ' column keeps its default from the fill loop.
                                If FoundRowsINC.Length > 0 Then
                                    incType = CInt(FoundRowsINC(0).Item("Type"))
                                    algSmallInc = CDbl(FoundRowsINC(0).Item("AlgebraicSmallIncrement"))
                                    algBigInc = CDbl(FoundRowsINC(0).Item("AlgebraicLargeIncrement"))
                                    percSmallInc = CDbl(FoundRowsINC(0).Item("PercentageSmallIncrement"))
                                    percBigInc = CDbl(FoundRowsINC(0).Item("PercentageLargeIncrement"))


                                    'Check Now if the file already contains that increment or a different one with the same values
                                    Dim foundincId As String
                                    Dim isTheSameIncrementParams As Boolean = False
                                    foundincId = ""
                                    ' Found by exact ID; the five values, Type included, only
                                    ' decide which message is logged, since the device's increment
                                    ' is kept either way.
                                    For Each rowIncrement As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows
                                        If CStr(rowIncrement.Item("ID")) = incrID Then
                                            foundincId = CStr(rowIncrement.Item("ID"))

                                            If CInt(rowIncrement.Item("Type")) = incType And _
   CDbl(rowIncrement.Item("AlgebraicSmallIncrement")) = algSmallInc And _
   CDbl(rowIncrement.Item("AlgebraicLargeIncrement")) = algBigInc And _
   CDbl(rowIncrement.Item("PercentageSmallIncrement")) = percSmallInc And _
   CDbl(rowIncrement.Item("PercentageLargeIncrement")) = percBigInc Then
                                                isTheSameIncrementParams = True
                                            End If

                                            Exit For
                                        End If
                                    Next

                                    If foundincId <> "" Then
                                        SB.AppendLine(" Increment " & incrID & " exists in the current device")
                                        If isTheSameIncrementParams Then
                                            SB.AppendLine("  and the Increments of the 2 devices have the same parameters")
                                        Else
                                            SB.AppendLine("  but the Increment of the imported device has different parameters.")
                                            SB.AppendLine("  The parameters of the Increment of the current device will be used instead.")
                                        End If


                                        RowN.Item(C.ColumnName) = foundincId

                                    Else
                                        SB.AppendLine(" Increment " & incrID & " do NOT exist in the current device and will be added to the Increment list.")


                                        'check for errors
                                        For Each rowIncrement As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows
                                            ' Warning only: a new increment is still added even
                                            ' when an equal one exists under another ID.
                                            If CInt(rowIncrement.Item("Type")) = incType And _
   CDbl(rowIncrement.Item("AlgebraicSmallIncrement")) = algSmallInc And _
   CDbl(rowIncrement.Item("AlgebraicLargeIncrement")) = algBigInc And _
   CDbl(rowIncrement.Item("PercentageSmallIncrement")) = percSmallInc And _
   CDbl(rowIncrement.Item("PercentageLargeIncrement")) = percBigInc Then
                                                SB.AppendLine("  warning error. The Increment " & CStr(rowIncrement.Item("ID")) & " of the current device has the same parameters as Increment " & incrID & " of the imported device")
                                                Exit For
                                            End If
                                        Next


                                        ' The new increment keeps the imported ID and values, and
                                        ' it is added before the row points at it, so later rows
                                        ' in the same import find it as existing.
                                        newID = incrID
                                        Dim newRowIncrement As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").NewRow
                                        newRowIncrement.Item("ID") = newID

                                        newRowIncrement.Item("Type") = incType
                                        newRowIncrement.Item("AlgebraicSmallIncrement") = algSmallInc
                                        newRowIncrement.Item("AlgebraicLargeIncrement") = algBigInc
                                        newRowIncrement.Item("PercentageSmallIncrement") = percSmallInc
                                        newRowIncrement.Item("PercentageLargeIncrement") = percBigInc

                                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Increments").Rows.Add(newRowIncrement)
                                        RowN.Item(C.ColumnName) = newID

                                    End If

                                End If

                            End If

                        ElseIf C.ColumnName.Contains("GroupID") Then
                            'Add the Group that is missing in the xdf file
                            Dim GroupName As String
                            ' The cell may hold several group IDs separated by ";". For example,
                            ' with "G1;G2" where the device has G1 and only the import has G2, one
                            ' Groups row is added for G2, and the cell is copied unchanged as
                            ' "G1;G2".
                            GroupName = CStr(R.Item(C.ColumnName))
                            Dim oneGroup() As String
                            oneGroup = Split(GroupName, ";")
                            For i = 0 To UBound(oneGroup)
                                ' Each ID is looked up in the device first; a group added for an
                                ' earlier part or row is found here, so a repeated ID is added
                                ' only once.
                                Dim FoundRowCalSc() As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select("ID='" & oneGroup(i).Replace("'", "''") & "'")
                                If FoundRowCalSc.Length = 0 Then

                                    'But First check if exists in this importing ds
                                    Dim FoundRowCalSc2(0) As DataRow
                                    Dim FoundRowCalSc2Count As Integer = 0

                                    ' The import's "Groups" table is searched first, and
                                    ' "CalibrationGroups" only when "Groups" is absent; if neither
                                    ' holds the ID, no group is added but the cell still keeps it.
                                    If dsImport.Tables.Contains("Groups") Then
                                        FoundRowCalSc2 = dsImport.Tables("Groups").Select("ID='" & oneGroup(i).Replace("'", "''") & "'")
                                        FoundRowCalSc2Count = FoundRowCalSc2.Length

                                    ElseIf dsImport.Tables.Contains("CalibrationGroups") Then
                                        FoundRowCalSc2 = dsImport.Tables("CalibrationGroups").Select("ID='" & oneGroup(i).Replace("'", "''") & "'")
                                        FoundRowCalSc2Count = FoundRowCalSc2.Length
                                    End If


                                    If FoundRowCalSc2Count > 0 Then

                                        Dim newRowGroup As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").NewRow

                                        ' Only columns that both group tables share are copied;
                                        ' the other device columns keep the NewRow defaults.
                                        For Each CC As DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Columns
                                            If FoundRowCalSc2(0).Table.Columns.Contains(CC.ColumnName) Then
                                                newRowGroup.Item(CC.ColumnName) = FoundRowCalSc2(0).Item(CC.ColumnName)
                                            End If
                                        Next

                                        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows.Add(newRowGroup)
                                    End If

                                End If
                            Next

                            RowN.Item(C.ColumnName) = GroupName
                        Else
                            ' Any other shared column is copied as it is.
                            RowN.Item(C.ColumnName) = R.Item(C.ColumnName)

                            'Perform some checks and update of _Monotonicity values due to new enum
                            If C.ColumnName.EndsWith("_Monotonicity") Then
                                ' A stored _UNDEF value is remapped to Unknown after the copy; all
                                ' other values pass through unchanged.
                                If CInt(RowN.Item(C.ColumnName)) = LorneNex.MonotonicityEnum._UNDEF Then
                                    RowN.Item(C.ColumnName) = LorneNex.MonotonicityEnum.Unknown 'Just to convert the UNDEF=0 value
                                End If
                            End If

                        End If
                    End If

                Next

                ' Overwrites the imported value, so the row belongs to the active NomeDesAttivo
                ' rather than to calType.
                RowN.Item("CalibrationTypeID") = ActiveDevice.CurrentDevice.NomeDesAttivo

                ' Added as a pending change; it stays in the Added state until CommitDeviceChanges
                ' accepts it.
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables(TableName).Rows.Add(RowN)
                ' Bumps the per-table counter that RefreshChangedTables reads back; Channels rows
                ' are added but counted nowhere, so they never trigger a refresh.
                Select Case TableName

                    ' --------------------------------------------------  Values
                    Case "CalibrationValues"
                        NewCalItemsCounts.SetUpdatedCount(NewCalItemsCounts.UpdatedCount() + 1)

                    ' --------------------------------------------------  Curves
                    Case "CalibrationCurves"
                        NewCalItemsCounts.SetDeletedCount(NewCalItemsCounts.DeletedCount() + 1)

                    ' --------------------------------------------------  Maps
                    Case "CalibrationMaps"
                        NewCalItemsCounts.SetSkippedCount(NewCalItemsCounts.SkippedCount() + 1)

                    ' -------------------------------------------------- Cubes
                    Case "CalibrationCuboids"
                        NewCalItemsCounts.SetErrorCount(NewCalItemsCounts.ErrorCount() + 1)

                    ' -------------------------------------------------- Shared axes
                    Case "CalibrationSharedAxes"
                        NewCalItemsCounts.SetWarningCount(NewCalItemsCounts.WarningCount() + 1)
                End Select

            Next


        Next

    End Sub

#End Region


#Region " Import from .xdf file "

    ''' <summary>
    ''' Commits the imported changes and refreshes scalings, increments and groups.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CommitDeviceChanges()

        ' Marks that imported data has been committed; RefreshChangedTables reaches this only for
        ' tables whose counter is positive.
        ImportCommitted = True

        ' Set LogicallyDeclaredChange on here,
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        '
        ' Accept changes on DataSet
        Dim DisableConstraintsObsoleteFlag As Boolean = ExchangeFillingControlsFlag(True)
        '
        ' Accept changes on DataSet here.
        ActiveDevice.CurrentDevice.DeviceDataSet.AcceptChanges()
        '
        ' Restore the original status value for the constraints
        ExchangeFillingControlsFlag(DisableConstraintsObsoleteFlag)

        ' By now AcceptChanges has turned every added calibration, scaling, increment and group
        ' row into an unchanged row, so the rebinding below works from committed data.
        ' ExchangeFillingControlsFlag was given True and then its returned earlier value, which
        ' leaves that flag as it was before this method.
        Call BindScalings()

        ' Increments may have gained rows during ImportTableRows, so they are rebound after the
        ' scalings.
        Call BindIncrements()

        ' Group buttons and grids are refreshed because ImportTableRows can add rows to the Groups
        ' table.
        Call UpdateGroupButtons()

        Call RefreshGroupGrids()

        ' ELF validation runs only for ElfOriented devices, after all bindings and group displays
        ' have been refreshed.
        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim elfResult As Boolean = False
            ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", elfResult)
        End If

    End Sub


#End Region

End Module
End Namespace
