' Saves one display form's window layout and per-control settings into an .EDB database file,
' creating the file first if it does not exist. On a certificate save, the file's password is
' changed before the file is opened. The single WinCfgInfo record gets the window geometry and the
' settings for the form's communication mode. The code then switches to the per-control table for
' that mode, WinCfg for multidigital and strip chart or CalibrationItems for calibration, and
' empties it. A first pass counts the form's updatable controls and adds that many blank records;
' a second pass, walking the same cached controls in the same order, fills record n from the nth
' updatable control. Finally the database is saved and disposed, and a given image is stored using
' the same file name.
Imports VallaLin
Imports LandaVik
Imports LorneDor.ELVENODbModule
Imports GallaNor
Imports System.IO
Imports System.Text
Imports AppState
Imports App.Devices

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' The save stops silently, writing nothing, when the file cannot be created or opened.
    ''' formIndex must be a valid key for DisplayState.DisplayForms and DisplayState.FormStates.
    ''' loggabilitySaved is only ever set to False, and only when the stored Loggable text changes,
    ''' so the caller must set it beforehand.
    ''' </summary>
    Private Sub SaveDisplayLayout(ByVal formIndex As Integer, ByVal fileName As String, ByVal saveCertificate As Boolean, ByVal certificateImage As Bitmap, ByRef loggabilitySaved As Boolean)

        'formIndex = indice di form
        'fileName = nome file .EDB da creare
        'saveCertificate = if .T. -> salvo il certificato
        'certificateImage = immagine certificato
        'loggabilitySaved = .F. -> errore salvataggio loggability


        Dim controlType As Short
        Dim dbOpenFlag As Boolean
        ' Number of cached controls with CtrlAggiornabile set. It is also the number of blank
        ' records added before the fill loops.
        Dim enabledCount As Integer

        ' 1-based record number of the control being written. It moves the record pointer and
        ' drives the progress indicator.
        Dim recordIndex As Integer
        ' Upper-cased database path of the control, made relative to its \DEVICE\ folder when that
        ' folder appears in the path.
        Dim dbName As String
        ' Position from InStr of "\DEVICE\" inside dbName; 0 means the marker is not present.
        Dim devicePos As Integer
        Dim db As LorneDor.EFITBaseNET

        ' Cleaned text built from the key bytes and used as the new file password when saving a
        ' certificate.
        Dim strUltimaStringaMinuscolo As String


        ' Value written to the ControlStep column. It depends on control type and representation.
        Dim controlStep As Integer

        '
        ' (Ri)creazione file, se non esiste
        '
        If (Not File.Exists(fileName)) Then
            ' A new file is created through the active child form. If that fails, the method
            ' returns before anything else runs, so neither the password nor the image is touched.
            If (Not (CalibrationOptions.ActiveTabTracker.CreateNewDatabase(MdiController.ActiveChildForm, fileName, True))) Then Exit Sub
        End If


        ' The password change happens before the file is opened below, so the open works on the
        ' re-keyed file.
        If (saveCertificate = True) Then
            Dim keyBytes() As Byte
            keyBytes = BriraLix.Cooler()
            ' GetString reads exactly the first 100 bytes, so the returned array must hold at
            ' least 100 bytes or the call throws. ASCII decoding turns any byte above 127 into '?'
            ' before PULISCI_STRINGA cleans the text.
            strUltimaStringaMinuscolo = PULISCI_STRINGA(Encoding.ASCII.GetString(keyBytes, 0, 100), False, False)

            ChangeDatabasePassword(fileName, strUltimaStringaMinuscolo)
        End If


        ' A fresh database object is made for each save. It is disposed only on the path where the
        ' open succeeds.
        db = New LorneDor.EFITBaseNET

        ' Everything that follows, the final save and the image storage included, runs only when
        ' the open succeeds.
        If (ELVENODbOpen(db, fileName, dbOpenFlag, "", False, False)) Then

            ' WinCfgInfo holds the window-level settings. Its first record is edited in place, not
            ' recreated.
            Call db.ELVENODtbSetActiveTable("WinCfgInfo", 0, True)
            db.ELVENODtbTableRecordsMoveFirst()

            ' Without a child form the stored geometry stays as it was. With one, Top and Height
            ' are scaled by DefaultColumnCount and Left and Width by DefaultPageRows; for example,
            ' ChildTop 10 with a column count of 15 stores 150.
            If (DisplayState.DisplayForms(formIndex).HasChildForm()) Then

                db.ELVENODtbTableRecordSet("Top") = DisplayState.DisplayForms(formIndex).ChildTop * MdiController.DefaultColumnCount
                db.ELVENODtbTableRecordSet("Left") = DisplayState.DisplayForms(formIndex).ChildLeft * MdiController.DefaultPageRows
                db.ELVENODtbTableRecordSet("Width") = DisplayState.DisplayForms(formIndex).ChildWidth * MdiController.DefaultPageRows
                db.ELVENODtbTableRecordSet("Height") = DisplayState.DisplayForms(formIndex).ChildHeight * MdiController.DefaultColumnCount

            End If

            ' WinState is reset to 0 on every save, whatever the window's current state.
            db.ELVENODtbTableRecordSet("WinState") = 0

            ' The version marker is written as the text "2" on every save, so older files are
            ' stamped when saved again.
            db.ELVENODtbTableRecordSet("EctDtbVersion") = "2"

            '
            ' Memorizzazione info del linkobject
            '
            Select Case DisplayState.FormStates(formIndex).Sottomodalita_comunicazione

                ' Multidigital and strip chart share this block. Each column is updated only if it
                ' already exists; missing columns are not added here.
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_MULTIDIGITALE, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                    If (db.ELVENODtbTableFieldExists("StripChartVisible", 0)) Then
                        ' Values are compared through Val so an unchanged number is not rewritten.
                        ' StripChartVisible receives the mode value itself, not a True or False
                        ' flag.
                        If (Val(db.ELVENODtbTableRecordSet("StripChartVisible")) <> DisplayState.FormStates(formIndex).Sottomodalita_comunicazione) Then db.ELVENODtbTableRecordSet("StripChartVisible") = DisplayState.FormStates(formIndex).Sottomodalita_comunicazione
                    End If
                    ' Track count, interval and legend dock mode are written only in strip chart
                    ' mode. A multidigital save leaves those stored values as they were.
                    If (DisplayState.FormStates(formIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART) Then
                        If (db.ELVENODtbTableFieldExists("StripChartTracks", 0)) Then
                            If (Val(db.ELVENODtbTableRecordSet("StripChartTracks")) <> DisplayState.FormStates(formIndex).Multiple_Track_Count) Then db.ELVENODtbTableRecordSet("StripChartTracks") = DisplayState.FormStates(formIndex).Multiple_Track_Count
                        End If
                        If (db.ELVENODtbTableFieldExists("StripChartInterval", 0)) Then
                            If (Val(db.ELVENODtbTableRecordSet("StripChartInterval")) <> DisplayState.FormStates(formIndex).ChartSecondInterval) Then db.ELVENODtbTableRecordSet("StripChartInterval") = DisplayState.FormStates(formIndex).ChartSecondInterval
                        End If
                        If (db.ELVENODtbTableFieldExists("StripChartLegendDockMode", 0)) Then
                            If (Val(db.ELVENODtbTableRecordSet("StripChartLegendDockMode")) <> DisplayState.FormStates(formIndex).ChartLegendDockMode) Then db.ELVENODtbTableRecordSet("StripChartLegendDockMode") = DisplayState.FormStates(formIndex).ChartLegendDockMode
                        End If
                    End If

                    ' Smoothing level is written for both display modes, but only when the column
                    ' already exists.
                    If (db.ELVENODtbTableFieldExists("StripChartSmoothingLevel", 0)) Then
                        If (Val(db.ELVENODtbTableRecordSet("StripChartSmoothingLevel")) <> DisplayState.FormStates(formIndex).SmoothingLevel) Then db.ELVENODtbTableRecordSet("StripChartSmoothingLevel") = DisplayState.FormStates(formIndex).SmoothingLevel
                    End If

                ' Calibration mode stores which device, descriptor, list, calibration and category
                ' the form shows. Each column is only updated if present.
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    If (db.ELVENODtbTableFieldExists("Device", 0)) Then
                        ' Device and Descriptor are compared as text, not through Val, because
                        ' they hold names.
                        If (db.ELVENODtbTableRecordSet("Device") <> DisplayState.FormStates(formIndex).Base.DeviceShortName_base) Then _
                            db.ELVENODtbTableRecordSet("Device") = DisplayState.FormStates(formIndex).Base.DeviceShortName_base
                    End If
                    If (db.ELVENODtbTableFieldExists("Descriptor", 0)) Then
                        If (db.ELVENODtbTableRecordSet("Descriptor") <> DisplayState.FormStates(formIndex).Base.CalibrationDescriptorName) Then _
                            db.ELVENODtbTableRecordSet("Descriptor") = DisplayState.FormStates(formIndex).Base.CalibrationDescriptorName
                    End If
                    If (db.ELVENODtbTableFieldExists("List", 0)) Then
                        If (Val(db.ELVENODtbTableRecordSet("List")) <> DisplayState.FormStates(formIndex).CalibrationListType) Then _
                            db.ELVENODtbTableRecordSet("List") = DisplayState.FormStates(formIndex).CalibrationListType
                    End If
                    If (db.ELVENODtbTableFieldExists("CalibrationNumber", 0)) Then
                        ' The form state keeps a 1-based index, while the file stores it 0-based;
                        ' an index of 3 is saved as CalibrationNumber 2.
                        If (Val(db.ELVENODtbTableRecordSet("CalibrationNumber")) <> DisplayState.FormStates(formIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex - 1) Then _
                             db.ELVENODtbTableRecordSet("CalibrationNumber") = DisplayState.FormStates(formIndex).Base.ProgressiveMemoryMapCalibration1BasedIndex - 1
                    End If
                    If (db.ELVENODtbTableFieldExists("Category", 0)) Then
                        If (Val(db.ELVENODtbTableRecordSet("Category")) <> DisplayState.FormStates(formIndex).Base.CalibrationCategory) Then _
                            db.ELVENODtbTableRecordSet("Category") = DisplayState.FormStates(formIndex).Base.CalibrationCategory
                    End If
                    ' Unlike the strip chart branch, calibration mode adds a missing
                    ' SmoothingLevel column (type code 3) and then fills it.
                    If (Not (db.ELVENODtbTableFieldExists("SmoothingLevel", 0))) Then

                        db.ELVENODtbTableAddField("SmoothingLevel", 3, 0)

                        db.ELVENODtbTableRecordSet("SmoothingLevel") = DisplayState.FormStates(formIndex).SmoothingLevel


                    Else

                        If (Val(db.ELVENODtbTableRecordSet("SmoothingLevel")) <> DisplayState.FormStates(formIndex).SmoothingLevel) Then _
                            db.ELVENODtbTableRecordSet("SmoothingLevel") = DisplayState.FormStates(formIndex).SmoothingLevel

                    End If

            End Select

            ' Loggable is ensured for every mode, so even an old file gains the column on its
            ' first save.
            If (Not (db.ELVENODtbTableFieldExists("Loggable", 0))) Then
                db.ELVENODtbTableAddField("Loggable", 1, 0)
            End If

            ' CInt of a Boolean gives -1 or 0, Str adds a leading space for non-negative numbers
            ' and Trim removes it, so the stored text is "-1" or "0". Any difference from the
            ' stored text, in either direction, clears loggabilitySaved for the caller.
            If (db.ELVENODtbTableRecordSet("Loggable") <> Trim(Str(CInt(DisplayState.FormStates(formIndex).LogEnable)))) Then
                db.ELVENODtbTableRecordSet("Loggable") = Trim(Str(CInt(DisplayState.FormStates(formIndex).LogEnable)))
                loggabilitySaved = False
            End If

            ' ZoomRatio uses type code 7, the same code used below for MinimumSamplingInterval, G3
            ' and O3.
            If (Not (db.ELVENODtbTableFieldExists("ZoomRatio", 0))) Then
                db.ELVENODtbTableAddField("ZoomRatio", 7, 0)
            End If

            ' The ratio is formatted with "R" and compared as text, so a formatting difference
            ' alone causes a rewrite.
            If (db.ELVENODtbTableRecordSet("ZoomRatio") <> NUM_to_STRINGA_formato(DisplayState.FormStates(formIndex).BackGroungControls_Ratio, "R")) Then
                db.ELVENODtbTableRecordSet("ZoomRatio") = NUM_to_STRINGA_formato(DisplayState.FormStates(formIndex).BackGroungControls_Ratio, "R")
            End If

            ' This selects the per-control table for the mode. All record removal, counting and
            ' filling below works on whichever table is now active.
            Select Case DisplayState.FormStates(formIndex).Sottomodalita_comunicazione

                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_MULTIDIGITALE, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                    db.ELVENODtbSetActiveTable("WinCfg", 0, False)

                    ' UpgradeControlWidthFields is called on the database only after WinCfg has
                    ' become the active table.
                    If (Not (UpgradeControlWidthFields(db))) Then
                    End If

                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    db.ELVENODtbSetActiveTable("CalibrationItems", 0, False)
                Case Else
            End Select

            '
            ' Tolgo eventuali info che erano presenti!
            '
            If (db.ELVENODtbTableRecordsCount > 0) Then
                ' Removes records 1 through the current count, which empties the table.
                db.ELVENODtbTableRemoveRecord(1, db.ELVENODtbTableRecordsCount)
            End If

            '
            ' Ciclo A) Quanti campi mappati (in ottica futura IN merged withOUT)
            '

            enabledCount = 0

            ' A form with no cache entry leaves enabledCount at 0, so the table stays empty after
            ' the wipe above.
            If (DisplayState.ControlCache.ContainsKey(formIndex)) Then

                ' Controls are counted with the same CtrlAggiornabile filter and in the same
                ' Values order used by both fill loops. If the filters differed, the record
                ' pointer would run past the added records or leave some blank.
                For Each obj As VallaLin.CtrlWinClass In DisplayState.ControlCache(formIndex).Values

                    If (obj.CtrlAggiornabile) Then
                        enabledCount += 1
                    End If

                Next

            End If

            If (enabledCount > 0) Then
                ' All blank records are added at once. The fill loops then reach them by pointer,
                ' from 1 to enabledCount.
                db.ELVENODtbTableAddRecord(enabledCount)
            End If

            Select Case DisplayState.FormStates(formIndex).Sottomodalita_comunicazione

                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_MULTIDIGITALE, MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                    ' All per-control columns are created before the loop, so every record can be
                    ' assigned them. The numbers are the field type codes expected by
                    ' ELVENODtbTableAddField.
                    If (Not (db.ELVENODtbTableFieldExists("SourceVarType", 0))) Then
                        db.ELVENODtbTableAddField("SourceVarType", 2, 0)
                    End If


                    If (Not (db.ELVENODtbTableFieldExists("CommandEnable", 0))) Then
                        db.ELVENODtbTableAddField("CommandEnable", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CommandValue_ON", 0))) Then
                        db.ELVENODtbTableAddField("CommandValue_ON", 10, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CommandValue_OFF", 0))) Then
                        db.ELVENODtbTableAddField("CommandValue_OFF", 10, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CommandImage_Type", 0))) Then
                        db.ELVENODtbTableAddField("CommandImage_Type", 2, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CommandShortCut", 0))) Then
                        db.ELVENODtbTableAddField("CommandShortCut", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CommandSize", 0))) Then
                        db.ELVENODtbTableAddField("CommandSize", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CommandHue", 0))) Then
                        db.ELVENODtbTableAddField("CommandHue", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("MinimumSamplingInterval", 0))) Then
                        db.ELVENODtbTableAddField("MinimumSamplingInterval", 7, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("SamplingType", 0))) Then
                        db.ELVENODtbTableAddField("SamplingType", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("LedSize", 0))) Then
                        db.ELVENODtbTableAddField("LedSize", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("Gauge", 0))) Then
                        db.ELVENODtbTableAddField("Gauge", 10, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GaugeAllowUserChange", 0))) Then
                        db.ELVENODtbTableAddField("GaugeAllowUserChange", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GaugeType", 0))) Then
                        db.ELVENODtbTableAddField("GaugeType", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GaugeOrientation", 0))) Then
                        db.ELVENODtbTableAddField("GaugeOrientation", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("AlignToDB", 0))) Then
                        db.ELVENODtbTableAddField("AlignToDB", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GraphRightAxisIsVisible", 0))) Then
                        db.ELVENODtbTableAddField("GraphRightAxisIsVisible", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GraphLeftAxisIsVisible", 0))) Then
                        db.ELVENODtbTableAddField("GraphLeftAxisIsVisible", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GraphAutomaticMinimum", 0))) Then
                        db.ELVENODtbTableAddField("GraphAutomaticMinimum", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("GraphAutomaticMaximum", 0))) Then
                        db.ELVENODtbTableAddField("GraphAutomaticMaximum", 1, 0)
                    End If

                    ' G3 and O3 are created here, but G1, O1, G2 and O2 are written below without
                    ' an existence check, so the table must already contain them.
                    If (Not (db.ELVENODtbTableFieldExists("G3", 0))) Then
                        db.ELVENODtbTableAddField("G3", 7, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("O3", 0))) Then
                        db.ELVENODtbTableAddField("O3", 7, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("CustomSliderManagement", 0))) Then
                        db.ELVENODtbTableAddField("CustomSliderManagement", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("SliderEnabled", 0))) Then
                        db.ELVENODtbTableAddField("SliderEnabled", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("SliderManualDisabling", 0))) Then
                        db.ELVENODtbTableAddField("SliderManualDisabling", 1, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("SliderMaximumPercentageChange", 0))) Then
                        db.ELVENODtbTableAddField("SliderMaximumPercentageChange", 4, 0)
                    End If

                    ' With every per-control column in place, each record in the loop can be
                    ' written without further checks, apart from the range and gauge extras.
                    If (Not (db.ELVENODtbTableFieldExists("SliderChangeImmediatelyApplied", 0))) Then
                        db.ELVENODtbTableAddField("SliderChangeImmediatelyApplied", 1, 0)
                    End If


                    '
                    ' Ciclo dei campi mappati
                    '
                    recordIndex = 0

                    ' This is the same dictionary and the same Values enumeration as the counting
                    ' pass, so the nth updatable control is written to record n.
                    If (DisplayState.ControlCache.ContainsKey(formIndex)) Then

                        For Each obj As VallaLin.CtrlWinClass In DisplayState.ControlCache(formIndex).Values

                            If (obj.CtrlAggiornabile) Then
                                recordIndex += 1
                                ' The progress indicator is advanced to the current record number
                                ' for each written control.
                                MdiController.MdiForm.pazienza.Value = recordIndex

                                controlType = obj.tipo
                                ' Setting the output pointer makes every following RecordSet call
                                ' write to this control's record.
                                db.ELVENODtbTableRecordsPointerOut = recordIndex

                                ' ID matches the 1-based record position, so IDs run from 1 to
                                ' enabledCount without gaps.
                                db.ELVENODtbTableRecordSet("ID") = recordIndex

                                ' For type 1 the control's own database path is cleared on the
                                ' object itself, in memory as well as in the file, and an empty
                                ' DBName is stored.
                                If (controlType = 1) Then
                                    obj.DbMis_set("", "", "")

                                    dbName = ""

                                Else

                                    dbName = UCase(Trim(obj.DbMisBase_get()))
                                    devicePos = InStr(dbName, "\DEVICE\")
                                    If (devicePos > 0) Then
                                        ' Keeps the part from the marker's backslash onward and
                                        ' adds a leading dot; "C:\DATA\DEVICE\X.DB" has the marker
                                        ' at 8 and length 19, so Right takes 12 characters and
                                        ' gives ".\DEVICE\X.DB". Paths without the marker stay
                                        ' absolute, in upper case.
                                        dbName = "." & Right(dbName, Len(dbName) - devicePos + 1)
                                    End If

                                End If


                                db.ELVENODtbTableRecordSet("DBName") = dbName


                                If (controlType = 1) Then
                                    ' Type 1 controls have no device variable, so CanAdr is stored
                                    ' as 0.
                                    db.ELVENODtbTableRecordSet("CanAdr") = 0
                                Else
                                    ' CanAdr is looked up only through the first server node's
                                    ' communication object, using the control's plain base path as
                                    ' the key.
                                    db.ELVENODtbTableRecordSet("CanAdr") = MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(obj.DbMisBasePuro_get()).AskBaseCANId_Application_IDEFI
                                End If


                                ' Types 1 and 13 skip alarm ranges. For other types, a range
                                ' column is created the first time a non-empty string for it
                                ' appears.
                                Select Case controlType
                                    Case 1, 13
                                    Case Else
                                        Dim redRanges As String = ""
                                        Dim yellowRanges As String = ""
                                        Dim okRanges As String = ""
                                        ' The three strings start empty, and any kind that stays
                                        ' empty is not written, so its column keeps the blank
                                        ' record's default.
                                        obj.GetRangeValuesStrings(redRanges, yellowRanges, okRanges)
                                        If (Not (redRanges = "")) Then
                                            If (Not (db.ELVENODtbTableFieldExists("RedAlertRanges", 0))) Then
                                                ' A column added partway through the loop leaves
                                                ' earlier records with that column's default value.
                                                db.ELVENODtbTableAddField("RedAlertRanges", 10, 0)
                                            End If

                                            db.ELVENODtbTableRecordSet("RedAlertRanges") = redRanges
                                        End If

                                        If (Not (yellowRanges = "")) Then

                                            If (Not (db.ELVENODtbTableFieldExists("YellowAlertRanges", 0))) Then
                                                db.ELVENODtbTableAddField("YellowAlertRanges", 10, 0)
                                            End If

                                            db.ELVENODtbTableRecordSet("YellowAlertRanges") = yellowRanges
                                        End If

                                        If (Not (okRanges = "")) Then
                                            If (Not (db.ELVENODtbTableFieldExists("OkRanges", 0))) Then
                                                db.ELVENODtbTableAddField("OkRanges", 10, 0)
                                            End If

                                            db.ELVENODtbTableRecordSet("OkRanges") = okRanges
                                        End If
                                End Select

                                Select Case controlType
                                    Case 2, 4, 5, 6, 11, 13
                                        ' Only these types carry a static table index. Every other
                                        ' type gets the text "-1".
                                        db.ELVENODtbTableRecordSet("TabAdr") = obj.VarAddressAndSize.VarSource.StaticTableIndex
                                    Case Else
                                        db.ELVENODtbTableRecordSet("TabAdr") = "-1"
                                End Select


                                Select Case controlType

                                    Case 2, 4, 5, 6

                                        ' AlignToDB is stored as "-1" or "0" only for types 2, 4,
                                        ' 5 and 6. Every other type is forced to "0".
                                        db.ELVENODtbTableRecordSet("AlignToDB") = Trim(Str(CInt(obj.AlignToDB)))

                                    Case Else

                                        db.ELVENODtbTableRecordSet("AlignToDB") = Trim(Str(0))

                                End Select


                                ' Types outside this list get only ID, DBName, CanAdr, ranges,
                                ' TabAdr and AlignToDB; their other columns stay at blank-record
                                ' defaults.
                                Select Case controlType

                                    Case 1, 2, 4, 5, 6, 11, 13

                                        Select Case controlType
                                            Case 1
                                                db.ELVENODtbTableRecordSet("DBName") = ""
                                            Case 2, 4, 5, 6, 11, 13


                                                ' The variable's FactoryName is stored as the
                                                ' control name. Description and units follow from
                                                ' the control's custom text.
                                                db.ELVENODtbTableRecordSet("Name") = obj.VarAddressAndSize.VarSource.FactoryName


                                                db.ELVENODtbTableRecordSet("Desc") = obj.CustomDescription


                                                db.ELVENODtbTableRecordSet("Unit") = obj.DtbAuxiliaryText
                                                db.ELVENODtbTableRecordSet("UnitEn") = obj.UMisEn

                                                db.ELVENODtbTableRecordSet("BitSequence") = obj.BitSequence
                                                db.ELVENODtbTableRecordSet("BitIndex") = Trim(Str(obj.BitIndex))

                                                ' The six gain and offset values are formatted with
                                                ' "R" into the G1 to O3 columns.
                                                db.ELVENODtbTableRecordSet("G1") = NUM_to_STRINGA_formato(obj.CustomScaling.G1, "R")
                                                db.ELVENODtbTableRecordSet("O1") = NUM_to_STRINGA_formato(obj.CustomScaling.O1, "R")
                                                db.ELVENODtbTableRecordSet("G2") = NUM_to_STRINGA_formato(obj.CustomScaling.G2, "R")
                                                db.ELVENODtbTableRecordSet("O2") = NUM_to_STRINGA_formato(obj.CustomScaling.O2, "R")
                                                db.ELVENODtbTableRecordSet("G3") = NUM_to_STRINGA_formato(obj.CustomScaling.G3, "R")
                                                db.ELVENODtbTableRecordSet("O3") = NUM_to_STRINGA_formato(obj.CustomScaling.O3, "R")

                                                ' An empty custom format is saved as "#", so the
                                                ' file never holds an empty format for these types.
                                                If (obj.CustomFormat <> "") Then
                                                    db.ELVENODtbTableRecordSet("Format") = obj.CustomFormat
                                                Else
                                                    db.ELVENODtbTableRecordSet("Format") = "#"
                                                End If

                                                db.ELVENODtbTableRecordSet("CustomSliderManagement") = Trim(Str(CInt(obj.CustomSliderManagement)))
                                                db.ELVENODtbTableRecordSet("SliderEnabled") = Trim(Str(CInt(obj.SliderEnabled)))
                                                db.ELVENODtbTableRecordSet("SliderManualDisabling") = Trim(Str(CInt(obj.SliderNonAutomaticDisabling)))
                                                db.ELVENODtbTableRecordSet("SliderMaximumPercentageChange") = Trim(Str(obj.SliderMaximumPercentageChange))
                                                db.ELVENODtbTableRecordSet("SliderChangeImmediatelyApplied") = Trim(Str(CInt(obj.SliderChangeInstantlyApplied)))

                                                ' The meaning of LimMax, LimMin, Led and LedSize
                                                ' depends on the control kind, which is taken from
                                                ' obj.tipo, the same value as controlType.
                                                Select Case obj.tipo
                                                    Case CtrlTypeEnum.CTRL_TIPO_GAUGE
                                                        db.ELVENODtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(obj.Custom_TEXTCONTROL_LimMaximum_ING_scaled, "R")
                                                        db.ELVENODtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(obj.Custom_TEXTCONTROL_LimMinimum_ING_scaled, "R")
                                                        db.ELVENODtbTableRecordSet("Led") = 0
                                                        db.ELVENODtbTableRecordSet("LedSize") = Trim(Str(obj.LedOrGaugeOrCustomControlSize))
                                                        ' The gauge's settings are serialized into one text
                                                        ' value and stored in the Gauge column, type code
                                                        ' 10.
                                                        db.ELVENODtbTableRecordSet("Gauge") = SerializeGaugeSettings(obj)


                                                        ' With ExtendedGaugeEnabled off, these three columns
                                                        ' keep the blank-record defaults.
                                                        If (ExtendedGaugeEnabled) Then
                                                            db.ELVENODtbTableRecordSet("GaugeAllowUserChange") = Trim(Str(CInt(obj.Gauge_AllowUserChange)))
                                                            db.ELVENODtbTableRecordSet("GaugeType") = Trim(Str(CInt(obj.GaugeType)))
                                                            db.ELVENODtbTableRecordSet("GaugeOrientation") = Trim(Str(CInt(obj.GaugeOrientation)))
                                                        End If
                                                        ' GaugeDivider, GaugeDelay and GaugeMajor are never
                                                        ' created here. They are written only when the file
                                                        ' already has those columns.
                                                        If (db.ELVENODtbTableFieldExists("GaugeDivider", 0)) Then
                                                            db.ELVENODtbTableRecordSet("GaugeDivider") = Trim(Str(obj.GaugeRequestedDivider))
                                                        End If
                                                        If (db.ELVENODtbTableFieldExists("GaugeDelay", 0)) Then
                                                            db.ELVENODtbTableRecordSet("GaugeDelay") = NUM_to_STRINGA_formato(obj.GaugeDelay, "R")
                                                        End If
                                                        If (db.ELVENODtbTableFieldExists("GaugeMajor", 0)) Then
                                                            db.ELVENODtbTableRecordSet("GaugeMajor") = NUM_to_STRINGA_formato(obj.GaugeMajor, "R")
                                                        End If


                                                    Case CtrlTypeEnum.CTRL_TIPO_POT
                                                        ' Pot limits are unscaled values, converted with
                                                        ' CDec before formatting. Led holds the slider ID
                                                        ' and LedSize is forced to 0.
                                                        db.ELVENODtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(CDec(obj.PotLimMaxCustom_NOT_scaled), "R")
                                                        db.ELVENODtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(CDec(obj.PotLimMinCustom_NOT_scaled), "R")
                                                        db.ELVENODtbTableRecordSet("Led") = obj.PotSliderID
                                                        db.ELVENODtbTableRecordSet("LedSize") = Trim(Str(0))
                                                    Case CtrlTypeEnum.CTRL_TIPO_LED
                                                        ' LED limits come from the LED-specific limit
                                                        ' properties, not from the text-control limits used
                                                        ' by gauges and the default case.
                                                        db.ELVENODtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(obj.LedLimMaxIng, "R")
                                                        db.ELVENODtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(obj.LedLimMinIng, "R")
                                                        db.ELVENODtbTableRecordSet("Led") = obj.LedColorID ' argomento a blocco tutti gli estremi del mapping led
                                                        db.ELVENODtbTableRecordSet("LedSize") = Trim(Str(obj.LedOrGaugeOrCustomControlSize))

                                                    Case Else
                                                        ' Other kinds use the scaled text-control limits and
                                                        ' store 0 for both Led and LedSize.
                                                        db.ELVENODtbTableRecordSet("LimMax") = NUM_to_STRINGA_formato(obj.Custom_TEXTCONTROL_LimMaximum_ING_scaled, "R")
                                                        db.ELVENODtbTableRecordSet("LimMin") = NUM_to_STRINGA_formato(obj.Custom_TEXTCONTROL_LimMinimum_ING_scaled, "R")
                                                        db.ELVENODtbTableRecordSet("Led") = 0
                                                        db.ELVENODtbTableRecordSet("LedSize") = Trim(Str(0))
                                                End Select

                                                db.ELVENODtbTableRecordSet("LowerBound") = Trim(Str(CInt(obj.LowerBound)))
                                                db.ELVENODtbTableRecordSet("UpperBound") = Trim(Str(CInt(obj.UpperBound)))


                                                ' The positive binary default is converted to
                                                ' Decimal and then formatted with "R".
                                                db.ELVENODtbTableRecordSet("Default") = NUM_to_STRINGA_formato(CDec(obj.CustomDatoDefaultInBinario_positivo), "R")
                                                db.ELVENODtbTableRecordSet("DataType") = obj.RepresentationAndControlType

                                                db.ELVENODtbTableRecordSet("SendDefaultIfDis") = obj.CustomPotSpedDefaultSeDisab
                                                db.ELVENODtbTableRecordSet("SourceVarType") = obj.DtbELFVarType


                                                db.ELVENODtbTableRecordSet("CommandEnable") = Trim(Str(CInt(obj.CommandEnabled)))
                                                db.ELVENODtbTableRecordSet("CommandValue_ON") = obj.CommandValue_ON
                                                db.ELVENODtbTableRecordSet("CommandValue_OFF") = obj.CommandValue_OFF
                                                db.ELVENODtbTableRecordSet("CommandImage_Type") = obj.CommandImage_Type
                                                db.ELVENODtbTableRecordSet("CommandShortCut") = obj.CommandShortCutIndex
                                                db.ELVENODtbTableRecordSet("CommandSize") = Trim(Str(obj.CommandSize))
                                                ' CommandHue is cast to Int32 before Str, so the hue
                                                ' is stored as a whole number.
                                                db.ELVENODtbTableRecordSet("CommandHue") = Trim(Str(CType(obj.CommandHue, Int32)))
                                                db.ELVENODtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_formato(obj.MinimumSamplingIntervalInSeconds, "R")
                                                db.ELVENODtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(obj.SamplingType, 10, ".")


                                        End Select

                                        ' From here on the columns are written for all seven
                                        ' listed types, type 1 included.
                                        db.ELVENODtbTableRecordSet("ControlType") = obj.tipo
                                        db.ELVENODtbTableRecordSet("ControlTag") = obj.OrdineScritturaPerLogStoreEChart

                                        ' Positions are saved unzoomed, while the zoom factor is
                                        ' kept once in ZoomRatio on WinCfgInfo.
                                        db.ELVENODtbTableRecordSet("ControlPosX") = obj.ControlUnzoomedXPosition
                                        db.ELVENODtbTableRecordSet("ControlPosY") = obj.ControlUnzoomedYPosition

                                        db.ELVENODtbTableRecordSet("ControlText1") = obj.CustomTitle
                                        db.ELVENODtbTableRecordSet("ControlText2") = obj.CustomAuxiliaryText


                                        db.ELVENODtbTableRecordSet("ControlBackColor") = obj.CustomValueBackcolor
                                        db.ELVENODtbTableRecordSet("ControlForeColor") = obj.CustomValueForecolor

                                        db.ELVENODtbTableRecordSet("ControlFontName") = obj.ControlFont.Name
                                        ' The font size keeps up to 3 significant decimals. The
                                        ' style flags are stored as "-1" or "0".
                                        db.ELVENODtbTableRecordSet("ControlFontSize") = NUM_to_STRINGA_decimali_significativi(obj.ControlFont.Size, 3, ".")
                                        db.ELVENODtbTableRecordSet("ControlFontBold") = Trim(Str(CInt(obj.ControlFont.Bold)))
                                        db.ELVENODtbTableRecordSet("ControlFontItalic") = Trim(Str(CInt(obj.ControlFont.Italic)))
                                        db.ELVENODtbTableRecordSet("ControlFontStrike") = Trim(Str(CInt(obj.ControlFont.Strikeout)))
                                        db.ELVENODtbTableRecordSet("ControlFontUnderline") = Trim(Str(CInt(obj.ControlFont.Underline)))


                                        ' ControlMax receives the variable's read-only address
                                        ' value, taken with the current tooltip flag.
                                        db.ELVENODtbTableRecordSet("ControlMax") = obj.VarAddressAndSize.VarSource.FullAddressProperty(DisplayState.IsTooltipShown).ReadOnlyAddressValue()


                                        ' controlStep is reset to 0 for each control. A type 1
                                        ' control, or a representation value not listed here,
                                        ' therefore writes 0. Signed representations always
                                        ' get 2.
                                        controlStep = 0
                                        Select Case controlType

                                            Case 11, 13

                                                ' Signed representations of types 11 and 13 always
                                                ' store 2, whatever their representation code.
                                                If (EvneZa.IsSigned(obj.RepresentationAndControlType)) Then
                                                    controlStep = 2
                                                Else
                                                    ' Unsigned codes map as 512 to 4, 768 to 8, 1024 to
                                                    ' 16 and 1280 to 32. Code 0, or any other code,
                                                    ' leaves 0.
                                                    Select Case obj.RepresentationAndControlType
                                                        Case 0
                                                            controlStep = 0
                                                        Case 512
                                                            controlStep = 4
                                                        Case 1280
                                                            controlStep = 32
                                                        Case 768
                                                            controlStep = 8
                                                        Case 1024
                                                            controlStep = 16
                                                    End Select
                                                End If


                                            Case 2, 4, 5, 6

                                                controlStep = 0
                                        End Select

                                        db.ELVENODtbTableRecordSet("ControlStep") = controlStep

                                        ' ControlWarning stores EsponenteBase2NByteMemDumpRiga
                                        ' formatted with up to 10 significant decimals.
                                        db.ELVENODtbTableRecordSet("ControlWarning") = NUM_to_STRINGA_decimali_significativi(obj.EsponenteBase2NByteMemDumpRiga, 10, ".")

                                        ' ControlMin and ControlAlarm both receive the same
                                        ' CustomSize value.
                                        db.ELVENODtbTableRecordSet("ControlMin") = obj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)
                                        db.ELVENODtbTableRecordSet("ControlAlarm") = obj.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown)

                                        ' ControlGaugeType stores the pot slider orientation for
                                        ' every listed type.
                                        db.ELVENODtbTableRecordSet("ControlGaugeType") = obj.PotSliderOrientation


                                        db.ELVENODtbTableRecordSet("ControlPosTxt1") = obj.CustomTitlePosition
                                        db.ELVENODtbTableRecordSet("ControlPosTxt2") = obj.CustomAuxiliaryTextPosition

                                        db.ELVENODtbTableRecordSet("ControlWidthTxt1") = NUM_to_STRINGA_decimali_significativi(obj.LarghezzaTesto1, 10, ".")
                                        db.ELVENODtbTableRecordSet("ControlWidthTxt2") = NUM_to_STRINGA_decimali_significativi(obj.LarghezzaTesto2, 10, ".")
                                        db.ELVENODtbTableRecordSet("ControlWidthTxtV") = NUM_to_STRINGA_decimali_significativi(obj.LarghezzaTestoV, 10, ".")

                                        db.ELVENODtbTableRecordSet("ControlNameForeColor") = obj.CustomTitleForeColor
                                        db.ELVENODtbTableRecordSet("ControlNameBackColor") = obj.CustomTitleBackColor

                                        ' A certificate save clears the store settings on the live
                                        ' control object, so they stay cleared in memory after the
                                        ' save, not only in the file.
                                        If (saveCertificate) Then

                                            obj.StoreToCalibration1Enable = False
                                            obj.StoreDescriptorName = ""
                                            obj.StoreMapVisibility = False

                                        End If


                                        ' The store map number is written as "1" or "0", unlike
                                        ' the other flags, which use "-1" for True.
                                        If (obj.StoreToCalibration1Enable) Then
                                            db.ELVENODtbTableRecordSet("ControlStoreMapNumber") = "1"
                                        Else
                                            db.ELVENODtbTableRecordSet("ControlStoreMapNumber") = "0"
                                        End If
                                        ' The descriptor name goes through the same
                                        ' PULISCI_STRINGA cleaning as the password text.
                                        db.ELVENODtbTableRecordSet("ControlStoreDescriptorName") = PULISCI_STRINGA(obj.StoreDescriptorName, False, False)
                                        db.ELVENODtbTableRecordSet("ControlStoreMapVisibility") = Trim(Str(CInt(obj.StoreMapVisibility)))
                                        db.ELVENODtbTableRecordSet("ControlGraphColor") = obj.GraphColor

                                        ' Each of the four graph axis flags is stored as "-1" or
                                        ' "0".
                                        db.ELVENODtbTableRecordSet("GraphRightAxisIsVisible") = Trim(Str(CInt(obj.RightAxisIsVisible)))
                                        db.ELVENODtbTableRecordSet("GraphLeftAxisIsVisible") = Trim(Str(CInt(obj.LeftAxisIsVisible)))
                                        db.ELVENODtbTableRecordSet("GraphAutomaticMinimum") = Trim(Str(CInt(obj.GraphAutomaticMinimum)))
                                        db.ELVENODtbTableRecordSet("GraphAutomaticMaximum") = Trim(Str(CInt(obj.GraphAutomaticMaximum)))


                                End Select


                            End If
                        Next

                    End If

                ' The calibration branch ensures only Offset, Size, MinimumSamplingInterval and
                ' SamplingType. Name and the grid and chart columns are written without existence
                ' checks, so they must already be in CalibrationItems.
                Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE

                    If (Not (db.ELVENODtbTableFieldExists("Offset", 0))) Then
                        db.ELVENODtbTableAddField("Offset", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("Size", 0))) Then
                        db.ELVENODtbTableAddField("Size", 4, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("MinimumSamplingInterval", 0))) Then
                        db.ELVENODtbTableAddField("MinimumSamplingInterval", 7, 0)
                    End If

                    If (Not (db.ELVENODtbTableFieldExists("SamplingType", 0))) Then
                        db.ELVENODtbTableAddField("SamplingType", 4, 0)
                    End If

                    ' The record pointer restarts at 0 and is advanced only for updatable
                    ' controls, matching the counting pass.
                    recordIndex = 0

                    If (DisplayState.ControlCache.ContainsKey(formIndex)) Then

                        For Each obj As VallaLin.CtrlWinClass In DisplayState.ControlCache(formIndex).Values

                            If (obj.CtrlAggiornabile) Then
                                recordIndex += 1

                                MdiController.MdiForm.pazienza.Value = recordIndex

                                db.ELVENODtbTableRecordsPointerOut = recordIndex

                                db.ELVENODtbTableRecordSet("Name") = obj.VarAddressAndSize.VarSource.FactoryName
                                ' Offset and size come from the variable source and are stored as
                                ' text with up to 10 significant decimals.
                                db.ELVENODtbTableRecordSet("Offset") = NUM_to_STRINGA_decimali_significativi(obj.VarAddressAndSize.VarSource.CalibrationOffset, 10, ".")
                                ' The designed size is read with the same tooltip flag used for
                                ' the address and size columns in the display branch.
                                db.ELVENODtbTableRecordSet("Size") = NUM_to_STRINGA_decimali_significativi(obj.VarAddressAndSize.VarSource.VariableDesignedSize(DisplayState.IsTooltipShown), 10, ".")

                                db.ELVENODtbTableRecordSet("MinimumSamplingInterval") = NUM_to_STRINGA_decimali_significativi(obj.MinimumSamplingIntervalInSeconds, 10, ".")
                                db.ELVENODtbTableRecordSet("SamplingType") = NUM_to_STRINGA_decimali_significativi(obj.SamplingType, 10, ".")

                                ' Grid, 3D chart and 2D chart settings are stored per variable.
                                ' The flags become "-1" or "0", and elevation and rotation use
                                ' "R".
                                db.ELVENODtbTableRecordSet("GridIsVisible") = Trim(Str(CInt(obj.GridIsVisible)))
                                db.ELVENODtbTableRecordSet("ThreeDChartIsVisible") = Trim(Str(CInt(obj.ThreeDChartIsVisible)))
                                db.ELVENODtbTableRecordSet("ThreeDChartElevation") = NUM_to_STRINGA_formato(obj.ThreeDChartElevation, "R")
                                db.ELVENODtbTableRecordSet("ThreeDChartRotation") = NUM_to_STRINGA_formato(obj.ThreeDChartRotation, "R")
                                db.ELVENODtbTableRecordSet("TwoDChartType") = Trim(Str(obj.TwoDChartType))
                                db.ELVENODtbTableRecordSet("TwoDChartSingleCurve") = Trim(Str(CInt(obj.TwoDChartSingleCurve)))


                            End If

                        Next

                    End If

                Case Else
            End Select

            ' The save is called once, after both the WinCfgInfo record and the per-control table
            ' have been written.
            db.ELVENODtbSave()

            ' The database is disposed and released before the image is stored, so the image step
            ' runs with the database closed.
            db.Dispose()
            db = Nothing

            ' The image is stored whenever one is passed, regardless of saveCertificate.
            ' SalvaImmaginiBitMap receives the same .EDB file name.
            If Not (certificateImage Is Nothing) Then

                SalvaImmaginiBitMap(certificateImage, fileName)

            End If

        End If

    End Sub
End Module
End Namespace
