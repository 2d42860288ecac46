' Saves a device memory buffer as an S-record image and manages the address bar, directory tree,
' list sorting and key icons of the transfer panel. SaveMemoryBuffer first calls
' PromptForAddressRange, which looks up the target zone in the device's MemoryMap table and builds
' one or two candidate address ranges. When there are two, it lets the user pick one in a list
' dialog. The address text box and the directory tree are kept in step through
' CambioDirectoryTramiteTreeDirectory and Validazione_indirizzo, which also point the main form's
' file system watcher at the accepted folder. UpdateButtonStates sets key icons on the send/save
' button pairs and publishes whether an update is required.
Imports System.IO
Imports DevComponents.DotNetBar
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik.ECTDeviceFunctions
Imports LandaVik.StringModule

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl
#Region "Costanti"
    ''' <summary>
    ''' Passed as the second argument to AggiungiCampo when the four columns of the range list
    ''' dialog are built.
    ''' </summary>
    Public Const PROGRAMMER_ID_LDAS32 As Integer = 10
#End Region

#Region "Variabili Private"

#End Region


    ''' <summary>
    ''' Resolves a start address, end address and fill byte through PromptForAddressRange, and reads
    ''' the stored S-record index from the device settings. It asks for confirmation when the range
    ''' is smaller than the buffer, then writes the image with SalvaBufferSRecord. On success the
    ''' index is saved back and a toast shows the file path. If the prompt fails without being
    ''' cancelled, an error message is shown instead.
    ''' </summary>
    Private Sub SaveMemoryBuffer(ByVal BinaryDataDescription As String, ByVal binary_Buffer() As Byte, ByVal PcFilePath As String, ByVal FullPagesFlag As Boolean, ByVal FullPathFileForImage As String)
        Dim NomeFile As String = ""
        Dim Estensione As String = ""

        Dim PagePath As String = ""
        ' The extension taken from the target image path is handed to SalvaBufferSRecord together
        ' with the full path.
        LandaVik.FileModule.Split_FileName_Into_Parts(FullPathFileForImage, PagePath, NomeFile, Estensione)

        Dim ImageStartAddress As ULong
        Dim ImageEndAddress As ULong
        Dim ImageFill As Byte
        Dim UserCancelled As Boolean
        If PromptForAddressRange(BinaryDataDescription, PcFilePath, FullPagesFlag, binary_Buffer.Length, _
                                 ImageStartAddress, ImageEndAddress, ImageFill, UserCancelled) = True Then


            ' The only branch is Case Else, so this block always runs once a range has been
            ' obtained.
            Select Case True
                Case Else
                    Dim MemoryImageStartAddress As ULong = ImageStartAddress
                    Dim MemoryImageEndAddress As ULong = ImageEndAddress
                    Dim MemoryImageFill As Byte = ImageFill
                    Dim FirmwareWorkspace As Integer
                    Const SRECORD_ADDRESS_SPACE_VARIABLE As String = "SRecordAddressSpace"
                    Const SRECORD_INDEX_VARIABLE As String = "Index"
                    Dim Indice As Integer
                    Dim SRecordErrorFlag As Boolean
                    Dim SRecordErrorMessage As String
                    Dim Response As MsgBoxResult
                    Dim CreateFlag As Boolean = False

                    ' Val turns text that does not start with a number into 0, so a missing or
                    ' non-numeric setting gives workspace 0.
                    FirmwareWorkspace = CInt(Val(AppSession.DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.AlterDevice, _
                                                                  Constants.DeviceHelpers.SettingsSection, SRECORD_ADDRESS_SPACE_VARIABLE, _
                                                                  SRECORD_INDEX_VARIABLE, CreateFlag)))

                    ' Whatever value Indice holds after SalvaBufferSRecord is written back to the
                    ' same setting, so it becomes the starting value for the next save.
                    Indice = FirmwareWorkspace
                    SRecordErrorFlag = False
                    SRecordErrorMessage = ""

                    ' The range is inclusive, so its size is end minus start plus one. For
                    ' example, start 0x1000 and end 0x1FFF give 4096 bytes, and a 5000-byte buffer
                    ' triggers the prompt.
                    If MemoryImageEndAddress - MemoryImageStartAddress + 1 < binary_Buffer.Length Then
                        ' Yes/No prompt with No as the default button. Any answer other than Yes
                        ' skips the save without further messages.
                        Response = UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, _
                                                                             AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 228, _
                                                                             New String() {Str(MemoryImageEndAddress - MemoryImageStartAddress + 1), Str(binary_Buffer.Length)})
                    Else
                        ' The range covers the whole buffer, so saving goes ahead without asking.
                        Response = MsgBoxResult.Yes
                    End If

                    If Response = MsgBoxResult.Yes Then
                        If TalvaLor.CalibrationModule.SalvaBufferSRecord(Estensione, MemoryImageStartAddress, MemoryImageEndAddress, binary_Buffer, MemoryImageFill, FullPathFileForImage, FirmwareWorkspace, Indice, SRecordErrorFlag, SRecordErrorMessage, MenuData.MenuItems.MainMenuData, AppSession.DeviceSetupModule.LanguageCode, True) = True Then

                            ' CreateFlag is reset before it is passed to Salva_Settaggi, whatever
                            ' Carica_SingoloSettaggio left in it.
                            CreateFlag = False
                            ' Str puts a leading space before positive numbers (Str(5) gives "
                            ' 5"). Val at the next read ignores that space.
                            AppSession.DeviceSetupModule.DevicesXml.Salva_Settaggi(AppSession.DeviceSetupModule.RemoteDevice, _
                                                                   AppSession.DeviceSetupModule.AlterDevice, _
                                                                   Constants.DeviceHelpers.SettingsSection, _
                                                                   SRECORD_ADDRESS_SPACE_VARIABLE, SRECORD_INDEX_VARIABLE, _
                                                                   Str(Indice), CreateFlag, False)
                            Constants.DeviceHelpers.ShowSuccessToast(FullPathFileForImage)

                        Else
                            ' A failed save with the error flag clear shows nothing.
                            If SRecordErrorFlag = True Then
                                UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, _
                                                                          AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 225, _
                                                                          New String() {SRecordErrorMessage})
                            End If
                        End If
                    End If
            End Select
        ElseIf UserCancelled = False Then
            ' Reached when PromptForAddressRange returns False without setting UserCancelled: the
            ' device macro could not be read, no MemoryMap row matched, a required column is
            ' missing, or the size or fill was invalid.
            UiHelpers.AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuData.MenuItems.MainMenuData, MenuData.MenuItems.ContextMenuData, _
                                                      AppSession.DeviceSetupModule.LanguageCode, MsgBoxStyle.Critical, 226, New String() {})
        End If
    End Sub

    ''' <summary>
    ''' Returns True and fills the ByRef start, end and fill only when a usable range was chosen.
    ''' The macro dataset is read and the first MemoryMap row whose ID matches the upper-cased file
    ''' path is located. From it a maximum-size range is built, plus a file-size range when the
    ''' buffer length differs. A single candidate is taken directly; two are offered in a modal
    ''' list. UserCancelled is only ever set to True here, so the caller's own False start value is
    ''' what reports a non-cancel failure.
    ''' </summary>
    Private Function PromptForAddressRange(ByVal BinaryDataDescription As String, ByVal PcFilePath As String, ByVal FullPagesFlag As Boolean, ByVal BufferLength As Integer, ByRef ImageStartAddress As ULong, ByRef ImageEndAddress As ULong, ByRef ImageFill As Byte, ByRef UserCancelled As Boolean) As Boolean

        Dim InvalidRange As Boolean
        Dim isLocked As Boolean
        Dim Result As Boolean = False

        Dim BinaryDataDescriptionTemp As String = BinaryDataDescription

        Dim DataSetGenerale As New System.Data.DataSet
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False

        ' The macro lookup uses the cleaned form of a copy of the description, while
        ' ReadDeviceProperties below receives the original BinaryDataDescription.
        If AppSession.DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(AppSession.DeviceSetupModule.RemoteDevice, AppSession.DeviceSetupModule.Remotable32Agent, AppSession.DeviceSetupModule.AlterDevice, DataSetGenerale, CleanMultiDeviceSuffix(BinaryDataDescriptionTemp), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) = True Then

            Dim deviceKey As String = ""
            ' Fills deviceKey, which is needed to resolve the zone's start address below.
            CalibrationUtilities.DeviceCalibrationBridge.ReadDeviceProperties(DataSetGenerale, dbIsEncrypted, BinaryDataDescription, deviceKey)

            Dim MemoryMap As System.Data.DataTable = DataSetGenerale.Tables("MemoryMap")

            ' Single quotes are doubled for the DataTable.Select filter syntax, so a path a'b
            ' becomes the filter value 'A''B'.
            Dim zone() As System.Data.DataRow = MemoryMap.Select("ID = '" & PcFilePath.ToUpper.Replace("'", "''") & "'")
            Dim ListaRange As New List(Of DeviceTools.DeviceGridSelection.DeviceRecord)
            Dim Range As DeviceTools.DeviceGridSelection.DeviceRecord
            Dim CalibrationIndex As Integer = 0



            ' A matching row and all three S-record columns are required. Otherwise Result stays
            ' False and the caller reports an error.
            If zone.Length <> 0 And MemoryMap.Columns.Contains("SRecordStartAddress") And MemoryMap.Columns.Contains("SRecordMaxSize") And MemoryMap.Columns.Contains("SRecordFill") Then
                ' Only the first matching row is used.
                Dim JxA As Integer = 0
                Dim ImageSize As ULong
                Dim ImageFillString As String
                Dim AddressInfo As GallaNor.AddressS

                ' The start address comes from the first server node's communication object and
                ' depends on the online mode flag and the device key.
                AddressInfo = AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(EcuInterfaceControl.MainFormHelper.IsOnlineMode, deviceKey, zone(JxA), "SRecordStartAddress")
                ImageStartAddress = AddressInfo.ReadOnlyAddressValue()


                Dim ImageSizeString As String = StringaNonNull(zone(JxA), "SRecordMaxSize")
                Dim ConversionError As Boolean = False
                ' The size text is parsed by ValTollerante_BinEsaDecSeparatori, which takes
                ' binary, hex or decimal notation with separators.
                ImageSize = CULng(ValTollerante_BinEsaDecSeparatori(ImageSizeString, ConversionError))
                ' With FullPagesFlag the size equals the buffer length, so the second, file-size
                ' candidate below is never added.
                If FullPagesFlag = True Then
                    ImageSize = CULng(BufferLength)
                End If

                ImageFillString = StringaNonNull(zone(JxA), "SRecordFill")


                ' A zero size or an empty fill text marks the range invalid, and nothing is
                ' selected.
                If ImageStartAddress >= 0 And ImageSize > 0 And Not ImageFillString = "" Then
                    ' The end is inclusive. For example, start 0x8000 with size 0x4000 gives end
                    ' 0xBFFF.
                    ImageEndAddress = ImageStartAddress + ImageSize - 1
                    Dim CalibrationRange As DeviceTools.DeviceGridSelection.DeviceRecord
                    CalibrationRange = New DeviceTools.DeviceGridSelection.DeviceRecord
                    CalibrationRange.Index = JxA + 1
                    CalibrationRange.Offset = ImageStartAddress
                    ' In these records Length holds the inclusive end address, Label holds the
                    ' fill text and FilePath holds the localized source caption. All three are
                    ' read back in this form when the range is applied or listed.
                    CalibrationRange.Length = ImageEndAddress
                    CalibrationRange.Label = ImageFillString
                    CalibrationRange.FilePath = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_MAXSIZE", Nothing)
                    Range = CalibrationRange
                    CalibrationIndex = CalibrationIndex + 1
                    ListaRange.Add(Range)
                    ' A buffer shorter or longer than the zone gives a second candidate ending at
                    ' the buffer's last byte. For example, start 0x8000 with a 0x3000-byte buffer
                    ' ends at 0xAFFF.
                    If BufferLength <> ImageSize Then
                        ImageEndAddress = ImageStartAddress + BufferLength - 1
                        CalibrationRange = New DeviceTools.DeviceGridSelection.DeviceRecord
                        CalibrationRange.Index = JxA + 1
                        CalibrationRange.Offset = ImageStartAddress
                        CalibrationRange.Length = ImageEndAddress
                        CalibrationRange.Label = ImageFillString
                        CalibrationRange.FilePath = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_FILESIZE", Nothing)
                        Range = CalibrationRange
                        CalibrationIndex = CalibrationIndex + 1
                        ListaRange.Add(Range)
                    End If
                Else
                    InvalidRange = True
                End If


                If InvalidRange = False Then

                    ' One candidate needs no dialog; the fill byte is parsed from its label.
                    If ListaRange.Count = 1 Then
                        ImageStartAddress = ListaRange(0).Offset
                        ImageEndAddress = ListaRange(0).Length
                        ConversionError = False
                        ImageFill = CByte(ValTollerante_BinEsaDecSeparatori(ListaRange(0).Label, ConversionError))
                        Result = True
                    Else
                        ' Two candidates: the user picks one from a single-select list without
                        ' search.
                        Dim FormListaIndirizziSrecord As New IxneLor.FrmListaStringhePlain

                        IxneLor.FormAndControlModule.Carico_lingua_form(MenuData.MenuItems.MainMenuData, AppSession.DeviceSetupModule.LanguageCode, FormListaIndirizziSrecord, "frmListaStringhePlain", False)

                        FormListaIndirizziSrecord.SearchVisible = False
                        FormListaIndirizziSrecord.My_MultiSelectFlag = False
                        FormListaIndirizziSrecord.My_RecordsCount = 0
                        FormListaIndirizziSrecord.My_Record = Nothing
                        ' My_Record starts as Nothing, so it stays Nothing if the dialog closes
                        ' without a selection.
                        FormListaIndirizziSrecord.My_List = New System.Data.DataTable


                        FormListaIndirizziSrecord.My_Rowfilter = ""
                        FormListaIndirizziSrecord.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Start", PROGRAMMER_ID_LDAS32, Nothing))
                        FormListaIndirizziSrecord.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("End", PROGRAMMER_ID_LDAS32, Nothing))
                        FormListaIndirizziSrecord.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("Source", PROGRAMMER_ID_LDAS32, Nothing))
                        FormListaIndirizziSrecord.My_List.Columns.Add(GallaNor.CommonModuleAC.AggiungiCampo("FillByte", PROGRAMMER_ID_LDAS32, Nothing))

                        FormListaIndirizziSrecord.Text = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "RANGELIST_TITLE", Nothing)

                        For i As Integer = 0 To ListaRange.Count - 1
                            Dim myrow As DataRow

                            myrow = FormListaIndirizziSrecord.My_List.NewRow
                            ' Addresses are shown as 0x-prefixed hex, for example 0xBFFF, so they
                            ' can be parsed back when the row is selected.
                            myrow.Item("Start") = "0x" & Hex(ListaRange(i).Offset)
                            myrow.Item("End") = "0x" & Hex(ListaRange(i).Length)
                            myrow.Item("FillByte") = ListaRange(i).Label
                            myrow.Item("Source") = ListaRange(i).FilePath
                            FormListaIndirizziSrecord.My_List.Rows.Add(myrow)
                        Next

                        ' Three rows of name/caption pairs: Start, End and Source are shown with
                        ' localized headers, while FillByte stays hidden but is still read from
                        ' the chosen row.
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {}
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList(0, 0) = "Start"
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList(0, 1) = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_STARTADDRESS", Nothing)
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList(1, 0) = "End"
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList(1, 1) = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ENDADDRESS", Nothing)
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList(2, 0) = "Source"
                        FormListaIndirizziSrecord.My_ColumnNamesToShowInTheVariableList(2, 1) = DeviceGridHelpers.DeviceGridUtilities.GetLocalizedMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE", Nothing)


                        ' The table must be filled and configured before the values are loaded
                        ' into the form.
                        FormListaIndirizziSrecord.CaricaValori()
                        ' IsStartupComplete is forced to True only while the modal dialog is open
                        ' and is restored to its earlier value afterwards.
                        Dim Is_Flag_Edit_Motore_Temp As Boolean = AppSession.DeviceSetupModule.IsStartupComplete
                        AppSession.DeviceSetupModule.IsStartupComplete = True

                        FormListaIndirizziSrecord.ShowDialog(My.Forms.frmMDI)

                        AppSession.DeviceSetupModule.IsStartupComplete = Is_Flag_Edit_Motore_Temp

                        ' No selected record counts as a cancel, which stops the caller from
                        ' showing its error message.
                        If FormListaIndirizziSrecord.My_Record Is Nothing Then
                            UserCancelled = True
                            Result = False
                            FormListaIndirizziSrecord.Dispose()
                        Else
                            ConversionError = False
                            ' Each value is parsed back from the text stored in the list. For
                            ' example, "0x8000" becomes 32768.
                            ImageStartAddress = CULng(ValTollerante_BinEsaDecSeparatori(CType(FormListaIndirizziSrecord.My_Record(0).Item("Start"), String), ConversionError))
                            ConversionError = False
                            ImageEndAddress = CULng(ValTollerante_BinEsaDecSeparatori(CType(FormListaIndirizziSrecord.My_Record(0).Item("End"), String), ConversionError))
                            ConversionError = False
                            ImageFill = CByte(ValTollerante_BinEsaDecSeparatori(CType(FormListaIndirizziSrecord.My_Record(0).Item("FillByte"), String), ConversionError))
                            Result = True
                            FormListaIndirizziSrecord.Dispose()
                        End If
                    End If

                End If

            End If

        End If

        ' The dataset is disposed on every path that returns normally, whether or not a range was
        ' chosen.
        DataSetGenerale.Dispose()

        Return Result

    End Function


    ''' <summary>
    ''' Both calibration grids share this handler, and each saves its own sort order under
    ''' WorkingFolder.
    ''' </summary>
    Private Sub GeneralCalibrationList_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles GeneralCalibrationList.Sorted, SetupCalibrationList.Sorted
        Dim CalibrationDGV As DataGridView

        CalibrationDGV = CType(sender, DataGridView)

        DeviceGridHelpers.DeviceGridUtilities.SaveGridSortOrder(WorkingFolder, CalibrationDGV)

    End Sub

    ''' <summary>
    ''' Saves the binary list's sort order the same way as the calibration grids.
    ''' </summary>
    Private Sub OnBinListPersistRequested(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaBin.Sorted
        DeviceGridHelpers.DeviceGridUtilities.SaveGridSortOrder(WorkingFolder, ListaBin)
    End Sub

    Private Sub OnGridBeforeExpand(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridBeforeExpandEventArgs) Handles TreeDirectoryControl.BeforeExpand
        UiHelpers.AppUtilities.OnGridBeforeExpand(sender, e)
    End Sub

    ''' <summary>
    ''' The active row's tag holds the directory path that the panel switches to.
    ''' </summary>
    Private Sub OnGridCellActivated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles TreeDirectoryControl.CellActivated
        CambioDirectoryTramiteTreeDirectory(UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl))
    End Sub

    ''' <summary>
    ''' Enabled works as a guard: the tree is disabled while the switch runs, so any call arriving
    ''' while it is False does nothing.
    ''' </summary>
    Private Sub CambioDirectoryTramiteTreeDirectory(ByVal CurrentPath As String)

        If TreeDirectoryControl.Enabled = True Then
            TreeDirectoryControl.Enabled = False

            'Codice da eseguire capita se si fa Change Directory andando sul tree e non sulla text box
            indirizzo.Text = CurrentPath

            ' The text box is set to the tree's path first, so validation sees a match, colours it
            ' white and moves the watcher.
            Validazione_indirizzo()

            ' Calibration lists and transfer controls are refreshed for the new folder before the
            ' tree is redrawn and enabled again.
            RefreshCalibrationLists(CurrentPath)

            RefreshTransferControls(False)


            UiHelpers.AppUtilities.RefreshGrid(TreeDirectoryControl)

            TreeDirectoryControl.Enabled = True
            ' A failure to take focus is only logged, so the directory switch still counts as
            ' complete.
            Try
                TreeDirectoryControl.Focus()
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Enter switches folders only when the typed path exists and can be selected in the tree.
    ''' Validation runs in every case, turning the box red if it still differs from the tree.
    ''' </summary>
    Private Sub OnAddressKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles indirizzo.KeyDown
        If indirizzo.Enabled = True Then
            If e.KeyCode = Keys.Enter Then
                'nuova funzione per il cambio automatico della cartella - nuova funzione per il cambio automatico della cartella

                If Directory.Exists(indirizzo.Text) Then
                    If UiHelpers.AppUtilities.SelectGridPath(TreeDirectoryControl, indirizzo.Text) = True Then
                        CambioDirectoryTramiteTreeDirectory(UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl))
                    End If
                End If
                'nuova funzione per il cambio automatico della cartella - nuova funzione per il cambio automatico della cartella
                Validazione_indirizzo()
            End If
        End If
    End Sub

    ''' <summary>
    ''' On leaving the box, any text that differs from the tree's active path, ignoring case, is
    ''' replaced by that path and validated again.
    ''' </summary>
    Private Sub SyncAddressFromTree(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.LostFocus

        If indirizzo.Enabled = True Then
            'all'uscita forzo il dir corrente... se necessario ovviamente.
            If indirizzo.Text.ToUpper <> UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl).ToUpper Then
                indirizzo.Text = UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl)
                Validazione_indirizzo()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs validation after the control's Validated event, as long as the box is enabled.
    ''' </summary>
    Private Sub OnAddressTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.Validated
        If indirizzo.Enabled = True Then
            Validazione_indirizzo()
        End If
    End Sub


    ''' <summary>
    ''' Returns True when the text matches the tree's active path, ignoring case. The box then turns
    ''' white and the watcher follows that folder; otherwise the box turns red.
    ''' </summary>
    Public Function Validazione_indirizzo() As Boolean

        If indirizzo.Text.ToUpper = UiHelpers.AppUtilities.FindActiveRowTag(TreeDirectoryControl).ToUpper Then
            indirizzo.BackColor = Color.White

            ' The watcher path is changed inside a FileSystemWatcherDisabling scope, which is
            ' disposed on leaving the block. Any exception from setting Path, such as for a folder
            ' that does not exist, is swallowed.
            Using New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                Try
                    My.Forms.frmMDI.MyFileSystemWatcher.Path = indirizzo.Text.ToUpper
                Catch
                End Try
            End Using

            Return True
        Else
            indirizzo.BackColor = Color.Red
            Return False
        End If

    End Function

    ''' <summary>
    ''' Only strip items with a non-empty tooltip start a device scan.
    ''' </summary>
    Private Sub OnToolStripItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles info.ItemClicked
        If e.ClickedItem.ToolTipText <> "" Then
            EcuInterfaceControl.MainFormHelper.PromptDeviceScan(e.ClickedItem)
        End If
    End Sub

    ''' <summary>
    ''' ShowIconValue 0 removes the image, and any other value shows the key icon. The image is
    ''' assigned only when its state actually changes.
    ''' </summary>
    Private Sub SetKeyIcon(ByVal button As Button, ByVal ShowIconValue As Integer)
        If ShowIconValue = 0 Then
            If Not button.Image Is Nothing Then
                button.Image = Nothing
            End If
        Else
            If button.Image Is Nothing Then
                button.Image = My.Resources.key_icon
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same icon toggle as SetKeyIcon, for DotNetBar ButtonX controls.
    ''' </summary>
    Private Sub SetButtonXKeyIcon(ByVal button As ButtonX, ByVal ShowIconValue As Integer)
        If ShowIconValue = 0 Then
            If Not button.Image Is Nothing Then
                button.Image = Nothing
            End If
        Else
            If button.Image Is Nothing Then
                button.Image = My.Resources.key_icon
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets key icons on the firmware, general and setup send/save pairs and computes whether an
    ''' update is required. Icons appear only when encryption is on, a key exists, no grid selection
    ''' is done and CrpOutputEnabled is 0. The required flag can still become True without icons
    ''' while encryption is on and a key exists, but it is False otherwise.
    ''' </summary>
    Private Sub UpdateButtonStates()
        Dim ButtonEnalbeValue As Boolean = False

        If AppSession.DeviceSetupModule.EncryptionFlag = 1 And EcuInterfaceControl.MainFormHelper.HasAnyKey = True Then
            If DeviceTools.DeviceGridSelection.IsSelectionDone = False And AppSession.DeviceSetupModule.CrpOutputEnabled = 0 Then
                '1
                SetButtonXKeyIcon(Me.TrasmettiFirmware, 1)
                SetButtonXKeyIcon(Me.SalvaBinNk, 1)
                If TrasmettiFirmware.Visible = True And SalvaBinNk.Visible = True Then
                    ButtonEnalbeValue = True
                End If
                '2
                If Me.SaveGeneralCalibrationNK.Visible = True And Me.SaveGeneralCalibrationNK.Enabled = True Then
                    SetButtonXKeyIcon(Me.SendGeneralCalibration, 1)
                    SetButtonXKeyIcon(Me.SaveGeneralCalibrationNK, 1)
                    If Me.SendGeneralCalibration.Visible = True Then
                        ButtonEnalbeValue = True
                    End If
                Else
                    SetButtonXKeyIcon(Me.SendGeneralCalibration, 0)
                    SetButtonXKeyIcon(Me.SaveGeneralCalibrationNK, 0)
                End If
                '3
                If Me.SendSetupCalibration.Visible = True And Me.SaveSetupCalibrationNK.Enabled = True Then
                    SetButtonXKeyIcon(Me.SendSetupCalibration, 1)
                    SetButtonXKeyIcon(Me.SaveSetupCalibrationNK, 1)

                    If SaveSetupCalibrationNK.Visible = True Then
                        ButtonEnalbeValue = True
                    End If
                Else
                    SetButtonXKeyIcon(Me.SendSetupCalibration, 0)
                    SetButtonXKeyIcon(Me.SaveSetupCalibrationNK, 0)


                End If
            Else
                ' Encryption is active but icons are not wanted, so all are cleared. The same
                ' visibility checks still decide the update flag.
                SetButtonXKeyIcon(Me.TrasmettiFirmware, 0)
                SetButtonXKeyIcon(Me.SalvaBinNk, 0)
                SetButtonXKeyIcon(Me.SendGeneralCalibration, 0)
                SetButtonXKeyIcon(Me.SaveGeneralCalibrationNK, 0)
                SetButtonXKeyIcon(Me.SendSetupCalibration, 0)
                SetButtonXKeyIcon(Me.SaveSetupCalibrationNK, 0)
                If TrasmettiFirmware.Visible = True And SalvaBinNk.Visible = True Then
                    ButtonEnalbeValue = True
                End If

                If Me.SaveGeneralCalibrationNK.Visible = True And Me.SaveGeneralCalibrationNK.Enabled = True Then
                    If Me.SendGeneralCalibration.Visible = True Then
                        ButtonEnalbeValue = True
                    End If
                End If

                If Me.SendSetupCalibration.Visible = True And Me.SaveSetupCalibrationNK.Enabled = True Then
                    If SaveSetupCalibrationNK.Visible = True Then
                        ButtonEnalbeValue = True
                    End If
                End If
            End If
        Else
            ' No encryption or no key: all icons are cleared and the update flag stays False.
            SetButtonXKeyIcon(Me.TrasmettiFirmware, 0)
            SetButtonXKeyIcon(Me.SalvaBinNk, 0)
            SetButtonXKeyIcon(Me.SendGeneralCalibration, 0)
            SetButtonXKeyIcon(Me.SaveGeneralCalibrationNK, 0)
            SetButtonXKeyIcon(Me.SendSetupCalibration, 0)
            SetButtonXKeyIcon(Me.SaveSetupCalibrationNK, 0)

        End If

        ' The computed value is published to DeviceGridSelection for use elsewhere.
        DeviceTools.DeviceGridSelection.IsUpdateRequired = ButtonEnalbeValue
    End Sub

    ''' <summary>
    ''' Recomputes button states only while the refresh timer is running.
    ''' </summary>
    Private Sub OnTargetEnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If GetRefreshTimer().Enabled = True Then
            UpdateButtonStates()
        End If
    End Sub

End Class
End Namespace
