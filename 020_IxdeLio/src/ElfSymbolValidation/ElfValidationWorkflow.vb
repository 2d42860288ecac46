' Runs ELF validation for the active device and shows the outcome in the editor. ValidateActiveElf
' gets the ELF name from the device and passes it to RunWithControlsDisabled, which locks the grid
' and load button while ValidateElfAndShowResult runs. That method first checks the ELF against
' the database and records its data (CheckElfAndRecordData), then updates the screen fields and
' status icon (UpdateElfDisplay). The result, description, date, database id and acknowledgement
' flag pass between these two steps as ByRef outputs. When the check is acknowledged and a table
' name is given, ShowElfSymbolsCheck configures the device for that table, shows the symbols-check
' dialog modally and re-runs the check to refresh the result.
Imports IxdeLio
Imports ECTDbClassLibrary
Imports DeviceContext
Imports DeviceEditorHost
Imports DeviceCalibration
Imports DeviceEditor.Validation

Namespace ElfSymbolValidation
Module ElfValidationWorkflow

    ''' <summary>
    ''' Does nothing unless the device is ELF oriented. aMessage names the table whose grid is
    ''' rebound. An empty string skips the symbols dialog and the grid rebinding, but the ELF data
    ''' is still recorded when the check is acknowledged. aMsgAck is overwritten by the database
    ''' check.
    ''' </summary>
    Public Sub ValidateActiveElf(ByVal aEnable As Boolean, ByVal aMessage As String, ByRef aMsgAck As Boolean)
        If ActiveDevice.CurrentDevice.ElfOriented Then
            Dim dateRichiesta As Date
            ' Only the returned name is used. The date that comes back through dateRichiesta is
            ' not read again.
            Dim msg As String = ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(dateRichiesta)
            RunWithControlsDisabled(msg, aEnable, aMessage, aMsgAck)
            ' These refresh steps run after the controls have been restored, so they see the state
            ' left by the validation and the database record.
            ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannels(ActiveDevice.CurrentDevice.ElfOriented, True)
            ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()
            CalibrationValidationUi.UpdateValidationTabIcons()
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Saves the Enabled state of the grid descriptor and of its load-ELF button, then disables
    ''' both while validation runs. Afterwards it restores the saved values instead of forcing them
    ''' on, so a control that was already disabled stays disabled.
    ''' </summary>
    Public Sub RunWithControlsDisabled(ByVal aNomeELF As String, ByVal aEnable As Boolean, ByVal aMessage As String, ByRef aMsgAck As Boolean)
        Dim enableDataGrid As Boolean = EditorStartup.CurrentDescriptor.Enabled
        Dim enableLoadELFEstesoButton As Boolean = EditorStartup.CurrentDescriptor.ButtonLoadElf.Enabled

        EditorStartup.CurrentDescriptor.Enabled = False '"false" blocca il datagrid FINCHE' NON SI CARICA L'ELF ESTESO
        EditorStartup.CurrentDescriptor.ButtonLoadElf.Enabled = False 'necessario per proteggerlo da accessi da Tree

        ValidateElfAndShowResult(aNomeELF, aEnable, aMessage, aMsgAck)

        EditorStartup.CurrentDescriptor.Enabled = enableDataGrid
        EditorStartup.CurrentDescriptor.ButtonLoadElf.Enabled = enableLoadELFEstesoButton
    End Sub

    ''' <summary>
    ''' The outputs filled by CheckElfAndRecordData are the inputs of UpdateElfDisplay, so the two
    ''' calls must stay in this order.
    ''' </summary>
    Private Sub ValidateElfAndShowResult(ByVal aNomeELF As String, ByVal aEnable As Boolean, ByVal aMessage As String, ByRef aMsgAck As Boolean)
        Dim ret As Boolean = False
        Dim myELFDescription As String = ""
        Dim myELFDate As Date
        Dim myElfDB_ID As String = ""
        CheckElfAndRecordData(aNomeELF, ret, aEnable, aMessage, myELFDescription, myELFDate, myElfDB_ID, aMsgAck)

        UpdateElfDisplay(aNomeELF, ret, aEnable, aMessage, myELFDescription, myELFDate, myElfDB_ID, aMsgAck)
    End Sub

    ''' <summary>
    ''' The validation module checks that the ELF exists and validates it against the databases. It
    ''' fills ret plus the ELF's signature, ids, last-validation value, date and acknowledgement
    ''' flag. The dialog and the recording run only when aMsgAck comes back True. The
    ''' validation-state update and the tab icons run in every case.
    ''' </summary>
    Public Sub CheckElfAndRecordData(ByVal aNomeELF As String, ByRef ret As Boolean,
                            ByVal aEnable As Boolean, ByVal aMessage As String, ByRef myELFDescription As String, ByRef myELFDate As Date, ByRef myElfDB_ID As String, ByRef aMsgAck As Boolean) '#constraints
        ' Outputs are reset first, so a skipped or failed lookup never leaves values from an
        ' earlier call.
        ret = False
        myElfDB_ID = ""

        Dim myELFDigitalSign As String = ""
        Dim myELFDBid As Integer = 0
        Dim myELFDateLastVal As Long = 0
        ' The description is not passed to the database check. If it gets a value, that can only
        ' come from RecordELFDataToDatabase below; otherwise it stays empty.
        myELFDescription = ""


        ECTDeviceValidationModule.Data_CheckIfELFExistsAndValidateAllDb(Generico.SharedVars, ActiveDevice.CurrentDevice, Generico.elfo, aNomeELF, myELFDigitalSign, myELFDBid, myElfDB_ID, myELFDateLastVal, aMsgAck, myELFDate, ret)

        If aMsgAck Then
            If aMessage <> "" Then
                ' The dialog step can change ret, because ShowElfSymbolsCheck re-runs the check
                ' after the dialog closes. The signature, id and date are passed ByVal, so the
                ' record below still uses the values from the first check.
                ShowElfSymbolsCheck(aNomeELF, aEnable, aMessage, myELFDigitalSign, myELFDBid, myElfDB_ID, myELFDateLastVal, ret)
            End If
            ActiveDevice.CurrentDevice.RecordELFDataToDatabase(Generico.SharedVars, aNomeELF, myElfDB_ID, myELFDateLastVal, myELFDate, myELFDescription)
            ActiveDevice.CurrentDevice.GetDevicePropertiesMACRO()
        End If
        ActiveDevice.CurrentDevice.Data_AggiornaStatoValidazioni_indatabase_seLoStatoIsDefinito()
        CalibrationValidationUi.UpdateValidationTabIcons()
    End Sub

    Public Sub UpdateElfDisplay(ByVal aNomeELF As String, ByVal ret As Boolean, ByVal aEnable As Boolean, ByVal aMessage As String, ByVal myELFDescription As String, ByVal myELFDate As Date, ByVal myElfDB_ID As String, ByVal aMsgAck As Boolean)
        ' Returns without touching anything, the change flag included, when no descriptor is
        ' loaded.
        If EditorStartup.CurrentDescriptor Is Nothing Then Return
        If aMsgAck Then
            If aMessage <> "" Then
                ' Rebinds only the grid that matches the table name. A name not listed rebinds
                ' nothing but still fills the header fields below.
                Select Case aMessage
                    Case "Channels"
                        CalibrationImporter.BindChannelsData()
                    Case "CalibrationTypes"
                        CalibrationImporter.BindCalibrationTypes()
                    Case "CalibrationLimits"
                        CalibrationImporter.BindCalibrationLimits(False)
                    Case "CalibrationValues"
                        CalibrationImporter.ShowCalibrationValues()
                    Case "CalibrationCurves"
                        CalibrationImporter.LoadCurves()
                    Case "CalibrationSharedAxes"
                        ' For shared axes, the tab is first set from the ELF orientation and only
                        ' then is the data loaded.
                        CalibrationImporter.SetSharedAxesTab(ActiveDevice.CurrentDevice.ElfOriented)
                        CalibrationImporter.LoadSharedAxes()
                    Case "CalibrationMaps"
                        CalibrationImporter.LoadMaps()
                    Case "CalibrationCuboids"
                        CalibrationImporter.RefreshCalibrationView()
                End Select

                EditorStartup.CurrentDescriptor.ElfNameBox.Text = myELFDescription
                ' HH is a 24-hour clock, so 14:05:09 shows as 14:05:09. MMM
                ' gives the month abbreviation of the current culture.
                EditorStartup.CurrentDescriptor.ELFDateBox.Text = Format(myELFDate, "yyyy/MMM/dd HH:mm:ss")
                EditorStartup.CurrentDescriptor.ElfIdBox.Text = myElfDB_ID
                ' The database id is shown in two boxes and is also passed on to the device
                ' description.
                EditorStartup.CurrentDescriptor.DescrizioneDiTabCan.Text = myElfDB_ID
                ActiveDevice.CurrentDevice.AggiornaDescrizioneDevice(myElfDB_ID)
                EditorStartup.CurrentDescriptor?.Refresh()
            End If

            ' The status icon depends only on ret. It is set whenever the check was acknowledged,
            ' even with an empty table name. When aMsgAck is False, the previous icon stays.
            If Not ret Then
                EditorStartup.CurrentDescriptor.StatoELF.Image = My.Resources.ExclamationMark
            Else
                EditorStartup.CurrentDescriptor.StatoELF.Image = My.Resources.Good
            End If
        End If
        ' Runs whether or not the check was acknowledged; ValidateActiveElf calls it again
        ' afterwards.
        CalibrationImporter.UpdateChangeFlagAndRefresh()
    End Sub

    ''' <summary>
    ''' Sets the device's ELFCheck properties for the symbols-check dialog. The table is taken from
    ''' DeviceDataSet under the same name as aMessage.
    ''' </summary>
    Private Sub ShowElfSymbolsCheck(ByVal aNomeELF As String, ByVal aEnable As Boolean, ByVal aMessage As String, ByVal myELFDigitalSign As String, ByVal myELFDBid As Integer, ByVal myElfDB_ID As String, ByVal myELFDateLastVal As Long, ByRef ret As Boolean) '#constraints
        Select Case aMessage
            ' Channels is the only case that follows aEnable for PointToRecord and allows
            ' reordering. It also leaves the calibration type id empty, where the other tables use
            ' the active name.
            Case "Channels"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = aEnable
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = True
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = True
                ActiveDevice.CurrentDevice.ELFCheck_TipoDefault = -1
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = "" '#CALTYPEORACALTABELLA

            ' Types and limits are set with Modifiche False and do not set ELFCheck_TipoDefault,
            ' so it keeps whatever value an earlier call left.
            Case "CalibrationTypes"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = False
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo '#CALTYPEORACALTABELLA

            Case "CalibrationLimits"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = False
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo  '#CALTYPEORACALTABELLA

            ' Each editable calibration table sets its own ELFCheck_TipoDefault; cuboids reuse the
            ' value set for maps.
            Case "CalibrationValues"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = True
                ActiveDevice.CurrentDevice.ELFCheck_TipoDefault = 1      'valore
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo '#CALTYPEORACALTABELLA

            Case "CalibrationCurves"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = True
                ActiveDevice.CurrentDevice.ELFCheck_TipoDefault = 2
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo '#CALTYPEORACALTABELLA

            Case "CalibrationSharedAxes"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = True
                ActiveDevice.CurrentDevice.ELFCheck_TipoDefault = 60
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo '#CALTYPEORACALTABELLA

            Case "CalibrationMaps"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = True
                ActiveDevice.CurrentDevice.ELFCheck_TipoDefault = 3      'mappa(6x6)
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo '#CALTYPEORACALTABELLA

            Case "CalibrationCuboids"
                ActiveDevice.CurrentDevice.ELFCheck_Table = ActiveDevice.CurrentDevice.DeviceDataSet.Tables(aMessage)
                ActiveDevice.CurrentDevice.ELFCheck_PointToRecord = False
                ActiveDevice.CurrentDevice.ELFCheck_Modifiche = True
                ActiveDevice.CurrentDevice.ELFCheck_TipoDefault = 3
                ActiveDevice.CurrentDevice.ELFCheck_RiordinoConsentito = False
                ActiveDevice.CurrentDevice.ELFCheck_CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo '#CALTYPEORACALTABELLA

        End Select

        ' The shared dialog flag is saved, forced True while the modal dialog is open, then put
        ' back to its previous value. A table name not matched above still shows the dialog, using
        ' the settings left from an earlier call.
        Dim aDialogIsActive As Boolean = Generico.SharedVars.extern_DialogIsActive
        Generico.SharedVars.extern_DialogIsActive = True
        ' A new form instance is created on every call and stored in the shared slot before being
        ' shown.
        Generico.FrmELFSymbolsCheckInstance = New FrmELFSymbolsCheck
        Generico.FrmELFSymbolsCheckInstance.ShowDialog(Generico.SharedVars.CurrentForm)
        Generico.SharedVars.extern_DialogIsActive = aDialogIsActive

        Dim checkAck As Boolean
        Dim checkDate As Date
        ' Repeats the database check after the dialog closes, so ret reflects any changes made
        ' there. The acknowledgement and date go to locals and are dropped, and the other
        ' arguments are ByVal copies, so only ret reaches the caller.
        ECTDeviceValidationModule.Data_CheckIfELFExistsAndValidateAllDb(Generico.SharedVars, ActiveDevice.CurrentDevice, Generico.elfo, aNomeELF, myELFDigitalSign, myELFDBid, myElfDB_ID, myELFDateLastVal, checkAck, checkDate, ret) '#actionclick '#constraints
    End Sub

End Module
End Namespace
