' Works out the active learn database and the requested sampling rates from the controls cached
' for each loaded display form, and shows or hides the Learn and Engine buttons on the MDI form.
' UpdateActiveLearnDatabase fills the shared LearnDbPath, and UpdateLearnCheckBox reads it, so the
' first should run before the second or the button stays hidden. RefreshLearnState sets
' BitSequenceHelper.IsLearnMode through HasUpdatableControls and then rebuilds the sampling-rate
' caption in MdiController.CurrentDeviceName. The Learn and Engine button methods only change a
' button's text and image when the localized text differs, and only toggle visibility when it
' actually changes.
Imports BRISATIXCommLibrary
Imports BRISATIXCommLibrary.BRISATIXEventInstruments
Imports BRISATIXCommLibrary.BRISATIXWinClass
Imports BRISATIXCommLibrary.BRISATIXMathFunforModule
Imports LandaVik
Imports LandaVik.BRISATIXDeviceFunctions
Imports BRISATIXDbClassLibrary
Imports DevComponents.DotNetBar
Imports Remotable32AgentInterface
Imports DevComponents.Instrumentation
Imports System.Math
Imports System.Security
Imports System.Security.Permissions
Imports AppState
Imports App.Devices
Imports BitSequenceConversion
Imports CalibrationLoading
Imports DeviceCommunication
Imports EngineOnOff

