' Fills the log-configuration form with the settings stored for the current logging mode, and
' writes back a few defaults that are missing. ATTIVA_CFG_LOG picks a settings section from
' _logSettings.MYLOGMODE. It then reads each key through
' MdiController.DeviceXmlStore.Carica_SingoloSettaggio, always passing the same device manager,
' alter mode and status text. Each value is parsed, clamped or normalised before it goes into a
' form control. Several raw trigger strings are also kept in the form's private fields. When the
' semicolon replacement, EBL, ETL, MDF or MDF_Extension value is empty or differs from its cleaned
' form, it is saved back with Salva_Settaggi, so the next read finds a concrete value.
#Region "Imports"

Imports System.IO
Imports RemoteDeviceManagementStartStop
Imports RemoteDeviceManagementInterface
Imports Remotable32AgentStartStop
Imports Remotable32AgentInterface
Imports LandaVik.ModuloConferma
Imports VallaLin
Imports ECTCommLibrary.ModConfig
Imports IxneLor
Imports ECTCommLibrary.ModStrutture
Imports System.Timers
Imports LandaVik
Imports ValsaLix
Imports LandaVik.StringModule
Imports LandaVik.ArrayUtility_centuryanalog
Imports LandaVik.CastingModule
Imports GallaNor.CommonModuleAC
Imports ECTDbClassLibrary
Imports ECTSCLibrary
Imports ECTBaseClassLibrary.APPConst
Imports ECTBaseClassLibrary.ApplicationException_centuryanalog
Imports ECTBaseClassLibrary.CrossThreadException_centuryanalog
Imports ECTBaseClassLibrary.TagliandoEventiException_centuryanalog
Imports ECTBaseClassLibrary.ButtonStripBaseClass
Imports LorneDor
Imports TalvaLor
Imports DevComponents.DotNetBar.SuperGrid
Imports ECTBaseClassLibrary.ECTMConst.frmMeasure
Imports IxneLor.BaseObjectModule
Imports ECTDbClassLibrary.DatabaseModule
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports App.Devices
Imports StreamCopy

#End Region

Namespace MelriZa
Partial Public Class FrmLog
    Inherits System.Windows.Forms.Form

