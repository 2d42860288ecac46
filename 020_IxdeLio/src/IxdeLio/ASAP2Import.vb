' Imports an A2L description into the active device's data set. Import parses the file and hands
' back its groups and its measurement, characteristic and axis-points nodes. ImportA2lToDatabase
' validates each node, then passes it to one of the Import_* writers, which fill a FieldToAdd row
' for Channels, CalibrationValues, CalibrationCurves, CalibrationMaps or CalibrationSharedAxes.
' Values come from the A2L node unless the node's TELLARO IF_DATA block overrides them through the
' getter and *SharedOr helpers. Groups are written first so VariableGroups can turn membership
' into dotted group IDs. Reset_Tracking_Lists must run before the writers, whose duplicate checks
' read its lists.
Imports DeviceCalibration
Imports DeviceContext
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik.LorneNex
Imports bravelia.ASAP2
Imports bravelia.ASAP2.Formulas
Imports bravelia.ASAP2.Helpers
Imports bravelia.Helpers

Namespace IxdeLio
Partial Public Module ASAP2Import

    '######################
    '# ASAP Import Module #
    '######################

    Dim SilenceTruncated As Boolean = False

    ''' <summary>
    ''' Snapshots of the FactoryName values stored before an import. Channels are listed across all
    ''' calibration types, and the four calibration lists only for the active calibration type.
    ''' Reset_Tracking_Lists fills them, and the Import_* writers refuse any FactoryName found here.
    ''' Nothing adds to them while rows are inserted, so they only describe rows that existed when
    ''' the import started, not rows written earlier in the same import.
    ''' </summary>
    Dim FactoryNameOfChannels As New List(Of String)
    Dim FactoryNameOfCalibrationValues As New List(Of String)
    Dim FactoryNameOfCalibrationCurves As New List(Of String)
    Dim FactoryNameOfCalibrationSharedAxes As New List(Of String)
    Dim FactoryNameOfCalibrationMaps As New List(Of String)

    ''' <summary>
    ''' Parses the A2L file and collects nodes into one list: measurements when MeasurementFlag is
    ''' set, then characteristics and then axis points when CharacteristicFlag is set, in that
    ''' order. Every group goes into grouplist, which is appended to and not cleared, so callers
    ''' pass a fresh list. A failed parse returns the empty list. An exception is logged and the
    ''' list collected up to that point is still returned.
    ''' </summary>
    Function Import(ByVal a2lfileName As String, ByVal MeasurementFlag As Boolean, ByVal CharacteristicFlag As Boolean, ByRef grouplist As List(Of bravelia.ASAP2.A2LGROUP)) As System.Collections.IEnumerable


        Dim a2ldatevar As New List(Of Object)

        Try

            Using a2lparser As New bravelia.ASAP2.A2LParser
                AddHandler a2lparser.ParserMessage, AddressOf AppVarParserMsg
                AddHandler a2lparser.ProgressChanged, AddressOf ProgressHand
                Dim success = a2lparser.parse(a2lfileName, False, Nothing, False)
                If Not success Then
                    Return a2ldatevar
                End If

                System.Console.ForegroundColor = System.ConsoleColor.Cyan

                Dim a2lmodpar = a2lparser.Project.getNode(Of A2LMODULE)(False).getNode(Of A2LMOD_PAR)(False)

                If a2lmodpar IsNot Nothing Then
                    If a2lmodpar.SystemConstants.Count > 0 Then
                        Dim aenum = a2lmodpar.SystemConstants.GetEnumerator
                        Dim a2lfrm As bravelia.ASAP2.Formulas.A2LFormula
                        Do While (aenum.MoveNext)
                            a2lfrm = Nothing
                            a2lparser.Project.FormulaDict.TryGetValue(aenum.Current.Key, a2lfrm)
                        Loop

                    End If
                End If

                ' Every group in the project is passed back, root or not.
                ' GroupStructuresToDatatbaseFormat picks the roots from this list, and
                ' BelongsTogroup searches it by name when deciding membership.
                For Each group In a2lparser.Project.enumChildNodes(Of A2LGROUP)()
                    grouplist.Add(group)
                Next

                If MeasurementFlag Then
                    For Each meas In a2lparser.Project.enumChildNodes(Of A2LMEASUREMENT)()
                        a2ldatevar.Add(meas)
                    Next
                End If

                If CharacteristicFlag Then
                    For Each curve In a2lparser.Project.enumChildNodes(Of A2LCHARACTERISTIC)()
                        a2ldatevar.Add(curve)
                    Next

                    For Each axispts In a2lparser.Project.enumChildNodes(Of A2LAXIS_PTS)()
                        a2ldatevar.Add(axispts)
                    Next
                End If


            End Using


        Catch ex As Exception
            CommonModuleAC.SuperDebugPrintError(ex.Message)
        Finally

        End Try

        Return a2ldatevar

    End Function

    Private Sub ProgressHand(ByVal sender As Object, ByVal args As bravelia.ASAP2.A2LParserProgressEventArgs)

    End Sub

    Private Sub AppVarParserMsg(ByVal sender As Object, ByVal args As bravelia.Helpers.ParserEventArgs)

    End Sub


    ''' <summary>
    ''' Accepts IDENTICAL, and accepts RAT_FUNC only when coefficients 0 and 3 are zero; in the A2L
    ''' order a to f these are the two squared terms of (ax²+bx+c)/(dx²+ex+f), leaving a
    ''' linear-over-linear form. Each rejection appends its own reason to errors, so a caller that
    ''' adds a message of its own records two lines per rejected method. Example: coefficients
    ''' 0,1,0,0,0,1 pass, while 0.5,1,0,0,0,1 fail.
    ''' </summary>
    Friend Function IsCompuMethodSupported(ByVal curMEth As A2LCOMPU_METHOD, ByRef errors As System.Text.StringBuilder) As Boolean

        If curMEth.ConversionType = CONVERSION_TYPE.IDENTICAL Then Return True

        If curMEth.ConversionType = CONVERSION_TYPE.RAT_FUNC Then
            Dim params As RationalCoeffs = curMEth.Coeffs
            If (params.Coeffs(0) = 0 And params.Coeffs(3) = 0) Then
                Return True
            Else
                errors.AppendLine("")
                errors.AppendLine(String.Format("Unable to import the COMPU_METHOD variable {0} because the coefficients 0 or 3 or both and not 0", curMEth.Name))
            End If
        Else
            errors.AppendLine("")
            errors.AppendLine(String.Format("Unable to import the COMPU_METHOD variable {0} because its type is neither IDENTICAL nor RAT_FUNC", curMEth.Name))

        End If
        Return False
    End Function

    ''' <summary>
    ''' Shows a single-file open dialog filtered to *.A2L, passing the extension as A2L with the dot
    ''' stripped. Cancelling returns False and leaves A2LFileNAme untouched. Accepting writes the
    ''' chosen path into A2LFileNAme and returns True.
    ''' </summary>
    Public Function GetA2LFileNAme(ByRef A2LFileNAme As String) As Boolean
        Dim file(0) As String
        Dim filetype As String = "A2L file (*.A2L)|*.A2L"



        If DialogModule.ApriFile(Generico.SharedVars.CurrentForm, file, IxdeLioSharedFunctionsModule.Determina_titolo_filedialog(Generico.SharedVars, "OPEN_A2L_TITLE", "STANDARD_OPEN"), "", ".A2L".Replace(".", ""), "", filetype, False) = False Then

            '####################################################
            '# L'UTENTE HA CLIKKATO SU 'ANNULLA' DALLA DIALOG 'APRI' #
            '####################################################

            Return False
        Else

            '###############################################################
            '# L'UTENTE HA CLIKKATO SU 'APRI' O HA DATO VALORE 'FILE.EXT' #
            '# ED E' PRESENTE UN NOME DI FILE ACCETTABILE                  #
            '###############################################################

            A2LFileNAme = file(0)
            Return True

        End If

    End Function

    ''' <summary>
    ''' Runs a whole import into the active device. The steps are an optional ELF check, the
    ''' tracking-list snapshot, parsing, group conversion, a measurement pass, a characteristic and
    ''' axis pass with a shared progress count, and a refresh sequence. Errors collects both
    ''' progress lines and rejection messages, and NRecsImported is incremented by the writers.
    ''' SilentTruncate is only forwarded to TryNavigateElf. The monotony prompt uses the module's
    ''' own SilenceTruncated flag instead.
    ''' </summary>
    Friend Sub ImportA2lToDatabase(ByRef Errors As System.Text.StringBuilder, ByVal A2LFileNAme As String, ByVal MeasurementFlag As Boolean, ByVal CharacteristicFlag As Boolean, ByVal SilentTruncate As Boolean, ByRef NRecsImported As CalibrationImporter.ImportCounter)

        Dim IsLoaded As Boolean = False
        ' On an ELF-oriented device the active ELF is validated first. If it is not loaded, the
        ' method returns before anything is read from the A2L file or written to the device.
        If ActiveDevice.CurrentDevice.ElfOriented Then
            ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", IsLoaded)
            If Not IsLoaded Then
                Exit Sub
            End If
        End If

        ' This must run while NomeDesAttivo still names the target calibration type. The
        ' calibration lists are filtered by that name, and the name is cleared at the end of this
        ' method.
        Reset_Tracking_Lists()

        ' The selected row of the types navigator is saved here and written back after the refresh
        ' calls at the end.
        Dim iSelectedPosition As Integer = DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position

        Dim FactoryNamesOfSharedAxes As New List(Of String)

        Dim grouplist As New List(Of A2LGROUP)

        ' Import is always asked for both node kinds, whatever the two flags say, and the flags
        ' filter the nodes below. This keeps measurements available to the last pass, which
        ' imports referenced channels even when MeasurementFlag is False.
        Dim impthings As System.Collections.IEnumerable = Import(A2LFileNAme, True, True, grouplist)

        Dim VariableGroups As New Dictionary(Of String, String)

        ' Group rows are inserted and VariableGroups is filled before any variable is written.
        ' Each writer turns group membership into a GroupID string through that dictionary, so it
        ' must be complete first.
        GroupStructuresToDatatbaseFormat(grouplist, VariableGroups, Errors)

        ' totcount counts only the nodes the enabled passes will visit, so the bar approaches 100
        ' at the end of the last counted pass. Measurements imported by the final reference pass
        ' are not counted.
        Dim totcount As Integer = 0

        If MeasurementFlag Then
            For Each obj In impthings
                Dim iParameters As New A2LECTPArameters()
                If TypeOf obj Is A2LMEASUREMENT Then
                    totcount += 1
                End If
            Next

        End If

        If CharacteristicFlag Then
            For Each obj In impthings
                Dim iParameters As New A2LECTPArameters()

                If TypeOf obj Is A2LCHARACTERISTIC Or TypeOf obj Is A2LAXIS_PTS Then
                    totcount += 1
                End If
            Next

        End If

        ' cent is the number of items per percent of progress. Example: 250 items give cent = 2.5,
        ' so the 5th item shows CInt(5 / 2.5) = 2 and the 250th shows 100. With no items cent is
        ' 0, but no division happens, because scount is only increased inside a matching node.
        Dim cent As Double = CDbl(totcount) / CDbl(100)
        Dim scount As Integer = 0
        Dim newprogres As Integer

        If MeasurementFlag Then

            ' First pass: each measurement becomes a Channels row. It runs before the
            ' characteristics, so when MeasurementFlag is set every referenced channel is handled
            ' here and the final reference pass is not needed.
            For Each obj In impthings
                Dim iParameters As New A2LECTPArameters()
                If TypeOf obj Is A2LMEASUREMENT Then

                    scount += 1
                    newprogres = CInt(scount / cent)
                    If newprogres > 100 Then newprogres = 100
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = newprogres
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.Info.Refresh()

                    Dim a2lmeas As A2LMEASUREMENT = CType(obj, A2LMEASUREMENT)
                    ' A node with no children, or with no TELLARO block, keeps an empty
                    ' A2LECTPArameters, so every getter and *SharedOr helper falls back to the A2L
                    ' value or its built-in default.
                    If a2lmeas.Childs IsNot Nothing Then
                        For Each child As A2LNODE In a2lmeas.Childs
                            If TypeOf child Is A2LIF_DATA Then
                                Dim a2lifdata As A2LIF_DATA = CType(child, A2LIF_DATA)
                                ' Only an IF_DATA named TELLARO is read, and other IF_DATA blocks
                                ' are ignored. Its values override A2L fields, and a valid block
                                ' replaces the FactoryName with ECT_ID.
                                If a2lifdata.Name = "TELLARO" Then
                                    iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                                End If
                            End If
                        Next
                    End If

                    ' FactoryName is the ECT_ID when a valid TELLARO block was read, else the A2L
                    ' name. The ELF lookup and the stored row both use this name.
                    Dim FactoryName As String = GetName_Of_ASAPCHANNEL(a2lmeas, iParameters)

                    ' A False from TryNavigateElf skips the node with no message written here. The
                    ' last argument differs by kind: 8 for channels and VALUE, 256 for ASCII, and
                    ' 2 for arrays and axis points.
                    If CalibrationImporter.TryNavigateElf(FactoryName, SilentTruncate, True, 8) = False Then Continue For

                    Import_Measurement(a2lmeas, iParameters, grouplist, VariableGroups, NRecsImported, Errors)

                End If
            Next


        End If

        ' Second pass: characteristics and AXIS_PTS nodes in the order Import returned them, so
        ' all characteristics come before all axis points. A characteristic is first checked by
        ' type in the Select below, then by index mode and conversion. Any rejection appends a
        ' message and continues with the next node without writing anything.
        If CharacteristicFlag Then

            For Each obj In impthings
                Dim iParameters As New A2LECTPArameters()
                If TypeOf obj Is A2LCHARACTERISTIC Then

                    scount += 1
                    newprogres = CInt(scount / cent)
                    If newprogres > 100 Then newprogres = 100
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = newprogres
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.Info.Refresh()


                    Dim a2lchr As A2LCHARACTERISTIC = CType(obj, A2LCHARACTERISTIC)
                    If a2lchr.Childs IsNot Nothing Then
                        For Each child As A2LNODE In a2lchr.Childs
                            If TypeOf child Is A2LIF_DATA Then
                                Dim a2lifdata As A2LIF_DATA = CType(child, A2LIF_DATA)
                                If a2lifdata.Name = "TELLARO" Then
                                    iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                                End If
                            End If
                        Next
                    End If

                    Dim FactoryName As String = GetName_Of_ASAPValue(a2lchr, iParameters)

                    ' Per-type checks. ASCII must be 1 to 256 bytes and VALUE 1 to 8 bytes by
                    ' getSize. CURVE, MAP and CUBOID need their function-values layout entry to be
                    ' UBYTE, UWORD, SBYTE or SWORD. Any other characteristic type is rejected with
                    ' a message.
                    Select Case a2lchr.CharType

                        Case CHAR_TYPE.ASCII

                            If CalibrationImporter.TryNavigateElf(FactoryName, SilentTruncate, True, 256) = False Then Continue For

                            If a2lchr.getSize < 1 Or a2lchr.getSize > 256 Then
                                Errors.AppendLine("")
                                Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because the size of ASCII elements must be between 1 and 256 bytes", a2lchr.CharType, a2lchr.Name))
                                Continue For
                            End If

                        Case CHAR_TYPE.VALUE

                            If CalibrationImporter.TryNavigateElf(FactoryName, SilentTruncate, True, 8) = False Then Continue For

                            If a2lchr.getSize < 1 Or a2lchr.getSize > 8 Then
                                Errors.AppendLine("")
                                Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because the size of VALUE elements must be between 1 and 8 bytes", a2lchr.CharType, a2lchr.Name))
                                Continue For
                            End If

                        Case CHAR_TYPE.CURVE, CHAR_TYPE.MAP, CHAR_TYPE.CUBOID

                            If CalibrationImporter.TryNavigateElf(FactoryName, SilentTruncate, True, 2) = False Then Continue For

                            ' Only the entries of the function values themselves, marked AxisIdx
                            ' -1, are checked here, and axis layout entries are not. The first bad
                            ' entry sets Datapeaktype to False and leaves the loop, so one message
                            ' is written per characteristic.
                            Dim layouts As System.Collections.IEnumerable = CType(a2lchr, A2LRECORD_LAYOUT_REF).RefRecordLayout.LayoutEntries
                            Dim Datapeaktype As Boolean = True
                            For Each layout As Object In layouts
                                If TypeOf layout Is A2LRECORD_LAYOUT.FncValuesLayoutDesc Then
                                    Dim FncLayout = CType(layout, A2LRECORD_LAYOUT.FncValuesLayoutDesc)
                                    If FncLayout.AxisIdx = -1 Then
                                        If Not FncLayout.DataType = DATA_TYPE.UBYTE And Not FncLayout.DataType = DATA_TYPE.UWORD And Not FncLayout.DataType = DATA_TYPE.SBYTE And Not FncLayout.DataType = DATA_TYPE.SWORD Then
                                            Errors.AppendLine("")
                                            Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because the size of ARRAY elements must be 1 or 2 bytes", a2lchr.CharType, a2lchr.Name))
                                            Datapeaktype = False
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            If Datapeaktype = False Then Continue For

                        Case Else

                            Errors.AppendLine("")
                            Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because its TYPE is neither VALUE nor ASCII nor CURVE nor MAP", a2lchr.CharType, a2lchr.Name))
                            Continue For


                    End Select

                    ' A CUBOID also needs its function values stored ROW_DIR. CURVE and MAP are
                    ' not checked for index mode.
                    If a2lchr.CharType = CHAR_TYPE.CUBOID Then
                        If CType(a2lchr, A2LRECORD_LAYOUT_REF).RefRecordLayout.FncValues.IndexMode <> INDEX_MODE.ROW_DIR Then
                            Errors.AppendLine("")
                            Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because its LAYOUT is not ROW DIR", a2lchr.CharType, a2lchr.Name))
                            Continue For
                        End If

                    End If

                    ' The characteristic's own conversion must be supported. On rejection
                    ' IsCompuMethodSupported has already written a specific reason, and the
                    ' general line below follows it.
                    Dim CompuMethod As A2LCOMPU_METHOD = CType(a2lchr, A2LCONVERSION_REF).RefCompuMethod

                    If Not IsCompuMethodSupported(CompuMethod, Errors) Then
                        Errors.AppendLine("")
                        Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because its COMPU METHOD is not IDENTICAL or RAT FUNC with 4 parameters", a2lchr.CharType, a2lchr.Name))
                        Continue For
                    End If

                    ' CURVE, MAP and CUBOID all go to Import_Cuboid, which chooses curve or map by
                    ' the number of axes. ASCII goes to Import_Value and VALUE to Import_Curve.
                    ' Depending on the TELLARO VARIABLE_TYPE, either of these may write a channel
                    ' instead of a calibration value.
                    Select Case a2lchr.CharType
                        Case CHAR_TYPE.CUBOID
                            Import_Cuboid(a2lchr, iParameters, ActiveDevice.CurrentDevice.NomeDesAttivo, grouplist, VariableGroups, FactoryNamesOfSharedAxes, Errors, NRecsImported)
                        Case CHAR_TYPE.MAP
                            Import_Cuboid(a2lchr, iParameters, ActiveDevice.CurrentDevice.NomeDesAttivo, grouplist, VariableGroups, FactoryNamesOfSharedAxes, Errors, NRecsImported)
                        Case CHAR_TYPE.CURVE
                            Import_Cuboid(a2lchr, iParameters, ActiveDevice.CurrentDevice.NomeDesAttivo, grouplist, VariableGroups, FactoryNamesOfSharedAxes, Errors, NRecsImported)
                        Case CHAR_TYPE.ASCII
                            Import_Value(a2lchr, iParameters, ActiveDevice.CurrentDevice.NomeDesAttivo, grouplist, VariableGroups, Errors, NRecsImported)
                        Case CHAR_TYPE.VALUE
                            Import_Curve(a2lchr, iParameters, ActiveDevice.CurrentDevice.NomeDesAttivo, grouplist, VariableGroups, Errors, NRecsImported)
                    End Select


                ElseIf TypeOf obj Is A2LAXIS_PTS Then

                    ' AXIS_PTS nodes advance the same progress counter as characteristics, since
                    ' both were counted together in totcount.
                    scount += 1
                    newprogres = CInt(scount / cent)
                    If newprogres > 100 Then newprogres = 100
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = newprogres
                    DeviceEditorHost.EditorStartup.CurrentDescriptor.Info.Refresh()

                    Dim a2laxp As A2LAXIS_PTS = CType(obj, A2LAXIS_PTS)
                    If a2laxp.Childs IsNot Nothing Then
                        For Each child As A2LNODE In a2laxp.Childs
                            If TypeOf child Is A2LIF_DATA Then
                                Dim a2lifdata As A2LIF_DATA = CType(child, A2LIF_DATA)
                                If a2lifdata.Name = "TELLARO" Then
                                    iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                                End If
                            End If
                        Next
                    End If

                    ' FactoryName is again the ECT_ID under a valid TELLARO block. Only the axis
                    ' layout entry with AxisIdx 0 is checked, and it must be one of the four 1- or
                    ' 2-byte integer types. The first bad entry stops the loop and skips the node.
                    Dim FactoryName As String = GetName_Of_ASAPAxis(a2laxp, iParameters)
                    If CalibrationImporter.TryNavigateElf(FactoryName, SilentTruncate, True, 2) = False Then Continue For

                    Dim layouts As System.Collections.IEnumerable = CType(a2laxp, A2LRECORD_LAYOUT_REF).RefRecordLayout.LayoutEntries
                    Dim axisptstype As Boolean = True
                    For Each layout As Object In layouts
                        If TypeOf layout Is A2LRECORD_LAYOUT.AxisPtsLayoutDesc Then
                            Dim AxisLayout = CType(layout, A2LRECORD_LAYOUT.AxisPtsLayoutDesc)
                            If AxisLayout.AxisIdx = 0 Then
                                If Not AxisLayout.DataType = DATA_TYPE.UBYTE And Not AxisLayout.DataType = DATA_TYPE.UWORD And Not AxisLayout.DataType = DATA_TYPE.SBYTE And Not AxisLayout.DataType = DATA_TYPE.SWORD Then
                                    Errors.AppendLine("")
                                    Errors.AppendLine(String.Format("Unable to import the variable {0} because the size of ARRAY elements must be 1 or 2 bytes", a2laxp.Name))
                                    axisptstype = False
                                    Exit For
                                End If
                            End If
                        End If
                    Next
                    If axisptstype = False Then Continue For

                    ' Import_Shared_AXIS reads the TELLARO block from the node again, so the
                    ' iParameters filled above serve only for the name and the ELF lookup.
                    Import_Shared_AXIS(a2laxp, ActiveDevice.CurrentDevice.NomeDesAttivo, grouplist, VariableGroups, FactoryNamesOfSharedAxes, Errors, NRecsImported)

                End If
            Next

            ' Last pass, run only when measurements were not imported. A measurement is written
            ' when its A2L name was queued as a reference by an array or a shared axis. Example: a
            ' MAP whose internal axis has InputQuantity Speed queues Speed, and the measurement
            ' named Speed is then written to Channels here. Progress is not advanced by this pass.
            If MeasurementFlag = False And FactoryNamesOfSharedAxes.Count > 0 Then
                'AXIS might be in the measurement values

                For Each obj In impthings
                    Dim iParameters As New A2LECTPArameters()
                    If TypeOf obj Is A2LMEASUREMENT Then

                        Dim chanel As A2LMEASUREMENT = CType(obj, A2LMEASUREMENT)
                        If chanel.Childs IsNot Nothing Then
                            For Each child As A2LNODE In chanel.Childs
                                If TypeOf child Is A2LIF_DATA Then
                                    Dim a2lifdata As A2LIF_DATA = CType(child, A2LIF_DATA)
                                    If a2lifdata.Name = "TELLARO" Then
                                        iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                                    End If
                                End If
                            Next
                        End If

                        Dim FactoryName As String = GetName_Of_ASAPCHANNEL(chanel, iParameters)

                        If CalibrationImporter.TryNavigateElf(FactoryName, SilentTruncate, True, 8) = False Then Continue For

                        ' The comparison uses the A2L name, while the row is stored under
                        ' FactoryName, which a valid TELLARO block replaces with ECT_ID.
                        If FactoryNamesOfSharedAxes.Contains(CType(chanel, A2LNAMEDNODE).Name) Then
                            Import_Measurement(chanel, iParameters, grouplist, VariableGroups, NRecsImported, Errors)

                        End If
                    End If
                Next

            End If

        End If

        ' The bar is set to 100 explicitly, because the final reference pass is not counted and
        ' the rounded ratio can stop short.
        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = 100
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Info.Refresh()

        ' The post-import sequence below runs even when every node was skipped or rejected, since
        ' only the ELF check returns early.
        ZenbeDor.EliminoGruppiDuplicati(ActiveDevice.CurrentDevice)

        If Generico.SharedVars.SlaveMode = False Then
            CalibrationImporter.BindScalings()
        End If

        If ActiveDevice.CurrentDevice.ElfOriented Then
            DeviceEditor.Validation.CalibrationValidationUi.UpdateValidationTabIcons()
        End If

        CalibrationImporter.ResetInitFlags()

        CalibrationImporter.RefreshAllNavigators()

        CalibrationImporter.LoadTypeListsAndGroups()

        CalibrationImporter.EnableAutomaticValidation()

        ' ExchangeFillingControlsFlag returns the previous value. It is restored right after
        ' DoNothing, so the flag holds True only for that one call.
        Dim OldGrv As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)

        CalibrationImporter.DoNothing()
        CalibrationImporter.ExchangeFillingControlsFlag(OldGrv)

        ' The device is marked as changed whether or not any row was actually inserted.
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        CalibrationImporter.UpdateChangeFlagAndRefresh()

        ' The navigator selection saved at the start is restored. Then the active calibration name
        ' and category are cleared. The writers received NomeDesAttivo as CalibrationTypeID and
        ' Reset_Tracking_Lists filtered on it, so it is only read during the import.
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position = iSelectedPosition
        ActiveDevice.CurrentDevice.NomeDesAttivo = ""
        ActiveDevice.CurrentDevice.CategoriaDesAttivo = 0
        CalibrationImporter.ImpostoTrend()

        CalibrationImporter.SyncNavigatorItemsWithPrefixes()

        CalibrationImporter.SyncNavigatorItems()

        CalibrationImporter.RefreshCurrentNavigatorRows()


    End Sub


    ''' <summary>
    ''' Checks every AXIS_PTS and AXIS_DESCR child. A present conversion must pass
    ''' IsCompuMethodSupported, while a missing one is not an error and the axis goes straight to
    ''' the monotony check. Monotony must be MON_INCREASE or be accepted through CheckMonotony. All
    ''' axes are checked even after a failure, so each bad axis gets its own message, and the result
    ''' is False if any failed.
    ''' </summary>
    Private Function CheckAxesOfArray(ByRef Errors As System.Text.StringBuilder, ByVal a2lchr As A2LCHARACTERISTIC, ByVal CompuMethod As A2LCOMPU_METHOD) As Boolean
        Dim retval As Boolean = True
        If a2lchr.Childs IsNot Nothing Then
            For Each child As A2LNODE In a2lchr.Childs
                If TypeOf child Is A2LAXIS_PTS Then
                    Dim axispts As A2LAXIS_PTS = CType(child, A2LAXIS_PTS)
                    Dim axisCompuMethod As A2LCOMPU_METHOD = CType(axispts, A2LCONVERSION_REF).RefCompuMethod
                    If axisCompuMethod IsNot Nothing AndAlso Not IsCompuMethodSupported(axisCompuMethod, Errors) Then
                        Errors.AppendLine("")
                        Errors.AppendLine(String.Format("Unable to import {0} because the COMPU METHOD of its axis {1} is not IDENTICAL or RAT FUNC with 4 parameters", a2lchr.Name, axispts.Name))
                        retval = False
                    Else
                        If CheckMonotony(Errors, a2lchr.Name, axispts.Monotony, axispts.Name) = False Then
                            retval = False
                        Else
                            ' An accepted axis has its Monotony overwritten with MON_INCREASE on
                            ' the parsed node, so later reads of this node see an increasing axis.
                            axispts.Monotony = MONOTONY_TYPE.MON_INCREASE
                        End If
                    End If
                ElseIf TypeOf child Is A2LAXIS_DESCR Then
                    Dim axisdescr As A2LAXIS_DESCR = CType(child, A2LAXIS_DESCR)
                    Dim axisCompuMethod As A2LCOMPU_METHOD = axisdescr.RefCompuMethod
                    If axisCompuMethod IsNot Nothing AndAlso Not IsCompuMethodSupported(axisCompuMethod, Errors) Then
                        Errors.AppendLine("")
                        ' For an AXIS_DESCR the message names AxisPtsRef, which is the referenced
                        ' shared axis name, or Nothing for an internal axis.
                        Errors.AppendLine(String.Format("Unable to import {0} because the COMPU METHOD of its axis {1} is not IDENTICAL or RAT FUNC with 4 parameters", a2lchr.Name, axisdescr.AxisPtsRef))
                        retval = False
                    Else
                        If CheckMonotony(Errors, a2lchr.Name, axisdescr.Monotony, axisdescr.AxisPtsRef) = False Then
                            retval = False
                        Else
                            axisdescr.Monotony = MONOTONY_TYPE.MON_INCREASE
                        End If
                    End If
                End If
            Next
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Only a monotony other than MON_INCREASE is examined. Unless SilenceTruncated is already set,
    ''' message 130 asks a Yes/No question naming the axis. Yes sets SilenceTruncated, which makes
    ''' the second test pass, returns True, and suppresses the prompt for every later axis. No
    ''' leaves the axis rejected with a message, and an empty VariableName selects the shared-axis
    ''' wording. Reset_Tracking_Lists does not clear SilenceTruncated.
    ''' </summary>
    Private Function CheckMonotony(ByVal Errors As System.Text.StringBuilder, ByVal VariableName As String, ByVal Monotony As MONOTONY_TYPE, ByVal AxisName As String) As Boolean
        Dim retval As Boolean = True
        If Monotony <> MONOTONY_TYPE.MON_INCREASE And Not SilenceTruncated Then
            Dim MsgParams() As String = {AxisName}
            Dim answer As MsgBoxResult = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 130, MsgParams)
            If answer = MsgBoxResult.Yes Then SilenceTruncated = True
        End If
        If Monotony <> MONOTONY_TYPE.MON_INCREASE And Not SilenceTruncated Then
            If VariableName = "" Then
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to import AXIS {0} because its MONOTONY is not MON_INCREASE", AxisName))
            Else
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to import {0} because the MONOTONY of its AXIS {1} is not MON_INCREASE", VariableName, AxisName))
            End If
            retval = False
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Fills the tracking lists from the device data set. Channels are listed across all
    ''' calibration types, while the other four tables are filtered with a DataTable.Select
    ''' expression on the active calibration type. Single quotes in the name are doubled so the
    ''' expression stays a string literal. Example: a type named A'B gives the filter
    ''' CalibrationTypeID = 'A''B'.
    ''' </summary>
    Private Sub Reset_Tracking_Lists()
        FactoryNameOfChannels.Clear()
        FactoryNameOfCalibrationValues.Clear()
        FactoryNameOfCalibrationCurves.Clear()
        FactoryNameOfCalibrationSharedAxes.Clear()
        FactoryNameOfCalibrationMaps.Clear()
        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels").Rows
            FactoryNameOfChannels.Add(CStr(row("FactoryName")))
        Next

        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID = '" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'")
            FactoryNameOfCalibrationValues.Add(CStr(row("FactoryName")))
        Next

        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID = '" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'")
            FactoryNameOfCalibrationCurves.Add(CStr(row("FactoryName")))
        Next

        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Select("CalibrationTypeID = '" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'")
            FactoryNameOfCalibrationSharedAxes.Add(CStr(row("FactoryName")))
        Next

        For Each row As DataRow In ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID = '" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'")
            FactoryNameOfCalibrationMaps.Add(CStr(row("FactoryName")))
        Next
    End Sub


    ''' <summary>
    ''' Writes an ASCII characteristic, with the table chosen by the TELLARO VARIABLE_TYPE. Types 11
    ''' (also the default without valid TELLARO) and 12 give a CalibrationValues row, and 1 gives a
    ''' Channels row. Any other type writes nothing and returns True.
    ''' </summary>
    Private Function Import_Value(ByVal a2lchr As A2LCHARACTERISTIC, ByVal iParameters As A2LECTPArameters, ByVal CalibrationTypeID As String, ByVal grouplist As List(Of A2LGROUP), ByVal VariableGroups As Dictionary(Of String, String), ByRef Errors As System.Text.StringBuilder, ByRef NRecsImported As CalibrationImporter.ImportCounter) As Boolean

        Dim Field As New ECTDbClassLibrary.ZenbeDor.FieldToAdd
        Dim Type As Integer
        If iParameters.Exists And iParameters.Valid Then
            Type = iParameters.VARIABLE_TYPE
        Else
            Type = 11
        End If

        Dim FactoryName As String = GetName_Of_ASAPValue(a2lchr, iParameters)
        If Type = 11 Or Type = 12 Then

            Dim grplist As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2lchr.Name, a2lchr.RefFunctions, grouplist, VariableGroups, False)

            Errors.AppendLine("")
            Errors.AppendLine("Adding text to calibration value list " & FactoryName & "...")
            Dim IsDefault As Boolean = False
            ' GetRetype turns type 12 into AsciiStringType and keeps AsciiStreamType for 11 and
            ' for the default. The two TELLARO types therefore differ only in the stored Type.
            Dim Value_Type As Integer = CInt(GetRetype(iParameters, CALIBRATION_VARIABLE_ECT_TYPE.AsciiStreamType, IsDefault))

            ' Only language columns 0 and 1 are written. Str on a non-negative number adds a
            ' leading space that Trim removes, giving VarNameL0, DescL0, VarNameL1 and DescL1.
            Field.Add("FactoryName", FactoryName, "")
            For i = 1 To 2
                Field.Add("VarNameL" & Trim(Microsoft.VisualBasic.Conversion.Str(i - 1)), GET_DISPLAY_VARIBAL_IDENTIFIER(a2lchr, iParameters, i - 1), "")
                Field.Add("DescL" & Trim(Microsoft.VisualBasic.Conversion.Str(i - 1)), GET_DESCRIPTION(a2lchr, iParameters, i - 1), "")
            Next
            Field.Add("ASAPName", GET_ASAPName(iParameters), "")
            Field.Add("Notes", GET_NOTES(iParameters, FactoryName, Errors), "")
            Field.Add("CalibrationTypeID", CalibrationTypeID, "")
            Field.Add("Address", "0x0", "")
            Field.Add("OffsetByte", 0, "")
            Field.Add("OffsetBit", 0, "")
            Field.Add("GroupID", String.Join(";", grplist.ToArray), "")
            Field.Add("Type", Value_Type, "")
            Field.Add("SubType", 0, "")
            Field.Add("NByte", NBYteSharedOr(a2lchr.getSize, iParameters), "")
            Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(1, iParameters), "")
            Field.Add("NBit", 0, "")
            Field.Add("IsArray", IsArraySharedOr(True, iParameters), "")
            Field.Add("UseMaxSize", UseMAxSizeSharedOr(True, iParameters), "")
            Field.Add("Signed", False, "")
            Field.Add("Source", "", "")
            Field.Add("ELFVarType", 0, "")
            Field.Add("Validated", False, "")
            Field.Add("Var_ScalingID", "", "")
            Field.Add("Var_FormulaID", "", "")
            ' The default display format has one digit place per byte: getSize - 1 '#' marks
            ' followed by a single '0'. Example: getSize 4 gives ###0, and getSize 1 gives 0. A
            ' TELLARO FORMATVAR block replaces it.
            Dim str As String = ""
            If a2lchr.getSize > 1 Then
                str = New String("#"c, (a2lchr.getSize - 1)) & "0"
            Else
                str = "0"
            End If
            Field.Add("Var_Format", FormatVarSharedOr(str, iParameters), "")
            Field.Add("Var_Unit", getVarUnit(iParameters), "")
            Field.Add("Var_Min", 0, "")
            Field.Add("Var_Max", 0, "")
            Field.Add("Var_MinEdit", 0, "")
            Field.Add("Var_MaxEdit", 0, "")

            Dim newdisplaymode As Integer = CInt(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.ASCII_, iParameters))
            Field.Add("Var_RepresentationType", newdisplaymode, "")
            Field.Add("ASAP3UsesELFAddress", IsASAP3addressing(iParameters), "")
            Field.Add("Exportable", ExportableSharedOr(iParameters), "")
            Field.Add("Open", OpenSharedOr(iParameters), "")

            ' The duplicate check reads the pre-import snapshot, so a name found there is reported
            ' and no row is written. A False from the insert call is a separate failure path with
            ' its own message.
            If Not FactoryNameOfCalibrationValues.Contains(FactoryName) Then


                If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("CalibrationValues", "", TypeCode.String, "", Field) = False Then

                    Errors.AppendLine("")
                    Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", "CalibrationValues", FactoryName))
                    Return False
                End If
                NRecsImported.UpdatedCount += 1
            Else
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", "CalibrationValues", FactoryName))
                Return False
            End If


        ElseIf Type = 1 Then

            ' For type 1 the characteristic becomes a channel, so group membership is looked up
            ' through REF_MEASUREMENT lists (Yesinc True) instead of REF_CHARACTERISTIC.
            Dim groupNames As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2lchr.Name, a2lchr.RefFunctions, grouplist, VariableGroups, True)

            ' The channel type is the TELLARO representation, ASCII_ by default. Any other
            ' representation makes the row carry a scaling derived from the characteristic's
            ' conversion, with the TELLARO scaling name reused when it matches. Without scaling
            ' all four limits are zero. With scaling, Min and Max take the record-layout extended
            ' limits and MinGraph and MaxGraph the conversion limits.
            Dim ChannelType As Integer = CInt(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.ASCII_, iParameters))
            Dim HasScaling As Boolean = False
            If Not (ChannelType = REPRESENTATION_TYPE_HEX_DBNUMBERS.ASCII_) Then HasScaling = True

            Dim ScalingID As String = ""
            If HasScaling Then
                Dim scalingBytes As Boolean = False
                Dim ScalingName As String = GET_CURRENT_SCALING(iParameters, scalingBytes)
                Dim CompuMethod As A2LCOMPU_METHOD = CType(a2lchr, A2LCONVERSION_REF).RefCompuMethod
                ScalingID = GET_CONVEROTION_NAME(CompuMethod, ScalingName)
            End If

            Field.Add("TabAdr", 0, "")

            Errors.AppendLine("")
            Errors.AppendLine("Adding text to channel list " & FactoryName & "...")

            Field.Add("FactoryName", FactoryName, "")
            For i = 1 To 2
                Field.Add("VarNameL" & Trim(Microsoft.VisualBasic.Conversion.Str(i - 1)), GET_DISPLAY_VARIBAL_IDENTIFIER(a2lchr, iParameters, i - 1), "")
                Field.Add("DescL" & Trim(Microsoft.VisualBasic.Conversion.Str(i - 1)), GET_DESCRIPTION(a2lchr, iParameters, i - 1), "")
            Next
            Field.Add("ASAPName", GET_ASAPName(iParameters), "")
            Field.Add("Notes", GET_NOTES(iParameters, FactoryName, Errors), "")
            Field.Add("GroupID", String.Join(";", groupNames.ToArray), "")
            Field.Add("Type", ChannelType, "")
            Field.Add("IsArray", IsArraySharedOr(True, iParameters), "")
            Field.Add("UseMaxSize", UseMAxSizeSharedOr(True, iParameters), "")
            Field.Add("Address", "0x0", "")
            Field.Add("Source", "", "")
            Field.Add("ELFVarType", 0, "")
            Field.Add("Validated", False, "")
            Field.Add("NByte", NBYteSharedOr(a2lchr.getSize, iParameters), "")
            Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(1, iParameters), "")
            Field.Add("IsArray", IsArraySharedOr(True, iParameters), "")
            Field.Add("UseMaxSize", UseMAxSizeSharedOr(True, iParameters), "")
            Field.Add("Signed", False, "")
            Field.Add("Channel_ScalingID", ScalingID, "")
            Dim str As String = ""
            If a2lchr.getSize > 1 Then
                str = New String("#"c, (a2lchr.getSize - 1)) & "0"
            Else
                str = "0"
            End If
            Field.Add("Format", FormatVarSharedOr(str, iParameters), "")
            Field.Add("Unit", getVarUnit(iParameters), "")
            If Not HasScaling Then
                Field.Add("Min", 0, "")
                Field.Add("Max", 0, "")
                Field.Add("MinGraph", 0, "")
                Field.Add("MaxGraph", 0, "")
            Else
                Field.Add("Min", CType(a2lchr, A2LRECORD_LAYOUT_REF).LowerLimitEx, "")
                Field.Add("Max", CType(a2lchr, A2LRECORD_LAYOUT_REF).UpperLimitEx, "")
                Field.Add("MinGraph", CType(a2lchr, A2LCONVERSION_REF).LowerLimit, "")
                Field.Add("MaxGraph", CType(a2lchr, A2LCONVERSION_REF).UpperLimit, "")
            End If
            Field.Add("CorrectionType", 0, "")
            Field.Add("Default", 0, "")
            Field.Add("WriteDefaultValueIfDisabled", False, "")
            Field.Add("Logger", LoggerEnableSharedOr(iParameters), "")
            Field.Add("LoggerNBytes", LoggerNByteSingleValueSharedOr(iParameters), "")
            Field.Add("LoggerMaxPer", LoggerPeriodSharedOr(iParameters), "")
            Field.Add("Exportable", ExportableSharedOr(iParameters), "")
            Field.Add("Open", OpenSharedOr(iParameters), "")

            If Not FactoryNameOfChannels.Contains(FactoryName) Then
                If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("Channels", "", TypeCode.String, "", Field) = False Then
                    Errors.AppendLine("")
                    Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", "Channels", FactoryName))
                    Return False
                End If
                NRecsImported.ChannelCount += 1
            Else
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", "Channels", FactoryName))
                Return False
            End If

        End If

        Return True

    End Function

    ''' <summary>
    ''' Returns DISPLAY.Maximum, or 0 without a valid DISPLAY block. Callers store it as MaxGraph,
    ''' next to GET_MIN_DISPLAY_VALUE as MinGraph.
    ''' </summary>
    Private Function GET_STEP_SIZE(ByVal iParameters As A2LECTPArameters) As Double
        Dim retval As Double = 0.0
        If iParameters.Exists And iParameters.Valid And iParameters.DISPLAY.Exists Then
            retval = iParameters.DISPLAY.Maximum
        End If
        Return retval
    End Function

    Private Function GET_MIN_DISPLAY_VALUE(ByVal iParameters As A2LECTPArameters) As Double
        Dim retval As Double = 0.0
        If iParameters.Exists And iParameters.Valid And iParameters.DISPLAY.Exists Then
            retval = iParameters.DISPLAY.Minimum
        End If
        Return retval
    End Function


    ''' <summary>
    ''' returnedishandled is True only when the TELLARO block exists and is valid. Callers use it to
    ''' choose between the TELLARO value, even an empty one, and the value from the A2L node.
    ''' </summary>
    Private Function GetIncrementID(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GetIncrementID = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GetIncrementID = iParameters.ARRAY.IncrementID
        End If
        Return GetIncrementID
    End Function

    ''' <summary>
    ''' These names count breakpoints from zero, while the TELLARO fields count from one:
    ''' BREAKPOINT1 reads Brk2 and BREAKPOINT0 reads Brk1. The AXIS0/AXIS1 getters below follow the
    ''' same shift.
    ''' </summary>
    Private Function GET_CURRENT_SCALING_FOR_BREAKPOINT1(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_CURRENT_SCALING_FOR_BREAKPOINT1 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.SCALINGS.Exists Then
            returnedishandled = True
            GET_CURRENT_SCALING_FOR_BREAKPOINT1 = iParameters.SCALINGS.Brk2_scalingid
        End If
        Return GET_CURRENT_SCALING_FOR_BREAKPOINT1
    End Function


    Private Function GET_CURRENT_SCALING_FOR_BREAKPOINT0(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_CURRENT_SCALING_FOR_BREAKPOINT0 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.SCALINGS.Exists Then
            returnedishandled = True
            GET_CURRENT_SCALING_FOR_BREAKPOINT0 = iParameters.SCALINGS.Brk1_scalingid
        End If
        Return GET_CURRENT_SCALING_FOR_BREAKPOINT0
    End Function


    ''' <summary>
    ''' Returns Var_scalingid for the value itself. returnedishandled reports whether the SCALINGS
    ''' block exists, even when the ID it carries is empty.
    ''' </summary>
    Private Function GET_CURRENT_SCALING(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_CURRENT_SCALING = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.SCALINGS.Exists Then
            returnedishandled = True
            GET_CURRENT_SCALING = iParameters.SCALINGS.Var_scalingid
        End If
        Return GET_CURRENT_SCALING
    End Function

    Private Function GET_CURRENT_FORMULA_FOR_BREAKPOINT1(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_CURRENT_FORMULA_FOR_BREAKPOINT1 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.FORMULAS.Exists Then
            returnedishandled = True
            GET_CURRENT_FORMULA_FOR_BREAKPOINT1 = iParameters.FORMULAS.Brk2_formulaid
        End If
        Return GET_CURRENT_FORMULA_FOR_BREAKPOINT1
    End Function

    Private Function GET_CURRENT_FORMULA_FOR_BREAKPOINT0(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_CURRENT_FORMULA_FOR_BREAKPOINT0 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.FORMULAS.Exists Then
            returnedishandled = True
            GET_CURRENT_FORMULA_FOR_BREAKPOINT0 = iParameters.FORMULAS.Brk1_formulaid
        End If
        Return GET_CURRENT_FORMULA_FOR_BREAKPOINT0
    End Function

    ''' <summary>
    ''' Returns Var_formulaid for the value itself. The BREAKPOINT0 and BREAKPOINT1 variants above
    ''' read Brk1_formulaid and Brk2_formulaid.
    ''' </summary>
    Private Function GET_CURRENT_FORMULA(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_CURRENT_FORMULA = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.FORMULAS.Exists Then
            returnedishandled = True
            GET_CURRENT_FORMULA = iParameters.FORMULAS.Var_formulaid
        End If
        Return GET_CURRENT_FORMULA
    End Function

    Private Function GET_TITLE_AXIS1(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_TITLE_AXIS1 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GET_TITLE_AXIS1 = iParameters.ARRAY.Axis2Label
        End If
        Return GET_TITLE_AXIS1
    End Function

    Private Function GET_TITLE_AXIS0(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_TITLE_AXIS0 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GET_TITLE_AXIS0 = iParameters.ARRAY.Axis1Label
        End If
        Return GET_TITLE_AXIS0
    End Function

    ''' <summary>
    ''' Returns the ARRAY value label, which Import_Cuboid stores as Var_Label.
    ''' </summary>
    Private Function GET_VALLBL(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_VALLBL = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GET_VALLBL = iParameters.ARRAY.ValueLabel
        End If
        Return GET_VALLBL
    End Function

    ''' <summary>
    ''' AXIS0 reads Axis1Unit and AXIS1 reads Axis2Unit, the same zero-to-one shift. These unit
    ''' getters and the AXIS1 min and max are only used when an array is described by MatrixDim
    ''' instead of axis descriptions.
    ''' </summary>
    Private Function GET_AXIS0UNI(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_AXIS0UNI = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY_EXTRA_PARAMETERS.Exists Then
            returnedishandled = True
            GET_AXIS0UNI = iParameters.ARRAY_EXTRA_PARAMETERS.Axis1Unit
        End If
        Return GET_AXIS0UNI
    End Function

    Private Function GET_AXIS1UNI(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_AXIS1UNI = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY_EXTRA_PARAMETERS.Exists Then
            returnedishandled = True
            GET_AXIS1UNI = iParameters.ARRAY_EXTRA_PARAMETERS.Axis2Unit
        End If
        Return GET_AXIS1UNI
    End Function

    Private Function GET_AXIS1MIN(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As Double
        GET_AXIS1MIN = 0.0
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY_EXTRA_PARAMETERS.Exists Then
            returnedishandled = True
            GET_AXIS1MIN = iParameters.ARRAY_EXTRA_PARAMETERS.Axis2Min
        End If
        Return GET_AXIS1MIN
    End Function

    Private Function GET_AXIS1MAX(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As Double
        GET_AXIS1MAX = 0.0
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY_EXTRA_PARAMETERS.Exists Then
            returnedishandled = True
            GET_AXIS1MAX = iParameters.ARRAY_EXTRA_PARAMETERS.Axis2Max
        End If
        Return GET_AXIS1MAX
    End Function

    ''' <summary>
    ''' Returns the value's reference measurement. Import_Cuboid both stores it and queues it for
    ''' the final measurement pass.
    ''' </summary>
    Private Function GET_REF(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_REF = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GET_REF = iParameters.ARRAY.ValueReferenceMeasurement
        End If
        Return GET_REF
    End Function

    Private Function GET_REF_AXIS_0(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_REF_AXIS_0 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GET_REF_AXIS_0 = iParameters.ARRAY.Axis1ReferenceMeasurement
        End If

        Return GET_REF_AXIS_0
    End Function

    Private Function GET_REF_AXIS_1(ByVal iParameters As A2LECTPArameters, ByRef returnedishandled As Boolean) As String
        GET_REF_AXIS_1 = ""
        returnedishandled = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            returnedishandled = True
            GET_REF_AXIS_1 = iParameters.ARRAY.Axis2ReferenceMeasurement
        End If

        Return GET_REF_AXIS_1
    End Function

    ''' <summary>
    ''' True only when the ARRAY block marks the array as EQUI_SPACED_Array. Every other case,
    ''' including missing TELLARO data, gives False.
    ''' </summary>
    Private Function IsEquiSpaced(ByVal iParameters As A2LECTPArameters) As Boolean
        IsEquiSpaced = False
        If iParameters.Exists And iParameters.Valid And iParameters.ARRAY.Exists Then
            IsEquiSpaced = (iParameters.ARRAY.ArrayType = GallaNor.ARRAY_TYPE_ENUM.EQUI_SPACED_Array)
        End If

        Return IsEquiSpaced
    End Function

    ''' <summary>
    ''' The TUNING getters give False and 0.0 without a TUNING block. Channel rows store them as
    ''' WriteDefaultValueIfDisabled and Default.
    ''' </summary>
    Private Function IsWriteIfDisabled(ByVal iParameters As A2LECTPArameters) As Boolean
        IsWriteIfDisabled = False
        If iParameters.Exists And iParameters.Valid And iParameters.TUNING.Exists Then
            IsWriteIfDisabled = iParameters.TUNING.WriteIfDisabledFlag
        End If
        Return IsWriteIfDisabled
    End Function

    Private Function GET_DEFAULT_VALUE_IF_DISABLED(ByVal iParameters As A2LECTPArameters) As Double
        GET_DEFAULT_VALUE_IF_DISABLED = 0.0
        If iParameters.Exists And iParameters.Valid And iParameters.TUNING.Exists Then
            GET_DEFAULT_VALUE_IF_DISABLED = iParameters.TUNING.DefaultValue
        End If
        Return GET_DEFAULT_VALUE_IF_DISABLED
    End Function

    ''' <summary>
    ''' Maps the TELLARO correction type to stored codes 0–3. An unlisted type, or no TUNING block,
    ''' gives 0.
    ''' </summary>
    Private Function GET_CORRECTION_TYPE(ByVal iParameters As A2LECTPArameters) As Integer
        GET_CORRECTION_TYPE = 0
        If iParameters.Exists And iParameters.Valid And iParameters.TUNING.Exists Then
            Select Case iParameters.TUNING.CorrectionType
                Case CORRECTION_TYPE_ENUM.NONE_CORRECTION
                    GET_CORRECTION_TYPE = 0
                Case CORRECTION_TYPE_ENUM.DIGITAL_SLOPE
                    GET_CORRECTION_TYPE = 1
                Case CORRECTION_TYPE_ENUM.DIGITAL_OFFSET
                    GET_CORRECTION_TYPE = 2
                Case CORRECTION_TYPE_ENUM.TEMPERATURE
                    GET_CORRECTION_TYPE = 3
            End Select
        End If
        Return GET_CORRECTION_TYPE
    End Function

    ''' <summary>
    ''' An TELLARO representation, when present, replaces the caller's default; an unlisted index
    ''' keeps the default.
    ''' </summary>
    Private Function RepresentationTypeSharedOr(ByVal DefaultRepresentation As REPRESENTATION_TYPE_HEX_DBNUMBERS, ByVal iParameters As A2LECTPArameters) As REPRESENTATION_TYPE_HEX_DBNUMBERS
        Dim retval As REPRESENTATION_TYPE_HEX_DBNUMBERS = DefaultRepresentation
        If iParameters.Exists And iParameters.Valid And iParameters.REPRESENTATION.Exists Then
            Select Case iParameters.REPRESENTATION.RepresentationType
                Case A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.UNSIGNED_IDX
                    retval = REPRESENTATION_TYPE_HEX_DBNUMBERS.UNSIGNED_
                Case A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.SIGNED_IDX
                    retval = REPRESENTATION_TYPE_HEX_DBNUMBERS.SIGNED_
                Case A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.ASCII_IDX
                    retval = REPRESENTATION_TYPE_HEX_DBNUMBERS.ASCII_
                Case A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.FLOAT_IDX
                    retval = REPRESENTATION_TYPE_HEX_DBNUMBERS.FLOAT_
                Case A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.BINARY_IDX
                    retval = REPRESENTATION_TYPE_HEX_DBNUMBERS.BINARY_
                Case A2_TELLARO_STRUCT_REPRESENTATION_INDICES_ENUM.HEX_IDX
                    retval = REPRESENTATION_TYPE_HEX_DBNUMBERS.HEX_
            End Select
        End If
        Return retval
    End Function

    ''' <summary>
    ''' ChecksumType 0, 1 and 2 map to subtypes 1, 2 and 3. Any other value, or a missing
    ''' CALIBRATION_CHECKSUM block, returns DefaultSubType. Example: ChecksumType 2 stores SubType
    ''' 3.
    ''' </summary>
    Private Function GetChecksumSubType(ByVal iParameters As A2LECTPArameters, ByVal DefaultSubType As Integer) As Integer
        Dim retval As Integer = DefaultSubType
        If iParameters.Exists And iParameters.Valid And iParameters.CALIBRATION_CHECKSUM.Exists Then
            Select Case iParameters.CALIBRATION_CHECKSUM.ChecksumType
                Case 0
                    retval = 1
                Case 1
                    retval = 2
                Case 2
                    retval = 3
            End Select
        End If
        Return retval
    End Function

    ''' <summary>
    ''' VARIABLE_TYPE 0–2 marks a channel through IsChannel and keeps the default type, while 12 and
    ''' 13 select string and checksum. Other values, or no valid TELLARO, keep DefaultType.
    ''' </summary>
    Private Function GetRetype(ByVal iParameters As A2LECTPArameters, ByVal DefaultType As CALIBRATION_VARIABLE_ECT_TYPE, ByRef IsChannel As Boolean) As CALIBRATION_VARIABLE_ECT_TYPE
        Dim retval As CALIBRATION_VARIABLE_ECT_TYPE = DefaultType
        IsChannel = False
        If iParameters.Exists And iParameters.Valid Then
            Select Case iParameters.VARIABLE_TYPE
                Case 0 To 2
                    IsChannel = True
                Case 12
                    retval = CALIBRATION_VARIABLE_ECT_TYPE.AsciiStringType
                Case 13
                    retval = CALIBRATION_VARIABLE_ECT_TYPE.ChecksumType
            End Select
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Open and Exportable default to False. Without a valid EXPORT block, imported rows are stored
    ''' as neither open nor exportable.
    ''' </summary>
    Private Function OpenSharedOr(ByVal iParameters As A2LECTPArameters) As Boolean
        Dim retval As Boolean = False
        If iParameters.Exists And iParameters.Valid And iParameters.EXPORT.Exists Then
            retval = iParameters.EXPORT.Open
        End If
        Return retval
    End Function

    Private Function ExportableSharedOr(ByVal iParameters As A2LECTPArameters) As Boolean
        Dim retval As Boolean = False
        If iParameters.Exists And iParameters.Valid And iParameters.EXPORT.Exists Then
            retval = iParameters.EXPORT.ExportA2l
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Logger settings default to disabled, 0 bytes and period 0 without a LOGGER block. Only
    ''' channel rows store them.
    ''' </summary>
    Private Function LoggerNByteSingleValueSharedOr(ByVal iParameters As A2LECTPArameters) As Integer
        Dim retval As Integer = 0
        If iParameters.Exists And iParameters.Valid And iParameters.LOGGER.Exists Then
            retval = iParameters.LOGGER.LoggerNByteSingleValue
        End If
        Return retval
    End Function

    Private Function LoggerPeriodSharedOr(ByVal iParameters As A2LECTPArameters) As Integer
        Dim retval As Integer = 0
        If iParameters.Exists And iParameters.Valid And iParameters.LOGGER.Exists Then
            retval = iParameters.LOGGER.LoggerPeriod
        End If
        Return retval
    End Function

    Private Function LoggerEnableSharedOr(ByVal iParameters As A2LECTPArameters) As Boolean
        Dim retval As Boolean = False
        If iParameters.Exists And iParameters.Valid And iParameters.LOGGER.Exists Then
            retval = iParameters.LOGGER.Enabled
        End If
        Return retval
    End Function


    ''' <summary>
    ''' Rebuilds VariableGroups from scratch, replacing the caller's dictionary through ByRef. Each
    ''' root group is inserted under its own name, then its SUB_GROUP references are walked
    ''' depth-first. This gives keys such as Root.Child.Grandchild, each mapped to the A2L name of
    ''' its last group. A non-root group gets a row only when it is reached from a root.
    ''' </summary>
    Private Sub GroupStructuresToDatatbaseFormat(ByVal grouplist As List(Of bravelia.ASAP2.A2LGROUP), ByRef VariableGroups As Dictionary(Of String, String), ByRef errors As System.Text.StringBuilder)

        '################################
        '# CONVERSION FROM A2L TO ECT STYLE AND TREE #
        '################################

        VariableGroups = New Dictionary(Of String, String)

        For Each group In grouplist
            If group.Root Then
                Dim groupName As String = CType(group, A2LNAMEDNODE).Name

                ' Descrs gets extern_UltimoIndicelingua + 1 entries, and ReDim Preserve on the
                ' empty array simply allocates it. Insert_Group_Database reads indexes 0 and 1, so
                ' at least two language entries are required.
                Dim Descrs() As String = {}
                ReDim Preserve Descrs(Generico.SharedVars.extern_UltimoIndicelingua)
                Dim iParameters As New A2LECTPArameters()
                If group.Childs IsNot Nothing Then
                    For Each child As A2LNODE In group.Childs
                        If TypeOf child Is A2LIF_DATA Then
                            Dim a2lifdata As A2LIF_DATA = CType(child, A2LIF_DATA)
                            If a2lifdata.Name = "TELLARO" Then
                                iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                            End If
                        End If
                    Next
                End If

                ' Each language index takes the TELLARO description when a DESCRIPTION block is
                ' present, else the A2L group description.
                For l = 0 To Descrs.Length - 1
                    Descrs(l) = GET_DESCRIPTION(CType(group, bravelia.ASAP2.A2LGROUP), iParameters, l)
                Next

                Insert_Group_Database(groupName, Descrs, IsVisible(CType(group, bravelia.ASAP2.A2LGROUP), iParameters), GET_NOTES(iParameters, groupName, errors))

                ' The root key and its value are both the group's name. Dictionary.Add throws on a
                ' repeated key, so root group names must be distinct.
                VariableGroups.Add(groupName, CType(group, bravelia.ASAP2.A2LNAMEDNODE).Name)

                ReporttheGroupStructure_memeberGroups(groupName, group, VariableGroups, errors)

            End If
        Next

    End Sub


    ''' <summary>
    ''' Recursive step. For each SUB_GROUP reference that resolves to an A2LGROUP, the child key is
    ''' the parent key plus a dot plus the child name. A key already in VariableGroups is skipped
    ''' together with its subtree, while the same group under two parents gets two keys and two
    ''' Groups rows. Example: root R with sub-group G, which has sub-group H, yields R, R.G and
    ''' R.G.H.
    ''' </summary>
    Private Sub ReporttheGroupStructure_memeberGroups(ByVal patherGroupName As String, ByVal node As bravelia.ASAP2.A2LNODE, ByRef VariableGroups As Dictionary(Of String, String), ByRef errors As System.Text.StringBuilder)
        If node.Childs IsNot Nothing Then
            For Each child As A2LNODE In node.Childs
                If TypeOf child Is A2LSUB_GROUP Then
                    Dim a2lsubgroup As A2LSUB_GROUP = CType(child, A2LSUB_GROUP)
                    For Each refgroup In a2lsubgroup.ReferencedNodes
                        If TypeOf refgroup Is A2LGROUP Then
                            Dim subgroupsData As A2LGROUP = CType(refgroup, A2LGROUP)

                            Dim childGroupName As String = patherGroupName & "." & CType(subgroupsData, A2LNAMEDNODE).Name

                            If VariableGroups.ContainsKey(childGroupName) = False Then

                                Dim Descrs() As String = {}
                                ReDim Preserve Descrs(Generico.SharedVars.extern_UltimoIndicelingua)
                                Dim iParameters As New A2LECTPArameters()
                                If subgroupsData.Childs IsNot Nothing Then
                                    For Each el As A2LNODE In subgroupsData.Childs
                                        If TypeOf el Is A2LIF_DATA Then
                                            Dim a2lifdata As A2LIF_DATA = CType(el, A2LIF_DATA)
                                            If a2lifdata.Name = "TELLARO" Then
                                                iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                                            End If
                                        End If
                                    Next
                                End If

                                For l = 0 To Descrs.Length - 1
                                    Descrs(l) = GET_DESCRIPTION(CType(subgroupsData, bravelia.ASAP2.A2LGROUP), iParameters, l)
                                Next

                                Insert_Group_Database(childGroupName, Descrs, IsVisible(CType(subgroupsData, bravelia.ASAP2.A2LGROUP), iParameters), GET_NOTES(iParameters, childGroupName, errors))

                                VariableGroups.Add(childGroupName, CType(subgroupsData, bravelia.ASAP2.A2LNAMEDNODE).Name)

                                ' The recursion passes refgroup, the same node as subgroupsData,
                                ' so the child's own SUB_GROUP entries extend the path by one more
                                ' level.
                                ReporttheGroupStructure_memeberGroups(childGroupName, refgroup, VariableGroups, errors)

                            End If
                        End If
                    Next

                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Builds one Groups row keyed by ID = GName. Only the first two descriptions are written, into
    ''' VarNameL0 and VarNameL1, and Notes is stored as given.
    ''' </summary>
    Private Sub Insert_Group_Database(ByVal GName As String, ByVal Descrs() As String, ByVal Visible As Boolean, ByVal Notes As String)
        Dim Field As New ECTDbClassLibrary.ZenbeDor.FieldToAdd
        Field.Add("ID", GName, "")
        Field.Add("Visible", Visible, "")
        For l = 1 To 2
            Field.Add("VarNameL" & Trim(Str(l - 1)), Descrs(l - 1), "")
        Next

        Field.Add("Notes", Notes, "")

        Dim Inserted As Boolean = ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("Groups", "ID", TypeCode.String, GName, Field)

    End Sub

    ''' <summary>
    ''' Turns a variable's FUNCTION references into GroupID keys, skipping a root group named
    ''' Calibration. For each other group, BelongsTogroup confirms the group lists the variable by
    ''' A2L name. Then every VariableGroups key whose value is that group's name is added, so a
    ''' group under two parents gives both paths. Example: G under R1 and R2 gives R1.G and R2.G,
    ''' sorted and later joined as R1.G;R2.G.
    ''' </summary>
    Private Function ReturnTheNamesOf_Groups_a2lChartIsMemberOf(ByVal variGname As String, ByVal refgroups As System.Collections.IEnumerable, ByVal grouplist As List(Of A2LGROUP), ByVal VariableGroups As Dictionary(Of String, String), Optional ByVal Yesinc As Boolean = False) As List(Of String)
        Dim retval As New List(Of String)
        For Each a2lgroup In refgroups
            Dim a2lgroupDat As A2LGROUP = CType(a2lgroup, A2LGROUP)
            If Not (CType(a2lgroupDat, A2LNAMEDNODE).Name = "Calibration" And a2lgroupDat.Root) Then
                Dim ech As Boolean = BelongsTogroup(variGname, grouplist, a2lgroupDat, Yesinc)
                If ech = True Then

                    For Each element In VariableGroups
                        Dim kkey As String = element.Key
                        Dim vvalue As String = element.Value
                        If vvalue = CType(a2lgroupDat, A2LNAMEDNODE).Name Then
                            retval.Add(kkey)
                        End If
                    Next
                End If
            End If
        Next
        retval.Sort()
        Return retval
    End Function

    ''' <summary>
    ''' Only the first group in grouplist with cgroup's name is searched, and the outer loop ends
    ''' after it whether or not a match was found. Yesinc selects the reference list: False reads
    ''' REF_CHARACTERISTIC only, and True reads REF_MEASUREMENT only. Names are compared exactly
    ''' with '='.
    ''' </summary>
    Private Function BelongsTogroup(ByVal variGname As String, ByVal grouplist As List(Of A2LGROUP), ByVal cgroup As A2LGROUP, ByVal Yesinc As Boolean) As Boolean
        Dim ret As Boolean = False
        For Each group In grouplist
            If CType(group, A2LNAMEDNODE).Name = CType(cgroup, A2LNAMEDNODE).Name Then
                For Each child In CType(group, A2LNODE).Childs

                    If TypeOf child Is A2LREF_CHARACTERISTIC Then
                        If Yesinc = False Then
                            Dim ref As A2LREF_CHARACTERISTIC = CType(child, A2LREF_CHARACTERISTIC)
                            For Each refnode As A2LNAMEDNODE In ref.ReferencedNodes
                                If refnode.Name = variGname Then
                                    ret = True
                                    Exit For

                                End If
                            Next
                        End If

                    ElseIf TypeOf child Is A2LREF_MEASUREMENT Then
                        If Yesinc = True Then
                            Dim ref As A2LREF_MEASUREMENT = CType(child, A2LREF_MEASUREMENT)
                            For Each refnode As A2LNAMEDNODE In ref.ReferencedNodes
                                If refnode.Name = variGname Then
                                    ret = True
                                    Exit For

                                End If
                            Next

                        End If

                    End If
                    ' Scanning of the group's children stops at the first match.
                    If ret = True Then Exit For

                Next

                Exit For
            End If
        Next
        Return ret

    End Function

    ''' <summary>
    ''' Returns a scaling ID for a conversion. When a TELLARO scaling name is given and a scaling
    ''' with that name and the computed parameters exists, that name is returned. Otherwise
    ''' ReturnExistingScalingIdOrCreateNewOne is called with the conversion's own name. Unit,
    ''' precision, limits and format are passed as an empty unit, zeros and format 1. Conversion
    ''' types other than IDENTICAL and RAT_FUNC return the empty string.
    ''' </summary>
    Private Function GET_CONVEROTION_NAME(ByVal curMEth As bravelia.ASAP2.A2LCOMPU_METHOD, ByVal ScalingName As String) As String

        GET_CONVEROTION_NAME = ""

        Dim ConversionFormat As Integer = 1
        Dim ConversionPrecision As Integer = 0
        Dim ConversionUnit As String = ""
        Dim ConversionMin As Integer = 0
        Dim ConversionMax As Integer = 0
        Dim ConversionA As Double = 1
        Dim ConversionB As Double = 0
        Dim ConversionC As Double = 0
        Dim ConversionD As Double = 1

        ' IDENTICAL uses the identity parameters A=1, B=0, C=0 and D=1.
        If curMEth.ConversionType = CONVERSION_TYPE.IDENTICAL Then

            If ScalingName <> "" Then
                If ECTDeviceItemsManagement.CheckIfAScalingWithGivenNameAndParametersExists(ActiveDevice.CurrentDevice, ScalingName, ConversionUnit, ConversionPrecision, ConversionMin, ConversionMax, ConversionFormat, ConversionA, ConversionB, ConversionC, ConversionD) Then
                    Return ScalingName
                End If

            End If

            GET_CONVEROTION_NAME = ECTDeviceItemsManagement.ReturnExistingScalingIdOrCreateNewOne(ActiveDevice.CurrentDevice, curMEth.Name, ConversionUnit, ConversionPrecision, ConversionMin, ConversionMax, ConversionFormat, ConversionA, ConversionB, ConversionC, ConversionD)

        ElseIf curMEth.ConversionType = CONVERSION_TYPE.RAT_FUNC Then
            Dim Coeffs As RationalCoeffs = curMEth.Coeffs


            ' The exact identity coefficients 0,1,0,0,0,1 are stored as A=1, B=0, C=0, D=1. Any
            ' other set is mapped with sign changes: A is minus coefficient 5, B is coefficient 2,
            ' C is coefficient 4, and D is minus coefficient 1. Example: 0,2,5,0,0,1 give A=-1,
            ' B=5, C=0, D=-2. The general mapping would turn the identity into A=-1 and D=-1.
            If (Coeffs.Coeffs(0) = 0 And Coeffs.Coeffs(1) = 1 And Coeffs.Coeffs(2) = 0 And Coeffs.Coeffs(3) = 0 And Coeffs.Coeffs(4) = 0 And Coeffs.Coeffs(5) = 1) Then
                ConversionA = 1
                ConversionB = 0
                ConversionC = 0
                ConversionD = 1

            Else

                ConversionA = -1 * Coeffs.Coeffs(5)
                ConversionB = Coeffs.Coeffs(2)
                ConversionC = Coeffs.Coeffs(4)
                ConversionD = -1 * Coeffs.Coeffs(1)

            End If

            If ScalingName <> "" Then
                If ECTDeviceItemsManagement.CheckIfAScalingWithGivenNameAndParametersExists(ActiveDevice.CurrentDevice, ScalingName, ConversionUnit, ConversionPrecision, ConversionMin, ConversionMax, ConversionFormat, ConversionA, ConversionB, ConversionC, ConversionD) Then
                    Return ScalingName
                End If

            End If

            GET_CONVEROTION_NAME = ECTDeviceItemsManagement.ReturnExistingScalingIdOrCreateNewOne(ActiveDevice.CurrentDevice, curMEth.Name, ConversionUnit, ConversionPrecision, ConversionMin, ConversionMax, ConversionFormat, ConversionA, ConversionB, ConversionC, ConversionD)

        End If

    End Function

    ''' <summary>
    ''' Writes a CURVE, MAP or CUBOID characteristic as one CalibrationCurves row (one breakpoint)
    ''' or CalibrationMaps row (two). The axes are validated first, then GetType_ForValues_AndAxis
    ''' picks the ECT type code. Breakpoint fields come from the AXIS_DESCR children or, when there
    ''' are none, from MatrixDim. Referenced measurements are queued for the final pass of
    ''' ImportA2lToDatabase, and a rejection returns False with one message and no row.
    ''' </summary>
    Private Function Import_Cuboid(ByVal a2lchr As A2LCHARACTERISTIC, ByVal iparameters As A2LECTPArameters, ByVal CalibrationTypeID As String, ByVal grouplist As List(Of A2LGROUP), ByVal VariableGroups As Dictionary(Of String, String), ByRef FactoryNamesOfSharedAxes As List(Of String), ByRef Errors As System.Text.StringBuilder, ByRef NRecsImported As CalibrationImporter.ImportCounter) As Boolean

        ' scalingmode is reused as the out flag of every getter below, so it always reflects the
        ' last getter called. ScalingName likewise is reassigned per axis after the value's
        ' ScalingID is computed.
        Dim scalingmode As Boolean = False
        Dim ScalingName As String = GET_CURRENT_SCALING(iparameters, scalingmode)
        Dim CompuMethod As A2LCOMPU_METHOD = CType(a2lchr, A2LCONVERSION_REF).RefCompuMethod
        Dim ScalingID As String = GET_CONVEROTION_NAME(CompuMethod, ScalingName)

        Dim grouplistnames As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2lchr.Name, a2lchr.RefFunctions, grouplist, VariableGroups, False)

        Dim Field As New ECTDbClassLibrary.ZenbeDor.FieldToAdd

        Dim FactoryName As String = GetName_Of_ASAPValue(a2lchr, iparameters)

        ' CheckAxesOfArray runs before any field is added, and it may show the monotony prompt. A
        ' failure returns with the reasons it already logged.
        Dim AxesOk As Boolean = CheckAxesOfArray(Errors, a2lchr, CompuMethod)
        If Not AxesOk Then Return False

        Errors.AppendLine("")
        Errors.AppendLine("Adding array " & FactoryName & "...")



        Field.Add("FactoryName", FactoryName, "")
        For i = 1 To 2
            Field.Add("VarNameL" & Trim(Str(i - 1)), GET_DISPLAY_VARIBAL_IDENTIFIER(a2lchr, iparameters, i - 1), "")
            Field.Add("DescL" & Trim(Str(i - 1)), GET_DESCRIPTION(a2lchr, iparameters, i - 1), "")
        Next
        Field.Add("ASAPName", GET_ASAPName(iparameters), "")
        Field.Add("Notes", GET_NOTES(iparameters, FactoryName, Errors), "")
        Field.Add("CalibrationTypeID", CalibrationTypeID, "")
        Field.Add("Address", "0x0", "")
        Field.Add("OffsetByte", 0, "")
        Field.Add("OffsetBit", 0, "")
        Field.Add("GroupID", String.Join(";", grouplistnames.ToArray), "")


        ' A zero type code means the axis count, the axis sharing and the value size form no ECT
        ' type. The characteristic is rejected before any breakpoint is read.
        Dim input_dim_forest_app As Integer = GetType_ForValues_AndAxis(a2lchr, iparameters)
        If input_dim_forest_app = 0 Then
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because has no corresponding type in ECT", a2lchr.CharType, a2lchr.Name))
            Return False
        End If

        Field.Add("Type", input_dim_forest_app, "")


        Field.Add("NByte", NBYteSharedOr(a2lchr.getSize, iparameters), "")
        ' NByteSingleValue defaults to the size of the layout value type. Marshal.SizeOf gives 1
        ' for Byte and SByte and 2 for UInt16 and Int16, the only sizes that reach here with a
        ' non-zero type.
        Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(System.Runtime.InteropServices.Marshal.SizeOf(ReturnTypeForValues_IfCharIsValid(a2lchr)), iparameters), "")


        Dim nc_valuttype As System.Type = ReturnTypeForValues_IfCharIsValid(a2lchr)

        Dim Var_Type As CommonModuleAC.ELFVarTypeS
        Dim Var_Signed As Boolean = False

        ' ElfVarTypeFromType fills Var_Type and Var_Signed from the .NET type, and they are stored
        ' as ELFVarType and Signed further down.
        ElfVarTypeFromType(nc_valuttype, Var_Type, Var_Signed)

        Field.Add("Var_ScalingID", ScalingID, "")
        Field.Add("Var_Format", FormatVarSharedOr(A2LFormatToNetFormat(CType(a2lchr, A2LCONVERSION_REF).Format), iparameters), "")
        Field.Add("Var_Unit", CType(a2lchr, A2LCONVERSION_REF).Unit, "")
        Field.Add("Var_Min", CType(a2lchr, A2LRECORD_LAYOUT_REF).LowerLimitEx, "")
        Field.Add("Var_Max", CType(a2lchr, A2LRECORD_LAYOUT_REF).UpperLimitEx, "")
        Field.Add("Var_MinEdit", CType(a2lchr, A2LCONVERSION_REF).LowerLimit, "")
        Field.Add("Var_MaxEdit", CType(a2lchr, A2LCONVERSION_REF).UpperLimit, "")
        Field.Add("Var_FormulaID", GET_CURRENT_FORMULA(iparameters, scalingmode), "")
        Field.Add("Var_IncrementID", GetIncrementID(iparameters, scalingmode), "")
        Field.Add("Var_Label", GET_VALLBL(iparameters, scalingmode), "")
        Field.Add("Var_ReferenceChannel", GET_REF(iparameters, scalingmode), "")
        ' The value's TELLARO reference is queued for the final measurement pass, and an empty
        ' reference is ignored by DoTheListOFSharedVariableAxesAxes.
        DoTheListOFSharedVariableAxesAxes(FactoryNamesOfSharedAxes, GET_REF(iparameters, scalingmode))

        Dim breakPointsCount = 0

        If a2lchr.Childs IsNot Nothing Then
            ' breakPointsCount numbers the AXIS_DESCR children in order, 1 for the first and 2 for
            ' the second. IF_DATA and other children are passed over.
            For Each child As A2LNODE In a2lchr.Childs
                If TypeOf child Is A2LIF_DATA Then
                ElseIf TypeOf child Is A2LAXIS_DESCR Then
                    breakPointsCount += 1
                    Dim a2lAxis As A2LAXIS_DESCR = CType(child, A2LAXIS_DESCR)
                    ' An axis with AxisPtsRef points at a shared AXIS_PTS, and only the referenced
                    ' node's A2L name and the monotonicity are stored here. The shared axis row
                    ' itself is written by Import_Shared_AXIS when that AXIS_PTS node is
                    ' processed.
                    If a2lAxis.AxisPtsRef IsNot Nothing Then

                        Dim AxisRef As A2LAXIS_PTS = a2lAxis.RefAxisPtsRef
                        Field.Add(String.Format("BreakPoint{0}_FactoryName", breakPointsCount), CType(AxisRef, A2LNAMEDNODE).Name, "")
                        Field.Add(String.Format("BreakPoint{0}_Monotonicity", breakPointsCount), LandaVik.LorneNex.MonotonicityEnum.INCREASE, "")

                    Else
                        ' Internal axis: the point count comes from MaxAxisPoints, and the other
                        ' fields come from the axis description, overridden by TELLARO values for
                        ' the first two breakpoints.
                        Field.Add(String.Format("BreakPoint{0}_FactoryName", breakPointsCount), "", "")
                        Field.Add(String.Format("BreakPoint{0}_Count", breakPointsCount), a2lAxis.MaxAxisPoints, "")

                        Dim LabelAXIS As String = ""
                        If breakPointsCount = 1 Then
                            LabelAXIS = GET_TITLE_AXIS0(iparameters, scalingmode)
                        ElseIf breakPointsCount = 2 Then
                            LabelAXIS = GET_TITLE_AXIS1(iparameters, scalingmode)
                        End If
                        ' scalingmode holds the flag of the last getter called. Here that is
                        ' GET_TITLE_AXIS0 or GET_TITLE_AXIS1, so it reports whether the TELLARO
                        ' ARRAY block exists. For a third axis neither getter runs, and the flag
                        ' left by the previous getter decides. Reordering the getter calls above
                        ' changes which branch is taken.
                        If scalingmode = True Then

                            Field.Add(String.Format("BreakPoint{0}_Label", breakPointsCount), LabelAXIS, "")

                        Else
                            If a2lAxis.InputQuantity <> "NO_INPUT_QUANTITY" Then
                                Field.Add(String.Format("BreakPoint{0}_Label", breakPointsCount), a2lAxis.InputQuantity, "")
                            Else
                                Field.Add(String.Format("BreakPoint{0}_Label", breakPointsCount), "", "")
                            End If
                        End If

                        ' Breakpoint 1 reads Brk1_scalingid and every later one reads
                        ' Brk2_scalingid. GET_CONVEROTION_NAME then turns that name and the axis
                        ' conversion into the stored scaling ID.
                        If breakPointsCount = 1 Then
                            ScalingName = GET_CURRENT_SCALING_FOR_BREAKPOINT0(iparameters, scalingmode)
                        Else
                            ScalingName = GET_CURRENT_SCALING_FOR_BREAKPOINT1(iparameters, scalingmode)
                        End If
                        Dim axisScalingID As String = GET_CONVEROTION_NAME(a2lAxis.RefCompuMethod, ScalingName)
                        Field.Add(String.Format("BreakPoint{0}_ScalingID", breakPointsCount), axisScalingID, "")

                        ' Formula and format overrides exist only for breakpoints 1 and 2. A third
                        ' axis keeps an empty formula and an empty format.
                        Dim SCALINGFormulaID As String = ""
                        If breakPointsCount = 1 Then
                            SCALINGFormulaID = GET_CURRENT_FORMULA_FOR_BREAKPOINT0(iparameters, scalingmode)
                        ElseIf breakPointsCount = 2 Then
                            SCALINGFormulaID = GET_CURRENT_FORMULA_FOR_BREAKPOINT1(iparameters, scalingmode)
                        End If
                        Field.Add(String.Format("BreakPoint{0}_FormulaID", breakPointsCount), SCALINGFormulaID, "")


                        Dim ScalingFormatkk As String = ""
                        If breakPointsCount = 1 Then
                            ScalingFormatkk = AXISF0SharedOr(A2LFormatToNetFormat(a2lAxis.Format), iparameters)
                        ElseIf breakPointsCount = 2 Then
                            ScalingFormatkk = AXISF1SharedOr(A2LFormatToNetFormat(a2lAxis.Format), iparameters)
                        End If

                        Field.Add(String.Format("BreakPoint{0}_Format", breakPointsCount), ScalingFormatkk, "")
                        Field.Add(String.Format("BreakPoint{0}_Unit", breakPointsCount), a2lAxis.Unit, "")

                        Dim REFFERENCECHANNEL As String = ""
                        Dim REFFERENCEISHANDLED As Boolean = False
                        If breakPointsCount = 1 Then
                            REFFERENCECHANNEL = GET_REF_AXIS_0(iparameters, REFFERENCEISHANDLED)
                        ElseIf breakPointsCount = 2 Then
                            REFFERENCECHANNEL = GET_REF_AXIS_1(iparameters, REFFERENCEISHANDLED)
                        End If
                        ' REFFERENCEISHANDLED is True whenever the ARRAY block exists, even if its
                        ' reference is empty, and then the empty TELLARO value wins over
                        ' InputQuantity. A third axis never sets it and falls back to
                        ' InputQuantity.
                        If REFFERENCEISHANDLED Then
                            Field.Add(String.Format("BreakPoint{0}_ReferenceChannel", breakPointsCount), REFFERENCECHANNEL, "")
                        Else
                            If a2lAxis.InputQuantity <> "NO_INPUT_QUANTITY" Then
                                Field.Add(String.Format("BreakPoint{0}_ReferenceChannel", breakPointsCount), a2lAxis.InputQuantity, "")
                                ' A reference taken from InputQuantity is queued in
                                ' FactoryNamesOfSharedAxes. The final pass of ImportA2lToDatabase
                                ' then imports that measurement even when measurements were not
                                ' requested. An TELLARO reference of an internal axis is not
                                ' queued here.
                                DoTheListOFSharedVariableAxesAxes(FactoryNamesOfSharedAxes, a2lAxis.InputQuantity)
                            Else
                                Field.Add(String.Format("BreakPoint{0}_ReferenceChannel", breakPointsCount), "", "")
                            End If
                        End If

                        ' Min and Max take the extended limits of the axis, and MinEdit and
                        ' MaxEdit its conversion limits.
                        Field.Add(String.Format("BreakPoint{0}_Min", breakPointsCount), a2lAxis.LowerLimitEx, "")
                        Field.Add(String.Format("BreakPoint{0}_Max", breakPointsCount), a2lAxis.UpperLimitEx, "")
                        Field.Add(String.Format("BreakPoint{0}_MinEdit", breakPointsCount), a2lAxis.LowerLimit, "")
                        Field.Add(String.Format("BreakPoint{0}_MaxEdit", breakPointsCount), a2lAxis.UpperLimit, "")

                        Field.Add(String.Format("BreakPoint{0}_Monotonicity", breakPointsCount), LandaVik.LorneNex.MonotonicityEnum.INCREASE, "")

                    End If
                End If
            Next
        End If
        If breakPointsCount = 0 Then
            'Andiamo a lavorare in modalita' da informazioni di tipo struttura
            Select Case input_dim_forest_app

                ' MatrixDim mode, reached only by CURVE characteristics without AXIS_DESCR
                ' children. Type 72 or 74 describes one breakpoint of MatrixDim(0) points, and
                ' type 73 or 75 two breakpoints of MatrixDim(0) and MatrixDim(1). Example:
                ' dimensions 8,4,1 with 1-byte values give type 73, counts 8 and 4, and a
                ' CalibrationMaps row. These breakpoints get format ##0 unless overridden, an
                ' empty scaling and no reference channel.
                Case 72, 74

                    breakPointsCount = 1
                    Field.Add(String.Format("BreakPoint{0}_Count", breakPointsCount), a2lchr.MatrixDim(0), "")
                    Field.Add(String.Format("BreakPoint{0}_Monotonicity", breakPointsCount), LandaVik.LorneNex.MonotonicityEnum.INCREASE, "")
                    Field.Add(String.Format("BreakPoint{0}_Format", breakPointsCount), AXISF0SharedOr("##0", iparameters), "")
                    Dim LabelAXIS As String = GET_TITLE_AXIS0(iparameters, scalingmode)
                    Field.Add(String.Format("BreakPoint{0}_Label", breakPointsCount), LabelAXIS, "")

                    ScalingName = ""

                    Field.Add(String.Format("BreakPoint{0}_ScalingID", breakPointsCount), ScalingName, "")
                    Field.Add(String.Format("BreakPoint{0}_MinEdit", breakPointsCount), (0), "")
                    Field.Add(String.Format("BreakPoint{0}_MaxEdit", breakPointsCount), (0), "")
                    Field.Add(String.Format("BreakPoint{0}_Unit", breakPointsCount), GET_AXIS0UNI(iparameters, scalingmode), "")


                Case 73, 75

                    ' The second breakpoint takes its edit range and unit from the
                    ' ARRAY_EXTRA_PARAMETERS Axis2 fields. The first keeps an edit range of 0 to 0
                    ' and takes only its unit from Axis1.
                    breakPointsCount = 2
                    Field.Add(String.Format("BreakPoint{0}_Count", breakPointsCount - 1), a2lchr.MatrixDim(0), "")
                    Field.Add(String.Format("BreakPoint{0}_Monotonicity", breakPointsCount - 1), LandaVik.LorneNex.MonotonicityEnum.INCREASE, "")
                    Field.Add(String.Format("BreakPoint{0}_Format", breakPointsCount - 1), AXISF0SharedOr("##0", iparameters), "")
                    Dim LabelAXIS As String = GET_TITLE_AXIS0(iparameters, scalingmode)
                    Field.Add(String.Format("BreakPoint{0}_Label", breakPointsCount - 1), LabelAXIS, "")


                    ScalingName = ""

                    Field.Add(String.Format("BreakPoint{0}_ScalingID", breakPointsCount - 1), ScalingName, "")
                    Field.Add(String.Format("BreakPoint{0}_MinEdit", breakPointsCount - 1), (0), "")
                    Field.Add(String.Format("BreakPoint{0}_MaxEdit", breakPointsCount - 1), (0), "")
                    Field.Add(String.Format("BreakPoint{0}_Unit", breakPointsCount - 1), GET_AXIS0UNI(iparameters, scalingmode), "")

                    Field.Add(String.Format("BreakPoint{0}_Count", breakPointsCount), a2lchr.MatrixDim(1), "")
                    Field.Add(String.Format("BreakPoint{0}_Monotonicity", breakPointsCount), LandaVik.LorneNex.MonotonicityEnum.INCREASE, "")
                    Field.Add(String.Format("BreakPoint{0}_Format", breakPointsCount), AXISF1SharedOr("##0", iparameters), "")
                    Dim LabelAXIS2 As String = GET_TITLE_AXIS1(iparameters, scalingmode)
                    Field.Add(String.Format("BreakPoint{0}_Label", breakPointsCount), LabelAXIS2, "")

                    ScalingName = ""

                    Field.Add(String.Format("BreakPoint{0}_ScalingID", breakPointsCount), ScalingName, "")
                    Field.Add(String.Format("BreakPoint{0}_MinEdit", breakPointsCount), GET_AXIS1MIN(iparameters, scalingmode), "")
                    Field.Add(String.Format("BreakPoint{0}_MaxEdit", breakPointsCount), GET_AXIS1MAX(iparameters, scalingmode), "")
                    Field.Add(String.Format("BreakPoint{0}_Unit", breakPointsCount), GET_AXIS1UNI(iparameters, scalingmode), "")

            End Select
        End If

        If breakPointsCount = 0 Then
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because its AXIS cannot be found", a2lchr.CharType, a2lchr.Name))
            Return False

        End If

        ' These flags are shared by curves and maps. IsArray and UseMaxSize default to True, and
        ' EquiSpaced comes only from the TELLARO ARRAY block.
        Field.Add("ELFVarType", Var_Type, "")
        Field.Add("Source", "", "")
        Field.Add("Signed", Var_Signed, "")
        Field.Add("Validated", False, "")

        Field.Add("IsArray", IsArraySharedOr(True, iparameters), "")
        Field.Add("UseMaxSize", UseMAxSizeSharedOr(True, iparameters), "")
        Field.Add("ASAP3UsesELFAddress", IsASAP3addressing(iparameters), "")
        Field.Add("EquiSpaced", IsEquiSpaced(iparameters), "")
        Field.Add("Exportable", ExportableSharedOr(iparameters), "")
        Field.Add("Open", OpenSharedOr(iparameters), "")

        ' The table follows the breakpoint count: 1 gives CalibrationCurves and 2 gives
        ' CalibrationMaps. Each is checked against its own pre-import snapshot before the insert.
        Dim tablename As String = ""
        If breakPointsCount = 1 Then
            tablename = "CalibrationCurves"
            If FactoryNameOfCalibrationCurves.Contains(FactoryName) Then
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", tablename, FactoryName))
                Return False

            End If
        ElseIf breakPointsCount = 2 Then
            tablename = "CalibrationMaps"
            If FactoryNameOfCalibrationMaps.Contains(FactoryName) Then
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", tablename, FactoryName))
                Return False

            End If

        Else
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to import the {0} variable {1} because the number of axes ({2}) cannot be managed in ECT", a2lchr.CharType, a2lchr.Name, breakPointsCount))
            Return False

        End If

        If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists(tablename, "", TypeCode.String, "", Field) = False Then
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", tablename, FactoryName))
            Return False
        Else
            If breakPointsCount = 1 Then
                NRecsImported.DeletedCount += 1
            ElseIf breakPointsCount = 2 Then
                NRecsImported.SkippedCount += 1
            End If
        End If

        Return True

    End Function


    ''' <summary>
    ''' Adds ref to the queue unless it is empty or already present, so each name appears once, in
    ''' insertion order.
    ''' </summary>
    Private Sub DoTheListOFSharedVariableAxesAxes(ByVal FactoryNamesOfSharedAxes As List(Of String), ByVal ref As String)
        If ref <> "" And Not FactoryNamesOfSharedAxes.Contains(ref) Then
            FactoryNamesOfSharedAxes.Add(ref)
        End If

    End Sub


    ''' <summary>
    ''' Returns the TELLARO notes or an empty string. When the block marks the notes as truncated,
    ''' an alert box is shown and the same text is logged on every call. Each writer and each group
    ''' insertion calls this once, so a truncated item raises one alert.
    ''' </summary>
    Private Function GET_NOTES(ByVal iParameters As A2LECTPArameters, ByVal FactoryName As String, ByRef errors As System.Text.StringBuilder) As String
        GET_NOTES = ""

        If iParameters.Exists And iParameters.Valid And iParameters.NOTES.Exists Then
            GET_NOTES = iParameters.NOTES.Notes
            If iParameters.NOTES.Truncated Then
                Generico.AlertOk(Nothing, String.Format("Notes of {0} truncated to 256 characters", FactoryName))
                errors.AppendLine("")
                errors.AppendLine((String.Format("Notes of {0} truncated to 256 characters", FactoryName)))

            End If
        End If
        Return GET_NOTES
    End Function

    ''' <summary>
    ''' ASAPName is empty unless a valid ASAP block supplies it. IsASAP3addressing below is True
    ''' only for ASAP3_compliant_Addr_Access.
    ''' </summary>
    Private Function GET_ASAPName(ByVal iParameters As A2LECTPArameters) As String
        GET_ASAPName = ""
        If iParameters.Exists And iParameters.Valid And iParameters.ASAP.Exists Then
            GET_ASAPName = iParameters.ASAP.Asapname
        End If
        Return GET_ASAPName
    End Function

    Private Function IsASAP3addressing(ByVal iParameters As A2LECTPArameters) As Boolean
        IsASAP3addressing = False
        If iParameters.Exists And iParameters.Valid And iParameters.ASAP.Exists Then
            IsASAP3addressing = (iParameters.ASAP.Asap3address = GallaNor.ASAP3_ADDRESS_ENUM.ASAP3_compliant_Addr_Access)
        End If
        Return IsASAP3addressing
    End Function



    ''' <summary>
    ''' Display names default to the A2L DisplayName, and a TELLARO DISPLAY_IDENTIFIER replaces it
    ''' for language index whichl, which callers pass as 0 and 1. The three overloads differ only in
    ''' node type.
    ''' </summary>
    Private Function GET_DISPLAY_VARIBAL_IDENTIFIER(ByVal a2lchar As A2LCHARACTERISTIC, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = CType(a2lchar, A2LADDRESS).DisplayName
        If iParameters.Exists And iParameters.Valid And iParameters.DISPLAY_IDENTIFIER.Exists Then
            retval = iParameters.DISPLAY_IDENTIFIER.DisplayIdentifier(whichl)
        End If
        Return retval
    End Function
    Private Function GET_DISPLAY_AXIS_IDENTIFIER(ByVal a2lAxis As A2LAXIS_PTS, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = CType(a2lAxis, A2LADDRESS).DisplayName
        If iParameters.Exists And iParameters.Valid And iParameters.DISPLAY_IDENTIFIER.Exists Then
            retval = iParameters.DISPLAY_IDENTIFIER.DisplayIdentifier(whichl)
        End If
        Return retval
    End Function
    Private Function GET_DISPLAY_MEAS_IDENTIFIER(ByVal A2lMeas As A2LMEASUREMENT, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = CType(A2lMeas, A2LADDRESS).DisplayName
        If iParameters.Exists And iParameters.Valid And iParameters.DISPLAY_IDENTIFIER.Exists Then
            retval = iParameters.DISPLAY_IDENTIFIER.DisplayIdentifier(whichl)
        End If
        Return retval
    End Function
    ''' <summary>
    ''' The GET_DESCRIPTION overloads follow the same rule, with the A2L description as the default.
    ''' The group overload is called for every language index up to extern_UltimoIndicelingua.
    ''' </summary>
    Private Function GET_DESCRIPTION(ByVal agroup As A2LGROUP, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = agroup.Description
        If iParameters.Exists And iParameters.Valid And iParameters.DESCRIPTION.Exists Then
            retval = iParameters.DESCRIPTION.Description(whichl)
        End If
        Return retval
    End Function
    Private Function GET_DESCRIPTION(ByVal a2lchar As A2LCHARACTERISTIC, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = CType(a2lchar, A2LADDRESS).Description
        If iParameters.Exists And iParameters.Valid And iParameters.DESCRIPTION.Exists Then
            retval = iParameters.DESCRIPTION.Description(whichl)
        End If
        Return retval
    End Function
    Private Function GET_DESCRIPTION(ByVal a2laxispts As A2LAXIS_PTS, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = CType(a2laxispts, A2LADDRESS).Description
        If iParameters.Exists And iParameters.Valid And iParameters.DESCRIPTION.Exists Then
            retval = iParameters.DESCRIPTION.Description(whichl)
        End If
        Return retval
    End Function
    Private Function GET_DESCRIPTION(ByVal A2lMeas As A2LMEASUREMENT, ByVal iParameters As A2LECTPArameters, ByVal whichl As Integer) As String
        Dim retval As String = CType(A2lMeas, A2LADDRESS).Description
        If iParameters.Exists And iParameters.Valid And iParameters.DESCRIPTION.Exists Then
            retval = iParameters.DESCRIPTION.Description(whichl)
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Groups are visible unless a GROUP_VISIBILITY block says otherwise.
    ''' </summary>
    Private Function IsVisible(ByVal agroup As A2LGROUP, ByVal iParameters As A2LECTPArameters) As Boolean
        Dim retval As Boolean = True
        If iParameters.Exists And iParameters.Valid And iParameters.GROUP_VISIBILITY.Exists Then
            retval = iParameters.GROUP_VISIBILITY.Visible
        End If
        Return retval
    End Function

    ''' <summary>
    ''' A valid TELLARO block replaces the A2L name with ECT_ID, but group membership and reference
    ''' lookups still use the A2L name.
    ''' </summary>
    Private Function GetName_Of_ASAPValue(ByVal a2lchar As A2LCHARACTERISTIC, ByVal iParameters As A2LECTPArameters) As String
        Dim retval As String = CType(a2lchar, A2LNAMEDNODE).Name
        If iParameters.Exists And iParameters.Valid And iParameters.Exists Then
            retval = iParameters.ECT_ID
        End If
        Return retval
    End Function
    ''' <summary>
    ''' Same name rule as GetName_Of_ASAPValue, applied to axis points here and to measurements
    ''' below.
    ''' </summary>
    Private Function GetName_Of_ASAPAxis(ByVal a2lAxis As A2LAXIS_PTS, ByVal iParameters As A2LECTPArameters) As String
        Dim retval As String = CType(a2lAxis, A2LNAMEDNODE).Name
        If iParameters.Exists And iParameters.Valid And iParameters.Exists Then
            retval = iParameters.ECT_ID
        End If
        Return retval
    End Function
    Private Function GetName_Of_ASAPCHANNEL(ByVal A2lMeas As A2LMEASUREMENT, ByVal iParameters As A2LECTPArameters) As String
        Dim retval As String = CType(A2lMeas, A2LNAMEDNODE).Name
        If iParameters.Exists And iParameters.Valid And iParameters.Exists Then
            retval = iParameters.ECT_ID
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Writes a VALUE characteristic. When GetRetype flags a channel (VARIABLE_TYPE 0 to 2) it
    ''' becomes a Channels row, with group membership from REF_MEASUREMENT. Otherwise it becomes a
    ''' CalibrationValues row typed by GetRetype, NumericValueType by default. The record-layout
    ''' value type gives ELFVarType, Signed and, for calibration values, NByteSingleValue.
    ''' </summary>
    Private Function Import_Curve(ByVal a2lchr As A2LCHARACTERISTIC, ByVal iparameters As A2LECTPArameters, ByVal CalibrationTypeID As String, ByVal grouplist As List(Of A2LGROUP), ByVal VariableGroups As Dictionary(Of String, String), ByRef Errors As System.Text.StringBuilder, ByRef NRecsImported As CalibrationImporter.ImportCounter) As Boolean

        Dim Var_Type As CommonModuleAC.ELFVarTypeS
        Dim NByte As Integer

        Dim scalingmode As Boolean = False
        Dim CompuMethod As A2LCOMPU_METHOD = CType(a2lchr, A2LCONVERSION_REF).RefCompuMethod
        Dim ScalingName As String = GET_CURRENT_SCALING(iparameters, scalingmode)
        Dim ScalingID As String = GET_CONVEROTION_NAME(CompuMethod, ScalingName)

        Dim nc_valuttype As System.Type = ReturnTypeForValues_IfCharIsValid(a2lchr)
        Dim Var_Signed As Boolean = False
        ElfVarTypeFromType(nc_valuttype, Var_Type, Var_Signed)

        Dim FnctIDType As Boolean = False
        ' FnctIDType receives the channel flag from GetRetype. Type holds the ECT type used only
        ' in the calibration-value branch.
        Dim Type As Integer = CInt(GetRetype(iparameters, CALIBRATION_VARIABLE_ECT_TYPE.NumericValueType, FnctIDType))

        Dim Field As New ECTDbClassLibrary.ZenbeDor.FieldToAdd
        Dim FactoryName As String = GetName_Of_ASAPValue(a2lchr, iparameters)
        If FnctIDType Then
            Dim groupNames As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2lchr.Name, a2lchr.RefFunctions, grouplist, VariableGroups, True)

            Errors.AppendLine("")
            Errors.AppendLine("Adding numeric variable to channel list " & FactoryName & "...")

            NByte = NBYteSharedOr(a2lchr.getSize, iparameters)
            Dim NbyteSingleValue As Integer = NByteSinglevalueSharedOr(NByte, iparameters)

            Dim ChannelType As Short
            ' Channel type code: sizes 1, 2, 4 and 8 take the signed or unsigned representation
            ' chosen by Var_Signed, and any other size takes FLOAT_. A TELLARO representation
            ' overrides either. For the integer sizes, a TUNING block then adds 1 to the code.
            ' Example: an unsigned 2-byte value with a TUNING block stores the UNSIGNED_ code plus
            ' 1.
            Select Case NByte
                Case 1, 2, 4, 8
                    If Var_Signed Then
                        ChannelType = CShort(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.SIGNED_, iparameters))
                    Else
                        ChannelType = CShort(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.UNSIGNED_, iparameters))
                    End If
                    If iparameters.Exists And iparameters.Valid And iparameters.TUNING.Exists Then
                        ChannelType += 1S
                    End If
                Case Else
                    ChannelType = CShort(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.FLOAT_, iparameters))
            End Select

            Field.Add("TabAdr", 0, "")
            Field.Add("FactoryName", FactoryName, "")
            For i = 1 To 2
                Field.Add("VarNameL" & Trim(Str(i - 1)), GET_DISPLAY_VARIBAL_IDENTIFIER(a2lchr, iparameters, i - 1), "")
                Field.Add("DescL" & Trim(Str(i - 1)), GET_DESCRIPTION(a2lchr, iparameters, i - 1), "")
            Next
            Field.Add("ASAPName", GET_ASAPName(iparameters), "")
            Field.Add("Notes", GET_NOTES(iparameters, FactoryName, Errors), "")
            Field.Add("GroupID", String.Join(";", groupNames.ToArray), "")
            Field.Add("Type", ChannelType, "")
            Field.Add("IsArray", IsArraySharedOr(False, iparameters), "")
            Field.Add("UseMaxSize", UseMAxSizeSharedOr(False, iparameters), "")
            Field.Add("Address", "0x0", "")
            Field.Add("Source", "", "")
            Field.Add("ELFVarType", Var_Type, "")
            Field.Add("Validated", False, "")
            Field.Add("NByte", NBYteSharedOr(NByte, iparameters), "")
            Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(NByte, iparameters), "")
            Field.Add("Signed", Var_Signed, "")
            Field.Add("Channel_ScalingID", ScalingID, "")

            Field.Add("Format", FormatVarSharedOr(A2LFormatToNetFormat(CType(a2lchr, A2LCONVERSION_REF).Format), iparameters), "")
            Field.Add("Unit", CompuMethod.Unit, "")


            Field.Add("Min", CType(a2lchr, A2LCONVERSION_REF).LowerLimit, "")
            Field.Add("Max", CType(a2lchr, A2LCONVERSION_REF).UpperLimit, "")

            Field.Add("MinGraph", GET_MIN_DISPLAY_VALUE(iparameters), "")
            Field.Add("MaxGraph", GET_STEP_SIZE(iparameters), "")

            Field.Add("CorrectionType", GET_CORRECTION_TYPE(iparameters), "")
            Field.Add("Default", GET_DEFAULT_VALUE_IF_DISABLED(iparameters), "")
            Field.Add("WriteDefaultValueIfDisabled", IsWriteIfDisabled(iparameters), "")

            Field.Add("Logger", LoggerEnableSharedOr(iparameters), "")
            Field.Add("LoggerNBytes", LoggerNByteSingleValueSharedOr(iparameters), "")
            Field.Add("LoggerMaxPer", LoggerPeriodSharedOr(iparameters), "")
            Field.Add("Exportable", ExportableSharedOr(iparameters), "")
            Field.Add("Open", OpenSharedOr(iparameters), "")

            If Not FactoryNameOfChannels.Contains(FactoryName) Then
                If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("Channels", "", TypeCode.String, "", Field) = False Then
                    Errors.AppendLine("")
                    Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", "Channels", FactoryName))
                    Return False
                Else
                    NRecsImported.ChannelCount += 1
                    Return True
                End If
            Else
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", "Channels", FactoryName))
                Return False

            End If

        Else
            Dim groupNames As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2lchr.Name, a2lchr.RefFunctions, grouplist, VariableGroups, False)

            Dim subtype As Integer = 0
            ' A checksum takes its subtype from TELLARO, with 1 as the default, and carries no
            ' scaling.
            If Type = CALIBRATION_VARIABLE_ECT_TYPE.ChecksumType Then
                subtype = GetChecksumSubType(iparameters, 1)
                ScalingID = ""
            End If

            Errors.AppendLine("")
            Errors.AppendLine("Adding numeric variable to calibration value list " & FactoryName & "...")


            Field.Add("FactoryName", FactoryName, "")
            For i = 1 To 2
                Field.Add("VarNameL" & Trim(Str(i - 1)), GET_DISPLAY_VARIBAL_IDENTIFIER(a2lchr, iparameters, i - 1), "")
                Field.Add("DescL" & Trim(Str(i - 1)), GET_DESCRIPTION(a2lchr, iparameters, i - 1), "")
            Next
            Field.Add("ASAPName", GET_ASAPName(iparameters), "")
            Field.Add("Notes", GET_NOTES(iparameters, FactoryName, Errors), "")
            Field.Add("CalibrationTypeID", CalibrationTypeID, "")
            Field.Add("Address", "0x0", "")
            Field.Add("OffsetByte", 0, "")
            Field.Add("OffsetBit", 0, "")
            Field.Add("GroupID", String.Join(";", groupNames.ToArray), "")
            Field.Add("Type", Type, "")

            Field.Add("NByte", NBYteSharedOr(a2lchr.getSize, iparameters), "")


            ' NByteSingleValue defaults to Marshal.SizeOf of the layout value type, for example 4
            ' for a ULONG mapped to UInt32. NByte defaults to getSize of the whole characteristic.
            Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(System.Runtime.InteropServices.Marshal.SizeOf(nc_valuttype), iparameters), "")


            Field.Add("NBit", 0, "")
            Field.Add("Signed", Var_Signed, "")
            Field.Add("Var_ScalingID", ScalingID, "")
            Field.Add("Var_FormulaID", GET_CURRENT_FORMULA(iparameters, scalingmode), "")

            ' Text and checksum types start from an empty format, while numeric types convert the
            ' A2L FORMAT string, for example %6.2 to ##0.00. A FORMATVAR block overrides every
            ' case.
            Select Case Type
                Case CALIBRATION_VARIABLE_ECT_TYPE.AsciiStreamType, CALIBRATION_VARIABLE_ECT_TYPE.AsciiStringType
                    Field.Add("Var_Format", FormatVarSharedOr("", iparameters), "")
                Case CALIBRATION_VARIABLE_ECT_TYPE.ChecksumType
                    Field.Add("Var_Format", FormatVarSharedOr("", iparameters), "")
                Case Else
                    Field.Add("Var_Format", FormatVarSharedOr(A2LFormatToNetFormat(CType(a2lchr, A2LCONVERSION_REF).Format), iparameters), "")
            End Select


            Field.Add("Var_Unit", CType(a2lchr, A2LCONVERSION_REF).Unit, "")


            Field.Add("Var_Min", CType(a2lchr, A2LRECORD_LAYOUT_REF).LowerLimitEx, "")
            Field.Add("Var_Max", CType(a2lchr, A2LRECORD_LAYOUT_REF).UpperLimitEx, "")

            Field.Add("Var_MinEdit", CType(a2lchr, A2LCONVERSION_REF).LowerLimit, "")
            Field.Add("Var_MaxEdit", CType(a2lchr, A2LCONVERSION_REF).UpperLimit, "")
            Field.Add("Validated", False, "")
            Field.Add("SubType", subtype, "")

            Field.Add("IsArray", IsArraySharedOr(False, iparameters), "")
            Field.Add("UseMaxSize", UseMAxSizeSharedOr(False, iparameters), "")
            Field.Add("ELFVarType", Var_Type, "")
            Field.Add("Source", "", "")
            Field.Add("Exportable", ExportableSharedOr(iparameters), "")
            Field.Add("Open", OpenSharedOr(iparameters), "")
            Field.Add("ASAP3UsesELFAddress", IsASAP3addressing(iparameters), "")

            ' Var_RepresentationType follows the sign of the layout type unless a TELLARO
            ' REPRESENTATION overrides it. Unlike channels, no 1 is added for TUNING.
            Dim axismode1 As Integer
            If Var_Signed Then
                axismode1 = CInt(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.SIGNED_, iparameters))
            Else
                axismode1 = CInt(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.UNSIGNED_, iparameters))
            End If
            Field.Add("Var_RepresentationType", axismode1, "")

            If Not FactoryNameOfCalibrationValues.Contains(FactoryName) Then

                If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("CalibrationValues", "", TypeCode.String, "", Field) = False Then

                    Errors.AppendLine("")
                    Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", "CalibrationValues", FactoryName))
                    Return False
                End If
                NRecsImported.UpdatedCount += 1
            Else
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", "CalibrationValues", FactoryName))
                Return False

            End If

            Return True

        End If
    End Function

    ''' <summary>
    ''' Each *SharedOr helper returns the TELLARO value when its block exists and is valid, and
    ''' otherwise the default passed in from the A2L data.
    ''' </summary>
    Private Function IsArraySharedOr(ByVal DefaultValue As Boolean, ByVal iParameters As A2LECTPArameters) As Boolean
        If iParameters.Exists And iParameters.Valid And iParameters.STRUCTUREVAR.Exists Then
            Return iParameters.STRUCTUREVAR.IsArray
        Else
            Return DefaultValue
        End If
    End Function

    Private Function UseMAxSizeSharedOr(ByVal DefaultValue As Boolean, ByVal iParameters As A2LECTPArameters) As Boolean
        If iParameters.Exists And iParameters.Valid And iParameters.STRUCTUREVAR.Exists Then
            Return iParameters.STRUCTUREVAR.UseMaxSize
        Else
            Return DefaultValue
        End If
    End Function

    Private Function NByteSinglevalueSharedOr(ByVal Singlevalue As Integer, ByVal iParameters As A2LECTPArameters) As Integer
        If iParameters.Exists And iParameters.Valid And iParameters.STRUCTUREVAR.Exists Then
            Return iParameters.STRUCTUREVAR.NByteSinglevalue
        Else
            Return Singlevalue
        End If
    End Function
    Private Function NBYteSharedOr(ByVal Singlevalue As Integer, ByVal iParameters As A2LECTPArameters) As Integer
        If iParameters.Exists And iParameters.Valid And iParameters.STRUCTUREVAR.Exists Then
            Return iParameters.STRUCTUREVAR.NByte
        Else
            Return Singlevalue
        End If
    End Function

    ''' <summary>
    ''' Unlike the *SharedOr helpers there is no A2L fallback, so without a UNIT block the unit is
    ''' empty.
    ''' </summary>
    Private Function getVarUnit(ByVal iparameters As A2LECTPArameters) As String
        If iparameters.Exists And iparameters.Valid And iparameters.UNIT.Exists Then
            Return iparameters.UNIT.Unit
        Else
            Return ""
        End If
    End Function


    Private Function FormatVarSharedOr(ByVal dataVarFormat As String, ByVal iParameters As A2LECTPArameters) As String
        If iParameters.Exists And iParameters.Valid And iParameters.FORMATVAR.Exists Then
            Return iParameters.FORMATVAR.Var_format
        Else
            Return dataVarFormat
        End If
    End Function

    ''' <summary>
    ''' AXISF0 reads Axis1_format and AXISF1 reads Axis2_format. A FORMATVAR block therefore
    ''' replaces the formats of the value and of both axes together.
    ''' </summary>
    Private Function AXISF0SharedOr(ByVal dataAxisFormat As String, ByVal iParameters As A2LECTPArameters) As String
        If iParameters.Exists And iParameters.Valid And iParameters.FORMATVAR.Exists Then
            Return iParameters.FORMATVAR.Axis1_format
        Else
            Return dataAxisFormat
        End If
    End Function
    Private Function AXISF1SharedOr(ByVal dataAxisFormat As String, ByVal iParameters As A2LECTPArameters) As String
        If iParameters.Exists And iParameters.Valid And iParameters.FORMATVAR.Exists Then
            Return iParameters.FORMATVAR.Axis2_format
        Else
            Return dataAxisFormat
        End If
    End Function


    ''' <summary>
    ''' Writes an AXIS_PTS as a CalibrationSharedAxes row, reading TELLARO from the node again. A
    ''' FactoryName already in the device is neither inserted nor reported, and the method still
    ''' returns True, unlike the other Import_* methods.
    ''' </summary>
    Private Function Import_Shared_AXIS(ByVal a2laxis As A2LAXIS_PTS, ByVal CalibrationTypeID As String, ByVal grouplist As List(Of A2LGROUP), ByVal VariableGroups As Dictionary(Of String, String), ByRef FactoryNamesOfSharedAxes As List(Of String), ByRef Errors As System.Text.StringBuilder, ByRef NRecsImported As CalibrationImporter.ImportCounter) As Boolean
        If a2laxis Is Nothing Then Return False

        ' The TELLARO block is read afresh from the node's IF_DATA children, the same way
        ' ImportA2lToDatabase reads it.
        Dim iParameters As New A2LECTPArameters()
        If a2laxis.Childs IsNot Nothing Then
            For Each child As A2LNODE In a2laxis.Childs
                If TypeOf child Is A2LIF_DATA Then
                    Dim a2lifdata As A2LIF_DATA = CType(child, A2LIF_DATA)
                    If a2lifdata.Name = "TELLARO" Then
                        iParameters.Get_Values_From_IF_DATA_TELLARO_Content(CType(a2lifdata, A2LUNSUPPORTEDNODE).Content)
                    End If
                End If
            Next
        End If

        Dim scalingmode As Boolean = False
        ' A shared axis takes its scaling and formula from the first-breakpoint TELLARO fields
        ' (Brk1).
        Dim ScalingName As String = GET_CURRENT_SCALING_FOR_BREAKPOINT0(iParameters, scalingmode)

        Dim CompuMethod As A2LCOMPU_METHOD = CType(a2laxis, A2LCONVERSION_REF).RefCompuMethod
        Dim ScalingID As String = GET_CONVEROTION_NAME(CompuMethod, ScalingName)

        Dim grouplistnames As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2laxis.Name, a2laxis.RefFunctions, grouplist, VariableGroups, False)
        Dim FactoryName As String = GetName_Of_ASAPAxis(a2laxis, iParameters)

        ' The conversion and monotony checks run after ScalingID has already been computed, and
        ' the monotony check may show the prompt. A rejection returns False before any field is
        ' built.
        If IsCompuMethodSupported(CompuMethod, Errors) = False Then
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to import the AXIS {0} because its COMPU METHOD is not IDENTICAL or RAT FUNC with 4 parameters", a2laxis.Name))
            Return False

        End If

        If CheckMonotony(Errors, "", a2laxis.Monotony, CType(a2laxis, bravelia.ASAP2.A2LNAMEDNODE).Name) = False Then
            Return False
        End If


        Errors.AppendLine("")
        Errors.AppendLine("Adding shared axis " & FactoryName & "...")
        Dim Field As New ECTDbClassLibrary.ZenbeDor.FieldToAdd

        Field.Add("FactoryName", FactoryName, "")
        For i = 1 To 2
            Field.Add("VarNameL" & Trim(Str(i - 1)), GET_DISPLAY_AXIS_IDENTIFIER(a2laxis, iParameters, i - 1), "")
            Field.Add("DescL" & Trim(Str(i - 1)), GET_DESCRIPTION(a2laxis, iParameters, i - 1), "")
        Next
        Field.Add("ASAPName", GET_ASAPName(iParameters), "")
        Field.Add("Notes", GET_NOTES(iParameters, FactoryName, Errors), "")
        Field.Add("CalibrationTypeID", CalibrationTypeID, "")

        ' The element size decides the stored type: 1 byte gives SharedAxisByteType and 2 bytes
        ' SharedAxisWordType, and other sizes are rejected. The same size is the default
        ' NByteSingleValue.
        Dim excod As Integer = GetDimAsseCondivisioCurveOfMaps(a2laxis)

        If excod = 1 Then
            Field.Add("Type", CALIBRATION_VARIABLE_ECT_TYPE.SharedAxisByteType, "")

        ElseIf excod = 2 Then
            Field.Add("Type", CALIBRATION_VARIABLE_ECT_TYPE.SharedAxisWordType, "")

        Else
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to import the AXIS variable {0} because the element size is neither 1 nor 2", FactoryName))
            Return False
        End If


        Field.Add("Address", "0x0", "")
        Field.Add("OffsetByte", 0, "")
        Field.Add("OffsetBit", 0, "")
        Field.Add("GroupID", String.Join(";", grouplistnames.ToArray), "")

        Field.Add("NByte", NBYteSharedOr(a2laxis.getSize, iParameters), "")
        Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(excod, iParameters), "")

        Dim nc_valuttype As System.Type = ReturnTypeForValuesOfAxes(a2laxis)
        Dim Var_Type As CommonModuleAC.ELFVarTypeS
        Dim Var_Signed As Boolean = False
        ElfVarTypeFromType(nc_valuttype, Var_Type, Var_Signed)

        ' All axis data goes into BreakPoint1 fields. The count comes from MaxAxisPoints, the
        ' format from AXISF0SharedOr, and the limits follow the same pattern as internal axes.
        Field.Add("BreakPoint1_Count", a2laxis.MaxAxisPoints, "")
        Field.Add("BreakPoint1_ScalingID", ScalingID, "")
        Field.Add("BreakPoint1_Format", AXISF0SharedOr(A2LFormatToNetFormat(CType(a2laxis, A2LCONVERSION_REF).Format), iParameters), "")
        Field.Add("BreakPoint1_Unit", CType(a2laxis, A2LCONVERSION_REF).Unit, "")
        Field.Add("BreakPoint1_Min", CType(a2laxis, A2LRECORD_LAYOUT_REF).LowerLimitEx, "")
        Field.Add("BreakPoint1_Max", CType(a2laxis, A2LRECORD_LAYOUT_REF).UpperLimitEx, "")

        Field.Add("BreakPoint1_MinEdit", CType(a2laxis, A2LCONVERSION_REF).LowerLimit, "")
        Field.Add("BreakPoint1_MaxEdit", CType(a2laxis, A2LCONVERSION_REF).UpperLimit, "")
        Field.Add("BreakPoint1_FormulaID", GET_CURRENT_FORMULA_FOR_BREAKPOINT0(iParameters, scalingmode), "")

        ' GET_TITLE_AXIS0 sets scalingmode to whether the ARRAY block exists. When it does, its
        ' label is used even if empty. Otherwise InputQuantity is used, unless it is
        ' NO_INPUT_QUANTITY.
        Dim LabelAXIS1 As String = GET_TITLE_AXIS0(iParameters, scalingmode)
        If scalingmode = True Then

            Field.Add("BreakPoint1_Label", LabelAXIS1, "")

        Else
            If a2laxis.InputQuantity <> "NO_INPUT_QUANTITY" Then
                Field.Add("BreakPoint1_Label", a2laxis.InputQuantity, "")
            Else
                Field.Add("BreakPoint1_Label", "", "")
            End If
        End If

        Dim ffisrefh As Boolean = False
        Dim REFERENCECHANNEL As String = GET_REF_AXIS_0(iParameters, ffisrefh)
        ' The reference, whether from TELLARO or from InputQuantity, is queued for the final
        ' measurement pass; an empty one is ignored.
        If ffisrefh Then
            Field.Add("BreakPoint1_ReferenceChannel", REFERENCECHANNEL, "")
            DoTheListOFSharedVariableAxesAxes(FactoryNamesOfSharedAxes, REFERENCECHANNEL)

        Else
            If a2laxis.InputQuantity <> "NO_INPUT_QUANTITY" Then
                Field.Add("BreakPoint1_ReferenceChannel", a2laxis.InputQuantity, "")
                DoTheListOFSharedVariableAxesAxes(FactoryNamesOfSharedAxes, a2laxis.InputQuantity)
            Else
                Field.Add("BreakPoint1_ReferenceChannel", "", "")
            End If
        End If
        Field.Add("BreakPoint1_Monotonicity", LandaVik.LorneNex.MonotonicityEnum.INCREASE, "")

        Field.Add("Signed", Var_Signed, "")
        Field.Add("Validated", False, "")
        Field.Add("IsArray", IsArraySharedOr(True, iParameters), "")
        Field.Add("UseMaxSize", UseMAxSizeSharedOr(True, iParameters), "")
        Field.Add("ELFVarType", Var_Type, "")
        Field.Add("Source", "", "")
        Field.Add("ASAP3UsesELFAddress", IsASAP3addressing(iParameters), "")
        Field.Add("Exportable", ExportableSharedOr(iParameters), "")
        Field.Add("Open", OpenSharedOr(iParameters), "")


        If Not FactoryNameOfCalibrationSharedAxes.Contains(FactoryName) Then

            If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("CalibrationSharedAxes", "", TypeCode.String, "", Field) Then
                NRecsImported.WarningCount += 1
            Else
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", "CalibrationSharedAxes", FactoryName))
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Converts an A2L format %Length.Layout into a .NET custom numeric format with Layout zeros
    ''' after the point, padded on the left with '#' up to Length characters. Example: %8.3 splits
    ''' into %8 and 3, giving 0.000 (5 characters) padded to ###0.000. A bare % gives 0. A part that
    ''' does not parse is logged and keeps its default, Length 1 or zero decimals.
    ''' </summary>
    Private Function A2LFormatToNetFormat(ByVal infoVarFormat As String) As String
        Dim NewlyDim As Integer = 1
        Dim newdeceml As Integer = 0
        Dim areas() As String = infoVarFormat.Split(New Char() {"."c})
        If areas.Length > 0 Then
            If areas(0) = "%" Then
                NewlyDim = 1
            Else
                Try
                    NewlyDim = CInt(areas(0).Trim(New Char() {"%"c}))
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
            End If
        Else
            Return "#0"
        End If
        If areas.Length > 1 Then
            Try
                newdeceml = CInt(areas(1))
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrintError(ex.Message)
            End Try
        End If

        Dim vrri As String = "0"
        If newdeceml > 0 Then
            vrri = vrri & "." & New String("0"c, newdeceml)
        End If
        ' The padding counts the point and the decimals, so a Length no longer than the decimal
        ' part adds no '#'. Example: %2.3 stays 0.000.
        If vrri.Length < NewlyDim Then vrri = New String("#"c, (NewlyDim - vrri.Length)) & vrri
        Return vrri
    End Function

    ''' <summary>
    ''' Returns the element size in bytes from the first FncValues or AxisPts layout entry, by its
    ''' integer DataType: 0 gives 1, 1 to 3 give 2, 4 to 6 give 4, and 7 to 9 give 8. Any other
    ''' value moves on to the next entry, and no usable entry gives 1. AxisIdx is not checked here,
    ''' unlike ReturnTypeForValuesOfAxes.
    ''' </summary>
    Private Function GetDimAsseCondivisioCurveOfMaps(ByVal A2lAxe As A2LAXIS_PTS) As Short
        Dim lays As System.Collections.IEnumerable = CType(A2lAxe, bravelia.ASAP2.A2LRECORD_LAYOUT_REF).RefRecordLayout.LayoutEntries
        For Each lay In lays
            Dim dartpC As Integer
            If TypeOf lay Is A2LRECORD_LAYOUT.FncValuesLayoutDesc Then
                Dim FncLay = CType(lay, A2LRECORD_LAYOUT.FncValuesLayoutDesc)
                dartpC = FncLay.DataType
            ElseIf TypeOf lay Is A2LRECORD_LAYOUT.AxisPtsLayoutDesc Then
                Dim AxisLay = CType(lay, A2LRECORD_LAYOUT.AxisPtsLayoutDesc)
                dartpC = AxisLay.DataType
            Else
                Continue For
            End If
            Select Case dartpC
                Case 0
                    Return 1
                Case 1
                    Return 2
                Case 2
                    Return 2
                Case 3
                    Return 2
                Case 4
                    Return 4
                Case 5
                    Return 4
                Case 7
                    Return 8
                Case 8
                    Return 8
                Case 6
                    Return 4
                Case 9
                    Return 8
            End Select
        Next
        Return 1

    End Function


    ''' <summary>
    ''' Maps the axis-points layout entry with AxisIdx 0 to the .NET type of the same width and
    ''' sign. An unlisted DataType continues the search, and with no match Byte is returned.
    ''' </summary>
    Private Function ReturnTypeForValuesOfAxes(ByVal axe As A2LAXIS_PTS) As System.Type

        Dim lays As System.Collections.IEnumerable = CType(axe, bravelia.ASAP2.A2LRECORD_LAYOUT_REF).RefRecordLayout.LayoutEntries
        For Each lay In lays
            If TypeOf lay Is A2LRECORD_LAYOUT.AxisPtsLayoutDesc Then
                Dim FncLay = CType(lay, A2LRECORD_LAYOUT.AxisPtsLayoutDesc)
                If FncLay.AxisIdx = 0 Then
                    Select Case FncLay.DataType
                        Case DATA_TYPE.UBYTE
                            Return GetType(System.Byte)
                        Case DATA_TYPE.SBYTE
                            Return GetType(System.SByte)
                        Case DATA_TYPE.UWORD
                            Return GetType(System.UInt16)
                        Case DATA_TYPE.SWORD
                            Return GetType(System.Int16)
                        Case DATA_TYPE.ULONG
                            Return GetType(System.UInt32)
                        Case DATA_TYPE.SLONG
                            Return GetType(System.Int32)
                        Case DATA_TYPE.A_UINT64
                            Return GetType(System.UInt64)
                        Case DATA_TYPE.A_INT64
                            Return GetType(System.Int64)
                        Case DATA_TYPE.FLOAT32_IEEE
                            Return GetType(System.Single)
                        Case DATA_TYPE.FLOAT64_IEEE
                            Return GetType(System.Double)
                    End Select
                End If
            End If
        Next

        Return GetType(System.Byte)
    End Function

    ''' <summary>
    ''' Same mapping for the function-values entry (AxisIdx -1) of a characteristic, with Byte as
    ''' the fallback, which callers then size as 1 byte.
    ''' </summary>
    Private Function ReturnTypeForValues_IfCharIsValid(ByVal characteristic As A2LCHARACTERISTIC) As System.Type

        Dim lays As System.Collections.IEnumerable = CType(characteristic, bravelia.ASAP2.A2LRECORD_LAYOUT_REF).RefRecordLayout.LayoutEntries
        For Each lay In lays
            If TypeOf lay Is A2LRECORD_LAYOUT.FncValuesLayoutDesc Then
                Dim FncLay = CType(lay, A2LRECORD_LAYOUT.FncValuesLayoutDesc)
                If FncLay.AxisIdx = -1 Then
                    Select Case FncLay.DataType
                        Case DATA_TYPE.UBYTE
                            Return GetType(System.Byte)
                        Case DATA_TYPE.SBYTE
                            Return GetType(System.SByte)
                        Case DATA_TYPE.UWORD
                            Return GetType(System.UInt16)
                        Case DATA_TYPE.SWORD
                            Return GetType(System.Int16)
                        Case DATA_TYPE.ULONG
                            Return GetType(System.UInt32)
                        Case DATA_TYPE.SLONG
                            Return GetType(System.Int32)
                        Case DATA_TYPE.A_UINT64
                            Return GetType(System.UInt64)
                        Case DATA_TYPE.A_INT64
                            Return GetType(System.Int64)
                        Case DATA_TYPE.FLOAT32_IEEE
                            Return GetType(System.Single)
                        Case DATA_TYPE.FLOAT64_IEEE
                            Return GetType(System.Double)
                    End Select
                End If
            End If
        Next

        Return GetType(System.Byte)
    End Function

    ''' <summary>
    ''' Chooses the ECT type code from the number of AXIS_DESCR children, whether any of them
    ''' references a shared AXIS_PTS, and the size of the function values. A non-zero ARRAY
    ''' calculation mode changes the code only for 1-byte values. 0 means unsupported, and values
    ''' wider than 2 bytes always give 0.
    ''' </summary>
    Private Function GetType_ForValues_AndAxis(ByVal characteristic As A2LCHARACTERISTIC, ByVal IParam As A2LECTPArameters) As Integer

        Dim valus_size As Integer = System.Runtime.InteropServices.Marshal.SizeOf(ReturnTypeForValues_IfCharIsValid(characteristic))

        Dim Count_Of_Breaks As Integer = 0
        Dim IsShared As Boolean = False

        If characteristic.Childs IsNot Nothing Then
            For Each child As A2LNODE In characteristic.Childs
                If TypeOf child Is A2LAXIS_DESCR Then
                    Count_Of_Breaks += 1
                    Dim axes As A2LAXIS_DESCR = CType(child, A2LAXIS_DESCR)
                    If axes.AxisPtsRef IsNot Nothing Then
                        IsShared = True
                    End If
                End If
            Next
        End If

        Dim ArrayModeExBreakPoint As Integer = 0
        If IParam.Exists And IParam.Valid And IParam.ARRAY.Exists Then
            ArrayModeExBreakPoint = CInt(IParam.ARRAY.ArrayAxisActiveBpCalculationMode)
        End If

        ' Codes with axis descriptions: one internal axis gives 2 or 7 for bytes and 4 for words,
        ' and two internal axes give 3 or 8, or 5. With a shared axis, one axis gives 62 or 67, or
        ' 64, and two give 63 or 68, or 65. Example: two axes, one of them shared, with UWORD
        ' values give 65.
        If Count_Of_Breaks = 1 Then
            If IsShared = False Then
                If valus_size = 1 Then
                    If ArrayModeExBreakPoint = 0 Then
                        Return 2
                    Else
                        Return 7
                    End If
                ElseIf valus_size = 2 Then
                    Return 4
                Else
                    Return 0 'not supported
                End If

            Else
                If valus_size = 1 Then
                    If ArrayModeExBreakPoint = 0 Then
                        Return 62
                    Else
                        Return 67
                    End If

                ElseIf valus_size = 2 Then
                    Return 64
                Else
                    Return 0 'not supported
                End If
            End If

        ElseIf Count_Of_Breaks = 2 Then
            If IsShared = False Then
                If valus_size = 1 Then
                    If ArrayModeExBreakPoint = 0 Then
                        Return 3
                    Else
                        Return 8
                    End If
                ElseIf valus_size = 2 Then
                    Return 5
                Else
                    Return 0 'not supported
                End If

            Else
                If valus_size = 1 Then
                    If ArrayModeExBreakPoint = 0 Then
                        Return 63
                    Else
                        Return 68
                    End If

                ElseIf valus_size = 2 Then
                    Return 65
                Else
                    Return 0 'not supported
                End If
            End If

        Else
            ' Without axis descriptions only CURVE is supported, through MatrixDim. Dimensions
            ' n,1,1 give 72 for bytes or 74 for words. Dimensions n,m,1 with m positive and not 1
            ' give 73 or 75.
            If characteristic.CharType = CHAR_TYPE.CURVE Then
                If characteristic.MatrixDim(0) > 0 And characteristic.MatrixDim(1) = 1 And characteristic.MatrixDim(2) = 1 Then
                    If valus_size = 1 Then
                        Return 72
                    End If
                    If valus_size = 2 Then
                        Return 74
                    End If
                    Return 0 'not supported
                End If
                If characteristic.MatrixDim(0) > 0 And characteristic.MatrixDim(1) > 0 And characteristic.MatrixDim(2) = 1 Then
                    If valus_size = 1 Then
                        Return 73
                    End If
                    If valus_size = 2 Then
                        Return 75
                    End If
                    Return 0 'not supported
                End If
            End If
            Return 0 'not supported

        End If


    End Function


    ''' <summary>
    ''' Writes one measurement as a Channels row. Size and sign come from the measurement's DataType
    ''' through getSizeInByte and ElfVarTypeFromDataType, not from a record layout, and group
    ''' membership uses REF_MEASUREMENT lists. It is called from the first pass and from the final
    ''' reference pass of ImportA2lToDatabase. A name already in the pre-import Channels snapshot is
    ''' reported and skipped.
    ''' </summary>
    Private Function Import_Measurement(ByVal a2lmeas As A2LMEASUREMENT, ByVal iParameters As A2LECTPArameters, ByVal grouplist As List(Of A2LGROUP), ByVal VariableGroups As Dictionary(Of String, String), ByRef NRecsImported As CalibrationImporter.ImportCounter, ByRef Errors As System.Text.StringBuilder) As Boolean

        Dim CCCFF As Boolean = False
        Dim CompuMethod As A2LCOMPU_METHOD = CType(a2lmeas, A2LCONVERSION_REF).RefCompuMethod
        Dim scalingName As String = GET_CURRENT_SCALING(iParameters, CCCFF)
        Dim ScalingID As String = GET_CONVEROTION_NAME(CompuMethod, scalingName)

        Dim groupNames As List(Of String) = ReturnTheNamesOf_Groups_a2lChartIsMemberOf(a2lmeas.Name, a2lmeas.RefFunctions, grouplist, VariableGroups, True)


        Dim FactoryName As String = GetName_Of_ASAPCHANNEL(a2lmeas, iParameters)

        Errors.AppendLine("")
        Errors.AppendLine("Adding numeric variable to channel list " & FactoryName & "...")

        Dim Field As New ECTDbClassLibrary.ZenbeDor.FieldToAdd
        Dim nc_valuttype As bravelia.Helpers.DATA_TYPE = a2lmeas.DataType

        Dim valnvbe As Integer = bravelia.Helpers.Extensions.getSizeInByte(nc_valuttype)
        Dim NByteTemp As Integer = valnvbe * 1
        Dim Var_Type As CommonModuleAC.ELFVarTypeS
        Dim Var_Signed As Boolean = False
        ElfVarTypeFromDataType(nc_valuttype, Var_Type, Var_Signed)

        Dim Type As Short
        ' Same type rule as the channel branch of Import_Curve: integer sizes take SIGNED_ or
        ' UNSIGNED_, plus 1 with a TUNING block, and other sizes take FLOAT_. Example: a 2-byte
        ' signed measurement without TELLARO data stores the SIGNED_ code.
        Select Case NByteTemp
            Case 1, 2, 4, 8
                If Var_Signed Then
                    Type = CShort(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.SIGNED_, iParameters))
                Else
                    Type = CShort(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.UNSIGNED_, iParameters))
                End If
                If iParameters.Exists And iParameters.Valid And iParameters.TUNING.Exists Then
                    Type += 1S
                End If
            Case Else
                Type = CShort(RepresentationTypeSharedOr(REPRESENTATION_TYPE_HEX_DBNUMBERS.FLOAT_, iParameters))
        End Select

        Field.Add("TabAdr", (0), "")

        Field.Add("FactoryName", FactoryName, "")
        For i = 1 To 2
            Field.Add("VarNameL" & Trim(Str(i - 1)), GET_DISPLAY_MEAS_IDENTIFIER(a2lmeas, iParameters, i - 1), "")
            Field.Add("DescL" & Trim(Str(i - 1)), GET_DESCRIPTION(a2lmeas, iParameters, i - 1), "")
        Next

        Field.Add("ASAPName", GET_ASAPName(iParameters), "")
        Field.Add("Notes", GET_NOTES(iParameters, FactoryName, Errors), "")

        Field.Add("GroupID", String.Join(";", groupNames.ToArray), "")

        Field.Add("Type", Type, "")

        Field.Add("IsArray", IsArraySharedOr(False, iParameters), "")
        Field.Add("UseMaxSize", UseMAxSizeSharedOr(False, iParameters), "")

        Field.Add("Address", "0x0", "")
        Field.Add("Source", "", "")
        Field.Add("ELFVarType", Var_Type, "")
        Field.Add("Validated", False, "")

        Field.Add("NByte", NBYteSharedOr(NByteTemp, iParameters), "")

        Field.Add("NByteSingleValue", NByteSinglevalueSharedOr(NByteTemp, iParameters), "")

        Field.Add("Signed", Var_Signed, "")
        Field.Add("Channel_ScalingID", ScalingID, "")

        Field.Add("Format", FormatVarSharedOr(A2LFormatToNetFormat(CType(a2lmeas, A2LCONVERSION_REF).Format), iParameters), "")
        Field.Add("Unit", CompuMethod.Unit, "")

        ' Min and Max take the A2L conversion limits. The graph range comes from the TELLARO
        ' DISPLAY block and is 0 to 0 without it.
        Field.Add("Min", CType(a2lmeas, A2LCONVERSION_REF).LowerLimit, "")
        Field.Add("Max", CType(a2lmeas, A2LCONVERSION_REF).UpperLimit, "")
        Field.Add("MinGraph", GET_MIN_DISPLAY_VALUE(iParameters), "")
        Field.Add("MaxGraph", GET_STEP_SIZE(iParameters), "")

        Field.Add("CorrectionType", GET_CORRECTION_TYPE(iParameters), "")
        Field.Add("Default", GET_DEFAULT_VALUE_IF_DISABLED(iParameters), "")
        Field.Add("WriteDefaultValueIfDisabled", IsWriteIfDisabled(iParameters), "")
        Field.Add("Logger", LoggerEnableSharedOr(iParameters), "")
        Field.Add("LoggerNBytes", LoggerNByteSingleValueSharedOr(iParameters), "")
        Field.Add("LoggerMaxPer", LoggerPeriodSharedOr(iParameters), "")

        Field.Add("Exportable", ExportableSharedOr(iParameters), "")
        Field.Add("Open", OpenSharedOr(iParameters), "")

        If Not FactoryNameOfChannels.Contains(FactoryName) Then
            If ActiveDevice.CurrentDevice.InsertRowAndReturnFalsIfRowWithTheSameIDAlreadyExists("Channels", "", TypeCode.String, "", Field) = False Then
                Errors.AppendLine("")
                Errors.AppendLine(String.Format("Unable to add the {0} variable {1}", "Channels", FactoryName))
                Return False
            End If
        Else
            Errors.AppendLine("")
            Errors.AppendLine(String.Format("Unable to add the {0} variable {1} because it already exists", "Channels", FactoryName))
            Return False
        End If
        ' The counter is incremented only after a successful insert, since both failure paths
        ' return before reaching it.
        NRecsImported.ChannelCount += 1
        Return True

    End Function

End Module

End Namespace
