' Manages the transfer table's file grids and its firmware save. Load2 rebuilds the three file
' grids, fills the lists and starts the refresh timer, and it sets WorkingFolder, which the
' target-list handler later uses to store its selection. OnSaveFirmwareClick waits until the
' selected binary is free and asks the programming context for output bytes and a file name. It
' writes those bytes, then may call ConvertToSRecord when the loaded device's MemoryMap row turns
' on S-record generation. GetSelectedBinName and GetSelectedFileName find the chosen file name
' through the grid's Tag.
Imports System.IO
Imports IxneLor.FormAndControlModule
Imports GallaNor.MessageModule
Imports GallaNor.CommonModuleAC
Imports LandaVik.FileModule
Imports LandaVik.CommonModule

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Receives the localized F5 tooltip text at the end of Load2.
    ''' </summary>
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents GridColumn1 As DevComponents.DotNetBar.SuperGrid.GridColumn

#Region "Variabili private"

#End Region

#Region "Eventi form"

    ''' <summary>
    ''' The menu id is converted into WorkingFolder, the settings folder under which
    ''' OnGeneralTargetItemCheck stores the checked target index.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)

        WorkingFolder = UiHelpers.AppUtilities.ConvertMenuNameToPage(id_menu)

        _deviceHasNoChildren = False

        'Carica lingua
        Carico_lingua_form(MenuData.MenuItems.MainMenuData, AppSession.DeviceSetupModule.LanguageCode, Me, Name, False)

        'Carica lingua
        My.Forms.frmMDI.Title.Text = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", id_menu, Nothing)

        ' Each grid is disabled and rebuilt with a hidden "Check" column first. That puts the file
        ' name at cell index 1, which is the column GetSelectedBinName and GetSelectedFileName
        ' read.
        GeneralCalibrationList.Enabled = False
        GeneralCalibrationList.Rows.Clear()
        GeneralCalibrationList.Columns.Clear()
        GeneralCalibrationList.Columns.Add("Check", "")
        GeneralCalibrationList.Columns("Check").Visible = False
        GeneralCalibrationList.Columns.Add("Name", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
        GeneralCalibrationList.Columns.Add("Date", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DATE", Nothing))
        GeneralCalibrationList.Columns.Add("Size", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_SIZE", Nothing))

        SetupCalibrationList.Enabled = False
        SetupCalibrationList.Rows.Clear()
        SetupCalibrationList.Columns.Clear()
        SetupCalibrationList.Columns.Add("Check", "")
        SetupCalibrationList.Columns("Check").Visible = False
        SetupCalibrationList.Columns.Add("Name", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
        SetupCalibrationList.Columns.Add("Date", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DATE", Nothing))
        SetupCalibrationList.Columns.Add("Size", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_SIZE", Nothing))

        ' ListaBin gets the same layout, and GetSelectedBinName reads its cell 1 for the firmware
        ' save.
        ListaBin.Enabled = False
        ListaBin.Rows.Clear()
        ListaBin.Columns.Clear()
        ListaBin.Columns.Add("Check", "")
        ListaBin.Columns("Check").Visible = False
        ListaBin.Columns.Add("Name", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
        ListaBin.Columns.Add("Date", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DATE", Nothing))
        ListaBin.Columns.Add("Size", DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_SIZE", Nothing))

        ' Carica la lista delle sorgenti/destinazioni
        RefreshDeviceAndCalibrationLists()
        InfoLabel.Text = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("ToolTip", "F5", Nothing)

        ' A failure to select the device list is only logged, so the refresh timer below is still
        ' enabled.
        Try
            ListaDevice.Select()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

        SendDebugMessage(6, "Mem TT.load2 6")

        ' The timer starts only after the grids and lists are built.
        GetRefreshTimer().Enabled = True


    End Sub

#End Region

#Region "Eventi click lista files e tabelle"

#Region "Gestione liste file target"

    ''' <summary>
    ''' The Enabled test is the re-entry guard. While the handler runs, the list is disabled, so any
    ''' ItemCheck raised in the meantime is skipped.
    ''' </summary>
    Private Sub OnGeneralTargetItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles GeneralTargetCalibrationList.ItemCheck

        'Se l'utente clicca su un nome nella lista aggiorna il rispettivo contenuto nelle due box a destra
        If Me.GeneralTargetCalibrationList.Enabled AndAlso Me.GeneralTargetCalibrationList.Items.Count > 0 Then
            Me.GeneralTargetCalibrationList.Enabled = False

            'valore selezionato -----------------------------------------------------------------------------
            CType(GeneralTargetCalibrationList, ListBox).SelectedIndex = e.Index

            'funzione che mi deseleziona tutto nella lista ------------------------------------------
            UiHelpers.AppUtilities.CheckOnlySelectedItem(GeneralTargetCalibrationList)

            'salva selezione -------------------------------------------------------------
            AppSession.DeviceSetupModule.DevicesXml.Salva_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, Constants.DeviceHelpers.SettingsSection, WorkingFolder, "ListaDestTab", CType(GeneralTargetCalibrationList, ListBox).SelectedIndex, False, False)

            ' elenca calibrazioni
            RefreshTransferControls(False)
            ' The calibration lists are refreshed for the active tree row, with
            ' RefreshTransferControls called both before and after.
            RefreshCalibrationLists(UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl))
            RefreshTransferControls(False)

            ' Re-enabling the list reopens the guard for the next user click.
            Me.GeneralTargetCalibrationList.Enabled = True
            EctClientSupport.ClientHelpers.ForceFocusCheckedListBox(GeneralTargetCalibrationList)

        End If

    End Sub

#End Region

#End Region

#Region "Gestione pulsante Save"

    ''' <summary>
    ''' A Cancel answer to the resume prompt leaves the handler doing nothing.
    ''' </summary>
    Private Sub OnSaveFirmwareClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalvaBinNk.Click
        If EcuInterfaceControl.MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
        Else
            'Begin a simple timer
            Dim sourceFile As String
            Dim _fullpath As String

            ' Device data is reloaded before the save so the programming call below uses the
            ' current dataset.
            LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)

            sourceFile = GetSelectedBinName()
            ' When no bin row is selected, the name is empty and the path ends in a backslash, so
            ' the existence check decides whether to go on.
            _fullpath = UiHelpers.AppUtilities.UnescapeBackslashes(UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl) & "\" & sourceFile)

            If DeviceGridHelpers.DeviceGridUtilities.CheckFileExists(_fullpath) Then
                Dim timer As New Stopwatch()

                timer.Start()

                ' The timeout is tested before the in-use check. If the file is still in use after
                ' _waitTimeoutMs, message 103 names the file and nothing is saved.
                Do
                    If timer.ElapsedMilliseconds > _waitTimeoutMs Then
                        Dim arr_nfile() As String = {_fullpath}
                        UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData,
                                      MenuData.MenuItems.ContextMenuData, AppSession.DeviceSetupModule.LanguageCode,
                                      MsgBoxStyle.OkOnly, 103, arr_nfile)
                        Exit Sub
                    End If
                Loop While FileIsInUse(_fullpath) = True

                ' These outputs are filled by the programming call: the bytes to write, the target
                ' name and the format details.
                Dim DecryptedByte() As Byte = {}
                Dim filename_HEX As String = ""
                Dim F_DATA_SAMEFILE As New List(Of String)
                Dim F_DATA_INTEL As Boolean
                ' The watcher wrapper stays active for the whole write and conversion, and Using
                ' disposes it even if something throws.
                Using watcherDisabling As New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                    Using HybridRif As New GallaNor.HybridData(_fullpath)
                        ' Only a MEMINTERR_NONE_OK result leads to a write. Any other result skips
                        ' the write and the S-record step.
                        If Constants.DeviceHelpers.ProgrammingContext.Gestione_frmTrasTable_SAVE_FIRMWARE_NK(My.Forms.frmMDI,
                                                                  0, DeviceTools.DeviceGridSelection.CachedDataSet,
                                                                  DeviceTools.DeviceGridSelection.IsLoadedDeviceEncrypted,
                                                                  DeviceTools.DeviceGridSelection.LoadedDeviceId, HybridRif, AppSession.DeviceSetupModule.CrpOutputEnabled, DecryptedByte,
                                                                  filename_HEX,
                                                                  F_DATA_INTEL,
                                                                  F_DATA_SAMEFILE, False) = TalvaLor.Programming.MEMORYINTERFACEERRORS_enum.MEMINTERR_NONE_OK Then
                            Try

                                ' Both the output path and its contents come from the programming
                                ' call, not from the source path.
                                File.WriteAllBytes(filename_HEX, DecryptedByte)
                                Constants.DeviceHelpers.ShowSuccessToast(filename_HEX)
                                ' The source extension is upper-cased without its dot, so ".hdr"
                                ' becomes "HDR". A bare "." or an empty extension is left as it
                                ' is.
                                Dim t_ext As String = IO.Path.GetExtension(sourceFile)
                                If t_ext.Length > 1 Then
                                    t_ext = t_ext.Substring(1, t_ext.Length - 1).ToUpper
                                End If
                                If Not DeviceTools.DeviceGridSelection.CachedDataSet Is Nothing Then
                                    ' The MemoryMap row whose ID equals that extension decides
                                    ' whether an S-record is generated.
                                    If DeviceTools.DeviceGridSelection.CachedDataSet.Tables.Count > 0 And DeviceTools.DeviceGridSelection.CachedDataSet.Tables.Contains("MemoryMap") Then
                                        Dim _drw() As DataRow = DeviceTools.DeviceGridSelection.CachedDataSet.Tables("MemoryMap").Select("ID='" & t_ext & "'")
                                        If _drw.Length > 0 Then
                                            If _drw(0).Table.Columns.Contains("SRecordStartAddress") And _drw(0).Table.Columns.Contains("SRecordMaxSize") And _drw(0).Table.Columns.Contains("SRecordFill") And _drw(0).Table.Columns.Contains("SRecordAutoGen") Then
                                                ' An S19 file is produced only when the start
                                                ' address, maximum size and fill columns are all
                                                ' non-empty and SRecordAutoGen is a non-null True.
                                                If Convert.ToString(_drw(0)("SRecordStartAddress")) <> "" And Convert.ToString(_drw(0)("SRecordMaxSize")) <> "" And Convert.ToString(_drw(0)("SRecordFill")) <> "" AndAlso Not IsDBNull(_drw(0)("SRecordAutoGen")) AndAlso CType(_drw(0)("SRecordAutoGen"), Boolean) Then
                                                    'Genero un file SREC
                                                    ConvertToSRecord(filename_HEX, t_ext)
                                                End If
                                            End If
                                        End If
                                    Else
                                        ' When the MemoryMap table is missing, device data is
                                        ' reloaded instead, and no S-record is made.
                                        LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)
                                    End If
                                Else
                                    LoadDeviceData(DeviceTools.DeviceGridSelection.LoadedDeviceId)
                                End If


                            Catch ex As Exception
                                ' Any failure after a successful programming call is logged and
                                ' shown in a critical message box.
                                SuperDebugPrint(ex.Message)
                                MsgBox(ex.Message, MsgBoxStyle.Critical)
                            End Try
                        End If
                    End Using
                End Using
                ' The messenger is hidden whenever the source file existed and the wait did not
                ' time out, whether or not the save succeeded.
                MainMenuMessaging.MainMenuMessenger.IsHidden = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Crea file S19
    ''' </summary>
    ''' <param name="filename_src">Path file di origine</param>
    ''' <param name="typeF">"HDR" or "CPT"</param>
    ''' <remarks></remarks>
    Private Sub ConvertToSRecord(filename_src As String, typeF As String)

        ' The suffix depends on the written file's extension: ".HDR" gives "_hdr" and ".CPT" gives
        ' "_cpt". Any other extension returns without output.
        Dim filename_dst As String
        Select Case IO.Path.GetExtension(filename_src).ToUpper
            Case ".HDR"
                filename_dst = "_hdr"
            Case ".CPT"
                filename_dst = "_cpt"
            Case Else
                Return
        End Select

        ' The first 64 bytes are dropped. A 100-byte file, for example, passes 36 bytes starting
        ' at offset 64, and a file of 64 bytes or fewer produces nothing.
        Dim FileInput() As Byte = File.ReadAllBytes(filename_src)
        If FileInput.Length > 64 Then
            Dim _fullbyte_ecuid() As Byte = New Byte() {} : Array.Resize(_fullbyte_ecuid, FileInput.Length - 64) : Array.Copy(FileInput, 64, _fullbyte_ecuid, 0, FileInput.Length - 64)
            ' The suffix and ".S19" are added to the same folder and base name, so "a.hdr" becomes
            ' "a_hdr.S19".
            Dim s19_filename As String = IO.Path.Combine(IO.Path.GetDirectoryName(filename_src), IO.Path.GetFileNameWithoutExtension(filename_src)) & filename_dst & ".S19"
            ' The payload is saved under the loaded device id. typeF is the upper-cased source
            ' extension passed in by the caller.
            SaveMemoryBuffer(DeviceTools.DeviceGridSelection.LoadedDeviceId, _fullbyte_ecuid, typeF, True, s19_filename)
        End If
    End Sub

#End Region

#Region "Varie"

    ''' <summary>
    ''' Returns the column-1 text of the ListaBin row that matches the grid's Tag, or "" when no row
    ''' matches.
    ''' </summary>
    Private Function GetSelectedBinName() As String
        Dim Itm As Integer
        If UiHelpers.AppUtilities.TryFindRowByText(ListaBin, ListaBin.Tag, 1, Itm) Then
            Return ListaBin.Rows(Itm).Cells(1).Value
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Works like GetSelectedBinName but for any grid, and returns "" when the Tag matches no row.
    ''' </summary>
    Private Function GetSelectedFileName(ByVal oGrid1 As DataGridView) As String
        ' Legge l'item selezionato dall' Rtb
        Dim Itm As Integer
        If UiHelpers.AppUtilities.TryFindRowByText(oGrid1, oGrid1.Tag, 1, Itm) Then
            Return oGrid1.Rows(Itm).Cells(1).Value
        Else
            Return ""
        End If
    End Function

#End Region

End Class

End Namespace
