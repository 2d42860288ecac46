' Windows Forms page that builds package files from files on disk for a chosen device. Picking a
' device row without children loads that device's data set, which decides which file extensions
' the middle file list shows. Picking a file fills InfoFile with the file itself or with the files
' extracted from a package. AddToList hands those files to LoadToList, which adds well-formed HDR
' or CPT files as they are and converts other files through Salva_NK into a temporary file before
' adding a ListaCrp row. The first file added fixes PackageBuilder.CRP_PURE_BINARY_TYPE to 1 (HDR)
' or 2 (CPT), and clearing the list resets it to 0. SalvaCRP writes the ListaCrp rows, in grid
' order, into one package, and Load2 builds the grid columns through Init_Form, which every
' handler then indexes by position.
Imports GallaNor
Imports IxneLor
Imports ECTDbListClassLibrary
Imports AppSession
Imports MenuData
Imports UiHelpers
Imports DeviceGridHelpers
Imports PackageArchive
Imports Constants
Imports DeviceTools
Imports EctClientSupport
Imports CalibrationUtilities
Imports MainMenuMessaging
Imports AppStartup
Imports EcuInterfaceControl

Namespace ZenteVex
Public Class FrmCRPManager

    ''' <summary>
    ''' Fills the folder tree with drive rows, gives all four grids the same row height from
    ''' DeviceSetupModule.RowHeight, and takes the text and tooltip of the four list buttons from
    ''' localized menu items keyed by this form's name. The grid columns are not created here but in
    ''' Init_Form, so the grids have no columns until Load2 runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        AppUtilities.AddDriveRows(TreeDirectoryControl)

        ListaDevice.RowTemplate.Height = DeviceSetupModule.RowHeight
        ListaBin.RowTemplate.Height = DeviceSetupModule.RowHeight
        InfoFile.RowTemplate.Height = DeviceSetupModule.RowHeight
        ListaCrp.RowTemplate.Height = DeviceSetupModule.RowHeight

        DeleteSingleFile.Text = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDDELETEFILE", Nothing)
        DeleteSingleFile.ToolTipText = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDDELETEFILE", Nothing)
        DeleteAllFiles.Text = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDDELETEALLFILES", Nothing)
        DeleteAllFiles.ToolTipText = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDDELETEALLFILES", Nothing)
        MoveUp.Text = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDMOVEUP", Nothing)
        MoveUp.ToolTipText = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDMOVEUP", Nothing)
        MoveDown.Text = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDMOVEDOWN", Nothing)
        MoveDown.ToolTipText = DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "CMDMOVEDOWN", Nothing)
    End Sub

    ''' <summary>
    ''' Page key set by Load2 from the menu id. Every setting this page saves or reads (Directory,
    ''' DirectoryH, ListaBinSelectedName, ListaBin, the ListaBin sort order and the Device entries)
    ''' is stored under it, so it has to be set before Init_Form reads them.
    ''' </summary>
    Private MyMenuCode As String
    Private _boolModal As Boolean

    ''' <summary>
    ''' Simple link to load HDR/CRP file
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub AddToList_click(e As Object, m As EventArgs) Handles AddToList.Click
        ' Cancel here stops the handler before any file is read or added.
        If MainFormHelper.AskResumeCommunication(False) = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' With no current row in the file list there is nothing to add.
        If ListaBin.CurrentRow Is Nothing Then
            Exit Sub
        End If

        Dim j As Integer = ListaBin.CurrentRow.Index
        If j >= 0 Then
            ' The switch uses the upper-case extension of the column 1 file name with a dot put
            ' back in front, so "pack.hdp" is handled as ".HDP".
            Select Case "." & UCase(LandaVik.FileModule.GetFileExtWithoutDot(CStr(ListaBin.Rows(j).Cells(1).Value)))
                Case ".HDP"
                    'get decoded files alternative flow
                    Dim ArrayofFileFullPath(0 To 0) As String
                    Dim ArrayofDescrizione(0 To 0) As String
                    ' If extraction fails, message 198 is shown and nothing is added to ListaCrp.
                    If Not PackageBuilder.ExtractPackage(My.Forms.frmMDI, AppUtilities.FindActiveRowTag(TreeDirectoryControl) + "\" + ListaBin.Rows(j).Cells(1).Value.ToString(), ArrayofFileFullPath, ArrayofDescrizione, LandaVik.FileModule.GetTemporaryDirectory()) Then
                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 198, Nothing)
                        Exit Sub
                    End If
                    For i As Integer = 0 To UBound(ArrayofDescrizione)
                        ' Each ArrayofDescrizione entry is the file passed to LoadToList, and the
                        ' ArrayofFileFullPath entry at the same index becomes its title in
                        ' ListaCrp column 2.
                        Dim myFullPath As String = ArrayofDescrizione(i)
                        LoadToList(myFullPath, ArrayofFileFullPath(i))
                    Next
                    'end of alternative flow
                Case ".CRP"
                    'get decoded files alternative flow
                    Dim ArrayofFileFullPath(0 To 0) As String
                    Dim ArrayofDescrizione(0 To 0) As String
                    If Not PackageBuilder.ExtractPackage(My.Forms.frmMDI, AppUtilities.FindActiveRowTag(TreeDirectoryControl) + "\" + ListaBin.Rows(j).Cells(1).Value.ToString(), ArrayofFileFullPath, ArrayofDescrizione, LandaVik.FileModule.GetTemporaryDirectory()) Then
                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 198, Nothing)
                        Exit Sub
                    End If
                    For i As Integer = 0 To UBound(ArrayofDescrizione)
                        ' Same pairing as the HDP branch, except that the title passed to
                        ' LoadToList can be blanked just below.
                        Dim myFullPath As String = ArrayofFileFullPath(i)

                        ' With IncludeDeviceNameInCrp = 0 the title is empty, so GetRowOfInfoCRP
                        ' matches and SalvaCRP writes these rows with an empty column 2.
                        If DeviceSetupModule.IncludeDeviceNameInCrp = 0 Then
                            myFullPath = "" 'accodiamo il file senza conoscerne l'originalPath......lo scenario era la riprogrammazione di un apparato dove non importa l'origianl path( si scrivera a 0)
                        End If
                        LoadToList(ArrayofDescrizione(i), myFullPath)
                    Next
                    'end of alternative flow
                Case ".CPT", ".HDR"
                    'get header file
                    Dim myFullFilePath As String = AppUtilities.FindActiveRowTag(TreeDirectoryControl) + "\" + ListaBin.Rows(j).Cells(1).Value.ToString()
                    ' A header file is added only if it is well formed; otherwise message 198 is
                    ' shown and the handler stops before CheckEnableDisableCRP2.
                    If Not DeviceHelpers.ProgrammingContext.HDR_Or_CPT_IsWellFormed(myFullFilePath) Then
                        AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 198, Nothing)
                        Exit Sub
                    End If
                    LoadToList(myFullFilePath, "")
                Case Else
                    ' Any other extension is a file that must be converted for a device, so it
                    ' needs a device without children.
                    Dim myFullFilePath As String = AppUtilities.FindActiveRowTag(TreeDirectoryControl) + "\" + ListaBin.Rows(j).Cells(1).Value.ToString()

                    ' OnlyParentSelected is True only when the last loaded device had a
                    ' ChildrenCount of zero or less; with a parent selected, this branch adds
                    ' nothing.
                    If OnlyParentSelected Then
                        ' DeviceIndexColumn holds the row index into the Devices table, which can
                        ' differ from the grid row index after rows were hidden or removed in
                        ' Init_Form.
                        Dim idSEL As Integer = CInt(Me.ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value)
                        Dim myNewDeviceName As String = Trim(CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(idSEL)("DeviceName")))
                        Dim myComletePathDevice As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, Me.ListaDevice.SelectedRows(0).Index)
                        ' The key built from the device file path becomes the ListaCrp title, and
                        ' LoadToList also uses it as the name of the temporary working folder.
                        Dim myDeviceKeyIdentifier As String = DeviceSetupModule.DevicesXml.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(myComletePathDevice)


                        ' DevIDVAR is looked up by FindIDCode, the code read from the device data
                        ' by LoadInfoFilesHexMap.
                        If DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(FindIDCode).ElfOriented Then

                            If idSEL >= 0 Then

                                Dim myNewCOLExtElfFromIndex As String = "." & Trim(CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(idSEL)("ELFName")))

                                ' The ELF suffix is appended once: a key "DEV" with ELFName "E1"
                                ' becomes "DEV.E1", while a key already ending in ".E1" is left as
                                ' it is.
                                If Not myDeviceKeyIdentifier.EndsWith(myNewCOLExtElfFromIndex) Then
                                    myDeviceKeyIdentifier = myDeviceKeyIdentifier & myNewCOLExtElfFromIndex
                                End If
                            End If
                        End If
                        LoadToList(myFullFilePath, myDeviceKeyIdentifier)
                    End If

            End Select

            ' Runs for every extension branch that did not exit early, so the save and delete
            ' buttons follow the new ListaCrp row count.
            CheckEnableDisableCRP2()

        End If

    End Sub
    ''' <summary>
    ''' Entry point for the page: the menu id is turned into the page key, Init_Form builds columns
    ''' and loads devices and files, and only then is the F5 hint shown and the device grid focused.
    ''' </summary>
    Public Sub Load2(id_menu As String)
        MyMenuCode = AppUtilities.ConvertMenuNameToPage(id_menu)
        Init_Form()
        InfoLabel.Text = DeviceGridUtilities.GetLocalizedMenuItem("ToolTip", "F5", Nothing)

        Try
            ' Focusing can fail while the form is not yet shown; the error is only logged.
            ListaDevice.Select()
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)

        End Try
        ' Starting the timer begins the periodic F5 check in timer_tick.
        MyTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Print list to file
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub SalvaCRP_click(e As Object, m As EventArgs) Handles SalvaCRP.Click
        ' SalvaFile fills myHDR with the path the user chose; it starts empty.
        Dim myHDR As String = ""
        If ListaCrp.Rows.Count >= 1 Then
            ' Both arrays follow grid order, so row i of ListaCrp becomes entry i of the package
            ' and the MoveUp and MoveDown buttons decide that order.
            Dim lang(0 To ListaCrp.Rows.Count - 1) As String
            Dim myHEX(0 To ListaCrp.Rows.Count - 1) As String
            For i As Integer = 0 To ListaCrp.Rows.Count - 1
                ' myHEX takes the title from column 2 and lang takes the hidden full path from
                ' column 0.
                myHEX(i) = CStr(ListaCrp.Rows(i).Cells(2).Value)
                lang(i) = CStr(ListaCrp.Rows(i).Cells(0).Value)
            Next

            Dim myStartDirectory As String = AppUtilities.FindActiveRowTag(TreeDirectoryControl)
            Dim myComplementary_extenstion As String
            ' Type 2 (set by a first CPT file) saves with the CRP extension; any other value saves
            ' with HDP.
            Select Case PackageBuilder.CRP_PURE_BINARY_TYPE
                Case 2
                    myComplementary_extenstion = "CRP"
                Case Else
                    myComplementary_extenstion = "HDP"
            End Select
            If DialogModule.SalvaFile(My.Forms.frmMDI, myHDR, MenuItems.GetOpenFileMenuItem("SAVE_LISTTOFILECRP_TITLE", "STANDARD_SAVE"), "", myComplementary_extenstion, "", myStartDirectory, False) Then
                ' Overwriting an existing file needs a Yes; the dialog defaults to its second
                ' button, and any answer other than Yes leaves the file untouched.
                If System.IO.File.Exists(myHDR) Then
                    Dim MittArr(0 To 0) As String
                    MittArr(0) = myHDR
                    If AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, MittArr) <> MsgBoxResult.Yes Then
                        Exit Sub
                    End If

                End If

                ' After the package is written the folder listing is reloaded so the new file
                ' shows in ListaBin, then message 220 is shown with its path.
                PackageBuilder.BuildPackage(myHEX, lang, myHDR)
                LoadSelectedFilesBin(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
                Dim MittArrTmp(0 To 0) As String
                MittArrTmp(0) = myHDR
                AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 220, MittArrTmp)

            End If
        End If
    End Sub

    'cmd TAB--->AddToList
    ''' <summary>
    ''' key focus
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub Directory_KeyDown(e As Object, m As KeyEventArgs) Handles InfoFile.KeyDown
        ' Enter is swallowed so it does not act on the grid; Tab moves on to AddToList, part of
        ' the chain InfoFile, AddToList, ListaCrp, SalvaCRP, DeleteAllFiles.
        If m.KeyCode = Keys.Enter Then
            m.Handled = True
            Exit Sub
        End If
        If m.KeyCode = Keys.Tab Then
            m.Handled = True
            AddToList.Select()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Check funzionale per la gestione del pannello destro:
    ''' se c'è almeno una riga il pannello destro sarà abilitato
    ''' mentre potrà essere disabilitato o meno sel salvataggio.
    ''' Andrà resettato il puntatore per indicare il corretto totale del file crp.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub aggiornaincremento(e As Object, m As DataGridViewRowsAddedEventArgs) Handles InfoFile.RowsAdded
        ' Through CheckEnableDisableCRP2 this ends in UpdateCrpListButtons, which enables
        ' AddToList only while InfoFile has rows.
        CheckEnableDisableCRP2()
    End Sub

    ''' <summary>
    ''' Check funzionale per la gestione del pannello destro:
    ''' se non ci sono righe il pannello destro sarà disabilitato.
    ''' Andrà resettato il puntatore per indicare il corretto totale del file crp.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub aggiornadecremento(e As Object, m As DataGridViewRowsRemovedEventArgs) Handles InfoFile.RowsRemoved
        ' Same refresh as on add, so clearing InfoFile in LoadListBin disables AddToList.
        CheckEnableDisableCRP2()
    End Sub

    ''' <summary>
    ''' Fills InfoFile from the current ListaBin row. A package (HDP or CRP) that extracts shows one
    ''' row per extracted file. Any other file, or a package that fails to extract, shows one row
    ''' for the file itself and can show the target calibration chooser.
    ''' </summary>
    Private Sub LoadListBin()
        ' Static flag kept across calls: a call made while a fill is already running returns at
        ' once. The Try below catches without rethrowing, so the flag is always cleared at the
        ' end.
        Static isLoadListBinModeAlreadyRunning As Boolean

        If isLoadListBinModeAlreadyRunning Then
            Exit Sub
        End If
        isLoadListBinModeAlreadyRunning = True

        ' Cleared before anything else so old rows never stay when the current row is gone or the
        ' fill fails.
        InfoFile.Rows.Clear()
        Try
            If ListaBin.Rows.Count > 0 AndAlso ListaBin.CurrentRow IsNot Nothing Then
                Dim j As Integer = ListaBin.CurrentRow.Index
                If j >= 0 Then
                    Dim loadedByDeviceRule As Boolean = False

                    Select Case "." & UCase(LandaVik.FileModule.GetFileExtWithoutDot(CStr(ListaBin.Rows(j).Cells(1).Value)))
                        Case ".HDP"
                            'new code for get decode alternative
                            Dim ArrayofCodedFileFullPath(0 To 0) As String
                            Dim ArrayofDecodedCorrispondentFullPath(0 To 0) As String
                            ' Only a successful extraction sets loadedByDeviceRule; on failure the
                            ' package is shown below as a single plain file.
                            If PackageBuilder.ExtractPackage(My.Forms.frmMDI, AppUtilities.FindActiveRowTag(TreeDirectoryControl) + "\" + CStr(ListaBin.Rows(j).Cells(1).Value), ArrayofCodedFileFullPath, ArrayofDecodedCorrispondentFullPath, LandaVik.FileModule.GetTemporaryDirectory()) Then
                                loadedByDeviceRule = True
                                ' Rows.Add with a count adds that many empty rows at once;
                                ' InfoFile was just cleared, so they are indexes 0 to count - 1
                                ' and are filled by index.
                                InfoFile.Rows.Add(ArrayofDecodedCorrispondentFullPath.Length)

                                For i As Integer = 0 To UBound(ArrayofDecodedCorrispondentFullPath)

                                    Dim myfilename As String = LandaVik.FileModule.GetFileAndExt(ArrayofDecodedCorrispondentFullPath(i)).ToUpper()
                                    InfoFile.Rows(i).Cells(0).Value = myfilename
                                    ' Column 1 holds the third-argument path and column 2 the
                                    ' fourth-argument path in upper case; column 0 shows only its
                                    ' file name.
                                    InfoFile.Rows(i).Cells(1).Value = ArrayofCodedFileFullPath(i)
                                    InfoFile.Rows(i).Cells(2).Value = ArrayofDecodedCorrispondentFullPath(i).ToUpper
                                Next

                            End If
                            'end of altartive rule

                        Case ".CRP"
                            'we can extract hdr file from here

                            'new code for get decode alternative
                            Dim ArrayofCodedFileFullPath(0 To 0) As String
                            Dim ArrayofDecodedCorrispondentFullPath(0 To 0) As String
                            If PackageBuilder.ExtractPackage(My.Forms.frmMDI, AppUtilities.FindActiveRowTag(TreeDirectoryControl) + "\" + CStr(ListaBin.Rows(j).Cells(1).Value), ArrayofCodedFileFullPath, ArrayofDecodedCorrispondentFullPath, LandaVik.FileModule.GetTemporaryDirectory()) Then
                                loadedByDeviceRule = True
                                InfoFile.Rows.Add(ArrayofDecodedCorrispondentFullPath.Length)

                                For i As Integer = 0 To UBound(ArrayofDecodedCorrispondentFullPath)

                                    Dim myfilename As String = LandaVik.FileModule.GetFileAndExt(ArrayofDecodedCorrispondentFullPath(i)).ToUpper()
                                    InfoFile.Rows(i).Cells(0).Value = myfilename
                                    InfoFile.Rows(i).Cells(1).Value = ArrayofCodedFileFullPath(i)
                                    InfoFile.Rows(i).Cells(2).Value = ArrayofDecodedCorrispondentFullPath(i).ToUpper
                                Next

                            End If
                            'end of altartive rule

                    End Select

                    ' One row for the file itself, for non-package files and for packages whose
                    ' extraction failed.
                    If Not loadedByDeviceRule Then
                        InfoFile.Rows.Add(1)
                        ' modify for avoid the split of the File name for extracted file


                        InfoFile.Rows(0).Cells(0).Value = ListaBin.Rows(j).Cells(1).Value
                        ' Column 2 holds the full path built from the active tree folder and the
                        ' file name.
                        InfoFile.Rows(0).Cells(2).Value = System.IO.Path.Combine(AppUtilities.FindActiveRowTag(TreeDirectoryControl), CStr(ListaBin.Rows(j).Cells(1).Value))


                        ' SelectedRows(0) is read here; with no selected device row the error is
                        ' caught below and logged, leaving InfoFile with the row added above.
                        Dim idSEL As Integer = CInt(Me.ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value) 'estrazione indice dall'indice della grid rispetto agli indici originali,  
                        Dim myNewDeviceName As String = Trim(CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(idSEL)("DeviceName")))

                        If DeviceSetupModule.ServerNodes(0).ECTCommObj.DevIDVAR(FindIDCode).ElfOriented Then
                            ' For an ElfOriented device the name gains the ELF name, for example
                            ' "DEV" and "E1" give "DEV.E1".
                            myNewDeviceName = myNewDeviceName & "." & Trim(CStr(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(idSEL)("ELFName")))
                        End If

                        Dim myExtension As String = "." & UCase(LandaVik.FileModule.GetFileExtWithoutDot(CStr(ListaBin.Rows(j).Cells(1).Value)))

                        ' The device name column is filled only for files that will be converted;
                        ' header and package files leave it empty.
                        Select Case myExtension
                            Case ".CRP", ".HDR", ".CPT", ".HDP"
                                ' lasciamo la colonna nascosta o vuota per i file .HDR o .CRP, perceh&è in questi casi non serve
                            Case Else
                                InfoFile.Rows(0).Cells(1).Value = myNewDeviceName
                        End Select

                        ' The target calibration row starts hidden and is shown below only when
                        ' the extension matches more than one MemoryMap row.
                        Layout_InfoFile_TargetCalibration.RowStyles(1).Height = 0

                        If device_folder_data IsNot Nothing AndAlso device_folder_data.Tables.Count > 0 Then
                            ' Selects MemoryMap rows whose ID equals the file extension in upper
                            ' case without the dot.
                            Dim myrigaProduzioneSelezionata() As System.Data.DataRow = device_folder_data.Tables("MemoryMap").Select("ID = '" & UCase(LandaVik.FileModule.GetFileExtWithoutDot(CStr(ListaBin.Rows(j).Cells(1).Value))) & "'")
                            'verificare se c'è solo un id nel caso in una riga o raddoppiare.

                            If myrigaProduzioneSelezionata.Length > 0 Then
                                TargetCalibrations.Items.Clear()
                                For tidx As Integer = 0 To myrigaProduzioneSelezionata.Length - 1
                                    ' Str puts a leading space before a positive number, so two
                                    ' matches for extension "XYZ" give the items "XYZ 1" and "XYZ
                                    ' 2".
                                    TargetCalibrations.Items.Add(UCase(LandaVik.FileModule.GetFileExtWithoutDot(CStr(ListaBin.Rows(j).Cells(1).Value))) & Str(tidx + 1))
                                Next
                                TargetCalibrations.SelectedIndex = 0
                            End If

                            ' With exactly one match the combo still holds one selected item but
                            ' its row stays at height 0; LoadToList then uses index 0.
                            If myrigaProduzioneSelezionata.Length > 1 Then
                                Layout_InfoFile_TargetCalibration.RowStyles(1).Height = 25
                            End If
                        End If

                    End If

                    ' Runs for the package and plain-file paths alike, then refreshes the buttons
                    ' through CheckEnableDisableCRP2.
                    InfoFile.Refresh()

                    CheckEnableDisableCRP2()
                End If
            End If
        Catch ex As Exception
            ' Any error in the fill is only logged, and the guard flag is cleared after the Try.
            CommonModuleAC.SuperDebugPrint(ex.Message)

        End Try

        isLoadListBinModeAlreadyRunning = False
    End Sub

    ''' <summary>
    ''' Adds one file to ListaCrp, either directly (a well-formed HDR or CPT file) or after
    ''' converting it for the selected device through Salva_NK. Rows are keyed by title plus file
    ''' name through GetRowOfInfoCRP, so adding the same file for the same title replaces the row
    ''' instead of adding a second one.
    ''' </summary>
    Private Sub LoadToList(myFullPath As String, alternativeOriginalTitle As String)
        Dim _okCodified As Boolean

        Dim estensione = "." & UCase(LandaVik.FileModule.GetFileExtWithoutDot(myFullPath))
        ' Stays False for any other extension and for a header file that is not well formed, so
        ' those go through the conversion path below.
        Dim isHdrFILEPrinted As Boolean = False
        Select Case estensione
            Case ".HDR"
                If DeviceHelpers.ProgrammingContext.HDR_Or_CPT_IsWellFormed(myFullPath) Then
                    isHdrFILEPrinted = True
                    ' The first header file fixes the list to type 1; a later CPT file then falls
                    ' into its Case Else and shows message 170.
                    If PackageBuilder.CRP_PURE_BINARY_TYPE = 0 Then
                        PackageBuilder.CRP_PURE_BINARY_TYPE = 1
                    End If
                    Select Case PackageBuilder.CRP_PURE_BINARY_TYPE
                        Case 1
                            ' A matching row is overwritten in place and keeps its position;
                            ' otherwise Rows.Add(1) returns the index of the new last row.
                            Dim numRow = GetRowOfInfoCRP(alternativeOriginalTitle, myFullPath)
                            If numRow < 0 Then

                                numRow = ListaCrp.Rows.Add(1)

                                ' With ShowMessageAfterAdding = 1 the user is told whether the
                                ' file was added or replaced.
                                If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                    DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(myFullPath)}))

                                End If
                            Else
                                If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                    DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(myFullPath)}))

                                End If
                            End If
                            ' Column layout set in Init_Form: 2 title, 0 full path, 1 file name, 3
                            ' MD5 of the file.
                            ListaCrp.Rows(numRow).Cells(2).Value = alternativeOriginalTitle
                            ListaCrp.Rows(numRow).Cells(0).Value = myFullPath
                            ListaCrp.Rows(numRow).Cells(1).Value = LandaVik.FileModule.GetFileAndExt(myFullPath)
                            ListaCrp.Rows(numRow).Cells(3).Value = AppUtilities.ComputeFileMd5(myFullPath)
                        Case Else
                            ' The list already holds files of the other type, so message 170 is
                            ' shown and nothing is added.
                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                    End Select

                End If
            ' Mirror of the HDR branch: a first CPT file fixes the list to type 2, and HDR files
            ' are then refused with message 170.
            Case ".CPT"
                If DeviceHelpers.ProgrammingContext.HDR_Or_CPT_IsWellFormed(myFullPath) Then
                    isHdrFILEPrinted = True
                    If PackageBuilder.CRP_PURE_BINARY_TYPE = 0 Then
                        PackageBuilder.CRP_PURE_BINARY_TYPE = 2
                    End If
                    Select Case PackageBuilder.CRP_PURE_BINARY_TYPE
                        Case 2
                            Dim numRow = GetRowOfInfoCRP(alternativeOriginalTitle, myFullPath)
                            If numRow < 0 Then
                                numRow = ListaCrp.Rows.Add(1)

                                If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                    DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(myFullPath)}))

                                End If
                            Else
                                If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                    DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(myFullPath)}))
                                End If
                            End If
                            ListaCrp.Rows(numRow).Cells(2).Value = alternativeOriginalTitle
                            ListaCrp.Rows(numRow).Cells(0).Value = myFullPath
                            ListaCrp.Rows(numRow).Cells(1).Value = LandaVik.FileModule.GetFileAndExt(myFullPath)
                            ListaCrp.Rows(numRow).Cells(3).Value = AppUtilities.ComputeFileMd5(myFullPath)
                        Case Else
                            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                    End Select
                End If
        End Select

        If Not isHdrFILEPrinted Then
            ' Conversion needs the device data set; with a parent or no device selected it is
            ' Nothing or empty and the method returns without touching ListaCrp.
            If device_folder_data Is Nothing OrElse device_folder_data.Tables.Count = 0 Then
                Exit Sub
            End If

            Dim newFullpath = ""

            ' Working folder per title, with doubled backslashes collapsed: a temporary folder
            ' "C:\Tmp\" and title "DEV" give "C:\Tmp\\DEV", then "C:\Tmp\DEV".
            If alternativeOriginalTitle <> "" Then
                newFullpath = Replace(LandaVik.FileModule.GetTemporaryDirectory() + "\" + alternativeOriginalTitle, "\\", "\")

            Else
                ' Files with an empty title share one default working folder under the temporary
                ' directory.
                newFullpath = Replace(LandaVik.FileModule.GetTemporaryDirectory() + "\" + "HDPCRPDefaultWorkingDirectory", "\\", "\")
            End If

            LandaVik.FileModule.SafeMakeDir(newFullpath)

            Dim isSwEcUpdate As Boolean = False
            Dim categorySel As LandaVik.LorneNex.SoftwareCategory = LandaVik.LorneNex.SoftwareCategory.NessunSoftware
            ' CheckCalibrationExtension is given the extension and the device data along with
            ' isSwEcUpdate and categorySel, whose values are read below.
            DeviceGridSelection.CheckCalibrationExtension(System.IO.Path.GetExtension(myFullPath), device_folder_data, isSwEcUpdate, categorySel)

            Dim specificFiletype As String = ""
            ' Only the BinaryData category passes an extension type on, for example ".bin" gives
            ' "BIN" after upper-casing and trimming the dots.
            If categorySel = LandaVik.LorneNex.SoftwareCategory.BinaryData Then
                specificFiletype = System.IO.Path.GetExtension(myFullPath).ToUpper().Trim(CChar("."))
            End If

            Dim curHybridData As HybridData = Nothing
            Dim binaryData() As Byte = {}
            ' A file that cannot be read leaves binaryData as an empty array; the error is not
            ' reported here.
            Try
                binaryData = System.IO.File.ReadAllBytes(myFullPath)

            Catch ex As Exception
            End Try

            ' And evaluates both sides, so the format check runs even when isSwEcUpdate is False.
            If isSwEcUpdate And ECTCalibrationMethods.CalibrationASCIIFormatOrXML(binaryData, System.IO.Path.GetExtension(myFullPath), specificFiletype) Then
                ' If the table-to-binary conversion fails, message 219 is shown and the file is
                ' not added.
                If Not ECTCalibrationMethods.ConvertiTabellaInBinarioBase0ContenutoInHybridData(binaryData, System.IO.Path.GetExtension(myFullPath), curHybridData) Then
                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 219, Nothing)
                    Exit Sub
                End If
            Else
                ' Every other case builds the HybridData straight from the file path.
                curHybridData = New HybridData(myFullPath)
            End If

            Dim selIdx = 0
            Try
                ' The target calibration combo is used only when it offers more than one choice;
                ' otherwise index 0 is passed.
                If TargetCalibrations.Items.Count > 1 AndAlso TargetCalibrations.SelectedIndex >= 0 Then
                    selIdx = TargetCalibrations.SelectedIndex
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)

            End Try

            Dim aName As String = ""
            Dim aExtWot As String = ""
            Dim aExt As String = ""
            ' The three parts returned here name the temporary file and are passed to Salva_NK.
            LandaVik.FileModule.Split_FileName_Into_Parts(myFullPath, aName, aExtWot, aExt)

            Dim _fileData() As Byte = {}
            ' The name built here ends in .xxx; the list is updated below only if _fileName then
            ' carries a .HDR or .CPT extension.
            Dim _fileName As String = newFullpath + "\" + aExtWot + "_" + aExt + ".xxx"
            Dim messaggioLog As New List(Of String)
            ' Only NO_ERROR continues; any other result adds nothing and shows no message from
            ' this method.
            If DeviceHelpers.ProgrammingContext.Salva_NK(My.Forms.frmMDI, 0, device_folder_data, _boolModal, Lastidurl, curHybridData, aName, aExtWot, aExt, "", _fileData, _fileName, _okCodified, messaggioLog, True, isSwEcUpdate, categorySel, selIdx, DeviceSetupModule.CrpOutputEnabled, False) = TalvaLor.Programming.MEMORYINTERFACEERRORS_enum.NO_ERROR Then
                Try
                    ' The converted bytes are written to _fileName; any error in writing or adding
                    ' is swallowed by the empty Catch below, so the file is silently not added.
                    System.IO.File.WriteAllBytes(_fileName, _fileData)

                    Select Case "." & UCase(LandaVik.FileModule.GetFileExtWithoutDot(_fileName))
                        Case ".HDR"
                            ' Same type rule as for directly added files: an unset type becomes 1
                            ' for HDR and 2 for CPT, and the other type is refused with message
                            ' 170.
                            If PackageBuilder.CRP_PURE_BINARY_TYPE = 0 Then
                                PackageBuilder.CRP_PURE_BINARY_TYPE = 1
                            End If
                            Select Case PackageBuilder.CRP_PURE_BINARY_TYPE
                                Case 1
                                    Dim numRow = GetRowOfInfoCRP(alternativeOriginalTitle, _fileName)
                                    If numRow < 0 Then
                                        numRow = ListaCrp.Rows.Add(1)
                                        If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                            DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(_fileName)}))

                                        End If
                                    Else
                                        If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                            DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(_fileName)}))
                                        End If
                                    End If
                                    ListaCrp.Rows(numRow).Cells(2).Value = alternativeOriginalTitle
                                    ListaCrp.Rows(numRow).Cells(0).Value = _fileName
                                    ListaCrp.Rows(numRow).Cells(1).Value = LandaVik.FileModule.GetFileAndExt(_fileName)
                                    ListaCrp.Rows(numRow).Cells(3).Value = AppUtilities.ComputeFileMd5(_fileName)
                                Case Else
                                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                            End Select

                        Case ".CPT"
                            If PackageBuilder.CRP_PURE_BINARY_TYPE = 0 Then
                                PackageBuilder.CRP_PURE_BINARY_TYPE = 2
                            End If
                            Select Case PackageBuilder.CRP_PURE_BINARY_TYPE
                                Case 2
                                    Dim numRow As Integer
                                    ' For converted CPT files the title is used for matching and
                                    ' stored only when IncludeDeviceNameInCrp = 1; otherwise rows
                                    ' are matched and stored with an empty title.
                                    If DeviceSetupModule.IncludeDeviceNameInCrp = 1 Then
                                        numRow = GetRowOfInfoCRP(alternativeOriginalTitle, _fileName)
                                    Else
                                        numRow = GetRowOfInfoCRP("", _fileName)
                                    End If
                                    If numRow < 0 Then
                                        numRow = ListaCrp.Rows.Add(1)
                                        If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                            DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(_fileName)}))

                                        End If
                                    Else
                                        If DeviceSetupModule.ShowMessageAfterAdding = 1 Then
                                            DeviceHelpers.ShowWarningAlert(Me, DeviceGridUtilities.GetLocalizedMenuItem(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(_fileName)}))
                                        End If
                                    End If
                                    If DeviceSetupModule.IncludeDeviceNameInCrp = 1 Then
                                        ListaCrp.Rows(numRow).Cells(2).Value = alternativeOriginalTitle
                                    Else
                                        ListaCrp.Rows(numRow).Cells(2).Value = ""
                                    End If
                                    ListaCrp.Rows(numRow).Cells(0).Value = _fileName
                                    ListaCrp.Rows(numRow).Cells(1).Value = LandaVik.FileModule.GetFileAndExt(_fileName)
                                    ListaCrp.Rows(numRow).Cells(3).Value = AppUtilities.ComputeFileMd5(_fileName)
                                Case Else
                                    AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                            End Select

                    End Select

                Catch ex As Exception

                End Try

            End If

        End If
        ' Reached after every path that does not exit early, so the grid and its scroll bar show
        ' the new or replaced row.
        ListaCrp.Refresh()
        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaCrp)

    End Sub
    ''' <summary>
    ''' Linear search of ListaCrp for a row whose title (column 2) and file name (column 1) both
    ''' match, ignoring case; returns its index or -1. Column 1 was filled with GetFileAndExt, so
    ''' both sides use the same function. And evaluates both comparisons on every row.
    ''' </summary>
    Private Function GetRowOfInfoCRP(alternativeOriginalTitle As String, myFullPath As String) As Integer
        Dim numRow As Integer = -1
        For Each row As DataGridViewRow In ListaCrp.Rows
            If Convert.ToString(row.Cells(2).Value).ToUpper = alternativeOriginalTitle.ToUpper And Convert.ToString(row.Cells(1).Value).ToUpper = LandaVik.FileModule.GetFileAndExt(myFullPath).ToUpper Then
                numRow = row.Index
                Exit For
            End If
        Next
        Return numRow
    End Function

    ''' <summary>
    ''' State of the currently selected device without children: Lastidurl holds its file path,
    ''' device_folder_data its data set and FindIDCode the code read from it. LoadInfoFilesHexMap
    ''' sets them, Selezione_IndRig clears them for parents or no selection, and AddToList,
    ''' LoadListBin, LoadToList and LoadSelectedFilesBin read them.
    ''' </summary>
    Dim Lastidurl As String
    Dim device_folder_data As System.Data.DataSet
    Dim FindIDCode As String

    ''' <summary>
    ''' Loads the device data for one device file into a new data set and records whether that
    ''' device has children.
    ''' </summary>
    Private Sub LoadInfoFilesHexMap(folderfile As String, deviceID As Integer)
        Lastidurl = folderfile
        ' The previous data set is disposed before being replaced, so no caller may keep a
        ' reference to it.
        If device_folder_data IsNot Nothing Then
            device_folder_data.Dispose()
        End If
        device_folder_data = New System.Data.DataSet
        Dim isLocked As Boolean
        Dim signatureExists As Boolean = False
        Dim signatureIsOk As Boolean = False
        Dim signatureValue As String = ""
        Dim dbIsEncrypted As Boolean = False
        Dim isPasswordProtected As Boolean = False
        ' If the read fails the new data set keeps no tables and FindIDCode keeps its previous
        ' value; LoadListBin, LoadToList and LoadSelectedFilesBin check Tables.Count before using
        ' the data set.
        If DeviceSetupModule.DevicesXml.MyRead_DEVICE_MACRO(DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.AlterDevice, device_folder_data, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(folderfile), isLocked, signatureExists, signatureIsOk, signatureValue, False, dbIsEncrypted, isPasswordProtected, False, True) Then
            Dim foundCode As String = ""
            DeviceCalibrationBridge.ReadDeviceProperties(device_folder_data, dbIsEncrypted, Lastidurl, foundCode)
            FindIDCode = foundCode
        End If

        ' OnlyParentSelected becomes True for a device with ChildrenCount of zero or less;
        ' AddToList only converts files when it is True.
        Dim myChildrenCount As Integer = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceID)("ChildrenCount"))
        OnlyParentSelected = myChildrenCount <= 0
    End Sub

    Dim OnlyParentSelected As Boolean
    ''' <summary>
    ''' Used when the page closes: saves the settings of each selected device without children and
    ''' loads its data, then disposes the data set. The first selected parent row clears
    ''' OnlyParentSelected and ends the loop without saving or disposing.
    ''' </summary>
    Private Sub fillSelectedDeviceList()


        For Each cellview As DataGridViewRow In Me.ListaDevice.SelectedRows
            Dim index As Integer = cellview.Index

            Dim deviceCodeIndex As Integer = CInt(ListaDevice.Rows(index).Cells("DeviceIndexColumn").Value)
            Dim deviceFolder As String = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, index)

            'insert in here anyway
            If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(deviceCodeIndex)("ChildrenCount")) > 0 Then
                OnlyParentSelected = False
                Exit Sub
            End If

            ' Settings are saved under the page key before the device data is loaded, once per
            ' selected device row.
            DeviceHelpers.SaveDeviceSettingsFromFile(MyMenuCode, "Device", deviceFolder, DeviceSetupModule.DevicesXml.GetIdUnicoDaRiga(deviceCodeIndex))
            LoadInfoFilesHexMap(deviceFolder, deviceCodeIndex)
        Next
        ' Disposing after the loop leaves device_folder_data set but disposed; ChiusuraControllo
        ' calls this just before raising CloseMe.
        If device_folder_data IsNot Nothing Then
            device_folder_data.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Builds the grid columns, loads and filters the device tree, restores the last folder, device
    ''' and file from saved settings, and fills the file lists. The device, tree, address and file
    ''' controls stay disabled until the end, so their selection handlers do nothing while the page
    ''' is set up.
    ''' </summary>
    Private Sub Init_Form()

        Dim lastexpanded As String = ""
        Layout_InfoFile_TargetCalibration.RowStyles(1).Height = 0

        FormAndControlModule.Carico_lingua_form(MenuItems.MainMenuData, DeviceSetupModule.LanguageCode, Me, Me.Name, False)
        My.Forms.frmMDI.Title.Text = DeviceGridUtilities.GetLocalizedMenuItem("frmMainMenu", "HDRCRPmenu", Nothing)

        MainFormState.ResetAuthorization()

        ' Splitters are derived from sizes: a form 800 high puts the first splitter at 400, and
        ' the file splitter sits at a quarter of that container's height.
        SplitContainerFile.SplitterDistance = CInt(Height / 2)
        Split_AvailableFiles_SelectedFiles.SplitterDistance = CInt(SplitContainerFile.Height / 4)
        ' ListaBin column order: 0 hidden, 1 file name, 2 date, 3 size; code elsewhere reads these
        ' cells by index.
        ListaBin.Columns.Add("0", "0")
        ListaBin.Columns(0).Visible = False
        ListaBin.Columns.Add("1", DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
        ListaBin.Columns.Add("2", DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DATE", Nothing))
        ListaBin.Columns.Add("3", DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_SIZE", Nothing))
        '' Modifica
        ListaBin.ColumnHeadersVisible = True
        ListaBin.Rows.Clear()

        ' ListaCrp column order is relied on by LoadToList, GetRowOfInfoCRP and SalvaCRP: 0 hidden
        ' full path, 1 file name, 2 title, 3 hidden MD5.
        ListaCrp.Columns.Add(CStr(0), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
        ListaCrp.Columns(0).Visible = False
        ListaCrp.Columns(0).DisplayIndex = 0

        ListaCrp.Columns.Add(CStr(1), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILE_NAME", Nothing))
        ListaCrp.Columns(CStr(1)).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ListaCrp.Columns(CStr(1)).FillWeight = 50
        ListaCrp.Columns(1).Visible = True
        ListaCrp.Columns(1).DisplayIndex = 1


        ListaCrp.Columns.Add(CStr(2), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing))
        ListaCrp.Columns(CStr(2)).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ListaCrp.Columns(CStr(2)).FillWeight = 35
        ' The title column is shown only when ShowDeviceName = 1; its values are filled and saved
        ' either way.
        ListaCrp.Columns(2).Visible = DeviceSetupModule.ShowDeviceName = 1
        ListaCrp.Columns(2).DisplayIndex = 2

        ListaCrp.Columns.Add(CStr(3), "MD5")
        ListaCrp.Columns(CStr(3)).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        ListaCrp.Columns(CStr(3)).FillWeight = 15
        ListaCrp.Columns(3).Visible = False
        ListaCrp.Columns(3).DisplayIndex = 3

        '' Modifica
        ListaCrp.ColumnHeadersVisible = True
        ListaCrp.Rows.Clear()

        ' InfoFile columns: 0 file name, 1 device name (shown only when ShowDeviceName = 1), 2
        ' hidden full path.
        InfoFile.Columns.Add("0", DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_FILES", Nothing))
        InfoFile.Columns.Add("1", DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing))
        InfoFile.Columns.Add("2", DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_COMPLETE_FILE_PATH", Nothing))
        InfoFile.Columns(1).Visible = DeviceSetupModule.ShowDeviceName = 1
        InfoFile.Columns(2).Visible = False
        ' Modifica
        InfoFile.ColumnHeadersVisible = True

        InfoFile.Rows.Clear()

        ' A new page starts with no file type fixed and the serial number start at 0.
        PackageBuilder.CRP_PURE_BINARY_TYPE = 0
        DeviceHelpers.ProgrammingContext.LastSerialNumberStart = 0


        ListaDevice.Enabled = False
        Me.TreeDirectoryControl.Enabled = False
        indirizzo.Enabled = False
        ListaBin.Enabled = False

        ECTDeviceListModule.CaricaListDeviceInExpandableDataGridView(My.Forms.frmMDI, DeviceSetupModule.RemoteDevice, DeviceSetupModule.Remotable32Agent, DeviceSetupModule.DevicesXml, DeviceSetupModule.AlterDevice, MainMenuMessenger.GetProgrammerWindowName(), Me.ListaDevice, 0, DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), DeviceGridUtilities.GetLocalizedMenuItem("Common", "COLUMN_DEVICE_ENCRYPTED", Nothing), {"NewKernel"}, New Object() {False}, False, Nothing)

        'add additional filters for crp manager and null source folders
        Dim rowCnt As Integer
        ' Devices without children stay visible only if their NewKernel flag is set; parent rows
        ' always stay visible.
        For rowCnt = 0 To ListaDevice.Rows.Count - 1
            Dim myIdx As Integer = CInt(ListaDevice.Rows(rowCnt).Cells("DeviceIndexColumn").Value)
            Dim myChildNumber As Integer = CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(myIdx)("ChildrenCount"))

            If myChildNumber = 0 Or myChildNumber < 0 Then
                ListaDevice.Rows(rowCnt).Visible = CBool(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(myIdx)("NewKernel"))
            Else
                ListaDevice.Rows(rowCnt).Visible = True
            End If
        Next


        ' Invisible rows are then removed from the tree, so grid row indexes and DeviceIndexColumn
        ' values no longer line up.
        TalvaLor.AdvancedDataGridViewModule.EliminaNodiRigheInvisibili(ListaDevice)
        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        ' The saved folder and its history are restored only when a Directory setting exists; the
        ' history then fills the address combo.
        If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "Directory", False) <> "" Then
            lastexpanded = DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "Directory", False)
            If DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "DirectoryH", False) <> "" Then
                Dim idxVect = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "DirectoryH", False), "")
                ClientHelpers.FillAddressCombo(indirizzo, idxVect)
            End If
        End If


        DeviceGridSelection.SelectDeviceInTree(ListaDevice, MyMenuCode, "Device")
        ' With no visible device, message 99 is shown and Selezione_IndRig runs with no selection,
        ' which clears the device state; the controls then stay disabled.
        If DeviceHelpers.CountVisibleRows(ListaDevice) = 0 Then 'prima creazione tree o ricaricamento di devices
            AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
            Selezione_IndRig()
        Else
            ' If the saved device was not selected, the first displayed row is selected instead.
            If ListaDevice.SelectedRows.Count = 0 Then
                If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
                    ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Selected = True
                End If
            End If

            Dim myindice As Integer = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)
            If myindice < 0 Then
                If ListaDevice.Rows.Count > 0 Then
                    myindice = 0
                End If
            End If

            If myindice >= 0 Then
                Try
                    ' Setting the current cell can fail, for example on a hidden row; the error is
                    ' only logged.
                    ListaDevice.CurrentCell = (ListaDevice.Rows(myindice).Cells("ValueColumn"))
                Catch ex As Exception
                    CommonModuleAC.SuperDebugPrint(ex.Message)
                End Try
            End If

            If lastexpanded <> "" Then
                ' A saved folder is used only if longer than two characters; a folder that no
                ' longer exists falls back to "c:\".
                If Len(lastexpanded) > 2 Then
                    Try
                        If System.IO.Directory.Exists(lastexpanded) Then
                            AppUtilities.SelectGridPath(TreeDirectoryControl, lastexpanded)
                            indirizzo.Text = lastexpanded
                        Else
                            AppUtilities.SelectGridPath(TreeDirectoryControl, "c:\")
                            indirizzo.Text = "c:\"
                            lastexpanded = indirizzo.Text
                        End If
                        Validazione_indirizzo()
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If

            ' Device data is loaded before the files are listed because LoadSelectedFilesBin picks
            ' file extensions from the device's MemoryMap.
            Selezione_IndRig()

            LoadSelectedFilesBin(AppUtilities.FindActiveRowTag(TreeDirectoryControl))

            Dim lastdir As String = ""

            lastdir = Trim(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "ListaBinSelectedName", False))
            If lastdir <> "" Then
                Dim myidSel As Integer = 0
                ' The last selected file is looked up by name in column 1; if it is gone and more
                ' than one file is listed, the first file becomes current.
                If AppUtilities.TryFindRowByText(ListaBin, lastdir, 1, myidSel) Then
                    ListaBin.CurrentCell = ListaBin.Rows(myidSel).Cells(1)
                    ListaBin.Tag = lastdir
                    AppUtilities.ScrollToMatchingRow(ListaBin, lastdir, 1, myidSel)
                ElseIf ListaBin.Rows.Count > 1 Then
                    myidSel = 0
                    lastdir = CStr(ListaBin.Rows(myidSel).Cells(1).Value)
                    ListaBin.CurrentCell = ListaBin.Rows(myidSel).Cells(1)
                    ListaBin.Tag = lastdir
                End If
            End If

            FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
            ' Controls are enabled only now, so the button refresh and the InfoFile fill below are
            ' the first that react to selections.
            ListaDevice.Enabled = True
            TreeDirectoryControl.Enabled = True
            indirizzo.Enabled = True
            ListaBin.Enabled = True

            CheckEnableDisableCRP2()

            LoadListBin()

        End If

    End Sub

