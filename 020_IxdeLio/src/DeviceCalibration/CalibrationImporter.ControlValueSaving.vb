' Writes values edited in form controls (text boxes, numeric up-downs, double inputs and check
' boxes) back into a column of a DataRow, and reports whether the row was actually written. All
' four functions follow the same path. They exit early when the device database is not open and
' checked, or when the control registry is filling controls or updating rows. They then pick the
' registry list that matches the row's table and call SaveGridState. Next they compare the control
' value with the stored value according to the column's data type and write it only when it
' differs. The write also raises the device change flag and calls UpdateChangeFlagAndRefresh,
' unless NotificationsOnly is set. Finally RestoreGridState is called with the same list. With
' DisplayColor set, a difference is only shown by colouring the control blue (the check box
' version does nothing), and the row is left untouched.
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports LandaVik.DataSetUtilitiesModule
Imports LandaVik.StringModule
Imports GallaNor.MathModule


Namespace DeviceCalibration
Partial Module CalibrationImporter


    ''' <summary>
    ''' Data changes for text box
    ''' </summary>
    Public Function SaveTextValue(ByVal row As DataRow, ByVal propertyName As String, ByRef ValoretextBox As String, _
                                ByVal IsNumeric As Boolean, ByRef ForeColoretextBox As Drawing.Color, _
                                ByRef FormatiProgrammaticamenteModificati As Boolean, _
                                Optional ByVal DisplayColor As Boolean = False, Optional NotificationsOnly As Boolean = False) As Boolean
        ' Assigning Nothing to a Boolean result gives False, so every early exit below reports
        ' that no data changed.
        SaveTextValue = Nothing

        Dim DataChanged As Boolean = False

        Dim MascheraTestoAbilitazione As String = ""
        Dim MascheraTesto As String = ""

        ' The guards run before SaveGridState, so an early exit never leaves a saved grid state
        ' without its matching RestoreGridState.
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then
            Exit Function
        End If

        ' While either registry flag is set, the control value is ignored and the row is not
        ' touched.
        If ControlRegistry.EditorFlagFillingControls = True Then
            Exit Function
        End If
        If ControlRegistry.EditorFlagUpdatingRows = True Then
            Exit Function
        End If

        Dim listsubitems As Object = Nothing

        Dim Nometabellaa As String = row.Table.TableName

        ' Table names not listed here leave listsubitems as Nothing, and that Nothing is still
        ' passed to SaveGridState and RestoreGridState.
        Select Case Nometabellaa
            Case "Channels"
                listsubitems = ControlRegistry.GetChannels().CHANNELS_ALL
            Case "VirtualChannels"
                listsubitems = ControlRegistry.GetVirtualChannels().VIRTUALCHANNELS_ALL
            Case "CalibrationValues"
                listsubitems = ControlRegistry.GetValues().VALUES_ALL
            Case "CalibrationLimits"
                listsubitems = ControlRegistry.GetLimits().LIMITS_ALL
            Case "CalibrationCurves"
                listsubitems = ControlRegistry.GetCurvesMain().ARRAY_ALL
            Case "CalibrationSharedAxes"
                listsubitems = ControlRegistry.GetSharedAxesMain().ARRAY_ALL
            Case "CalibrationMaps"
                listsubitems = ControlRegistry.GetMapsMain().ARRAY_ALL
            Case "CalibrationCuboids"
                listsubitems = ControlRegistry.GetCuboidsMain().ARRAY_ALL
            Case Else

        End Select

        ' Paired with RestoreGridState at the end; there is no Exit Function between the two
        ' calls, so each pass through the comparison logic reaches the restore.
        SaveGridState(listsubitems)
        ' The ByRef flag starts False and is set True only where the code rewrites ValoretextBox,
        ' so the caller can tell when the text shown must be replaced.
        FormatiProgrammaticamenteModificati = False

        'grosso problema: la textbox non permette di distinguere la cella vuota da quella con spazi, quindi per ora trimmo a sinistra
        ValoretextBox = LTrim(ValoretextBox)

        ' When the column does not exist, nothing is compared or written, ForeColoretextBox is
        ' left as passed in, and False is returned.
        If row.Table.Columns.Contains(propertyName) = True Then
            If (row.Table.Columns.Item(propertyName).DataType.Name.Equals("String") = True) Then

                ' string che richiede l'assegnazione proveniente da text box

                If ContenutoCriticoStringa(row, propertyName) <> ValoretextBox Then
                    ' error change data
                    If DisplayColor = True Then
                        ' Preview mode: the row keeps its old value, no change flag is raised and
                        ' DataChanged stays False.
                        ForeColoretextBox = Color.Blue
                    Else

                        ' If the assignment throws, the message is only logged, DataChanged stays
                        ' False and the colour is not reset to black.
                        Try

                            row.Item(propertyName) = ValoretextBox

                            ' With NotificationsOnly the row is still written and True returned,
                            ' but the device change flag and the refresh are skipped.
                            If NotificationsOnly = False Then
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                UpdateChangeFlagAndRefresh()
                            End If

                            DataChanged = True
                            ForeColoretextBox = Color.Black

                        Catch ex As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                        End Try

                    End If

                Else
                    ' no data changes
                    ForeColoretextBox = Color.Black
                End If


            Else

                ' numeric
                If (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Int32") = True) Or (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Int16") = True) Or (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Byte") = True) Then
                    ' Integer-like columns (Int32, Int16, Byte) keep only digits and minus signs
                    ' from the typed text.
                    MascheraTesto = "0123456789-"
                    ValoretextBox = MASCHERA_INPUT_STRINGA_CUSTOM(ValoretextBox, MascheraTesto, "")
                    ' A minus sign is kept only at the start; the text is cut at the first minus
                    ' found later, e.g. "12-3" gives InStr = 3, so Left(…, 2) yields "12", while
                    ' "-12" is left as it is because InStr returns 1.
                    If InStr(ValoretextBox, "-") > 1 Then ValoretextBox = Left(ValoretextBox, InStr(ValoretextBox, "-") - 1)


                    ' Empty input is stored as 0, and the text box is told to show "0".
                    If Trim(ValoretextBox) = "" Then
                        ValoretextBox = "0"
                        FormatiProgrammaticamenteModificati = True
                    End If


                    ' Only one leading zero is removed per call: "007" becomes "07", and a single
                    ' "0" is kept because its length is 1.
                    If Len(ValoretextBox) > 1 Then
                        If Left(ValoretextBox, 1) = "0" Then
                            ValoretextBox = Right(ValoretextBox, Len(ValoretextBox) - 1)
                            FormatiProgrammaticamenteModificati = True
                        End If
                    End If

                    ' A lone "-" is turned into "0" only when IsNumeric is True; otherwise "-"
                    ' goes on to ValVirgoleDouble as it is.
                    If IsNumeric = True Then
                        If ValoretextBox = "-" Then ValoretextBox = "0"
                    End If

                    ' The stored value is read as a Long and compared with the parsed Double, and
                    ' the parsed Double is what gets assigned, leaving the DataRow to convert it
                    ' to the column's integer type.
                    If CLng(row.Item(propertyName)) <> ValVirgoleDouble(ValoretextBox, False) Then
                        ' error change data
                        If DisplayColor = True Then
                            ForeColoretextBox = Color.Blue
                        Else
                            Try
                                row.Item(propertyName) = ValVirgoleDouble(ValoretextBox, False)

                                If NotificationsOnly = False Then
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                    UpdateChangeFlagAndRefresh()
                                End If

                                DataChanged = True
                                ForeColoretextBox = Color.Black
                            Catch ex As Exception
                                GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                            End Try

                        End If

                    Else
                        ForeColoretextBox = Color.Black
                    End If


                Else
                    ' numeric or ignote
                    ValoretextBox = ValoretextBox.Replace(",", ".")

                    ' This branch handles every column type other than String, Int32, Int16 and
                    ' Byte.
                    Dim ELFVarType As Byte = 0

                    If row.Table.Columns.Contains("ELFVarType") = True Then
                        ' A null ELFVarType is written back into the row as 0 before any
                        ' comparison, so that column changes even in DisplayColor mode or when the
                        ' value itself is equal.
                        If IsDBNull(row.Item("ELFVarType")) = True Then
                            ELFVarType = 0
                            row.Item("ELFVarType") = ELFVarType
                        Else
                            ELFVarType = CByte(row.Item("ELFVarType"))
                        End If

                    End If

                    Dim ValoreNumerico As Double = 0

                    Dim doublecurrentvalue As Double
                    ' Text that ValVirgoleDouble cannot parse is treated as 0 instead of aborting
                    ' the save.
                    Try
                        doublecurrentvalue = ValVirgoleDouble(ValoretextBox, False)
                    Catch ex As Exception
                        doublecurrentvalue = 0
                    End Try

                    ' The text box is normalised to PreciseRepresentation of the parsed number,
                    ' and the caller is flagged whenever that differs from what was typed.
                    Dim FinalPreciseRepresentation As String = PreciseRepresentation(doublecurrentvalue)
                    If FinalPreciseRepresentation <> ValoretextBox Then
                        ValoretextBox = FinalPreciseRepresentation
                        FormatiProgrammaticamenteModificati = True
                    End If

                    ValoreNumerico = doublecurrentvalue

                    ' Here the comparison is exact Double equality, unlike SaveDoubleInputValue,
                    ' which compares with a tolerance.
                    If CDbl(row.Item(propertyName)) <> ValoreNumerico Then
                        If DisplayColor = True Then
                            ForeColoretextBox = Color.Blue
                        Else

                            Try

                                row.Item(propertyName) = ValoreNumerico

                                If NotificationsOnly = False Then
                                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                    UpdateChangeFlagAndRefresh()
                                End If

                                DataChanged = True
                                ForeColoretextBox = Color.Black

                            Catch ex As Exception
                                GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                            End Try

                        End If
                    Else
                        ForeColoretextBox = Color.Black
                    End If

                End If


            End If
        End If

        RestoreGridState(listsubitems)

        Return DataChanged
    End Function


    ''' <summary>
    ''' data changes for numerictextbox
    ''' </summary>
    Public Function SaveNumericUpDownValue(ByVal row As DataRow, ByRef controllo As NumericUpDown, ByVal IsNumeric As Boolean, _
                                                   Optional ByVal NameExtension As String = "", _
                                                   Optional ByVal DisplayColor As Boolean = False, _
                                                   Optional ByVal NotificationsOnly As Boolean = False) As Boolean
        ' As in SaveTextValue, each early exit returns False.
        SaveNumericUpDownValue = False

        Dim DataChanged As Boolean = False

        Dim MascheraTestoAbilitazione As String = ""
        Dim MascheraTesto As String = ""

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then
            Exit Function
        End If

        If ControlRegistry.EditorFlagFillingControls = True Then
            Exit Function
        End If
        If ControlRegistry.EditorFlagUpdatingRows = True Then
            Exit Function
        End If

        ' The column name is the optional NameExtension prefix plus the trimmed control Tag; an
        ' empty result means the control is not bound and nothing happens.
        Dim propertyName As String = NameExtension & Trim(controllo.Tag)
        If propertyName = "" Then
            Exit Function
        End If

        Dim listsubitems As Object = Nothing

        Dim Nometabellaa As String = row.Table.TableName

        Select Case Nometabellaa
            Case "Channels"
                listsubitems = ControlRegistry.GetChannels().CHANNELS_ALL
            ' Unlike SaveTextValue, VirtualChannels assigns no list here, so Nothing is passed to
            ' SaveGridState and RestoreGridState for that table.
            Case "VirtualChannels"

            Case "CalibrationValues"
                listsubitems = ControlRegistry.GetValues().VALUES_ALL
            Case "CalibrationLimits"
                listsubitems = ControlRegistry.GetLimits().LIMITS_ALL
            Case "CalibrationCurves"
                listsubitems = ControlRegistry.GetCurvesMain().ARRAY_ALL
            Case "CalibrationSharedAxes"
                listsubitems = ControlRegistry.GetSharedAxesMain().ARRAY_ALL
            Case "CalibrationMaps"
                listsubitems = ControlRegistry.GetMapsMain().ARRAY_ALL
            Case "CalibrationCuboids"
                listsubitems = ControlRegistry.GetCuboidsMain().ARRAY_ALL
            Case Else

        End Select

        SaveGridState(listsubitems)

        Dim valoreTestatemp As String = ""
        Dim valoreTesta As String = ""

        Dim FormatiProgrammaticamenteModificati As Boolean = False

        ' The control's numeric Value is turned into text with CStr and parsed again with
        ' ValVirgoleDouble before the comparison.
        valoreTestatemp = CStr(controllo.Value).Trim
        valoreTesta = valoreTestatemp

        'grosso problema: la textbox non permette di distinguere la cella vuota da quella con spazi, quindi per ora trimmo a sinistra
        valoreTesta = LTrim(valoreTesta)

        If row.Table.Columns.Contains(propertyName) = True Then
            ' Only Int32, Int16 and Byte columns are handled; for any other column type the
            ' function does nothing and returns False.
            If (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Int32") = True) Or (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Int16") = True) Or (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Byte") = True) Then
                If Not (valoreTesta = valoreTestatemp) Then
                    controllo.Text = valoreTesta
                    If FormatiProgrammaticamenteModificati = True Then
                    End If
                End If

                ' The stored value, read as a Long, is compared with the parsed value; on a
                ' difference the parsed Double is assigned and the DataRow converts it to the
                ' column type.
                If (CLng(row.Item(propertyName)) <> ValVirgoleDouble(valoreTesta, False)) Then
                    ' error change data
                    If DisplayColor = True Then
                        ' Preview mode colours the control blue and leaves the row unchanged.
                        controllo.ForeColor = Drawing.Color.Blue
                    Else
                        Try

                            row.Item(propertyName) = ValVirgoleDouble(valoreTesta, False)

                            If NotificationsOnly = False Then
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                UpdateChangeFlagAndRefresh()
                            End If

                            DataChanged = True
                            controllo.ForeColor = Drawing.Color.Black

                        Catch ex As Exception
                            ' A failed assignment is only logged, so DataChanged stays False and
                            ' the colour keeps its previous value.
                            GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                        End Try

                    End If
                Else
                    controllo.ForeColor = Drawing.Color.Black
                End If

            End If
        End If

        RestoreGridState(listsubitems)

        Return DataChanged
    End Function


    ''' <summary>
    ''' data changes for double input object
    ''' </summary>
    Public Function SaveDoubleInputValue(ByVal row As DataRow, ByRef controllo As DevComponents.Editors.DoubleInput, ByVal IsNumeric As Boolean, _
                                                   Optional ByVal NameExtension As String = "", _
                                                   Optional ByVal DisplayColor As Boolean = False, _
                                                   Optional ByVal NotificationsOnly As Boolean = False) As Boolean
        SaveDoubleInputValue = Nothing

        Dim DataChanged As Boolean = False

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then
            Exit Function
        End If

        If ControlRegistry.EditorFlagFillingControls = True Then
            Exit Function
        End If
        If ControlRegistry.EditorFlagUpdatingRows = True Then
            Exit Function
        End If

        ' Column name built as in SaveNumericUpDownValue; an empty name exits before any grid
        ' state is saved.
        Dim propertyName As String = NameExtension & Trim(controllo.Tag)
        If propertyName = "" Then
            Exit Function
        End If

        Dim listsubitems As Object = Nothing

        Dim Nometabellaa As String = row.Table.TableName

        Select Case Nometabellaa
            Case "Channels"
                listsubitems = ControlRegistry.GetChannels().CHANNELS_ALL
            Case "VirtualChannels"

            Case "CalibrationValues"
                listsubitems = ControlRegistry.GetValues().VALUES_ALL
            Case "CalibrationLimits"
                listsubitems = ControlRegistry.GetLimits().LIMITS_ALL
            Case "CalibrationCurves"
                listsubitems = ControlRegistry.GetCurvesMain().ARRAY_ALL
            Case "CalibrationSharedAxes"
                listsubitems = ControlRegistry.GetSharedAxesMain().ARRAY_ALL
            Case "CalibrationMaps"
                listsubitems = ControlRegistry.GetMapsMain().ARRAY_ALL
            Case "CalibrationCuboids"
                listsubitems = ControlRegistry.GetCuboidsMain().ARRAY_ALL
            Case Else

        End Select

        SaveGridState(listsubitems)

        Dim valoreTestatemp As Double
        Dim valoreTesta As Double

        ' The DoubleInput value is used as a Double directly, with no text parsing or
        ' normalisation.
        valoreTestatemp = controllo.Value
        valoreTesta = valoreTestatemp

        If row.Table.Columns.Contains(propertyName) = True Then
            ' Only Double columns are handled; any other column type leaves the row and the
            ' control colour unchanged.
            If (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Double") = True) Then
                ' The stored and control values are compared through UguaglianzaTollerante with a
                ' tolerance of 0.00000001 rather than with exact equality, so a value the helper
                ' judges equal is never written back.
                If (UguaglianzaTollerante(CDbl(row.Item(propertyName)), valoreTesta, 0.00000001) = False) Then
                    ' error change data
                    If DisplayColor = True Then
                        controllo.ForeColor = Drawing.Color.Blue
                    Else
                        Try

                            ' The control value is stored exactly as read; the tolerance only
                            ' decides whether a write happens.
                            row.Item(propertyName) = valoreTesta

                            If NotificationsOnly = False Then
                                ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                UpdateChangeFlagAndRefresh()
                            End If

                            DataChanged = True
                            controllo.ForeColor = Drawing.Color.Black

                        Catch ex As Exception
                            GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                        End Try

                    End If
                Else
                    controllo.ForeColor = Drawing.Color.Black
                End If

            End If
        End If

        RestoreGridState(listsubitems)

        Return DataChanged
    End Function

    ''' <summary>
    ''' data changes for checkbox
    ''' </summary>
    Public Function SaveCheckBoxValue(ByVal row As DataRow, ByRef controllo As CheckBox, _
                               Optional ByVal NameExtension As String = "", Optional ByVal DisplayColor As Boolean = False, Optional ByVal NotificationsOnly As Boolean = False) As Boolean


        SaveCheckBoxValue = Nothing

        Dim DataChanged As Boolean = False

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then
            Exit Function
        End If

        If ControlRegistry.EditorFlagFillingControls = True Then
            Exit Function
        End If
        If ControlRegistry.EditorFlagUpdatingRows = True Then
            Exit Function
        End If

        ' An empty Tag with no NameExtension gives an empty name, and the function returns False
        ' before touching the grid state.
        Dim propertyName As String = NameExtension & Trim(controllo.Tag)
        If propertyName = "" Then
            Exit Function
        End If


        Dim listsubitems As Object = Nothing

        Dim Nometabellaa As String = row.Table.TableName

        Select Case Nometabellaa
            Case "Channels"
                listsubitems = ControlRegistry.GetChannels().CHANNELS_ALL
            Case "VirtualChannels"

            Case "CalibrationValues"
                listsubitems = ControlRegistry.GetValues().VALUES_ALL
            Case "CalibrationLimits"
                listsubitems = ControlRegistry.GetLimits().LIMITS_ALL
            Case "CalibrationCurves"
                listsubitems = ControlRegistry.GetCurvesMain().ARRAY_ALL
            Case "CalibrationSharedAxes"
                listsubitems = ControlRegistry.GetSharedAxesMain().ARRAY_ALL
            Case "CalibrationMaps"
                listsubitems = ControlRegistry.GetMapsMain().ARRAY_ALL
            Case "CalibrationCuboids"
                listsubitems = ControlRegistry.GetCuboidsMain().ARRAY_ALL
            Case Else

        End Select


        SaveGridState(listsubitems)

        ' Checked is used as is; an indeterminate CheckState is not treated separately.
        Dim valoreTesta As Boolean = controllo.Checked

        If row.Table.Columns.Contains(propertyName) = True Then
            ' Only Boolean columns are handled; CBool on the stored value is used for the
            ' comparison.
            If (row.Table.Columns.Item(propertyName).DataType.Name.Equals("Boolean") = True) Then
                If (CBool(row.Item(propertyName)) <> valoreTesta) Then


                    ' With DisplayColor set, a difference is neither written nor shown, because
                    ' this version has no colour to change.
                    If DisplayColor = True Then
                    Else
                        ' This assignment is not wrapped in Try, so an exception from the DataRow
                        ' leaves the function before RestoreGridState is called.
                        row.Item(propertyName) = valoreTesta
                        If NotificationsOnly = False Then
                            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                            UpdateChangeFlagAndRefresh()
                        End If

                        DataChanged = True
                    End If

                Else

                End If
            End If
        End If

        ' Restores the state saved at the start using the same list, which may be Nothing for
        ' VirtualChannels or unlisted tables.
        RestoreGridState(listsubitems)

        ' True only when the row was written in this call; preview mode and equal values both
        ' return False.
        Return DataChanged
    End Function


End Module
End Namespace
