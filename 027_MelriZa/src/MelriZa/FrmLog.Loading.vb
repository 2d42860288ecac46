' Prepares the log settings window when it loads and saves those settings on request. It applies
' the form's language texts and calls ATTIVA_CFG_LOG, then uses the log mode to show or collapse
' the optional areas and resize the form. Next it fills both condition boxes with autocomplete
' suggestions taken from channel names of updatable controls, refreshes the trigger and
' alternative-interval fields, and picks the output directory from the stored setting for the
' mode. SaveLogSettings runs when OK is pressed, and also at the end of loading when
' GetFreezeRayStatus is true; Escape closes the form.
Imports System.IO
Imports VallaLin
Imports LandaVik.LorneNex
Imports LandaVik.CommConstLib

Namespace MelriZa
    Partial Public Class FrmLog
        Inherits Form

#Region " Variabili "
#Region " Altezze484 "
#End Region

#End Region

#Region " Metodi "
        'Routine di apertura form
        Private Sub HandleFormLoad(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            IxneLor.FormAndControlModule.Carico_lingua_form(App.Devices.MdiController.LanguageDataSet, AppState.DisplayState.TitleText, Me, "frmLog", True)
            ' Called before _logSettings.MYLOGMODE is tested below, so whatever it prepares is in
            ' place when the mode is chosen.
            Me.ATTIVA_CFG_LOG()
            ' Names the settings section that is searched for the stored output directory further
            ' down: "Log", "BackGroundLog" or "ManualLog", depending on the branch.
            Dim DirectoryVisibile As String = ""

            ' GENERAL and ONE show every optional area. FIXEDAREA differs only by hiding the
            ' marker group and using the BackGroundLog section. Any other mode hides all of them
            ' and collapses rows 1 to 4.
            Select Case _logSettings.MYLOGMODE
                Case LogModeEnum.GENERAL, LogModeEnum.ONE
                    DisplayLogging.LogManager.SpareFlag = True
                    'label della zona area 
                    MarkerGroup.Visible = True
                    ActivationGroup.Visible = True
                    WriteSpeedGroup.Visible = True
                    'visibilita delle zone (autosave interval e restart e stop area)
                    AutoSaveIntervalLyoutPanel.Visible = True
                    StopAndRestartLayout.Visible = True
                    ''necessario difinire l'hight attivo
                    MainLayout.RowStyles(1).SizeType = SizeType.AutoSize
                    MainLayout.RowStyles(2).SizeType = SizeType.AutoSize
                    MainLayout.RowStyles(3).SizeType = SizeType.AutoSize
                    MainLayout.RowStyles(4).SizeType = SizeType.AutoSize

                    DirectoryVisibile = "Log"
                    Icon = My.Resources.crono

                    ' The form is 50 pixels taller than the layout; for example, a 400-pixel
                    ' layout gives a 450-pixel form.
                    _elapsedCount = MainLayout.Height + 50
                    Me.Height = _elapsedCount

                Case LogModeEnum.FIXEDAREA
                    DisplayLogging.LogManager.SpareFlag = True
                    'label della zona area 
                    MarkerGroup.Visible = False
                    ActivationGroup.Visible = True
                    WriteSpeedGroup.Visible = True
                    'visibilita delle zone (autosave interval e restart e stop area)
                    AutoSaveIntervalLyoutPanel.Visible = True
                    StopAndRestartLayout.Visible = True
                    ''necessario difinire l'hight attivo
                    MainLayout.RowStyles(1).SizeType = SizeType.AutoSize
                    MainLayout.RowStyles(2).SizeType = SizeType.AutoSize
                    MainLayout.RowStyles(3).SizeType = SizeType.AutoSize
                    MainLayout.RowStyles(4).SizeType = SizeType.AutoSize

                    DirectoryVisibile = "BackGroundLog"
                    Icon = My.Resources.crono

                    _elapsedCount = MainLayout.Height + 50
                    Me.Height = _elapsedCount

                Case Else
                    DisplayLogging.LogManager.SpareFlag = False
                    'label della zona area 
                    MarkerGroup.Visible = False
                    ActivationGroup.Visible = False
                    WriteSpeedGroup.Visible = False
                    'visibilita delle zone (autosave interval e restart e stop area)
                    AutoSaveIntervalLyoutPanel.Visible = False
                    StopAndRestartLayout.Visible = False

                    ''necessario difinire l'hight inattivo
                    MainLayout.RowStyles(1).SizeType = SizeType.Absolute
                    MainLayout.RowStyles(1).Height = 0
                    MainLayout.RowStyles(2).SizeType = SizeType.Absolute
                    MainLayout.RowStyles(2).Height = 0
                    MainLayout.RowStyles(3).SizeType = SizeType.Absolute
                    MainLayout.RowStyles(3).Height = 0
                    MainLayout.RowStyles(4).SizeType = SizeType.Absolute
                    MainLayout.RowStyles(4).Height = 0
                    DirectoryVisibile = "ManualLog"
                    Icon = My.Resources.fotogrammi
                    ' Starts from the layout height plus 50 and subtracts the three hidden groups;
                    ' for example, layout 400 with groups of 60, 80 and 40 gives 450 - 180 = 270
                    ' for the form and 220 for the layout.
                    _elapsedCount = MainLayout.Height + 50
                    _elapsedCount -= MarkerGroup.Height
                    _elapsedCount -= ActivationGroup.Height
                    _elapsedCount -= WriteSpeedGroup.Height
                    ' The layout loses them too (else Mono gives its spare height to the buttons' row, below the form).
                    MainLayout.Height = _elapsedCount - 50
                    Me.Height = _elapsedCount

            End Select

            'carica i nomi di file acquisiti in autocompletamento della condizione triggero 08/04/2011
            '05/11/2011 autocompletamento when condition log
            Dim UserDbStrList As New List(Of String)
            ' Only updatable controls whose DbMisCompleto_get path is non-blank and has a
            ' non-empty file name count. Names are uppercased and deduplicated, so "C:\x\temp.db"
            ' and "D:\TEMP.dbf" give the single entry "TEMP".
            For Each devlist As Dictionary(Of Integer, CtrlWinClass) In AppState.DisplayState.ControlCache.Values
                For Each singCtrl As CtrlWinClass In devlist.Values
                    If singCtrl.CtrlAggiornabile Then
                        If Trim(singCtrl.DbMisCompleto_get) <> "" Then
                            If (System.IO.Path.GetFileNameWithoutExtension(singCtrl.DbMisCompleto_get) <> "") Then
                                Dim ChannelNameToConsider As String = System.IO.Path.GetFileNameWithoutExtension(singCtrl.DbMisCompleto_get).ToUpper
                                If Not UserDbStrList.Contains(ChannelNameToConsider) Then
                                    UserDbStrList.Add(ChannelNameToConsider)
                                End If
                            End If
                        End If
                    End If
                Next
            Next

            ' Both sources are cleared before refilling, so they hold only the list built here.
            ConditionTextBox.AutoCompleteCustomSource.Clear()
            ConditionTextBoxAlternativeInterval.AutoCompleteCustomSource.Clear()

            For Each ch As String In UserDbStrList
                '05/11/2011
                ConditionTextBox.AutoCompleteCustomSource.Add("{ " & ch & " , [" & App.Devices.MdiController.GetLocalizedText("frmLog", "SUGGESTEDCHANNEL", Nothing) & "] }")
                ConditionTextBoxAlternativeInterval.AutoCompleteCustomSource.Add("{ " & ch & " , [" & App.Devices.MdiController.GetLocalizedText("frmLog", "SUGGESTEDCHANNEL", Nothing) & "] }")
            Next

            ' Suggest mode with a custom source shows a dropdown of matches from these lists only,
            ' without inline completion.
            ConditionTextBox.AutoCompleteMode = AutoCompleteMode.Suggest
            ConditionTextBoxAlternativeInterval.AutoCompleteMode = AutoCompleteMode.Suggest
            ConditionTextBox.AutoCompleteSource = AutoCompleteSource.CustomSource
            ConditionTextBoxAlternativeInterval.AutoCompleteSource = AutoCompleteSource.CustomSource


            ' Runs after autocomplete is set up and adjusts the trigger and alternate-interval
            ' fields to their current settings.
            Call AbilitaDisabilitaTriggermode()
            Call AbilitaDisabilitaAlternateInteval()

            'ToolTip per i campi condition
            GetHelpToolTip().SetToolTip(ConditionTextBox, App.Devices.MdiController.GetLocalizedText("ToolTip", "LOGTRIGGERCONDITION", Nothing))
            GetHelpToolTip().SetToolTip(ConditionTextBoxAlternativeInterval, App.Devices.MdiController.GetLocalizedText("ToolTip", "ALTERNATIVEINTERVALTRIGGERCONDITION", Nothing))

            'carica i dati dell'output path
            Dim PercorsoDefault As String = LandaVik.Folders.GET_Directory_Data_ECT("") & "\USER\" & StreamCopy.AppUtilities.LastStatusText & ".USR"

            Dim NuovoPercorso As String = App.Devices.MdiController.DeviceXmlStore.Carica_SingoloSettaggio(App.Devices.MdiController.RemoteDeviceManager, App.Devices.MdiController.CurrentAlterDeviceMode, StreamCopy.AppUtilities.LastStatusText, DirectoryVisibile, "Directory", False)

            If (Directory.Exists(NuovoPercorso)) Then
                PercorsoDefault = NuovoPercorso
            End If
            ' _logDescription keeps the chosen path for later use, and the label shows it with a
            ' file pattern appended.
            _logDescription = PercorsoDefault
            Call RinfrescaOutputdirectoryValue(_logDescription)

            'carica il colore del marker

            Me.MarkerColorPreview.BackColor = IxneLor.FormAndControlModule.GetNETColorFromInt(DisplayLogging.LogManager.SpareCounter)

            ' When this returns true, the settings are saved straight away on load, as if OK had
            ' been pressed.
            If GallaNor.BriraLix.GetFreezeRayStatus() Then
                Me.SaveLogSettings()
            End If

        End Sub
        ''' <summary>
        ''' Public so that other code can refresh the label; "C:\Data" is shown as
        ''' "C:\Data\LOG...*".
        ''' </summary>
        Public Sub RinfrescaOutputdirectoryValue(ByVal PercorsoDefault As String)
            Me.OutputDirectoryValue.Text = PercorsoDefault & "\LOG...*"
        End Sub

        ''' <summary>
        ''' Handles KeyDown on the form itself; every key except Escape is ignored.
        ''' </summary>
        Private Sub HandleEscapeKey(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
            Select Case e.KeyCode
                Case Keys.Escape
                    Me.Close()
            End Select
        End Sub

#End Region

        ''' <summary>
        ''' Saves only; this handler does not close the form.
        ''' </summary>
        Private Sub HandleRefresh(sender As Object, e As EventArgs) Handles OK_Button.Click
            Call Me.SaveLogSettings()
        End Sub
    End Class
End Namespace