Namespace ControlConfiguration
    Partial Module CalibrationWindowLoader

        ''' <summary>
        ''' Path of a measurement database that has a learn table, or an empty string when no loaded
        ''' form supplies one; UpdateLearnCheckBox hides its button while this is empty.
        ''' </summary>
        Public LearnDbPath As String

        ''' <summary>
        ''' Walks the forms in index order and, for each form, checks its communication-enabled,
        ''' updatable controls. The Exit For only leaves the inner control loop, so the outer loop
        ''' goes on to later forms, and when several forms qualify the highest-indexed one sets the
        ''' final value.
        ''' </summary>
        Public Sub UpdateActiveLearnDatabase()

            Dim TempNomeCentrale As String
            ' The previous path is kept so the status texts are cleared only on a real change.
            Dim OldVar As String = LearnDbPath
            ' Reset first so that, if no control qualifies, the result is an empty path.
            LearnDbPath = ""

            For cN As Integer = 0 To CShort(UBound(DisplayState.FormStates))

                If DisplayState.FormStates(cN).Loaded Then

                    ' Cleared per form, so skipping repeated database names only applies among the
                    ' controls of one form.
                    TempNomeCentrale = ""
                    If DisplayState.ControlCache.ContainsKey(cN) Then
                        For Each objCtrlWin As CtrlWinClass In DisplayState.ControlCache.Item(cN).Values
                            With objCtrlWin
                                If .AbilitatoAllaComunicazione Then
                                    If .CtrlAggiornabile Then

                                        ' Skips a control whose trimmed, upper-cased database name
                                        ' matches the one just checked, avoiding repeat file and
                                        ' table lookups. Only consecutive repeats are skipped:
                                        ' with databases A, B, A, database A is checked twice.
                                        If Trim(UCase(.DbMisCompleto_get)) <> TempNomeCentrale Then
                                            ' Existence is tested on the path with the
                                            ' multi-device suffix removed, but the unmodified path
                                            ' is what gets stored in LearnDbPath.
                                            If System.IO.File.Exists(CleanMultiDeviceSuffix(.DbMisCompleto_get)) Then
                                                If .DbMisCompleto_get <> "" Then
                                                    If MdiController.DeviceXmlStore.DtbHaTabellaLearn(.DbMisCompleto_get) Then
                                                        LearnDbPath = .DbMisCompleto_get
                                                        Exit For
                                                    End If
                                                End If
                                            End If

                                            ' Recorded whether or not the checks passed, so a
                                            ' database that failed is not retried for the next
                                            ' control that uses the same name.
                                            TempNomeCentrale = Trim(UCase(.DbMisCompleto_get))

                                        End If

                                    End If
                                End If
                            End With

                        Next
                    End If

                End If

            Next

            ' Status texts are cleared only when the path changes to a non-blank value; a change
            ' to an empty path leaves them as they were.
            If LearnDbPath <> OldVar Then
                If Trim(LearnDbPath) <> "" Then
                    LearnStatusText = ""
                    LearnStatusDetail = ""
                End If

            End If

        End Sub

        ''' <summary>
        ''' Sets learn mode from the cached controls, clears the shared calibration message and
        ''' counter when learn mode is off, then rebuilds the sampling-rate caption.
        ''' </summary>
        Public Sub RefreshLearnState()

            BitSequenceHelper.IsLearnMode = HasUpdatableControls()

            If Not BitSequenceHelper.IsLearnMode Then
                CalibrationLoader.SharedMessage = ""
                CalibrationLoader.SharedCounter = 0
            End If

            BuildSamplingRatesText()

        End Sub

        ''' <summary>
        ''' Returns True on the first updatable control whose tipo is one of the listed codes, and
        ''' False if no loaded form has one. Unlike UpdateActiveLearnDatabase, the
        ''' communication-enabled flag is not checked. The code list matches the one in
        ''' BuildSamplingRatesText, so learn mode and the caption are based on the same controls.
        ''' </summary>
        Public Function HasUpdatableControls() As Boolean

            For cN As Integer = 0 To UBound(DisplayState.FormStates)

                If DisplayState.FormStates(cN).Loaded Then
                    If DisplayState.ControlCache.ContainsKey(cN) Then
                        For Each objCtrlWin As CtrlWinClass In DisplayState.ControlCache.Item(cN).Values
                            With objCtrlWin
                                If .CtrlAggiornabile Then
                                    Select Case objCtrlWin.tipo

                                        Case 2, 4, 5, 6, 11, 13, 103, 104, 105, 123

                                            Return True

                                    End Select
                                End If
                            End With

                        Next
                    End If
                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Collects the distinct sampling frequencies, in hertz, of the same controls
        ''' HasUpdatableControls looks at, and formats them into a caption stored in
        ''' MdiController.CurrentDeviceName.
        ''' </summary>
        Public Sub BuildSamplingRatesText()

            Dim SamplingRateAsFrequencyList As New List(Of Double)
            Dim SamplingRateEventMode As Boolean = False

            For cN As Integer = 0 To UBound(DisplayState.FormStates)

                If DisplayState.FormStates(cN).Loaded Then
                    If DisplayState.ControlCache.ContainsKey(cN) Then
                        For Each objCtrlWin As CtrlWinClass In DisplayState.ControlCache.Item(cN).Values
                            With objCtrlWin
                                If .CtrlAggiornabile Then

                                    Select Case objCtrlWin.tipo

                                        Case 2, 4, 5, 6, 11, 13, 103, 104, 105, 123

                                            ' Event sampling has no fixed rate, so it only sets a
                                            ' flag that adds the " oo" marker later.
                                            If .SamplingType = LorneNex.SamplingTypes.Event Then
                                                SamplingRateEventMode = True

                                            ' Manually activated sampling is entered as a rate of
                                            ' 0.0, added at most once.
                                            ElseIf .SamplingType = LorneNex.SamplingTypes.Configurable_period_with_impulsive_manual_activator Then
                                                Dim AddedSampleRate As Double = 0.0
                                                If Not SamplingRateAsFrequencyList.Contains(AddedSampleRate) Then
                                                    SamplingRateAsFrequencyList.Add(AddedSampleRate)
                                                End If
                                            Else
                                                ' Frequency is the reciprocal of the minimum
                                                ' interval: 0.5 s gives 2.0 and 2 s gives 0.5.
                                                ' Duplicates are found by exact Double equality.
                                                Dim AddedSampleRate As Double = 1.0 / objCtrlWin.MinimumSamplingIntervalInSeconds
                                                If Not SamplingRateAsFrequencyList.Contains(AddedSampleRate) Then
                                                    SamplingRateAsFrequencyList.Add(AddedSampleRate)
                                                End If
                                            End If

                                    End Select
                                End If
                            End With

                        Next
                    End If
                End If
            Next

            ' Event-sampled controls add nothing to the list. If they are the only ones, the text
            ' holds only the " oo" marker.
            If SamplingRateAsFrequencyList.Count = 0 AndAlso Not SamplingRateEventMode Then
                ' With no qualifying controls, the caption is empty rather than an empty pair of
                ' brackets.
                MdiController.CurrentDeviceName = ""

            Else
                ' Ascending order puts the 0.0 entry for manual activation first.
                SamplingRateAsFrequencyList.Sort()

                ' For intervals of 2 s and 0.5 s plus an event-sampled control, the text grows to
                ' " (" + label + " r1; r2; oo;". Here r1 and r2 are 0.5 and 2.0, each formatted by
                ' NUM_to_STRINGA_decimali_significativi with 2 and ".". It then loses the last ";"
                ' and gains " )".
                MdiController.CurrentDeviceName = " (" + MdiController.GetLocalizedText("frmMDI", "REQUESTEDSAMPLINGRATES", Nothing)
                For Each AddedSampleRate As Double In SamplingRateAsFrequencyList
                    MdiController.CurrentDeviceName = MdiController.CurrentDeviceName + " " + NUM_to_STRINGA_decimali_significativi(AddedSampleRate, 2, ".") + ";"
                Next
                If SamplingRateEventMode Then
                    MdiController.CurrentDeviceName = MdiController.CurrentDeviceName + " oo;"
                End If

                ' A rate or the " oo" marker is always present here, so the text always ends in ";".
                ' This drops only that last separator before " )" is added.
                MdiController.CurrentDeviceName = MdiController.CurrentDeviceName.Substring(0, MdiController.CurrentDeviceName.Length - 1)

                ' Closes the bracket opened with the localized label.
                MdiController.CurrentDeviceName = MdiController.CurrentDeviceName + " )"

            End If

        End Sub

        ''' <summary>
        ''' Sets the application background to the logo resource and then refreshes the MDI window
        ''' menus.
        ''' </summary>
        Public Sub ShowSplashLogo(ByVal ShowScreen As Boolean)

            UpdateBackground(My.Resources.logo_200_2015)

            MdiController.UpdateWindowMenus()

        End Sub

        ''' <summary>
        ''' Calls BitSequenceHelper.CheckCalibrationLoaded once if any loaded form with a display
        ''' form reports a historized state.
        ''' </summary>
        Public Sub CheckThumbsHistorized()

            Dim AllThumbsHistorized As Boolean = False

            For I As Short = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(I).Loaded Then
                    If DisplayState.DisplayForms(I) IsNot Nothing Then
                        ' Starts False for each form, so a form that does not set it counts as not
                        ' historized.
                        Dim NewHistorized As Boolean = False
                        DisplayState.DisplayForms(I).GetHistorizedState(NewHistorized)
                        ' The Or accumulates, so one True from any form is enough to trigger the
                        ' calibration check.
                        AllThumbsHistorized = AllThumbsHistorized Or NewHistorized

                    End If
                End If
            Next

            If AllThumbsHistorized Then
                BitSequenceHelper.CheckCalibrationLoaded()
            End If

        End Sub

        ''' <summary>
        ''' Shows the Learn button only when DisplayState.IsTooltipShown is set, LearnDbPath is
        ''' non-empty, the database passes the DeviceXmlStore learn check and ZoomLevel is 1. The
        ''' state code returned by DeviceVersionUpdater.ReadStaticTable then picks the label.
        ''' </summary>
        Public Sub UpdateLearnCheckBox()
            Dim MemorystickPercent As ULong
            Dim SampleRequest_ms As ULong
            Dim LearnCmdDirect As Boolean
            Dim LearnSts As Boolean

            ' Each early exit hides the button before returning, so a button left over from an
            ' earlier state does not stay on screen.
            If Not DisplayState.IsTooltipShown Then
                If MdiController.MdiForm.CheckLearn.Visible Then
                    MdiController.MdiForm.CheckLearn.Visible = False
                End If
                Exit Sub

            End If

            If LearnDbPath = "" Then
                If MdiController.MdiForm.CheckLearn.Visible Then
                    MdiController.MdiForm.CheckLearn.Visible = False
                End If
                Exit Sub
            End If

            ' A False result from this DeviceXmlStore check on the learn database hides the
            ' button.
            If MdiController.DeviceXmlStore.DtbHaTabellaLearnEEnableLearnPerF5Display(LearnDbPath) Then

                ' At any zoom level other than 1 the button is hidden.
                If DisplayState.ZoomLevel = 1 Then
                    Dim EverythingOK As Boolean = False
                    ' The return value selects the case below. SampleRequest_ms and LearnSts are
                    ' read afterwards only in the 0 case, and LearnCmdDirect is not read.
                    MemorystickPercent = DeviceVersionUpdater.ReadStaticTable(SampleRequest_ms, LearnCmdDirect, LearnSts)

                    Select Case MemorystickPercent
                        Case 1UL
                            Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) + " On"
                            ' The image changes only together with the text, so a button whose
                            ' text already matches keeps whatever image it has.
                            If MdiController.MdiForm.CheckLearn.Text <> btnTxtFromMenu Then
                                MdiController.MdiForm.CheckLearn.Text = btnTxtFromMenu
                                MdiController.MdiForm.CheckLearn.Image = My.Resources.Learn_on
                                EverythingOK = True
                            End If
                            If MdiController.MdiForm.CheckLearn.Visible = False Then
                                MdiController.MdiForm.CheckLearn.Visible = True
                                EverythingOK = True
                            End If

                        ' Code 2 mirrors code 1, with the " Off" label and the Learn_off image.
                        Case 2UL
                            Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) + " Off"
                            If MdiController.MdiForm.CheckLearn.Text <> btnTxtFromMenu Then
                                MdiController.MdiForm.CheckLearn.Text = btnTxtFromMenu
                                MdiController.MdiForm.CheckLearn.Image = My.Resources.Learn_off
                                EverythingOK = True
                            End If
                            If MdiController.MdiForm.CheckLearn.Visible = False Then
                                MdiController.MdiForm.CheckLearn.Visible = True
                                EverythingOK = True
                            End If

                        ' With LearnSts False, a SampleRequest_ms of 1 gives "def.(On)" and any
                        ' other value gives "def.(Off)". With LearnSts True the label is
                        ' "def.(???)". All three use the Learn_default image.
                        Case 0UL

                            If Not LearnSts Then
                                If SampleRequest_ms = 1 Then
                                    Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) + " def.(On)"
                                    If MdiController.MdiForm.CheckLearn.Text <> btnTxtFromMenu Then
                                        MdiController.MdiForm.CheckLearn.Text = btnTxtFromMenu
                                        MdiController.MdiForm.CheckLearn.Image = My.Resources.Learn_default
                                        EverythingOK = True
                                    End If
                                    If MdiController.MdiForm.CheckLearn.Visible = False Then
                                        MdiController.MdiForm.CheckLearn.Visible = True
                                        EverythingOK = True
                                    End If
                                Else
                                    Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) + " def.(Off)"
                                    If MdiController.MdiForm.CheckLearn.Text <> btnTxtFromMenu Then
                                        MdiController.MdiForm.CheckLearn.Text = btnTxtFromMenu
                                        MdiController.MdiForm.CheckLearn.Image = My.Resources.Learn_default
                                        EverythingOK = True
                                    End If
                                    If MdiController.MdiForm.CheckLearn.Visible = False Then
                                        MdiController.MdiForm.CheckLearn.Visible = True
                                        EverythingOK = True
                                    End If
                                End If

                            Else
                                Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) + " def.(???)"
                                If MdiController.MdiForm.CheckLearn.Text <> btnTxtFromMenu Then
                                    MdiController.MdiForm.CheckLearn.Text = btnTxtFromMenu
                                    MdiController.MdiForm.CheckLearn.Image = My.Resources.Learn_default
                                    EverythingOK = True
                                End If
                                If MdiController.MdiForm.CheckLearn.Visible = False Then
                                    MdiController.MdiForm.CheckLearn.Visible = True
                                    EverythingOK = True
                                End If
                            End If

                        ' Any code other than 0, 1 or 2 hides the button.
                        Case Else

                            If MdiController.MdiForm.CheckLearn.Visible Then
                                MdiController.MdiForm.CheckLearn.Visible = False
                                EverythingOK = True
                            End If

                    End Select

                Else
                    If MdiController.MdiForm.CheckLearn.Visible Then
                        MdiController.MdiForm.CheckLearn.Visible = False
                    End If
                End If

            Else
                If MdiController.MdiForm.CheckLearn.Visible Then
                    MdiController.MdiForm.CheckLearn.Visible = False
                End If
            End If

        End Sub

        ''' <summary>
        ''' Follows the same gating as UpdateLearnCheckBox for the tooltip flag and an empty path,
        ''' here EngineDbPath, but has no zoom check. EngineOnOffHelper.ReadEngineStatus returns a
        ''' key value and sets EngineSts.
        ''' </summary>
        Public Sub UpdateEngineButton()
            Dim EngineSts As Boolean

            If Not DisplayState.IsTooltipShown Then
                If MdiController.MdiForm.Engine.Visible Then
                    MdiController.MdiForm.Engine.Visible = False
                End If
                Exit Sub

            End If

            If EngineDbPath = "" Then
                If MdiController.MdiForm.Engine.Visible Then
                    MdiController.MdiForm.Engine.Visible = False
                End If
                Exit Sub
            End If

            If MdiController.DeviceXmlStore.DtbHaEngineOnOff(EngineDbPath) Then

                Dim LocalOnlyEngineOnOffAllowedButtonEnabled As Boolean = False
                ' The returned key decides the label, and EngineSts vetoes showing the button at
                ' all.
                Dim AcquisitionDB_EngineStart_KEY_Value As ULong = EngineOnOffHelper.ReadEngineStatus(EngineSts)

                ' The button is shown only when EngineSts is False and the key is 0 or 1. For
                ' example, False with key 1 shows the " Off" label and Engine_Off image, while key
                ' 2, or EngineSts True, hides it.
                If Not EngineSts And (AcquisitionDB_EngineStart_KEY_Value = 0 Or AcquisitionDB_EngineStart_KEY_Value = 1) Then
                    Select Case AcquisitionDB_EngineStart_KEY_Value
                        ' Key 0 shows the " On" label with the Engine_On image.
                        Case 0UL
                            Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_ENGINE", Nothing) + " On"
                            If MdiController.MdiForm.Engine.Text <> btnTxtFromMenu Then
                                MdiController.MdiForm.Engine.Text = btnTxtFromMenu
                                MdiController.MdiForm.Engine.Image = My.Resources.Engine_On
                                LocalOnlyEngineOnOffAllowedButtonEnabled = True
                            End If
                            If MdiController.MdiForm.Engine.Visible = False Then
                                MdiController.MdiForm.Engine.Visible = True
                                LocalOnlyEngineOnOffAllowedButtonEnabled = True
                            End If

                        Case 1UL
                            Dim btnTxtFromMenu As String = MdiController.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_ENGINE", Nothing) + " Off"
                            If MdiController.MdiForm.Engine.Text <> btnTxtFromMenu Then
                                MdiController.MdiForm.Engine.Text = btnTxtFromMenu
                                MdiController.MdiForm.Engine.Image = My.Resources.Engine_Off
                                LocalOnlyEngineOnOffAllowedButtonEnabled = True
                            End If
                            If MdiController.MdiForm.Engine.Visible = False Then
                                MdiController.MdiForm.Engine.Visible = True
                                LocalOnlyEngineOnOffAllowedButtonEnabled = True
                            End If
                    End Select
                Else
                    ' Every state outside the two handled keys hides the button here.
                    If MdiController.MdiForm.Engine.Visible Then
                        MdiController.MdiForm.Engine.Visible = False
                        LocalOnlyEngineOnOffAllowedButtonEnabled = True
                    End If
                End If

            Else
                ' A False result from the DeviceXmlStore engine check on EngineDbPath also hides
                ' the button.
                If MdiController.MdiForm.Engine.Visible Then
                    MdiController.MdiForm.Engine.Visible = False
                End If
            End If

        End Sub
    End Module
End Namespace
