' Handles edit mode, device-reset requests from status labels, and calibration loading for the
' calibration display window. Every method reads or writes the per-window state at
' DisplayState.FormStates(WindowIndex). ToggleEditMode flips the edit flag after its gating
' checks, and RefreshEditState applies the result; the two visibility setters stack the selection
' overlay above and the confirm overlay below. HandleStatusLabelClick suspends polling and the
' remote session while it asks the user to confirm, locks the first server node, scans for the
' device and may request a reset. LoadCalibrationVariables matches each cached control against a
' calibration table picked by the window's list type and stacks the controls in one column, and
' SelectCalibrationDescriptor picks a descriptor ID from the CalibrationTypes table.
Imports VallaLin
Imports GallaNor
Imports LandaVik
Imports App.Devices
Imports AppState
Imports Dialogs
Imports ZenmeRix
Imports BitSequenceConversion
Imports CalibrationNotifications
Imports StreamCopy
Imports ControlConfiguration

Namespace App.Calibration
Partial Friend Class DisplayWindow

#Region "-----------------------------------------------  Form Properties  -----------------------------"

#End Region 

#Region "-----------------------------------------------  Enums -----------------------------------------"

#End Region 

#Region "-----------------------------------------------  My Variables  ---------------------------------"

#End Region 

#Region "-----------------------------------------------  My Subroutines --------------------------------"
    ''' <summary>
    ''' Windows in the strip-chart sub-mode are left untouched, so they never enter or leave edit
    ''' mode through this method.
    ''' </summary>
    Public Sub ToggleEditMode()
        If DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
            Exit Sub
        End If
        ' The checks run only when edit mode is off, so a window already in edit mode can always
        ' leave it, even after authorization is lost or the window is frozen.
        If Not DisplayState.FormStates(WindowIndex).Modifica_Abilitata Then
            ' The server IP label is refreshed on every attempt to enable editing, even when a
            ' later check stops the toggle.
            MdiController.UpdateServerIpLabel()
            If Not hMt90rerO9e4DGddxWvK.ManageAuthorizations.SD_ManagerLog Then Exit Sub
            If DisplayState.FormStates(WindowIndex).Frozen Then Exit Sub
            If HasEnabledValueWriter() Then Exit Sub
        End If
        DisplayState.FormStates(WindowIndex).Modifica_Abilitata = Not DisplayState.FormStates(WindowIndex).Modifica_Abilitata
        ' The dot-grid drawing flag follows the edit flag, so the dots are drawn exactly while the
        ' window is editable.
        DisplayState.FormStates(WindowIndex).Flag_disegna_puntini = DisplayState.FormStates(WindowIndex).Modifica_Abilitata

        ' Both flags must be set before this call, because it applies the new state to the window.
        RefreshEditState()

    End Sub

    ''' <summary>
    ''' The label's Tag is used as a key into the first server node's DevIDVAR, and only variables
    ''' marked ElfOriented react. A label with an empty tooltip does nothing.
    ''' </summary>
    Public Sub HandleStatusLabelClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim MyLabel As System.Windows.Forms.ToolStripStatusLabel = CType(sender, System.Windows.Forms.ToolStripStatusLabel)
        Dim VarTag As String = CStr(MyLabel.Tag)
        If Not MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(VarTag).ElfOriented Then Exit Sub
        Dim MyResult As MsgBoxResult
        Dim IsMainDevice As Boolean
        If MyLabel.ToolTipText <> "" Then

            ' The main form, polling and the remote session are switched off for the whole dialog,
            ' lock and scan sequence. They are switched back on in reverse order at the end of
            ' this block, whatever answer the user gives.
            ContentPanel.Cursor = System.Windows.Forms.Cursors.WaitCursor
            MdiController.MdiForm.Enabled = False
            MainModule.PollingActive = False
            MdiController.IsRemoteSessionOpen = False
            ' Waits for any pending bit-sequence check to finish before the device is contacted.
            BitSequenceHelper.WaitForPendingCheck()

            Dim lBuffer(0) As String
            lBuffer(0) = MyLabel.ToolTipText
            ' The tooltip text is the only argument of message 300. Any answer other than Yes
            ' skips straight to the restore steps.
            MyResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbYesNo + vbQuestion, 300, lBuffer)
            If MyResult = vbYes Then
                ' ''===== mandiamo il reset al MainDevice 
                Dim RetMsg As String = ""
                Dim LocAddr As Integer = 0
                ' Any return code other than 1 skips the scan and shows message 304.
                Dim RetCode As Integer = MdiController.ServerNodes(0).ECTCommObj.SCO_Client_LockForMe()
                If RetCode = 1 Then 'ok acquisito lock

                    ' ScanForDevices gets the label's tag as the target. RetMsg, LocAddr and
                    ' IsMainDevice are declared just above and read after this call. The lock is
                    ' released right after the scan, whether it succeeded or not.
                    Dim Ris As Boolean = MdiController.DeviceScanner.ScanForDevices(MdiController.ServerNodes(0).ECTCommObj, MdiController.DeviceXmlStore, WindowMessageNotifier.DisplayMessageManagerName(), MdiController.CurrentAlterDeviceMode, VarTag, RetMsg, LocAddr, IsMainDevice)

                    MdiController.ServerNodes(0).ECTCommObj.SCO_Client_UnLockForMe()
                    If Ris Then
                        Dim Ris2 As MsgBoxResult
                        ' The second confirmation depends on the kind of device found: message 302
                        ' for the main device, 303 otherwise. Both show RetMsg.
                        If IsMainDevice Then
                            Ris2 = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbYesNo + vbQuestion, 302, New String() {RetMsg})
                        Else
                            Ris2 = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbYesNo + vbQuestion, 303, New String() {RetMsg})
                        End If
                        If Ris2 = vbYes Then
                            ' The reset request is raised only when ResetMainDevice reports
                            ' success for the address returned by the scan.
                            If MdiController.DeviceXmlStore.ResetMainDevice(MdiController.RemoteDeviceManager, LocAddr) Then
                                GallaNor.EvneZa.Reset_Main_Device_Request(3)

                            End If

                        End If
                    Else
                        ' A failed scan shows message 301 with no arguments, and no reset is
                        ' attempted.
                        CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbExclamation, 301, Nothing)

                    End If
                Else
                    CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbExclamation, 304, Nothing)

                End If

            End If

            MdiController.IsRemoteSessionOpen = True
            MainModule.PollingActive = True
            MdiController.MdiForm.Enabled = True
            ContentPanel.Cursor = System.Windows.Forms.Cursors.Default
        End If
    End Sub
