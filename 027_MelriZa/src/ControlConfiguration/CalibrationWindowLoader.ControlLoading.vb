' Builds the controls of one window from a layout DataSet, one loop per table in a fixed order:
' Text, Value, MemoryAddress, MemoryView, Led, Gauge, Slider. A single counter numbers the
' controls across all tables, so the table order decides each ID. Every row becomes a CtrlWinClass
' whose key comes from BuildTimestampedId and whose settings are filled by the shared Load
' helpers. Each control then raises the window's object count in DisplayState.FormStates and is
' added to the caller's dictionary under its ID. The first row whose variable cannot be loaded
' ends the whole load with False.
Imports BRISATIXCommLibrary
Imports AppState

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader
    ''' <summary>
    ''' Returns True only when every row of every table was loaded. On a failure, controls added
    ''' before it stay in the dictionary and the window count is not rolled back. primaryPrograms
    ''' and secondaryPrograms are handed through to LoadVariableFromRow. smoothingLevel goes to
    ''' every control type except Text.
    ''' </summary>
    Private Function LoadControls(ByVal skipScalingAlign As Boolean, ByVal windowIndex As Short, ByVal smoothingLevel As Integer,
  ByRef primaryPrograms As List(Of DisplayState.ProgramInfo), ByRef secondaryPrograms As List(Of DisplayState.ProgramInfo),
  ByVal layout As DataSet, ByVal controls As Dictionary(Of Integer, CtrlWinClass)) As Boolean
        ' Stays False until the end, so each early Return reports failure.
        Dim result = False
        Dim key As String
        Dim ctrl As CtrlWinClass
        Dim controlId As Integer
        ' Passed to every LoadVariableFromRow call and not otherwise read here.
        Dim message = ""
        ' Shared by all seven loops, so IDs are unique within one call. For example, two Text rows
        ' and three Value rows give IDs 1, 2 and then 3, 4, 5. Dictionary.Add throws if the passed
        ' dictionary already holds one of these IDs.
        Dim lastId = 0

        ' Text controls are never bound to a variable, so no row in this table can make the load
        ' fail.
        For Each row As DataRow In layout.Tables("Text").Rows

            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_TESTO,
                                         .ID = controlId
                                         }

            ctrl.DbMisBasePuro_set("")
            LoadOrderAndPosition(row, ctrl)

            ' CStr must succeed on this column, so the CustomTitle column must hold a value.
            ctrl.CustomTitle = CStr(row.Item("CustomTitle"))



            'NORMALE

            LoadValueColors(row, ctrl)

            ctrl.CtrlAggiornabile = True
            ' Raised once per added control, so the window count grows by the number of rows
            ' loaded in this call.
            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()

        Next


        ' Value rows are bound to a variable through the "Channels" lookup before any other
        ' setting is read.
        For Each row As DataRow In layout.Tables("Value").Rows

            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_MIS,
                                         .ID = controlId,
                                         .SmoothingLevel = smoothingLevel
                                         }

            ' Stops at the first unresolved variable. Rows in later tables are never read.
            If Not LoadVariableFromRow(row, ctrl, primaryPrograms, secondaryPrograms, windowIndex, message, "Channels") Then Return result

            ' The CustomSize entry selected by DisplayState.IsTooltipShown is reset to 0 for
            ' Value, Led, Gauge and Slider controls. MemoryAddress and MemoryView controls keep
            ' theirs.
            ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 0


            'ALIGN
            ctrl.AlignToDB = CType(row.Item("AlignToDB"), Boolean)

            'COMUNI
            LoadOrderAndPosition(row, ctrl)

            LoadValueColors(row, ctrl)

            'dati non comuni
            LoadTitleColors(row, ctrl)
            LoadTextWidths(row, ctrl)
            LoadStripChart(row, ctrl)
            LoadCustomText(row, ctrl)
            LoadCommand(row, ctrl)
            LoadSliderSettings(row, ctrl)
            ctrl.CtrlAggiornabile = True

            ' A custom scaling other than gain 1 and offset 0 forces AlignToDB on unless the
            ' caller skips it. For example, G3 = 2 and O3 = 0 with skipScalingAlign False gives
            ' True. G3 = 1 and O3 = 0 keeps the row's value.
            If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And skipScalingAlign = False Then
                ctrl.AlignToDB = True
            End If


            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()

        Next

        ' Loaded like Value rows, except that AlignToDB is not read from the row and CustomSize is
        ' not reset. AlignToDB ends up True only through the scaling check.
        For Each row As DataRow In layout.Tables("MemoryAddress").Rows
            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_MEM,
                                         .ID = controlId,
                                         .SmoothingLevel = smoothingLevel
                                         }

            If Not LoadVariableFromRow(row, ctrl, primaryPrograms, secondaryPrograms, windowIndex, message, "Channels") Then Return result

            'COMUNI
            LoadOrderAndPosition(row, ctrl)

            LoadValueColors(row, ctrl)

            'dati non comuni
            LoadTitleColors(row, ctrl)
            LoadTextWidths(row, ctrl)
            LoadStripChart(row, ctrl)
            LoadCustomText(row, ctrl)
            LoadCommand(row, ctrl)
            LoadSliderSettings(row, ctrl)
            ctrl.CtrlAggiornabile = True

            If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And skipScalingAlign = False Then
                ctrl.AlignToDB = True
            End If


            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()

        Next

        For Each row As DataRow In layout.Tables("MemoryView").Rows
            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_MEMDUMP,
                                         .ID = controlId,
                                         .SmoothingLevel = smoothingLevel
                                         }

            If Not LoadVariableFromRow(row, ctrl, primaryPrograms, secondaryPrograms, windowIndex, message, "Channels") Then Return result

            ' Turns the bytes shown per dump row into a base-2 exponent, e.g. 8 bytes gives 3
            ' because 2^3 = 8. A value of 3, or any value not listed, leaves
            ' EsponenteBase2NByteMemDumpRiga as it was.
            Select Case CType(row.Item("RowGroupByteCount"), Integer)
                Case 16
                    ctrl.EsponenteBase2NByteMemDumpRiga = 4

                Case 8
                    ctrl.EsponenteBase2NByteMemDumpRiga = 3

                Case 4
                    ctrl.EsponenteBase2NByteMemDumpRiga = 2

                Case 2
                    ctrl.EsponenteBase2NByteMemDumpRiga = 1

                Case 1
                    ctrl.EsponenteBase2NByteMemDumpRiga = 0

                Case 3

            End Select

            'COMUNI
            LoadOrderAndPosition(row, ctrl)

            LoadValueColors(row, ctrl)

            LoadTitleColors(row, ctrl)

            ' Applies the same fixed value to every MemoryView control, set after the row loaders
            ' have run.
            ctrl.RepresentationAndControlType = 512
            ctrl.CtrlAggiornabile = True

            If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And skipScalingAlign = False Then
                ctrl.AlignToDB = True
            End If


            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()

        Next


        ' Led controls read their text and LED settings from the row, but not their colors.
        For Each row As DataRow In layout.Tables("Led").Rows

            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_LED,
                                         .ID = controlId,
                                         .SmoothingLevel = smoothingLevel
                                         }

            If Not LoadVariableFromRow(row, ctrl, primaryPrograms, secondaryPrograms, windowIndex, message, "Channels") Then Return result

            ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 0

            'ALIGN
            ctrl.AlignToDB = CType(row.Item("AlignToDB"), Boolean)

            'COMUNI
            LoadOrderAndPosition(row, ctrl)
            LoadCustomText(row, ctrl)
            LoadLedSettings(row, ctrl)

            ' Title and value colors come from the dataset stored in the window's FormStates
            ' entry, not from the row. ctrl.windowindex equals windowIndex, which was set at
            ' construction.
            ApplyTitleColors(DisplayState.FormStates(ctrl.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, ctrl)
            ApplyValueColors(DisplayState.FormStates(ctrl.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, ctrl)
            ctrl.CtrlAggiornabile = True

            If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And skipScalingAlign = False Then
                ctrl.AlignToDB = True
            End If


            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()

        Next


        ' Gauge controls load no colors at all, only position, text and gauge settings.
        For Each row As DataRow In layout.Tables("Gauge").Rows

            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_GAUGE,
                                         .ID = controlId,
                                         .SmoothingLevel = smoothingLevel
                                         }

            If Not LoadVariableFromRow(row, ctrl, primaryPrograms, secondaryPrograms, windowIndex, message, "Channels") Then Return result

            ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 0

            'ALIGN
            ctrl.AlignToDB = CType(row.Item("AlignToDB"), Boolean)

            'COMUNI
            LoadOrderAndPosition(row, ctrl)
            LoadCustomText(row, ctrl)
            LoadGaugeSettings(row, ctrl)
            ctrl.CtrlAggiornabile = True

            If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And skipScalingAlign = False Then
                ctrl.AlignToDB = True
            End If


            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()

        Next


        For Each row As DataRow In layout.Tables("Slider").Rows

            lastId = lastId + 1
            controlId = lastId
            key = BuildTimestampedId(windowIndex, controlId)

            ' The slider's last value string starts as "NONE" before any value has been received.
            ctrl = New CtrlWinClass With {
                                         .MyKeyInCollection = key,
                                         .windowindex = windowIndex,
                                         .tipo = CtrlTypeEnum.CTRL_TIPO_POT,
                                         .LastF4ValorePotComeStringa_ING = "NONE",
                                         .ID = controlId,
                                         .SmoothingLevel = smoothingLevel
                                         }

            If Not LoadVariableFromRow(row, ctrl, primaryPrograms, secondaryPrograms, windowIndex, message, "Channels") Then Return result

            ctrl.VarAddressAndSize.VarSource.CustomSize(DisplayState.IsTooltipShown) = 0

            'ALIGN
            ctrl.AlignToDB = CType(row.Item("AlignToDB"), Boolean)

            'COMUNI
            LoadOrderAndPosition(row, ctrl)

            LoadValueColors(row, ctrl)

            'dati non comuni
            LoadTitleColors(row, ctrl)
            LoadCustomText(row, ctrl)


            ' Sliders use LoadSliderBinding, whereas Value and MemoryAddress controls use
            ' LoadSliderSettings.
            LoadSliderBinding(row, ctrl)

            ctrl.CtrlAggiornabile = True

            If (ctrl.CustomScaling.G3 <> 1 Or ctrl.CustomScaling.O3 <> 0) And skipScalingAlign = False Then
                ctrl.AlignToDB = True
            End If


            DisplayState.FormStates(windowIndex).QuantitaOggettiFinestra += 1
            controls.Add(ctrl.ID, ctrl)
            ctrl.Dispose()


        Next


        ' Reached only after all seven tables have been read without a variable lookup failing.
        result = True
        Return result

    End Function

End Module
End Namespace
