' Turns a comma-separated list of variable references into one display string. For each reference
' it reads the variable's bytes from the first server node's device, looks up the variable's row
' in a DataTable and formats the value, a hex form and a decoded text form. These are handed to a
' Sprintf-style formatter. Other routines choose lock and log icons for channel and calibration
' containers, and clear shared pending messages when no control is updatable. Two routines rebuild
' a calibration passage record, keep a stored copy, and announce it through copy-data window
' messages only when key fields changed.
Imports VallaLin
Imports GallaNor
Imports LandaVik

Namespace ControlConfiguration
Partial Friend Module CalibrationWindowLoader

    ''' <summary>
    ''' Builds the output by resolving every "v(...)" reference after the first comma-separated
    ''' token, then passing the first token as the format with four parallel arrays to Sprintf.
    ''' </summary>
    Public Function FormatVariableList(ByVal referenceTUTUFORTES As String, ByVal e As MelriZa.DisplayFormStateClass.Redraw_control_from_variable_DbDeviceDiverso_Type, ByVal activedevice_in As String, ByVal PSW As DataTable) As String

        Dim VariabiliArray() As String
        VariabiliArray = Split(referenceTUTUFORTES, ",")
        ' Input with no comma yields one part, so there is nothing to format and an empty string
        ' is returned.
        If VariabiliArray.Length < 2 Then
            Return ""
        End If
        ' Each array holds Length - 1 slots, one per token after the format. For "fmt,v(A),v(B)"
        ' the split gives 3 parts, so the arrays have 2 slots and token i lands in slot i - 1.
        Dim varOfThisDinamicController_display_formatted(VariabiliArray.Length - 2) As String
        Dim first_var As String
        Dim all_val_string_aggreg_user_cmds_array(VariabiliArray.Length - 2) As String
        Dim all_type_alarms_string_aggreg_array(VariabiliArray.Length - 2) As String
        Dim all_device_status_variables_array(VariabiliArray.Length - 2) As String
        Dim VarCtrl As String
        Dim i As Integer

        Dim start_ As Integer
        Dim end_ As Integer
        For i = 1 To UBound(VariabiliArray)
            VarCtrl = VariabiliArray(i)
            ' first_var is cleared before each extraction, so a token the extraction leaves empty
            ' takes the Else branch and gets empty strings in all three arrays.
            first_var = ""
            ' The raw token is always kept as the display text, whether or not it contains a
            ' variable reference.
            varOfThisDinamicController_display_formatted(i - 1) = VarCtrl
            EstrapolaStringaFraDelimitatori(1, VarCtrl, "v(", ")", first_var, start_, end_, StringComparison.OrdinalIgnoreCase)
            If first_var <> "" Then

                Dim this_aggregatedvalue_formatted As String = ""
                Dim this_aggregatedtipalarm_formatted As String = ""
                Dim this_aggregated_powerfail_formatted As String = ""

                ' The three ByRef outputs come back as the formatted value, the "0x" hex form and
                ' the decoded text, which is stored as the status string.
                ResolveVariableValue(first_var, e, activedevice_in, PSW, this_aggregatedvalue_formatted, this_aggregatedtipalarm_formatted, this_aggregated_powerfail_formatted)

                all_val_string_aggreg_user_cmds_array(i - 1) = PULISCI_STRINGA(this_aggregatedvalue_formatted, False, False)
                all_type_alarms_string_aggreg_array(i - 1) = PULISCI_STRINGA(this_aggregatedtipalarm_formatted, False, False)
                all_device_status_variables_array(i - 1) = PULISCI_STRINGA(this_aggregated_powerfail_formatted, False, False)
            Else
                all_val_string_aggreg_user_cmds_array(i - 1) = ""
                all_type_alarms_string_aggreg_array(i - 1) = ""
                all_device_status_variables_array(i - 1) = ""
            End If
        Next
        ''
        ' set composizione tabella rendendo visualizzabili i dati
        ''
        Dim composizione As New GallaNor.Stringclass
        Dim stringacompletasalsa As String
        ' Sprintf receives the original first token unchanged. Only the slots after it carry
        ' resolved values.
        stringacompletasalsa = composizione.Sprintf(VariabiliArray(0), varOfThisDinamicController_display_formatted, all_val_string_aggreg_user_cmds_array, all_type_alarms_string_aggreg_array, all_device_status_variables_array)
        Return stringacompletasalsa

    End Function

