' Imports calibration data from an XML device file that the user chooses into the active device.
' ImportCalibrationFile runs a fixed sequence. PickCalibrationDataSet shows a file dialog until a
' file passes its structural checks. ResolveCalibrationType matches the file's CalibrationTypes
' rows to the active device category and confirms any descriptor mismatch. FindMatch_PathFatheName
' asks whether only the requested table or every calibration table shared with the device is used.
' The caller stops at the first False from these steps or from ConfirmAndLoadElf, before the
' descriptor is disabled and rows are written, and only then imports, refreshes the array groups
' and reports a count.
Imports IxdeLio.Generico
Imports ECTDbClassLibrary
Imports LandaVik
Imports LandaVik.StringModule
Imports LandaVik.FileModule
Imports GallaNor
Imports System.Text
Imports System.IO
Imports LandaVik.XmlModule
Imports LandaVik.System_DiagnosticsModule
Imports DeviceContext
Imports DeviceEditorHost
Imports DeviceEditorControlRegistry


Namespace DeviceCalibration
Partial Module CalibrationImporter

#Region "Shared Function & Shared Sub"


    ''' <summary>
    ''' Returns True only when a file was chosen, checked, confirmed and imported; a False from any
    ''' of the four preparatory calls returns False before the output builder receives anything.
    ''' </summary>
    Public Function ImportCalibrationFile(ByVal TableName As String) As Boolean
        Dim Output_strw As New StringBuilder
            Dim Dati_DS As New DataSet
        Dim ELFName_String As String = ""
        Dim ret As Boolean = _
             PickCalibrationDataSet(TableName, Dati_DS)

        If (ret = False) Then
            Return False
        End If

        ' Row 0 and a non-empty ELFName are guaranteed here, because PickCalibrationDataSet
        ' rejects files whose ELFData table is missing or empty, or whose first ELFName is blank.
        ELFName_String = StringaNonNull(Dati_DS.Tables("ELFData").Rows(0), "ELFName")
        Dim FactoryName_String As String = ""
        ' FactoryName_String comes back as the descriptor ID chosen for the file's category; it is
        ' then passed to the source descriptor section and to the row import.
        Dim ret3 As Boolean = _
     ResolveCalibrationType(Dati_DS, _
                            ELFName_String, _
                            FactoryName_String)
        If (ret3 = False) Then
            Return False
        End If


        Dim UseStatic_Boolean As Boolean = False
        ' UseStatic_Boolean is set ByRef by this call and is later passed both to the import scope
        ' section and to the row import.
        ret = ConfirmAndLoadElf(UseStatic_Boolean)
        If (ret = False) Then
            Return False
        End If

        Dim Status_AbilitaChiudi As Boolean = False
        Dim usedpatharray As New List(Of String)
        ' TableName is passed as the path. On No only this table is listed; on Yes every
        ' calibration table present in both the file and the device is listed, and
        ' Status_AbilitaChiudi records which answer was given.
        Dim ret1 = FindMatch_PathFatheName(TableName, Dati_DS, _
                                           Status_AbilitaChiudi, usedpatharray)

        If (ret1 = False) Then
            Return (False)
        End If
        ' The current descriptor stays disabled and hidden while output is written and rows are
        ' imported; it is made visible and enabled again near the end.
        EditorStartup.CurrentDescriptor.Enabled = False
        EditorStartup.CurrentDescriptor.Visible = False
        ' Output_strw receives these sections in call order before ImportTableRows is given the
        ' same builder.
        WriteImportStart(Output_strw)
        WriteSourceDescriptor(Output_strw, FactoryName_String)
        WriteImportScope(Output_strw, UseStatic_Boolean)
        WriteCalibrationScope(Output_strw, TableName, Status_AbilitaChiudi)

        ' The same counter object is passed to both the row import and the table refresh; its
        ' TotalCount is the figure the final message reports.
        Dim CountersOBJ As New ImportCounter

        Call ImportTableRows(Output_strw, _
                         Dati_DS, _
                         FactoryName_String, _
                        UseStatic_Boolean, _
                        usedpatharray, _
                        CountersOBJ)
        Call RefreshChangedTables(usedpatharray, CountersOBJ)

        RefreshAfterImport()
        ' Each array-type table of the active device is refreshed against its main control, one
        ' call per table: curves, maps, cuboids and shared axes.
        RefreshArrayGroups(ControlRegistry.GetCurvesMain(), _
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"))

        RefreshArrayGroups(ControlRegistry.GetMapsMain(), _
                            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"))

        RefreshArrayGroups(ControlRegistry.GetCuboidsMain(), _
                            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"))

        RefreshArrayGroups(ControlRegistry.GetSharedAxesMain(), _
                            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"))

        ' In slave mode no dialog is shown. Otherwise message 59 gets the total count; Trim drops
        ' the leading space that Str puts before non-negative numbers, so a count of 12 becomes
        ' "12" rather than " 12".
        If (SharedVars.SlaveMode = False) Then
            Dim MsgParams(1) As String
            MsgParams(0) = Trim(Str(CountersOBJ.TotalCount()))
            MsgParams(1) = ""
        CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 59, MsgParams)
        End If

        WriteJobEnd(Output_strw)

        EditorStartup.CurrentDescriptor.Visible = True
        EditorStartup.CurrentDescriptor.Enabled = True
        ' The last record of the requested table is selected before the change flag is updated and
        ' the view refreshed.
        Call SelectLastRecord(TableName)
        Call UpdateChangeFlagAndRefresh()
        Return True

    End Function

    ''' <summary>
    ''' Asks with a Yes/No/Cancel message which tables the import may use and fills usedpatharray.
    ''' Cancel returns False and leaves the list untouched. No adds only Path and leaves the flag
    ''' True. Yes sets the flag False and adds each of the five calibration tables that appears in
    ''' both the file and the active device.
    ''' </summary>
    Private Function FindMatch_PathFatheName(ByVal Path As String, _
                                             ByVal Dati_DS As DataSet, _
                                           ByRef Status_AbilitaChiudi As Boolean, _
                                           ByRef usedpatharray As List(Of String)) As Boolean

        ' Starts True so that any answer other than Yes leaves it True.
        Status_AbilitaChiudi = True
        Select Case CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNoCancel, 65, Nothing)
            Case MsgBoxResult.Cancel
                Return False
            Case MsgBoxResult.No
                usedpatharray.Add(Path)
                Status_AbilitaChiudi = True
            Case MsgBoxResult.Yes
                Status_AbilitaChiudi = False
                Dim TableName As String
                For Each tab As DataTable In Dati_DS.Tables
                    TableName = tab.TableName
                    ' Only the five calibration table names are considered; ELFData,
                    ' CalibrationTypes and every other table in the file are skipped.
                    If (TableName <> "CalibrationCuboids" _
                        AndAlso TableName <> "CalibrationCurves" _
                        AndAlso TableName <> "CalibrationSharedAxes" _
                        AndAlso TableName <> "CalibrationMaps" _
                        AndAlso TableName <> "CalibrationValues") Then
                        Continue For
                    End If

                    ' A calibration table the device lacks is left out, so after Yes the list can
                    ' be empty.
                    If (ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(tab.TableName)) Then
                        usedpatharray.Add(tab.TableName)
                    End If
                Next
        End Select

        Return True

    End Function

    ''' <summary>
    ''' Chooses the descriptor type from the file's CalibrationTypes rows whose Category equals the
    ''' active device's category. A single row equal to the active descriptor name is accepted
    ''' silently. A single different row, or one picked from several in a dialog, needs a Yes to
    ''' message 60. No matching rows, a dialog not closed with OK, or a No returns False.
    ''' FileName_String only supplies the dialog caption.
    ''' </summary>
    Private Function ResolveCalibrationType(ByVal Dati_DS As DataSet, _
                                            ByVal FileName_String As String, _
                                            ByRef FactoryName_String As String) As Boolean

        FactoryName_String = ""
        ' Str puts a leading space before non-negative numbers, so category 3 gives the filter
        ' "(Category =  3)".
        Dim Filter_String As String = "(Category = " & Str(ActiveDevice.CurrentDevice.CategoriaDesAttivo) & ")"
        ' Starts empty so that a file without a CalibrationTypes table falls into the zero-rows
        ' branch and shows message 58.
        Dim Rows_Array() As DataRow = New DataRow() {}
        If (Dati_DS.Tables.Contains("CalibrationTypes")) Then
            Rows_Array = Dati_DS.Tables("CalibrationTypes").Select(Filter_String)
        End If
        Dim TypeName_String As String = ""
        Dim SameDescriptor_Boolean As Boolean = False

        ' Only a single row can be taken without a dialog; with two or more rows TypeName_String
        ' stays empty until the dialog sets it.
        If (Rows_Array.Length = 1) Then
            TypeName_String = CStr(Rows_Array(0)("ID"))
            If (TypeName_String = ActiveDevice.CurrentDevice.NomeDesAttivo) Then
                SameDescriptor_Boolean = True
            End If
        End If

        If (SameDescriptor_Boolean) Then
            FactoryName_String = TypeName_String
        Else
            If (Rows_Array.Length > 0) Then
                If (Rows_Array.Length = 1) Then
                    FactoryName_String = TypeName_String
                Else
                    ' With several candidate rows the user picks one in FrmDescriptorType, which
                    ' receives the whole data set and the active category; its caption shows the
                    ' ELF name without extension.
                    Dim frm As New IxdeLio.FrmDescriptorType
                    frm.DeviceGroup.Text = GetFileNameWithoutExtension_WithEmptyStringCheck(FileName_String)
                    frm.MyDb = Dati_DS
                    frm.Categoria = ActiveDevice.CurrentDevice.CategoriaDesAttivo
                    Dim Result As DialogResult
                    ' The shared dialog-active flag is raised for the modal dialog and then
                    ' restored to its previous value rather than forced to False.
                    Dim OldDialogIsActive As Boolean = SharedVars.extern_DialogIsActive
                    SharedVars.extern_DialogIsActive = True
                    Result = frm.ShowDialog(SharedVars.CurrentForm)
                    SharedVars.extern_DialogIsActive = OldDialogIsActive
                    If (Result = DialogResult.OK) Then
                        FactoryName_String = frm.DescriptorName
                        TypeName_String = FactoryName_String
                    End If
                    frm.Dispose()
                End If

                ' Reached after the dialog when it was not confirmed with OK, or when the chosen
                ' ID or descriptor name is itself empty.
                If (FactoryName_String = "") Then
                    Return False
                End If

                ' Message 60 receives the active descriptor name and the chosen type; answering No
                ' stops the import.
                If (TypeName_String <> ActiveDevice.CurrentDevice.NomeDesAttivo) Then
                    Dim MsgParams(1) As String
                    MsgParams(0) = ActiveDevice.CurrentDevice.NomeDesAttivo
                    MsgParams(1) = TypeName_String
                    If (CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 60, MsgParams) = MsgBoxResult.No) Then
                        Return False
                    End If
                End If
            Else
                Dim NoParams(-1) As String
                ' With zero candidate rows, message 58 is shown and the import stops whatever the
                ' answer.
                Dim Answer As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 58, NoParams)
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Lets the user pick an XML device file and loads it into Dati_DS, reopening the dialog until
    ''' a file passes every check. Cancelling the dialog or a read error returns False; a valid file
    ''' returns True and saves its folder as the next starting directory.
    ''' </summary>
    Private Function PickCalibrationDataSet(ByVal TableName As String, _
                                            ByRef Dati_DS As DataSet) As Boolean

        Dim Result As Boolean = False
        Dim FileNames(0) As String
        Dim ReadFlag1 As Boolean = False
        Dim ReadError As Boolean = False
        Dim ReadFlag3 As Boolean = False
        Dim Directory_String As String
        Dim Errore As Boolean = False

        ' The starting folder is the last one saved under LoadExtraVariablesDevice/Directory; an
        ' empty value falls back to the DEVICE folder under the data directory.
        Directory_String = SharedVars.JalvaNoObj.Carica_SingoloSettaggio(SharedVars.MyRemotableDatabaseManagementInterfaceObj, _
                                                                                     SharedVars.MyAlterParameter, _
                                                                                     SharedVars.extern_UserName, _
                                                                                     "LoadExtraVariablesDevice", _
                                                                                     "Directory", _
                                                                                     Errore)
        If (Directory_String = "") Then
            Directory_String = Folders.GET_Directory_Data_ECT("") & "\DEVICE\"
        End If

        Do
            Dim Opened As Boolean = DialogModule.ApriFile(SharedVars.CurrentForm, _
                                                          FileNames, _
                                                          IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(SharedVars, "OPEN_DEV_TITLE", "STANDARD_OPEN"), _
                                                          "", _
                                                          ".XML".Replace(".", ""), _
                                                          Directory_String, _
                                                          "", _
                                                          False)
            If (Opened = False) Then
                Return Result
            End If

            ' An empty selection, or the active device's own file compared case-insensitively, is
            ' ignored, and the dialog opens again without a message.
            If (UCase(FileNames(0)) <> "") Then
                If (UCase(FileNames(0)) <> UCase(SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(ActiveDevice.CurrentDevice.IndiceDevice))) Then
                    ' A fresh DataSet is created for each attempt; a rejected one is disposed at
                    ' the end of that pass.
                    Dati_DS = New DataSet
                    SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, _
                                                                         1, _
                                                                         SharedVars.MyAlterParameter, _
                                                                         Dati_DS, _
                                                                         FileNames(0), _
                                                                         ReadFlag1, _
                                                                         ReadError, _
                                                                         ReadFlag3)
                    ' A read error ends the whole pick with False instead of reopening the dialog.
                    If (ReadError) Then
                        Dati_DS.Dispose()
                        Return Result
                    End If

                    Dim Valid_Boolean As Boolean = True

                    If (Valid_Boolean) Then
                        ' Checks run in order, and each failure shows its own message and skips
                        ' the later checks: the requested table with a FactoryName column (51,
                        ' 52), ELFData with a non-empty ELFName in row 0 (49), and
                        ' CalibrationLimits absent or empty (48).
                        If (Dati_DS.Tables.Contains(TableName) = False) Then
                            Valid_Boolean = False
                            CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 51, Nothing)
                        Else
                            If (Dati_DS.Tables(TableName).Columns.Contains("FactoryName") = False) Then
                                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 52, Nothing)
                                Valid_Boolean = False
                            End If
                        End If
                    End If

                    If (Valid_Boolean) Then
                        If (Dati_DS.Tables.Contains("ELFData") = False) Then
                            Valid_Boolean = False
                            CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 49, Nothing)
                        Else
                            If (Dati_DS.Tables("ELFData").Rows.Count = 0 OrElse StringaNonNull(Dati_DS.Tables("ELFData").Rows(0), "ELFName") = "") Then
                                Valid_Boolean = False
                                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 49, Nothing)
                            End If
                        End If
                    End If

                    If (Valid_Boolean) Then
                        If (Dati_DS.Tables.Contains("CalibrationLimits")) Then
                            If (Dati_DS.Tables("CalibrationLimits").Rows.Count > 0) Then
                                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 48, Nothing)
                                Valid_Boolean = False
                            End If
                        End If
                    End If

                    If (Valid_Boolean) Then
                        Errore = False
                        ' Only a file that passed every check updates the saved directory, which
                        ' takes the folder part of the chosen path.
                        SharedVars.JalvaNoObj.Salva_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, _
                                                                        SharedVars.MyAlterParameter, _
                                                                        SharedVars.extern_UserName, _
                                                                        "LoadExtraVariablesDevice", _
                                                                        "Directory", _
                                                                        GetPath(FileNames(0)), _
                                                                        Errore, _
                                                                        False)
                        Result = True
                        Exit Do
                    End If

                    ' For an invalid file the data set is freed and the loop reopens the dialog so
                    ' the user can choose another file.
                    Dati_DS.Dispose()
                End If
            End If
        Loop

        Return Result

    End Function

#End Region

End Module
End Namespace