#Region "==========================================  Editor_Mouse_Down_Event  =========================="

    ''' <summary>
    ''' Only the left button starts a selection drag, and the click is ignored while the form is
    ''' suspended.
    ''' </summary>
    Private Sub HandleLeftMouseDown(ByVal sender As Object,
                                      ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then  'tasto sinistro preme
            If Not DisplayState.IsFormSuspended Then
                StartSelectionDrag()
            End If

        End If

    End Sub

    Private Sub HandleDeletePopupClick(ByVal sender As Object,
                                        ByVal e As System.Windows.Forms.MouseEventArgs)
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            ' Goes through the same command dispatcher as the popup menu, using the delete command
            ' key.
            ExecuteMenuCommand("WINEDITOR_POPUP_DELETE")

        End If

    End Sub

#End Region

#Region "==========================================  MakeTheEditorTagVisible  ========================="

    ''' <summary>
    ''' Acts only when the visibility actually changes, so repeated calls do not disturb the
    ''' z-order. Showing the box sends it behind its siblings; hiding it leaves the order as it is.
    ''' </summary>
    Public Sub SetBottomPictureBoxVisible(ByVal VisibilityValue As Boolean)

        If AreaConfirmBox.Visible <> VisibilityValue Then

            AreaConfirmBox.Visible = VisibilityValue
            If VisibilityValue Then
                AreaConfirmBox.SendToBack()
            End If

        End If

    End Sub

#End Region

#Region "==========================================  MakeTheEditorVisible  ============================"

    ''' <summary>
    ''' The counterpart of the bottom setter: showing the selection box brings it in front of its
    ''' siblings, so the selection overlay sits above the confirm area.
    ''' </summary>
    Public Sub SetTopPictureBoxVisible(ByVal VisibilityValue As Boolean)


        If _selectionBox.Visible <> VisibilityValue Then

            _selectionBox.Visible = VisibilityValue
            If VisibilityValue Then
                '======  porto in primo piano 
                _selectionBox.BringToFront()
            End If

        End If

    End Sub
#End Region

#End Region 

#Region "-----------------------------------------------  My Methods ------------------------------------"

    ''' <summary>
    ''' Clears MyArrayList and fills it with the factory names of variables that could not be
    ''' loaded. Returns False when the device file name is empty, when the list type is not 103, 104
    ''' or 105, or when a variable fails to load while ConnessioneNodeaingValida is True.
    ''' </summary>
    Public Function LoadCalibrationVariables(ByRef MyArrayList As List(Of String), ByRef ConnessioneNodeaingValida As Boolean) As Boolean

        MyArrayList.Clear()
        Dim ris As Boolean = True
        ' Set to True first and cleared by each variable that fails to load, so the early return
        ' for an empty file name leaves it True.
        DisplayState.FormStates(WindowIndex).AllCalibrationVariablesDetailsWereCorrectlyLoaded = True
        ''#### controlla se deve leggere le variabili
        If DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full = "" Then
            Return False
        End If
        Dim NewX As Integer = 0
        Dim NewY As Integer = 0

        ' If SetCurrentDtb fails, no control is processed and the function returns True with an
        ' empty list.
        If DisplayState.FormStates(WindowIndex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full, MdiController.DeviceXmlStore) Then

            Dim deviceDiversoName As String = ""
            Dim FilterGroupOn As Boolean = False
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, FilterGroupOn, True, True, DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, DisplayState.FormStates(WindowIndex).Base.DeviceCompleFileName_full, deviceDiversoName)

            CalibrationWindowLoader.LoadColorSettings(DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset)

            Dim Cal_table As System.Data.DataTable

            ' The list type picks the table: 103 gives CalibrationValues, 104 CalibrationCurves
            ' and 105 CalibrationMaps. Any other value returns False before any control is
            ' touched.
            Select Case DisplayState.FormStates(WindowIndex).CalibrationListType

                Case 103
                    Cal_table = DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationValues")
                Case 104
                    Cal_table = DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationCurves")
                Case 105
                    Cal_table = DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("CalibrationMaps")
                Case Else
                    ris = False
                    Return ris
            End Select

            Dim MaxItemWidth As Integer = 0
            Dim tempControl As Control
            Dim tempisDynamic As Boolean

            ' Each cached control of this window is resolved against the chosen table, using the
            ' device name obtained above.
            For Each pBag As CtrlWinClass In DisplayState.ControlCache(WindowIndex).Values
                pBag.DbMisBasePuro_set(deviceDiversoName)


                '==== inizializzo la variabile come code base valida
                If Not LoadCalibration(MdiController.ActiveChildForm, _
                            pBag, _
                            Cal_table, _
                            DisplayState.FormStates(WindowIndex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, deviceDiversoName, ConnessioneNodeaingValida) Then

                    '===  la variabile non è stata trovata

                    MyArrayList.Add(pBag.VarAddressAndSize.VarSource.FactoryName)
                    ' A failed variable gets the list type plus 20 (103 becomes 123, 104 becomes
                    ' 124, 105 becomes 125) and shows its factory name as its title. With a valid
                    ' connection the loop stops at the first failure and returns False, so the
                    ' remaining controls are not positioned. Otherwise it goes on and marks every
                    ' failure.
                    Select Case DisplayState.FormStates(WindowIndex).CalibrationListType

                        Case 103

                            pBag.tipo = 123
                            DisplayState.FormStates(WindowIndex).AllCalibrationVariablesDetailsWereCorrectlyLoaded = False
                            pBag.CustomTitle = pBag.VarAddressAndSize.VarSource.FactoryName
                            If ConnessioneNodeaingValida Then
                                ris = False
                                Exit For
                            End If
                        Case 104
                            pBag.tipo = 124
                            DisplayState.FormStates(WindowIndex).AllCalibrationVariablesDetailsWereCorrectlyLoaded = False
                            pBag.CustomTitle = pBag.VarAddressAndSize.VarSource.FactoryName
                            If ConnessioneNodeaingValida Then
                                ris = False
                                Exit For
                            End If
                        Case 105
                            pBag.tipo = 125
                            DisplayState.FormStates(WindowIndex).AllCalibrationVariablesDetailsWereCorrectlyLoaded = False
                            pBag.CustomTitle = pBag.VarAddressAndSize.VarSource.FactoryName
                            If ConnessioneNodeaingValida Then
                                ris = False
                                Exit For
                            End If

                        Case Else
                            ris = False
                            Return ris
                    End Select
                Else
                    '=== conversione in tipo codebase

                    pBag.tipo = CShort(DisplayState.FormStates(WindowIndex).CalibrationListType)


                    ' A loaded variable keeps the list type itself as its type and is enabled for
                    ' communication.
                    pBag.AbilitatoAllaComunicazione = True
                End If

                ' Positions are stored unzoomed and scaled by DefaultColumnCount. NewX is never
                ' changed, so every control gets X = 0 and the controls form one column.
                pBag.ControlUnzoomedXPosition = NewX * MdiController.DefaultColumnCount
                pBag.ControlUnzoomedYPosition = NewY * MdiController.DefaultColumnCount

                '==== calcolo la lunghezza max della stringa che verrà visualizzata in legenfa
                tempControl = New Control
                ' TryGetControl fills tempControl for the control's key, and MaxItemWidth tracks
                ' the widest control found.
                TryGetControl(pBag.MyKeyInCollection, tempisDynamic, tempControl)
                If tempControl.Width > MaxItemWidth Then
                    MaxItemWidth = tempControl.Width
                End If
                ' Each row moves down 16 and is then snapped to the unzoomed grid. The next row
                ' starts from the snapped value, so rows go 0, snap(16), snap(snap(16) + 16) and
                ' so on.
                NewY += 16
                NewY = DisplayState.FormStates(WindowIndex).Approssima_A_Pixel_griglia_Unzoomed_Y(NewY)

            Next
        End If

        Return ris

    End Function
    ''' <summary>
    ''' The result starts as Cancel. Rows of CalibrationTypes are filtered by category and,
    ''' optionally, by DefaultID. Several matches open a selection dialog, exactly one is taken
    ''' without asking, and no match or invalid calibrations show message 43. Exceptions are only
    ''' printed to the debug output, and the result keeps the value it had.
    ''' </summary>
    Public Function SelectCalibrationDescriptor(ByVal Categoria As LorneNex.SoftwareCategory,
                             ByVal DefaultCommDevice As Integer, ByRef DescriptorName As String,
                             ByVal MyDb As System.Data.DataSet,
                             ByVal iKey As Integer,
                             ByVal TitoloGraficoCorrente As String, Optional ByVal DefaultID As String = "") As System.Windows.Forms.DialogResult
        SelectCalibrationDescriptor = System.Windows.Forms.DialogResult.Cancel
        Try

            If GallaNor.ECTCalibrationMethods.CalibrazioniValide(MyDb) Then
                Dim SelectStr As String
                ' Str puts a leading space before a non-negative number, so a category of 2 gives
                ' "(Category =  2)", which the DataTable filter still accepts.
                SelectStr = "(Category = " & Str(Categoria) & ")"
                If DefaultID <> "" Then
                    ' Single quotes in DefaultID are doubled so the value stays inside the
                    ' filter's string literal; for example, O'K becomes 'O''K'.
                    SelectStr = SelectStr & " AND (ID ='" & Replace(DefaultID, "'", "''") & "')"
                End If
                Dim dataR() As DataRow = MyDb.Tables("CalibrationTypes").Select(SelectStr)
                If dataR.Length > 1 Then
                    Dim Title As String = " (" & System.IO.Path.GetFileNameWithoutExtension(DisplayState.FormStates(iKey).DatabaseName).Trim() & ", " & TitoloGraficoCorrente & ")"
                    Dim f As New MelriZa.FrmDescriptorType(Title, DefaultCommDevice)
                    f.DeviceName = DisplayState.FormStates(iKey).Base.Devicename
                    f.DeviceGroup.Text = DisplayState.FormStates(iKey).Base.DeviceShortName_base
                    f.MyDb = MyDb
                    f.Categoria = Categoria
                    Dim myGridFlag As Boolean
                    ' SagomaWinpost is saved, forced to True while the dialog is open, and
                    ' restored afterwards.
                    myGridFlag = MdiController.SagomaWinpost
                    MdiController.SagomaWinpost = True
                    SelectCalibrationDescriptor = f.ShowDialog(My.Forms.frmMDI)
                    MdiController.SagomaWinpost = myGridFlag
                    If SelectCalibrationDescriptor = System.Windows.Forms.DialogResult.OK Then
                        ' DescriptorName is overwritten only when the dialog returns OK; on any
                        ' other result the caller's value is kept.
                        DescriptorName = f.DescriptorName

                    End If

                    f.Dispose()
                ElseIf dataR.Length = 1 Then
                    DescriptorName = CStr(dataR(0)("ID"))
                    SelectCalibrationDescriptor = System.Windows.Forms.DialogResult.OK
                Else
                    ' An array with upper bound -1 is empty, so message 43 is shown with no
                    ' arguments.
                    Dim arg(-1) As String
                    Dim RetMsg As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbOKOnly, 43, arg)

                End If

            Else
                Dim arg(-1) As String
                Dim RetMsg As MsgBoxResult = CommonHelpers.ShowDataSetMessageBox(MdiController.ActiveChildForm, MdiController.LanguageDataSet, MdiController.MenuDataSet, DisplayState.TitleText, vbOKOnly, 43, arg)
            End If

        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Function

#End Region


End Class
End Namespace