#Region "???NO RX NO TX "
    ''' <summary>
    ''' Resolves one variable in order: compute its address and size, read exactly that many bytes,
    ''' find its definition row, then decode the bytes by the row's word mode and type. Any failure
    ''' before the lookup yields "#" in all three outputs.
    ''' </summary>
    Public Sub ResolveVariableValue(ByVal varToread As String,
ByVal e As MelriZa.DisplayFormStateClass.Redraw_control_from_variable_DbDeviceDiverso_Type, ByVal activedevice_in As String, ByVal DB As DataTable, ByRef Valore_letto As String, ByRef TipoAlarm_formatted As String, ByRef powerfail As String)
        Dim ctrlWinApp As New CtrlWinClass
        ctrlWinApp.DbMisBasePuro_set(activedevice_in)
        ' The address is computed from the name as received, before any leading "*" is stripped
        ' below.
        ctrlWinApp.VarAddressAndSize.CalcolaIndirizzoASize(App.Devices.MdiController.ServerNodes(0).ECTCommObj, activedevice_in, AppState.DisplayState.IsTooltipShown, varToread, 0)
        Dim varConAstToBeREdirectedToFwDisp As Boolean = False
        ' A leading "*" marks the variable. On ELF-oriented devices it skips the database lookup
        ' and goes straight to decoding with default settings.
        If varToread.StartsWith("*") Then varConAstToBeREdirectedToFwDisp = True
        varToread = Replace(varToread, "*", "")
        ' An invalid address and a read that returns fewer bytes both set all three outputs to "#" and
        ' return before any database lookup.
        If ctrlWinApp.VarAddressAndSize.AddressIsOk(AppState.DisplayState.IsTooltipShown) = False Then
            TipoAlarm_formatted = "#"
            Valore_letto = "#"
            powerfail = "#"
            Exit Sub
        End If
        Dim valori_arr() As Byte = {}
        Dim InvalidREsponseNomeError As Boolean
        ' The read count must equal CustomSize exactly. A short or failed read gives "#" instead
        ' of decoding a partial buffer.
        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(AppState.DisplayState.IsTooltipShown, activedevice_in, ctrlWinApp.VarAddressAndSize.VarSource.FullAddressProperty(AppState.DisplayState.IsTooltipShown).ReadOnlyAddressValue, ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), valori_arr, InvalidREsponseNomeError) <> ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown) Then
            TipoAlarm_formatted = "#"
            Valore_letto = "#"
            powerfail = "#"
            Exit Sub
        End If

        Dim scalingConverter As New GallaNor.ScaleConverter

        ' ccc enables decoding below. It becomes True only when exactly one definition row was
        ' found, or for a "*" variable on an ELF-oriented device.
        Dim ccc As Boolean = False
        ' Defaults used when no row sets them: word mode 0 takes the numeric branch, and FormatSTR
        ' shows up to eight decimals with no trailing zeros.
        Dim WORDMODE As Integer = 0
        Dim FormatSTR As String = "0.########"
        Dim VariTipe As Byte = 0

        Dim qresult() As DataRow = Nothing
        If App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(activedevice_in).ElfOriented Then
            If Not varConAstToBeREdirectedToFwDisp Then
                ' ELF-oriented devices match the variable by FactoryName. The Validated and Open
                ' filters are added only when those columns exist, and Open only for encrypted
                ' databases.
                Dim strinquery As String = "(FactoryName = '" & varToread & "')"
                If DB.Columns.Contains("Validated") Then strinquery &= " AND (Validated=true)"
                If DB.Columns.Contains("Open") Then
                    If e.databaseIsEncrypted Then
                        strinquery &= " AND (Open = True)"
                    End If
                End If
                qresult = DB.Select(strinquery)
                ' The single-row check below runs on qresult after this call.
                RiduciRigheInBaseACase2(qresult, "FactoryName", varToread, True, App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(activedevice_in).ElfOriented)
            Else
                ccc = True
            End If
        Else
            ' Other devices match by the numeric TabAdr column. The name is inserted unquoted, so
            ' it must read as a number for the filter expression to parse.
            Dim strinquery As String = "(TabAdr=" & varToread & ")"
            If DB.Columns.Contains("Open") Then
                If e.databaseIsEncrypted Then
                    strinquery &= " AND (Open = True)"
                End If
            End If
            qresult = DB.Select(strinquery)
        End If
        If qresult IsNot Nothing Then
            ' Zero or several matching rows leave ccc False, which takes the raw hex branch at the
            ' end with an empty status text.
            If qresult.Length = 1 Then
                Dim params As DataRow = qresult(0)
                VariTipe = CInt(Val(params("Type"))) And &HFF
                ' Type packs two bytes: the low byte is the variable kind and the next byte is the
                ' word mode. Type 1283 gives 1283 \ 256 = 5, so mode 5.
                WORDMODE = (CInt(Val(params("Type"))) \ 256) And &HFF
                'first make and fill conversioni
                GallaNor.EvneZa.GetScalingParameters(params, DB.DataSet.Tables("CalibrationScalings"), "Channel_ScalingID", scalingConverter)
                FormatSTR = params("Format")
                If params.Table.Columns.Contains("ELFVarType") Then
                    ' The ELFVarType column, when present, sets the variable kind used by the
                    ' numeric branch. Otherwise it is 0.
                    VariTipe = params("ELFVarType")
                Else
                    VariTipe = 0 '(TIPO VAR BINARY,FLOAT, ...)
                End If

                ccc = True
            End If
        End If
        If ccc = True Then
            ' Defaults before the word-mode switch: hex in fixed byte order, and the text decoded
            ' from that hex. Every Case below overwrites TipoAlarm_formatted and Valore_letto but
            ' keeps powerfail.
            TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), False, valori_arr)
            powerfail = STRING_FROM_HEX(FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), False, valori_arr), ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))
            ' Multiplying back by 256 compares against the mode byte in place. Mode 5 is 1280, 2
            ' is 512, 3 is 768 and 4 is 1024; modes 0, 1 and all others fall to the numeric Case
            ' Else.
            Select Case WORDMODE * 256
                Case 1280
                    ' Mode 5 shows the value as "0x" hex in the device's own LSBMSB byte order.
                    TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(activedevice_in).LSBMSB, valori_arr)
                    TipoAlarm_formatted = "0x" & TipoAlarm_formatted
                    Valore_letto = TipoAlarm_formatted
                Case 512
                    ' Mode 2 also shows "0x" hex but always in fixed order, ignoring the device's
                    ' byte order.
                    TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), False, valori_arr)
                    TipoAlarm_formatted = "0x" & TipoAlarm_formatted
                    Valore_letto = TipoAlarm_formatted
                Case 768
                    TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), False, valori_arr)
                    ' Mode 3 shows the value as binary digits converted from the unprefixed hex,
                    ' while the hex field still gets "0x".
                    Valore_letto = BIN_FROM_HEX(TipoAlarm_formatted)
                    TipoAlarm_formatted = "0x" & TipoAlarm_formatted
                Case 1024
                    TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), False, valori_arr)
                    ' Mode 4 shows the bytes as text decoded over CustomSize, the same decoding
                    ' used for powerfail.
                    Valore_letto = STRING_FROM_HEX(TipoAlarm_formatted, ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown))
                    TipoAlarm_formatted = "0x" & TipoAlarm_formatted
                Case Else
                    ' Kind 3 is read as a floating value from the buffer in device byte order,
                    ' scaled through the row's converter, then formatted with FormatSTR.
                    If VariTipe = 3 Then
                        TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(activedevice_in).LSBMSB, valori_arr)
                        Dim ing As Double = GeneralReadFloatDataFromBuffer(valori_arr, ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(activedevice_in).LSBMSB, ccc)
                        ing = scalingConverter.IngOrigToScaledIng_X_Double(ing)

                        Valore_letto = NUM_to_STRINGA_formato(ing, FormatSTR)
                        TipoAlarm_formatted = "0x" & TipoAlarm_formatted
                    Else
                        TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), App.Devices.MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(activedevice_in).LSBMSB, valori_arr)
                        Dim valoreBin As ULong
                        Try
                            ' The hex text parses as an unsigned number, so "00FF" gives 255. Text
                            ' that cannot parse, such as more than 16 hex digits for a ULong, is
                            ' logged and treated as 0.
                            valoreBin = CULng("&h" & TipoAlarm_formatted)
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            valoreBin = 0
                        End Try

                        ' The integer is scaled to an engineering value using the byte size, and a
                        ' flag that is True only for word mode 1.
                        Dim ing As Double = scalingConverter.BintoingDouble_X(valoreBin, ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), WORDMODE = 1)
                        Valore_letto = NUM_to_STRINGA_formato(ing, FormatSTR)
                        TipoAlarm_formatted = "0x" & TipoAlarm_formatted

                    End If

            End Select
        Else
            ' With no usable definition the value is shown only as raw hex in fixed byte order,
            ' and the status text is empty.
            TipoAlarm_formatted = FromOneBasedByteArrayToPureHexStringWithout0X(ctrlWinApp.VarAddressAndSize.VarSource.CustomSize(AppState.DisplayState.IsTooltipShown), False, valori_arr)
            TipoAlarm_formatted = "0x" & TipoAlarm_formatted
            Valore_letto = TipoAlarm_formatted
            powerfail = ""

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Clears both the loader's shared message and counter and the pending ones in settings, but
    ''' only when no cached control in any window is both enabled for communication and updatable.
    ''' </summary>
    Public Sub SvuotaStatiScaduti()
        'se non ci sono controlli aggiornabili svuoto lo stato corrente
        Dim loadctrllogReProcessed As Boolean = False
        For Each key_ctrlW_dictionary As Integer In AppState.DisplayState.ControlCache.Keys
            For Each ctrlWinApp As CtrlWinClass In AppState.DisplayState.ControlCache(key_ctrlW_dictionary).Values
                If ctrlWinApp.AbilitatoAllaComunicazione AndAlso ctrlWinApp.CtrlAggiornabile Then
                    loadctrllogReProcessed = True
                    ' Exit For leaves only the inner loop. The outer loop keeps going, but the
                    ' flag is already True and never goes back to False.
                    Exit For
                End If
            Next
        Next
        If loadctrllogReProcessed = False Then
            CalibrationLoading.CalibrationLoader.SharedMessage = ""
            CalibrationLoading.CalibrationLoader.SharedCounter = 0
            AppState.DisplayState.Settings.PendingMessage = ""
            AppState.DisplayState.Settings.PendingCounter = 0
        End If
    End Sub

    ''' <summary>
    ''' Resets the module's pending fields to empty strings and zeros.
    ''' </summary>
    Public Sub ResetPendingState2()
        Title = ""
        Label = ""
        Flags = 0
        LearnStatusText = ""
        LearnStatusDetail = ""
        EngineDbPath = ""
        Description = ""
        Opacity = 0
        Key = ""
    End Sub

    Private Declare Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Boolean

    ''' <summary>
    ''' GetHicon makes an unmanaged icon handle that Icon.FromHandle does not own. Cloning gives an
    ''' independent Icon, so the handle can be destroyed in Finally without spoiling the result.
    ''' </summary>
    Private Function IconFromBitmap(ByVal bmp As Bitmap) As Icon
        Dim hIcon As IntPtr = bmp.GetHicon()
        Try
            Return CType(Icon.FromHandle(hIcon).Clone(), Icon)
        Finally
            DestroyIcon(hIcon)
        End Try
    End Function

    ''' <summary>
    ''' Picks the icon from two flags read from the container's configuration: locked and logged.
    ''' Link types read the flags under the linked name and use the link icons. Types not covered by
    ''' either Select return Nothing.
    ''' </summary>
    Public Function GetContainerIcon(ByVal containerType As MelriZa.DisplayFormStateClass.CONTAINER_TYPE, ByVal containerName As String, Optional ByVal forceLog As Boolean = False, Optional ByVal logValue As Boolean = False) As Icon
        Dim result As Icon = Nothing
        Select Case containerType
            Case MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS
                Dim isLocked As Boolean
                Dim isLogged As Boolean
                If GetConfigSummaryInfoFromFile02(containerName, isLocked, isLogged) Then
                    ' forceLog replaces only the logged flag from the file. Locked still comes
                    ' from the file, so a locked and logged container with forceLog True and
                    ' logValue False gets display_lock.
                    If forceLog Then isLogged = logValue
                    If isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.display_lock_log)
                    ElseIf isLocked And Not isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.display_lock)
                    ElseIf Not isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.display_log)
                    Else
                        result = IconFromBitmap(My.Resources.Resources.display)
                    End If
                Else
                    ' When the summary cannot be read, the plain unlocked, unlogged icon is used.
                    result = IconFromBitmap(My.Resources.Resources.display)
                End If
            Case MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CHANNELITEMS_LINK
                Dim isLocked As Boolean
                Dim isLogged As Boolean
                If GetConfigSummaryInfoFromFile02(CalibrationOptions.ActiveTabTracker.GetLinkedName(containerName), isLocked, isLogged) Then
                    If forceLog Then isLogged = logValue
                    If isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.display_lock_log_link)
                    ElseIf isLocked And Not isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.display_lock_link)
                    ElseIf Not isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.display_log_link)
                    Else
                        result = IconFromBitmap(My.Resources.Resources.display_link)
                    End If
                Else
                    result = IconFromBitmap(My.Resources.Resources.display_link)
                End If
        End Select
        ' This second Select covers the calibration types. The two Selects handle separate types,
        ' so at most one of them sets result.
        Select Case containerType
            Case MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS
                Dim isLocked As Boolean
                Dim isLogged As Boolean
                If GetConfigSummaryInfoFromFile02(containerName, isLocked, isLogged) Then
                    If forceLog Then isLogged = logValue
                    If isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_lock_log)
                    ElseIf isLocked And Not isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_lock)
                    ElseIf Not isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_log)
                    Else
                        result = IconFromBitmap(My.Resources.Resources.calibrazione)
                    End If
                Else
                    result = IconFromBitmap(My.Resources.Resources.calibrazione)
                End If
            Case MelriZa.DisplayFormStateClass.CONTAINER_TYPE.CALIBRATIONITEMS_LINK
                Dim isLocked As Boolean
                Dim isLogged As Boolean
                If GetConfigSummaryInfoFromFile02(CalibrationOptions.ActiveTabTracker.GetLinkedName(containerName), isLocked, isLogged) Then
                    If forceLog Then isLogged = logValue
                    If isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_lock_log_link)
                    ElseIf isLocked And Not isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_lock_link)
                    ElseIf Not isLocked And isLogged Then
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_log_link)
                    Else
                        result = IconFromBitmap(My.Resources.Resources.calibrazione_link)
                    End If
                Else
                    result = IconFromBitmap(My.Resources.Resources.calibrazione_link)
                End If
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Returns the text inside the first parentheses. Text without "(" is returned unchanged unless
    ''' its first character is a digit, so "12abc" gives "" and "abc" gives "abc".
    ''' </summary>
    Public Function ExtractParenthesizedText(ByVal text As String) As String
        Dim openPos As Integer
        Dim closePos As Integer
        Dim result As String = text
        openPos = InStr(result, "(")
        ' closePos is computed before openPos is checked. When there is no "(", the search starts
        ' at position 1 and its result is not used.
        closePos = InStr(openPos + 1, result, ")")
        If openPos > 0 Then
            ' The text runs to the first ")" after the first "(", or to the end when there is
            ' none. Example: "Speed(rpm)" gives "rpm".
            If closePos = 0 Then closePos = Len(result) + 1
            ' When "(" is the last character, as in "abc(", closePos becomes 5 and Mid takes zero
            ' characters, giving "".
            result = Mid(result, openPos + 1, closePos - openPos - 1)
        Else
            If Len(result) > 0 Then
                If IsNumeric(Left(result, 1)) Then result = ""
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Rebuilds a control's calibration passage from its potentiometer settings and its device
    ''' name. If any key field differs from the stored passage, it announces the old passage with
    ''' windowMessage and the new one with 1000, unless silent. In every case where fields differ,
    ''' the stored copy is replaced.
    ''' </summary>
    Public Sub UpdateCalibrationPassage(ByVal silent As Boolean, ByVal ctrl As CtrlWinClass, ByVal windowMessage As Short)
        Dim found As Boolean
        Dim potControl As MelriZa.Controllo_tipo_potenziometro = AppState.DisplayState.DisplayForms(CInt(ctrl.windowindex)).GetPotentiometerControl(ctrl.MyKeyInCollection, found)
        Dim passage As EvneZa.PassaggioDatiEditazioneCalibrazione
        passage = New EvneZa.PassaggioDatiEditazioneCalibrazione
        Dim fullName As String = ctrl.DbMisCompleto_get()
        Dim deviceFile As String = fullName
        passage.FullDeviceNameWithMultiIDAndElf = CType(IO.Path.GetFileNameWithoutExtension(deviceFile), Char())
        passage.CalibrationCategory = 1
        passage.CalibrationDescriptor = CType(ctrl.StoreDescriptorName, Char())
        ' Trimming dots from ".TAB" leaves "TAB", matching the field's no-leading-dot form.
        passage.CalibrationExtensionWithoutStartingDot = CType(".TAB".Trim("."c), Char())
        passage.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = 1
        passage.CalibrationStartAddress = potControl.Iniziotabella
        passage.CalibrationSize = potControl.NumBytesTabella
        passage.DD_ByteUpdateDelay = CInt(potControl.POT_ByteUpdateDelay)
        passage.DD_PageSize = potControl.POT_PageSize
        ' An existing identifier is reused so the record stays the same object across rebuilds. A
        ' new GUID is made only when the stored one is blank.
        If New String(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim() = "" Then
            passage.ECTObjectGUID = CType(Guid.NewGuid().ToString(), Char())
        Else
            passage.ECTObjectGUID = ctrl.CalibrazionePassaggio.ECTObjectGUID
        End If
        passage.ECTModifierClientID = 3
        passage.StartTick = 0
        passage.Index = 0
        ' The bytes are taken before the comparison and used to fill a new stored instance. The
        ' stored passage is therefore a separate object from the one sent as the new record.
        Dim buffer() As Byte = passage.ToByteArray()
        ' Only device name, descriptor, start address, size, byte delay and page size are
        ' compared. Changes in category, extension, index or identifier alone do not trigger a
        ' notification.
        If New String(ctrl.CalibrazionePassaggio.FullDeviceNameWithMultiIDAndElf).Trim() <> New String(passage.FullDeviceNameWithMultiIDAndElf).Trim() Or
           New String(ctrl.CalibrazionePassaggio.CalibrationDescriptor).Trim() <> New String(passage.CalibrationDescriptor).Trim() Or
           Not (ctrl.CalibrazionePassaggio.CalibrationStartAddress = passage.CalibrationStartAddress) Or
           Not (ctrl.CalibrazionePassaggio.CalibrationSize = passage.CalibrationSize) Or
           Not (ctrl.CalibrazionePassaggio.DD_ByteUpdateDelay = passage.DD_ByteUpdateDelay) Or
           Not (ctrl.CalibrazionePassaggio.DD_PageSize = passage.DD_PageSize) Then
            ' The old passage is sent before it is replaced, so receivers see the outgoing record
            ' first and then the new one sent with 1000.
            If Not silent Then CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(ctrl.CalibrazionePassaggio, windowMessage, Nothing)
            ctrl.CalibrazionePassaggio = New EvneZa.PassaggioDatiEditazioneCalibrazione
            ctrl.CalibrazionePassaggio.FromByteArray(buffer)
            If Not silent Then CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(passage, 1000, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Does the same sync for the form state at slot, taking every field from that form's base data
    ''' instead of a control.
    ''' </summary>
    Public Sub RefreshCalibrationPassage(ByVal slot As Integer)
        Dim passage As EvneZa.PassaggioDatiEditazioneCalibrazione
        passage = New EvneZa.PassaggioDatiEditazioneCalibrazione
        ' Existence is tested on the path with the multi-device suffix cleaned, but the name
        ' stored is taken from the uncleaned full path. A missing file leaves the name empty.
        If IO.File.Exists(ECTDeviceFunctions.CleanMultiDeviceSuffix(AppState.DisplayState.FormStates(slot).Base.DeviceCompleFileName_full)) Then
            Dim deviceFile As String = AppState.DisplayState.FormStates(slot).Base.DeviceCompleFileName_full
            passage.FullDeviceNameWithMultiIDAndElf = CType(IO.Path.GetFileNameWithoutExtension(deviceFile), Char())
        Else
            passage.FullDeviceNameWithMultiIDAndElf = CType("", Char())
        End If
        passage.CalibrationCategory = CInt(AppState.DisplayState.FormStates(slot).Base.CalibrationCategory)
        passage.CalibrationDescriptor = CType(AppState.DisplayState.FormStates(slot).Base.CalibrationDescriptorName, Char())
        passage.CalibrationExtensionWithoutStartingDot = CType(AppState.DisplayState.FormStates(slot).Base.CalibrationExtensionWithoutStartingDot, Char())
        passage.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = AppState.DisplayState.FormStates(slot).Base.ProgressiveMemoryMapCalibration1BasedIndex
        passage.CalibrationStartAddress = AppState.DisplayState.FormStates(slot).Base.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue()
        passage.CalibrationSize = AppState.DisplayState.FormStates(slot).Base.num_bytes_tabella
        passage.DD_ByteUpdateDelay = CInt(AppState.DisplayState.FormStates(slot).Base.DD_ByteUpdateDelay)
        passage.DD_PageSize = AppState.DisplayState.FormStates(slot).Base.DD_PageSize
        passage.ECTObjectGUID = CType(Guid.NewGuid().ToString(), Char())
        If New String(AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.ECTObjectGUID).Trim() = "" Then
            passage.ECTObjectGUID = CType(Guid.NewGuid().ToString(), Char())
        Else
            passage.ECTObjectGUID = AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.ECTObjectGUID
        End If
        passage.ECTModifierClientID = 3
        passage.StartTick = 0
        passage.Index = 0
        If New String(AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.FullDeviceNameWithMultiIDAndElf).Trim() <> New String(passage.FullDeviceNameWithMultiIDAndElf).Trim() Or
           New String(AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.CalibrationDescriptor).Trim() <> New String(passage.CalibrationDescriptor).Trim() Or
           Not (AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.CalibrationStartAddress = passage.CalibrationStartAddress) Or
           Not (AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.CalibrationSize = passage.CalibrationSize) Or
           Not (AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.DD_ByteUpdateDelay = passage.DD_ByteUpdateDelay) Or
           Not (AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.DD_PageSize = passage.DD_PageSize) Then
            ' The old passage is announced with 1100 only when it already has an identifier, so a
            ' slot that was never filled sends no removal notice.
            If New String(AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(AppState.DisplayState.FormStates(slot).CalibrazionePassaggio, 1100, Nothing)
            AppState.DisplayState.FormStates(slot).CalibrazionePassaggio = New EvneZa.PassaggioDatiEditazioneCalibrazione
            Dim buffer() As Byte = passage.ToByteArray()
            AppState.DisplayState.FormStates(slot).CalibrazionePassaggio.FromByteArray(buffer)
            ' Unlike the control version, this one has no silent flag. Any change always sends the
            ' new passage with 1000.
            CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(AppState.DisplayState.FormStates(slot).CalibrazionePassaggio, 1000, Nothing)
        End If
    End Sub

End Module
End Namespace