#Region "Device manager with no extension checks"

    ''' <summary>
    ''' key focus
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub Table_id_device_KeyDown(e As Object, m As KeyEventArgs) Handles ListaDevice.KeyDown
        ' Enter is swallowed; Tab moves focus from the device grid to the folder tree.
        If m.KeyCode = Keys.Enter Then
            m.Handled = True
            Exit Sub
        End If

        If m.KeyCode = Keys.Tab Then
            m.Handled = True
            Me.TreeDirectoryControl.Select()
            Exit Sub
        End If
    End Sub

    'collapsed and collapsing
    Private isColllapsing As Boolean
    ''' <summary>
    ''' NodeCollapsing disables the form with a wait cursor and NodeCollapsed restores both, so no
    ''' input is taken while a device node collapses.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsed(e As Object, m As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        isColllapsing = False
        Me.Cursor = Cursors.Default
        Me.Enabled = True
    End Sub

    Private Sub ListaDevice_NodeCollapsing(e As Object, m As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        isColllapsing = True
        Me.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Seleziona una riga e il dispositivo associato alla stessa
    ''' </summary>
    ''' <param name="e"></param>
    ''' <param name="m"></param>
    ''' <remarks></remarks>
    Private Sub ListaDevice_SelectionChanged(e As Object, m As EventArgs) Handles ListaDevice.SelectionChanged

        ' Ignored while ListaDevice is disabled. Init_Form and CheckEnableDisableCRP2 rely on this
        ' to change the selection without reloading the device. Mono's grid clears its selection
        ' while the page is disposed, which raises this event too.
        If ListaDevice.Enabled And Not Disposing Then

            ' A user change of device reloads its data, refreshes the buttons and the file list,
            ' then refocuses the grid and passes it to AttachDeviceGrid.
            Selezione_IndRig()
            Try
                ListaDevice.Select()
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

            DeviceGridUtilities.AttachDeviceGrid(ListaDevice)
        End If
    End Sub
    ''' <summary>
    ''' Loads state for the first selected device row: a device without children gets its data
    ''' loaded by LoadInfoFilesHexMap, while a parent or no selection clears the device state. The
    ''' file list is then rebuilt, because its extensions depend on that data.
    ''' </summary>
    Private Sub Selezione_IndRig()

        Dim idCurrent As Integer = -1
        If ListaDevice.SelectedRows.Count > 0 Then
            idCurrent = ListaDevice.SelectedRows(0).Index
            ListaDevice.SelectedRows(0).Selected = True
        End If

        If idCurrent >= 0 Then
            ' DeviceIndexColumn gives the Devices table row, which is checked for ChildrenCount.
            Dim idSEL As Integer = CInt(ListaDevice.Rows(idCurrent).Cells("DeviceIndexColumn").Value) 'estrazione indice dall'indice della 
            If CInt(DeviceSetupModule.DevicesXml.deviceListDataSet.Tables("Devices").Rows(idSEL)("ChildrenCount")) > 0 Then
                Lastidurl = ""
                device_folder_data = Nothing
                FindIDCode = ""
                OnlyParentSelected = False
            Else
                Dim selectedrow As Integer = ListaDevice.SelectedRows(0).Index
                ' The device file path can carry a multi-device id, which LoadInfoFilesHexMap
                ' strips before reading the device data.
                Dim folderfile = DeviceSetupModule.DevicesXml.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, selectedrow)
                LoadInfoFilesHexMap(folderfile, idSEL)
            End If

        Else
            Lastidurl = ""
            device_folder_data = Nothing
            FindIDCode = ""
            OnlyParentSelected = False
        End If
        CheckEnableDisableCRP2()

        ' Rebuilding the file list also clears and refills InfoFile through LoadListBin.
        Call LoadSelectedFilesBin(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
    End Sub

    ''' <summary>
    ''' Saves the current folder and its history, keeps at most one device row selected, sets the
    ''' default current file after a new listing, and finally sets the button states. Many handlers
    ''' call it, often nested inside one another.
    ''' </summary>
    Private Sub CheckEnableDisableCRP2()
        ' Static re-entry flag: calls made while it is set, such as those raised by selection or
        ' row events during the body, return at once.
        Static isEnableDisableCRPAlreadyRunning As Boolean

        If isEnableDisableCRPAlreadyRunning Then Exit Sub
        isEnableDisableCRPAlreadyRunning = True

        ' These three start disabled; UpdateCrpListButtons at the end enables them from the
        ' current grid state.
        AddToList.Enabled = False
        SalvaCRP.Enabled = False
        DeleteAllFiles.Enabled = False


        ' The folder is saved on every call, and ParsePathHistory merges it into the saved
        ' DirectoryH history, which is saved back and refills the address combo.
        DeviceGridSelection.ClearDeviceSettings(MyMenuCode, "Device")
        Dim a As String = indirizzo.Text
        DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "Directory", a, False, False)
        Dim mylista = ClientHelpers.ParsePathHistory(DeviceSetupModule.DevicesXml.Carica_SingoloSettaggio(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "DirectoryH", False), a)
        Dim MyNewValue As String = ClientHelpers.BuildPathHistoryString(mylista)
        DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "DirectoryH", MyNewValue, False, False)
        ClientHelpers.FillAddressCombo(indirizzo, mylista)

        If ListaDevice.Rows.Count > 0 Then


            ' The grid is disabled while other rows are deselected, so
            ' ListaDevice_SelectionChanged does not reload the device for each change.
            ListaDevice.Enabled = False
            Dim idCurrent As Integer
            If ListaDevice.SelectedRows.Count = 0 Then
                idCurrent = -1
            Else
                idCurrent = ListaDevice.SelectedRows(0).Index
            End If

            ' With nothing selected, the grid helper supplies the row index; a row that is not
            ' actually selected is replaced by the helper's index as well.
            If idCurrent < 0 Then idCurrent = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)

            If idCurrent >= 0 Then
                If ListaDevice.Rows(idCurrent).Selected = False Then
                    idCurrent = DeviceGridUtilities.GetCurrentSelectedRowIndex(ListaDevice)
                End If
            End If


            ' Every selected row other than idCurrent is deselected, leaving at most one device
            ' selected.
            For i As Integer = 0 To ListaDevice.Rows.Count - 1
                If i <> idCurrent Then
                    If ListaDevice.Rows(i).Selected Then
                        ListaDevice.Rows(i).Selected = False
                    End If
                End If
            Next

            ' Mono's grid clears its selection when its window is made (the event comes here with
            ' no row selected): then there is no row to keep.
            If ListaDevice.SelectedRows.Count > 0 Then ListaDevice.SelectedRows(0).Selected = True

            FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

            ListaDevice.Enabled = True

            If ListaBin.Rows.Count > 1 Then


                ' ListaBin.Tag is 0 right after LoadSelectedFilesBin, so the first check after a
                ' new listing makes the second file current and sets Tag to 1; Val of a file name
                ' that does not start with digits is also 0. The Tag is then saved under
                ' "ListaBin".
                If Val(ListaBin.Tag) = 0 Then
                    Try
                        ListaBin.CurrentCell = ListaBin.Rows(1).Cells(1)
                        ListaBin.Tag = 1
                    Catch ex As Exception
                        CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
                DeviceSetupModule.DevicesXml.Salva_Settaggi(DeviceSetupModule.RemoteDevice, DeviceSetupModule.AlterDevice, DeviceHelpers.SettingsSection, MyMenuCode, "ListaBin", CStr(ListaBin.Tag), False, False)
            End If
        End If

        UpdateCrpListButtons()

        isEnableDisableCRPAlreadyRunning = False
    End Sub

#End Region


#Region "Gestione pannello sinistro in rapporto ai filtri attivi"

    ''' <summary>
    ''' Funzione di controllo per l'abilitazione elle spcifiche funzionalità
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCrpListButtons()

        ' Save and Delete all need at least one ListaCrp row, Delete one needs exactly one
        ' selected row, and Move up and Move down need room to move: with three rows and index 2
        ' selected, MoveUp is on and MoveDown is off. AddToList follows the InfoFile row count.
        If ListaCrp.Rows.Count > 0 Then
            DeleteAllFiles.Enabled = True
            SalvaCRP.Enabled = True
        Else
            DeleteAllFiles.Enabled = False
            SalvaCRP.Enabled = False
        End If
        DeleteSingleFile.Enabled = (ListaCrp.SelectedRows.Count = 1)

        If ListaCrp.SelectedRows.Count = 1 Then
            MoveUp.Enabled = (ListaCrp.SelectedRows(0).Index > 0)
            MoveDown.Enabled = (ListaCrp.SelectedRows(0).Index < ListaCrp.Rows.Count - 1)
        Else
            MoveUp.Enabled = False
            MoveDown.Enabled = False
        End If

        AddToList.Enabled = (InfoFile.Rows.Count > 0)

    End Sub

#End Region


    ''' <summary>
    ''' Appends one file to ListaBin: name in column 1, last write time as "yyyy/MM/dd HH:mm" in
    ''' column 2, and size in column 3. Str leaves a leading space before a positive size, which
    ''' ListaBin_SortCompare parses as a number.
    ''' </summary>
    Private Sub carica_colonne_listafile(NomeFile As String, ModDateTime As DateTime, FileSize As Long)
        Dim j As Integer
        Try
            j = ListaBin.Rows.Add(1)

            ListaBin.Rows(j).Cells(1).Value = NomeFile
            ListaBin.Rows(j).Cells(2).Value = LandaVik.StringModule.VB6_Formatxx(ModDateTime, "yyyy/MM/dd HH:mm")
            ListaBin.Rows(j).Cells(3).Value = Str(FileSize)
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds ListaBin for a folder: first the files whose extensions come from the selected
    ''' device's MemoryMap, then all files of the four fixed header and package extensions. It
    ''' restores the saved sort order and fills InfoFile for the new current row.
    ''' </summary>
    Private Sub LoadSelectedFilesBin(userDir As String)

        '' Modifica
        ListaBin.Enabled = False

        Try
            ListaBin.Rows.Clear()

        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            '' Modifica
        End Try
        ' Tag 0 marks a fresh listing, which CheckEnableDisableCRP2 uses to choose the default
        ' current file.
        ListaBin.Tag = 0
        ListaBin.Enabled = True
        InfoFile.Rows.Clear()


        ' An empty folder path only clears InfoFile through LoadListBin.
        If userDir = "" Then 'normal first call
            LoadListBin()
            Exit Sub
        End If
        ' An empty array, so a missing folder leaves Length at 0 and no rows are added.
        Dim vect(-1) As String
        If device_folder_data IsNot Nothing AndAlso device_folder_data.Tables.Count > 0 Then
            ' MemoryMap rows whose ToDeviceVia is 2 give the extensions of files that can be
            ' converted for this device.
            Dim myrigaProduzioneSelezionata() As System.Data.DataRow = device_folder_data.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(2)))
            Dim realini As New List(Of String)
            For j As Integer = 0 To myrigaProduzioneSelezionata.Length - 1
                Dim ricN As String = "." & CStr(myrigaProduzioneSelezionata(j)("ID"))
                ' realini holds extensions already listed, so two MemoryMap rows with the same ID
                ' list their files only once.
                If realini.Contains(ricN) Then Continue For
                If System.IO.Directory.Exists(userDir) Then
                    vect = System.IO.Directory.GetFiles(userDir, "*" & ricN)
                End If

                If vect.Length > 0 Then
                    For i As Integer = 0 To vect.Length - 1
                        carica_colonne_listafile(System.IO.Path.GetFileName(vect(i)), System.IO.File.GetLastWriteTime(vect(i)), New System.IO.FileInfo(vect(i)).Length)
                    Next
                End If
                realini.Add(ricN)
            Next
        End If

        ' The four fixed extensions are listed for every device, even when none is selected, in
        ' the order HDR, CPT, CRP, HDP before sorting.
        Dim ricN2 As String = ".HDR"
        If System.IO.Directory.Exists(userDir) Then
            vect = System.IO.Directory.GetFiles(userDir, "*" & ricN2)
        End If
        If vect.Length > 0 Then
            For i As Integer = 0 To vect.Length - 1
                carica_colonne_listafile(System.IO.Path.GetFileName(vect(i)), System.IO.File.GetLastWriteTime(vect(i)), New System.IO.FileInfo(vect(i)).Length)
            Next
        End If

        ricN2 = ".CPT"
        If System.IO.Directory.Exists(userDir) Then
            vect = System.IO.Directory.GetFiles(userDir, "*" & ricN2)
        End If
        If vect.Length > 0 Then
            For i As Integer = 0 To vect.Length - 1
                carica_colonne_listafile(System.IO.Path.GetFileName(vect(i)), System.IO.File.GetLastWriteTime(vect(i)), New System.IO.FileInfo(vect(i)).Length)
            Next
        End If
        ricN2 = ".CRP"
        If System.IO.Directory.Exists(userDir) Then
            vect = System.IO.Directory.GetFiles(userDir, "*" & ricN2)
        End If
        If vect.Length > 0 Then
            For i As Integer = 0 To vect.Length - 1
                carica_colonne_listafile(System.IO.Path.GetFileName(vect(i)), System.IO.File.GetLastWriteTime(vect(i)), New System.IO.FileInfo(vect(i)).Length)
            Next
        End If
        ricN2 = ".HDP"
        If System.IO.Directory.Exists(userDir) Then
            vect = System.IO.Directory.GetFiles(userDir, "*" & ricN2)
        End If
        If vect.Length > 0 Then
            For i As Integer = 0 To vect.Length - 1
                carica_colonne_listafile(System.IO.Path.GetFileName(vect(i)), System.IO.File.GetLastWriteTime(vect(i)), New System.IO.FileInfo(vect(i)).Length)
            Next
        End If
        ' The saved sort order is applied after all rows are in, then LoadListBin fills InfoFile
        ' for the resulting current row.
        DeviceGridUtilities.RestoreGridSortOrder(MyMenuCode, ListaBin, 1)


        ListaBin.Refresh()

        FormAndControlModule.CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaBin)
        LoadListBin()

    End Sub


#Region "Arricchimento opzioni "

    Private Sub timer_tick(sender As Object, e As EventArgs) Handles MyTimer.Tick
        ' Runs on every MyTimer tick after Load2 enables the timer.
        DeviceGridUtilities.CheckF5Pressed()
    End Sub

    Public Event CloseMe()

    ''' <summary>
    ''' Closing sequence: stops the file system watcher, disables the address, tree and device
    ''' controls so their handlers do nothing, saves the selected device settings through
    ''' fillSelectedDeviceList, re-enables the main device toolbar and raises CloseMe.
    ''' </summary>
    Public Sub ChiusuraControllo()

        My.Forms.frmMDI.MyFileSystemWatcher.EnableRaisingEvents = False

        indirizzo.Enabled = False
        Me.TreeDirectoryControl.Enabled = False
        ListaDevice.Enabled = False
        fillSelectedDeviceList()
        If Not My.Forms.frmMDI.MainToolStripDev.Enabled Then
            My.Forms.frmMDI.MainToolStripDev.Enabled = True
        End If
        RaiseEvent CloseMe()
    End Sub
    Private Sub ListaCrp_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles ListaCrp.CellFormatting
        ' Column 1 shows only the file name, so its tooltip carries the full path from the hidden
        ' column 0.
        If e.ColumnIndex = 1 Then
            If e.Value IsNot Nothing Then
                ListaCrp.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = CStr(ListaCrp.Rows(e.RowIndex).Cells(0).Value)
            End If
        End If
    End Sub


    Private Sub Directory_Controle_5_KeyDown(sender As Object, e As KeyEventArgs) Handles ListaCrp.KeyDown
        ' Enter is swallowed; Tab moves focus from ListaCrp to SalvaCRP.
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Exit Sub
        End If

        If e.KeyCode = Keys.Tab Then
            e.Handled = True
            SalvaCRP.Select()
            Exit Sub
        End If
    End Sub

    Private Sub AddToList_KeyDown(sender As Object, e As KeyEventArgs) Handles AddToList.KeyDown

        ' Tab moves focus from AddToList to ListaCrp.
        If e.KeyCode = Keys.Tab Then
            e.Handled = True
            ListaCrp.Select()
            Exit Sub
        End If

    End Sub

    Private Sub SalvaCRP_KeyDown(sender As Object, e As KeyEventArgs) Handles SalvaCRP.KeyDown
        ' Tab moves focus from SalvaCRP to DeleteAllFiles.
        If e.KeyCode = Keys.Tab Then
            e.Handled = True
            DeleteAllFiles.Select()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' On Tab moves focus to the device grid; a focus error is only logged. It has no Handles
    ''' clause.
    ''' </summary>
    Private Sub Cmd4_KeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Tab Then
            e.Handled = True

            Try
                ListaDevice.Select()
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

        End If
    End Sub
    Private Sub indirizzo_KeyDown(sender As Object, e As KeyEventArgs) Handles indirizzo.KeyDown
        If indirizzo.Enabled Then
            ' Enter navigates only to a folder that exists and that the tree can select; the
            ' address is then checked again so its colour matches the tree.
            If e.KeyCode = Keys.Enter Then
                If System.IO.Directory.Exists(indirizzo.Text) Then
                    If AppUtilities.SelectGridPath(TreeDirectoryControl, indirizzo.Text) Then
                        SelectFolder(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
                    End If
                End If
                Validazione_indirizzo()
            End If

        End If
    End Sub
    Private Sub indirizzo_LostFocus(sender As Object, e As EventArgs) Handles indirizzo.LostFocus
        If indirizzo.Enabled Then
            ' On leaving the address box, text that differs from the tree's folder, ignoring case,
            ' is replaced by that folder.
            If indirizzo.Text.ToUpper <> AppUtilities.FindActiveRowTag(TreeDirectoryControl).ToUpper Then
                indirizzo.Text = AppUtilities.FindActiveRowTag(TreeDirectoryControl)
                Validazione_indirizzo()
            End If
        End If
    End Sub
    Private Sub indirizzo_Validated(sender As Object, e As EventArgs) Handles indirizzo.Validated
        If indirizzo.Enabled Then
            Validazione_indirizzo()
        End If
    End Sub
    ''' <summary>
    ''' Returns True and colours the address white when it equals the tree's active folder, ignoring
    ''' case, and then points the main file system watcher at it; otherwise colours it red and
    ''' returns False.
    ''' </summary>
    Public Function Validazione_indirizzo() As Boolean
        If indirizzo.Text.ToUpper = AppUtilities.FindActiveRowTag(TreeDirectoryControl).ToUpper Then
            indirizzo.BackColor = Color.White
            ' The watcher is disabled while its path changes; a path it rejects is ignored.
            Using New FileSystemWatcherDisabling(My.Forms.frmMDI.MyFileSystemWatcher)
                Try
                    My.Forms.frmMDI.MyFileSystemWatcher.Path = indirizzo.Text.ToUpper
                Catch
                End Try
            End Using
            Validazione_indirizzo = True
        Else
            indirizzo.BackColor = Color.Red
            Validazione_indirizzo = False
        End If

    End Function

    Private Sub ListaBin_SelectionChanged(sender As Object, e As EventArgs) Handles ListaBin.SelectionChanged
        ' Every change of file selection refills InfoFile.
        LoadListBin()
        ListaBin.Focus()
    End Sub
    Private Sub Directory_Controle_4_KeyDown(sender As Object, e As KeyEventArgs) Handles ListaBin.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.Handled = True
            Exit Sub
        End If

        If e.KeyCode = Keys.Tab Then
            e.Handled = True
            InfoFile.Select()
            Exit Sub
        End If
    End Sub
    Private Sub Table_id_device_MouseUp(sender As Object, e As MouseEventArgs) Handles ListaDevice.MouseUp
        ' MouseUp is passed to OnGridMouseDown.
        DeviceGridUtilities.OnGridMouseDown(ListaDevice, e)
    End Sub
    Private Sub ListaBin_Sorted(sender As Object, e As EventArgs) Handles ListaBin.Sorted
        ' The user's sort is saved under the page key and restored by LoadSelectedFilesBin.
        DeviceGridUtilities.SaveGridSortOrder(MyMenuCode, ListaBin)
    End Sub

    Private Sub TreeDirectoryControl_BeforeExpand(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridBeforeExpandEventArgs) Handles TreeDirectoryControl.BeforeExpand
        AppUtilities.OnGridBeforeExpand(sender, e)
    End Sub

    Private Sub TreeDirectoryControl_CellActivated(sender As Object, e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles TreeDirectoryControl.CellActivated
        SelectFolder(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
    End Sub

    ''' <summary>
    ''' Moves the page to a new folder. The tree stays disabled while the address, file list and
    ''' buttons update, and a call made while it is disabled returns at once, which also blocks
    ''' nested calls raised by the update.
    ''' </summary>
    Private Sub SelectFolder(newFolderLink As String)

        If Not Me.TreeDirectoryControl.Enabled Then
            Exit Sub
        End If
        Me.TreeDirectoryControl.Enabled = False
        indirizzo.Text = newFolderLink
        Validazione_indirizzo()
        LoadSelectedFilesBin(newFolderLink)
        CheckEnableDisableCRP2()

        AppUtilities.RefreshGrid(TreeDirectoryControl)

        Me.TreeDirectoryControl.Enabled = True
        Try
            Me.TreeDirectoryControl.Focus()
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

    End Sub

    Private Sub TreeDirectoryControl_KeyDown(sender As Object, e As KeyEventArgs) Handles TreeDirectoryControl.KeyDown
        AppUtilities.OnGridKeyDown(sender, e)
    End Sub

    Private Sub TreeDirectoryControl_VisibleChanged(sender As Object, e As EventArgs) Handles TreeDirectoryControl.VisibleChanged
        If Me.TreeDirectoryControl.Visible Then
            AppUtilities.SelectGridPath(TreeDirectoryControl, indirizzo.Text)
        End If
    End Sub

    Private Sub indirizzo_SelectedValueChanged(sender As Object, e As EventArgs) Handles indirizzo.SelectedValueChanged
        If indirizzo.Enabled Then
            Dim a As String = CStr(CType(sender, ComboBox).Items(CType(sender, ComboBox).SelectedIndex))
            If System.IO.Directory.Exists(a) Then
                If AppUtilities.SelectGridPath(TreeDirectoryControl, a) Then
                    SelectFolder(AppUtilities.FindActiveRowTag(TreeDirectoryControl))
                End If
            End If

            Validazione_indirizzo()
        End If
    End Sub

    Private Sub TreeDirectoryControl_Click(sender As Object, e As EventArgs) Handles TreeDirectoryControl.Click

    End Sub

    Private Sub ListaBin_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles ListaBin.CellContentClick

    End Sub

#Region "InfoFile informations"

    Private Sub InfoFile_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles InfoFile.CellContentClick

    End Sub
#End Region

    Private Sub DeleteAllFiles_Click(sender As Object, e As EventArgs) Handles DeleteAllFiles.Click
        ' Emptying the list also resets the file type to 0, so the next added file may be of
        ' either kind.
        ListaCrp.Rows.Clear()
        PackageBuilder.CRP_PURE_BINARY_TYPE = 0
        CheckEnableDisableCRP2()
    End Sub
    Private Sub DeleteSingleFile_Click(sender As Object, e As EventArgs) Handles DeleteSingleFile.Click
        ' Only the first selected row is removed, and the type is reset once the list is empty.
        For Each i As DataGridViewRow In ListaCrp.SelectedRows
            ListaCrp.Rows.Remove(i)
            Exit For
        Next
        If ListaCrp.RowCount = 0 Then
            PackageBuilder.CRP_PURE_BINARY_TYPE = 0
        End If
        CheckEnableDisableCRP2()
    End Sub

    Private Sub MoveUp_Click(sender As Object, e As EventArgs) Handles MoveUp.Click
        If ListaCrp.SelectedRows.Count = 1 Then
            ' SwapRows moves the selected row; the selection is then placed on its new index, i -
            ' 1.
            Dim i As Integer = ListaCrp.SelectedRows(0).Index
            If i >= 1 Then
                DataGridViewHelper.SwapRows(ListaCrp, DataGridViewHelper.DataGridViewSwapMode.MoveUp)
                ListaCrp.ClearSelection()
                ListaCrp.Rows(i - 1).Selected = True
            End If
        End If
    End Sub

    Private Sub MoveDown_Click(sender As Object, e As EventArgs) Handles MoveDown.Click
        If ListaCrp.SelectedRows.Count = 1 Then
            ' Same as MoveUp, placing the selection on index i + 1 after the swap.
            Dim i As Integer = ListaCrp.SelectedRows(0).Index
            If i < ListaCrp.Rows.Count - 1 Then
                DataGridViewHelper.SwapRows(ListaCrp, DataGridViewHelper.DataGridViewSwapMode.MoveDown)
                ListaCrp.ClearSelection()
                ListaCrp.Rows(i + 1).Selected = True
            End If
        End If
    End Sub

    Private Sub ListaCrp_SelectionChanged(sender As Object, e As EventArgs) Handles ListaCrp.SelectionChanged
        ' Keeps the delete and move buttons in step with the ListaCrp selection.
        UpdateCrpListButtons()
    End Sub


#End Region

    Private Sub FrmCRPManager_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    End Sub

    Private Sub ListaBin_SortCompare(sender As Object, e As DataGridViewSortCompareEventArgs) Handles ListaBin.SortCompare
        ' The size column is compared as numbers, not text: " 900" sorts before " 1200", while
        ' text order would put it after. Int32.Parse accepts the leading space that Str adds.
        If (e.Column.Index = 3) Then
            e.SortResult = Int32.Parse(e.CellValue1.ToString()).CompareTo(Int32.Parse(e.CellValue2.ToString()))
            e.Handled = True
        End If
    End Sub

End Class

End Namespace
