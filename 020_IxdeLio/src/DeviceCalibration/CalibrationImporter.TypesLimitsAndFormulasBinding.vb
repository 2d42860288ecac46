' Binds the active device's calibration tables (CalibrationTypes, CalibrationLimits and
' CalibrationFormulas in DeviceDataSet) to the device editor's controls. The types binder builds a
' BindingSource over the types table and records the current type's ID and Category on
' ActiveDevice.CurrentDevice. The limits and formulas binders then filter their tables with
' CalibrationTypeID equal to that stored ID, so they depend on the types binding having run first.
' Each binder starts with its controls disabled or hidden and enables them only once a binding
' source has been set. The ControlRegistry flags report which tabs are currently bound.
Imports TelvaVik.ECTAlertGeneric.GenericAlert.Browser
Imports IxdeLio.Generico.Errori_Generici
Imports DeviceEditorControlRegistry
Imports DeviceContext
Imports DeviceEditorHost

Namespace DeviceCalibration
Partial Module CalibrationImporter

    ''' <summary>
    ''' Rebuilds the Calibration tab from the CalibrationTypes table, always landing on the table's
    ''' first row, and publishes that row's ID and Category for the limits and formulas binders.
    ''' </summary>
    Public Sub BindCalibrationTypes() ' Calibration
        ' ***************** Calibration TAB *****************

        ' Si disabilitano tutti gli oggetti della pagina se il tipo di descrittore non è selezionato
        ControlRegistry.GetTypes().CalibrationDataGroup.Visible = False
        ' These controls stay disabled unless the types table exists and has rows; only the
        ' non-empty branch below turns them back on.
        ControlRegistry.GetTypes().DeleteDescriptor.Enabled = False
        ControlRegistry.GetTypes().FactoryNameButton.Enabled = False
        ControlRegistry.GetTypes().EsportaADES.Enabled = False
        ControlRegistry.GetTypes().ImportaA2L.Enabled = False

        ' When the table is missing, neither branch runs, so the controls stay disabled and the
        ' navigator keeps whatever source it had before.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Rows.Count > 0 Then
                ' Carica sempre il primo record se è disponibile
                ControlRegistry.GetTypes().TYPE_CODE.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_ADDRESS.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_VARIABLENAME.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_CATEGORY.DataBindings.Clear()
                ' The navigator is detached before the new source is built so that it doesn't
                ' point at a stale source while the bindings are rebuilt.
                ControlRegistry.GetTypes().TypesNavigator.BindingSource = Nothing

                ' Elimino tutte le bound della form
                Dim m_DataRow As System.Data.DataRow
                ' The source wraps the table itself rather than its DefaultView, so no row filter
                ' applies to types; it is stored on CurrentDescriptor so that later code reads the
                ' same instance through GetTypesSource.
                Dim m_SrcBindingSource As New BindingSource
                m_SrcBindingSource.DataSource = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationTypes")
                EditorStartup.CurrentDescriptor.SetTypesSource(m_SrcBindingSource)

                ControlRegistry.GetTypes().TypesNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetTypesSource()
                ' Forza la creazione del bindingmanagerbase
                ControlRegistry.GetTypes().TypesNavigator.Refresh()

                ControlRegistry.GetTypes().TYPE_CODE.DataBindings.Clear()
                ' Each Clear comes before its Add because WinForms throws ArgumentException when a
                ' second binding is added for a property that is already bound.
                ControlRegistry.GetTypes().TYPE_CODE.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetTypesSource(), "ID")

                ControlRegistry.GetTypes().TYPE_ADDRESS.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_ADDRESS.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetTypesSource(), "Address")

                ControlRegistry.GetTypes().TYPE_VARIABLENAME.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_VARIABLENAME.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetTypesSource(), "FactoryName")

                ControlRegistry.GetTypes().TYPE_CATEGORY.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_CATEGORY.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetTypesSource(), "Category")

                ' TYPE_MAXSIZE gets no data binding here; only its Tag holds the column name
                ' "Size".
                ControlRegistry.GetTypes().TYPE_MAXSIZE.Tag = "Size"


                ControlRegistry.GetTypes().TYPE_NOTES.DataBindings.Clear()
                ControlRegistry.GetTypes().TYPE_NOTES.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetTypesSource(), "Notes")
                ControlRegistry.GetTypes().TYPE_NOTES.Tag = "Notes"

                ControlRegistry.GetTypes().TYPE_RELATEDEXTENSION.Tag = "CustomDescriptorCalibrationExtension"
                ' The source is new and the table has rows, so Current is the DataRowView at
                ' position 0, the first record.
                m_DataRow = DirectCast(ControlRegistry.GetTypes().TypesNavigator.BindingSource.Current, System.Data.DataRowView).Row
                ' NomeDesAttivo becomes the key that the limits and formulas filters match against
                ' CalibrationTypeID.
                ActiveDevice.CurrentDevice.NomeDesAttivo = CStr(m_DataRow("ID"))
                ' CByte requires Category to hold a value from 0 to 255; a larger value raises
                ' OverflowException and a DBNull raises InvalidCastException, and either leaves
                ' the buttons below disabled.
                ActiveDevice.CurrentDevice.CategoriaDesAttivo = CByte(m_DataRow("Category"))

                ControlRegistry.GetTypes().DeleteDescriptor.Enabled = True
                ControlRegistry.GetTypes().FactoryNameButton.Enabled = True
                ControlRegistry.GetTypes().EsportaADES.Enabled = True
                ControlRegistry.GetTypes().ImportaA2L.Enabled = True
                ControlRegistry.GetTypes().CalibrationDataGroup.Visible = True
                ' The validation status group is shown only for ELF-oriented devices.
                ControlRegistry.GetTypes().DescriptorValidationStatusGroup.Visible = ActiveDevice.CurrentDevice.ElfOriented
                ' This method only ever sets the flag to True; the empty-table branch leaves it as
                ' it was.
                ControlRegistry.EditorFlagTypesBound = True
            Else
                ' With an empty table, an empty BindingSource is installed so the navigator shows
                ' no records, and the buttons stay disabled.
                ControlRegistry.GetTypes().DescriptorValidationStatusGroup.Visible = False
                EditorStartup.CurrentDescriptor.SetTypesSource(New BindingSource)
                ControlRegistry.GetTypes().TypesNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetTypesSource()
                ControlRegistry.GetTypes().TypesNavigator.Refresh()
            End If
        End If

        ' nasconde se necessario i campi address, variablename e maxsize
        ControlRegistry.GetTypes().LabelAddress.Visible = ActiveDevice.CurrentDevice.ElfOriented
        ' Runs whether or not the table exists: the address, variable-name and max-size fields are
        ' shown only for ELF-oriented devices.
        ControlRegistry.GetTypes().TYPE_ADDRESS.Visible = ActiveDevice.CurrentDevice.ElfOriented
        ControlRegistry.GetTypes().TYPE_VARIABLENAME.Visible = ActiveDevice.CurrentDevice.ElfOriented
        ControlRegistry.GetTypes().LabelMaxSize.Visible = ActiveDevice.CurrentDevice.ElfOriented
        ControlRegistry.GetTypes().TYPE_MAXSIZE.Visible = ActiveDevice.CurrentDevice.ElfOriented
        If Not ActiveDevice.CurrentDevice.ElfOriented Then
            ' Hidden rows are collapsed to zero height; otherwise rows 2 and 3 copy row 1, so if
            ' row 1 is 24 high, both become 24.
            ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(2).Height = 0
            ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(3).Height = 0
        Else
            ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(2).Height = ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(1).Height
            ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(3).Height = ControlRegistry.GetTypes().TypesVarsLayout.RowStyles(1).Height
        End If

    End Sub


    Public Sub BindCalibrationLimits(ByVal e As Boolean)
        ' Cleared first so that any path that skips the binding leaves the limits tab marked as
        ' unbound.
        ControlRegistry.EditorFlagLimitsBound = False


        ' ***************** Limits TAB *****************
        ' Si disabilitano tutti gli oggetti della pagina se non ci sono limiti associati al descrittore
        EditorStartup.CurrentDescriptor.TabPageCalibrationLimits.Enabled = False
        EditorStartup.CurrentDescriptor.Limits_Sfondo.Visible = False
        ' Limits are bound only when HasValidCurrentTypeRow reports a usable current type row.
        Dim aDeviceEnableLimits As Boolean = HasValidCurrentTypeRow()
        ControlRegistry.GetLimits().DeleteLimitsButton.Visible = False
        ControlRegistry.GetLimits().Limits_Pulsante_validazione.Visible = False

        If aDeviceEnableLimits And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationLimits") Then
            ' Single quotes in the ID are doubled to keep the filter expression valid; an ID of
            ' ab'c gives CalibrationTypeID='ab''c'. SetLimitsPresent receives whether any limit
            ' row matches.
            SetLimitsPresent((ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0))

            If e Then
            End If

            ' The filter is set on the table's shared DefaultView, so every other consumer of that
            ' view sees only the current type's limits.
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").DefaultView.RowFilter = "CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'"
            Dim aSourceView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").DefaultView

            Dim m_SrcBindingSource As New BindingSource
            m_SrcBindingSource.DataSource = aSourceView

            ' A new BindingSource is created on every call; the navigator, the field bindings and
            ' the grid all read it back through GetLimitsSource.
            EditorStartup.CurrentDescriptor.SetLimitsSource(m_SrcBindingSource)

            ' In questo modo funzionano le cose
            ControlRegistry.GetLimits().Limits_Navigator.BindingSource = EditorStartup.CurrentDescriptor.GetLimitsSource()
            ControlRegistry.GetLimits().Limits_Navigator.Refresh()

            ControlRegistry.EditorFlagLimitsBound = True

            ' Bindings della sezione Type_vars
            ' ********************************

            ControlRegistry.GetLimits().LIMITS_FACTORYNAME.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_FACTORYNAME.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "FactoryName")

            ControlRegistry.GetLimits().LIMITS_ADDRESS.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_ADDRESS.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "Address")

            ControlRegistry.GetLimits().LIMITS_NBYTE.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_NBYTE.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "NByte")

            ControlRegistry.GetLimits().LIMITS_OFFSETBYTES.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_OFFSETBYTES.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "OffsetByte")

            ControlRegistry.GetLimits().LIMITS_XDEN1.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_XDEN1.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "XD1")

            ControlRegistry.GetLimits().LIMITS_XDEN2.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_XDEN2.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "XD2")

            ControlRegistry.GetLimits().LIMITS_ZNUM1.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_ZNUM1.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "ZN1")

            ControlRegistry.GetLimits().LIMITS_ZNUM2.DataBindings.Clear()
            ControlRegistry.GetLimits().LIMITS_ZNUM2.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetLimitsSource(), "ZN2")

            ControlRegistry.GetLimits().OpenVariable.DataBindings.Clear()
            ' The checkbox binds Checked rather than Text, so the Open column must hold values
            ' that convert to Boolean.
            ControlRegistry.GetLimits().OpenVariable.DataBindings.Add("Checked", EditorStartup.CurrentDescriptor.GetLimitsSource(), "Open")

            ' The tags name language-specific columns by appending the selected language; a value
            ' of 1 would give VarNameL1 and DescL1.
            ControlRegistry.GetLimits().LIMITS_NAME.Tag = "VarNameL" & IxdeLio.Generico.SharedVars.extern_Selected_Language
            ControlRegistry.GetLimits().LIMITS_DESCRIPTION.Tag = "DescL" & IxdeLio.Generico.SharedVars.extern_Selected_Language

            ' Carica la seconda griglia
            LoadLimitsGrid(ControlRegistry.GetLimits().LIMITS_ALL, EditorStartup.CurrentDescriptor.GetLimitsSource(), ControlRegistry.GetLimits())

            ' Columns("Open") returns Nothing if LoadLimitsGrid created no column with that name,
            ' and setting Visible on it would then throw NullReferenceException.
            ControlRegistry.GetLimits().LIMITS_ALL.Columns("Open").Visible = False

            ' in funzione del conto dei records, rendo visibile lo sfondo limits
            EditorStartup.CurrentDescriptor.Limits_Sfondo.Visible = EditorStartup.CurrentDescriptor.GetLimitsSource().List.Count > 0

            EditorStartup.CurrentDescriptor.TabPageCalibrationLimits.Enabled = True

            ' In funzione della sequenza ID e Categoria imposta la visibilit del pulsante fiore
            ControlRegistry.GetLimits().CambiaRecordSecco()

            ' Se la validazione ha prodotto qualche errore oppure la tabella Ddescriptors non ha record, allora il pulsante fiore
            ' non pu essre realizzato

            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0 Then
                ControlRegistry.GetLimits().DeleteLimitsButton.Visible = True
                ' Validation also requires an ELF-oriented device with ELFESTExists; the trailing
                ' row count repeats the enclosing check and is always true at this point.
                ControlRegistry.GetLimits().Limits_Pulsante_validazione.Visible = ActiveDevice.CurrentDevice.ElfOriented And ActiveDevice.CurrentDevice.ELFESTExists And ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0
            End If

        End If

    End Sub

    ''' <summary>
    ''' Binds the Formulas tab, but only for ELF-oriented devices; otherwise the tab stays disabled
    ''' and the formulas flag stays False.
    ''' </summary>
    Public Sub BindCalibrationFormulas()
        ' ***************** Formulas TAB *****************
        ControlRegistry.EditorFlagFormulasBound = False
        EditorStartup.CurrentDescriptor.TabPageCalibrationFormulas.Enabled = False
        Dim aDeviceEnableLimits As Boolean = HasValidCurrentTypeRow()

        ' VB's And evaluates every operand, so Contains and ElfOriented are both read even when
        ' the first test is False.
        If aDeviceEnableLimits And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationFormulas") And ActiveDevice.CurrentDevice.ElfOriented Then

            ' The parentheses don't change the match; it is the same CalibrationTypeID test, with
            ' quote doubling, that the limits use.
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").DefaultView.RowFilter = "(CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "')"
            Dim aSourceView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").DefaultView

            Dim m_SrcBindingSource As New BindingSource
            m_SrcBindingSource.DataSource = aSourceView

            EditorStartup.CurrentDescriptor.SetFormulasSource(m_SrcBindingSource)

            ' In questo modo funzionano le cose
            ControlRegistry.GetFormulas().Formulas_Navigator.BindingSource = EditorStartup.CurrentDescriptor.GetFormulasSource()
            ControlRegistry.GetFormulas().Formulas_Navigator.Refresh()

            ControlRegistry.EditorFlagFormulasBound = True

            ControlRegistry.GetFormulas().FORMULA_ID.DataBindings.Clear()
            ControlRegistry.GetFormulas().FORMULA_ID.DataBindings.Add("Text", EditorStartup.CurrentDescriptor.GetFormulasSource(), "ID")

            ' The grid takes the same filtered DataView directly, so it shows the same rows that
            ' the navigator walks.
            With ControlRegistry.GetFormulas().Formula_DATAGRID
                .AutoGenerateColumns = False

                .DataSource = aSourceView

                ' With AutoGenerateColumns off and the columns cleared, only the four columns
                ' added below appear, each tied to its data field by DataPropertyName.
                .Columns.Clear()


                ' Every column is added under the name "ID", so each one is configured through the
                ' last index, Columns.Count - 1, rather than by name; its header text comes from
                ' VoceDiDatabaseMenu with a per-column key.
                .Columns.Add("ID", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "COLUMN_FORMULA_ID", Nothing))
                .Columns(.Columns.Count - 1).DataPropertyName = "ID"
                .Columns(.Columns.Count - 1).ReadOnly = True
                ' The Control background makes the read-only cells look like disabled fields.
                .Columns(.Columns.Count - 1).DefaultCellStyle.BackColor = SystemColors.Control

                .Columns.Add("ID", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "COLUMN_FORMULA_TEXT", Nothing))
                .Columns(.Columns.Count - 1).DataPropertyName = "Formula"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).DefaultCellStyle.BackColor = SystemColors.Control

                .Columns.Add("ID", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "COLUMN_INVERSEFORMULA_TEXT", Nothing))
                .Columns(.Columns.Count - 1).DataPropertyName = "InverseFormula"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).DefaultCellStyle.BackColor = SystemColors.Control

                .Columns.Add("ID", ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "COLUMN_FORMULA_NOTES", Nothing))
                .Columns(.Columns.Count - 1).DataPropertyName = "Notes"
                .Columns(.Columns.Count - 1).ReadOnly = True
                .Columns(.Columns.Count - 1).DefaultCellStyle.BackColor = SystemColors.Control

                ' AllCells sizes each column to its widest cell, header included, and the whole
                ' grid is read-only.
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                .ReadOnly = True
            End With

            ' FormatGrid runs after the columns exist, so it works on the final column set.
            FormatGrid(ControlRegistry.GetFormulas().Formula_DATAGRID)
            ' The tab is enabled even when the current type has no formulas; only the delete
            ' button depends on rows existing.
            EditorStartup.CurrentDescriptor.TabPageCalibrationFormulas.Enabled = True

            If ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationFormulas").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0 Then
                ' This method only ever shows the delete button; nothing here hides it for a type
                ' without formulas.
                ControlRegistry.GetFormulas().Formulas_Navigator_Elimina.Visible = True

                ControlRegistry.GetFormulas().CambiaRecordSecco()

            End If
        End If

    End Sub

End Module
End Namespace
