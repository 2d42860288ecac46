' Handles several device editor form events. It switches translations between collapsed into one
' master language and separate. It sizes the progress bar to its panel and shows each editor
' panel's main splitter only when its binding source has rows. It also saves the window bounds as
' a comma-separated setting and, on activation, applies a pending window-state or close request.
' The translation toggle and the activation handler share state through Generico.SharedVars and
' WindowMessageStateModule, and each pending flag is cleared before it is acted on.
Option Explicit On

Imports ECTDbClassLibrary
Imports GallaNor
Imports IxneLor
Imports LandaVik
Imports IxdeLio
Imports DeviceContext
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports DeviceEditorHost
Imports WindowMessaging

Namespace CanIdEditor
Partial Friend Class DeviceEditorForm
	Inherits Form

	''' <summary>
	''' When checked, the user picks a master language from two rows. A first call with False only
	''' counts into Base and Traslation. The user is asked to confirm only if Base &gt; 0, and a
	''' second call with True then does the copy. When unchecked, one call with True uses the
	''' selected language and nothing is asked. A cancelled or declined choice restores the check
	''' boxes and leaves without touching the shared flag or the device table.
	''' </summary>
	Private Sub OnTranslationDisabledCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
		' The state is read once, so the persisting step at the end compares the value the user
		' set.
		Dim ABChecked As Boolean = TranslationDisabled.Checked
		'
		If ABChecked Then
			'Scelta della lingua Master
			'
			Dim LanguageList As New FrmListaStringhePlain
			Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, LanguageList, "frmListaStringhePlain", True)
			LanguageList.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_MASTER_LANGUAGE", Nothing)
			LanguageList.My_CancelVisibility = False
			LanguageList.My_MultiSelectFlag = False
			LanguageList.My_RecordsCount = 0
			' Cleared so the check after the dialog sees only a row chosen in this dialog.
			LanguageList.My_Record = Nothing
			LanguageList.My_List = New DataTable
			LanguageList.My_Rowfilter = ""
			LanguageList.My_List.Columns.Clear()
			LanguageList.My_List.Columns.Add(AggiungiCampo("LanguageIndex", 4, Nothing))
			LanguageList.My_List.Columns.Add(AggiungiCampo("Language", 10, Nothing))
			'
			Dim LanguageRow As DataRow = LanguageList.My_List.NewRow
			' Exactly two rows, whose indices 0 and 1 match LanguageNames(0) and (1); the code
			' below assumes only these two languages.
			LanguageRow("LanguageIndex") = 0
			LanguageRow("Language") = Generico.SharedVars.LanguageNames(0)
			LanguageList.My_List.Rows.Add(LanguageRow)
			LanguageRow = LanguageList.My_List.NewRow
			LanguageRow("LanguageIndex") = 1
			LanguageRow("Language") = Generico.SharedVars.LanguageNames(1)
			LanguageList.My_List.Rows.Add(LanguageRow)
			'
			LanguageList.My_ColumnNameToSort = ""
			' A one-by-two array holding the data column name and its localised header text.
			LanguageList.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
			LanguageList.My_ColumnNamesToShowInTheVariableList(0, 0) = "Language"
			LanguageList.My_ColumnNamesToShowInTheVariableList(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LANGUAGE", Nothing)
			LanguageList.CaricaValori()
			'
			Dim WasDialogActive As Boolean = Generico.SharedVars.extern_DialogIsActive
			' The previous dialog flag is restored after the modal dialog, so nested dialogs keep
			' the outer value.
			Generico.SharedVars.extern_DialogIsActive = True
			LanguageList.ShowDialog(Generico.SharedVars.CurrentForm)
			Generico.SharedVars.extern_DialogIsActive = WasDialogActive
			LanguageList.Dispose()
			'
			If LanguageList.My_Record IsNot Nothing Then
				' The first selected row gives the master language index.
				Dim sourceLanguage As Integer = Convert.ToInt32(LanguageList.My_Record(0)("LanguageIndex"))
				Dim Base As Integer = 0
				Dim Traslation As Integer = 0
				'
				ZenbeDor.AlignTranslatableTextsIfTranslationsAreCollapsed(ActiveDevice.CurrentDevice, Generico.SharedVars.LanguageNames, sourceLanguage, False, Base, Traslation)
				'
				Dim MyRes As MsgBoxResult = MsgBoxResult.Yes
				'
				If Base > 0 Then
					' The destination is always the other language. For example, source 1 gives
					' LanguageIndex 1 and DestinationLanguage 0.
					Dim DestinationLanguage As Integer = 0
					Dim LanguageIndex As Integer = 0
					'
					If sourceLanguage = 0 Then
						LanguageIndex = 0
						DestinationLanguage = 1
					Else
						LanguageIndex = 1
						DestinationLanguage = 0
					End If
					'
					Dim MyMsg As String() = {Base.ToString, Generico.SharedVars.LanguageNames(DestinationLanguage), Generico.SharedVars.LanguageNames(LanguageIndex), Traslation.ToString, Generico.SharedVars.LanguageNames(LanguageIndex), Generico.SharedVars.LanguageNames(DestinationLanguage), Generico.SharedVars.LanguageNames(LanguageIndex)}
					' DefaultButton2 makes No the default answer. If Base is 0 this call is
					' skipped and MyRes stays Yes, so the copy runs without asking.
					MyRes = CymeTix.Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, CShort(190), MyMsg)
				End If
				'
				If MyRes = MsgBoxResult.Yes Then
					'
					'Copia da lingua Master
					'
					ZenbeDor.AlignTranslatableTextsIfTranslationsAreCollapsed(ActiveDevice.CurrentDevice, Generico.SharedVars.LanguageNames, sourceLanguage, True, Base, Traslation)
					'
				Else
					'
					'ripristino checkbox
					RemoveHandler TranslationDisabled.CheckedChanged, AddressOf OnTranslationDisabledCheckedChanged
					' The handler is detached first, so clearing TranslationDisabled does not call
					' this method again.
					TranslationEnabled.Checked = True
					TranslationDisabled.Checked = False
					AddHandler TranslationDisabled.CheckedChanged, AddressOf OnTranslationDisabledCheckedChanged
					Exit Sub
				End If
			Else													'nessuna lingua scelta: ripristina checkbox
				'
				'ripristino checkbox
				RemoveHandler TranslationDisabled.CheckedChanged, AddressOf OnTranslationDisabledCheckedChanged
				' Same restore path when no language was selected.
				TranslationEnabled.Checked = True
				TranslationDisabled.Checked = False
				AddHandler TranslationDisabled.CheckedChanged, AddressOf OnTranslationDisabledCheckedChanged
				Exit Sub
			End If
		Else
			' On unchecking, the call passes True with the selected language as source and shows
			' no prompt.
			Dim Base As Integer = 0
			Dim Traslation As Integer = 0
			'
			ZenbeDor.AlignTranslatableTextsIfTranslationsAreCollapsed(ActiveDevice.CurrentDevice, Generico.SharedVars.LanguageNames, Generico.SharedVars.extern_Selected_Language, True, Base, Traslation)
		End If
		'
		If ABChecked <> Generico.SharedVars.extern_TraslationsAreCollapsed Then
			' Written only on a real change. The flag is stored in the first TabCan row's
			' CollapseTranslations, then the change flag, the groups table look and the memory map
			' values are refreshed.
			Generico.SharedVars.extern_TraslationsAreCollapsed = ABChecked
			ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabCan").Rows(0)("CollapseTranslations") = Generico.SharedVars.extern_TraslationsAreCollapsed
			CalibrationImporter.UpdateChangeFlagAndRefresh()
			ControlRegistry.GetGroups().SistemaAspettoTabellaGruppi()
			ControlRegistry.GetMemory().LeggiValoriRecordMemoryMap()
		End If
		'
		EditorStartup.CurrentDescriptor.TranslationDisabled.Checked = Generico.SharedVars.extern_TraslationsAreCollapsed
	End Sub

	Private Sub OnResizeProgressBar(ByVal sender As Object, ByVal e As System.EventArgs) Handles Info.Resize
		' AutoSize is turned off so the set width is kept. For example, Info at 440 px gives a 400
		' px bar.
		GeneralProgressBar.AutoSize = False
		GeneralProgressBar.Width = Info.Width - 40
	End Sub

	Private Sub OnSaveWindowCoordinates(ByVal sender As Object, ByVal e As System.EventArgs)
		SaveWindowCoordinates()
	End Sub

	Private Sub OnFormClosing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs)
	End Sub

	Private Sub TabCalibrationsObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabCalibrationsObjects.SelectedIndexChanged
	End Sub

	''' <summary>
	''' Each Update…SplitterVisibility handler hides its panel's main splitter when the bound list
	''' is empty and shows it once there is at least one row.
	''' </summary>
	Private Sub UpdateMapsSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs)
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetMapsMain() Is Nothing Then Exit Sub
		ControlRegistry.GetMapsMain().ArraysMainSplitterContainer.Visible = GetMapsSource().List.Count > 0
	End Sub

	Private Sub UpdateCuboidsSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs)
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetCuboidsMain() Is Nothing Then Exit Sub
		ControlRegistry.GetCuboidsMain().ArraysMainSplitterContainer.Visible = GetCuboidsSource().List.Count > 0
	End Sub

	Private Sub UpdateCurvesSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs)
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetCurvesMain() Is Nothing Then Exit Sub
		ControlRegistry.GetCurvesMain().ArraysMainSplitterContainer.Visible = GetCurvesSource().List.Count > 0
	End Sub

	''' <summary>
	''' The shared axes splitter follows CalibrationBindingSource's count.
	''' </summary>
	Private Sub UpdateSharedAxesSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs) Handles CalibrationBindingSource.CurrentChanged
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetSharedAxesMain() Is Nothing Then Exit Sub
		ControlRegistry.GetSharedAxesMain().ArraysMainSplitterContainer.Visible = GetCalibrationBindingSource().List.Count > 0
	End Sub

	Private Sub UpdateValuesSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs)
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetValues() Is Nothing Then Exit Sub
		ControlRegistry.GetValues().ValuesMainSplitContainer.Visible = GetValuesSource().List.Count > 0
	End Sub

	Private Sub UpdateChannelsSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs)
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetChannels() Is Nothing Then Exit Sub
		ControlRegistry.GetChannels().ChannelsMainSplitContainer.Visible = GetChannelsSource().List.Count > 0
	End Sub

	''' <summary>
	''' The virtual channels splitter is refreshed whenever IdListBindingSource's current item
	''' changes.
	''' </summary>
	Private Sub UpdateVirtualChannelsSplitterVisibility(ByVal sender As Object, ByVal e As EventArgs) Handles IdListBindingSource.CurrentChanged
		' Mono's binding sources report a position while the form is being built, before the panels exist.
		If ControlRegistry.GetVirtualChannels() Is Nothing Then Exit Sub
		ControlRegistry.GetVirtualChannels().VirtualChannelsMainSplitContainer.Visible = GetVirtualChannelsSource().List.Count > 0
	End Sub

	''' <summary>
	''' Stored as "Left,Top,Width,Height,State", with WindowState as its integer value. For example,
	''' a maximized window gives "100,50,800,600,2". Failures are only logged, so closing is never
	''' blocked.
	''' </summary>
	Private Sub SaveWindowCoordinates()
		Try
			Dim SettingsString As String
			'
			SettingsString = Me.Left.ToString.Trim & "," & Me.Top.ToString.Trim & "," & Me.Width.ToString.Trim & "," & Me.Height.ToString.Trim & "," & CInt(Me.WindowState).ToString.Trim
			'
			SetECTClientSettingRegistryValue("IxdeLioCoordinates", SettingsString)
			'
		Catch ex As Exception
			SuperDebugPrintError(ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Both pending requests are handled only while the form is enabled, and the window-state
	''' request also needs the form to be visible. Each request is handled only when this is the
	''' single open form.
	''' </summary>
	Private Sub OnActivatedCheckPendingActions(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
		Try
			If Me.Enabled Then
				If Me.Visible Then
					If WindowMessageStateModule._windowStateChanged Then
						' The flag is cleared before acting, so the request is applied at most
						' once even if applying it throws.
						WindowMessageStateModule._windowStateChanged = False
						Try
							'If not minimized, init to user passed state
							'We start minimized in cases when the editor is launched from thread which is not the main thread
							If My.Application.OpenForms.Count = 1 Then
								' The state changes only when it crosses the minimized boundary.
								' For example, a Minimized form with a Normal request is restored,
								' while a Normal form with a Maximized request is left as it is.
								If (Me.WindowState = FormWindowState.Minimized And GallaNor.ProcessAndWindowModule.NumeroInWindowState(WindowMessageStateModule._windowStateValue) <> FormWindowState.Minimized) _
								 Or (Me.WindowState <> FormWindowState.Minimized And GallaNor.ProcessAndWindowModule.NumeroInWindowState(WindowMessageStateModule._windowStateValue) = FormWindowState.Minimized) Then
									Me.WindowState = GallaNor.ProcessAndWindowModule.NumeroInWindowState(WindowMessageStateModule._windowStateValue)
								End If
							End If
						Catch ex As Exception
							SuperDebugPrintError(ex.Message)
						End Try
					End If
				End If
				'
				If My.Application.OpenForms.Count = 1 Then
					If WindowMessaging.WindowMessageStateModule._closeRequested Then
						Try
							WindowMessaging.WindowMessageStateModule._closeRequested = False 'viene trattata solo la prima volta (nella creazione della form)
							'
							EditorStartup.MyClassEnd = IxdeLioExitCode.ECTHIDE
							Me.Close()
						Catch ex As Exception
							SuperDebugPrintError(ex.Message)
							'se l'editor ha dei controlli aperti non è possibile chiuderlo
							WindowMessaging.WindowMessageStateModule._closeRequested = True 'lo mette a true in modo che venga ripreso al successivo Activated
						End Try
					End If
				End If
				'
			End If
		Catch ex As Exception
			SuperDebugPrintError(ex.Message)
		End Try
	End Sub

	Private Sub OnTestButtonClick(ByVal sender As Object, ByVal e As EventArgs) Handles TestButton.Click
	End Sub

End Class
End Namespace
