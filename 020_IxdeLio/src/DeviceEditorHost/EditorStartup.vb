' Sets up an editor form at startup. It registers the form as the current form, translates and
' configures it, applies the tab-order scheme, and then derives DPI-scaled values into
' ControlRegistry. The module fields hold the exit code, run mode and current descriptor form.
Imports ECTDbClassLibrary.IxdeLioSharedEnumsModule
Imports IxdeLio
Imports DeviceCalibration
Imports DeviceEditorControlRegistry
Imports CanIdEditor

Namespace DeviceEditorHost
Module EditorStartup

    Public ApplicationExitCode As IxdeLioExitCode = IxdeLioExitCode.OkAndStop

    Public RunMode As Integer = 1

    Public CurrentDescriptor As DeviceEditorForm = Nothing

    Public Sub InitializeForm(bfCycleFilling As Form)

        Generico.SharedVars.CurrentForm = bfCycleFilling

        'One-time initialization of the OS specific properties and resources of all SBU forms, following the translation
        Generico.Traduzione_Form_e_Settaggio_Properties_Generali_Form(bfCycleFilling, bfCycleFilling.Name)


        CalibrationImporter.ApplyTabOrderScheme(bfCycleFilling)

        DpiAwareInitialization(bfCycleFilling)


    End Sub

    Private Sub DpiAwareInitialization(bfCycleFilling As Form)

        Dim g As Graphics = bfCycleFilling.CreateGraphics

        ' The scale is the horizontal DPI over 96, so 120 DPI gives 1.25. CInt rounds halves to
        ' even, so 16 and 20 become 20 and 25, while 18 becomes 22 and 26 becomes 32.
        ControlRegistry.ScaleFactor = g.DpiX / 96
        g.Dispose()

        ControlRegistry.RowCount = CInt(16.0 * ControlRegistry.ScaleFactor)

        ControlRegistry.ColumnCount = CInt(18.0 * ControlRegistry.ScaleFactor)

        ControlRegistry.SelectedIndex = CInt(20.0 * ControlRegistry.ScaleFactor)

        ControlRegistry.RetryCount = CInt(26.0 * ControlRegistry.ScaleFactor)


    End Sub

End Module
End Namespace
