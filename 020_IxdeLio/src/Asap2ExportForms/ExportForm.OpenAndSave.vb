' Lets the user pick the export's input file and output file, with behaviour chosen by
' SelectedFormat: HTML uses an XSLT template and an HTML output, OUT_INI uses an INI input and an
' a2l output. Each picker gets a starting file or directory from the per-user settings store
' through Carica_SingoloSettaggio, lets a path already shown in the form's label take precedence,
' then reopens the file dialog until the user cancels or picks a non-empty name. The chosen name
' is shown in LABEL_SETTINGSFILE_NAME or LABEL_OUTPPUTNAME. Only the OUT_INI branches write the
' chosen directory back through Salva_Settaggi under section ASAP2, so the next dialog opens
' there. Closing the form disposes it, and Esc closes it.
Imports Microsoft.VisualBasic.ControlChars
Imports LandaVik.Folders
Imports LandaVik.FileModule
Imports GallaNor.CommonModuleAC
Imports GallaNor.DialogModule
Imports BRISATIXDbClassLibrary.BRISATIXDbClassModule
Imports LandaVik.LorneNex
Imports BRISATIXDbClassLibrary.IxdeLioSharedFunctionsModule


Namespace Asap2ExportForms
Partial Friend Class ExportForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the BrowseSettingsFile click. Only the HTML and OUT_INI formats are handled, so any
    ''' other SelectedFormat leaves the label as it was.
    ''' </summary>
    Private Sub OpenSettingsFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseSettingsFile.Click
        ' A one-slot array. The dialog's result is read back from InputFiles(0).
        Dim InputFiles(0) As String 'input files name
		Dim SettingFileName As String = ""
		Dim SettingsFilePath As String = ""
        Dim ModalitaEstesa As Boolean
        Dim settingsStore As BRISATIXDbClassLibrary.JalvaNo
        Dim remoteInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Dim alterParameter As LandaVik.LorneNex.AlterDeviceEnum
        Dim userName As String
        Dim sectionName As String
        Dim keyName As String
        Dim settingFlag As Boolean

		Select Case SelectedFormat
			Case DeviceEditorControlRegistry.ControlRegistry.DialogKind.HTML
				
                ' These locals only collect the arguments for the settings-store call below.
                settingsStore = IxdeLio.Generico.SharedVars.JalvaNoObj
                remoteInterface = IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj
                alterParameter = IxdeLio.Generico.SharedVars.MyAlterParameter
                userName = IxdeLio.Generico.SharedVars.extern_UserName
                sectionName = "HTML"
                keyName = "XSLTFileName"
                settingFlag = False
                ' Reads the XSLT file name stored for this user under section HTML, key
                ' XSLTFileName.
                SettingFileName = settingsStore. _
                                        Carica_SingoloSettaggio( _
                                        remoteInterface, _
                                        alterParameter, _
                                        userName, _
                                        sectionName, _
                                        keyName, _
                                        settingFlag)
                ' When nothing is stored, the default is device.XSLT in the TEMPLATES folder under
                ' the directory returned by GET_Directory_Installation_ECT.
                If SettingFileName = "" Then
                    SettingFileName = GET_Directory_Installation_ECT("") & "\TEMPLATES\" & "device.XSLT"
                End If

				' GetDirectoryName can throw on a malformed path. The message is logged and the
				' dialog then opens with no starting directory.
				Try
					SettingsFilePath = System.IO.Path.GetDirectoryName(SettingFileName)
				Catch ex As Exception
					SuperDebugPrintError(ex.Message)
					SettingsFilePath = ""
				End Try
				
				Do 
                    ' The extension argument evaluates to "XSLT". A False return means the dialog
                    ' was dismissed, and the handler leaves without touching the label.
                    ModalitaEstesa = ApriFile(IxdeLio.Generico.SharedVars.CurrentForm, _
                                               InputFiles, _
                                               Determina_titolo_filedialog(IxdeLio.Generico.SharedVars, _
                                                    "OPEN_XSLT_TITLE", _
                                                    "STANDARD_OPEN"), _
                                               "", _
                                               Replace(".XSLT", ".", ""), _
                                               SettingsFilePath, _
                                               "", _
                                               False)
                    If ModalitaEstesa = False Then
                        Exit Sub
                    End If
					' UCase does not change whether the string is empty, so only an empty name
					' makes the loop reopen the dialog.
					If UCase(InputFiles(0)) = "" Then
					Else
						LABEL_SETTINGSFILE_NAME.Text = InputFiles(0)
                        Exit Do

                    End If
                Loop
			Case DeviceEditorControlRegistry.ControlRegistry.DialogKind.OUT_INI
                SettingsFilePath = GetPath(IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice))

                settingsStore = IxdeLio.Generico.SharedVars.JalvaNoObj
                remoteInterface = IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj
                alterParameter = IxdeLio.Generico.SharedVars.MyAlterParameter
                userName = IxdeLio.Generico.SharedVars.extern_UserName
                sectionName = "ASAP2"
                keyName = "INIDirectory"
                settingFlag = False
                ' Reads the stored INI directory under ASAP2/INIDirectory. Unlike the save
                ' handler, an empty result is kept as it is and is not replaced by the device's
                ' directory.
                SettingsFilePath = settingsStore. _
                                        Carica_SingoloSettaggio( _
                                        remoteInterface, _
                                        alterParameter, _
                                        userName, _
                                        sectionName, _
                                        keyName, _
                                        settingFlag)


                ' If the label already holds a path with a directory, that file is preselected in
                ' the dialog and its directory takes precedence over the stored one.
                If GetPath(LABEL_SETTINGSFILE_NAME.Text) <> "" Then
                    InputFiles(0) = LABEL_SETTINGSFILE_NAME.Text
                    SettingsFilePath = GetPath(LABEL_SETTINGSFILE_NAME.Text)
                End If
				Do 
                    ' The extension argument evaluates to "INI", the last three characters of
                    ' ".INI".
                    ModalitaEstesa = ApriFile(IxdeLio.Generico.SharedVars.CurrentForm, _
                                              InputFiles, _
                                              Determina_titolo_filedialog(IxdeLio.Generico.SharedVars, _
                                                        "OPEN_INI_TITLE", _
                                                        "STANDARD_OPEN"), _
                                              "", _
                                              _
                                              Strings.Right(".INI", 3), _
                                              SettingsFilePath, _
                                              "", _
                                              False)
					' On cancel, neither the label nor the stored directory changes.
					If ModalitaEstesa = False Then Exit Sub
					
					If UCase(InputFiles(0)) = "" Then
					Else

					    ' After a real choice, the chosen file's directory is saved as
					    ' ASAP2/INIDirectory, so the stored value follows the last file opened.
					    LABEL_SETTINGSFILE_NAME.Text = InputFiles(0)
                        'aggiorna il nuovo valore della directory input in deviceEditor setttings
                        Dim m_NewCurrentDirectory As String = GetPath(InputFiles(0))
                        settingsStore = IxdeLio.Generico.SharedVars.JalvaNoObj
                        remoteInterface = IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj
                        alterParameter = IxdeLio.Generico.SharedVars.MyAlterParameter
                        userName = IxdeLio.Generico.SharedVars.extern_UserName
                        sectionName = "ASAP2"
                        keyName = "INIDirectory"
                        settingFlag = False
                        settingsStore. _
                            Salva_Settaggi( _
                            remoteInterface, _
                            alterParameter, _
                            userName, _
                            sectionName, _
                            keyName, _
                            m_NewCurrentDirectory, _
                            settingFlag, _
                            False)

                        Exit Do

                    End If
                Loop
		End Select
		
		
	End Sub
	
    ''' <summary>
    ''' Handles the BrowseOutput click. It suggests an .a2l name for OUT_INI or an .HTML name for
    ''' HTML, and formats other than these do nothing.
    ''' </summary>
    Private Sub SaveOutputFile(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BrowseOutput.Click
		Dim SettingsFileName As String = ""
		Dim SettingsFilePath As String = ""
		Dim SuggestedFileName As String = ""
        Dim ModalitaEstesa As Boolean
        Dim settingsStore As BRISATIXDbClassLibrary.JalvaNo
        Dim remoteInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface
        Dim alterParameter As LandaVik.LorneNex.AlterDeviceEnum
        Dim userName As String
        Dim sectionName As String
        Dim keyName As String
        Dim settingFlag As Boolean


        Select Case SelectedFormat
			Case DeviceEditorControlRegistry.ControlRegistry.DialogKind.OUT_INI
                settingsStore = IxdeLio.Generico.SharedVars.JalvaNoObj
                remoteInterface = IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj
                alterParameter = IxdeLio.Generico.SharedVars.MyAlterParameter
                userName = IxdeLio.Generico.SharedVars.extern_UserName
                sectionName = "ASAP2"
                keyName = "OUTDirectory"
                settingFlag = False
                ' Reads ASAP2/OUTDirectory. An empty value falls back to the directory of the
                ' current device's file, found from its IndiceDevice.
                SettingsFilePath = settingsStore. _
                                        Carica_SingoloSettaggio( _
                                        remoteInterface, _
                                        alterParameter, _
                                        userName, _
                                        sectionName, _
                                        keyName, _
                                        settingFlag)
                If SettingsFilePath = "" Then
                    SettingsFilePath = GetPath(IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice))
                End If
				' The suggested name is the label's text if there is any. Otherwise it is built
				' from the device path: "C:\dev\pump.XML" gives "C:\dev\pump.a2l". Replace here is
				' case-sensitive, so a lowercase ".xml" is left unchanged.
				If LABEL_OUTPPUTNAME.Text <> "" Then
					SuggestedFileName = LABEL_OUTPPUTNAME.Text
				Else
					SuggestedFileName = Replace(IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice), ".XML", ".a2l")
					' When the device's data set has an ELFData table, the suggestion becomes
					' SettingsFilePath, then the first row's ELFNAme, then ".a2l". For example,
					' "C:\out" and "ecu" give "C:\out\ecu.a2l". Rows(0) requires that table to
					' hold at least one row.
					If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("ELFData") = True Then
						SuggestedFileName = SettingsFilePath & "\" & CStr(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ELFNAme")) & ".a2l"
					End If
				End If
				' This runs after the suggestion is built, so an ELF-based suggestion still uses
				' the stored or fallback directory, while the dialog opens in the label's
				' directory.
				If GetPath(LABEL_OUTPPUTNAME.Text) <> "" Then
					SettingsFilePath = GetPath(LABEL_OUTPPUTNAME.Text)
				End If
				Do
                    ' SalvaFile fills SettingsFileName and returns False when the dialog is
                    ' dismissed.
                    ModalitaEstesa = SalvaFile(IxdeLio.Generico.SharedVars.CurrentForm, _
                                           SettingsFileName, _
                                           Determina_titolo_filedialog(IxdeLio.Generico.SharedVars, _
                                                "SAVE_A2L_TITLE", _
                                                "STANDARD_SAVE"), _
                                           SuggestedFileName, _
                                           Strings.Right(".a2l", 3), _
                                           "", _
                                           SettingsFilePath, _
                                           False)
                    If ModalitaEstesa = False Then
                        Exit Sub
                    End If
					If UCase(SettingsFileName) = "" Then
					Else
						' The label gets the full chosen path, and its directory becomes the value
						' saved as ASAP2/OUTDirectory below.
						LABEL_OUTPPUTNAME.Text = SettingsFileName
						SettingsFilePath = GetPath(LABEL_OUTPPUTNAME.Text)
						'aggiorna il nuovo valore della directory input in deviceEditor setttings
						Dim m_NewCurrentDirectory As String
						m_NewCurrentDirectory = SettingsFilePath
						settingsStore = IxdeLio.Generico.SharedVars.JalvaNoObj
                        remoteInterface = IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj
                        alterParameter = IxdeLio.Generico.SharedVars.MyAlterParameter
                        userName = IxdeLio.Generico.SharedVars.extern_UserName
                        sectionName = "ASAP2"
                        keyName = "OUTDirectory"
                        settingFlag = False
                        settingsStore. _
                        Salva_Settaggi( _
                        remoteInterface, _
                        alterParameter, _
                        userName, _
                        sectionName, _
                        keyName, _
                        m_NewCurrentDirectory, _
                        settingFlag, _
                        False)

                        Exit Do
                    End If
                Loop
			Case DeviceEditorControlRegistry.ControlRegistry.DialogKind.HTML
				
                settingsStore = IxdeLio.Generico.SharedVars.JalvaNoObj
                remoteInterface = IxdeLio.Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj
                alterParameter = IxdeLio.Generico.SharedVars.MyAlterParameter
                userName = IxdeLio.Generico.SharedVars.extern_UserName
                sectionName = "HTML"
                keyName = "HTMLDirectory"
                settingFlag = False
                ' Reads HTML/HTMLDirectory, with the same device-directory fallback as the a2l
                ' branch.
                SettingsFilePath = settingsStore. _
                                        Carica_SingoloSettaggio( _
                                        remoteInterface, _
                                        alterParameter, _
                                        userName, _
                                        sectionName, _
                                        keyName, _
                                        settingFlag)

                If SettingsFilePath = "" Then
                SettingsFilePath = GetPath(IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice))
                End If
                    If LABEL_OUTPPUTNAME.Text <> "" Then
                        SuggestedFileName = LABEL_OUTPPUTNAME.Text
                    Else
                        ' Only the ".XML" extension is swapped here, and there is no ELFData-based
                        ' suggestion for HTML.
                        SuggestedFileName = Replace(IxdeLio.Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice), ".XML", ".HTML")
                    End If
                    If GetPath(LABEL_OUTPPUTNAME.Text) <> "" Then
                        SettingsFilePath = GetPath(LABEL_OUTPPUTNAME.Text)
                    End If
                    Do
                        ModalitaEstesa = SalvaFile(IxdeLio.Generico.SharedVars.CurrentForm, _
                                               SettingsFileName, _
                                               Determina_titolo_filedialog(IxdeLio.Generico.SharedVars, _
                                                    "SAVE_HTML_TITLE", _
                                                    "STANDARD_SAVE"), _
                                               SuggestedFileName, _
                                               Replace(".HTML", ".", ""), _
                                               "", _
                                               SettingsFilePath, _
                                               False)
                        If ModalitaEstesa = False Then
                            Exit Sub
                        End If
                        If UCase(SettingsFileName) = "" Then
                        Else
                            ' Unlike the a2l branch, the chosen directory is not written back, so
                            ' HTMLDirectory keeps whatever was stored before.
                            LABEL_OUTPPUTNAME.Text = SettingsFileName
                            SettingsFilePath = GetPath(LABEL_OUTPPUTNAME.Text)
                            Exit Do
                        End If
                    Loop
		End Select
		
	End Sub

	REM Gestisce la chiusura dialog box
    Private Sub HandleFormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Runs once the form has closed, whether through Esc, the close box or other code, and
        ' releases the form and its controls.
        Me.Dispose()
	End Sub
	
    Private Sub HandleUnusedEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub


    REM permette utilizzo del tasto ESC
    Private Sub HandleEscapeKey(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Key code 27 is Escape. Closing here raises FormClosed, which in turn disposes the form.
        Dim KeyCode As Short = CShort(e.KeyCode)
        Select Case KeyCode
            Case 27
                Me.Close()
        End Select
    End Sub

End Class
End Namespace
