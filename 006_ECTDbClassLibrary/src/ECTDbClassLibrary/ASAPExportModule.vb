' Builds an ASAP2 (A2L) file from a device database and runs two standalone consistency checks on
' devices. ExportASAP2 validates its inputs and reads the device into a DataSet. It then reshapes
' that DataSet: it keeps copies of the original names, optionally swaps in ASAP names, tags rows
' with memory segments, drops unselected calibration types, ELFVarType 3 objects and groups with
' no linked objects. It writes the result to a temporary XML file and hands that file to the
' a2lgen library. The outcome is reported through a ByRef error code and, outside slave mode,
' through message boxes. AddOriginalECTFields has to run on a table before AsapReplacement, so
' that the ECT_ columns still hold the values from before the replacement.
Imports GallaNor
Imports LandaVik

Namespace ECTDbClassLibrary
''' <summary>
''' Declares no module-level fields, so each member works only on its arguments and on the objects
''' it builds, and calls do not depend on one another's order.
''' </summary>
Public Module ASAPExportModule
    ''' <summary>
    ''' Esporta un file Asap2 a partire dallo stato corrente della finestra DWINROW della finestra che lo lancia
    ''' </summary>
    Public Sub ExportASAP2(ByVal SharedVars As IxdeLioSharedVariablesClass, ByVal source_DeviceDatabaseFullName As String, ByVal local_language As Integer,
                           ByVal local_replaceDisplayIdentifierWithAsap3Name As Boolean, ByVal local_replaceNameWithAsap3Name As Boolean,
                           ByVal local_labelCanBeAReplacementForReferenceChannel As Boolean, ByVal LABEL_SETTINGSFILE_NAME_Text As String,
                           ByVal LABEL_OUTPPUTNAME_Text As String, ByVal Local_DescriptorList As List(Of String), ByVal CHECK_A2_LogFile_Checked As Boolean, ByRef local_asap2export_errorcode As Integer)

        ' local_asap2export_errorcode is the only result. Each validation failure exits with its
        ' own enum value, and a nonzero a2lgen return value is copied in unchanged. If the user
        ' declines to overwrite an existing output file, the method exits with noerror still set.
        ' An exception in interactive mode is shown to the user but leaves the code as it was.
        Dim LocalCulture As String = ""
        Dim errore As String
        Dim code As Integer
        Dim objMemorySegmentManager As Asap2MemorySegmentManager
        Dim overlappedSegmentName As Boolean

        ' Reset first so that a run which passes every check and gets 0 back from a2lgen reports
        ' noerror.
        local_asap2export_errorcode = Asap2export_errorcode_enum.noerror

        ' The working directory matters because GetFullPath below resolves relative settings and
        ' output names against it.
        LandaVik.MessageModule.SendDebugMessage(4, "Current directory - asap2 export: " & IO.Directory.GetCurrentDirectory)


        ' Two checks are needed: the path must exist on disk, and the lookup below must also
        ' return an index of zero or more.
        If Not IO.File.Exists(source_DeviceDatabaseFullName) Then
            LandaVik.MessageModule.SendDebugMessage(4, "Device file does not exist! " & source_DeviceDatabaseFullName)
            local_asap2export_errorcode = Asap2export_errorcode_enum.unableToFindDevice
            Exit Sub
        End If


        ' Existing on disk is not enough; the device must also be known to JalvaNoObj.
        If SharedVars.JalvaNoObj.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(source_DeviceDatabaseFullName) < 0 Then
            LandaVik.MessageModule.SendDebugMessage(4, "Device not found ! " & source_DeviceDatabaseFullName)
            local_asap2export_errorcode = Asap2export_errorcode_enum.unableToFindDevice
            Exit Sub
        End If

        ' Only 0 and 1 are accepted. Later code builds column names such as VarNameL0/VarNameL1
        ' and DescL0/DescL1 from this value and passes it to a2lgen as a Byte.
        If local_language < 0 Or local_language > 1 Then
            local_asap2export_errorcode = Asap2export_errorcode_enum.invalidLanguageCode
            Exit Sub
        End If

        ' Str puts a leading space before positive numbers and Trim removes it, so language 1
        ' gives "L1" and language 0 gives "L0".
        LocalCulture = "L" & Trim(Str(local_language))

        ' This default manager is used when no settings file is named. Its SegmentsOverlapped
        ' value decides whether any MemorySegment columns are added or filled further down.
        objMemorySegmentManager = New Asap2MemorySegmentManager

        ' Controllo se esiste quanto specificato su finestra
        ' Controllo che il file di settings esista se è stato specificato anche solo un carattere
        If LABEL_SETTINGSFILE_NAME_Text <> "" Then

            ' The manager receives the settings name exactly as typed, before GetFullPath expands
            ' it and before the existence check below.
            objMemorySegmentManager = New Asap2MemorySegmentManager(LABEL_SETTINGSFILE_NAME_Text)

            Try
                ' A GetFullPath failure is only logged. The unexpanded name then goes on to
                ' File.Exists and, if it passes, to a2lgen.
                LABEL_SETTINGSFILE_NAME_Text = IO.Path.GetFullPath(LABEL_SETTINGSFILE_NAME_Text)
                LandaVik.MessageModule.SendDebugMessage(4, "Full ini file name " & LABEL_SETTINGSFILE_NAME_Text)
            Catch ex As Exception
                LandaVik.MessageModule.SendDebugMessage(4, "Unable to get full ini file name")
            End Try

            ' A missing settings file aborts with unableToFindIniFile. An empty name skips this
            ' block entirely, and the empty string is later passed to A2lgenDoA2L unchanged.
            If Not IO.File.Exists(LABEL_SETTINGSFILE_NAME_Text) Then
                LandaVik.MessageModule.SendDebugMessage(4, "Ini file not found ! " & LABEL_SETTINGSFILE_NAME_Text)
                local_asap2export_errorcode = Asap2export_errorcode_enum.unableToFindIniFile
                Exit Sub
            End If
        End If

        ' Controllo alcune caratteristiche del file di output
        If LABEL_OUTPPUTNAME_Text = "" Then
            ' An empty output name can't be resolved to a path, so it is rejected before
            ' GetFullPath is tried.
            LandaVik.MessageModule.SendDebugMessage(4, "Undefined output file name ! " & LABEL_OUTPPUTNAME_Text)
            local_asap2export_errorcode = Asap2export_errorcode_enum.emptyOutputFilename
            ' Dialogs appear only outside slave mode. In slave mode the caller learns of the
            ' failure only through the error code.
            If Not SharedVars.SlaveMode Then Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                        , SharedVars.extern_DialogIsActive _
                                        , SharedVars.ApplicationMenu _
                                        , SharedVars.CommonMenu _
                                        , LocalCulture _
                                        , MsgBoxStyle.OkOnly _
                                        , 180 _
                                        , LABEL_OUTPPUTNAME_Text)
            Exit Sub
        Else
            Try
                ' Expanding to an absolute path lets GetDirectoryName below return the real target
                ' folder, even for a bare file name.
                LABEL_OUTPPUTNAME_Text = IO.Path.GetFullPath(LABEL_OUTPPUTNAME_Text)
                LandaVik.MessageModule.SendDebugMessage(4, "Full ouput file name " & LABEL_OUTPPUTNAME_Text)
            Catch ex As Exception
                LandaVik.MessageModule.SendDebugMessage(4, "Unable to get full ouput file name")
            End Try

            ' The name is checked after expansion, so an expansion that failed and left the raw
            ' text in place is still validated here.
            If Not IsValidFileNameOrPath(LABEL_OUTPPUTNAME_Text) Then
                LandaVik.MessageModule.SendDebugMessage(4, "Invalid output file name ! " & LABEL_OUTPPUTNAME_Text)
                local_asap2export_errorcode = Asap2export_errorcode_enum.invalidOutputFilename
                If Not SharedVars.SlaveMode Then Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                            , SharedVars.extern_DialogIsActive _
                                            , SharedVars.ApplicationMenu _
                                            , SharedVars.CommonMenu _
                                            , LocalCulture _
                                            , MsgBoxStyle.OkOnly _
                                            , 181 _
                                            , LABEL_OUTPPUTNAME_Text)
                Exit Sub
            End If

            ' Only the folder must exist beforehand; the output file itself may be missing and is
            ' created by a2lgen.
            If Not IO.Directory.Exists(IO.Path.GetDirectoryName(LABEL_OUTPPUTNAME_Text)) Then
                LandaVik.MessageModule.SendDebugMessage(4, "Invalid output file directory ! " & IO.Path.GetDirectoryName(LABEL_OUTPPUTNAME_Text))
                local_asap2export_errorcode = Asap2export_errorcode_enum.outputFilePathDoesNotExist
                If Not SharedVars.SlaveMode Then Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                        , SharedVars.extern_DialogIsActive _
                                        , SharedVars.ApplicationMenu _
                                        , SharedVars.CommonMenu _
                                        , LocalCulture _
                                        , MsgBoxStyle.OkOnly _
                                        , 182)
                Exit Sub
            End If

        End If

        ' Inizializzazione di variabili di lavoro
        code = 255
        ' errore is preset to 255 spaces and code to 255 before both are handed to A2lgenGetError
        ' after the generation call.
        errore = Space(code)

        ' The overwrite question is asked only interactively. In slave mode an existing output
        ' file is passed to a2lgen without asking.
        If Not SharedVars.SlaveMode Then
            If IO.File.Exists(LABEL_OUTPPUTNAME_Text) Then
                ' Declining exits without setting an error code, so the caller still sees noerror.
                If Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                            , SharedVars.extern_DialogIsActive _
                                            , SharedVars.ApplicationMenu _
                                            , SharedVars.CommonMenu _
                                            , LocalCulture _
                                            , MsgBoxStyle.YesNo _
                                            , 25 _
                                            , LABEL_OUTPPUTNAME_Text) <> Microsoft.VisualBasic.MsgBoxResult.Yes Then Exit Sub
            End If
        End If


        ' Builds a unique temporary name: a random file name such as "abcd1234.xyz" becomes
        ' "abcd1234.xml" inside the system temp folder.
        Dim localDataBaseName As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.ChangeExtension(IO.Path.GetRandomFileName(), ".xml"))
        Dim localExportData As DataSet
        Dim EncryptionIsActive As Boolean
        Dim IsOldDevice As Boolean


        ' This DataSet holds the whole device while it is reshaped for export, and it is disposed
        ' once the temporary file has been written.
        localExportData = New DataSet
        ' If the read does not return True, the whole reshaping and write are skipped. No
        ' temporary file then exists, so the check after Dispose reports
        ' temporaryFileDoesNotExists. EncryptionIsActive is passed on unchanged to the write call.
        If SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, SharedVars.MyAlterParameter, localExportData, source_DeviceDatabaseFullName, EncryptionIsActive, False, IsOldDevice) = True Then

            ' The Channels table is optional; without it, the channel segment tagging and name
            ' replacement are skipped.
            If localExportData.Tables.Contains("Channels") Then

                ' Segment columns are added only when the manager reports overlapping segments,
                ' and an existing column is never added twice.
                If objMemorySegmentManager.SegmentsOverlapped Then
                    If Not localExportData.Tables("Channels").Columns.Contains("MemorySegment") Then localExportData.Tables("Channels").Columns.Add(AggiungiCampo("MemorySegment", 10, Nothing))
                    If Not localExportData.Tables("Channels").Columns.Contains("MemorySegmentOverlapping") Then localExportData.Tables("Channels").Columns.Add(AggiungiCampo("MemorySegmentOverlapping", 1, Nothing))
                End If

                ' Copies the original names into ECT_ columns before AsapReplacement overwrites
                ' them.
                AddOriginalECTFields(localExportData, "Channels", local_language)
                'Replace
                If localExportData.Tables("Channels").Columns.Contains("ASAPName") Then
                    ' Segment tagging for channels sits inside the ASAPName check, so a Channels
                    ' table without an ASAPName column gets the empty segment columns but no
                    ' segment values.
                    AsapReplacement(localExportData, "Channels", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)

                    If objMemorySegmentManager.SegmentsOverlapped Then

                        ' Rows whose Type is not 1024 are resolved only against the
                        ' CALIBRATION_VARIABLES segment type.
                        Dim variableSegmentPriorities As List(Of Asap2MemorySegmentManager.PrgTypesEnum) =
                            New List(Of Asap2MemorySegmentManager.PrgTypesEnum) From {
                                Asap2MemorySegmentManager.PrgTypesEnum.CALIBRATION_VARIABLES
                                }

                        ' Rows with Type 1024 are resolved against the seven segment types listed
                        ' here.
                        Dim variableSegmentUnknownVariables As List(Of Asap2MemorySegmentManager.PrgTypesEnum) =
                            New List(Of Asap2MemorySegmentManager.PrgTypesEnum) From {Asap2MemorySegmentManager.PrgTypesEnum.CODE,
                                                                                      Asap2MemorySegmentManager.PrgTypesEnum.DATA,
                                                                                      Asap2MemorySegmentManager.PrgTypesEnum.EXCLUDE_FROM_FLASH,
                                                                                      Asap2MemorySegmentManager.PrgTypesEnum.OFFLINE_DATA,
                                                                                      Asap2MemorySegmentManager.PrgTypesEnum.RESERVED,
                                                                                      Asap2MemorySegmentManager.PrgTypesEnum.SERAM,
                                                                                      Asap2MemorySegmentManager.PrgTypesEnum.VARIABLES}

                        ' Only exportable rows are tagged; the rest keep whatever value the added
                        ' column holds.
                        For Each dr As DataRow In localExportData.Tables("Channels").Select("Exportable = True AND Type = 1024")

                            ' The Address field is read as text and converted by ValEsa into the
                            ' unsigned value that GetSegmentName looks up.
                            Dim address As ULong = ValEsa(CType(dr("Address"), String))

                            ' The row receives the segment name and the overlapped flag exactly as
                            ' they stand after the call. The same overlappedSegmentName local is
                            ' reused for every row.
                            dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, variableSegmentUnknownVariables, overlappedSegmentName)
                            dr("MemorySegmentOverlapping") = overlappedSegmentName
                        Next

                        For Each dr As DataRow In localExportData.Tables("Channels").Select("Exportable = True AND Type <> 1024")

                            Dim address As ULong = ValEsa(CType(dr("Address"), String))

                            ' Same lookup as the Type 1024 loop, but only the
                            ' CALIBRATION_VARIABLES type is allowed.
                            dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, variableSegmentPriorities, overlappedSegmentName)
                            dr("MemorySegmentOverlapping") = overlappedSegmentName
                        Next

                    End If


                End If
            End If

            ' The check passes straight away for an empty list. IDs are uppercased before the
            ' comparison but descriptors are not, so a descriptor matches only if it is already
            ' uppercase. The deletion loop below follows the same rule.
            Dim TypeNotFound As Boolean = (Local_DescriptorList.Count = 0)
            For Each singledescriptor As String In Local_DescriptorList
                TypeNotFound = False
                For i As Integer = 0 To localExportData.Tables("CalibrationTypes").Rows.Count - 1
                    If CType(localExportData.Tables("CalibrationTypes").Rows(i)("ID"), String).ToUpper = singledescriptor Then
                        TypeNotFound = True
                        Exit For
                    End If
                Next
            Next
            ' Aborts before anything is written, so there is no temporary file to remove.
            If TypeNotFound = False Then
                local_asap2export_errorcode = Asap2export_errorcode_enum.unableToFindDescriptor
                Exit Sub
            End If

            ' The scan restarts after every deletion because AcceptChanges removes the row and
            ' shifts later indices. Example with types A, B, C and only B selected: pass one
            ' deletes A, pass two keeps B and deletes C, pass three deletes nothing and the loop
            ' ends. An empty selection list removes every type.
            Dim deleted As Boolean = False
            Do
                deleted = False
                For i As Integer = 0 To localExportData.Tables("CalibrationTypes").Rows.Count - 1


                    ' Uppercased so that Contains compares it against the uppercase descriptor
                    ' list.
                    Dim IdToDelete As String = CType(localExportData.Tables("CalibrationTypes").Rows(i)("ID"), String).ToUpper
                    ' Cancella i tipi non selezionati
                    If Not Local_DescriptorList.Contains(IdToDelete) Then

                        ' Child rows are matched on CalibrationTypeID, with single quotes doubled
                        ' for the filter expression, so O'X becomes 'O''X'. Each child table is
                        ' optional.
                        If localExportData.Tables.Contains("CalibrationLimits") Then
                            For Each childrendr As DataRow In localExportData.Tables("CalibrationLimits").Select("CalibrationTypeID = '" & Replace(IdToDelete, "'", "''") & "'")
                                ' Delete only marks the row; the AcceptChanges after the type row
                                ' is deleted removes it for good.
                                childrendr.Delete()
                            Next
                        End If

                        If localExportData.Tables.Contains("CalibrationValues") Then
                            For Each childrendr As DataRow In localExportData.Tables("CalibrationValues").Select("CalibrationTypeID = '" & Replace(IdToDelete, "'", "''") & "'")
                                childrendr.Delete()
                            Next
                        End If

                        If localExportData.Tables.Contains("CalibrationCurves") Then
                            For Each childrendr As DataRow In localExportData.Tables("CalibrationCurves").Select("CalibrationTypeID = '" & Replace(IdToDelete, "'", "''") & "'")
                                childrendr.Delete()
                            Next
                        End If

                        If localExportData.Tables.Contains("CalibrationMaps") Then
                            For Each childrendr As DataRow In localExportData.Tables("CalibrationMaps").Select("CalibrationTypeID = '" & Replace(IdToDelete, "'", "''") & "'")
                                childrendr.Delete()
                            Next
                        End If

                        If localExportData.Tables.Contains("CalibrationCuboids") Then
                            For Each childrendr As DataRow In localExportData.Tables("CalibrationCuboids").Select("CalibrationTypeID = '" & Replace(IdToDelete, "'", "''") & "'")
                                childrendr.Delete()
                            Next
                        End If

                        If localExportData.Tables.Contains("CalibrationSharedAxes") Then
                            For Each childrendr As DataRow In localExportData.Tables("CalibrationSharedAxes").Select("CalibrationTypeID = '" & Replace(IdToDelete, "'", "''") & "'")
                                childrendr.Delete()
                            Next
                        End If

                        ' The parent type row is removed last, after all its children in the six
                        ' child tables are marked.
                        localExportData.Tables("CalibrationTypes").Rows(i).Delete()
                        ' Commits the deletions in every table of the DataSet, which removes the
                        ' row from Rows before the scan restarts.
                        localExportData.AcceptChanges()
                        deleted = True
                        Exit For
                    End If
                Next
            Loop While (deleted)

            ' Calibration values, curves, maps, cuboids and shared axes are all resolved against
            ' this single segment type.
            Dim calibrationStorageVariableTypes As List(Of Asap2MemorySegmentManager.PrgTypesEnum) =
                    New List(Of Asap2MemorySegmentManager.PrgTypesEnum) From {Asap2MemorySegmentManager.PrgTypesEnum.CALIBRATION_VARIABLES}


            ' Calibration limits get original-name copies and replacement only; no segment
            ' columns.
            If localExportData.Tables.Contains("CalibrationLimits") Then
                AddOriginalECTFields(localExportData, "CalibrationLimits", local_language)
                'Replace
                AsapReplacement(localExportData, "CalibrationLimits", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)
            End If

            ' Only calibration values keep ELFVarType 3 rows; curves, maps, cuboids and shared
            ' axes drop them below.
            If localExportData.Tables.Contains("CalibrationValues") Then
                AddOriginalECTFields(localExportData, "CalibrationValues", local_language)
                'Replace
                AsapReplacement(localExportData, "CalibrationValues", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)

                If objMemorySegmentManager.SegmentsOverlapped Then

                    If Not localExportData.Tables("CalibrationValues").Columns.Contains("MemorySegment") Then localExportData.Tables("CalibrationValues").Columns.Add(AggiungiCampo("MemorySegment", 10, Nothing))
                    If Not localExportData.Tables("CalibrationValues").Columns.Contains("MemorySegmentOverlapping") Then localExportData.Tables("CalibrationValues").Columns.Add(AggiungiCampo("MemorySegmentOverlapping", 1, Nothing))


                    ' Every exportable value is tagged, whatever its type.
                    For Each dr As DataRow In localExportData.Tables("CalibrationValues").Select("Exportable = True")

                        Dim address As ULong = ValEsa(CType(dr("Address"), String))

                        dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, calibrationStorageVariableTypes, overlappedSegmentName)
                        dr("MemorySegmentOverlapping") = overlappedSegmentName

                    Next


                End If
            End If

            ' Cancellazione delle curve di tipo ECT in Asap2
            If localExportData.Tables.Contains("CalibrationCurves") Then
                ' The ELFVarType 3 rows are removed before the original names are copied.
                For Each drDel As DataRow In localExportData.Tables("CalibrationCurves").Select("ELFVarType = 3")
                    drDel.Delete()
                Next
                ' Accepting here removes the marked rows. Without this, the row loop in
                ' AddOriginalECTFields would reach Deleted rows, and reading their fields throws.
                localExportData.Tables("CalibrationCurves").AcceptChanges()
                ' AsapReplacement on this table looks up breakpoint names in
                ' CalibrationSharedAxes, whose FactoryName values still hold the original names at
                ' this point, because shared axes are processed last.
                AddOriginalECTFields(localExportData, "CalibrationCurves", local_language)

                'Replace
                AsapReplacement(localExportData, "CalibrationCurves", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)

                If objMemorySegmentManager.SegmentsOverlapped Then
                    If Not localExportData.Tables("CalibrationCurves").Columns.Contains("MemorySegment") Then localExportData.Tables("CalibrationCurves").Columns.Add(AggiungiCampo("MemorySegment", 10, Nothing))
                    If Not localExportData.Tables("CalibrationCurves").Columns.Contains("MemorySegmentOverlapping") Then localExportData.Tables("CalibrationCurves").Columns.Add(AggiungiCampo("MemorySegmentOverlapping", 1, Nothing))

                    ' Tagging runs after the deletion, so the removed ELFVarType 3 curves are
                    ' never looked up.
                    For Each dr As DataRow In localExportData.Tables("CalibrationCurves").Select("Exportable = True")

                        Dim address As ULong = ValEsa(CType(dr("Address"), String))

                        dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, calibrationStorageVariableTypes, overlappedSegmentName)
                        dr("MemorySegmentOverlapping") = overlappedSegmentName

                    Next

                End If
            End If

            ' Cancellazione delle mappe di tipo ECT in Asap2

            If localExportData.Tables.Contains("CalibrationMaps") Then
                ' Same sequence as for curves: delete ELFVarType 3 rows, commit, copy originals,
                ' replace names, then tag segments.
                For Each drDel As DataRow In localExportData.Tables("CalibrationMaps").Select("ELFVarType = 3")
                    drDel.Delete()
                Next
                ' Must precede AddOriginalECTFields for the same Deleted-row reason as for curves.
                localExportData.Tables("CalibrationMaps").AcceptChanges()
                AddOriginalECTFields(localExportData, "CalibrationMaps", local_language)
                'Replace
                AsapReplacement(localExportData, "CalibrationMaps", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)


                ' Maps use the same CALIBRATION_VARIABLES-only lookup as the other calibration
                ' tables.
                If objMemorySegmentManager.SegmentsOverlapped Then
                    If Not localExportData.Tables("CalibrationMaps").Columns.Contains("MemorySegment") Then localExportData.Tables("CalibrationMaps").Columns.Add(AggiungiCampo("MemorySegment", 10, Nothing))
                    If Not localExportData.Tables("CalibrationMaps").Columns.Contains("MemorySegmentOverlapping") Then localExportData.Tables("CalibrationMaps").Columns.Add(AggiungiCampo("MemorySegmentOverlapping", 1, Nothing))

                    For Each dr As DataRow In localExportData.Tables("CalibrationMaps").Select("Exportable = True")

                        Dim address As ULong = ValEsa(CType(dr("Address"), String))

                        dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, calibrationStorageVariableTypes, overlappedSegmentName)
                        dr("MemorySegmentOverlapping") = overlappedSegmentName
                    Next
                End If
            End If

            ' Cancellazione dei cuboidi di tipo ECT in Asap2
            If localExportData.Tables.Contains("CalibrationCuboids") Then
                ' Cuboids follow the same sequence as curves and maps.
                For Each drDel As DataRow In localExportData.Tables("CalibrationCuboids").Select("ELFVarType = 3")
                    drDel.Delete()
                Next
                ' Commits the deletions so the row loops that follow see only live rows.
                localExportData.Tables("CalibrationCuboids").AcceptChanges()
                AddOriginalECTFields(localExportData, "CalibrationCuboids", local_language)
                'Replace
                AsapReplacement(localExportData, "CalibrationCuboids", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)

                ' Segment tagging for cuboids, as for the other calibration tables.
                If objMemorySegmentManager.SegmentsOverlapped Then
                    If Not localExportData.Tables("CalibrationCuboids").Columns.Contains("MemorySegment") Then localExportData.Tables("CalibrationCuboids").Columns.Add(AggiungiCampo("MemorySegment", 10, Nothing))
                    If Not localExportData.Tables("CalibrationCuboids").Columns.Contains("MemorySegmentOverlapping") Then localExportData.Tables("CalibrationCuboids").Columns.Add(AggiungiCampo("MemorySegmentOverlapping", 1, Nothing))

                    For Each dr As DataRow In localExportData.Tables("CalibrationCuboids").Select("Exportable = True")

                        Dim address As ULong = ValEsa(CType(dr("Address"), String))

                        dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, calibrationStorageVariableTypes, overlappedSegmentName)
                        dr("MemorySegmentOverlapping") = overlappedSegmentName
                    Next
                End If
            End If

            ' Cancellazione degli assi condivisi di tipo ECT in Asap2
            If localExportData.Tables.Contains("CalibrationSharedAxes") Then
                ' Shared axes come last. Their own AsapReplacement call overwrites FactoryName
                ' with ASAPName, and doing that earlier would stop the breakpoint lookups for
                ' curves, maps and cuboids from matching the original axis names.
                For Each drDel As DataRow In localExportData.Tables("CalibrationSharedAxes").Select("ELFVarType = 3")
                    drDel.Delete()
                Next
                ' Commits the removal of ELFVarType 3 axes before their names are copied and
                ' replaced.
                localExportData.Tables("CalibrationSharedAxes").AcceptChanges()
                AddOriginalECTFields(localExportData, "CalibrationSharedAxes", local_language)
                'Replace
                AsapReplacement(localExportData, "CalibrationSharedAxes", local_language, local_replaceDisplayIdentifierWithAsap3Name, local_replaceNameWithAsap3Name)

                ' Shared axes receive segment columns under the same overlap condition as the
                ' other tables.
                If objMemorySegmentManager.SegmentsOverlapped Then
                    If Not localExportData.Tables("CalibrationSharedAxes").Columns.Contains("MemorySegment") Then localExportData.Tables("CalibrationSharedAxes").Columns.Add(AggiungiCampo("MemorySegment", 10, Nothing))
                    If Not localExportData.Tables("CalibrationSharedAxes").Columns.Contains("MemorySegmentOverlapping") Then localExportData.Tables("CalibrationSharedAxes").Columns.Add(AggiungiCampo("MemorySegmentOverlapping", 1, Nothing))

                    For Each dr As DataRow In localExportData.Tables("CalibrationSharedAxes").Select("Exportable = True")

                        Dim address As ULong = ValEsa(CType(dr("Address"), String))

                        dr("MemorySegment") = objMemorySegmentManager.GetSegmentName(address, calibrationStorageVariableTypes, overlappedSegmentName)
                        dr("MemorySegmentOverlapping") = overlappedSegmentName
                    Next

                End If
            End If

            ' Cancellazione dei gruppi dedicati senza variabili, poichè non significativi per l'Asap2

            Dim CorrectRootGroupTable As DataTable = New DataTable
            ' Groups is copied and then emptied, and only the groups that pass the check are
            ' re-added from the copy. Unlike the other tables, Groups is accessed without a
            ' Contains check.
            CorrectRootGroupTable = localExportData.Tables("Groups").Copy
            CopyTables(localExportData.Tables("Groups"), CorrectRootGroupTable, "")
            ' Clear removes the rows outright rather than marking them Deleted, so there is
            ' nothing to commit before re-adding.
            localExportData.Tables("Groups").Rows.Clear()

            ' Select with no filter returns every copied row as an array, which can be walked
            ' while Groups is being refilled.
            Dim rowsToDeleteArray As DataRow() = CorrectRootGroupTable.Select()

            For rowsIndex As Integer = 0 To rowsToDeleteArray.Length - 1

                Dim rowsToDeleteDr As DataRow = rowsToDeleteArray(rowsIndex)
                Dim currentGroupID As String = CType(rowsToDeleteDr("ID"), String)

                ' A group is kept only when EsistonoOggettiCollegatiAQuestoGruppoRadice returns
                ' True for its ID against the already-trimmed DataSet. That is why this runs after
                ' the calibration deletions.
                If EsistonoOggettiCollegatiAQuestoGruppoRadice(localExportData, currentGroupID) Then
                    ' Values are copied column by column, by name, from the copy into a new row of
                    ' the emptied table. The copy has the same columns because it came from Copy.
                    Dim newDataRow As DataRow = localExportData.Tables("Groups").Rows.Add()
                    For Each col As DataColumn In localExportData.Tables("Groups").Columns
                        newDataRow(col.ColumnName) = rowsToDeleteDr(col.ColumnName)
                    Next
                End If
            Next

            ' The segment table is added only when segments overlap, matching the condition under
            ' which the MemorySegment columns were filled.
            If objMemorySegmentManager.SegmentsOverlapped Then

                Dim objSegmentFromMemorySegmentManager As New DataTable
                objSegmentFromMemorySegmentManager = objMemorySegmentManager.GetSegmentTable()
                localExportData.Tables.Add(objSegmentFromMemorySegmentManager)

            End If
            ' Commits the rebuilt groups and any remaining pending changes before the DataSet is
            ' serialized.
            localExportData.AcceptChanges()

            ' The reshaped DataSet is written to the temporary XML file, using the encryption
            ' setting reported by the read.
            SharedVars.JalvaNoObj.MyWrite_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, localExportData, LorneNex.DatabaseTypeEnum.Database_sorgente, localDataBaseName, EncryptionIsActive)

        End If
        localExportData.Dispose()

        ' Catches both a failed read and a write that produced no file.
        If Not (IO.File.Exists(localDataBaseName)) Then
            LandaVik.MessageModule.SendDebugMessage(4, "Temporary file does not exist! " & source_DeviceDatabaseFullName)
            local_asap2export_errorcode = Asap2export_errorcode_enum.temporaryFileDoesNotExists
            Exit Sub
        End If

        Try

            Dim a2l_retvalue As Integer
            ' The a2lgen library does the actual A2L generation from the settings file and the
            ' temporary database.
            Dim a2lgenObj As lib_a2lgen_DN.Lib_a2lgen_DN = New lib_a2lgen_DN.Lib_a2lgen_DN()

            ' Passes the settings name (possibly empty), the temporary database, the output path,
            ' the log flag as a 0/1 byte and the language as a byte. The last argument is passed
            ' through unchanged.
            a2l_retvalue = a2lgenObj.A2lgenDoA2L(
                LABEL_SETTINGSFILE_NAME_Text,
                localDataBaseName,
                LABEL_OUTPPUTNAME_Text,
                CType(BoolToInt01(CHECK_A2_LogFile_Checked), Byte),
                CType(local_language, Byte),
                local_labelCanBeAReplacementForReferenceChannel)

            ' Fetches the message text for the return value. PULISCI_STRINGA then processes it
            ' before it is shown.
            a2lgenObj.A2lgenGetError(a2l_retvalue, errore, code)

            errore = PULISCI_STRINGA(errore, False, False)

            ' Any nonzero return value becomes the caller's error code directly. The enum value
            ' dllerror_see_logfile is the same 9 that gets special handling here.
            If a2l_retvalue <> 0 Then

                local_asap2export_errorcode = a2l_retvalue


                ' The settings file specifies that required Check and Subsets files
                ' were not loaded because of errors reading.

                ' These checks are devolved to a2lgen DLL, actually we cannot check for errors before the
                ' calling of a2lgen.
                If a2l_retvalue = 9 Then
                    ' In slave mode, error 9 only sets the code, with no dialogs.
                    If Not SharedVars.SlaveMode Then
                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                                    , SharedVars.extern_DialogIsActive _
                                                    , SharedVars.ApplicationMenu _
                                                    , SharedVars.CommonMenu _
                                                    , LocalCulture _
                                                    , MsgBoxStyle.OkOnly _
                                                    , 76 _
                                                    , Nothing)
                        If CHECK_A2_LogFile_Checked Then
                            If Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                                        , SharedVars.extern_DialogIsActive _
                                                        , SharedVars.ApplicationMenu _
                                                        , SharedVars.CommonMenu _
                                                        , LocalCulture _
                                                        , MsgBoxStyle.YesNo _
                                                        , 79 _
                                                        , Nothing) = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                                ' Derives the log path from the uppercased output path. For
                                ' example, "C:\Out\Engine.a2l" becomes "C:\OUT\ENGINE_error.log".
                                ' A name without ".A2L" is left unchanged, so the output path
                                ' itself would be opened.
                                ShowTextfileInDefaultApplicationOrECTRTFEditor(Replace(LABEL_OUTPPUTNAME_Text.ToUpper(), ".A2L", "_error.log", , -1), False)
                            End If
                        End If
                    End If
                ElseIf Not SharedVars.SlaveMode Then
                    ' Any other nonzero return is shown with the text from A2lgenGetError and a
                    ' title looked up through VoceDiDatabaseMenu.
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                                    , SharedVars.extern_DialogIsActive _
                                                    , errore _
                                                    , MsgBoxStyle.Critical _
                                                    , VoceDiDatabaseMenu(SharedVars, "frmASAP2", "MSGTITLE_A2L_RESULT", Nothing))

                End If
            Else

                ' Info l'operazione termina correttamente
                If Not SharedVars.SlaveMode Then
                    ' A zero return counts as success and is confirmed only interactively.
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm _
                                                , SharedVars.extern_DialogIsActive _
                                                , SharedVars.ApplicationMenu _
                                                , SharedVars.CommonMenu _
                                                , LocalCulture _
                                                , MsgBoxStyle.OkOnly _
                                                , 73 _
                                                , LABEL_OUTPPUTNAME_Text)
                End If
            End If

        Catch e As Exception
            ' Interactive runs show the exception text and leave the error code as it was. Slave
            ' runs get unepectedError instead.
            If Not SharedVars.SlaveMode Then
                MsgBox("The function a2lgenDoA2L terminated unexpectedly." & vbNewLine _
                      & "Error descripition:" & vbNewLine _
                      & e.Message)
            Else
                local_asap2export_errorcode = Asap2export_errorcode_enum.unepectedError
            End If
        End Try

        ' Reached after both success and failure of the generation call, so the temporary database
        ' is removed whenever it was created. The early exits all happen before it exists.
        If IO.File.Exists(localDataBaseName) Then
            File_SafeDelete(localDataBaseName)
        End If

    End Sub


    ''' <summary>
    ''' Codes 0 and 9 share their values with a2lgen return codes, which are copied in unchanged.
    ''' Codes from 1001 up come from the module's own checks.
    ''' </summary>
    Public Enum Asap2export_errorcode_enum As Integer
        noerror = 0
        dllerror_see_logfile = 9
        unableToFindDevice = 1001
        unableToFindDescriptor = 1002
        unableToFindIniFile = 1003
        invalidOutputFilename = 1004
        outputFilePathDoesNotExist = 1005
        invalidLanguageCode = 1006
        emptyOutputFilename = 1007
        temporaryFileDoesNotExists = 1008
        duplicatedGroupNames = 1009
        invalidAsap3Names = 1010
        invalidDisplayIdentifiers = 1011
        unepectedError = 1100
    End Enum

    ''' <summary>
    ''' Compares the uppercase parts of dotted group IDs. For each part after the root, it records
    ''' the first path prefix that ends in that part. A later, different prefix ending in the same
    ''' part is a conflict when a GroupClass built for it is not Equals to the stored one. Example:
    ''' X.SUB and Y.SUB produce entries (SUB, X.SUB) and (SUB, Y.SUB) when their groups differ.
    ''' </summary>
    Public Function CheckIfSubGroupsNamesAreUnique(ByVal IN_UltimoIndicelingua As Integer, ByVal MyDeviceCurrentlyBeingModified As ECTDevice, ByRef incompatibleDuplicateSubGroupID As List(Of IncompatibleDuplicateSubGroupIDClass)) As Boolean

        ' Starts True and is set False on any conflict. The loops continue, so every conflict is
        ' collected rather than just the first.
        CheckIfSubGroupsNamesAreUnique = True

        ' The caller's list is always replaced, so entries from an earlier call never carry over.
        incompatibleDuplicateSubGroupID = New List(Of IncompatibleDuplicateSubGroupIDClass)

        ' Maps each uppercase subgroup name part to the GroupClass built for the first prefix that
        ' ended in it.
        Dim subnameVSfullname As New Dictionary(Of String, GroupClass)

        For Each CurrentRow As DataRow In MyDeviceCurrentlyBeingModified.DeviceDataSet.Tables("Groups").Rows()

            ' full group name che include tutti i nomi dei subgroup
            Dim FullGroupIDList As List(Of String) = Strings.Split(CType(CurrentRow("ID"), String), ".").ToList

            Dim subgrouppartsname As String

            ' The loop below starts at index 1, so root parts are never compared; only subgroup
            ' parts take part in the check.
            Dim RootFullGroupName As String = FullGroupIDList(0).ToUpper

            'cerca se esiste un sottogruppo all'interno del gruppo sostituibile

            For subGroupindex As Integer = 1 To FullGroupIDList.Count - 1

                ' Builds the prefix one part at a time, so ID a.b.c yields prefixes A.B for part B
                ' and A.B.C for part C.
                subgrouppartsname = FullGroupIDList(subGroupindex).ToUpper
                RootFullGroupName = RootFullGroupName & "." & subgrouppartsname

                ' Nested IDs such as A.B and A.B.C produce the same prefix A.B more than once, so
                ' a key hit can also mean the same group seen again.
                If subnameVSfullname.ContainsKey(subgrouppartsname) Then

                    ' This placeholder is overwritten by TryGetValue; only the stored object is
                    ' compared.
                    Dim val As New GroupClass

                    ' se il subgruppo con lo stesso nome è diverso dal gruppo corrente

                    If subnameVSfullname.TryGetValue(subgrouppartsname, val) AndAlso val.Id <> RootFullGroupName Then

                        ' crea una classe con lo stesso gruppo corrente (creata come il costruttore originale)

                        Dim OriginalConstructedParallelCurrentGroup As New GroupClass(IN_UltimoIndicelingua,
                                                                                      MyDeviceCurrentlyBeingModified,
                                                                                      RootFullGroupName)

                        ' se il gruppo originale della classe è diverso dal gruppo corrente

                        If Not OriginalConstructedParallelCurrentGroup.Equals(val) Then

                            ' Crea una classe errore che contiene : nome del subgruppo, altro gruppo radice, se 
                            ' - foglie esternamente referenziate corrispondono
                            ' - gruppo obsoleto tra gruppo radice salvato e gruppo radice originale

                            Dim equalReferencedVariableLists As Boolean = OriginalConstructedParallelCurrentGroup.EqualsChannelsAndCalibrations(val)
                            ' The three comparisons are computed once and stored in both entries
                            ' of the pair, so both sides report the same flags.
                            Dim equalDescendents As Boolean = OriginalConstructedParallelCurrentGroup.EqualsSubgroups(val)
                            Dim equalLabels As Boolean = OriginalConstructedParallelCurrentGroup.EqualsVarNames(val)

                            ' Any non-equal duplicate makes the whole check fail.
                            CheckIfSubGroupsNamesAreUnique = False

                            ' Each (part, full group ID) pair is recorded only once, even when
                            ' several group rows run into the same conflict.
                            If Not incompatibleDuplicateSubGroupID.Exists(Function(x) x.SubGroupNamePartUpperName = subgrouppartsname AndAlso x.FullGroupID = val.Id) Then _
                                incompatibleDuplicateSubGroupID.Add(New IncompatibleDuplicateSubGroupIDClass(subgrouppartsname, val.Id, equalReferencedVariableLists, equalDescendents, equalLabels))

                            If Not incompatibleDuplicateSubGroupID.Exists(Function(x) x.SubGroupNamePartUpperName = subgrouppartsname AndAlso x.FullGroupID = RootFullGroupName) Then _
                                incompatibleDuplicateSubGroupID.Add(New IncompatibleDuplicateSubGroupIDClass(subgrouppartsname, RootFullGroupName, equalReferencedVariableLists, equalDescendents, equalLabels))

                        End If

                    End If

                Else
                    ' The first group to use a part name becomes the reference that all later
                    ' prefixes with that part are compared against.
                    Dim FirstGroupWithThisSubname As New GroupClass(IN_UltimoIndicelingua,
                                              MyDeviceCurrentlyBeingModified,
                                              RootFullGroupName)
                    ' Add cannot fail here, because this branch runs only when the key is missing.
                    subnameVSfullname.Add(subgrouppartsname, FirstGroupWithThisSubname)
                End If

            Next

        Next

    End Function

    ''' <summary>
    ''' For each known source column that exists without its ECT_ counterpart, adds a string column
    ''' with a "" default and copies the source values row by row. A second call on the same table
    ''' finds the ECT_ columns present and does nothing.
    ''' </summary>
    Public Sub AddOriginalECTFields(ByVal tmpdata As DataSet, ByVal TableName As String, ByVal local_language As Integer)
        '"FactoryName" "ECT_FactoryName"
        If tmpdata.Tables(TableName).Columns.Contains("FactoryName") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_FactoryName") Then
            ' A null source value is copied as DBNull and overrides the "" default the new column
            ' gives existing rows.
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_FactoryName", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_FactoryName") = dr("FactoryName")
            Next
        End If

        '"Var_ReferenceChannel" "ECT_Var_ReferenceChannel"
        If tmpdata.Tables(TableName).Columns.Contains("Var_ReferenceChannel") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_Var_ReferenceChannel") Then
            ' Reference channel, breakpoint names and ASAP name are handled with the same pattern
            ' as FactoryName, each guarded by its own two checks.
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_Var_ReferenceChannel", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_Var_ReferenceChannel") = dr("Var_ReferenceChannel")
            Next
        End If

        '"BreakPoint1_FactoryName" "ECT_BreakPoint1_FactoryName"
        If tmpdata.Tables(TableName).Columns.Contains("BreakPoint1_FactoryName") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_BreakPoint1_FactoryName") Then
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_BreakPoint1_FactoryName", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_BreakPoint1_FactoryName") = dr("BreakPoint1_FactoryName")
            Next
        End If

        '"BreakPoint1_ReferenceChannel" "ECT_BreakPoint1_ReferenceChannel"

        If tmpdata.Tables(TableName).Columns.Contains("BreakPoint1_ReferenceChannel") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_BreakPoint1_ReferenceChannel") Then
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_BreakPoint1_ReferenceChannel", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_BreakPoint1_ReferenceChannel") = dr("BreakPoint1_ReferenceChannel")
            Next
        End If

        '        "BreakPoint2_FactoryName" "ECT_BreakPoint2_FactoryName"
        If tmpdata.Tables(TableName).Columns.Contains("BreakPoint2_FactoryName") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_BreakPoint2_FactoryName") Then
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_BreakPoint2_FactoryName", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_BreakPoint2_FactoryName") = dr("BreakPoint2_FactoryName")
            Next
        End If

        '"BreakPoint2_ReferenceChannel" "ECT_BreakPoint2_ReferenceChannel"
        If tmpdata.Tables(TableName).Columns.Contains("BreakPoint2_ReferenceChannel") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_BreakPoint2_ReferenceChannel") Then
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_BreakPoint2_ReferenceChannel", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_BreakPoint2_ReferenceChannel") = dr("BreakPoint2_ReferenceChannel")
            Next

        End If

        '        "VarNameL" & Trim(Str(local_language)) "ECT_VarName_0" "ECT_VarName_1"
        If tmpdata.Tables(TableName).Columns.Contains("VarNameL" & Trim(Str(local_language))) _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_VarName_0") Then
            ' The guard tests only the column for the chosen language, but both VarNameL0 and
            ' VarNameL1 are read. Both must therefore exist, or the row indexer throws for the
            ' missing one.
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_VarName_0", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            additionalColumn = New DataColumn("ECT_VarName_1", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                ' Both languages are copied whatever local_language is, so the two ECT_VarName
                ' columns always hold the two original names.
                dr("ECT_VarName_0") = dr("VarNameL0")
                dr("ECT_VarName_1") = dr("VarNameL1")
            Next
        End If

        '"DescL" & Trim(Str(local_language)) "ECT_Description_0" "ECT_Description_1"
        If tmpdata.Tables(TableName).Columns.Contains("DescL" & Trim(Str(local_language))) _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_Description_0") Then
            ' Descriptions follow the same rule as names: the guard checks one language, while
            ' both DescL0 and DescL1 are copied.
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_Description_0", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            additionalColumn = New DataColumn("ECT_Description_1", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_Description_0") = dr("DescL0")
                dr("ECT_Description_1") = dr("DescL1")
            Next
        End If

        '"ASAPName" "ECT_ASAPName"
        If tmpdata.Tables(TableName).Columns.Contains("ASAPName") _
            And Not tmpdata.Tables(TableName).Columns.Contains("ECT_ASAPName") Then
            ' Keeps the original ASAPName next to the names that AsapReplacement will overwrite
            ' from it.
            Dim additionalColumn As DataColumn
            additionalColumn = New DataColumn("ECT_ASAPName", System.Type.GetType("System.String"))
            additionalColumn.DefaultValue = ""
            tmpdata.Tables(TableName).Columns.Add(additionalColumn)
            For Each dr As DataRow In tmpdata.Tables(TableName).Rows
                dr("ECT_ASAPName") = dr("ASAPName")
            Next
        End If

    End Sub

    ''' <summary>
    ''' Applies two independent options; either one or both may run on the same table. Rows with an
    ''' empty ASAPName are never touched. AcceptChanges after each option commits the edits in the
    ''' whole DataSet.
    ''' </summary>
    Public Sub AsapReplacement(ByVal tmpdata As DataSet, ByVal TableName As String, ByVal local_language As Integer, ByVal local_replaceDisplayIdentifierWithAsap3Name As Boolean, ByVal local_replaceNameWithAsap3Name As Boolean)

        'Gestisce il replace di DISPLAY_IDENTIFIER con il valore di ASAP3NAME
        'Se l'opzione REPLACE_NAME_WITH_ASAP3NAME è selezionata il campo Nome Localizzato in lingua 0 e 1 viene sostituito con il valore di ASAP3NAME
        If local_replaceDisplayIdentifierWithAsap3Name Then
            ' Without an ASAPName column neither option can do anything, so each block checks for
            ' it first.
            If tmpdata.Tables(TableName).Columns.Contains("ASAPName") Then
                For Each dr As DataRow In tmpdata.Tables(TableName).Select("ASAPName <> ''")
                    ' Only the name column of the selected language changes, so with language 0
                    ' VarNameL0 takes the ASAP name and VarNameL1 keeps its text. If that column
                    ' is missing, the indexer throws an ArgumentException.
                    dr("VarNameL" & Trim(Str(local_language))) = dr("ASAPName")
                Next
                tmpdata.AcceptChanges()
            End If
        End If

        If local_replaceNameWithAsap3Name Then
            If tmpdata.Tables(TableName).Columns.Contains("ASAPName") Then

                ' The two breakpoint columns are probed once here rather than on every row.
                Dim breakPoint1_FactoryNameColumnExist As Boolean = tmpdata.Tables(TableName).Columns.Contains("BreakPoint1_FactoryName")
                Dim breakPoint2_FactoryNameColumnExist As Boolean = tmpdata.Tables(TableName).Columns.Contains("BreakPoint2_FactoryName")


                For Each dr As DataRow In tmpdata.Tables(TableName).Select("ASAPName <> ''")

                    ' FactoryName becomes the ASAP name, and the breakpoint references below are
                    ' rewritten so that they still point to the renamed axes.
                    dr("FactoryName") = dr("ASAPName")

                    If breakPoint1_FactoryNameColumnExist Then

                        Dim oldBreakPoint1_FactoryName As String = StringaNonNull(dr, "BreakPoint1_FactoryName")

                        If oldBreakPoint1_FactoryName <> "" Then

                            ' The breakpoint name is looked up among shared axes by their current
                            ' FactoryName. For example, breakpoint AX_RPM matches an axis with
                            ' FactoryName AX_RPM and ASAPName RpmAxis, and becomes RpmAxis. If
                            ' there is no match, the old name stays.
                            Dim selectedRowArray As DataRow() = tmpdata.Tables("CalibrationSharedAxes").Select("(FactoryName = '" & Replace(oldBreakPoint1_FactoryName, "'", "''") & "') AND (ASAPName <> '')")

                            ' When several axes match, the first row returned by Select supplies
                            ' the new name.
                            If selectedRowArray.Length > 0 Then dr("BreakPoint1_FactoryName") = selectedRowArray(0).Item("ASAPName")

                        End If

                    End If


                    If breakPoint2_FactoryNameColumnExist Then

                        Dim oldBreakPoint2_FactoryName As String = StringaNonNull(dr, "BreakPoint2_FactoryName")

                        If oldBreakPoint2_FactoryName <> "" Then

                            ' The second breakpoint column is resolved against the same
                            ' shared-axis table, with the same first-match rule.
                            Dim selectedRowArray As DataRow() = tmpdata.Tables("CalibrationSharedAxes").Select("(FactoryName = '" & Replace(oldBreakPoint2_FactoryName, "'", "''") & "') AND (ASAPName <> '')")

                            If selectedRowArray.Length > 0 Then dr("BreakPoint2_FactoryName") = selectedRowArray(0).Item("ASAPName")

                        End If

                    End If

                Next
                ' Commits the renamed rows across the DataSet before the next table is processed.
                tmpdata.AcceptChanges()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False at the first exportable, non-empty value in nameFieldToCheck for which
    ''' NomeErrato returns True. Otherwise it returns True, including for a device with no matching
    ''' tables or rows. Tables that lack either the checked column or Exportable are skipped.
    ''' </summary>
    Public Function CheckIfAllAsap2ExportableVariablesHaveValidNames(ByVal localDevice As ECTDevice, ByVal nameFieldToCheck As String) As Boolean

        ' Controlla che tutti i nomi per devices avanzati e check su single module
        ' siano validi. Il controllo prede un nome specifico che può essere ASAPName, oppure un VarNameLX
        ' per assegnato

        For Each tmptable As DataTable In localDevice.DeviceDataSet.Tables

            If tmptable.Columns.Contains(nameFieldToCheck) AndAlso tmptable.Columns.Contains("Exportable") Then
                ' The column name is inserted unquoted into the filter expression, so it must be a
                ' plain column name such as ASAPName or VarNameL0.
                Dim tmpdatarowarray As DataRow() = tmptable.Select("Exportable = True AND " & nameFieldToCheck & " <> ''")

                For i As Integer = 0 To tmpdatarowarray.Length - 1

                    ' StringaNonNull reads the field from the row before it is tested.
                    If NomeErrato(StringaNonNull(tmpdatarowarray(i), nameFieldToCheck)) Then

                        Return (False)

                    End If

                Next

            End If

        Next

        Return (True)

    End Function

    ''' <summary>
    ''' One entry per (uppercase subgroup part, full group ID) pair found in conflict by
    ''' CheckIfSubGroupsNamesAreUnique. The three flags come from comparing the two conflicting
    ''' groups.
    ''' </summary>
    Public Class IncompatibleDuplicateSubGroupIDClass

        ''' <summary>
        ''' The part name is stored uppercase, as the check builds it, and the full group ID is one
        ''' side of the conflict.
        ''' </summary>
        Public SubGroupNamePartUpperName As String
        Public FullGroupID As String

        ''' <summary>
        ''' True when the two groups reference the same channels and calibrations, per
        ''' EqualsChannelsAndCalibrations.
        ''' </summary>
        Public EqualReferencedVariableLists As Boolean
        ''' <summary>
        ''' Results of EqualsSubgroups and EqualsVarNames between the same two groups.
        ''' </summary>
        Public EqualDescendents As Boolean
        Public EqualLabels As Boolean

        Public Sub New(ByVal IN_subGroupNamePartUpperName As String, ByVal IN_fullGroupID As String, ByVal IN_equalReferencedVariableLists As Boolean, ByVal IN_equalDescendents As Boolean, ByVal IN_equalLabels As Boolean)

            SubGroupNamePartUpperName = IN_subGroupNamePartUpperName
            FullGroupID = IN_fullGroupID
            EqualReferencedVariableLists = IN_equalReferencedVariableLists
            EqualDescendents = IN_equalDescendents
            EqualLabels = IN_equalLabels

        End Sub


    End Class

End Module
End Namespace
