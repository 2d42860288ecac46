' Startup routines for the calibration editor. ConfigureApplication builds the shared image lists
' and DefaultFont. LoadSettings reads per-model values for DeviceUtilities.PModel through
' DeviceXmlStore into ApplicationState, CalibrationWindowManager and CalibrationGridModule.
' StartApplication checks the server installation, shows the main form and opens a startup file,
' the last workspace or the editor. Most settings follow one pattern: read a string; when it is
' empty, take a default and hand it to Salva_Settaggi; otherwise convert it and reset out-of-range
' values, handing the reset to Salva_Settaggi too. LoadSettings calls LoadEditorOptions, which
' calls LoadGraphOptions, so one call loads all three groups.
Imports LandaVik.RegistryUtilityModule
Imports TalvaLor
Imports ECTBaseClassLibrary.Calibration
Imports IxneLor.FormAndControlModule
Imports LandaVik.LorneNex
Imports LandaVik.VersionModule
Imports System.Globalization
Imports GallaNor.MathModule
Imports GallaNor.BriraLix
Imports SMcMaster
Imports SMcMaster.TabOrderManager
Imports GallaNor.CommonModuleAC
Imports LandaVik.ECTDeviceFunctions
Imports App.State
Imports App.Security
Imports CalibrationGrid2
Imports DeviceHelpers
Imports Localization2
Imports CalibrationMessaging
Imports CalibrationEditorCore


