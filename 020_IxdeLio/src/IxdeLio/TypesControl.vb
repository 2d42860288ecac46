' Edits one calibration type descriptor, the CalibrationTypes row at the current position of
' TypesNavigator's binding source, and runs descriptor-level commands: A2L import, descriptor
' import, add, rename, delete and CSV export, and picking the ELF variable a descriptor starts
' from. Field handlers take the current DataRowView's row, write the edited value back through
' CalibrationImporter helpers, then recolour the fields and refresh the validation panel and
' descriptors grid. The selector address, size and value boxes are checked against the other
' descriptors of the same category: red for invalid input, orange for a mismatch with the
' category, and the window colour otherwise. Handlers share state through
' DeviceContext.ActiveDevice.CurrentDevice, the registry flags EditorFlagTypesBound and
' EditingAllowed, and the elfo object.
Imports System.Text

Imports LandaVik.StringModule
Imports LandaVik.LorneNex

Imports IxneLor
Imports IxneLor.FormAndControlModule

Imports GallaNor.CommonModuleAC
Imports GallaNor.MathModule

Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.CymeTix
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary.ECTDeviceValidationModule


Namespace IxdeLio
''' <summary>
''' This control edits the CalibrationTypes row at the navigator's current position. Most handlers
''' do nothing until the device database is open and checked, and until EditorFlagTypesBound is set.
''' </summary>
Public Class TypesControl

    ''' <summary>
    ''' The VisibleChanged handler sets this to white when editing is allowed on an ELF-oriented
    ''' device, and to the system control colour otherwise; nothing in this class applies it.
    ''' </summary>
    Public BackGroundColorFor_TYPE_VARIABLE_NAME As Color


    ''' <summary>
    ''' Builds the designer controls, applies the importer's tab order and localizes the texts under
    ''' the frmDeviceEditor key. It then reads command captions keyed by the host's
    ''' CurrentDescriptor name, so that descriptor must exist before this control is created.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()

        DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)

        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        TypesNavigator.Visible = True


        ' Each caption is looked up by the host descriptor's name and a fixed key, while the two
        ' tooltips below come from the shared application and common menus in the selected
        ' language.
        ImportaA2L.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD43")
        EsportaADES.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD40")
        ImportDescriptor.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD42")
        ExportDescriptorToCSVFile.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "CMD49")
        AggiungiNuovoDescrittore.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD")
        DeleteDescriptor.Text = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE")

        ToolTip1.SetToolTip(TYPE_MAXSIZE, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "TYPE_MAXSIZE"))
        ToolTip1.SetToolTip(TYPE_RELATEDEXTENSION, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "CUSTOMCALIBRATIONEXTENSIONCHANGE"))

    End Sub

    ''' <summary>
    ''' Imports an A2L file into the device database. It goes on only when a file was chosen and the
    ''' ELF step was confirmed. The host is then locked and a progress bar shown while the importer
    ''' writes a report header and imports. The counts gathered in mytail decide which parts of the
    ''' GUI are rebuilt before the host is unlocked.
    ''' </summary>
    Private Sub ImportaA2L_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportaA2L.Click
        Dim a2lf As String = ""
        ' Nothing is changed when no file is chosen.
        If Not ASAP2Import.GetA2LFileNAme(a2lf) Then Return

        Dim mytail As New DeviceCalibration.CalibrationImporter.ImportCounter()
        Dim report As New StringBuilder

        Dim buildOldDescriptorVariableName As Boolean

        ' ConfirmAndLoadElf also fills buildOldDescriptorVariableName, which is passed on to both
        ' the report scope and the import itself.
        If Not DeviceCalibration.CalibrationImporter.ConfirmAndLoadElf(buildOldDescriptorVariableName) Then Return

        ' The host is disabled and its tabs hidden while the import rewrites the tables; the same
        ' properties are restored in reverse order at the end of this handler.
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False
        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.Visible = False
        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Maximum = 100
        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Value = 0
        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = True
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Info.Refresh()

        DeviceCalibration.CalibrationImporter.SelectAllChannels()

        DeviceCalibration.CalibrationImporter.WriteImportStart(report)
        DeviceCalibration.CalibrationImporter.WriteTargetDescriptor(report)
        DeviceCalibration.CalibrationImporter.WriteImportScope(report, buildOldDescriptorVariableName)

        ' mytail is filled here with the per-outcome counts that every later step reads.
        ASAP2Import.ImportA2lToDatabase(report, a2lf, False, True, buildOldDescriptorVariableName, mytail)

        ' In slave mode neither the summary message nor the report's job end entry is written.
        If Not SharedVars.SlaveMode Then
            ' Str puts a leading space before non-negative numbers and Trim removes it, so a total
            ' of 12 is passed as "12" in the first message argument.
            Dim obj() As String = {Trim(Str(mytail.TotalCount())), ""}
            Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 59, obj)

            DeviceCalibration.CalibrationImporter.WriteJobEnd(report)
        End If


        ' The GUI flow that follows added memory variables runs only when the import created new
        ' ones.
        If mytail.NewVariablesCount() > 0 Then
            DeviceCalibration.CalibrationImporter.AggiornaFlussoGUIDopoAggiuntaVarMem(mytail)
        End If


        ' Any deleted, skipped, erroneous, warned or updated item means existing calibration rows
        ' may differ, so the five listed tables are refreshed and every array-group view is
        ' rebuilt. Or does not short-circuit, so all five counts are evaluated.
        If mytail.DeletedCount() > 0 Or mytail.SkippedCount() > 0 Or mytail.ErrorCount() > 0 Or mytail.WarningCount() > 0 Or mytail.UpdatedCount() > 0 Then
            Dim varianteReport As New List(Of String)(New String() {"CalibrationValues", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationMaps", "CalibrationCuboids"})
            DeviceCalibration.CalibrationImporter.RefreshChangedTables(varianteReport, mytail)

            DeviceCalibration.CalibrationImporter.AggiornaInterfacciaGraficaDopoImportGrossoValoriSuTabella()

            ' Each main control from the registry is paired with the table it shows: curves, maps,
            ' cuboids and shared axes.
            DeviceCalibration.CalibrationImporter.RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetCurvesMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"))
            DeviceCalibration.CalibrationImporter.RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetMapsMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"))
            DeviceCalibration.CalibrationImporter.RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetCuboidsMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"))
            DeviceCalibration.CalibrationImporter.RefreshArrayGroups(DeviceEditorControlRegistry.ControlRegistry.GetSharedAxesMain(), DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"))
        End If

        ' The progress bar is hidden and the host unlocked in the reverse order of the locking
        ' above.
        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = False
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Info.Refresh()
        DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.Visible = True
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True
    End Sub


    ''' <summary>
    ''' Passes True to the importer's ImportDescriptor; adding a new descriptor uses the same
    ''' routine with False.
    ''' </summary>
    Private Sub ImportDescriptor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ImportDescriptor.Click
        DeviceCalibration.CalibrationImporter.ImportDescriptor(True)
    End Sub

    Private Sub DeleteDescriptor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteDescriptor.Click
        DeleteDescriptor_CommandGivenByUIUser_Step1()
    End Sub

    ''' <summary>
    ''' Every change to the code box saves the descriptor at once, with none of the open-database or
    ''' binding checks that the other handlers use.
    ''' </summary>
    Private Sub TYPE_CODE_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_CODE.TextChanged
        DeviceCalibration.CalibrationImporter.SalvataggioDescrittore()
    End Sub

    ''' <summary>
    ''' Renames the active descriptor and every reference to it. The user is prompted until the name
    ''' passes NomeErrato, differs from the old name and matches no existing CalibrationTypes ID;
    ''' cancelling the prompt leaves everything untouched. The row is renamed, every
    ''' CalibrationTypeID column in the data set is rewritten, the change flag is raised and the
    ''' descriptor saved.
    ''' </summary>
    Private Sub RenameDescriptor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RenameDescriptor.Click
        Dim r As Boolean
        Dim obj() As String
        Dim newName As String

        Dim oldName As String = DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo


        Dim InputIsOK As Boolean = False
        Do
            ' The inner loop repeats until the input is acceptable on its own. obj is reset to an
            ' empty argument list before each prompt, and the old name is offered as the default
            ' text.
            Do
                obj = {}
                newName = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 4, obj, oldName, "", r)
                If r Then Exit Sub
                If Not NomeErrato(newName) And newName <> oldName Then
                    Exit Do
                End If
            Loop

            InputIsOK = True

            ' The outer loop checks the candidate against all existing IDs. A clash sends the user
            ' back to the prompt, so renaming A to an existing B asks again.
            For Each thisRow As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                If CType(thisRow("ID"), String) = newName Then
                    InputIsOK = False
                    Exit For
                End If
            Next

            If InputIsOK Then
                Exit Do
            End If

        Loop

        ' The control stays disabled until the rename has been written and saved.
        Me.Enabled = False

        ' The descriptor row is read at the binding source's Position through the registry's Types
        ' control, not through Current.
        Dim mydescriptor As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView).Row
        mydescriptor.Item("ID") = newName

        ' Every table with a CalibrationTypeID column is scanned, and matches against oldName
        ' ignore case: references stored as "abc" or "ABC" both become newName. The duplicate
        ' check above used the = operator instead.
        For Each mytable As DataTable In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables
            For Each mycolumn As DataColumn In mytable.Columns
                If mycolumn.ColumnName = "CalibrationTypeID" Then
                    For t As Integer = 0 To mytable.Rows.Count - 1
                        If String.Compare(CType(mytable.Rows(t).Item(mycolumn), String), oldName, StringComparison.OrdinalIgnoreCase) = 0 Then
                            mytable.Rows(t).Item(mycolumn) = newName
                        End If
                    Next
                End If
            Next

        Next


        ' The change is declared on the device before the importer updates its change flag and
        ' refreshes.
        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()

        ' NomeDesAttivo still held oldName up to here. It is cleared only after every reference
        ' has been rewritten, and just before the save.
        DeviceContext.ActiveDevice.CurrentDevice.NomeDesAttivo = ""
        DeviceCalibration.CalibrationImporter.SalvataggioDescrittore()


        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Adds a new descriptor through the same importer routine, with False where
    ''' ImportDescriptor_Click passes True.
    ''' </summary>
    Private Sub AggiungiNuovoDescrittore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AggiungiNuovoDescrittore.Click
        DeviceCalibration.CalibrationImporter.ImportDescriptor(False)
    End Sub

    ''' <summary>
    ''' The translation key is LISTCATEGORY followed by the trimmed category text, so the text " 3"
    ''' looks up LISTCATEGORY3.
    ''' </summary>
    Private Sub TYPE_CATEGORY_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_CATEGORY.TextChanged
        TYPE_CATEGORY_TRANSLATION.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTCATEGORY" & Trim(TYPE_CATEGORY.Text))
    End Sub

    ''' <summary>
    ''' The navigator text holds a 1-based record number: typing 3 moves the binding source to
    ''' Position 2 and saves the descriptor. Text that CInt cannot convert throws, is only logged by
    ''' the catch, and leaves the position unchanged.
    ''' </summary>
    Private Sub Types_Navigator_Text_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Types_Navigator_Text.TextChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            Try
                If TypesNavigator.BindingSource IsNot Nothing Then
                    DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position = CInt(Types_Navigator_Text.Text) - 1
                    DeviceCalibration.CalibrationImporter.SalvataggioDescrittore()
                End If
            Catch
                SuperDebugPrint("catch")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Enter applies the max size only when the box is enabled and editable; other keys do nothing
    ''' here.
    ''' </summary>
    Private Sub TYPE_MAXSIZE_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TYPE_MAXSIZE.KeyDown
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If e.KeyCode = Keys.Enter Then
                If TYPE_MAXSIZE.Enabled And Not TYPE_MAXSIZE.ReadOnly Then TYPE_MAXSIZE_ApplyChanges()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Writes the max size box into the current row. When BindTextBoxValue returns True, it reruns
    ''' the size calculation with the host disabled. Enter, loss of focus and the size calculator
    ''' button all use it, and every path ends by recolouring the row and refreshing the validation
    ''' panel and grid.
    ''' </summary>
    Sub TYPE_MAXSIZE_ApplyChanges()
        Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

        If DeviceCalibration.CalibrationImporter.BindTextBoxValue(thisRow, TYPE_MAXSIZE, False, "", False, False) Then
            DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False
            LailForzatusCalculus()
            DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True
        End If

        ' Current is read again after the recalculation, so the colours go to the row the binding
        ' source holds once validation has run.
        thisRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

        DeviceCalibration.CalibrationImporter.ApplyTypeValidationColors(thisRow)

        DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
        DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()
    End Sub
    
    'questo serve per lanciare il calcolo della calibration type size
    Private Shared Sub LailForzatusCalculus()
        ' The descriptor is saved before any validation. For a device that is not ELF-oriented,
        ' the save is all that happens.
        DeviceCalibration.CalibrationImporter.SalvataggioDescrittore()

        Dim cd As Date

        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            DeviceCalibration.CalibrationImporter.EnableAutomaticValidation()
            ' Only the returned ELF name is used; the date filled into cd is not read.
            Dim thisELFestName As String = DeviceContext.ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(cd)
            Dim IsFake As Boolean = False
            ElfSymbolValidation.ElfValidationWorkflow.RunWithControlsDisabled(thisELFestName, False, "", IsFake)
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub
    
    ''' <summary>
    ''' Leaving the box applies the same change as Enter, under the same guards.
    ''' </summary>
    Private Sub TYPE_MAXSIZE_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_MAXSIZE.LostFocus
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TYPE_MAXSIZE.Enabled And Not TYPE_MAXSIZE.ReadOnly Then TYPE_MAXSIZE_ApplyChanges()
        End If
    End Sub

    ''' <summary>
    ''' Typing binds the text on each change and recolours at once, but does not rerun the size
    ''' calculation; that waits for Enter or loss of focus. The fifth argument to BindTextBoxValue
    ''' is True here and False in TYPE_MAXSIZE_ApplyChanges.
    ''' </summary>
    Private Sub TYPE_MAXSIZE_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_MAXSIZE.TextChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TYPE_MAXSIZE.Enabled And Not TYPE_MAXSIZE.ReadOnly Then
                Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

                If DeviceCalibration.CalibrationImporter.BindTextBoxValue(thisRow, TYPE_MAXSIZE, False, "", True, False) Then
                End If


                DeviceCalibration.CalibrationImporter.ApplyTypeValidationColors(thisRow)
                DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
                DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()

            End If
        End If
    End Sub
    
    ''' <summary>
    ''' An address edit only recolours the row and refreshes the panel and grid; this handler writes
    ''' nothing to the row itself.
    ''' </summary>
    Private Sub TYPE_ADDRESS_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_ADDRESS.TextChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
            DeviceCalibration.CalibrationImporter.ApplyTypeValidationColors(thisRow)

            DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
            DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()

        End If
    End Sub
    
    ''' <summary>
    ''' Runs each time the control shows or hides while the database is open and the control is
    ''' enabled. It sets field visibility and the variable name colour and tooltip from the device's
    ''' ELF orientation and editing permission, then recolours the current row.
    ''' </summary>
    Private Sub TypesControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If Me.Enabled = False Then Exit Sub

        ' Max size applies only to ELF-oriented devices, so its label and box are hidden
        ' otherwise; the separator follows the factory name button's visibility.
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().LabelMaxSize.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_MAXSIZE.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented
        DeviceEditorControlRegistry.ControlRegistry.GetTypes().FactoryNameButton_Separator.Visible = DeviceEditorControlRegistry.ControlRegistry.GetTypes().FactoryNameButton.Visible

        If DeviceEditorControlRegistry.ControlRegistry.EditingAllowed And DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            BackGroundColorFor_TYPE_VARIABLE_NAME = Color.White
            ToolTip1.SetToolTip(TYPE_VARIABLENAME, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP"))
        Else
            BackGroundColorFor_TYPE_VARIABLE_NAME = SystemColors.Control
            ToolTip1.SetToolTip(TYPE_VARIABLENAME, "")

        End If

        AggiornaTooltip()


        ' The nested guards keep List(Position) from being read when there is no binding source,
        ' the list is empty, or Position is -1.
        If DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource IsNot Nothing Then
            If DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List.Count > 0 Then
                If DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position >= 0 Then
                    ' The filling flag is switched off before colours are applied to the row.
                    If DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(False)
                    Dim thisRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView).Row
                    DeviceCalibration.CalibrationImporter.ApplyTypeValidationColors(thisRow)

                    DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
                    DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()

                End If
            End If
        End If
    End Sub

    Private Sub ExportDescriptorToCSVFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExportDescriptorToCSVFile.Click
        DeviceCalibration.CalibrationImporter.ExportDescriptorToCsv()
    End Sub

    ''' <summary>
    ''' Lets the user pick, from the ELF's compacted variable list, the variable a descriptor starts
    ''' at, then writes its name, address and array flag into the current row. Returns False when
    ''' the ELF cannot be loaded or the dialog is cancelled. Returns True whenever a record is
    ''' picked, even if the row did not change. The dialog form is disposed on every path.
    ''' </summary>
    Function CambiaVariabileInizio() As Boolean
        Dim f As New FrmListaStringhePlain()
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, f, "frmListaStringhePlain", True)
        f.InizializzaRicerca(VoceDiDatabaseMenu(SharedVars, "frmListaStringhePlain", "SearchText"))
        f.Text = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_SYMBOL_ID")


        Dim newoffset As Integer
        Dim newNome As String = ""

        Dim d As Date
        ' The ELF ID string name, address and size come from the first ELFData row, so that table
        ' must hold at least one row. Val reads the numeric text, so "4096" gives 4096.
        Dim thisELFestName As String = DeviceContext.ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(d)
        Dim ThisELFIDstringName As String = StringaNonNull(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringName")
        Dim ThisELFIDstringAddres As Long = CLng(Val(StringaNonNull(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringAddress")))
        Dim ThisELFIDstringMaxSize As Integer = CInt(Val(StringaNonNull(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0), "ELFIDStringSize")))

        Dim thisRow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.List(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position), DataRowView).Row
        
        ' The current FactoryName is both the entry the list is positioned on and the value the
        ' picked name is compared against.
        Dim oldName As String = CStr(thisRow.Item("FactoryName"))
        
        ' The ELF is loaded only when not already loaded. A failed load disposes the dialog and
        ' returns False; a successful one assigns the ELF variables into the database before the
        ' list is built.
        If Not (elfo.ElfIsLoaded) Then
            Dim ReportErr As String = ""

            If Not elfo.LoadElfForValidation(SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag, thisELFestName, DeviceContext.ActiveDevice.CurrentDevice.GetExcludedPrefixesList(), DeviceContext.ActiveDevice.CurrentDevice.GetUseIncludedAddressRangesList(), DeviceContext.ActiveDevice.CurrentDevice.GetAddressRangesList(), DeviceContext.ActiveDevice.CurrentDevice.Get_ArrayGroupingFlag(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet), ThisELFIDstringName, ThisELFIDstringMaxSize, ReportErr, ThisELFIDstringAddres) Then
                f.Dispose()
                Return False
            End If

            AssegnaVariabileInDtb(SharedVars.MyRemotable32AgentInterfaceObj, DeviceContext.ActiveDevice.CurrentDevice, elfo, thisELFestName, SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag)
        End If

        ' The dialog is set up for a single pick with Cancel shown. My_Record stays Nothing unless
        ' a row is chosen, which is how cancelling is detected below.
        f.My_CancelVisibility = True
        f.My_MultiSelectFlag = False
        f.My_RecordsCount = 0
        f.My_Record = Nothing


        f.My_List = New DataTable
        f.My_Rowfilter = ""

        ' Each list row stores its position in ListaVariabiliElfOriginaleCompatta as Index, so the
        ' choice maps back to the ELF entry whatever order the dialog sorts by.
        f.My_List.Columns.Add(AggiungiCampo("Index", Value_Type.Short_Int, Nothing))
        f.My_List.Columns.Add(AggiungiCampo("Name", Value_Type.Stringa, Nothing))
        f.My_List.Columns.Add(AggiungiCampo("Address", Value_Type.Stringa, Nothing))

        For t As Integer = 0 To elfo.ListaVariabiliElfOriginaleCompatta.Length - 1
            Dim thisnewrowlist As DataRow = f.My_List.NewRow()
            thisnewrowlist.Item("Index") = t
            thisnewrowlist.Item("Name") = elfo.ListaVariabiliElfOriginaleCompatta(t).oggettobase.DaDll.Name
            ' Addresses are shown with a 0x prefix, formatted by FixedSizeAddressHex with width
            ' argument 4.
            thisnewrowlist.Item("Address") = "0x" & FixedSizeAddressHex(elfo.ListaVariabiliElfOriginaleCompatta(t).oggettobase.DaDll.Address, 4)
            f.My_List.Rows.Add(thisnewrowlist)
        Next

        f.My_ElementToFindField = "Name"
        f.My_ElementToFind = oldName
        f.My_ColumnNameToSort = "Name"
        ' Each row of this array pairs a column of My_List with its localized header: Name first,
        ' then Address.
        f.My_ColumnNamesToShowInTheVariableList = New String(2, 1) {}
        f.My_ColumnNamesToShowInTheVariableList(0, 0) = "Name"
        f.My_ColumnNamesToShowInTheVariableList(0, 1) = DeviceCalibration.CalibrationImporter.LocalizeFieldLabel("ELFVar", "Name")
        f.My_ColumnNamesToShowInTheVariableList(1, 0) = "Address"
        f.My_ColumnNamesToShowInTheVariableList(1, 1) = DeviceCalibration.CalibrationImporter.LocalizeFieldLabel("ELFVar", "Address")
        
        f.CaricaValori()

        ' The shared dialog flag is set for the modal dialog and its previous value put back
        ' afterwards, so an outer dialog's state survives.
        Dim myDialogIsActiveSave As Boolean = SharedVars.extern_DialogIsActive
        SharedVars.extern_DialogIsActive = True
        f.ShowDialog(SharedVars.CurrentForm)
        SharedVars.extern_DialogIsActive = myDialogIsActiveSave

        If f.My_Record IsNot Nothing Then
            Dim nindex As Integer = CInt(f.My_Record(0).Item("Index"))
            Dim rep2 As New ElfClass.ELFChildType With {.NewName = ""}
            ' Naviga2 resolves the chosen ELF name into rep2; newoffset and newNome are filled but
            ' not read here.
            elfo.Naviga2(elfo.ListaVariabiliElfOriginaleCompatta(nindex).oggettobase.DaDll.Name, True, 4, newoffset, newNome, rep2)

            ' An empty NewName leaves the row as it is, though True is still returned.
            If rep2.NewName <> "" Then
                ' The binding position is saved before validation and restored after it.
                Dim newnames As Integer = DeviceCalibration.CalibrationImporter.GetTypesPosition()
                ' The resolved name is stored with "].SL[" turned into "][", so "tab[1].SL[2]"
                ' becomes "tab[1][2]". The row is updated only when that name, or the address as a
                ' string, differs from what is stored.
                If CStr(thisRow.Item("FactoryName")) <> rep2.NewName.Replace("].SL[", "][") Or CStr(thisRow.Item("Address")) <> CStr(rep2.Originale.DaDll.Address) Then
                    thisRow.BeginEdit()
                    thisRow.Item("FactoryName") = rep2.NewName.Replace("].SL[", "][")
                    thisRow.Item("Address") = rep2.Originale.DaDll.Address
                    ' IsArray follows the stored name: "tab[1][2]" ends in "]" and is marked an
                    ' array, while "tab" is not. UseMaxSize is reset to False.
                    thisRow.Item("IsArray") = CStr(thisRow.Item("FactoryName")).EndsWith("]")
                    thisRow.Item("UseMaxSize") = False
                    thisRow.EndEdit()

                    DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

                    Dim IsFake As Boolean = False
                    ' Validation reruns on the ELF after the row has been changed and the change
                    ' declared.
                    ElfSymbolValidation.ElfValidationWorkflow.RunWithControlsDisabled(thisELFestName, False, "", IsFake)
                    DeviceCalibration.CalibrationImporter.SetTypesPosition(newnames)

                    DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
                    DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()
                End If
            End If

            f.Dispose()

            Return True
        Else
            f.Dispose()
            Return False
        End If
    End Function

    ''' <summary>
    ''' Double-clicking the variable name opens the picker only when editing is allowed; its return
    ''' value is not used.
    ''' </summary>
    Private Sub TYPE_VARIABLENAME_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_VARIABLENAME.DoubleClick
        If DeviceEditorControlRegistry.ControlRegistry.EditingAllowed Then
            CambiaVariabileInizio()
        End If
    End Sub

    ''' <summary>
    ''' Notes are written into the current row and the row is recoloured. Unlike the max size
    ''' handlers, there is no open-database check here.
    ''' </summary>
    Private Sub TYPE_NOTES_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_NOTES.TextChanged
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TYPE_NOTES.Enabled Then
                Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

                If DeviceCalibration.CalibrationImporter.BindTextBoxValue(thisRow, TYPE_NOTES, False, "", False, False) Then
                End If

                DeviceCalibration.CalibrationImporter.ApplyTypeValidationColors(thisRow)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The related extension is written into the row without recolouring. This also runs when
    ''' CustomCalibrationExtensionChanging assigns the text.
    ''' </summary>
    Private Sub TYPE_RELATEDEXTENSION_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_RELATEDEXTENSION.TextChanged
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TYPE_RELATEDEXTENSION.Enabled Then
                Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

                If DeviceCalibration.CalibrationImporter.BindTextBoxValue(thisRow, TYPE_RELATEDEXTENSION, False, "", False, False) Then
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The selector address tooltip is shown only while editing is allowed.
    ''' </summary>
    Sub AggiornaTooltip()
        If DeviceEditorControlRegistry.ControlRegistry.EditingAllowed Then
            ToolTip1.SetToolTip(TextSelectorAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "VALUE"))
        Else
            ToolTip1.SetToolTip(TextSelectorAddress, "")
        End If
    End Sub
    ''' <summary>
    ''' Writes the address into the row. When BindTextBoxValue returns True, the checks run in this
    ''' order: offset first, because it enables or disables the size and value boxes; then size,
    ''' because it may pick a default size and sets the value's Maximum; then value, against that
    ''' size. Nothing runs once the importer reports IsValidated.
    ''' </summary>
    Private Sub TextSelectorAddress_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextSelectorAddress.TextChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TextSelectorAddress.Enabled Then
                Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

                If DeviceCalibration.CalibrationImporter.BindTextBoxValue(thisRow, TextSelectorAddress, False, "", False, False) Then
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A value change reruns only the offset and value checks; the size check is not called here.
    ''' </summary>
    Private Sub TextSelectorValue_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextSelectorValue.ValueChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TextSelectorValue.Enabled Then
                Dim thisRow As DataRow = DirectCast(TypesNavigator.BindingSource.Current, DataRowView).Row
                
                ' SaveNumericUpDownValue writes the spinner value into the current row.
                If DeviceCalibration.CalibrationImporter.SaveNumericUpDownValue(thisRow, TextSelectorValue, False, "", False, False) Then
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
                    SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Checks the selector size box against the address and sets the value box's range. With no
    ''' address, size and value are cleared and disabled, and the size box is orange when the
    ''' category's descriptors disagree on size. With an address, a size of 1, 2 or 4 bytes limits
    ''' the value to 2^(8*size)-1; any other size is shown red with a limit of 255.
    ''' </summary>
    Public Sub SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub

        Dim metterevaloreVal1Input As Boolean = True


        If TextSelectorAddress.Text <> "" Then
            ' An address with no size selected gets the first list entry, which Salvasize then
            ' saves to the row.
            If TextSelectorSize.SelectedIndex = -1 Then
                'Mm... non dovrebbe essere possibile, ricorrente a valore di default...
                TextSelectorSize.SelectedIndex = 0
                Salvasize()
            End If


        Else
            If DescrittoreCorrenteHaSelettoreConSizeDiversaDaomologo() Then
                TextSelectorSize.BackColor = Color.Orange
            Else
                TextSelectorSize.BackColor = SystemColors.Window
            End If

            ' Clearing the index fires SelectedIndexChanged while the box may still be enabled.
            ' That handler skips a Nothing SelectedItem, so nothing is written.
            TextSelectorSize.SelectedIndex = -1
            TextSelectorValue.Value = 0
            TextSelectorSize.Enabled = False
            TextSelectorValue.Enabled = False

            Return
        End If


        Try
            ' The size is read with Val from the selected item's text. A Nothing SelectedItem
            ' throws here and is caught, giving the red state.
            Dim selectorSize As Integer = CInt(Val(TextSelectorSize.SelectedItem.ToString))
            Select Case selectorSize
                Case 1, 2, 4

                Case Else
                    metterevaloreVal1Input = False
            End Select

            If metterevaloreVal1Input Then
                ' For size 2 the bound is 2^16 = 65536: a value of 70000 is reset to 0 and Maximum
                ' becomes 65535. Size 1 gives a Maximum of 255, and size 4 gives 4294967295.
                If CDbl(TextSelectorValue.Value) >= 2 ^ (selectorSize * 8) Then
                    TextSelectorValue.Value = 0
                End If
                TextSelectorValue.Maximum = CDec(2 ^ (selectorSize * 8) - 1)
            Else
                ' A size such as 3 keeps a Maximum of 255, and the box turns red below.
                TextSelectorValue.Maximum = 255
            End If

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
            metterevaloreVal1Input = False
        End Try


        If Not metterevaloreVal1Input Then
            TextSelectorSize.BackColor = Color.Red
        Else
            If DescrittoreCorrenteHaSelettoreConSizeDiversaDaomologo() Then
                TextSelectorSize.BackColor = Color.Orange
            Else
                TextSelectorSize.BackColor = SystemColors.Window
                
            End If
        End If
    End Sub

    ''' <summary>
    ''' This returns True when no descriptor in the current category has a selector offset, and also
    ''' when EditorFlagTypesBound is off or the column is absent. The current row is part of the scan.
    ''' </summary>
    Public Function TuttaLaCategoriaIsVuota() As Boolean
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                ' Category is stored as a byte and converted to SoftwareCategory, so rows are
                ' compared by the same numeric value.
                Dim nomecat As SoftwareCategory = CType(thisRow("Category"), Byte)
                For Each thisch As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                    If CType(thisch("Category"), Byte) = nomecat And CType(thisch("SelectorVariableOffset"), String) <> "" Then
                        Return False
                    End If
                Next
            End If
        End If

        Return True
    End Function
    ''' <summary>
    ''' Returns True when any descriptor of the same category has a different SelectorVariableSize.
    ''' It returns False when the editor is unbound, the column is missing or no descriptor in the
    ''' category has an offset. For example, sizes 2, 2 and 4 in one category make every member
    ''' return True, so all of them show orange.
    ''' </summary>
    Function DescrittoreCorrenteHaSelettoreConSizeDiversaDaomologo() As Boolean
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                If Not TuttaLaCategoriaIsVuota() Then
                    Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                    Dim nomecat As SoftwareCategory = CType(thisRow("Category"), Byte)

                    Dim offs As String = CType(thisRow("SelectorVariableOffset"), String)
                    Dim siz As Integer = CType(thisRow("SelectorVariableSize"), Integer)

                    ' The current row is scanned too but never differs from itself.
                    For Each thisch As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                        If CType(thisch("Category"), Byte) = nomecat And ((CType(thisch("SelectorVariableSize"), Integer) <> siz)) Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False

    End Function

    ''' <summary>
    ''' Works like the size check but compares SelectorVariableOffset as strings, so offsets written
    ''' as "0x10" and "16" count as different.
    ''' </summary>
    Function DescrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() As Boolean
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                If Not TuttaLaCategoriaIsVuota() Then
                    Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                    Dim nomecat As SoftwareCategory = CType(thisRow("Category"), Byte)

                    Dim offs As String = CType(thisRow("SelectorVariableOffset"), String)

                    For Each thisch As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                        If CType(thisch("Category"), Byte) = nomecat And ((CType(thisch("SelectorVariableOffset"), String) <> offs)) Then
                            Return True
                        End If
                    Next
                End If

            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True when a different descriptor of the same category, told apart by ID, has the
    ''' same SelectorVariableValue. For example, ID A with value 3 and ID B in the same category
    ''' with value 3 gives True. A row is never matched against itself, because its own ID is
    ''' excluded.
    ''' </summary>
    Function DescrittoreCorrenteHaSelettoreConValoreUgualeAOmologo() As Boolean
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                If Not TuttaLaCategoriaIsVuota() Then
                    Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                    Dim myID As String = CType(thisRow("ID"), String)
                    Dim nomecat As SoftwareCategory = CType(thisRow("Category"), Byte)

                    Dim val As Integer = CInt(thisRow.Item("SelectorVariableValue"))
                    For Each thisch As DataRow In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows
                        If CType(thisch("Category"), Byte) = nomecat And ((CType(thisch("ID"), String) <> myID) And (CType(thisch("SelectorVariableValue"), Integer) = val)) Then
                            Return True
                        End If
                    Next
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Colours the selector address box and enables the size and value boxes to match. A blank
    ''' address clears and disables size and value, and the address is orange when category offsets
    ''' differ, otherwise the window or control colour depending on EditingAllowed. An address
    ''' rejected by IndirizzoLegale turns red with size and value disabled. An accepted address
    ''' follows the same orange rule, with size and value enabled only when editing is allowed.
    ''' </summary>
    Public Sub SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaOffset()
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub

        ' ds, esp, numint and secnum are passed by reference to IndirizzoLegale and not read
        ' afterwards.
        Dim a As String = TextSelectorAddress.Text
        Dim ds As Boolean = False
        Dim esp As Boolean = False
        Dim numint As Boolean = True
        Dim secnum As Boolean = True

        If a.Trim = "" Then
            If DeviceEditorControlRegistry.ControlRegistry.EditingAllowed Then
                If DescrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                    CType(TextSelectorAddress, TextBoxBase).BackColor = Color.Orange
                Else
                    CType(TextSelectorAddress, TextBoxBase).BackColor = SystemColors.Window
                End If
            Else
                If DescrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                    CType(TextSelectorAddress, TextBoxBase).BackColor = Color.Orange
                Else
                    CType(TextSelectorAddress, TextBoxBase).BackColor = SystemColors.Control
                End If
            End If

            ' The size and value checks clear the same fields, so any of the three methods leaves
            ' the same empty state for a blank address.
            TextSelectorSize.SelectedIndex = -1
            TextSelectorValue.Value = 0
            TextSelectorSize.Enabled = False
            TextSelectorValue.Enabled = False
        Else
            If Not DeviceContext.ActiveDevice.CurrentDevice.IndirizzoLegale(a, ds, esp, numint, secnum, False) Then
                CType(TextSelectorAddress, TextBoxBase).BackColor = Color.Red
                TextSelectorSize.Enabled = False
                TextSelectorValue.Enabled = False
            Else
                If DeviceEditorControlRegistry.ControlRegistry.EditingAllowed Then
                    If DescrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                        CType(TextSelectorAddress, TextBoxBase).BackColor = Color.Orange
                    Else
                        CType(TextSelectorAddress, TextBoxBase).BackColor = SystemColors.Window
                    End If
                Else
                    If DescrittoreCorrenteHaSelettoreConOffsetDiversoDaomologo() Then
                        CType(TextSelectorAddress, TextBoxBase).BackColor = Color.Orange
                    Else
                        CType(TextSelectorAddress, TextBoxBase).BackColor = SystemColors.Control
                    End If
                End If

                TextSelectorSize.Enabled = DeviceEditorControlRegistry.ControlRegistry.EditingAllowed
                TextSelectorValue.Enabled = DeviceEditorControlRegistry.ControlRegistry.EditingAllowed


                Dim myadd As String = TextSelectorAddress.Text.Trim
                If myadd.StartsWith("*") Then
                    TextSelectorSize.Enabled = DeviceEditorControlRegistry.ControlRegistry.EditingAllowed
                Else
                    If DeviceCalibration.CalibrationImporter.MatchesTranslatedName(myadd) Then
                        TextSelectorSize.Enabled = DeviceEditorControlRegistry.ControlRegistry.EditingAllowed
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Colours the selector value red when the size is not 1, 2 or 4 or the value does not fit in
    ''' that many bytes. It is orange when another descriptor of the category uses the same value,
    ''' and the window colour otherwise. A blank address clears and disables size and value, as the
    ''' other checks do.
    ''' </summary>
    Public Sub SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
        Dim metterevaloreVal As Integer

        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub

        If TextSelectorAddress.Text.Trim = "" Then
            If DescrittoreCorrenteHaSelettoreConValoreUgualeAOmologo() Then
                TextSelectorValue.BackColor = Color.Orange
            Else
                TextSelectorValue.BackColor = SystemColors.Window
            End If
            TextSelectorSize.SelectedIndex = -1
            TextSelectorValue.Value = 0
            TextSelectorSize.Enabled = False
            TextSelectorValue.Enabled = False

            Return
        End If


        Dim myStartAddress As UInt32
        Dim dimensioneValida As Boolean = True


        Dim metterevaloreVal1Input As Boolean

        Try
            ' A missing selection throws on SelectedItem.ToString and is caught as an invalid
            ' size.
            metterevaloreVal = CInt(Val(TextSelectorSize.SelectedItem.ToString))
            Select Case metterevaloreVal
                Case 1, 2, 4
                    'nop

                Case Else
                    dimensioneValida = False
            End Select


        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
            dimensioneValida = False
        End Try

        If Not dimensioneValida Then
            TextSelectorValue.BackColor = Color.Red
            Return
        End If

        Try
            ' The value is read from the control's text. A value that cannot become a UInt32, such
            ' as a negative one or 2^32 and above, throws and is caught as red. With size 1, a
            ' value of 200 is below 256 and passes, while 300 is red.
            myStartAddress = CUInt(Val(TextSelectorValue.Text))
            If myStartAddress >= 0 And (myStartAddress < 2 ^ (8 * metterevaloreVal)) Then
                metterevaloreVal1Input = True
            Else
                metterevaloreVal1Input = False
            End If

        Catch ex As Exception
            SuperDebugPrintError(ex.Message)
            metterevaloreVal1Input = False
        End Try

        If Not metterevaloreVal1Input Then
            TextSelectorValue.BackColor = Color.Red
        Else
            If DescrittoreCorrenteHaSelettoreConValoreUgualeAOmologo() Then
                TextSelectorValue.BackColor = Color.Orange
            Else
                TextSelectorValue.BackColor = SystemColors.Window
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the selected size text into the column named by TextSelectorSize.Tag. SelectedItem
    ''' must not be Nothing, and the size check selects index 0 before calling this.
    ''' </summary>
    Public Sub Salvasize() 
        Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

        If DeviceCalibration.CalibrationImporter.UpdateRowFieldIfChanged(thisRow, CStr(TextSelectorSize.Tag), TextSelectorSize.SelectedItem.ToString, False, False) Then
        End If
    End Sub
    
    ''' <summary>
    ''' Saves a user selection to the row, and reruns the size and value checks when
    ''' UpdateRowFieldIfChanged returns True. The guards skip the write once validated, while
    ''' unbound, when the box is disabled, or when the selection has been cleared to -1.
    ''' </summary>
    Private Sub TextSelectorSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextSelectorSize.SelectedIndexChanged
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            If TextSelectorSize.Enabled Then
                Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
                If TextSelectorSize.SelectedItem IsNot Nothing Then
                    If DeviceCalibration.CalibrationImporter.UpdateRowFieldIfChanged(thisRow, CStr(TextSelectorSize.Tag), TextSelectorSize.SelectedItem.ToString, False, False) Then
                        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaDimensione()
                        SelettoreAutomaticoTipoDiCalibrazione_VerificaCorrettezzaValore()
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Computes the size with ExpandSizeCalculation, puts it into the max size box, then applies it
    ''' as Enter does. If the box already starts with "0x", the result becomes "0x" plus
    ''' HEX_From_Dec of the size; otherwise it is plain digits such as 4096.
    ''' </summary>
    Private Sub CalibrationSizeCalculator_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CalibrationSizeCalculator.Click
        If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
        If DeviceCalibration.CalibrationImporter.IsValidated Then Exit Sub
        Dim thisRow As DataRow
        Dim mysize As Int64
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then
            thisRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row

            If DeviceCalibration.CalibrationImporter.ExpandSizeCalculation(thisRow, mysize) Then
                Dim mysizeString As String = mysize.ToString
                If DeviceEditorControlRegistry.ControlRegistry.GetTypes().TYPE_MAXSIZE.Text.StartsWith("0x") Then
                    mysizeString = "0x" & HEX_From_Dec(CULng(mysize))
                End If
                ' Setting Text also raises TYPE_MAXSIZE_TextChanged, which binds and recolours;
                ' the explicit apply then reruns the size calculation.
                TYPE_MAXSIZE.Text = mysizeString

                TYPE_MAXSIZE_ApplyChanges()
            End If
        End If
    End Sub

    Private Sub DescriptorValidationStatusGroup_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles DescriptorValidationStatusGroup.Enter
    End Sub

    

    ''' <summary>
    ''' Shows, one per line, the non-static ELF variables that overlap the current descriptor's
    ''' address range and are not already in the calibration name list. The range runs from Address
    ''' to Address + Size - 1, both parsed by ValTollerante_BinEsaDecSeparatori. For example,
    ''' Address 0x1000 with Size 0x10 covers 0x1000 to 0x100F.
    ''' </summary>
    Private Sub UnreferencedVariablesList_Click(ByVal sender As Object, ByVal e As EventArgs) Handles UnreferencedVariablesList.Click
        Dim thisrow As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim StartingAddress As String = CStr(thisrow.Item("Address"))
        Dim startaddress As Long = CLng(ValTollerante_BinEsaDecSeparatori(StartingAddress))
        Dim endaddress As Long = startaddress + CLng(ValTollerante_BinEsaDecSeparatori(CStr(thisrow.Item("Size")))) - 1

        Dim varlist As New List(Of String)
        Dim myGhostList As New List(Of String)
        ' myGhostList receives the names the calibration tables already know, and those names are
        ' filtered out below.
        DeviceCalibration.CalibrationImporter.LoadAllCalibrationNames(myGhostList, True)


        For t As Integer = 0 To UBound(elfo.ListaVariabiliElfOriginaleCompatta)
            ' Variables whose flagStatic converts to True are skipped.
            If Not Int01ToBool(CInt(elfo.ListaVariabiliElfOriginaleCompatta(t).oggettobase.DaDll.flagStatic)) Then

                Dim startVarAddress As UInt32 = elfo.ListaVariabiliElfOriginaleCompatta(t).oggettobase.DaDll.Address
                Dim endvaraddressD As Long = CLng(startVarAddress + elfo.ListaVariabiliElfOriginaleCompatta(t).oggettobase.DaDll.byteSize) - 1
                Dim endVarAddress As UInt32
                ' A zero byteSize gives start - 1, which is below the start, so the end is clamped
                ' to the start and the variable covers a single address.
                If endvaraddressD < startVarAddress Then
                    endVarAddress = startVarAddress
                Else
                    endVarAddress = CUInt(endvaraddressD)
                End If

                Dim varIncludedIntoSelectedTypes As Boolean
                ' A variable counts when its first or last byte falls inside the range. One at
                ' 0x0FF8 with 16 bytes ends at 0x1007, so it is included through its end.
                If startVarAddress >= startaddress And startVarAddress <= endaddress Then
                    varIncludedIntoSelectedTypes = True
                ElseIf endVarAddress >= startaddress And endVarAddress <= endaddress Then
                    varIncludedIntoSelectedTypes = True
                Else
                    varIncludedIntoSelectedTypes = False
                End If

                If varIncludedIntoSelectedTypes Then
                    ' Bracketed text is stripped so that array elements share one name, and each
                    ' name is listed once.
                    Dim iarraystring As String = DeviceCalibration.CalibrationImporter.StripBracketedText(elfo.ListaVariabiliElfOriginaleCompatta(t).oggettobase.DaDll.Name)
                    If Not myGhostList.Contains(iarraystring) And Not varlist.Contains(iarraystring) Then
                        varlist.Add(iarraystring)
                    End If
                End If

            End If
        Next

        ' The names are joined with CRLF and shown as a text file while the UI is locked.
        DeviceCalibration.CalibrationImporter.ShowTextFileWithUiLocked(Join(varlist.ToArray, vbCrLf))
    End Sub

    ''' <summary>
    ''' Any key press in the box, like a double click, opens the extension prompt.
    ''' </summary>
    Private Sub TYPE_RELATEDEXTENSION_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TYPE_RELATEDEXTENSION.KeyPress
        CustomCalibrationExtensionChanging()
    End Sub

    Private Sub TYPE_RELATEDEXTENSION_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TYPE_RELATEDEXTENSION.DoubleClick
        CustomCalibrationExtensionChanging()
    End Sub

    ''' <summary>
    ''' Asks for a new custom calibration extension and puts it into TYPE_RELATEDEXTENSION, whose
    ''' TextChanged handler writes it to the row when bound and enabled. Cancelling leaves it
    ''' unchanged, and empty input asks again. For a NoSelector descriptor, a conflict reported by
    ''' HasConflictingExtension shows a warning and asks again. The change is refused when no other
    ''' descriptor of the category shares the old extension and MemoryMap rows of that category use
    ''' it as ID.
    ''' </summary>
    Private Sub CustomCalibrationExtensionChanging()

        Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim thisCategory As SoftwareCategory = CType(thisRow("Category"), Byte)
        Dim oldextension As String = ""
        If thisRow.Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then
            oldextension = CType(thisRow("CustomDescriptorCalibrationExtension"), String)
        End If
        Dim ext As String = oldextension


        Dim cancella As Boolean
        Dim obj() As String
        Dim newValue As String = ext


        Do
            obj = {}
            ' The prompt starts from the last value typed and is given a string of ASCII letters
            ' and digits.
            newValue = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 35, obj, newValue, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890", cancella)
            If cancella Then Exit Sub

            If newValue = "" Then
                Continue Do
            End If

            If thisCategory = SoftwareCategory.InfoPresent_CalibrationParameters_NoSelector And DeviceCalibration.CalibrationImporter.HasConflictingExtension(ext, newValue) Then
                obj = {newValue}
                Dim myrep As String = VoceDiDatabaseMenu(SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "EXTENSION_RELATED_TO_DESCRIPTOR_ALREADY_USED", obj)
                AlertOk(Me, myrep)
                Continue Do
            End If

            ' Quotes in the old extension are doubled for the filter literal, so o'k becomes
            ' 'o''k'. When more than one descriptor of the category shares the old extension, the
            ' change is accepted without checking MemoryMap.
            Dim filterStringExtentionChange As String = "Category=" & CType(thisCategory, Integer).ToString & " AND CustomDescriptorCalibrationExtension='" & oldextension.Replace("'", "''") & "'"
            Dim TypeTableResultExtentionChange() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Select(filterStringExtentionChange)
            If TypeTableResultExtentionChange.Length > 1 Then
                Exit Do
            End If

            ' Otherwise, any MemoryMap row of this category whose ID equals the old extension
            ' blocks the change with message 244 and returns without touching the box.
            Dim FilterStringIdChange As String = "CalibrationType=" & CType(thisCategory, Integer).ToString() & " AND ID='" & oldextension.Replace("'", "''") & "'"
            Dim TypeResult() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Select(FilterStringIdChange)

            If TypeResult.Length > 0 Then
                obj = {""}
                Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 244, obj)
                Return
            End If

            Exit Do
        Loop


        TYPE_RELATEDEXTENSION.Text = newValue

    End Sub

    ''' <summary>
    ''' Checks whether the current descriptor may be deleted and asks for confirmation. It then
    ''' deletes the descriptor with the host disabled, refreshes the validation panel and grid, and
    ''' validates the active ELF. The ID comes from TYPE_CODE, and a blank ID does nothing.
    ''' </summary>
    Public Sub DeleteDescriptor_CommandGivenByUIUser_Step1()
        Dim myID As String = TYPE_CODE.Text

        If Trim(myID) = "" Then Exit Sub

        Dim thisRow As DataRow = CType(TypesNavigator.BindingSource.Current, DataRowView).Row
        Dim thisCategory As SoftwareCategory = CType(thisRow("Category"), Byte)

        ' For selector categories, message 242 is shown and nothing is deleted when this is the
        ' last descriptor of its category and MemoryMap still has rows of that category. One
        ' descriptor in a category with two MemoryMap rows is refused, while two descriptors in it
        ' let either one go.
        Select Case thisCategory
            Case SoftwareCategory.InfoPresent_CalibrationParameters_withselectY, SoftwareCategory.InfoPresent_CalibrationParameters_withselectXY, SoftwareCategory.InfoPresent_CalibrationParameters_withselectYX
                Dim TypeTable1() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Select("Category=" & CType(thisCategory, Integer).ToString)
                If TypeTable1.Length <= 1 Then
                    Dim TypeResult() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Select("CalibrationType=" & CType(thisCategory, Integer).ToString())

                    If TypeResult.Length > 0 Then
                        Dim objWarn(0) As String
                        objWarn(0) = ""
                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 242, objWarn)
                        Exit Sub
                    End If
                End If

            ' Custom descriptors are counted by shared extension, and MemoryMap rows are matched
            ' on the extension as ID; a blocked deletion shows message 243.
            Case SoftwareCategory.InfoPresent_CalibrationParameters_NoSelector
                'custom type checks then exit sub
                Dim customCalibrationExtension As String = ""
                If thisRow.Table.Columns.Contains("CustomDescriptorCalibrationExtension") Then
                    customCalibrationExtension = CType(thisRow("CustomDescriptorCalibrationExtension"), String)
                End If

                Dim FilterStringIdDuplicateBefore1 As String = "Category=" & CType(thisCategory, Integer).ToString() & " AND CustomDescriptorCalibrationExtension='" & customCalibrationExtension.Replace("'", "''") & "'"
                Dim TypeTable1() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Select(FilterStringIdDuplicateBefore1)
                If TypeTable1.Length <= 1 Then
                    Dim FilterStringIdChange As String = "CalibrationType=" & CType(thisCategory, Integer).ToString() & " AND ID='" & customCalibrationExtension.Replace("'", "''") & "'"
                    Dim TypeResult() As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Select(FilterStringIdChange)
                    If TypeResult.Length > 0 Then
                        Dim objWarn(0) As String
                        objWarn(0) = ""
                        Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 243, objWarn)
                        Exit Sub
                    End If
                End If

            ' Sensor and axis categories need no check; they, and any category not listed, go
            ' straight to the confirmation.
            Case SoftwareCategory.InfoMissing_SensorCalibrationParameters, SoftwareCategory.InfoMissing_AxisCalibrationParameters

        End Select


        Dim obj(0) As String
        obj(0) = ""
        ' The confirmation defaults to the second button, so pressing Enter answers No.
        If Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 9, obj) = MsgBoxResult.No Then Exit Sub


        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False
        DeleteDescriptor_TypeIDInput_Step2(myID)

        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True
        DeviceEditor.Validation.CalibrationValidationUi.UpdateSelectedTypeDetails()
        DeviceEditor.Validation.CalibrationValidationUi.RefreshDescriptorsGrid()

        Dim m1 As Boolean = False
        ' The active ELF is validated once the descriptor is gone and the panel and grid have been
        ' refreshed.
        ElfSymbolValidation.ElfValidationWorkflow.ValidateActiveElf(False, "", m1)
    End Sub

    ''' <summary>
    ''' Deletes with the progress bar visible. Importer init flags are reset and navigators
    ''' refreshed, the type's data is deleted by ID, the change flag updated, and scalings and
    ''' increments rebound. After the bar is hidden, type lists and groups are reloaded and the
    ''' descriptor saved.
    ''' </summary>
    Private Sub DeleteDescriptor_TypeIDInput_Step2(ByVal myID As String)

        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = True

        DeviceCalibration.CalibrationImporter.ResetInitFlags()
        DeviceCalibration.CalibrationImporter.RefreshAllNavigators()
        CalibrationTypeEditor.CalibrationTypeTools.DeleteCalibrationTypeData(myID)
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        DeviceCalibration.CalibrationImporter.BindScalings()
        DeviceCalibration.CalibrationImporter.BindIncrements()

        DeviceEditorHost.EditorStartup.CurrentDescriptor.GeneralProgressBar.Visible = False
        DeviceCalibration.CalibrationImporter.LoadTypeListsAndGroups()
        DeviceCalibration.CalibrationImporter.SalvataggioDescrittore()

    End Sub

    ''' <summary>
    ''' Keeps the binding source in step with the descriptors grid by using the selected row's index
    ''' as Position, which relies on the grid listing rows in the binding list's order. A failure to
    ''' set the position is only logged.
    ''' </summary>
    Sub Descriptors_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Descriptors.SelectionChanged
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagTypesBound Then Exit Sub

        If Descriptors.CurrentRow Is Nothing Then Exit Sub
        If Descriptors.CurrentRow.Index < 0 Then Exit Sub

        Try
            DeviceEditorControlRegistry.ControlRegistry.GetTypes().TypesNavigator.BindingSource.Position = Descriptors.CurrentRow.Index
        Catch e_ As Exception
            SuperDebugPrintError(e_.Message)

        End Try
    End Sub

End Class
End Namespace
