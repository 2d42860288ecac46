' Reloads one calibration tab from its descriptor, refreshes that tab's editor controls and menus,
' and recomputes values that depend on other objects. ReopenCalibration clears the tab's load
' state, asks CalibrationManager to open the file, and on success fills editor labels and reorders
' objects. On both outcomes it updates views, export targets, read-only state and menus, and
' finishes with RefreshNameAndDateView. ReadCalibrationValues builds a dictionary from the device
' macro data, loads current values of type 1 objects into it, then recalculates the rows that are
' not absolute. All three routines work on ApplicationState.Calibrations and CalibrationEditors at
' the same Tabindex.
Imports System.IO
Imports System.Data
Imports GallaNor
Imports App.State
Imports App.Data
Imports App.Security
Imports App.MenuLocalization
Imports AppOptions
Imports AnimationServices
Imports ReportServices
Imports CalibrationEditorCore

Namespace CalibrationGrid2
Partial Module CalibrationGridModule
'--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
Public Function ReopenCalibration(ByVal Tabindex As Integer, ByVal ApplyImmediatly As Boolean) As Boolean
    ' The load flags, table file name and modified state are cleared before the open attempt. The
    ' open therefore starts from an unloaded, unmodified tab rather than from whatever was loaded
    ' before.
    ApplicationState.Calibrations(Tabindex).MEMO_indice_oggetto_modificato = 0
    ApplicationState.Calibrations(Tabindex).file_tabella = ""
    ApplicationState.Calibrations(Tabindex).CalibrazioneCaricata = False
    ApplicationState.Calibrations(Tabindex).AlberoDescrittoreCaricato = False
    ApplicationState.SetTableModified(Tabindex, False)
    Dim Success As Boolean
    ' The file is reopened with the descriptor name already stored for this tab, so the same
    ' descriptor is reloaded. The editor controls below are only touched when this call reports
    ' success.
    If CalibrationManager.OpenCalibrationFile(Tabindex, ApplicationState.Calibrations(Tabindex).descriptorName, ApplyImmediatly, "") Then
        ApplicationState.CalibrationEditors(Tabindex).CalibrationIndex.Text = "-"
        ' Shows only the bare device name: a full path such as C:\dev\Unit1.bin becomes Unit1.
        ApplicationState.CalibrationEditors(Tabindex).DeviceName.Text = Path.GetFileNameWithoutExtension(ApplicationState.Calibrations(Tabindex).Device_selezionato_fullPathDeviceName)
        ApplicationState.CalibrationEditors(Tabindex).DEVICESCELTO.Visible = True
        ApplicationState.CalibrationEditors(Tabindex).INFOTABELLACARICATA.Visible = True
        ' Saving to file stays disabled while the calibration is flagged as new and still to be
        ' saved.
        ApplicationState.CalibrationEditors(Tabindex).Savetofilemenu2.Enabled = Not (ApplicationState.Calibrations(Tabindex).NewToBeSaved)
        ApplicationState.CalibrationEditors(Tabindex).Closemenu2.Visible = True
        ' The last argument is the inverse of ApplyImmediatly, so a reopen that applies
        ' immediately passes False here.
        CalibrationGrid.GridCalibration.ReorderObjectsAndReport(Tabindex, True, Not ApplyImmediatly)
        ApplicationState.CalibrationEditors(Tabindex).ValutaCompare()
        CalibrationWindowManager.ResetDeviceTree(Tabindex)
        WorkspaceState.ExportWorkspace()
        Success = True
    Else
        Success = False
    End If
    ' These refresh steps run whether or not the open succeeded, so a failed reopen still leaves
    ' the menus, read-only state and views matching the reset flags set above.
    SetArrayCalibrationView(Tabindex, False)
    RefreshExportTargets()
    CalibrationManager.UpdateReadOnlyState(Tabindex)
    MenuLocalizer.UpdateMainMenuState()
    MenuLocalizer.UpdateCalibrationMenus()
    ' The name and date view is refreshed last, after the menu updates.
    RefreshNameAndDateView(Tabindex)
    Return Success
