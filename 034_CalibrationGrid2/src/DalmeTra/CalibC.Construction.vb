' Sets up the calibration editor control and handles two of its menu actions. The constructor
' builds grid filters, scales layout widths, loads the device list and form texts, tints toolbar
' items, sets splitter positions, initialises the 3D chart and fills the export menu. The export
' menu gets two fixed entries plus one entry per registry value, and all of them share one click
' handler that passes the item's Tag to ExportCode. The compare handler names this window's
' calibration and its paired one, asks for confirmation, then clears grid selection state before
' transferring the table. myWindowIndex is assigned in the constructor, and the later
' ApplicationState.Calibrations lookups depend on it.
Imports System.IO
Imports LandaVik.LorneNex
Imports App.Data
Imports App.State
Imports App.Menus
Imports App.Messages
Imports App.Highlight
Imports DeviceHelpers
Imports CalibrationMessaging
Imports StatusBarUpdates
Imports CalibrationGrid2
Imports Calibration.Conversion


Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl
    Public minimumXTreeLimit As Integer = 0

    Public Valore_input_diretto_separatore As New ToolStripSeparator()
    Public Valore_input_diretto As New ToolStripTextBox
    Public correzione_assoluta_valore_separatore As New ToolStripSeparator()
    Public correzione_assoluta_valore As New ToolStripTextBox
    ''' <summary>
    ''' The "+-" and "%" labels go with the absolute and percentage correction text boxes declared
    ''' beside them.
    ''' </summary>
    Public correzione_assoluta_valore_etichetta As New ToolStripLabel("+-")
    Public correzione_percentuale_valore_separatore As New ToolStripSeparator()
    Public correzione_percentuale_valore As New ToolStripTextBox
    Public correzione_percentuale_valore_etichetta As New ToolStripLabel("%")
    Public correzione_1step_metodo_separatore As New ToolStripSeparator()
    Public correzione_1step_metodo_combo As New ToolStripComboBox
    Public BP3D_Separator As New ToolStripSeparator()
    Public BP3D_Label As New ToolStripLabel()
    Public BP3D_TEXT As New ToolStripTextBox()
    ''' <summary>
    ''' Stays -1 until the constructor assigns it, so any Calibrations lookup made before then would
    ''' use index -1.
    ''' </summary>
    Public myWindowIndex As Integer = -1


    ''' <summary>
    ''' Does nothing unless finestra_confronto is above -1, meaning this window has a paired
    ''' comparison window whose index it holds.
    ''' </summary>
    Private Sub OnCompareClicked(ByVal sender As Object, ByVal e As EventArgs) Handles Clonemenu2.Click
        Dim indice As Integer = myWindowIndex
        If ApplicationState.Calibrations(indice).finestra_confronto > -1 Then
            Dim nomeSorgente As String = ""
            Dim nomeDestinazione As String = ""

            ' TabelType 0 names the source by its upper-cased table file name without extension;
            ' otherwise the name is a localized category title plus the 1-based index. Str() puts
            ' a leading space before positive numbers, so index 3 yields title & " 3". A category
            ' matching none of the four cases leaves the name empty.
            If ApplicationState.Calibrations(indice).BasicCalibrationInfo.TabelType = 0 Then
                nomeSorgente = UCase(LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ApplicationState.Calibrations(indice).file_tabella))
            Else
                Select Case ApplicationState.Calibrations(indice).Requested_Calibration_Category
                    Case SoftwareCategory.Main
                        nomeSorgente = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & Str(ApplicationState.Calibrations(indice).ProgressiveMemoryMapCalibration1BasedIndex)
                    Case SoftwareCategory.Setup
                        nomeSorgente = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & Str(ApplicationState.Calibrations(indice).ProgressiveMemoryMapCalibration1BasedIndex)
                    Case SoftwareCategory.Learn
                        nomeSorgente = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & Str(ApplicationState.Calibrations(indice).ProgressiveMemoryMapCalibration1BasedIndex)
                    Case SoftwareCategory.Custom
                        nomeSorgente = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_CUSTOM", Nothing) & Str(ApplicationState.Calibrations(indice).ProgressiveMemoryMapCalibration1BasedIndex)
                End Select
            End If

            ' Same naming rule, applied to the paired window's calibration.
            If ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).BasicCalibrationInfo.TabelType = 0 Then
                nomeDestinazione = UCase(LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).file_tabella))
            Else
                Select Case ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).Requested_Calibration_Category
                    Case SoftwareCategory.Main
                        nomeDestinazione = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_MAIN", Nothing) & Str(ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).ProgressiveMemoryMapCalibration1BasedIndex)
                    Case SoftwareCategory.Setup
                        nomeDestinazione = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_SETUP", Nothing) & Str(ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).ProgressiveMemoryMapCalibration1BasedIndex)
                    Case SoftwareCategory.Learn
                        nomeDestinazione = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_LEARN", Nothing) & Str(ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).ProgressiveMemoryMapCalibration1BasedIndex)
                    Case SoftwareCategory.Custom
                        nomeDestinazione = MenuTextHelper.GetMenuItemText("frmWinEditor", "CALIBRATION_TITLE_ONLINE_CUSTOM", Nothing) & Str(ApplicationState.Calibrations(ApplicationState.Calibrations(indice).finestra_confronto).ProgressiveMemoryMapCalibration1BasedIndex)
                End Select
            End If

            ' Last line shows the direction of the copy, for example "[A] -> [B]" with this window
            ' as A and the paired window as B.
            Dim messaggio As String = MenuTextHelper.GetMenuItemText("frmWinEditor", "QCLONE1", Nothing) & " [" & nomeSorgente & "] " & _
                                      MenuTextHelper.GetMenuItemText("frmWinEditor", "QCLONE2", Nothing) & " [" & nomeDestinazione & "] " & _
                                      MenuTextHelper.GetMenuItemText("frmWinEditor", "QCLONE3", Nothing) & vbCrLf & _
                                      "[" & nomeSorgente & "] -> [" & nomeDestinazione & "]"

            ' DefaultButton2 makes No the default button, so pressing Enter cancels the transfer.
            If GeneralUtilities.ShowMessageBox(My.Forms.MainForm, messaggio, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, MenuTextHelper.GetMenuItemText("frmWinEditor", "QCLONETITLE", Nothing)) = MsgBoxResult.Yes Then
                ' Group and selection lists are emptied before the transfer, so no stale selection
                ' survives once the table is replaced.
                CalibrationGridModule.GroupIds.Clear()
                CalibrationGridModule.SelectedKeys.Clear()
                ' Copies from this window's calibration into the paired one, matching the
                ' direction shown in the prompt.
                ComparisonModule.TransferCalibrationTable(indice, ApplicationState.Calibrations(indice).finestra_confronto)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes each handler before adding it again, so repeated calls leave exactly one
    ''' subscription per event; removing a handler that was never attached does nothing. The pairing
    ''' is kept as written: MouseDown goes to ForwardGraphMouseMove, MouseUp to
    ''' ForwardGraphMouseClick, Resize to OnWindowActionClick.
    ''' </summary>
    Public Sub CreaStripGrafico()
        Try
            RemoveHandler StripGrafico.Enter, AddressOf HandleMenuButtonClick
            RemoveHandler StripGrafico.MouseMove, AddressOf ResetGraphDataPoint


            RemoveHandler StripGrafico.MouseDown, AddressOf ForwardGraphMouseMove
            RemoveHandler StripGrafico.MouseUp, AddressOf ForwardGraphMouseClick

            RemoveHandler StripGrafico.Resize, AddressOf OnWindowActionClick
            RemoveHandler StripGrafico.KeyDown, AddressOf HandleEditorKeyDown


        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try

        ' Adding happens outside the Try, so the handlers are attached even if a removal threw and
        ' was logged.
        AddHandler StripGrafico.Enter, AddressOf HandleMenuButtonClick
        AddHandler StripGrafico.MouseMove, AddressOf ResetGraphDataPoint


        AddHandler StripGrafico.MouseDown, AddressOf ForwardGraphMouseMove
        AddHandler StripGrafico.MouseUp, AddressOf ForwardGraphMouseClick

        AddHandler StripGrafico.Resize, AddressOf OnWindowActionClick

        AddHandler StripGrafico.KeyDown, AddressOf HandleEditorKeyDown
    End Sub

    Public Sub New(ByVal WindowIndex_in As Integer,
               ByVal Parent As System.Windows.Forms.Control)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Grid_Filter = New GridFilter(Grid_New, WindowIndex_in)
        ' Filters receive WindowIndex_in directly because myWindowIndex is not assigned until
        ' later.
        BPGrid_Row0_Filter = New Grid_BP_Row0_Filter(BPGrid_Row0, WindowIndex_in)
        BPGrid_Column0_Filter = New Grid_BP_Column0_Filter(BPGrid_Column0, WindowIndex_in)

        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)


        ' Design widths are multiplied by ScaleX; with ScaleX 1.5 the options panel becomes 300
        ' wide and each second column 240.
        EditOptions.Size = New Size(200 * ApplicationState.ScaleX, EditOptions.Size.Height)

        LayoutCaricamenti.ColumnStyles(1).Width = 160 * ApplicationState.ScaleX
        LayoutInfoTabella.ColumnStyles(1).Width = 160 * ApplicationState.ScaleX
        ' Every Calibrations(myWindowIndex) access below relies on this assignment coming first.
        myWindowIndex = WindowIndex_in

        VallaLin.ECTCommunicationModule.GetAvailableLinesList(StartupModule.Remotable32Agent, _
                                                              DeviceUtilities.PendingDeviceNames)

        ' The calibration's store object is set before it is used to load the device table, and
        ' the result replaces StartupModule.DeviceTable.
        ApplicationState.Calibrations(myWindowIndex).CalibJalvaNoObj = StartupModule.DeviceXmlStore
        StartupModule.DeviceTable = ApplicationState.Calibrations(myWindowIndex).CalibJalvaNoObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(StartupModule.DeviceManagement, _
                                                                                                             StartupModule.Remotable32Agent, _
                                                                                                             StartupModule.AlterDeviceMode, _
                                                                                                             CalibrationBridge.GetCalibrationWindowName(), False, True, False)


        ' Loads texts under the "frmWinEditor" key, the same key the compare prompt reads its
        ' strings from.
        IxneLor.FormAndControlModule.Carico_lingua_form(StartupModule.SettingsDataSet, _
                           ApplicationState.LanguageCode, _
                           Me, "frmWinEditor", False)

        ToolStripVettore.ImageList = StartupModule.ToolbarImages
        ToolStripOnLine.ImageList = StartupModule.ToolbarImages
        ' With an empty toolbar this is -1 and the loop below does not run.
        Dim maxToolstripItemIndex As Short = ToolStripVettore.Items.Count - 1

        Dim k As Short
        For k = 0 To maxToolstripItemIndex
            'esclude le Text
            If Not ToolStripVettore.Items(k).GetType Is GetType(System.Windows.Forms.ToolStripTextBox) Then
                ToolStripVettore.Items(k).BackColor = HighlightHelper.TransparentColor

            End If
        Next

        ListaInfoSplitContainer.Panel2Collapsed = False

        ' Splitter goes at four fifths of the height, e.g. height 250 gives 200; a negative result
        ' falls back to half the height.
        Dim el3tterval As Integer = ListaInfoSplitContainer.Height * 4 / 5
        If el3tterval < 0 Then el3tterval = ListaInfoSplitContainer.Height / 2
        ListaInfoSplitContainer.SplitterDistance = el3tterval


        ' Percentage setting with a default of 50; a non-numeric stored value makes CInt throw,
        ' and nothing in the constructor catches it.
        Dim TempValue As String = StartupModule.GpSettings.GetGeneralSetting("MainSplitContainer_SplitterPercentage", 50).settingValue
        Dim CurrSplitPosition As Integer = CInt(TempValue)

        Dim ParentWidth As Integer
        ' Without a parent, the main splitter, key-preview events and IP status update are all
        ' skipped. Otherwise, a parent 1000 wide at 30 percent puts the splitter at 300.
        If Parent Is Nothing Then
        Else
            ParentWidth = Parent.Width
            MainSplitContainer1.SplitterDistance = ParentWidth * (CurrSplitPosition / 100)
            CreaEventiPerKeyPreview()
            StatusBarIpUpdater.UpdateIpStatus()
        End If


        Sto_Evidenziando_Differenze = False

        Pre_Richiesta_editazione_Valore_o_Caricamento_Array_in_corso = False
        vback_Separator.Visible = False
        Vback.Visible = False

        ' Editor path setting for the default line is loaded after the device table above has been
        ' built.
        ApplicationState.Calibrations(myWindowIndex).DIRTROVATA_EDITOR = StartupModule.DeviceXmlStore.Carica_SingoloSettaggio(StartupModule.DeviceManagement, StartupModule.AlterDeviceMode, DeviceUtilities.DefaultLine, "Editor", "Path", False)


        ' Chart setup runs first, then the export and import menus are filled.
        InizializzazioniGeneraliDelChart3d()
        CaricaEsportatori()
        CaricaImportatori()

    End Sub


    Public Sub CaricaImportatori()
        'nessun importatore al momento

    End Sub

    ''' <summary>
    ''' Fixed entries carry a pipe-wrapped format name as Tag, while registry entries carry the full
    ''' stored value. A value "Tools\Exp1.dll" shows as "Exp1" and keeps the whole string as its
    ''' Tag.
    ''' </summary>
    Public Sub CaricaEsportatori()
        Dim mi1 As ToolStripItem = exportmenu.DropDownItems.Add("ECSX")
        mi1.Tag = "|ECSX|"
        AddHandler mi1.Click, AddressOf OnExportItemClicked


        mi1 = exportmenu.DropDownItems.Add("CDFX")
        mi1.Tag = "|CDFX|"
        AddHandler mi1.Click, AddressOf OnExportItemClicked

        Try
            Dim an As String = My.Application.Info.AssemblyName
            ' Key path includes the assembly name, so each executable reads its own exporter list.
            Dim keyPath As String = "HKEY_LOCAL_MACHINE\Software\PelreRen Srl\ECUCommClient\" & an & "\Exporters"
            Dim kx As Microsoft.Win32.RegistryKey = LandaVik.RegistryUtilityModule.GetKey32(keyPath, False)
            ' If the key is missing, only the two fixed entries remain.
            If kx Is Nothing Then Exit Sub
            Dim ss As String() = kx.GetSubKeyNames
            Dim subKey As String
            For Each subKey In ss
                ' Each subkey handle is disposed by Using. Any exception in the loop stops the
                ' remaining entries, keeps the items already added, skips kx.Close and is only
                ' logged.
                Using RKh As Microsoft.Win32.RegistryKey = kx.OpenSubKey(subKey)
                Dim vv As String() = RKh.GetValueNames
                Dim valueobject As String
                For Each valueobject In vv
                    Dim rel As String = RKh.GetValue(valueobject).ToString
                    mi1 = exportmenu.DropDownItems.Add(Path.GetFileNameWithoutExtension(rel))
                    mi1.Tag = rel
                    AddHandler mi1.Click, AddressOf OnExportItemClicked
                Next
                End Using
            Next
            kx.Close()

        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Casts the sender back to the menu item and passes its Tag as the export module string to
    ''' ExportCode, with Nothing as the second argument; any failure is only logged.
    ''' </summary>
    Private Sub OnExportItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        Dim mis As ToolStripItem = sender
        Try
            Dim modulo As String = mis.Tag
            ExportCode(modulo, Nothing)
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub


End Class
End Namespace