Namespace App.Data
Partial Module StartupModule

    Sub PreStartup()
    End Sub

    ''' <summary>
    ''' Sets up process-wide resources used by the forms: the chart license, two image lists and
    ''' DefaultFont. The toolbar list reads ApplicationState.ScaleX and ScaleY, so those must
    ''' already hold their final values.
    ''' </summary>
    Sub ConfigureApplication()
        ' Hands the license object to the shared license manager instance, then sets LockLicense,
        ' so the lock applies to the license just set.
        Dim license As New Nevron.NLicense("YOUR-NEVRON-LICENSE-KEY")
        Nevron.NLicenseManager.Instance.SetLicense(license)
        Nevron.NLicenseManager.Instance.LockLicense = True

        'Creating ToolbarImages
        ToolbarImages = New ImageList
        ' The 16-pixel base is scaled per axis and rounded by CInt. For example, ScaleX 1.5 and
        ' ScaleY 1.25 give a 24 by 20 image size.
        ToolbarImages.ImageSize = New Size(CInt(16 * ApplicationState.ScaleX), CInt(16 * ApplicationState.ScaleY))
        ' ImageList addresses images by position, so this Add order fixes each index. piu is 0,
        ' meno is 1 and the final linearizzazione is 26. Inserting or removing an Add shifts every
        ' later index.
        ToolbarImages.Images.Add(My.Resources.piu)
        ToolbarImages.Images.Add(My.Resources.meno)
        ToolbarImages.Images.Add(My.Resources.linearizzazione)
        ToolbarImages.Images.Add(My.Resources.breakpoint)
        ToolbarImages.Images.Add(My.Resources.breakpoint_aggiungi)
        ToolbarImages.Images.Add(My.Resources.breakpoint_aggiungi_n)
        ToolbarImages.Images.Add(My.Resources.BreakPoint_delete)
        ToolbarImages.Images.Add(My.Resources.record)
        ToolbarImages.Images.Add(My.Resources.undo)
        ToolbarImages.Images.Add(My.Resources.spreadsheet_16x16)
        ' graph fills indices 10, 11 and 12, and disable fills 14 through 19. These repeated
        ' entries keep later images at their positions, such as export_icon_16 at 20.
        ToolbarImages.Images.Add(My.Resources.graph)
        ToolbarImages.Images.Add(My.Resources.graph)
        ToolbarImages.Images.Add(My.Resources.graph)
        ToolbarImages.Images.Add(My.Resources._3d_gr)
        ToolbarImages.Images.Add(My.Resources.disable)
        ToolbarImages.Images.Add(My.Resources.disable)
        ToolbarImages.Images.Add(My.Resources.disable)
        ToolbarImages.Images.Add(My.Resources.disable)
        ToolbarImages.Images.Add(My.Resources.disable)
        ToolbarImages.Images.Add(My.Resources.disable)
        ToolbarImages.Images.Add(My.Resources.export_icon_16)
        ToolbarImages.Images.Add(My.Resources.print_printer_32x32)
        ToolbarImages.Images.Add(My.Resources.reload)
        ToolbarImages.Images.Add(My.Resources.back_16x16)
        ToolbarImages.Images.Add(My.Resources.emptyimage)
        ToolbarImages.Images.Add(My.Resources.Table_Selection_Coloumn)
        ToolbarImages.Images.Add(My.Resources.linearizzazione)

        'Creating CompareImages

        CompareImages = New ImageList
        CompareImages.Images.Add(My.Resources.CompareCheck3_disabled)
        CompareImages.Images.Add(My.Resources.CompareCheck3_ING)
        CompareImages.Images.Add(My.Resources.CompareCheck3_BB)
        ' Clone gives DefaultFont its own Font object, so disposing or replacing it leaves
        ' Control.DefaultFont untouched.
        DefaultFont = CType(Control.DefaultFont.Clone, Font)

    End Sub

    ''' <summary>
    ''' Loads the per-model settings into shared state in a fixed sequence, reading under
    ''' DeviceUtilities.PModel and AlterDeviceMode, so both must be set first. Most values are flags
    ''' that accept only 0 or 1. The exceptions are the two key fields, which accept 0 to 2, and the
    ''' binary grid sort direction, which accepts 1 or 2.
    ''' </summary>
    Sub LoadSettings()

        '' check for the number of calibration arrays displayed by the datagridcontrol
        Dim valueexists As String
        Dim bAlterDevice As Boolean = False 'not used for writings, but only readings
        ' The value is read twice: first as a string only to test for emptiness, then again for
        ' the conversion. Only the second read receives bAlterDevice. An empty first read takes
        ' the Else branch, which sets 0 and hands "0" to Salva_Settaggi.
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CDFX", "KeyField")
        If valueexists <> "" Then
            ApplicationState.PrimaryKeyField = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CDFX", "KeyField", bAlterDevice), TalvaLor.Calibration.KeyFieldEnum)

            ' Values outside 0 to 2 are reset to 0 and the reset is handed to Salva_Settaggi. For
            ' example, a stored "5" ends as PrimaryKeyField 0.
            If (ApplicationState.PrimaryKeyField < 0) Or (ApplicationState.PrimaryKeyField > 2) Then
                ApplicationState.PrimaryKeyField = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CDFX", "KeyField", CStr(ApplicationState.PrimaryKeyField))
            End If

        Else
            ApplicationState.PrimaryKeyField = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CDFX", "KeyField", CStr(ApplicationState.PrimaryKeyField))
        End If

        'check for alternate keyfield 3
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ECSX", "KeyField")
        ' Uses the same read, range check and default as the CDFX block above, but from the ECSX
        ' section into SecondaryKeyField. The two key fields are validated and defaulted
        ' independently.
        If valueexists <> "" Then
            ApplicationState.SecondaryKeyField = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ECSX", "KeyField", bAlterDevice), TalvaLor.Calibration.KeyFieldEnum)

            If (ApplicationState.SecondaryKeyField < 0) Or (ApplicationState.SecondaryKeyField > 2) Then
                ApplicationState.SecondaryKeyField = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ECSX", "KeyField", CStr(ApplicationState.SecondaryKeyField))
            End If

        Else
            ApplicationState.SecondaryKeyField = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ECSX", "KeyField", CStr(ApplicationState.SecondaryKeyField))
        End If

        'check for high resolution
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorChildContainer", "Type")
        If valueexists <> "" Then
            ' LayoutMode accepts only 0 or 1. Another number such as 2 is reset to 0 and handed to
            ' Salva_Settaggi, and an empty value takes the Else branch with the same result.
            CalibrationWindowManager.LayoutMode = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorChildContainer", "Type"), Short)

            If (CalibrationWindowManager.LayoutMode <> 0) And (CalibrationWindowManager.LayoutMode <> 1) Then
                CalibrationWindowManager.LayoutMode = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorChildContainer", "Type", CStr(CalibrationWindowManager.LayoutMode))
            End If
        Else
            CalibrationWindowManager.LayoutMode = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorChildContainer", "Type", CStr(CalibrationWindowManager.LayoutMode))
        End If

        'check for alternate tree arrray
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorAlwaysAlternateTreeArray", "Enabled")
        If valueexists <> "" Then
            ' PendingCount is filled from the EditorAlwaysAlternateTreeArray flag with CInt rather
            ' than a Short conversion. Only 0 and 1 survive the check below, and that result
            ' drives the menu check mark after this block.
            CalibrationWindowManager.PendingCount = CInt(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorAlwaysAlternateTreeArray", "Enabled"))

            If (CalibrationWindowManager.PendingCount <> 0) And (CalibrationWindowManager.PendingCount <> 1) Then
                CalibrationWindowManager.PendingCount = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorAlwaysAlternateTreeArray", "Enabled", CStr(CalibrationWindowManager.PendingCount))
            End If

        Else
            CalibrationWindowManager.PendingCount = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorAlwaysAlternateTreeArray", "Enabled", CStr(CalibrationWindowManager.PendingCount))
        End If

        ' Touching My.Forms.MainForm creates the main form's default instance if none exists yet, so
        ' this loader needs that form to be creatable. The menu is checked only when the stored
        ' value is 1.
        My.Forms.MainForm.alternatetreearrayviewmenu2.Checked = (CalibrationWindowManager.PendingCount = 1)

        '' check for sort enable
        DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor", "SortedColumn0", bAlterDevice)
        ' The sort block below runs only when bAlterDevice is still False after the SortedColumn0
        ' read above. That read's returned string is otherwise discarded.
        If bAlterDevice = False Then

            ' An EditorSortEnable value of 1 acts as a one-time request: both sort slots are
            ' reset, then Cancella_Settaggi is called on the key, so a later load skips this
            ' block. Any other value leaves the key alone.
            valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorSortEnable", "Enabled")
            If valueexists <> "" Then
                Dim enabled As Short = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorSortEnable", "Enabled"), Short)
                If enabled = 1 Then
                    Dim sortmode As SortOrder
                    Dim sortedcolumn As Integer
                    sortmode = SortOrder.Ascending
                    'save the sort to the correct column 
                    DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor", "SortMode" & CStr(0).Trim, CStr(sortmode))
                    ' SortMode0 and SortMode1 both receive CStr(SortOrder.Ascending), which VB
                    ' renders as the enum's numeric value "1", not its name.
                    DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor", "SortMode" & CStr(1).Trim, CStr(sortmode))
                    '' the default column is  percentage calibrated value (index = 0)
                    sortedcolumn = 0
                    'save the sort to the correct column
                    DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor", "SortedColumn" & CStr(0).Trim, CStr(sortedcolumn))
                    ' SortedColumn0 and SortedColumn1 both get "0". CStr(0).Trim and CStr(1).Trim
                    ' only produce the key suffixes "0" and "1".
                    DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor", "SortedColumn" & CStr(1).Trim, CStr(sortedcolumn))

                    enabled = 0
                    DeviceXmlStore.Cancella_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorSortEnable", "Enabled")
                End If
            End If
        End If

        '' check for learn options
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Learn", "Enabled")
        ' NewMapLearnLevel keeps only 0 or 1. Both a missing value and any other number become 0,
        ' and that 0 is handed to Salva_Settaggi.
        If valueexists <> "" Then
            ApplicationState.NewMapLearnLevel = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Learn", "Enabled"), Short)

            If (ApplicationState.NewMapLearnLevel <> 0) And (ApplicationState.NewMapLearnLevel <> 1) Then
                ApplicationState.NewMapLearnLevel = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Learn", "Enabled", CStr(ApplicationState.NewMapLearnLevel))
            End If

        Else
            ApplicationState.NewMapLearnLevel = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Learn", "Enabled", CStr(ApplicationState.NewMapLearnLevel))
        End If

        'check for setup map
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SetupMap", "Enabled")
        ' NewMapSetupLevel follows the same rule as the Learn flag: 0 or 1 is kept, and anything
        ' else or nothing becomes 0.
        If valueexists <> "" Then
            ApplicationState.NewMapSetupLevel = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SetupMap", "Enabled"), Short)

            If (ApplicationState.NewMapSetupLevel <> 0) And (ApplicationState.NewMapSetupLevel <> 1) Then
                ApplicationState.NewMapSetupLevel = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SetupMap", "Enabled", CStr(ApplicationState.NewMapSetupLevel))
            End If

        Else
            ApplicationState.NewMapSetupLevel = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SetupMap", "Enabled", CStr(ApplicationState.NewMapSetupLevel))
        End If

        'check for custom map, BuildCustomeMap variables is initialized by DAL
        'manually modified database for enabling this option it is also possible
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CustomMap", "Enabled")
        ' The CustomMap value is read first, then cleared to 0 when CustomCalibrationIsEnabled is
        ' False. That forced 0 passes the range check below, so Salva_Settaggi is not called and
        ' the stored value stays as read.
        If valueexists <> "" Then
            ApplicationState.NewMapCustomLevel = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CustomMap", "Enabled"), Short)

            If CustomCalibrationIsEnabled = False Then
                ApplicationState.NewMapCustomLevel = 0
            End If

            ' With the feature enabled, a stored value such as 3 fails this check, becomes 0 and
            ' is handed to Salva_Settaggi.
            If (ApplicationState.NewMapCustomLevel <> 0) And (ApplicationState.NewMapCustomLevel <> 1) Then
                ApplicationState.NewMapCustomLevel = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CustomMap", "Enabled", CStr(ApplicationState.NewMapCustomLevel))
            End If
        Else
            ApplicationState.NewMapCustomLevel = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CustomMap", "Enabled", CStr(ApplicationState.NewMapCustomLevel))
        End If


        '' check for OK/cancel button
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChange", "Enabled")
        ' ItemCount defaults differently by case. A missing NameAndDateChange value becomes 1,
        ' while a present but out-of-range value such as 7 becomes 0.
        If valueexists <> "" Then
            ApplicationState.ItemCount = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChange", "Enabled"), Short)

            If (ApplicationState.ItemCount <> 0) And (ApplicationState.ItemCount <> 1) Then
                ApplicationState.ItemCount = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChange", "Enabled", CStr(ApplicationState.ItemCount))
            End If
        Else
            ApplicationState.ItemCount = 1
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChange", "Enabled", CStr(ApplicationState.ItemCount))
        End If

        '' check for confirmation
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChangeConfirmationRequest", "Enabled")
        ' NameAndDateChangeConfirm uses the same split as ItemCount: a missing value gives 1 and
        ' an invalid one gives 0.
        If valueexists <> "" Then
            ApplicationState.NameAndDateChangeConfirm = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChangeConfirmationRequest", "Enabled"), Short)

            If (ApplicationState.NameAndDateChangeConfirm <> 0) And (ApplicationState.NameAndDateChangeConfirm <> 1) Then
                ApplicationState.NameAndDateChangeConfirm = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(ApplicationState.NameAndDateChangeConfirm))
            End If
        Else
            ApplicationState.NameAndDateChangeConfirm = 1
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "NameAndDateChangeConfirmationRequest", "Enabled", CStr(ApplicationState.NameAndDateChangeConfirm))
        End If

        'check for always updating textbox caption
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CompareAlways", "Enabled")
        ' The CompareAlways flag lands in SaveStep. A missing or invalid value both give 0.
        If valueexists <> "" Then
            ApplicationState.SaveStep = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CompareAlways", "Enabled"), Short)

            If (ApplicationState.SaveStep <> 0) And (ApplicationState.SaveStep <> 1) Then
                ApplicationState.SaveStep = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CompareAlways", "Enabled", CStr(ApplicationState.SaveStep))
            End If
        Else
            ApplicationState.SaveStep = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "CompareAlways", "Enabled", CStr(ApplicationState.SaveStep))
        End If


        '' check for Information Area
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowInfoArea", "Enabled")
        ' The ShowInfoArea flag lands in DataVersion. Only 0 and 1 are kept, and the default is 0.
        If valueexists <> "" Then
            ApplicationState.DataVersion = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowInfoArea", "Enabled"), Short)

            If (ApplicationState.DataVersion <> 0) And (ApplicationState.DataVersion <> 1) Then
                ApplicationState.DataVersion = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowInfoArea", "Enabled", CStr(ApplicationState.DataVersion))
            End If
        Else
            ApplicationState.DataVersion = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowInfoArea", "Enabled", CStr(ApplicationState.DataVersion))
        End If

        '' check if the selected DEVICE supports the array info
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowArrayInfo", "Enabled")
        ' ShowArrayInfo keeps 0 or 1 and otherwise falls back to 0, which is handed to
        ' Salva_Settaggi.
        If valueexists <> "" Then
            ApplicationState.ShowArrayInfo = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowArrayInfo", "Enabled"), Short)

            If (ApplicationState.ShowArrayInfo <> 0) And (ApplicationState.ShowArrayInfo <> 1) Then
                ApplicationState.ShowArrayInfo = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowArrayInfo", "Enabled", CStr(ApplicationState.ShowArrayInfo))
            End If
        Else
            ApplicationState.ShowArrayInfo = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ShowArrayInfo", "Enabled", CStr(ApplicationState.ShowArrayInfo))
        End If


        '' check for SwapAxes feature (interchang between "Intensity" - "Microstain" - "Percentage" --> X axis and "Temperature" --> Y axis)
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapCurveAxes", "Enabled")
        ' The SwapCurveAxes flag is held in PageIndex. Only 0 and 1 are accepted, and the default
        ' is 0.
        If valueexists <> "" Then
            ApplicationState.PageIndex = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapCurveAxes", "Enabled"), Short)

            If (ApplicationState.PageIndex <> 0) And (ApplicationState.PageIndex <> 1) Then
                ApplicationState.PageIndex = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapCurveAxes", "Enabled", CStr(ApplicationState.PageIndex))
            End If
        Else
            ApplicationState.PageIndex = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapCurveAxes", "Enabled", CStr(ApplicationState.PageIndex))
        End If

        '' check for SwapAxes feature (Pressure on X axis and Temperature on Y)
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapMapAxes", "Enabled")
        ' The SwapMapAxes flag is held in MaxIterations. Only 0 and 1 are accepted, and the
        ' default is 0.
        If valueexists <> "" Then
            ApplicationState.MaxIterations = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapMapAxes", "Enabled"), Short)

            If (ApplicationState.MaxIterations <> 0) And (ApplicationState.MaxIterations <> 1) Then
                ApplicationState.MaxIterations = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapMapAxes", "Enabled", CStr(ApplicationState.MaxIterations))
            End If
        Else
            ApplicationState.MaxIterations = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "SwapMapAxes", "Enabled", CStr(ApplicationState.MaxIterations))
        End If

        '' check for binary edit grid sort
        valueexists = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "BinaryValueEditGrid", "SortDirection")
        ' BinaryEditSortDirection is the one setting here whose valid values are 1 and 2 instead
        ' of 0 and 1. Both a missing value and anything else, including 0, become 2.
        If valueexists <> "" Then
            ApplicationState.BinaryEditSortDirection = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "BinaryValueEditGrid", "SortDirection"), Short)

            If (ApplicationState.BinaryEditSortDirection <> 1) And (ApplicationState.BinaryEditSortDirection <> 2) Then
                ApplicationState.BinaryEditSortDirection = 2
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "BinaryValueEditGrid", "SortDirection", CStr(ApplicationState.BinaryEditSortDirection))
            End If
        Else
            ApplicationState.BinaryEditSortDirection = 2
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "BinaryValueEditGrid", "SortDirection", CStr(ApplicationState.BinaryEditSortDirection))
        End If

        ' ZoomLevel is not read from the store; each call of LoadSettings sets it to 1.
        ApplicationState.ZoomLevel = 1

        SettingsIO.SettingsLoader.LoadAll()
        SettingsIO.SettingsLoader.LoadAll()
        ' LoadEditorOptions in turn calls LoadGraphOptions, so after this line the editor and
        ' graph settings are loaded as well.
        LoadEditorOptions()

        Try
            ' Any exception from the registry read or the Short conversion goes to SuperDebugPrint
            ' and sets LanguageIndex to 0. A missing or unreadable entry therefore behaves like
            ' language 0.
            ApplicationState.LanguageIndex = CType(GetECTClientSettingRegistryValue(False, "Default Language", 0), Short)
        Catch exp As Exception
            SuperDebugPrint(exp.Message)
            ApplicationState.LanguageIndex = 0
        End Try

        ' DefaultLanguageFlag is 1 exactly when LanguageIndex is 0, including the fallback from
        ' the Catch above.
        If ApplicationState.LanguageIndex = 0 Then
            ApplicationState.DefaultLanguageFlag = 1
        Else
            ApplicationState.DefaultLanguageFlag = 0
        End If
        ' Str puts a leading space before non-negative numbers and Trim removes it. Index 3
        ' becomes " 3" and then "L3", and index 0 gives "L0".
        ApplicationState.LanguageCode = "L" & Trim(Str(ApplicationState.LanguageIndex))
        CalibrationGridModule.NodesVisible = True

    End Sub

    ''' <summary>
    ''' Loads the editor flags and the two array-change confirmation flags, then calls
    ''' LoadGraphOptions as its last step. It reads under the same PModel and AlterDeviceMode as
    ''' LoadSettings, which calls it.
    ''' </summary>
    Sub LoadEditorOptions()
        ' check for Editor Show Break Point
        Dim valueEnabled As String

        valueEnabled = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorShowAllBP", "Enabled")
        If valueEnabled <> "" Then
            ' CalibrationStepSize takes the EditorShowAllBP flag. 0 and 1 are kept, and other
            ' numbers are reset to 0 and handed to Salva_Settaggi.
            CalibrationGridModule.CalibrationStepSize = CType(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorShowAllBP", "Enabled"), Short)

            If (CalibrationGridModule.CalibrationStepSize <> 0) And (CalibrationGridModule.CalibrationStepSize <> 1) Then
                CalibrationGridModule.CalibrationStepSize = 0
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorShowAllBP", "Enabled", CStr(CalibrationGridModule.CalibrationStepSize))
            End If
        Else
            CalibrationGridModule.CalibrationStepSize = 0
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorShowAllBP", "Enabled", CStr(CalibrationGridModule.CalibrationStepSize))
        End If


        ' Check for Dynamic Edit Point
        valueEnabled = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor_Dynamic_Edit_Point", "Enabled")
        ' Matching is by exact string: "1" enables and "0" disables. Anything else, including an
        ' empty read or " 1" with a space, disables and hands "0" to Salva_Settaggi.
        Select Case valueEnabled
            Case "1"
                CalibrationGridModule.EditPointEnabled = True

            Case "0"
                CalibrationGridModule.EditPointEnabled = False

            Case Else
                CalibrationGridModule.EditPointEnabled = False

                Call DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor_Dynamic_Edit_Point", "Enabled", "0")

        End Select


        'check for ConfirmCalibrationArrayChange_Online
        valueEnabled = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ConfirmCalibrationArrayChange_Online", "Enabled")
        ' A present value is compared directly with "1", so "2" or "true" give False without any
        ' reset. Only a missing value defaults to True and is handed to Salva_Settaggi through
        ' BoolToInt01. Index 1 holds the online flag and index 0 the offline one below.
        If valueEnabled <> "" Then
            CalibrationGridModule.ItemFlags(1) = (DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ConfirmCalibrationArrayChange_Online", "Enabled") = "1")
        Else
            CalibrationGridModule.ItemFlags(1) = True
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ConfirmCalibrationArrayChange_Online", "Enabled", CStr(BoolToInt01(CalibrationGridModule.ItemFlags(1))))
        End If

        'check for ConfirmCalibrationArrayChange_Offline
        valueEnabled = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ConfirmCalibrationArrayChange_Offline", "Enabled")
        If valueEnabled <> "" Then
            CalibrationGridModule.ItemFlags(0) = (DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ConfirmCalibrationArrayChange_Offline", "Enabled") = "1")
        Else
            CalibrationGridModule.ItemFlags(0) = True
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "ConfirmCalibrationArrayChange_Offline", "Enabled", CStr(BoolToInt01(CalibrationGridModule.ItemFlags(0))))
        End If

        ' Graph options are loaded as part of every LoadEditorOptions call, after the editor
        ' flags.
        LoadGraphOptions()

    End Sub
    ''' <summary>
    ''' Fills the GraphSettings colors and line thickness, plus the 3D and 2D chart alignment flags.
    ''' Colors are parsed with Val, which reads the leading number and ignores what follows. For
    ''' example, "255px" gives 255 and "abc" gives 0.
    ''' </summary>
    Sub LoadGraphOptions()

        '' Check for EditorGraphBackColor
        Dim valueGraph As String
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "BackColor")
        ' A missing color defaults to a QBColor palette entry, and the resulting integer, not the
        ' palette index, is handed to Salva_Settaggi.
        If valueGraph <> "" Then
            GraphSettings.background_color = CInt(Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "BackColor")))
        Else
            GraphSettings.background_color = QBColor(15)
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "BackColor", CStr(GraphSettings.background_color))
        End If

        '' Check for EditorGraphGridColor
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "GridColor")
        If valueGraph <> "" Then
            GraphSettings.Grid_color = CInt(Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "GridColor")))
        Else
            GraphSettings.Grid_color = QBColor(7)
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "GridColor", CStr(GraphSettings.Grid_color))
        End If

        '' Check for EditorGraphLinesColor
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "LinesColor")
        If valueGraph <> "" Then
            GraphSettings.llines_color = CInt(Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "LinesColor")))
        Else
            GraphSettings.llines_color = QBColor(9)
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "LinesColor", CStr(GraphSettings.llines_color))
        End If

        ' Check for EditorGraphHLineColor
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "HLineColor")
        If valueGraph <> "" Then
            GraphSettings.hline_color = CInt(Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "HLineColor")))
        Else
            GraphSettings.hline_color = QBColor(12)
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "HLineColor", CStr(GraphSettings.hline_color))
        End If

        '' Check for EditorGraphHLineThickness
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "HLineThickness")
        If valueGraph <> "" Then
            ' Thickness uses CShort instead of Val, so a non-numeric value throws
            ' InvalidCastException rather than becoming 0. "2.5" rounds to 2 under VB's
            ' round-half-to-even conversion.
            GraphSettings.hline_thickness = CShort(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "HLineThickness"))
        Else
            GraphSettings.hline_thickness = 2
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "HLineThickness", CStr(GraphSettings.hline_thickness))
        End If

        '' Check for EditorGraphCursorColor
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "CursorColor")
        If valueGraph <> "" Then
            GraphSettings.cursor_color = CInt(Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "CursorColor")))
        Else
            ' CursorColor and LinesColor default to the same QBColor entry, and HLineColor and
            ' CurrentValueColor share another.
            GraphSettings.cursor_color = QBColor(9)
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "CursorColor", CStr(GraphSettings.cursor_color))
        End If

        '' Check for EditorGraphCurrentValueColor
        valueGraph = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "CurrentValueColor")
        If valueGraph <> "" Then
            GraphSettings.currentvalue_color = CInt(Val(DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "CurrentValueColor")))
        Else
            GraphSettings.currentvalue_color = QBColor(12)
            DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "EditorGraph", "CurrentValueColor", CStr(GraphSettings.currentvalue_color))
        End If


        '' check for 3D chart alignment
        '' Vertical variable is "misused", but usage is:
        '' Vertical = true(1)  -->     3d-graph in upper screen
        '' Vertical = false(0) -->     3d-graph in below screen
        Dim value As String = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor_3DChart_Alignment", "Vertical")
        ' The 3D alignment defaults to True. When the value is missing or is anything other than
        ' "1" or "0", "1" is handed to Salva_Settaggi.
        Select Case value
            Case "1"
                VerticalChart3DAligned = True
            Case "0"
                VerticalChart3DAligned = False
            Case Else
                VerticalChart3DAligned = True
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor_3DChart_Alignment", "Vertical", "1")
        End Select

        Dim abc As String

        abc = DeviceXmlStore.Carica_SingoloSettaggio(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor_2DChart_Alignment", "Vertical")

        ' The 2D alignment defaults the other way: missing or unrecognised values give False and
        ' hand "0" to Salva_Settaggi. The Exit Sub in the known cases ends the method where
        ' falling out of the Select would.
        Select Case abc
            Case "1"
                Scan2DchartUpperAlignement = True
                Exit Sub
            Case "0"
                Scan2DchartUpperAlignement = False
                Exit Sub
            Case Else
                Scan2DchartUpperAlignement = False
                DeviceXmlStore.Salva_Settaggi(DeviceManagement, AlterDeviceMode, DeviceUtilities.PModel, "Editor_2DChart_Alignment", "Vertical", "0")
        End Select

    End Sub
    ''' <summary>
    ''' Puts window-manager, flag and array state back to fixed starting values without reading any
    ''' settings.
    ''' </summary>
    Sub ResetRuntimeState()
        CalibrationWindowManager.LastOnlineStatus = 0
        CalibrationWindowManager.LastServerAccessible = True
        ' Index3D is set to -1, which is outside any zero-based index.
        CalibrationFlags.Index3D = -1
        AppOptions.CalibrationManager.XmlFiltersEnabled = True
        ContentArray = New ContenutoArray(4)
        ' VB array bounds are inclusive upper bounds, so Color(4, 2, 2) allocates 5 × 3 × 3 = 45
        ' elements, each holding the default Color value.
        ApplicationState.PixelColors = New Color(4, 2, 2) {}
    End Sub

    Sub UpdateStatusBarUser()
        ' Builds a padded " label: model " text. For example, label "User" and model "M1" give "
        ' User: M1 ". The label from GetMenuItemText is trimmed first, and status bar item 0 must
        ' already exist.
        My.Forms.MainForm.StatusBar.Items.Item(0).Text = " " & MenuTextHelper.GetMenuItemText("frmMDI", "STATUSBAR_USER", Nothing).Trim & ": " & DeviceUtilities.PModel & " "
        My.Forms.MainForm.StatusBar.Items.Item(0).AutoSize = True
        My.Forms.MainForm.StatusBar.Items.Item(0).Visible = True
    End Sub

    Sub StartApplication()
        Dim NumberFormat As NumberFormatInfo
        Dim Class_tmp As String
        Dim MinVersion As ECTVersion

        NumberFormat = New CultureInfo("", True).NumberFormat
        ' An empty Class registry value stops the application through End, which ends the process
        ' at once, before any form is shown and without form closing events.
        Class_tmp = GetEcuComServerRegistryValue("Class")
        If Class_tmp = "" Then
            MsgBox("Can't find 'ECServer TCP/IP'!" & vbCrLf & "Install ECServer TCP/IP application.", MsgBoxStyle.Critical, "Error")
            End
        End If


        MinVersion = DeviceDatabaseEvolutionVersion()

        ' The 32-bit DLL check runs only when VersioneMaggioreOUguale_Main accepts MinVersion
        ' against 4.12.0.0. Otherwise startup continues without that check.
        If VersioneMaggioreOUguale_Main(MinVersion, New ECTVersion With {.Major = 4, .Minor = 12, .Build = 0, .Revision = 0}) Then


            ' Remotable32Agent must already be assigned, because its interface method is called
            ' directly here. A False result ends the process the same way as the missing server
            ' above.
            If Remotable32Agent.FunctionExists_in_32bit_DLL("EcbClientDll.dll", "ecbObj_setCommIntefaceSettings") = False Then
                MsgBox("This version of ECT requires the ECServer TCP/IP 2.7.0 or higher.", MsgBoxStyle.Critical, "Error")
                End
            End If

        End If

        ' The form is shown before the menu font and Start1 text are applied, and before any file
        ' or workspace is opened.
        My.Forms.MainForm.Show()

        SettaFontMenu(My.Forms.MainForm, False, ApplicationState.LanguageFont)

        My.Forms.MainForm.Start1.SetText()


        '' the main form is analysing if there is a model file to open
        '' through the commandline or via drag and drop into the ECT desktop's icon
        If StartupFilePath <> "" Then
            ' The primary descriptor is imported before the secondary one. SecondaryStartupFile is
            ' ignored unless StartupFilePath is also non-empty.
            ReportServices.WorkspaceState.ImportDeviceDescriptor(StartupFilePath)
            If SecondaryStartupFile <> "" Then
                ReportServices.WorkspaceState.ImportDeviceDescriptor(SecondaryStartupFile)
            End If

            ' The editor is opened only when no non-reference calibration windows exist after the
            ' import. When OpenCalibrationEditor returns False, ApplyPanelLayout shows the start
            ' panel instead.
            If CalibrationWindowManager.CountNonReferenceWindows() = 0 Then
                If Not AppOptions.CalibrationManager.OpenCalibrationEditor() Then
                    ApplyPanelLayout()
                End If
            End If

        ElseIf CalibrationBridge.CalibrationFlagNine Then

            '' this portion of code is loading the last session mode file
            ReportServices.WorkspaceState.ImportWorkspace()

            ' This branch is reached only with no startup file and CalibrationFlagNine set. The
            ' workspace import is followed by the same window-count check as above.
            If CalibrationWindowManager.CountNonReferenceWindows() = 0 Then
                If Not AppOptions.CalibrationManager.OpenCalibrationEditor() Then
                    ApplyPanelLayout()
                End If
            End If
        Else

            ' With neither a startup file nor the flag, the editor is attempted without counting
            ' windows first, with the same fallback.
            If Not AppOptions.CalibrationManager.OpenCalibrationEditor() Then
                ApplyPanelLayout()
            End If

        End If

        '' enabling the menu's function and voices
        My.Forms.MainForm.Enabled = True

        ' CalibrationCounterTwo advances from 1 to 2 only; any other value is left as it is.
        If CalibrationBridge.CalibrationCounterTwo = 1 Then
            CalibrationBridge.CalibrationCounterTwo = 2
        End If

        ' ExportPending is set right before ExportWorkspace, so the export sees it as True.
        ReportServices.WorkspaceState.ExportPending = True
        ReportServices.WorkspaceState.ExportWorkspace()

        ' The three session timers start only after the main form is enabled and the workspace has
        ' been exported.
        CalibrationSession.IconBlinkTimer.Start()
        CalibrationSession.ServerCheckTimer.Start()
        CalibrationSession.ChartingCheckTimer.Start()
        ' The main timer runs the periodic work these stopwatches pace (online state, static tables, window messages);
        ' nothing else starts it.
        My.Forms.MainForm.MainTime.Enabled = True

        ' The device toolbar is enabled last, once the timers are running.
        My.Forms.MainForm.MainToolStripDev.Enabled = True
    End Sub

    ''' <summary>
    ''' Collapses the first two rows of ContainerSContainer to height 0 and gives the third a height
    ''' of 100, then shows Start1 with its selection layout and passes -1 to SetOptions. DoEvents
    ''' lets queued window messages, such as paint and input, run before the method returns, so
    ''' event handlers can execute inside this call.
    ''' </summary>
    Sub ApplyPanelLayout()
        My.Forms.MainForm.ContainerSContainer.RowStyles(0).Height = 0
        My.Forms.MainForm.ContainerSContainer.RowStyles(1).Height = 0
        My.Forms.MainForm.Start1.Visible = True
        My.Forms.MainForm.Start1.SelectionLayout.Visible = True
        My.Forms.MainForm.Start1.SetOptions(-1)
        My.Forms.MainForm.ContainerSContainer.RowStyles(2).Height = 100
        My.Forms.MainForm.ContainerSContainer.Refresh()
        My.Application.DoEvents()
    End Sub


    Sub SetTabOrder(controlname As System.Windows.Forms.Control)
        Dim taborder As TabOrderManager
        Dim tabscheme As TabScheme

        ' Builds a TabOrderManager for the given control and applies the AcrossFirst scheme in one
        ' call. The manager is not kept afterwards.
        tabscheme = TabScheme.AcrossFirst
        taborder = New TabOrderManager(controlname)
        taborder.SetTabOrder(tabscheme)
    End Sub

End Module
End Namespace