#Region "FUNZIONI ESTERNE/MODULE"

    ''' <summary>
    ''' Loads every persisted log option into the form's controls, and may write to the store as it
    ''' goes. Only GENERAL and FIXEDAREA load the trigger and alternative-interval settings. The
    ''' keys read after the first Select apply to every mode. MANUAL then forces autosave and
    ''' stop/restart to zero.
    ''' </summary>
    Public Sub ATTIVA_CFG_LOG()

        ' Section name used for every read and write below. If MYLOGMODE matches none of the three
        ' cases, it stays empty and all keys are read from that empty section.
        Dim sglevlog As String = ""

        ' Reused as a scratch flag for the IDCanInFile, EBL, ETL and MDF checkboxes, so its value
        ' only matters right after each assignment.
        Dim sgIDCanInFile As Boolean

        Dim semicolonReplacement As String
        Dim eblSetting As String
        Dim etlSetting As String
        Dim mdfSetting As String

        ' Makes the confirm/cancel buttons and the main log fields visible before their contents
        ' are loaded.
        OK_Button.Visible = True
        Cancel_Button.Visible = True

        LogTime.Visible = True
        LogAlternativeTime.Visible = True
        LogDesc.Visible = True
        idcaninfile.Visible = True

        'settaggi di default

        Me.LogTime.Text = "10"
        ' Every mode overwrites these placeholders later except LogAlternativeTime. That box is
        ' reloaded only for GENERAL and FIXEDAREA, so in MANUAL mode it keeps showing "10".
        Me.LogAlternativeTime.Text = "10"
        Me.AutoSaveInterval.Text = "0"
        Me.StopAndRestartInterval.Text = "0"

        Dim sgMDFExtension As String

        ' Passed to the MDF_Extension reads below, and then checked to decide whether to fall back
        ' to the DAT extension.
        Dim WhereIsTheFile As Boolean

        Dim tempstring As String = ""
        Dim tempLong As Long
        Dim numerico As Double

        ' GENERAL and FIXEDAREA read the same keys in the same order and differ only in section
        ' name. GENERAL also clears the log blink indicator. Any change to one branch usually has
        ' to be mirrored in the other.
        Select Case _logSettings.MYLOGMODE

            Case LogModeEnum.GENERAL

                sglevlog = "Log"

                ' Only the GENERAL branch clears the blink state; FIXEDAREA and MANUAL leave it
                ' untouched.
                DisplayLogging.LogManager.ClearLogBlink()

                'legge l'intervallo in cui la registrazione (se attivata in una fase successiva) è in stand-by
                numerico = LandaVik.StringModule.ValVirgoleDouble(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "AlternativeTime"))
                LogAlternativeTime.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

                ' Runs only after the text has been set, so ControlloIntervallo receives the box
                ' already holding the loaded alternative time.
                ControlloIntervallo(LogAlternativeTime)

                'legge flag di regisrtazione nella modalità intervallo alternativo
                Me._alternativeIntervalEnableSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeAlternativeInterval_Enable")
                ' Val returns 0 for an empty or non-numeric string, so a missing key leaves the
                ' checkbox unchecked. Only a value that becomes exactly 1 checks it.
                tempLong = Val(Me._alternativeIntervalEnableSetting)
                If tempLong = 1 Then
                    Me.AlternativeIntervalEnable.Checked = True
                Else
                    Me.AlternativeIntervalEnable.Checked = False
                End If

                'legge condizione di intervallo alternativo
                _alternativeIntervalConditionSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeAlternativeInterval_Condition")
                tempstring = _alternativeIntervalConditionSetting
                Me.ConditionTextBoxAlternativeInterval.Text = tempstring

                _alternativeIntervalAfterSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLoggingAlternativeInterval_sAfter")
                Try
                    ' On failure the control gets "0" instead of stopping the whole load.
                    ' Otherwise the parsed number is converted back to text before going into the
                    ' Value property.
                    tempstring = Val(_alternativeIntervalAfterSetting)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    tempstring = "0"
                End Try
                ' The raw stored string stays in _alternativeIntervalAfterSetting; only the parsed
                ' form reaches the control.
                Me.TAfterAlternativeInterval.Value = tempstring

                'maschera di registrazione condizionata attiva
                Me._conditionalLoggingEnableSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_Enable")
                tempLong = Val(_conditionalLoggingEnableSetting)
                If tempLong = 1 Then
                    Me.AMC.Checked = True
                Else
                    Me.AMC.Checked = False
                End If

                Me._conditionResult = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_Condition")
                tempstring = _conditionResult
                Me.ConditionTextBox.Text = tempstring

                Me._alternativeConditionText = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_sBefore")
                ' Negative pre-trigger times are clamped to zero, and the same rule applies to
                ' TAfter below. For example, a stored "-2" shows as 0, and "1.25" passes through
                ' the 3-decimal formatter.
                numerico = Val(_alternativeConditionText)
                If numerico < 0 Then numerico = 0
                Me.TBefore.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

                Me._alternativeConditionResult = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_sAfter")
                numerico = Val(_alternativeConditionResult)
                If numerico < 0 Then numerico = 0
                Me.TAfter.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

                'legge intervallo dopo (o sempre) in condizione rispetto ad ultimo ingresso alternativo
                Me._loggingForeverSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_forEver")
                ' Exactly one of the two options is set checked here: forEverFlag when the value
                ' is 1, TimeAfterEnabled otherwise, including when the key is missing. The other
                ' control is not touched by this code.
                tempLong = Val(_loggingForeverSetting)
                If tempLong = 1 Then
                    Me.forEverFlag.Checked = True
                Else
                    Me.TimeAfterEnabled.Checked = True
                End If

            ' Same sequence of keys as GENERAL, read from the BackGroundLog section, without the
            ' blink reset.
            Case LogModeEnum.FIXEDAREA

                sglevlog = "BackGroundLog"

                'legge l'intervallo in cui la registrazione (se attivata in una fase successiva) è in stand-by
                numerico = LandaVik.StringModule.ValVirgoleDouble(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "AlternativeTime"))
                LogAlternativeTime.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

                ControlloIntervallo(LogAlternativeTime)

                'legge flag di regisrtazione nella modalità intervallo alternativo
                Me._alternativeIntervalEnableSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeAlternativeInterval_Enable")
                tempLong = Val(Me._alternativeIntervalEnableSetting)
                If tempLong = 1 Then
                    Me.AlternativeIntervalEnable.Checked = True
                Else
                    Me.AlternativeIntervalEnable.Checked = False
                End If

                'legge condizione di intervallo alternativo
                _alternativeIntervalConditionSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeAlternativeInterval_Condition")
                tempstring = _alternativeIntervalConditionSetting
                Me.ConditionTextBoxAlternativeInterval.Text = tempstring

                _alternativeIntervalAfterSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLoggingAlternativeInterval_sAfter")
                Try
                    tempstring = Val(_alternativeIntervalAfterSetting)
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                    tempstring = "0"
                End Try
                Me.TAfterAlternativeInterval.Value = tempstring

                'maschera di registrazione condizionata attiva
                Me._conditionalLoggingEnableSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_Enable")
                tempLong = Val(_conditionalLoggingEnableSetting)
                If tempLong = 1 Then
                    Me.AMC.Checked = True
                Else
                    Me.AMC.Checked = False
                End If

                Me._conditionResult = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_Condition")
                tempstring = _conditionResult
                Me.ConditionTextBox.Text = tempstring

                Me._alternativeConditionText = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_sBefore")
                numerico = Val(_alternativeConditionText)
                If numerico < 0 Then numerico = 0
                Me.TBefore.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

                Me._alternativeConditionResult = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_sAfter")
                numerico = Val(_alternativeConditionResult)
                If numerico < 0 Then numerico = 0
                Me.TAfter.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

                'legge intervallo dopo (o sempre) in condizione rispetto ad ultimo ingresso alternativo
                Me._loggingForeverSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "triggerModeLogging_forEver")
                tempLong = Val(_loggingForeverSetting)
                If tempLong = 1 Then
                    Me.forEverFlag.Checked = True
                Else
                    Me.TimeAfterEnabled.Checked = True
                End If

            ' Manual mode reads none of the trigger or alternative-interval keys. Only the shared
            ' keys below apply to it.
            Case LogModeEnum.MANUAL

                sglevlog = "ManualLog"

        End Select

        'legge l'intervallo in cui la registrazione (se attivata in una fase successiva) è in stand-by
        Try
            ' The logging interval is read for every mode. If the read or conversion throws, the
            ' value becomes 0 and the exception message goes to SuperDebugPrint.
            numerico = LandaVik.StringModule.ValVirgoleDouble(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "Time"))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            numerico = 0.0
        End Try

        LogTime.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 3)

        ' Called after the text is set, so ControlloIntervallo sees the stored interval rather
        ' than the "10" placeholder.
        ControlloIntervallo(LogTime)

        'secondi di intervallo di autosave
        Try
            numerico = LandaVik.StringModule.ValVirgoleDouble(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "AutoSaveInterval"))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            numerico = 0.0
        End Try
        ' The autosave interval is clamped to 0..3600 before display. For example, a stored 5000
        ' becomes 3600, and -5 becomes 0.
        If numerico < 0 Then
            numerico = 0.0
        End If
        If numerico > 3600 Then
            numerico = 3600
        End If

        ' In MANUAL mode the autosave interval is forced to 0 whatever is stored. The clamp above
        ' is then irrelevant for that mode.
        Select Case _logSettings.MYLOGMODE
            Case LogModeEnum.MANUAL
                numerico = 0.0
        End Select

        ' Formatted with zero significant decimals, unlike the interval boxes, which use three.
        AutoSaveInterval.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 0)

        'legge bitmap per playsound dopo autosave
        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "PlaySoundAfterAutoSaving"))
        ' Any non-zero result checks PlaySound, so a stored "2" also enables it.
        If tempLong = 0 Then
            Me.PlaySound.Checked = False
        Else
            Me.PlaySound.Checked = True
        End If

        'legge intervallo a registrazione dopo il quale scatta lo stop/restart
        Try
            numerico = LandaVik.StringModule.ValVirgoleDouble(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "StopAndRestartInterval"))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            numerico = 0.0
        End Try
        ' The stop/restart interval is clamped to 0..2592000, then zeroed in MANUAL mode. For
        ' example, a stored 3000000 shows as 2592000 in GENERAL mode and as 0 in MANUAL.
        If numerico < 0 Then
            numerico = 0.0
        End If
        If numerico > 2592000 Then
            numerico = 2592000
        End If

        Select Case _logSettings.MYLOGMODE
            Case LogModeEnum.MANUAL
                numerico = 0.0
        End Select

        StopAndRestartInterval.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(numerico, 0)

        ' TimeInFile is always checked on load, whatever is stored.
        Me.TimeInFile.Checked = True

        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "TimeFormat"))

        Me.TimeOptionZero.Visible = False
        Me.TimeOptionOne.Visible = False

        ' Every non-zero TimeFormat is reset to 0. The If below therefore always checks
        ' TimeOptionZero, and both options are hidden anyway.
        Select Case tempLong
            Case Is <> 0
                tempLong = 0
        End Select

        If tempLong = 0 Then
            Me.TimeOptionZero.Checked = True
        Else
            Me.TimeOptionOne.Checked = True
        End If

        'nuova opzione
        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "DeviceNameAsPrefixToChannelName"))
        If tempLong = 1 Then
            Me.AddDeviceNameAsPrexif.Checked = True
        Else
            Me.AddDeviceNameAsPrexif.Checked = False
        End If

        ' A value of 0, or an empty or non-numeric one, selects the custom-title option. Any other
        ' number selects the factory-name option.
        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "ChannelName"))
        If tempLong = 0 Then
            Me.channelname_customtitle_option.Checked = True
        Else
            Me.channelname_factoryname_option.Checked = True
        End If

        ' The IDCanInFile checkbox mirrors the stored flag: 0 unchecks it, any other number checks
        ' it.
        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "IDCanInFile"))
        If tempLong = 0 Then
            sgIDCanInFile = False
        Else
            sgIDCanInFile = True
        End If
        Me.idcaninfile.Checked = sgIDCanInFile

        'per compatibilità con le precedenti versioni
        semicolonReplacement = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "semi-colon_replacement")
        ' An empty value is replaced by "_" and saved immediately. The store then holds a concrete
        ' value, and the textbox never starts empty.
        If semicolonReplacement = "" Then
            semicolonReplacement = "_"
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "semi-colon_replacement", semicolonReplacement)
        End If
        Me.puntoevirgola.Text = semicolonReplacement

        'NBBB: ALTRE CONDIZIONI DI ABILITAZIONE ALLA REGISTRAZIONE
        eblSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "EBL")
        ' A missing EBL flag is written back as "1" before being read again. A first load
        ' therefore shows the box checked and persists that default. ETL and MDF below follow the
        ' same pattern.
        If eblSetting = "" Then
            eblSetting = "1"
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "EBL", eblSetting)
        End If

        ' Reads the key from the store again instead of reusing eblSetting, so the checkbox
        ' reflects whatever the store returns after the save.
        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "EBL"))
        If tempLong = 0 Then
            sgIDCanInFile = False
        Else
            sgIDCanInFile = True
        End If
        EBL.Checked = sgIDCanInFile

        'NBBB: ALTRE CONDIZIONI DI ABILITAZIONE ALLA REGISTRAZIONE
        etlSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "ETL")
        If etlSetting = "" Then
            etlSetting = "1"
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "ETL", etlSetting)
        End If

        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "ETL"))
        If tempLong = 0 Then
            sgIDCanInFile = False
        Else
            sgIDCanInFile = True
        End If
        ETL.Checked = sgIDCanInFile

        '//NBBB

        'NBBB: SE VIENE CONFIGURAMTO L'USO DI UN FILE MASK DIVERSO DAL COSTANTE CARICO IL FILE MASK STANDARD
        mdfSetting = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "MDF")
        If mdfSetting = "" Then
            mdfSetting = "1"
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "MDF", mdfSetting)
        End If

        tempLong = Val(MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "MDF"))
        If tempLong = 0 Then
            sgIDCanInFile = False
        Else
            sgIDCanInFile = True
        End If
        MDF.Checked = sgIDCanInFile


        'gestisce estenzione file CSV (o DAT) nel caso di mask diversa da quella predefinita
        sgMDFExtension = MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "MDF_Extension", WhereIsTheFile)
        ' If WhereIsTheFile comes back False, the extension defaults to DAT, whatever string the
        ' read returned.
        If (WhereIsTheFile = False) Then
            sgMDFExtension = "DAT"
        End If

        ' The extension is passed through MASCHERA_INPUT_STRINGA_CUSTOM with an allowed set of
        ' ASCII letters, digits, space, hyphen and underscore.
        sgMDFExtension = LandaVik.StringModule.MASCHERA_INPUT_STRINGA_CUSTOM(sgMDFExtension,
                                                                             "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_")

        ' Reads the stored value again and saves only when the cleaned extension differs. An
        ' unchanged setting causes no write, while a first-time DAT default or a cleaned value
        ' gets persisted.
        If (sgMDFExtension <> MdiController.DeviceXmlStore.Carica_SingoloSettaggio(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "MDF_Extension", WhereIsTheFile)) Then
            MdiController.DeviceXmlStore.Salva_Settaggi(MdiController.RemoteDeviceManager, MdiController.CurrentAlterDeviceMode, AppUtilities.LastStatusText, sglevlog, "MDF_Extension", sgMDFExtension)
        End If

        ' Shows the cleaned extension, which is also the value now kept in the store.
        MDFCustomExtension.Text = sgMDFExtension

        ' The description box is always cleared on load; no stored description is read here.
        LogDesc.Text = ""

    End Sub
#End Region

End Class
End Namespace
