' Shared helpers for the calibration editor: they check which forms are open, test whether an
' editor name is free, make sure the DEVICE and USER data folders exist, and pick the current user
' from the registry. They also open a dialog that deletes a chosen calibration file and its
' companion files, and start communication for the loaded calibrations when the session goes
' online. State passes through module fields and through CalibrationSession.IsOnline. IsOnline
' gates InitFormCommunication, so BeginBulkInit sets it before looping over the forms.
Imports System.Windows.Forms
Imports LandaVik.Folders
Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule

Namespace CalibrationEditor
	Module CalibrationHelpers
		Public DefaultLayout As LayoutInfo
		Public Function IsFormShown(ByRef targetForm As Form) As Boolean
			Return False
		End Function
		''' <summary>
		''' Walks My.Application.OpenForms and stops at the first form whose Name equals formName;
		''' no match returns False.
		''' </summary>
		Public Function IsFormNameOpen(ByRef formName As String) As Boolean
			Dim openForm As DalmeTra.CalibC
			Dim found As Boolean

			found = False
			For Each openForm In My.Application.OpenForms
				If openForm.Name = formName Then
					found = True
					Exit For
				End If
			Next
			IsFormNameOpen = found
		End Function
		''' <summary>
		''' Same scan as IsFormNameOpen, but matches on the window caption (Text) instead of Name.
		''' </summary>
		Public Function IsCalibTextOpen(ByRef formText As String) As Boolean
			Dim openForm As DalmeTra.CalibC
			Dim found As Boolean

			found = False
			For Each openForm In My.Application.OpenForms
				If openForm.Text = formText Then
					found = True
					Exit For
				End If
			Next
			IsCalibTextOpen = found
		End Function
		''' <summary>
		''' Only loaded calibrations count, and the comparison ignores case through UCase: an editor
		''' titled "Map1" makes "MAP1" unavailable. CalibrationEditors is indexed with the same
		''' index as Calibrations, so the two arrays must stay parallel. An empty Calibrations array
		''' (UBound -1) skips the loop and returns True.
		''' </summary>
		Public Function IsNameAvailable(ByRef editorName As String) As Boolean
			Dim available As Boolean
			Dim index As Int32

			available = True
			' CShort limits the upper bound to the Int16 range; a larger bound overflows.
			For index = 0 To CShort(UBound(App.State.ApplicationState.Calibrations))
					If App.State.ApplicationState.Calibrations(index).FormLoaded Then
						If UCase(App.State.ApplicationState.CalibrationEditors(index).Text) = UCase(editorName) Then
							available = False
							Exit For
						End If
					End If
			Next
			IsNameAvailable = available
		End Function

		Public Sub EnsureDeviceFolder()
			Dim folderName As String
			Dim user_fullpath As String

			' Dir with vbDirectory returns an empty string when the folder is missing, and only
			' then is it created; a creation error is logged, not raised.
			user_fullpath = GET_Directory_Data_ECT("") & "\DEVICE\"
			folderName = Dir(user_fullpath, vbDirectory)
			If folderName = "" Then
				' directory not exist
				Try
					IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\DEVICE\")
				Catch ex As Exception
					SuperDebugPrint(ex.Message)
				End Try
			End If
		End Sub

		''' <summary>
		''' Picks the active user from the registry value "UserName" and keeps that value in sync.
		''' Each user is a directory named &lt;name&gt;.USR under USER. Every branch passes the
		''' chosen name through CorreggiUserName and writes it back to the registry.
		''' </summary>
		Public Sub LoadUserName()
			Dim nome_user As String
			Dim nomefile_registrazione As String
			Dim s As String
			nome_user = ""

			Try
				nome_user = CStr(LandaVik.RegistryUtilityModule.GetECTClientSettingRegistryValue(False, "UserName", "DEFAULT"))
			Catch ex As Exception
				SuperDebugPrint(ex.Message)
				' A failed registry read falls back to "DEFAULT" and stores it at once.
				nome_user = "DEFAULT"
				LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", nome_user)
			End Try

			nomefile_registrazione = GET_Directory_Data_ECT("") & "\USER\" & nome_user & ".USR"
			' The registry holds the bare name, so "ANNA" is found only if the directory
			' USER\ANNA.USR exists.
			If nome_user <> "" And IO.Directory.Exists(nomefile_registrazione) Then
				DeviceHelpers.DeviceUtilities.user_name = nome_user
				CorreggiUserName(DeviceHelpers.DeviceUtilities.user_name)
				LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", DeviceHelpers.DeviceUtilities.user_name)
			Else
				' First run with no USER folder: creates it with a DEFAULT.USR user directory and
				' selects "DEFAULT".
				If Not IO.Directory.Exists(GET_Directory_Data_ECT("") & "\USER\") Then
					' creo la directory degli user
					IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\")
					IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")
					DeviceHelpers.DeviceUtilities.user_name = "DEFAULT"
					CorreggiUserName(DeviceHelpers.DeviceUtilities.user_name)
					LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", DeviceHelpers.DeviceUtilities.user_name)
				Else
					' The USER folder exists but holds no .USR directories: DEFAULT.USR is ensured
					' and the name is stored with its extension, "DEFAULT.USR".
					If IO.Directory.GetDirectories(GET_Directory_Data_ECT("") & "\USER\", "*.USR").Length = 0 Then
						If Not IO.Directory.Exists(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR") Then
							IO.Directory.CreateDirectory(GET_Directory_Data_ECT("") & "\USER\DEFAULT.USR")
						End If
						DeviceHelpers.DeviceUtilities.user_name = "DEFAULT.USR"
						CorreggiUserName(DeviceHelpers.DeviceUtilities.user_name)
						LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", DeviceHelpers.DeviceUtilities.user_name)
					Else
						' Dir returns only the first matching entry's name, suffix included, which
						' is then uppercased.
						s = Dir(GET_Directory_Data_ECT("") & "\USER\\*.USR", FileAttribute.Directory)
						DeviceHelpers.DeviceUtilities.user_name = UCase(s)
						CorreggiUserName(DeviceHelpers.DeviceUtilities.user_name)
						LandaVik.RegistryUtilityModule.SetECTClientSettingRegistryValue("UserName", DeviceHelpers.DeviceUtilities.user_name)
					End If
				End If
			End If
		End Sub


		''' <summary>
		''' A state of 1 sets the bit; every other state, including 2 or 255, clears it.
		''' </summary>
		Public Sub SetBitFlag(ByRef value As Byte, ByRef state As Byte, ByRef bit As Byte)
			If state = 1 Then
				Setta_Bit_on(value, bit)
			Else
				Setta_Bit_off(value, bit)
			End If
		End Sub

		''' <summary>
		''' Removes a trailing ".USR" in any case, turning "default.usr" into "default". A name of
		''' exactly ".USR" is left alone, because the length test needs more than four characters.
		''' </summary>
		Public Sub StripUsrExtension()
			If Len(DeviceHelpers.DeviceUtilities.user_name) > Len(".USR") Then
				If UCase(DeviceHelpers.DeviceUtilities.user_name).EndsWith(".USR") Then
					DeviceHelpers.DeviceUtilities.user_name = Left$(DeviceHelpers.DeviceUtilities.user_name, Len(DeviceHelpers.DeviceUtilities.user_name) - Len(".USR"))
				End If
			End If
		End Sub
		Public LastTickTime As Double
		''' <summary>
		''' Every call records the current tick in LastTickTime, even for commands it does not
		''' handle.
		''' </summary>
		Public Sub HandleMenuCommand(ByRef command As Integer)
			Dim currentTick As Double
			Dim lang As String()
			lang = {}
			currentTick = My.Computer.Clock.TickCount
			LastTickTime = currentTick
			Select Case command
				Case 1
					' Command 1 acts only while the Line item is enabled and then disables it, so
					' a repeated command does nothing until something re-enables it.
					' CalibrationCounterThree becomes 1 when offline and 2 when online.
					If My.Forms.MainForm.Line.Enabled = True Then
						If Not CalibrationEditorCore.CalibrationSession.IsOnline Then
							CalibrationMessaging.CalibrationBridge.CalibrationCounterThree = 1
							My.Forms.MainForm.Line.Enabled = False
						Else
							CalibrationMessaging.CalibrationBridge.CalibrationCounterThree = 2
							My.Forms.MainForm.Line.Enabled = False
						End If
					End If
				Case 2
					Calibration.Conversion.ComparisonModule.CycleCompareMode(-1)
			End Select
		End Sub

		''' <summary>
		''' The dialog starts in the user's Editor/Path setting and lists TAB, LRN and ECF files.
		''' The XML variants are added only when XmlFiltersEnabled is set, followed by the extra
		''' filters from LorneNex.
		''' </summary>
		Public Sub OpenCalibrationFileDialog(ByVal ownerForm As Form)
			Dim directory_user As String
			Dim stringa As String

			Dim nomefile_completo As String
			Dim percorso As String
			Dim nomefile As String
			Dim estensione As String
			Dim nomefile_temp As String


			stringa = ""

			nomefile_completo = ""

			percorso = ""

			nomefile = ""

			estensione = ""

			directory_user = ""

			stringa = App.Menus.MenuTextHelper.GetOpenFileCommandText("DELETE_MAP_TITLE", "")

			directory_user = App.Data.StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.AlterDeviceMode, DeviceHelpers.DeviceUtilities.user_name, "Editor", "Path", False)

			My.Forms.MainForm.FiledialogOpen.InitialDirectory = directory_user

			My.Forms.MainForm.FiledialogOpen.FileName = "*.TAB"

			My.Forms.MainForm.FiledialogOpen.Title = stringa

			My.Forms.MainForm.FiledialogOpen.DefaultExt = Replace(".TAB", ".", "")
			nomefile_temp = "Main calib. file (*.TAB)|*.TAB"
			If AppOptions.CalibrationManager.XmlFiltersEnabled = True Then
				nomefile_temp = nomefile_temp & "| XML Main calib. file (*.TABX)|*.TABX"
			End If
			nomefile_temp = nomefile_temp & "| Learn calib. file (*.LRN)|*.LRN"
			If AppOptions.CalibrationManager.XmlFiltersEnabled = True Then
				nomefile_temp = nomefile_temp & "| XML Learn calib. file (*.LRNX)|*.LRNX"
			End If
			nomefile_temp = nomefile_temp & "| Setup calib. file (*.ECF)|*.ECF"
			If AppOptions.CalibrationManager.XmlFiltersEnabled = True Then
				nomefile_temp = nomefile_temp & "| XML Setup calib. file (*.ECFX)|*.ECFX"
			End If
			nomefile_temp = nomefile_temp & LandaVik.LorneNex.filtroAltreCalibrazioniBin
			nomefile_temp = nomefile_temp & LandaVik.LorneNex.filtroAltreCalibrazioniSxx_Open

			My.Forms.MainForm.FiledialogOpen.RestoreDirectory = True

			My.Forms.MainForm.FiledialogOpen.Filter = nomefile_temp

			' The previous IsFileDialogOpen value is saved and restored, not simply reset to
			' False, so a dialog opened inside another keeps the outer state.
			Dim musen_new_state As Boolean = IsFileDialogOpen
			IsFileDialogOpen = True

			If My.Forms.MainForm.FiledialogOpen.ShowDialog(My.Forms.MainForm) = Global.System.Windows.Forms.DialogResult.OK Then

				If IO.File.Exists(My.Forms.MainForm.FiledialogOpen.FileName) Then

					nomefile_completo = Trim(My.Forms.MainForm.FiledialogOpen.FileName)
					LandaVik.FileModule.Split_FileName_Into_Parts(nomefile_completo, percorso, nomefile, estensione)

					' Confirmation message 1 with the full path as its argument. DefaultButton2
					' makes No the default, so pressing Enter deletes nothing.
					Dim selection As Int32 = App.Messages.GeneralUtilities.ShowMessage(My.Forms.MainForm, App.Data.StartupModule.SettingsDataSet, App.Data.StartupModule.ResourceDataSet, App.State.ApplicationState.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 1, New String() {vbCrLf & nomefile_completo})

					If selection = MsgBoxResult.Ok Or selection = MsgBoxResult.Yes Then

						' After the chosen file goes, any file with the same bare name and no
						' extension, and its .NTP companion, are deleted too, from the parts
						' returned by Split_FileName_Into_Parts.
						Kill(nomefile_completo)
						If IO.File.Exists(percorso & "\" & nomefile) Then
							Kill(percorso & "\" & nomefile)
						End If
						If IO.File.Exists(percorso & "\" & nomefile & ".NTP") Then
							Kill(percorso & "\" & nomefile & ".NTP")
						End If
					End If
				End If
			End If

			IsFileDialogOpen = musen_new_state

		End Sub
		''' <summary>
		''' Pumps the message loop until another handler sets IsWaitReleased. It then clears the
		''' flag so the next wait blocks again; if the flag is never set, the loop never ends.
		''' </summary>
		Public Sub WaitUntilReleased()
			Do While IsWaitReleased = False
				Application.DoEvents()
			Loop
			IsWaitReleased = False
		End Sub
		''' <summary>
		''' Returns the lowest index of a loaded calibration whose communication is initialized, or
		''' -1 when there is none.
		''' </summary>
		Public Function FindCommunicatingForm() As Int32
			' torna il primo form di calibrazione che trova come comunicazione inizializzata
			Dim index As Int32
			For index = 0 To CShort(UBound(App.State.ApplicationState.Calibrations))
					If App.State.ApplicationState.Calibrations(index).FormLoaded = True Then
						If App.State.ApplicationState.Calibrations(index).ComunicazioneInizializzata = True Then
							FindCommunicatingForm = index
							Exit Function
						End If
					End If
			Next
			FindCommunicatingForm = -1
		End Function
		''' <summary>
		''' A second call while online returns at once. IsOnline must be True before the loop, or
		''' InitFormCommunication would skip every form. bCercapercorsi_device is passed on as
		''' InitFormCommunication's silent flag.
		''' </summary>
		Public Sub BeginBulkInit(ByVal bCercapercorsi_device As Boolean) ' cerca tutti gli uno-uno e inizializza la comunicazioni


			If CalibrationEditorCore.CalibrationSession.IsOnline Then Exit Sub ' é già entrato
			CalibrationEditorCore.CalibrationSession.IsLineItemVisible = True
			My.Forms.MainForm.Line.Visible = True

			Dim previousCursor As Object
			previousCursor = Cursor.Current
			Cursor.Current = Cursors.WaitCursor
			CalibrationEditorCore.CalibrationSession.IsOnline = True

			Dim index As Int32
			For index = 0 To CShort(UBound(App.State.ApplicationState.Calibrations))
				InitFormCommunication(index, bCercapercorsi_device)
			Next
			CalibrationFlags.UpdateCommandState(True)
			StatusBarUpdates.StatusBarIpUpdater.UpdateIpStatus()
			Cursor.Current = previousCursor
			' After going online the main timer runs at a 350 ms interval.
			My.Forms.MainForm.MainTime.Interval = 350

		End Sub
		''' <summary>
		''' Acts only when online, on a loaded form whose TabelType is 1 and whose communication is
		''' not yet initialized. Other forms and repeated calls change nothing.
		''' </summary>
		Public Sub InitFormCommunication(ByVal formIndex As Int32, ByVal silent As Boolean)
			If CalibrationEditorCore.CalibrationSession.IsOnline Then ' già entrato nella routine di inizializzazione
				If App.State.ApplicationState.Calibrations(formIndex).FormLoaded Then
					If App.State.ApplicationState.Calibrations(formIndex).BasicCalibrationInfo.TabelType = 1 Then
						With App.State.ApplicationState.Calibrations(formIndex)
							If App.State.ApplicationState.Calibrations(formIndex).ComunicazioneInizializzata Then
								' già inizializzato
							Else
								' non è ancora stato inizializzato
								' vedi se ha già aperto il server e facciamo attendere finché non è pronto
								App.State.ApplicationState.Calibrations(formIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ""
								' If the server does not start, the flag stays False, so a later
								' call tries again.
								If App.State.ApplicationState.Calibrations(formIndex).ECTCommObj.LanciaServer() Then ' attende fino alla fine dell'inizializzazione !!!!!
									Dim ritorno_comind As Boolean
									Dim initOk As Boolean
									initOk = True
									' The result of SCO_InitComunicazione becomes the form's
									' initialized flag; on failure message 1000 is shown unless
									' silent is True.
									ritorno_comind = App.State.ApplicationState.Calibrations(formIndex).ECTCommObj.SCO_InitComunicazione("")
									If ritorno_comind = False Then
										If silent = False Then
											Dim lang As String()
											lang = {}
											App.Messages.GeneralUtilities.ShowMessage(My.Forms.MainForm, App.Data.StartupModule.SettingsDataSet, App.Data.StartupModule.ResourceDataSet, App.State.ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 1000, lang)


										End If
									End If
									App.State.ApplicationState.Calibrations(formIndex).ComunicazioneInizializzata = ritorno_comind


								End If


							End If
						End With

					End If
				End If
			End If


		End Sub

		''' <summary>
		''' Clearing the flag and the last search path lets the next InitFormCommunication set the
		''' form up from scratch.
		''' </summary>
		Public Sub ResetFormCommunication(ByVal formIndex As Int32)
			App.State.ApplicationState.Calibrations(formIndex).ComunicazioneInizializzata = False
			App.State.ApplicationState.Calibrations(formIndex).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = ""
		End Sub
		''' <summary>
		''' Value record of a window's position, size, order, caption and visibility; DefaultLayout
		''' holds one instance.
		''' </summary>
		Public Structure LayoutInfo
			Dim Left As Integer
			Dim Top As Integer
			Dim Width As Integer
			Dim Height As Integer
			Dim Order As Integer
			Dim Caption As String
			Dim IsVisible As Boolean
		End Structure
		''' <summary>
		''' True while OpenCalibrationFileDialog shows its dialog, then restored to its earlier
		''' value.
		''' </summary>
		Public IsFileDialogOpen As Boolean
		Public StatusBits As Byte
		''' <summary>
		''' Handshake flag: another handler sets it to release WaitUntilReleased, which clears it
		''' again.
		''' </summary>
		Public IsWaitReleased As Boolean
	End Module

End Namespace
