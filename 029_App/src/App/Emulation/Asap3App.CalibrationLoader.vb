' Picks a target device, loads its definition and channels, and builds the grids that show
' variables. SelectDevice resets the selection counters, then either matches a device by name and
' description or shows a single-choice list dialog, leaving the result in CurrentDevice and
' SelectedDeviceCount. LoadSelectedDevice must run after it: it reads the device data, registers
' the device map and port entry, fetches the static table start address, and loads channels and
' optionally calibrations, counting the device as processed only when all of that succeeded.
' ShowFailureReason turns the stored failure reason into an error dialog. The grid builders create
' fresh read-only grid controls, and FillGridRows rebuilds their rows only when the data has
' changed.
Imports Asap3App
Imports ConfigServices
Imports DialogHelpers

Namespace App.Emulation
Partial Module CalibrationLoader

	Public LastTickCount As Long
	''' <summary>
	''' Win32 lookup of an exported function in a loaded module; it returns IntPtr.Zero when the
	''' name is not found, and a Declare without a charset marshals procName as ANSI.
	''' </summary>
	Declare Function GetProcAddress Lib "kernel32" Alias "GetProcAddress" (ByVal hModule As IntPtr, ByVal procName As String) As IntPtr
	Private WithEvents EvaluatorTest As New GallaNor.Evaluator
	Private StatusText As String

	''' <summary>
	''' Counts the devices LoadSelectedDevice has fully loaded since the last SelectDevice;
	''' LoadSelectedDevice reports success only when this equals SelectedDeviceCount.
	''' </summary>
	Dim _processedDeviceCount As Integer


    Public SelectedDeviceFile As String
    Public BaudRateIndex As Short

    ''' <summary>
    ''' The reason is read from the first server node only. Reasons 0 and 100 share one dialog, and
    ''' any value not listed below shows no dialog at all.
    ''' </summary>
    Public Sub ShowFailureReason(ByVal myForms As Windows.Forms.Form, ByVal rtbasic_ds_od As DataSet, ByVal ECU_ds_od As DataSet, ByVal titolo As String, Optional ByVal args As String() = Nothing)

        Select Case Asap3MainModule.ServerNodes(0).ECTCommObj.RisultatoLetturaAutorizzazioni_RagioneFallimento
            Case 0, 100
                MessageDialog.ShowErrorDialog(myForms, rtbasic_ds_od, ECU_ds_od, titolo, MsgBoxStyle.OkOnly, 1400, args)
            Case VallaLin.SyneBex.RAGIONE_FALLIMENTO.ASAP3_READ_WRITE
                MessageDialog.ShowErrorDialog(myForms, rtbasic_ds_od, ECU_ds_od, titolo, MsgBoxStyle.OkOnly, 1404, args)
            Case VallaLin.SyneBex.RAGIONE_FALLIMENTO.AUTHORIZATION_DENIED
                MessageDialog.ShowErrorDialog(myForms, rtbasic_ds_od, ECU_ds_od, titolo, MsgBoxStyle.OkOnly, 1401, args)
            Case VallaLin.SyneBex.RAGIONE_FALLIMENTO.PASSWORD_ERRATA
                MessageDialog.ShowErrorDialog(myForms, rtbasic_ds_od, ECU_ds_od, titolo, MsgBoxStyle.OkOnly, 1402, args)
            Case VallaLin.SyneBex.RAGIONE_FALLIMENTO.READ_DISABLED
                MessageDialog.ShowErrorDialog(myForms, rtbasic_ds_od, ECU_ds_od, titolo, MsgBoxStyle.OkOnly, 1403, args)
        End Select


    End Sub
    ''' <summary>
    ''' Every call resets both counters and CurrentDevice first, so a previous selection never
    ''' survives a failed or cancelled search.
    ''' </summary>
    Public Sub SelectDevice(ByVal DeviceIDSearch As String, ByVal ConfigurationDescriptionSearch As String)

        _processedDeviceCount = 0
        SelectedDeviceCount = 0
        CurrentDevice = Nothing

        ' The device list is reloaded from file on every call rather than cached, so edits made
        ' since the last call are picked up.
        Dim temporaneo As DataTable = Asap3MainModule.DevicesXml.LoadDeviceListDataTableFromFileAndAddMultiDevice(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.RemoteAgent, Asap3MainModule.DeviceAlterMode, WindowMessaging.GetAsap3ManagerName(), False, True, False)

        ' Both search strings must be non-empty to skip the dialog; if only one is given, the
        ' dialog path below is taken.
        If DeviceIDSearch <> "" And ConfigurationDescriptionSearch <> "" Then

            ' cerco se c'è il DeviceName e il ConfigurationDescription specificati come parametri

            For y = 0 To temporaneo.Rows.Count - 1

                ' The device name is compared case-insensitively but the description must match
                ' exactly, case included; the first matching row wins.
                If DeviceIDSearch.ToUpper = CStr(temporaneo.Rows(y)("DeviceName")).ToUpper And _
                   ConfigurationDescriptionSearch = CStr(temporaneo.Rows(y)("Description")) Then
                    SelectedDeviceCount = 1

                    ' The path is resolved from the caller's search string, not from the row's own
                    ' DeviceName, so the two may differ only in case.
                    Dim FullPathDeviceFileName = Asap3MainModule.DevicesXml.GetDevice_MAINDEVICEONLY_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceIDSearch)

                    CurrentDevice = New Asap3ClassLibrary.Asap3Device(FullPathDeviceFileName, DeviceIDSearch, Asap3MainModule.ServerNodes(0).ECTCommObj)

                    Exit Sub
                End If
            Next

            ' No row matched: the method returns with SelectedDeviceCount 0 and CurrentDevice
            ' Nothing, and no dialog is shown.
            Exit Sub
        End If

        ' se mi arrivano parametri vuoti chiedo quale device selezionare 
        ' anche se c'è solo un device e la configurazione di default prioritaria su quella memorizzata

        Dim s As String = Asap3MainModule.DevicesXml.LeggiDeviceBaseDaRegistro_WITHMultiDeviceID().Trim().ToUpper()

        ' The stored base name, trimmed, uppercased and reduced here, is later compared with each
        ' listed name to preselect a row.
        s = GetDeviceBaseName(s)

        Dim ECTFrame As New IxneLor.FrmListaStringhePlain

        IxneLor.FormAndControlModule.Carico_lingua_form(Asap3MainModule.MenuDataSet, Asap3MainModule.LanguageCode, ECTFrame, "frmListaStringhePlain", False)
        ' Single selection only, so at most one record is normally returned; the loop after the
        ' dialog relies on that.
        ECTFrame.My_MultiSelectFlag = False

        ECTFrame.My_RecordsCount = 0
        ECTFrame.My_Record = Nothing
        ECTFrame.My_List = New DataTable
        ECTFrame.My_Rowfilter = ""

        ECTFrame.My_List.Columns.Clear()

        ECTFrame.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ID", 10, Nothing))
        ECTFrame.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Name", 10, Nothing))
        ECTFrame.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Description", 10, Nothing))
        ECTFrame.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("ELFName", 10, Nothing))

        ECTFrame.Text = Asap3MainModule.GetLocalizedText("frmWinEditor", "DEVICE", Nothing)

        Dim reccount As Integer

        For y = 0 To temporaneo.Rows.Count - 1

            ' The ID column stores this original index, and the same index decides whether the
            ' device is listed.
            reccount = CInt(temporaneo.Rows(y)("OriginalDeviceIndex"))

            ' A row is listed when it has no children, or when ChildrenCount is negative and it is
            ' marked Main. Or and And do not short-circuit, so Main is converted for every row and
            ' must hold a Boolean-convertible value.
            If CInt(temporaneo.Rows(y)("ChildrenCount")) = 0 _
            Or (CInt(temporaneo.Rows(y)("ChildrenCount")) < 0 And CBool(temporaneo.Rows(y)("Main"))) Then

                Dim DeviceName As String = CStr(temporaneo.Rows(y)("DeviceName")).ToUpper
                Dim DeviceDescription As String = CStr(temporaneo.Rows(y)("Description"))
                Dim DeviceELF As String = CStr(temporaneo.Rows(y)("ELFName"))

                ' A single row with an empty name aborts the whole selection: the dialog is
                ' discarded and nothing is selected, even if valid rows were already added.
                If (DeviceName <> "") Then

                    ' Only devices for which this check on their original index passes reach the
                    ' list; the others are skipped silently.
                    If Asap3MainModule.DevicesXml.DtbHaAsap(reccount) Then
                        ' allora posso aggiungere il device alla lista se è l'unico dispositivo disponibile aprilo (DeviceName, DeviceDescription)

                        ' aggiungo questi device alla lista che si vedrà nel dialog
                        Dim rowflistsingle As DataRow = ECTFrame.My_List.NewRow()
                        rowflistsingle("ID") = reccount.ToString()
                        rowflistsingle("Name") = DeviceName
                        rowflistsingle("Description") = DeviceDescription
                        rowflistsingle("ELFName") = DeviceELF
                        ECTFrame.My_List.Rows.Add(rowflistsingle)
                    End If

                Else
                    ' non va via proprio com'è previsto
                    ECTFrame.Close()
                    ECTFrame.Dispose()
                    SelectedDeviceCount = 0
                    CurrentDevice = Nothing

                    Exit Sub
                End If
            End If
        Next

        ' A 2x2 table in which each row pairs a column of My_List with its localized header, so
        ' only Name and Description are shown; ID and ELFName stay hidden.
        ECTFrame.My_ColumnNamesToShowInTheVariableList = New String(1, 1) {}

        ECTFrame.My_ColumnNamesToShowInTheVariableList(0, 0) = "Name"
        ECTFrame.My_ColumnNamesToShowInTheVariableList(0, 1) = Asap3MainModule.GetLocalizedText("frmWinEditor", "DEVICENAME", Nothing)
        ECTFrame.My_ColumnNamesToShowInTheVariableList(1, 0) = "Description"
        ECTFrame.My_ColumnNamesToShowInTheVariableList(1, 1) = Asap3MainModule.GetLocalizedText("frmWinEditor", "DEVICEDESCRIPTION", Nothing)

        ' With nothing to choose from, the dialog is never shown and the selection stays empty.
        If ECTFrame.My_List.Rows.Count = 0 Then

            ECTFrame.Close()
            ECTFrame.Dispose()
            SelectedDeviceCount = 0
            CurrentDevice = Nothing

            Exit Sub

        End If

        ' Every row is checked, so if several names equal the stored base name, the last one
        ' becomes the preselected row.
        For Each drow As DataRow In ECTFrame.My_List.Rows

            DeviceIDSearch = CStr(drow("Name")).Trim().ToUpper()

            If DeviceIDSearch = s Then

                ECTFrame.My_PreSelectedRow = ECTFrame.My_List.NewRow()

                ' The values are copied into a new detached row, so the preselection does not
                ' share its DataRow with My_List.
                ECTFrame.My_PreSelectedRow.ItemArray = CType(drow.ItemArray.Clone(), Object())

            End If

        Next

        Dim previousClosingFlag As Boolean
        ' IsFormClosing is held True only while the dialog is open, and its previous value is put
        ' back afterwards rather than forced to False.
        previousClosingFlag = Asap3MainModule.IsFormClosing
        Asap3MainModule.IsFormClosing = True
        ECTFrame.CaricaValori()

        ECTFrame.ShowDialog(My.Forms.Asap3MainForm)

        Asap3MainModule.IsFormClosing = previousClosingFlag

        Dim I As Integer

        ' A record count of 0 means the user closed the dialog without choosing.
        If ECTFrame.My_RecordsCount = 0 Then
            SelectedDeviceCount = 0
            CurrentDevice = Nothing
        Else

            ' SelectedDeviceCount takes the full record count, but Exit For below builds
            ' CurrentDevice from the first record only.
            SelectedDeviceCount = ECTFrame.My_RecordsCount

            For I = 0 To SelectedDeviceCount - 1

                DeviceIDSearch = Trim(CStr(ECTFrame.My_Record(I)("Name")))
                DeviceIDSearch = UCase(DeviceIDSearch)

                Dim FullPathDeviceFileName = Asap3MainModule.DevicesXml.GetDevice_MAINDEVICEONLY_OR_DEFAULTFORM_FullPath_InFullForm_FromDeviceIDInAnyForm(DeviceIDSearch)

                CurrentDevice = New Asap3ClassLibrary.Asap3Device(FullPathDeviceFileName, DeviceIDSearch, Asap3MainModule.ServerNodes(0).ECTCommObj)

                Exit For

            Next

        End If

        ' Dispose runs on every path that reaches here, whether or not a device was chosen.
        ECTFrame.Dispose()

    End Sub

    ''' <summary>
    ''' Returns True when every selected device has been processed. Example: after a cancelled
    ''' selection both counters are 0, so it returns True at once without touching CurrentDevice.
    ''' With one selected device, success raises the count to 1 and returns True; any failure leaves
    ''' it at 0 and returns False, so a later call tries again.
    ''' </summary>
    Public Function LoadSelectedDevice(ByVal rtbasicodt As Windows.Forms.Form, ByRef DTS_CONNECT_ERROR As Boolean) As Boolean

        If _processedDeviceCount = SelectedDeviceCount Then
            Return True ' qui è già tutto ok, non ho bisogno di nulla
        End If

        ' If the device is already fully defined, nothing is loaded and the result is just the
        ' counter comparison at the end.
        If Not CurrentDevice.fullydefined Then

            ' pezzo di codice aggiunto per aprire il device in automatico

            Dim rtbasicDSKCDL As DataSet = New DataSet


            Dim tempPuoEssereMultidevice As Boolean = False
            Dim tempIsMultidevice As Boolean = False
            Dim tempSuffix As String = ""
            Dim tempFromMaPaReAS3 As Boolean = False
            Dim tempIsproject As Boolean = False

            Dim DirectoryQualsiasi As Boolean = False

            Dim DeviceKeyMultiID As String

            ' On a failed read it returns False at once, before the device map or port entry is
            ' created and without counting the device.
            If Not Asap3MainModule.DevicesXml.MyRead_DEVICE_MACRO(Asap3MainModule.RemoteDeviceManager, Asap3MainModule.RemoteAgent, Asap3MainModule.DeviceAlterMode, rtbasicDSKCDL, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(CurrentDevice.FullPathDeviceFileName), DirectoryQualsiasi, tempPuoEssereMultidevice, tempIsMultidevice, tempSuffix, False, tempIsproject, tempFromMaPaReAS3, False, True) Then
                Return False
            End If

            ' This key, which carries the multi-device ID, is used for every later lookup in the
            ' device map, the port table and the channel load.
            DeviceKeyMultiID = Asap3MainModule.DevicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(CurrentDevice.FullPathDeviceFileName)

            ' A map entry is created only once per key, and its start address is initialized so
            ' the IsOK check below triggers a fresh read.
            If Not Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.ContainsKey(DeviceKeyMultiID) Then
                Dim DMC As New GallaNor.DeviceMapClass
                Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.Add(DeviceKeyMultiID, DMC)
                Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR(DeviceKeyMultiID).StaticTableStartAddress.Initialize()
            End If

            ' The flag filled in by the macro read above becomes the device's encrypted-database
            ' flag.
            CurrentDevice.databaseIsEncrypted = tempIsproject

            Dim MyRead_Value As Boolean

            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(Asap3MainModule.RemoteAgent, Asap3MainModule.DevicesXml, Asap3MainModule.ServerNodes(0).ECTCommObj, Asap3MainModule.CommunicationLineNames, Asap3MainModule.IsServerConnected, MyRead_Value, True, True, rtbasicDSKCDL, tempIsproject, CurrentDevice.FullPathDeviceFileName, DeviceKeyMultiID)

            ' A port entry is added only if none exists for this key, so repeated loads do not
            ' duplicate it. It uses the application answer CAN ID that the property read has just
            ' filled in.
            If Asap3MainModule.FindPortEntryIndex(DeviceKeyMultiID) = -1 Then
                Asap3MainModule.AddPortEntry(DeviceKeyMultiID, Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.Item(DeviceKeyMultiID).AnswerBaseCANId_Application)
            End If

            ' The start address is queried from the communication object only when the stored one
            ' is not valid, so an address already known is reused.
            If Not Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.Item(DeviceKeyMultiID).StaticTableStartAddress.IsOK() Then
                Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.Item(DeviceKeyMultiID).StaticTableStartAddress = Asap3MainModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(Asap3MainModule.IsServerConnected, DeviceKeyMultiID, True, True)
            End If

            Dim ReadingRowsCount As Integer = 0
            Dim ReadingRowCountWasZero As Boolean = True

            ' The last two arguments are passed by reference and filled here, and the calibration
            ' load may update them again.
            LoadChannels(rtbasicDSKCDL, DeviceKeyMultiID, ReadingRowsCount, ReadingRowCountWasZero) ' tentativo di leggere il device

            ' Calibrations load only when the flag is exactly 1. DTS_CONNECT_ERROR is handed on by
            ' reference, so the caller sees any value set there.
            If Asap3MainModule.CalibrationEnabledFlag = 1 Then
                '''' Richiede di aprire una form dove far selezionare le variabili da ASAP3
                LoadCalibrations(rtbasicodt, rtbasicDSKCDL, DeviceKeyMultiID, ReadingRowsCount, ReadingRowCountWasZero, DTS_CONNECT_ERROR)
            End If

            ' The device counts as processed only if the start address is valid, at least one row
            ' was read and ReadingRowCountWasZero is still True after both loads; if any part
            ' fails, the counter stays unchanged.
            If Asap3MainModule.ServerNodes(0).ECTCommObj.DevIDVAR.Item(DeviceKeyMultiID).StaticTableStartAddress.IsOK() And ReadingRowsCount > 0 And ReadingRowCountWasZero Then
                _processedDeviceCount = _processedDeviceCount + 1
            End If

        End If

        Return (_processedDeviceCount = SelectedDeviceCount)

    End Function


    ''' <summary>
    ''' Maps indexes 0 to 5 to standard serial rates. Any other value, for example 7 or -1, falls
    ''' back to 9600, the same as index 0. The argument is ByRef but never changed.
    ''' </summary>
    Public Function GetBaudRate(ByRef baudIndex As Short) As Integer
        Select Case baudIndex
            Case 0
                Return 9600
            Case 1
                Return 19200
            Case 2
                Return 28800
            Case 3
                Return 38400
            Case 4
                Return 57600
            Case 5
                Return 115200
            Case Else
                Return 9600
        End Select
    End Function

    ''' <summary>
    ''' The caller's grid variable is replaced with a new control, so a grid passed in is not
    ''' reused. Fill weights are relative: 35, 40, 20, 10 and 30 sum to 135, so the Name column gets
    ''' about 40/135, or 30%, of the width.
    ''' </summary>
    Public Sub BuildVariableGrid(ByRef grid1 As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal isRead As Boolean)
        ' Holds 1, so the Time column below is added whenever this method runs.
        Dim IsToShowTimeColumn As Integer = 1
        grid1 = New DevComponents.DotNetBar.SuperGrid.SuperGridControl
        grid1.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"

        grid1.PrimaryGrid.ReadOnly = True

        grid1.Dock = Windows.Forms.DockStyle.Fill

        'CreazioneColonneEntry
        If IsToShowTimeColumn Then

            Dim tmCol As New DevComponents.DotNetBar.SuperGrid.GridColumn("Time")
            ' Only the Time header depends on isRead; all other columns are the same for read and
            ' write grids.
            If isRead Then
                tmCol.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_READTIME", Nothing)
            Else
                tmCol.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_WRITETIME", Nothing)
            End If
            tmCol.FillWeight = 35
            tmCol.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
            grid1.PrimaryGrid.Columns.Add(tmCol)
        End If

        Dim colWN As New DevComponents.DotNetBar.SuperGrid.GridColumn("Name")
        colWN.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_VARIABLENAME", Nothing)
        colWN.FillWeight = 40
        colWN.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        grid1.PrimaryGrid.Columns.Add(colWN)


        Dim colVv As New DevComponents.DotNetBar.SuperGrid.GridColumn("Value")
        colVv.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_VARIABLEVALUE", Nothing)
        colVv.FillWeight = 20
        colVv.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        grid1.PrimaryGrid.Columns.Add(colVv)


        Dim colW As New DevComponents.DotNetBar.SuperGrid.GridColumn("Unit")
        colW.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_VARIABLEUNIT", Nothing)
        colW.FillWeight = 10
        colW.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        grid1.PrimaryGrid.Columns.Add(colW)

        Dim colE As New DevComponents.DotNetBar.SuperGrid.GridColumn("Emulator_LUN")
        colE.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_EMULATORLUN", Nothing)
        colE.FillWeight = 30
        colE.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill


        grid1.PrimaryGrid.Columns.Add(colE)

        grid1.Visible = True
    End Sub


    ''' <summary>
    ''' Same layout as BuildVariableGrid, but with tree buttons and lines and without the Value and
    ''' Unit columns; the weights 35, 40 and 30 share a total of 105.
    ''' </summary>
    Public Sub BuildTreeGrid(ByRef grid1 As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal isRead As Boolean)
        Dim IsToShowTimeColumn As Integer = 1
        grid1 = New DevComponents.DotNetBar.SuperGrid.SuperGridControl
        grid1.LicenseKey = "YOUR-SUPERGRID-LICENSE-KEY"

        grid1.PrimaryGrid.ShowTreeButtons = True
        grid1.PrimaryGrid.ShowTreeLines = True

        grid1.PrimaryGrid.ReadOnly = True

        grid1.Dock = Windows.Forms.DockStyle.Fill

        'CreazioneColonneEntry
        If IsToShowTimeColumn Then

            Dim tmCol As New DevComponents.DotNetBar.SuperGrid.GridColumn("Time")
            If isRead Then
                tmCol.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_READTIME", Nothing)
            Else
                tmCol.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_WRITETIME", Nothing)
            End If
            tmCol.FillWeight = 35
            tmCol.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
            grid1.PrimaryGrid.Columns.Add(tmCol)
        End If

        Dim colWN As New DevComponents.DotNetBar.SuperGrid.GridColumn("Name")
        colWN.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_VARIABLENAME", Nothing)
        colWN.FillWeight = 40
        colWN.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill
        grid1.PrimaryGrid.Columns.Add(colWN)

        Dim colE As New DevComponents.DotNetBar.SuperGrid.GridColumn("Emulator_LUN")
        colE.HeaderText = Asap3MainModule.GetLocalizedText("frmWinEditor", "ASAP3_EMULATORLUN", Nothing)
        colE.FillWeight = 30
        colE.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.Fill


        grid1.PrimaryGrid.Columns.Add(colE)

        grid1.Visible = True
    End Sub


    ''' <summary>
    ''' Rebuilds the nested panel under the given row only when its content differs from sData;
    ''' otherwise the existing panel is kept. sData is indexed (row, column). For example, a 3x2
    ''' array has UBound 2 and 1, so the panel must already have 3 rows and 2 columns, with equal
    ''' text in every cell.
    ''' </summary>
    Public Sub FillGridRows(ByVal rows As DevComponents.DotNetBar.SuperGrid.GridRow, ByVal sData(,) As String)
        Dim storeData As Boolean = True

        ' With no existing child panel there is nothing to compare, so the rows are always built.
        If rows.Rows.Count = 0 Then
            storeData = False
        Else

            Dim previousGridPanel As DevComponents.DotNetBar.SuperGrid.GridPanel = _
                                    rows.Rows(0)
            ' A change in either dimension forces a rebuild without comparing any cells.
            If (Not (previousGridPanel.Columns.Count = _
            UBound(sData, 2) + 1)) Or _
            (Not (previousGridPanel.Rows.Count = _
            UBound(sData, 1) + 1)) Then
                storeData = False
            Else


                For loopgp = 0 To UBound(sData, 1)

                    Dim row As DevComponents.DotNetBar.SuperGrid.GridRow = _
                    previousGridPanel.Rows(loopgp)
                    For loopCell = 0 To UBound(sData, 2)
                        ' Cells are compared as strings, and the first difference ends both loops.
                        If Not CStr(row.Cells(loopCell).Value) = _
                               sData(loopgp, loopCell) Then
                            storeData = False
                            Exit For
                        End If

                    Next

                    If Not storeData Then
                        Exit For
                    End If

                Next

            End If


        End If

        If Not storeData Then

            ' The old child rows are removed first, so after a rebuild the row holds exactly one
            ' panel.
            rows.Rows.Clear()


            Dim gp As New DevComponents.DotNetBar.SuperGrid.GridPanel
            gp.ReadOnly = True
            gp.ColumnAutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.None

            gp.AllowRowResize = False
            gp.AllowRowHeaderResize = False

            Dim myGridPanel As DevComponents.DotNetBar.SuperGrid.GridPanel = gp
            myGridPanel.ColumnHeader.Visible = False

            myGridPanel.Header.Visible = False

            For loopcolumnsdotnetbar As Integer = 0 To UBound(sData, 2)

                ' Column names are "col" followed by the index, for example col0 and col1, so they
                ' stay unique within the panel.
                Dim cl As New DevComponents.DotNetBar.SuperGrid.GridColumn("col" + loopcolumnsdotnetbar.ToString.Trim())

                ' The first data row also supplies the column header text, though the header is
                ' hidden above. That row is still added below as an ordinary data row.
                cl.HeaderText = _
                sData(0, loopcolumnsdotnetbar)


                myGridPanel.Columns.Add(cl)
            Next


            For loopgp As Integer = 0 To UBound(sData, 1)

                Dim row As New DevComponents.DotNetBar.SuperGrid.GridRow

                For loopcell = 0 To UBound(sData, 2)

                    row.Cells.Add(New DevComponents.DotNetBar.SuperGrid.GridCell( _
                                              sData(loopgp, loopcell)))

                Next

                myGridPanel.Rows.Add(row)

            Next

            rows.Rows.Add(myGridPanel)


        End If

    End Sub
End Module
End Namespace
