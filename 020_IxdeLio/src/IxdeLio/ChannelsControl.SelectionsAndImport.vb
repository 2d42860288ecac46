' Handles edits from the channel editor's selectors and imports channels into the current device's
' data set. The three selector methods read the current channel row through CalibrationImporter,
' rewrite one field ("Type" bits or "LoggerMaxPer"), and raise the device change flag only when
' the stored value differs. The two import functions get a source (an A2L file name or another
' device file), confirm through ConfirmAndLoadElf, disable the editor window, select all channels,
' and write a report header into a StringBuilder. They then run the import, show the error-event
' count and re-enable the window. AppendImportedChannels copies unknown channels into the current
' device, bringing along the scalings and groups they refer to, while the remaining handlers
' refresh views and the error state.
Imports System.Data
Imports ECTDbClassLibrary
Imports TorriRix
Imports ECTTabOrder
Imports ValnoTix
Imports ECTASAP2
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports EcuDeviceSync


Namespace IxdeLio
Partial Public Class ChannelsControl
    Inherits UserControl

    ''' <summary>
    ''' "Type" keeps two parts: the low byte (mask &amp;HFF) and the index shifted into bits 8 and
    ''' up. This method swaps in the new index and keeps the old low byte. Example: old Type
    ''' &amp;H0203 with new index 5 gives (5 * 256) Or &amp;H03 = &amp;H0503.
    ''' </summary>
    Public Sub SelRepresentationIndex_SelectedIndexChanged_Code(ByVal RepresentationIndexWITHOUTPOTFLAG_NEW As Int16)
        Dim ActualRow As DataRow

        ' Nothing means no channel is selected, so nothing is written or refreshed.
        ActualRow = CalibrationImporter.GetCurrentChannelRow()

        If ActualRow Is Nothing Then
            Exit Sub
        End If
        Dim OldType As Integer
        Dim OldRepresentationTypeWithPOTFLAG As Integer
        Dim TheNewType As Integer
        Dim TheResult As Boolean
        Dim TheRowHasChanged As Boolean
        Dim TheRecalculatedRowHasChanged As Boolean

        ' The old code comes from GetCurrentTypeCode, whereas the data-type handler below parses
        ' ActualRow("Type") directly.
        OldType = CalibrationImporter.GetCurrentTypeCode()
        OldRepresentationTypeWithPOTFLAG = OldType And &HFF

        TheNewType = (RepresentationIndexWITHOUTPOTFLAG_NEW * 256) Or OldRepresentationTypeWithPOTFLAG

        ' Reselecting the same index yields the same combined value and skips the save, but the
        ' error state, defaults and group refresh below still run.
        If TheNewType <> OldType Then
            ''''''''''''''''''''''''''''''''''''
            If ActualRow IsNot Nothing Then
                TheResult = CalibrationImporter.SaveTextValue(ActualRow, "Type", CStr(TheNewType), True, _
            SystemColors.WindowText, TheRowHasChanged, False, False)

            End If
            ''''''''''''''''''''''''''''''''''
        End If
        If ActualRow IsNot Nothing Then

            ' The index is read back from the row's "Type", so the error state reflects what the
            ' row actually holds after the save.
            CalibrationImporter.SetChannelErrorState(ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(ActualRow, "Type"))
            CalibrationImporter.RefreshChannelDefaults()

            ' Format and min/max are recalculated only when EditorFlagFillingControls is False. The change flag
            ' and dependent items are refreshed only if that recalculation altered the row.
            If ControlRegistry.EditorFlagFillingControls = False Then
                ' TheRecalculatedRowHasChanged is a fresh local that starts False and is passed to
                ' both recalculations, format first and then min/max; the refresh block runs only
                ' if it ends up True.
                ActiveDevice.CurrentDevice.RicalcolaFormatoInRigaCanale(ActiveDevice.CurrentDevice.ElfOriented, ActualRow, TheRecalculatedRowHasChanged, False)
                ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(ActiveDevice.CurrentDevice.ElfOriented, ActualRow, ActiveDevice.CurrentDevice.DeviceDataSet, TheRecalculatedRowHasChanged)
                If TheRecalculatedRowHasChanged = True Then
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    CalibrationImporter.RefreshChangeFlags()
                    RefreshGraphRangeItems()
                    RefreshFormatItem()

                End If
            End If
            ' Indexes 0 and 1 pass True as the third argument of ChangeGroup for group 2, and
            ' every other index passes False.
            Select Case RepresentationIndexWITHOUTPOTFLAG_NEW
                Case 0, 1
                    ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(2, Nothing, True, Nothing)
                Case Else
                    ControlRegistry.GetChannels().ChannelsBar.ChangeGroup(2, Nothing, False, Nothing)
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Mirror of the representation handler: keeps the high part of "Type" (mask &amp;HFF00) and
    ''' ORs in the selected index. Example: Type &amp;H0503 with index 7 gives &amp;H0500 Or 7 =
    ''' &amp;H0507. An index above 255 would also set bits in the high part, so callers pass 0 to
    ''' 255.
    ''' </summary>
    Public Sub SelDataType_SelectedIndexChanged_Code(ByVal SelDataTypeIndex As Integer)

        Dim ActualRow As DataRow
        Dim OldType As Integer
        Dim OldRepresentationTypeWithoutPOTFLAG As Integer
        Dim TheNewType As Integer

        ActualRow = CalibrationImporter.GetCurrentChannelRow()

        If ActualRow Is Nothing Then
            Exit Sub
        End If


        ' Val reads the leading number of the stored text, so a non-numeric value yields 0 and the
        ' result is then just the selected index.
        OldType = Val(ActualRow("Type"))
        OldRepresentationTypeWithoutPOTFLAG = OldType And &HFF00

        TheNewType = OldRepresentationTypeWithoutPOTFLAG Or SelDataTypeIndex

        If TheNewType <> OldType Then
            Dim TheResult As Boolean
            Dim TheRowHasChanged As Boolean
            ''''''''''''''''''''''''''''''''''''
            If ActualRow IsNot Nothing Then
                TheResult = CalibrationImporter.SaveTextValue(ActualRow, "Type", CStr(TheNewType), True, _
            SystemColors.WindowText, TheRowHasChanged, False, False)


            End If
            ''''''''''''''''''''''''''''''''''
        End If
        ' Visibility of the default fields is re-evaluated even when the type did not change.
        DeterminaVisibilityDefaultCanale()
    End Sub
    ''' <summary>
    ''' newValueIndex is a range code that FromRangeCode turns into the stored period; a negative
    ''' index, such as no selection, stores "0" instead.
    ''' </summary>
    Public Sub SelPer_SelectedIndexChanged_Code(newValueIndex As Integer)
        Dim MaxTime As Short
        Dim MaxTime1 As Short
        Dim ActualRow As DataRow

        ' Nothing is written until the device database is open and checked.
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then
            Exit Sub
        End If

        ActualRow = CalibrationImporter.GetCurrentChannelRow()

        If ActualRow Is Nothing Then
            Exit Sub
        End If
        If newValueIndex >= 0 Then
            ' CShort raises an overflow exception for an index above 32767.
            MaxTime1 = CShort(newValueIndex)
            MaxTime = CalibrationImporter.FromRangeCode(MaxTime1)
            ' Comparing as text avoids raising the change flag when the same period is chosen
            ' again.
            If CStr(ActualRow("LoggerMaxPer")) <> CStr(MaxTime) Then

                ActualRow("LoggerMaxPer") = CStr(MaxTime)
                ' The change flag is set before the refresh so the refresh sees the modified
                ' state.
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                CalibrationImporter.DoNothing()
                Call CalibrationImporter.UpdateChangeFlagAndRefresh()

            End If
        Else
            If CStr(ActualRow("LoggerMaxPer")) <> CStr(0) Then

                ActualRow("LoggerMaxPer") = CStr(0)
                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                CalibrationImporter.DoNothing()
                Call CalibrationImporter.UpdateChangeFlagAndRefresh()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Event handler that only forwards to the channel bar refresh.
    ''' </summary>
    Private Sub HandleRefreshRequest(sender As Object, e As EventArgs)
        DeviceChannelSync.RefreshChannelBar()
    End Sub

    ''' <summary>
    ''' Returns False only when no A2L file name is obtained or the ELF confirmation fails; once the
    ''' import starts it returns True whatever the number of error events.
    ''' </summary>
    Public Function CompletaCanaliConA2L() As Boolean
        Dim A2lTargetFilename As String = ""
        Dim MyError As CalibrationImporter.ImportCounter
        Dim MyStringBuilder As System.Text.StringBuilder
        Dim TheReturn As Boolean
        Dim TheDevicePosition As Boolean


        TheReturn = ASAP2Import.GetA2LFileNAme(A2lTargetFilename)

        If TheReturn = False Then
            CompletaCanaliConA2L = False
            Exit Function
        End If

        MyStringBuilder = New System.Text.StringBuilder
        ' TheDevicePosition starts False, goes to ConfirmAndLoadElf, and its value is then passed
        ' on to the scope line of the report and to the A2L import.
        TheDevicePosition = False
        MyError = New CalibrationImporter.ImportCounter

        TheReturn = CalibrationImporter.ConfirmAndLoadElf(TheDevicePosition)

        If TheReturn = False Then
            CompletaCanaliConA2L = False
            Exit Function
        End If


        ' The window is disabled and the tabs hidden while the import runs, with the progress bar
        ' reset to 0 of 100; the end of the method restores them in the reverse order.
        EditorStartup.CurrentDescriptor.Enabled = False
        EditorStartup.CurrentDescriptor.MainTabs.Visible = False
        EditorStartup.CurrentDescriptor.GeneralProgressBar.Maximum = 100
        EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = 0
        EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = True
        EditorStartup.CurrentDescriptor.Info.Refresh()

        ' All channels are selected before the report header and the import.
        CalibrationImporter.SelectAllChannels()

        CalibrationImporter.WriteImportStart(MyStringBuilder)
        CalibrationImporter.WriteImportScope(MyStringBuilder, TheDevicePosition)


        ' Errors found during the import are accumulated in MyError and then shown by
        ' DisplayErrorsFromImportProcess.
        ASAP2Import.ImportA2lToDatabase(MyStringBuilder, A2lTargetFilename, True, False, TheDevicePosition, MyError)

        CalibrationImporter.DisplayErrorsFromImportProcess(MyError)

        ' Outside slave mode message 59 shows the error-event count as trimmed text, and the
        ' report end is written here only in that case.
        If Generico.SharedVars.SlaveMode = False Then
            CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, _
                        Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 59, Trim$(Str$(MyError.GetNumberOfErrorEvents())), "")


            CalibrationImporter.WriteJobEnd(MyStringBuilder)
        End If

        EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = False
        EditorStartup.CurrentDescriptor.Info.Refresh()
        EditorStartup.CurrentDescriptor.MainTabs.Visible = True
        EditorStartup.CurrentDescriptor.Enabled = True
        Return True
    End Function

    ''' <summary>
    ''' Same flow as the A2L import, but the source is another device file read into a DataSet and
    ''' only its "Channels" table is merged.
    ''' </summary>
    Public Function CompletaCanaliConAltroDevice() As Boolean
        Dim TargetFilename As String = ""
        Dim TheReturnCode As New Boolean
        Dim MyError As CalibrationImporter.ImportCounter
        Dim MyStringBuilder As System.Text.StringBuilder
        Dim TheReturn As Boolean

        TheReturn = CalibrationImporter.OpenDeviceFile(TargetFilename)

        If TheReturn = False Then
            CompletaCanaliConAltroDevice = False
            Exit Function
        End If

        MyStringBuilder = New System.Text.StringBuilder
        Dim TheResult As Boolean = False
        Dim UnprotectDatabase As Boolean = False

        ' SourceDeviceDS is disposed on each return that follows its creation.
        Dim SourceDeviceDS As New DataSet

        ' The source file is read with code 2; when the read returns True and TheResult comes back
        ' True, the import stops and returns False.
        If Generico.SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, 2, Generico.SharedVars.MyAlterParameter, SourceDeviceDS, TargetFilename, TheReturnCode, TheResult, UnprotectDatabase) = True Then
            If TheResult = True Then
                SourceDeviceDS.Dispose()
                Return False
            End If

        End If

        ' As in the A2L import, the position flag is set by ConfirmAndLoadElf and then used by the
        ' report scope and the merge.
        Dim TheDevicePosition As Boolean = False
        MyError = New CalibrationImporter.ImportCounter

        TheReturn = CalibrationImporter.ConfirmAndLoadElf(TheDevicePosition)

        If TheReturn = False Then
            SourceDeviceDS.Dispose()
            Return False
        End If

        ' This import hides the whole descriptor window rather than only its tabs, and shows no
        ' progress bar.
        EditorStartup.CurrentDescriptor.Enabled = False
        EditorStartup.CurrentDescriptor.Visible = False

        CalibrationImporter.SelectAllChannels()
        CalibrationImporter.WriteImportStart(MyStringBuilder)
        CalibrationImporter.WriteImportScope(MyStringBuilder, TheDevicePosition)

        AppendImportedChannels(MyStringBuilder, "Channels", SourceDeviceDS, TheDevicePosition, MyError)

        CalibrationImporter.DisplayErrorsFromImportProcess(MyError)

        If Generico.SharedVars.SlaveMode = False Then
            CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, _
                         Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 59, Trim$(Str$(MyError.GetNumberOfErrorEvents())), "")
        End If

        ' Unlike the A2L import, the report end is written whether or not slave mode is on.
        CalibrationImporter.WriteJobEnd(MyStringBuilder)
        Call SourceDeviceDS.Dispose()
        EditorStartup.CurrentDescriptor.Visible = True
        EditorStartup.CurrentDescriptor.Enabled = True
        Return True
    End Function

    ''' <summary>
    ''' Adds each source row of GroupName whose FactoryName is not yet in the current device and
    ''' that TryNavigateElf accepts. Every new row gets column defaults, the shared source columns,
    ''' remapped scaling IDs, copied groups and the next TabAdr.
    ''' </summary>
    Private Shared Sub AppendImportedChannels(ByVal MyStringBuilder As System.Text.StringBuilder, ByVal GroupName As String, ByVal SourceDeviceDS As DataSet, _
                            ByVal RowImportati As Boolean, ByRef MyError As CalibrationImporter.ImportCounter)
        ' Maps each existing FactoryName to the index of its first row; later duplicates are
        ' ignored, and the map is used only to test whether a label already exists.
        Dim ListOfLabels As New Dictionary(Of String, Integer)
        Dim i As Integer
        Dim ChannelNumber As Integer

        Dim TheString As String
        Dim UsedPrefix1 As Boolean
        Dim Col1MaxSize As Integer

        For i = 0 To ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Rows.Count - 1
            If ListOfLabels.ContainsKey(CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Rows(i).Item("FactoryName"))) = False Then
                ListOfLabels.Add(CStr(ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Rows(i).Item("FactoryName")), i)
            End If
        Next

        ' Starts at the last row index so the first added row gets TabAdr equal to the old row
        ' count. Example: 12 existing rows give TabAdr 12, then 13.
        ChannelNumber = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Rows.Count - 1
        UsedPrefix1 = True

        Col1MaxSize = 2


        ' Other groups keep the defaults of width 2 with the prefix on; "Channels" uses 8 and
        ' "CalibrationValues" uses 4, both with the prefix off. These values only go to
        ' TryNavigateElf.
        Select Case GroupName
            Case "Channels"
                Col1MaxSize = 8
                UsedPrefix1 = False
            Case "CalibrationValues"
                Col1MaxSize = 4
                UsedPrefix1 = False
        End Select

        For Each DataRowToImport As DataRow In SourceDeviceDS.Tables(GroupName).Rows

            Dim ChanLabel As String
            Dim ExistFlag As Boolean

            ChanLabel = CStr(DataRowToImport.Item("FactoryName"))
            ' A row is added only when TryNavigateElf returns True and its label is not already in
            ' the current table.
            ExistFlag = CalibrationImporter.TryNavigateElf(ChanLabel, RowImportati, UsedPrefix1, Col1MaxSize)

            If ExistFlag = True Then
                If ListOfLabels.ContainsKey(CStr(DataRowToImport.Item("FactoryName"))) = False Then

                    MyStringBuilder.AppendLine("")
                    TheString = "Adding channel " + CStr(DataRowToImport.Item("FactoryName")) + "..."

                    MyStringBuilder.AppendLine(TheString)

                    Dim NewDeviceDataRow As DataRow
                    ' Each column is first filled with its default value; when that default is
                    ' DBNull, String gets "", Boolean gets False and any other type gets 0.
                    NewDeviceDataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).NewRow

                    For Each TableColumn As System.Data.DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Columns
                        If TableColumn.DataType.Name.Equals("String") = True Then
                            If Not IsDBNull(TableColumn.DefaultValue) Then
                                NewDeviceDataRow.Item(TableColumn.ColumnName) = TableColumn.DefaultValue
                            Else
                                NewDeviceDataRow.Item(TableColumn.ColumnName) = ""
                            End If
                        ElseIf TableColumn.DataType.Name.Equals("Boolean") = True Then
                            If Not IsDBNull(TableColumn.DefaultValue) Then
                                NewDeviceDataRow.Item(TableColumn.ColumnName) = TableColumn.DefaultValue
                            Else
                                NewDeviceDataRow.Item(TableColumn.ColumnName) = False
                            End If
                        Else
                            If Not IsDBNull(TableColumn.DefaultValue) Then
                                NewDeviceDataRow.Item(TableColumn.ColumnName) = TableColumn.DefaultValue
                            Else
                                NewDeviceDataRow.Item(TableColumn.ColumnName) = 0
                            End If
                        End If
                    Next

                    ' Only source columns that also exist in the target table are copied, and
                    ' other source columns are ignored.
                    For Each TableColumn As System.Data.DataColumn In SourceDeviceDS.Tables(GroupName).Columns
                        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Columns.Contains(TableColumn.ColumnName) = True Then
                            NewDeviceDataRow.Item(TableColumn.ColumnName) = DataRowToImport.Item(TableColumn.ColumnName)
                            ' A scaling reference is upper-cased and its four parameters read from
                            ' the source scalings; an ID missing there falls back to G1=1, O1=0,
                            ' G2=0, O2=1.
                            If TableColumn.ColumnName.Contains("_ScalingID") = True Then
                                Dim Scalingid As String
                                Scalingid = CStr(DataRowToImport.Item(TableColumn.ColumnName))
                                Scalingid = Scalingid.ToUpper

                                Dim RowVect() As DataRow
                                ' Single quotes are doubled so the ID can sit inside the quoted
                                ' Select filter.
                                RowVect = SourceDeviceDS.Tables("CalibrationScalings").Select("ID='" + Scalingid.Replace("'", "''") + "'")

                                Dim ScalingG1 As Double
                                Dim ScalingO1 As Double
                                Dim ScalingG2 As Double
                                Dim ScalingO2 As Double

                                If RowVect.Length > 0 Then
                                    ScalingG1 = CDbl(RowVect(0).Item("G1"))
                                    ScalingO1 = CDbl(RowVect(0).Item("O1"))

                                    ScalingG2 = CDbl(RowVect(0).Item("G2"))
                                    ScalingO2 = CDbl(RowVect(0).Item("O2"))
                                Else
                                    ScalingG1 = 1
                                    ScalingO1 = 0

                                    ScalingG2 = 0
                                    ScalingO2 = 1
                                End If

                                Dim ScalingIDFoundTarget As String
                                ScalingIDFoundTarget = ""
                                Dim ScalingIsIdentical As Boolean
                                ScalingIsIdentical = False


                                ' The first target scaling whose ID equals the upper-cased ID
                                ' wins, and its parameters are never overwritten even when they
                                ' differ from the source.
                                For Each RowOfScaling As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows
                                    If CStr(RowOfScaling.Item("ID")) = Scalingid Then
                                        ScalingIDFoundTarget = CStr(RowOfScaling.Item("ID"))

                                        If CDbl(RowOfScaling.Item("G1")) = ScalingG1 And _
                                           CDbl(RowOfScaling.Item("O1")) = ScalingO1 And _
                                           CDbl(RowOfScaling.Item("G2")) = ScalingG2 And _
                                           CDbl(RowOfScaling.Item("O2")) = ScalingO2 Then
                                            ScalingIsIdentical = True
                                        End If

                                        Exit For
                                    End If
                                Next

                                If ScalingIDFoundTarget <> "" Then
                                    MyStringBuilder.AppendLine(" Scaling " + Scalingid + " exists in the current device")
                                    If ScalingIsIdentical = True Then
                                        MyStringBuilder.AppendLine("  and the Scalings of the 2 devices have the same parameters")
                                    Else
                                        MyStringBuilder.AppendLine("  but the Scaling of the imported device has different parameters.")
                                        MyStringBuilder.AppendLine("  The parameters of the Scaling of the current device will be used instead.")
                                    End If
                                    ' The channel keeps pointing at the existing target scaling,
                                    ' so the target's parameters apply to it.
                                    NewDeviceDataRow(TableColumn.ColumnName) = ScalingIDFoundTarget
                                Else
                                    MyStringBuilder.AppendLine(" Scaling " + Scalingid + " do NOT exist in the current device and will be added to the Scaling list.")

                                    ' Only a warning line is written when another target scaling
                                    ' has identical parameters; the new scaling is still added
                                    ' under the source ID.
                                    For Each RowOfScaling As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows

                                        If CDbl(RowOfScaling.Item("G1")) = ScalingG1 And _
                                           CDbl(RowOfScaling.Item("O1")) = ScalingO1 And _
                                           CDbl(RowOfScaling.Item("G2")) = ScalingG2 And _
                                           CDbl(RowOfScaling.Item("O2")) = ScalingO2 Then

                                            MyStringBuilder.AppendLine( _
                                    "  warning error. The Scaling " + CStr(RowOfScaling.Item("ID")) + " of the current device has the same parameters as Scaling " + _
                                    Scalingid + " of the imported device")
                                            Exit For
                                        End If
                                    Next


                                    Dim ScalingIdFound As String
                                    ScalingIdFound = Scalingid
                                    Dim NewScalingRow As DataRow


                                    ' Only ID, Type, the limit and breakpoint fields and the four
                                    ' parameters are set; every other column keeps what NewRow
                                    ' gives it.
                                    NewScalingRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").NewRow

                                    NewScalingRow.Item("ID") = ScalingIdFound
                                    ' Str$ puts a leading space before a positive number and Trim$
                                    ' removes it, so Type is stored as "1".
                                    NewScalingRow.Item("Type") = Trim$(Str$(1))


                                    NewScalingRow.Item("LimitType") = ""
                                    NewScalingRow.Item("LimitMode") = 0
                                    NewScalingRow.Item("RangeCorrectionModeForEquiSpacedBP") = 0
                                    NewScalingRow.Item("EquiSpacedBPCount") = 0


                                    NewScalingRow.Item("G1") = ScalingG1
                                    NewScalingRow.Item("O1") = ScalingO1

                                    NewScalingRow.Item("G2") = ScalingG2
                                    NewScalingRow.Item("O2") = ScalingO2

                                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationScalings").Rows.Add(NewScalingRow)

                                    NewDeviceDataRow(TableColumn.ColumnName) = ScalingIdFound

                                End If

                            ElseIf TableColumn.ColumnName.Contains("GroupID") = True Then
                                Dim GroupIdString As String
                                Dim GroupIDVect() As String

                                GroupIdString = CStr(DataRowToImport.Item(TableColumn.ColumnName))

                                GroupIDVect = Split(GroupIdString, ";")

                                For i = 0 To UBound(GroupIDVect)
                                    If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Select("ID='" + GroupIDVect(i).Replace("'", "''") + "'").Length = 0 Then
                                        ' The one-element array is replaced by the Select result;
                                        ' RowVectCount stays 0 when neither source table exists,
                                        ' which keeps RowVect(0) from being read.
                                        Dim RowVect(0) As DataRow
                                        Dim RowVectCount As Integer
                                        RowVectCount = 0
                                        If SourceDeviceDS.Tables.Contains("Groups") = True Then
                                            RowVect = SourceDeviceDS.Tables("Groups").Select("ID='" + GroupIDVect(i).Replace("'", "''") + "'")
                                            RowVectCount = RowVect.Length
                                        ElseIf SourceDeviceDS.Tables.Contains("CalibrationGroups") = True Then
                                            RowVect = SourceDeviceDS.Tables("CalibrationGroups").Select("ID='" + GroupIDVect(i).Replace("'", "''") + "'")
                                            RowVectCount = RowVect.Length
                                        End If

                                        If RowVectCount > 0 Then
                                            Dim NewGroupRow As DataRow
                                            NewGroupRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").NewRow

                                            ' Only columns present in both group tables are
                                            ' copied, and the rest keep their NewRow values.
                                            For Each GroupTableColumn As System.Data.DataColumn In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Columns
                                                If RowVect(0).Table.Columns.Contains(GroupTableColumn.ColumnName) = True Then
                                                    NewGroupRow.Item(GroupTableColumn.ColumnName) = RowVect(0).Item(GroupTableColumn.ColumnName)
                                                End If
                                            Next

                                            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Groups").Rows.Add(NewGroupRow)
                                        End If
                                    End If
                                Next

                                NewDeviceDataRow.Item(TableColumn.ColumnName) = GroupIdString
                            End If

                        End If
                    Next

                    ' Numbering continues from the highest position assigned so far in this call.
                    ChannelNumber = ChannelNumber + 1

                    NewDeviceDataRow("TabAdr") = ChannelNumber
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables(GroupName).Rows.Add(NewDeviceDataRow)

                    ' The event count in MyError is raised once for each added channel, and this
                    ' count is what message 59 later shows.
                    MyError.SetNumberOfErrorEvents(MyError.GetNumberOfErrorEvents() + 1)
                End If
            End If
        Next
    End Sub


    ''' <summary>
    ''' Reloads the grid columns, inherits channel fields, loads the details, refreshes the change
    ''' flag and restores the saved grid state, in that order.
    ''' </summary>
    Private Sub RefreshChannelsView()

        Call CalibrationImporter.SetAllFieldsOfDataGridView(CHANNELS_ALL)
        InheritChannelFields()

        Call CalibrationImporter.LoadChannelDetails()

        Call CalibrationImporter.UpdateChangeFlagAndRefresh()

        CalibrationImporter.RestoreSuperGridState(CHANNELS_ALL)

    End Sub


    ''' <summary>
    ''' Event handler that recomputes the error state from the current row's "Type".
    ''' </summary>
    Private Sub RefreshRepresentationIndex(ByVal sender As Object, ByVal e As EventArgs)
        CalibrationImporter.SetChannelErrorState(ActiveDevice.CurrentDevice.GetRepresentationIndex_WITHOUTPOTFLAG(CalibrationImporter.GetCurrentChannelRow(), "Type"))
    End Sub


    ''' <summary>
    ''' Acts only when EditorFlagChannelsBound is True and the control has just become visible.
    ''' </summary>
    Private Sub ChannelsControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If ControlRegistry.EditorFlagChannelsBound = True Then
            If CType(sender, ChannelsControl).Visible = True Then
                If ControlRegistry.EditorFlagFillingControls = True Then
                    ' The filling flag is cleared before the details are loaded.
                    CalibrationImporter.ExchangeFillingControlsFlag(False)
                End If
                ' Stored column widths are applied once per pending request, since the pending
                ' flag is cleared right after.
                If CalibrationImporter.IsRefreshPending = True Then
                    CalibrationImporter.ApplySuperGridColumnWidths("Channels", ControlRegistry.GetChannels().CHANNELS_ALL)
                    CalibrationImporter.IsRefreshPending = False
                End If
                CalibrationImporter.LoadChannelDetails()
                ' as the Limits and Values tabs do: under Mono the bound grid makes its columns and rows again when first shown
                CalibrationImporter.SetGroupColumnHeaders(CHANNELS_AvailableGroups)
            End If
        End If
    End Sub


    Private Sub RICERCATO_Channel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RICERCATO_Channel.Click

    End Sub

    ''' <summary>
    ''' value is written back and channel bar item 20 updated only when SelectCalibrationScaling
    ''' returns True; otherwise the caller's value stays as passed.
    ''' </summary>
    Public Sub Search_Scaling_Code(ByRef value As String)

        If ControlRegistry.EditorFlagChannelsBound = True Then
            Dim NewValue As String

            NewValue = value

            If CalibrationImporter.SelectCalibrationScaling(NewValue) = True Then

                Dim EditControl As EditSelectRowControl = Nothing

                value = NewValue
                ' The item is changed with no edit control, no other values and NaN for both
                ' numeric bounds.
                ControlRegistry.GetChannels().ChannelsBar.ChangeItem(20, EditControl, value, Nothing, Nothing, Nothing, Nothing, Nothing, Double.NaN, Double.NaN, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Event handler that only forwards to Edit_Scaling_Code.
    ''' </summary>
    Private Sub SearchScalingfunction(ByVal sender As Object, ByVal e As EventArgs)
        Edit_Scaling_Code()
    End Sub


End Class
End Namespace