End Function
'--------------------------------------------------------------------------------------------------------------------------------------------------------
Public Sub RefreshNameAndDateView(ByVal Tabindex As Integer)
    ' The window name, size labels and descriptor label are set up first. The name/date controls
    ' are then shown or hidden as a group.
    SetCalibrationWindowNameSetup(Tabindex)
    CalibrationManager.UpdateSizeLabels(Tabindex)
    CalibrationManager.UpdateDescriptorLabel(Tabindex)
    ' All five name/date controls follow one rule: they are hidden together when the calibration
    ' has no name-and-date object and shown together when it does.
    If ApplicationState.Calibrations(Tabindex).oggetto_NomeEData Is Nothing Then
        ApplicationState.CalibrationEditors(Tabindex).NOME_TITOLO.Visible = False
        ApplicationState.CalibrationEditors(Tabindex).NOME_LABEL.Visible = False
        ApplicationState.CalibrationEditors(Tabindex).DATA_TITOLO.Visible = False
        ApplicationState.CalibrationEditors(Tabindex).DATA_LABEL.Visible = False
        ApplicationState.CalibrationEditors(Tabindex).ModificaNomeEData.Visible = False
    Else
        ApplicationState.CalibrationEditors(Tabindex).NOME_TITOLO.Visible = True
        ApplicationState.CalibrationEditors(Tabindex).NOME_LABEL.Visible = True
        ApplicationState.CalibrationEditors(Tabindex).DATA_TITOLO.Visible = True
        ApplicationState.CalibrationEditors(Tabindex).DATA_LABEL.Visible = True
        ApplicationState.CalibrationEditors(Tabindex).ModificaNomeEData.Visible = True
    End If
    ' The plain And evaluates both properties. Only when the object exists and its field is
    ' illegal does the warning icon appear with a localized tooltip and blank labels; in every
    ' other case the icon is hidden and its tooltip is cleared.
    If ApplicationState.Calibrations(Tabindex).HaOggettoNomeEdata And ApplicationState.Calibrations(Tabindex).IllegalNameAndDateField Then
        ApplicationState.CalibrationEditors(Tabindex).IllegalName.Visible = True
        ApplicationState.CalibrationEditors(Tabindex).ToolTip1.SetToolTip(ApplicationState.CalibrationEditors(Tabindex).IllegalName, IxneLor.FormAndControlModule.Gestione_ToolTip(StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, "ILLEGALNAMEANDDATEFIELDCONTENT", Nothing))
        ApplicationState.CalibrationEditors(Tabindex).NOME_LABEL.Text = ""
        ApplicationState.CalibrationEditors(Tabindex).DATA_LABEL.Text = ""
    Else
        ApplicationState.CalibrationEditors(Tabindex).IllegalName.Visible = False
        ApplicationState.CalibrationEditors(Tabindex).ToolTip1.SetToolTip(ApplicationState.CalibrationEditors(Tabindex).IllegalName, "")
        ApplicationState.CalibrationEditors(Tabindex).NOME_LABEL.Text = ApplicationState.Calibrations(Tabindex).NomeInCalibrazione
        ' The date text is the formatted date followed by a space and the time, taken from the
        ' calibration as stored.
        ApplicationState.CalibrationEditors(Tabindex).DATA_LABEL.Text = ApplicationState.Calibrations(Tabindex).FormattaData(ApplicationState.Calibrations(Tabindex).DataInCalibrazione) + " " + ApplicationState.Calibrations(Tabindex).OraInCalibrazione
    End If
    ' Tabs are refreshed after the labels so they reflect the values set above.
    RefreshCalibrationTabs(Tabindex)
