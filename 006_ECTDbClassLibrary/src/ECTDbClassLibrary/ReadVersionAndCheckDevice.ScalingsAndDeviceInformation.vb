' Upgrades a device's DeviceDataSet in place. Channel G1, O1, G2 and O2 values move into shared
' CalibrationScalings rows, and duplicate scaling IDs are removed. CalibrationValues fields are
' normalised by Type, a DeviceInformation report replaces TabCanInfo, and TabCan gains a
' CollapseTranslations column. Changes are recorded on _device by setting
' LogicallyDeclaredChangeFlag and appending a line to a log string: table and column changes
' usually go to the ModificaInizialeStruttura pair, and row value changes to the
' ModificaInizialeContenuto pair. RemoveDuplicateCalibrationScalings ends with AcceptChanges on
' the whole dataset, which also commits any edits made before it by the other functions.
Namespace ECTDbClassLibrary
Partial Public Class ReadVersionAndCheckDevice
    ''' <summary>
    ''' Moves per-channel G1, O1, G2 and O2 values into CalibrationScalings, so that each channel
    ''' row points through Channel_ScalingID at a Type 1 scaling row holding the same four values.
    ''' The four columns are then dropped from Channels. Returns False without touching anything
    ''' when the version and signature test passes or CalibrationScalings is absent.
    ''' </summary>
    Private Function UpgradeChannelScalings() As Boolean
        Dim change1 As Boolean = False
        Dim vers_limite As New LandaVik.VersionModule.ECTVersion(4, 11, 0, 0)
        If (LandaVik.VersionModule.VersioneMaggioreOUguale_COMPLETA(_device.FileVers, vers_limite) And _device.SignatureIsOk) Then Return change1

        If _device.DeviceDataSet.Tables.Contains("CalibrationScalings") = False Then Return change1


        If _device.DeviceDataSet.Tables.Contains("Channels") Then
            With _device.DeviceDataSet.Tables("Channels")
                ' The per-row migration runs only while G1 still exists, so after the columns are
                ' removed below a second call finds nothing to migrate.
                If .Columns.Contains("G1") Then
                    If .Columns.Contains("Channel_ScalingID") = False Then
                        .Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Channel_ScalingID", SqlDbType.NChar, Nothing))
                        change1 = True
                        _device.LogicallyDeclaredChangeFlag = True
                        _device.ModificaInizialeStruttura = True
                        _device.ModificaInizialeStruttura_string &= vbCrLf & "Channels add field Channel_ScalingID"
                    End If

                    ' The four values are read from the old columns here, before those columns are
                    ' removed further down; reversing that order would leave nothing to read.
                    For Each chanRow As DataRow In .Rows
                        Dim G1 As Double = chanRow("G1")
                        Dim O1 As Double = chanRow("O1")
                        Dim G2 As Double = chanRow("G2")
                        Dim O2 As Double = chanRow("O2")

                        Dim gio_scaling As New GallaNor.ScaleConverter
                        ' gio_scaling is filled from the scaling that the channel's current
                        ' Channel_ScalingID refers to, so it can be compared with the channel's
                        ' own values.
                        GallaNor.EvneZa.GetScalingParameters(chanRow, _device.DeviceDataSet.Tables("CalibrationScalings"), "Channel_ScalingID", gio_scaling)
                        ' A channel is left alone when all four values agree within 0.001. For
                        ' example, G1 = 2.0 against a scaling G1 of 2.0005 differs by 0.0005 and
                        ' is accepted, while 2.01 differs by 0.01 and triggers the search below.
                        If Math.Abs(gio_scaling.G1 - G1) > 0.001 Or Math.Abs(gio_scaling.O1 - O1) > 0.001 Or Math.Abs(gio_scaling.G2 - G2) > 0.001 Or Math.Abs(gio_scaling.O2 - O2) > 0.001 Then
                            'adjust or expand scaling table
                            Dim new_scaler_id As String = ""
                            ' Looks for a Type 1 scaling whose four values all lie within 0.001 of
                            ' the channel's, and the first match wins. Channels with equal values
                            ' therefore share one row, including rows appended by earlier
                            ' iterations of the outer loop.
                            For Each scalingRow As DataRow In _device.DeviceDataSet.Tables("CalibrationScalings").Rows
                                ' Inside this nested With, the leading-dot members refer to
                                ' scalingRow, not to the Channels table.
                                With scalingRow
                                    If CInt(.Item("Type")) = 1 AndAlso (Math.Abs(CDbl(.Item("G1")) - G1) < 0.001 And Math.Abs(CDbl(.Item("O1")) - O1) < 0.001 And Math.Abs(CDbl(.Item("G2")) - G2) < 0.001 And Math.Abs(CDbl(.Item("O2")) - O2) < 0.001) Then
                                        new_scaler_id = .Item("ID")
                                        Exit For
                                    End If
                                End With
                            Next
                            ' When nothing matched, a new ID comes from ZenbeDor.GetNewScalingsID
                            ' and a Type 1 row is appended with the channel values and zero limit
                            ' and breakpoint settings.
                            If new_scaler_id = "" Then
                                new_scaler_id = ZenbeDor.GetNewScalingsID(_device, TorriRix.CalibrationModule.eCalibrationScaleType.Lineare, G1, O1, G2, O2, "", 0, 0, 0)
                                Dim scalingNewRow As DataRow = _device.DeviceDataSet.Tables("CalibrationScalings").NewRow
                                scalingNewRow.Item("ID") = new_scaler_id
                                scalingNewRow.Item("Type") = 1
                                scalingNewRow.Item("LimitType") = "0"
                                scalingNewRow.Item("LimitMode") = 0
                                scalingNewRow.Item("RangeCorrectionModeForEquiSpacedBP") = 0
                                scalingNewRow.Item("EquiSpacedBPCount") = 0
                                scalingNewRow.Item("G1") = G1
                                scalingNewRow.Item("O1") = O1
                                scalingNewRow.Item("G2") = G2
                                scalingNewRow.Item("O2") = O2
                                _device.DeviceDataSet.Tables("CalibrationScalings").Rows.Add(scalingNewRow)
                                change1 = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationScalings  newrow"
                            End If
                            ' The channel is repointed only when its ID differs, so a row whose
                            ' reference is already correct logs no content change.
                            If CStr(chanRow.Item("Channel_ScalingID")) <> new_scaler_id Then
                                chanRow.Item("Channel_ScalingID") = new_scaler_id
                                change1 = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "Channels Channel_ScalingID"
                            End If
                        End If

                    Next

                End If
                ' These removals sit outside the G1 test, so each of the four columns is dropped
                ' on its own whenever present, even if G1 was already gone.
                If .Columns.Contains("G1") Then
                    .Columns.Remove("G1")
                    change1 = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & " remove field G1"
                End If
                If .Columns.Contains("G2") Then
                    .Columns.Remove("G2")
                    change1 = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & " remove field G2"
                End If
                If .Columns.Contains("O1") Then
                    .Columns.Remove("O1")
                    change1 = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & " remove field O1"
                End If
                If .Columns.Contains("O2") Then
                    .Columns.Remove("O2")
                    change1 = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeStruttura = True
                    _device.ModificaInizialeStruttura_string &= vbCrLf & " remove field O2"
                End If

            End With
        End If

        Return change1
    End Function

    ''' <summary>
    ''' Keeps the first CalibrationScalings row for each ID and deletes later rows with the same ID,
    ''' in two passes. The first pass clears the ID of each later duplicate; the second deletes
    ''' every non-deleted row whose ID is empty, including rows that had an empty ID before this
    ''' call.
    ''' </summary>
    Private Function RemoveDuplicateCalibrationScalings() As Boolean
        Dim changes As Boolean = False
        Dim ii, kk As Integer

        ' The outer index stops at the second-to-last row because each row is compared only with
        ' the rows after it; with zero or one row, neither loop runs. Example: IDs A, B, A, A keep
        ' row 0 and clear rows 2 and 3.
        For ii = 0 To _device.DeviceDataSet.Tables("CalibrationScalings").Rows.Count - 1 - 1
            Dim RigaScaling1 As DataRow
            RigaScaling1 = _device.DeviceDataSet.Tables("CalibrationScalings").Rows(ii)
            ' RowState is checked before ID is read, because reading a column of a Deleted row
            ' throws.
            If RigaScaling1.RowState <> DataRowState.Deleted Then
                For kk = ii + 1 To _device.DeviceDataSet.Tables("CalibrationScalings").Rows.Count - 1
                    Dim RigaScaling2 As DataRow
                    RigaScaling2 = _device.DeviceDataSet.Tables("CalibrationScalings").Rows(kk)
                    If RigaScaling2.RowState <> DataRowState.Deleted AndAlso CStr(RigaScaling1("ID")) = CStr(RigaScaling2("ID")) Then
                        changes = True
                        _device.LogicallyDeclaredChangeFlag = True
                        _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationScalings Delete duplicate ID:" & CStr(RigaScaling1("ID"))
                        RigaScaling2("ID") = ""
                    End If
                Next
            End If
        Next
        Dim delete_done As Boolean
        ' Deleting a row can change the Rows collection being enumerated, since an Added row is
        ' removed outright. So each pass deletes at most one row and restarts, and the loop ends
        ' after a full pass finds no empty ID.
        Do
            delete_done = False
            For Each RigaScaling1 As DataRow In _device.DeviceDataSet.Tables("CalibrationScalings").Rows
                If RigaScaling1.RowState <> DataRowState.Deleted AndAlso CStr(RigaScaling1("ID")) = "" Then
                    RigaScaling1.Delete()
                    changes = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeContenuto = True
                    _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationScalings duplicate ID"
                    delete_done = True
                    Exit For
                End If
            Next
        Loop While delete_done
        ' AcceptChanges applies to the whole dataset: rows marked Deleted leave their tables, and
        ' every remaining row becomes Unchanged, including edits made by other upgrade steps
        ' before this call.
        _device.DeviceDataSet.AcceptChanges()
        Return changes
    End Function

    ''' <summary>
    ''' For CalibrationValues rows of Type 6, 10 or 50, empties Var_ScalingID and Var_FormulaID when
    ''' they hold text, and each cleared field adds its own log line. Rows of other types are
    ''' untouched, and Type is converted with CInt, so every row must hold a numeric Type.
    ''' </summary>
    Private Function ClearCalibrationValueScalingIds() As Boolean
        Dim Cambiamenti As Boolean = False
        Dim I As Integer
        With _device.DeviceDataSet.Tables("CalibrationValues")
            For I = 0 To .Rows.Count - 1
                With .Rows(I)
                    Select Case CInt(.Item("Type"))

                        Case 6, 10, 50
                            If CStr(.Item("Var_ScalingID")) <> "" Then
                                .Item("Var_ScalingID") = ""
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues  Var_ScalingID"
                            End If
                            If CStr(.Item("Var_FormulaID")) <> "" Then
                                .Item("Var_FormulaID") = ""
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues  Var_FormulaID"
                            End If
                    End Select
                End With
            Next
        End With
        Return Cambiamenti
    End Function

    ''' <summary>
    ''' Normalises NBit, NByte and NByteSingleValue of CalibrationValues rows by Type. Values are
    ''' read through Val, so empty or non-numeric text counts as 0.
    ''' </summary>
    Private Function ResetCalibrationValueByteFields() As Boolean
        Dim Cambiamenti As Boolean = False
        Dim VersioneLimite = New LandaVik.VersionModule.ECTVersion(4, 6, 8, 0)
        With _device.DeviceDataSet.Tables("CalibrationValues")
            For Each calrow As DataRow In .Rows
                Select Case CInt(calrow.Item("Type"))
                    ' For Type 1 and Type 10, NBit is cleared first. Byte counts then depend on
                    ' the next test: rows of an ElfOriented device with no Address get both counts
                    ' forced to 0, and all other rows get a non-zero count.
                    Case 1
                        If Val(LandaVik.StringModule.StringaNonNull(calrow, "NBit")) > 0 Then
                            calrow.Item("NBit") = 0
                            Cambiamenti = True
                            _device.LogicallyDeclaredChangeFlag = True
                            _device.ModificaInizialeContenuto = True
                            _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NBit"
                        End If
                        ' And evaluates both sides, so StringaNonNull is called for Address even
                        ' when ElfOriented is False.
                        If _device.ElfOriented And LandaVik.StringModule.StringaNonNull(calrow, "Address") = "" Then
                            'elf integrati
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByte")) <> 0 Then
                                calrow.Item("NByte") = 0
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByte -> 0"
                            End If
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByteSingleValue")) <> 0 Then
                                calrow.Item("NByteSingleValue") = 0
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByteSingleValue -> 0"
                            End If
                        Else
                            'elf esterni
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByte")) = 0 Then
                                calrow.Item("NByte") = 1
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByte 0->1"
                            End If
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByteSingleValue")) = 0 Then
                                calrow.Item("NByteSingleValue") = 1
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByteSingleValue 0->1"
                            End If
                        End If

                    Case 10
                        If Val(LandaVik.StringModule.StringaNonNull(calrow, "NBit")) > 0 Then
                            calrow.Item("NBit") = 0
                            Cambiamenti = True
                            _device.LogicallyDeclaredChangeFlag = True
                            _device.ModificaInizialeContenuto = True
                            _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NBit"
                        End If
                        If _device.ElfOriented And LandaVik.StringModule.StringaNonNull(calrow, "Address") = "" Then
                            'elf integrati
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByte")) <> 0 Then
                                calrow.Item("NByte") = 0
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByte -> 0"
                            End If
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByteSingleValue")) <> 0 Then
                                calrow.Item("NByteSingleValue") = 0
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByteSingleValue -> 0"
                            End If
                        Else
                            'elf esterni
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByte")) <> 2 Then
                                calrow.Item("NByte") = 2
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByte ->2"
                            End If
                            If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByteSingleValue")) <> 2 Then
                                calrow.Item("NByteSingleValue") = 2
                                Cambiamenti = True
                                _device.LogicallyDeclaredChangeFlag = True
                                _device.ModificaInizialeContenuto = True
                                _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByteSingleValue ->2"
                            End If
                        End If
                    ' Type 9 rows end with both byte counts at 0 regardless of Address or
                    ' ElfOriented, and their NBit is not touched.
                    Case 9
                        If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByte")) > 0 Then
                            calrow.Item("NByte") = 0
                            Cambiamenti = True
                            _device.LogicallyDeclaredChangeFlag = True
                            _device.ModificaInizialeContenuto = True
                            _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByte"
                        End If
                        If Val(LandaVik.StringModule.StringaNonNull(calrow, "NByteSingleValue")) > 0 Then
                            calrow.Item("NByteSingleValue") = 0
                            Cambiamenti = True
                            _device.LogicallyDeclaredChangeFlag = True
                            _device.ModificaInizialeContenuto = True
                            _device.ModificaInizialeContenuto_string &= vbCrLf & "CalibrationValues NByteSingleValue"
                        End If
                End Select
            Next
        End With
        Return Cambiamenti
    End Function


#Region "  CanInfo"

    ''' <summary>
    ''' Ensures a DeviceInformation table exists with a ReportStructure column and at least one row.
    ''' When BuildDeviceInformationReport creates the table it has already read TabCanInfo, so
    ''' TabCanInfo is removed only afterwards; removing it first would leave the report without
    ''' entries.
    ''' </summary>
    Private Function EnsureDeviceInformationTable() As Boolean
        Dim Cambiamenti As Boolean = False
        If BuildDeviceInformationReport() Then
            Cambiamenti = True
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & "add table DeviceInformation"

            'TabCanInfo va rimosso
            If _device.DeviceDataSet.Tables.Contains("TabCanInfo") Then
                _device.DeviceDataSet.Tables.Remove("TabCanInfo")
                Cambiamenti = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeStruttura = True
                _device.ModificaInizialeStruttura_string &= vbCrLf & " remove table TabCanInfo"
            End If

        End If
        ' When the table was just built, this block changes nothing, because the build step
        ' already added the column and one row. It acts only on a DeviceInformation table that
        ' existed beforehand.
        With _device.DeviceDataSet.Tables("DeviceInformation")
            If .Columns.Contains("ReportStructure") Then
                If .Rows.Count <= 0 Then
                    .Rows.Add()
                    Cambiamenti = True
                    _device.LogicallyDeclaredChangeFlag = True
                    _device.ModificaInizialeContenuto = True
                    _device.ModificaInizialeContenuto_string &= vbCrLf & "DeviceInformation add row"
                End If
            Else
                ' When the column is missing, the column and a new row are both added even if rows
                ' already exist.
                .Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ReportStructure", SqlDbType.NChar, Nothing))
                .Rows.Add()
                Cambiamenti = True
                _device.LogicallyDeclaredChangeFlag = True
                _device.ModificaInizialeContenuto = True
                _device.ModificaInizialeContenuto_string &= vbCrLf & "DeviceInformation add row"
            End If
        End With
        Return Cambiamenti
    End Function

    ''' <summary>
    ''' Returns False and does nothing when DeviceInformation already exists. Otherwise it creates
    ''' the table with one row and stores in ReportStructure a format string built from TabCanInfo
    ''' rows, followed by a list of value references.
    ''' </summary>
    Private Function BuildDeviceInformationReport() As Boolean
        Dim Cambiamenti As Boolean = False
        Dim ReportStructureString As String = ""
        Dim ReportValuesListString As String = ""
        Dim Address As String

        If _device.DeviceDataSet.Tables.Contains("DeviceInformation") Then Return False

        With _device.DeviceDataSet.Tables.Add("DeviceInformation")
            .Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ReportStructure", SqlDbType.NChar, Nothing))
            .Rows.Add()
            Cambiamenti = True
        End With

        Dim InfoLine As String

        If _device.DeviceDataSet.Tables.Contains("TabCanInfo") Then
            With _device.DeviceDataSet.Tables("TabCanInfo")
                If .Rows.Count > 0 Then
                    Dim rig_info As DataRow
                    Dim I_Rowc As Integer
                    For I_Rowc = 0 To .Rows.Count - 1
                        rig_info = .Rows(I_Rowc)
                        Address = ""
                        ' Only rows whose CanTabProgType is 0 or 1 contribute to the report.
                        Select Case CInt(rig_info("CanTabProgType"))
                            Case 0, 1



                                ' An XA_Address of "0" falls back to CanInfoTabAdr prefixed with
                                ' *, or stays empty when that column is missing; any other
                                ' XA_Address is used as given.
                                If CStr(rig_info("XA_Address")) = "0" Then
                                    If .Columns.Contains("CanInfoTabAdr") Then
                                        Address = "*" & CStr(rig_info("CanInfoTabAdr"))
                                    End If
                                Else
                                    Address = CStr(rig_info("XA_Address"))
                                End If
                                ' The chosen address must also pass
                                ' ZenbeDor.IndirizzoCanaleLegalePerInfo for the device's
                                ' ElfOriented setting, or the row is skipped.
                                If ZenbeDor.IndirizzoCanaleLegalePerInfo(Address, _device.ElfOriented) Then

                                    'salta il canale PAGESIZE
                                    If UCase(CStr(rig_info("CanInfoDesc"))) <> "PAGESIZE" Then

                                        ' Here \n is two literal characters, since VB strings have
                                        ' no escapes, and without a NewLine column every entry
                                        ' gets one. Example: Serial at XA_Address 100, and Ver
                                        ' with XA_Address 0 and CanInfoTabAdr 5, both passing the
                                        ' address check, give Serial %s\nVer %s\n,v(100),v(*5).
                                        ReportStructureString &= CStr(rig_info("CanInfoDesc")) & " %s"
                                        If .Columns.Contains("NewLine") Then
                                            If CBool(rig_info("NewLine")) Then ReportStructureString &= "\n"
                                        Else
                                            ReportStructureString &= "\n"
                                        End If
                                        ReportValuesListString &= ",v(" & Address & ")"
                                    End If
                                End If
                        End Select
                    Next
                End If
            End With
        End If
        ' Descriptions and value references are joined and written to the single row created
        ' above. When TabCanInfo is absent or has no qualifying rows, the stored string is empty.
        InfoLine = ReportStructureString & ReportValuesListString
        _device.DeviceDataSet.Tables("DeviceInformation").Rows(0).Item("ReportStructure") = InfoLine

        Return Cambiamenti
    End Function

#End Region

    ''' <summary>
    ''' Adds a Boolean CollapseTranslations column to TabCan when it is absent, and existing rows
    ''' receive the DefaultValue False. Returns True only when the column was added.
    ''' </summary>
    Public Function CheckLanguageManagement() As Boolean
        Dim Cambiamenti As Boolean = False
        If Not _device.DeviceDataSet.Tables("TabCan").Columns.Contains("CollapseTranslations") Then
            Dim cl As New DataColumn("CollapseTranslations", GetType(Boolean))
            cl.DefaultValue = False
            Cambiamenti = True
            _device.DeviceDataSet.Tables("TabCan").Columns.Add(cl)
            _device.LogicallyDeclaredChangeFlag = True
            _device.ModificaInizialeStruttura = True
            _device.ModificaInizialeStruttura_string &= vbCrLf & " added field CollapseTranslations"
        End If
        Return Cambiamenti


    End Function


End Class
End Namespace
