' Asks the user for a new calibration type name and a category, then imports that type's data from
' a descriptor file into the current device's DataSet. SelectAndImportCalibrationType runs the
' dialogs in order: name prompt, category list, duplicate check, then descriptor import. Before
' importing, it calls DeleteCalibrationTypeData to clear any rows left under the normalized name.
' Both routines work on the shared CurrentDevice.DeviceDataSet and set its
' LogicallyDeclaredChangeFlag whenever they alter it.
Imports ECTDbClassLibrary
Imports IxdeLio.Generico
Imports GallaNor
Imports LandaVik
Imports LandaVik.LorneNex
Imports IxneLor
Imports DeviceContext.ActiveDevice

Namespace CalibrationTypeEditor
Module CalibrationTypeTools

    ''' <summary>
    ''' Returns False if the name prompt reports recompile, the category list is closed without a
    ''' choice, the name already exists or the descriptor read fails. Otherwise it returns what
    ''' ImportaElementiDescrittore_OnlyData returns.
    ''' </summary>
    Function SelectAndImportCalibrationType() As Boolean

        Dim empty_calib_type As Boolean = False
        Dim recompile As Boolean
        Dim Index As String = ""

        ' Repeats the name prompt until the name passes both the duplicate check and NomeErrato.
        ' Index carries the last entry back into the prompt as its starting text.
        Do

            Dim tipo_srcl As String() = {}

            Index = IxdeLioSharedFunctionsModule.Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 5, tipo_srcl, Index, "", recompile)
            If recompile Then Return False
            Dim Nome As String = Index
            Dim NCaratteriTastati As Boolean = False
            ' The duplicate check compares the normalized form of the name, not the text as typed,
            ' against CalibrationTypes.ID.
            Dim NCar As String = DesNormalizzaNomeC(Nome)

            If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
                ' Doubling single quotes keeps the name inside the filter's string literal. For
                ' example, O'Brien becomes ID = 'O''Brien'.
                Dim CalibrationTypesDataRow As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" & Replace(NCar, "'", "''") & "'")
                If CalibrationTypesDataRow.Length > 0 Then
                    ' The message shows the typed name and its normalized form, so the user can
                    ' see which existing ID it collided with.
                    CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, _
                                         MsgBoxStyle.OkOnly, 26, _
                                         vbCrLf & Nome & " -> " & NCar)
                    NCaratteriTastati = True
                End If
            End If

            ' NomeErrato is consulted only when no duplicate was found; a duplicate always forces
            ' another prompt.
            If Not NCaratteriTastati Then
                If Not NomeErrato(Nome) Then Exit Do
            End If
        Loop

        ' Builds a single-select list of categories, with a localized label column and a numeric
        ' Index column holding the category number.
        Dim FormListaStringhe As New IxneLor.FrmListaStringhePlain()
        FormAndControlModule.Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, FormListaStringhe, "frmListaStringhePlain", True)
        FormListaStringhe.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_CATEGORY")
        FormListaStringhe.My_MultiSelectFlag = False
        FormListaStringhe.My_RecordsCount = 0
        FormListaStringhe.My_Record = Nothing
        FormListaStringhe.My_List = New DataTable()

        FormListaStringhe.My_List.Columns.Add(CommonModuleAC.AggiungiCampo(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY"), ColumnType.AsciiType))
        FormListaStringhe.My_List.Columns.Add(CommonModuleAC.AggiungiCampo("Index", ColumnType.NumberType))
        FormListaStringhe.My_List.Rows.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY1"), 1)
        FormListaStringhe.My_List.Rows.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY2"), 2)
        FormListaStringhe.My_List.Rows.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY3"), 3)

        ' The fourth category is offered only when custom calibration is enabled, so the list
        ' shows three or four rows.
        If ECTDeviceFunctions.CustomCalibrationIsEnabled Then
            FormListaStringhe.My_List.Rows.Add(VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY4"), 4)
        End If

        FormListaStringhe.My_Rowfilter = ""
        FormListaStringhe.My_ColumnNameToSort = ""
        ' A one-row, two-column array; both entries name the label column, so only that column
        ' appears in the list.
        FormListaStringhe.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
        FormListaStringhe.My_ColumnNamesToShowInTheVariableList(0, 0) = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY")
        FormListaStringhe.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY")
        FormListaStringhe.CaricaValori()

        ' The shared dialog flag is set while the modal list is open and restored to its earlier
        ' value afterwards, whatever that value was.
        Dim temp_extern_DialogIsActive = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        FormListaStringhe.ShowDialog(SharedVars.CurrentForm)
        SharedVars.extern_DialogIsActive = temp_extern_DialogIsActive
        Dim Tipologia_richiesta As SoftwareCategory = CType(0, SoftwareCategory)
        If FormListaStringhe.My_Record IsNot Nothing Then
            ' The chosen row's Index number, read as a Byte, becomes the requested
            ' SoftwareCategory.
            Tipologia_richiesta = CType(FormListaStringhe.My_Record(0)("Index"), Byte)
            FormListaStringhe.Dispose()
        Else
            FormListaStringhe.Dispose()
            ' With no choice made, the form is disposed and the function returns False.
            Return empty_calib_type
        End If

        If Tipologia_richiesta = LorneNex.SoftwareCategory.CustomCalibration Then

            ' Custom calibration types need this extra text column. It is added at most once, and
            ' only when the CalibrationTypes table exists.
            If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") AndAlso Not CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("CustomDescriptorCalibrationExtension") Then
                CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("CustomDescriptorCalibrationExtension", ColumnType.AsciiType, ""))
                CurrentDevice.LogicallyDeclaredChangeFlag = True
            End If

        End If


        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            ' This second duplicate check filters on the name as typed rather than on its
            ' normalized form.
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Select("ID = '" & Replace(Index, "'", "''") & "'")
            If drArr.Length > 0 Then
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, _
                                  MsgBoxStyle.OkOnly, 26, _
                                  vbCrLf & Index)
                Return empty_calib_type
            End If
        End If

        Using Descrittore As New ECTDescriptor(SharedVars, CurrentDevice)

            Dim NewDes(0) As String
            ' Nothing is deleted or imported unless the descriptor file is read successfully into
            ' NewDes.
            If Descrittore.Leggi_descrittore_DA_FILE(NewDes) Then

                Dim NewNomeC As String = DesNormalizzaNomeC(Index)
                ' Clears any formulas, limits, values, curves, maps, cuboids, shared axes and the
                ' type row stored under the normalized name before new rows are imported.
                DeleteCalibrationTypeData(NewNomeC)
                empty_calib_type = Descrittore.ImportaElementiDescrittore_OnlyData(NewNomeC, Index, Tipologia_richiesta, False)

            End If

        End Using

        ' Runs on every path that reaches the import step, including when the descriptor read
        ' failed.
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        Return empty_calib_type

    End Function

    ''' <summary>
    ''' Removes every row belonging to calibration type e from the seven child tables, then removes
    ''' the first CalibrationTypes row whose ID matches e. Each match ignores case; the type row
    ''' match also ignores surrounding spaces. Tables missing from the DataSet are skipped.
    ''' </summary>
    Sub DeleteCalibrationTypeData(ByVal e As String)

        ' Accepting pending changes first makes each row Unchanged. Delete then only marks rows,
        ' and the final AcceptChanges physically removes them.
        CurrentDevice.DeviceDataSet.AcceptChanges()

        Dim old_val As Boolean = CurrentDevice.DeviceDataSet.CaseSensitive
        ' Case-insensitive comparison makes the Select filters below match CalibrationTypeID
        ' regardless of letter case.
        CurrentDevice.DeviceDataSet.CaseSensitive = False

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationFormulas") Then
            ' Select returns a fixed array, so marking its rows deleted while walking it does not
            ' disturb the loop.
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationLimits") Then
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationValues") Then
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationCurves") Then
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationMaps") Then
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationCuboids") Then
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then
            Dim drArr As DataRow() = CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Select("CalibrationTypeID = '" & Replace(e, "'", "''") & "'")
            Dim x As Integer = 0
            While x < drArr.Length
                Dim dr As DataRow = drArr(x)
                dr.Delete()
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                x += 1
            End While
        End If

        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            For Each Row As DataRow In CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                ' Trims and upper-cases both sides, so an ID stored as ' abc ' matches e = 'ABC'.
                ' Only the first match is removed.
                If Trim(UCase(CStr(Row("ID")))) = Trim(UCase(e)) Then
                    Row.Delete()
                    CurrentDevice.LogicallyDeclaredChangeFlag = True
                    Exit For
                End If
            Next
        End If

        ' Restores the caller's case setting before committing, so the DataSet keeps its earlier
        ' case sensitivity after this call.
        CurrentDevice.DeviceDataSet.CaseSensitive = old_val
        CurrentDevice.DeviceDataSet.AcceptChanges()
        ' Set even when no row matched, so every call marks the device as changed.
        CurrentDevice.LogicallyDeclaredChangeFlag = True

    End Sub

End Module
End Namespace