End Sub
'-----------------------------------------------------------------------------------------------------------------------------
Public Function ReadCalibrationValues(ByVal Tabindex As Integer, Optional ByVal FactoryName As String = "") As Boolean
    Dim formcambiato As Boolean = False
    Dim changedband As Boolean
    Dim AreaOfVisibility As String = ""
    Dim GlobalDictionary As Dictionary(Of String, CalibrationValueStructureAndContent) = Nothing
    ApplicationState.Calibrations(Tabindex).IndiceOggettoLim(1) = -1
    Dim MyDataTable As New DataSet
    Dim HasDescriptorFactoryName As Boolean
    Dim HasDescriptorUnit As Boolean = False
    Dim HasDescriptorValue As Boolean = False
    Dim DifferentUnitsAsMain As String = ""
    Dim OligosmianProportionality As Boolean = False
    Dim IstanbulProportional As Boolean = False
    ' GlobalDictionary is created only when both the device macro read and the database version
    ' check succeed. Otherwise it stays Nothing, which makes the FactoryName check below return
    ' False and makes the first loop skip every object.
    If ApplicationState.Calibrations(Tabindex).CalibJalvaNoObj.MyRead_DEVICE_MACRO(StartupModule.DeviceManagement, StartupModule.Remotable32Agent, StartupModule.AlterDeviceMode, MyDataTable, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(ApplicationState.Calibrations(Tabindex).Device_selezionato_fullPathDeviceName), HasDescriptorFactoryName, HasDescriptorUnit, HasDescriptorValue, DifferentUnitsAsMain, Not (StartupModule.DeviceAlterFlag), OligosmianProportionality, IstanbulProportional, False, True) Then
        If CalibrationManager.CheckDatabaseVersion(MyDataTable, False) Then
            If (ApplicationState.Calibrations(Tabindex).BasicCalibrationInfo.CurrentDatabaseIsEncrypted) And (MyDataTable.Tables("CalibrationValues").Columns.Contains("Open")) Then
                AreaOfVisibility = " AND (Open = True)"
            End If
            GlobalDictionary = New Dictionary(Of String, CalibrationValueStructureAndContent)
            GallaNor.EvneZa.RicavaVariabiliFormule(MyDataTable, GlobalDictionary, ApplicationState.Calibrations(Tabindex).descriptorName)
        End If
    End If
    ' The dataset is disposed on every path, including a failed read, before the dictionary is
    ' used below.
    MyDataTable.Dispose()
    'i nomi fields factoryname nel calibrationvalues stanno nel global dictionary
    If FactoryName <> "" Then
        If GlobalDictionary Is Nothing Then
            Return False
        End If
        If Not (GlobalDictionary.ContainsKey(FactoryName)) Then
            Return False
        End If
    End If
    Dim RidaalPadre As Boolean = True
    Dim bands() As Byte
    Dim FlFIVal As Single
    Dim iSINGOLA As Double
    Dim ifloat As UInteger
    Dim iInt As Double
    ' First pass: objects are indexed from 1 to num_oggetti. Only type 1 objects whose factory
    ' name is a dictionary key get their current value read into the dictionary, so later
    ' conversions can use it.
    For k As Integer = 1 To ApplicationState.Calibrations(Tabindex).num_oggetti
        If CType(ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(k), OggettoDescrittoreClass).tipo = 1 Then
            If GlobalDictionary IsNot Nothing AndAlso GlobalDictionary.ContainsKey(CType(ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName) Then
                ' ReDim bands(3) gives four bytes, indices 0 to 3. That is enough for BitConverter
                ' to read a Single or a UInt32 starting at offset 0.
                ReDim bands(3)
                ApplicationState.Calibrations(Tabindex).Leggi_1_valore_per_oggetto(CalibrationSession.IsOnline, ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(k), bands, ApplicationState.Calibrations(Tabindex).BasicCalibrationInfo.Devicename, ApplicationState.Calibrations(Tabindex).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue(), RidaalPadre)
                With CType(ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(k), OggettoDescrittoreClassFromDatabase)
                    ' Only four-byte float variables are decoded as Single and scaled through row
                    ' 2. All other variables go through the integer path.
                    If .FloatValue And .BytesSingolaVar = 4 Then
                        FlFIVal = BitConverter.ToSingle(bands, 0)
                        iSINGOLA = .riga(2).Scaling.IngOrigToScaledIng_X_Single(FlFIVal)
                        GlobalDictionary.Item(CType(ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName).Value = iSINGOLA
                    Else
                        ' All four bytes are read as an unsigned integer first. A one-byte
                        ' variable is then narrowed with CByte, so bands {7,0,0,0} gives 7 before
                        ' scaling. Wider variables pass the whole UInt32 together with their byte
                        ' count and sign flag.
                        ifloat = BitConverter.ToUInt32(bands, 0)
                        If .BytesSingolaVar >= 2 Then
                            iInt = .riga(2).Scaling.BintoingDouble_X(ifloat, .BytesSingolaVar, .Signed)
                        Else
                            Dim b As Byte = CByte(ifloat)
                            iInt = .riga(2).Scaling.BintoingDouble_X(b, .BytesSingolaVar, .Signed)
                        End If
                        ' Math.Round rounds half to even, so a scaled 2.5 is stored as 2 and 3.5 as 4.
                        ' Integer variables always enter the dictionary as whole numbers.
                        GlobalDictionary.Item(CType(ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(k), OggettoDescrittoreClass).FactoryName).Value = Math.Round(iInt)
                    End If
                End With
            End If
        End If
    Next
    ' Second pass: the tipo decides which rows are recomputed from their parent values. Types 1,
    ' 9, 64, 72, 73 and 75 use row 2; types 2, 4, 7, 62 and 67 use rows 2 and 3; types 3, 5, 8,
    ' 63, 65 and 68 use rows 2 to 4. A row marked Assoluto is never recomputed.
    For indice As Integer = 1 To ApplicationState.Calibrations(Tabindex).num_oggetti
        Dim vardesc As OggettoDescrittoreClassFromDatabase = ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(indice)
        Select Case CType(ApplicationState.Calibrations(Tabindex).OGGETTI_ARRAY(indice), OggettoDescrittoreClass).tipo
            Case 1, 9
                'calcola conversioni su valori caricati
                If Not CType(vardesc.riga(2), RigaClass).Assoluto Then
                    ' GlobalDictionary is passed as built above and may be Nothing here.
                    ' changedband is refreshed by each call, and formcambiato stays True once any
                    ' call reports a change.
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 2, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
            Case 64, 72
                If Not CType(vardesc.riga(2), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 2, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
            Case 2, 4, 7, 62, 67
                If Not CType(vardesc.riga(2), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 2, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
                If Not CType(vardesc.riga(3), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 3, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
            Case 73, 75
                If Not CType(vardesc.riga(2), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 2, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
            Case 3, 5, 8, 63, 65, 68
                If Not CType(vardesc.riga(2), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 2, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
                If Not CType(vardesc.riga(3), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 3, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
                If Not CType(vardesc.riga(4), RigaClass).Assoluto Then
                    ApplicationState.Calibrations(Tabindex).Calcola_conv_da_padre(Tabindex, indice, 4, GlobalDictionary, changedband)
                    If changedband Then
                        formcambiato = True
                    End If
                End If
            ' These types, and any tipo not listed, have no derived rows to recompute.
            Case 6, 66, 69, 70, 71, 74
        End Select
    Next
    ' True only if at least one recalculation in the second pass reported a change. The early
    ' False returns above cover only the factory-name precondition.
    Return formcambiato
End Function
'--------------------------------------------------------------------------------------------------------------------------------------------------
End Module
End Namespace
