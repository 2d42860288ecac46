' Loads the calibration object editors for the active device's current calibration type. Each
' loader (maps, curves, shared axes, single values) filters its DataTable's DefaultView to rows
' whose CalibrationTypeID equals NomeDesAttivo. It wraps that view in a new BindingSource stored
' on the editor form, then binds navigator and grid controls by reading the source back through
' the matching getter. The bound flag and the Navigator_inizializzato flags are cleared first and
' set True only after binding finishes, so they mark a fully loaded editor. Two tab helpers add or
' remove the shared-axes and formulas tab pages according to a mode flag and whether the table
' exists.
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports IxneLor.ECTSharedFunctionsModuleAC
Imports IxdeLio
Imports ECTDbClassLibrary
Imports DeviceEditorControlRegistry
Imports DeviceContext
Imports DeviceEditorHost
Imports CanIdEditor

Namespace DeviceCalibration
Partial Module CalibrationImporter


#Region "Function da modulo errato"

    ''' <summary>
    ''' Rebinds the maps editor and its Var, BreakPoint1 and BreakPoint2 editors to the maps rows of
    ''' the current calibration type; if the guard fails, the editor stays hidden and every flag
    ''' stays False.
    ''' </summary>
    Public Sub LoadMaps()
        ' Flags are reset before any binding so that code checking them sees the editors as not
        ' ready while the data source is swapped.
        ControlRegistry.EditorFlagMapsBound = False
        ControlRegistry.GetMapsMain().Navigator_inizializzato = False
        ControlRegistry.GetMapsVar().Navigator_inizializzato = False
        ControlRegistry.GetMapsBp1().Navigator_inizializzato = False
        ControlRegistry.GetMapsBp2().Navigator_inizializzato = False

        ' The main editor is hidden for the whole rebind and shown again only on the success path.
        ControlRegistry.GetMapsMain().Visible = False
        ' VB's And does not short-circuit, so Tables.Contains is evaluated even when
        ' HasValidCurrentTypeRow returns False.
        If HasValidCurrentTypeRow() And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationMaps") Then
            ' Controls are enabled only if at least one row matches; quotes in the name are
            ' doubled for the filter syntax, so A'B becomes 'A''B'. With no matching rows the
            ' binding still proceeds, just with controls disabled.
            SetArrayControlsEnabled(ControlRegistry.GetMapsMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)
            'imposto il rowfilter opportuno
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").DefaultView.RowFilter = "CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'"
            'imposto la binding source della dataview filtrata
            Dim mapsView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps").DefaultView
            ' The BindingSource is kept on the form, not locally, because the navigator, the grid
            ' binding and later handlers all reach it through GetMapsSource.
            Dim editorForm As DeviceEditorForm = EditorStartup.CurrentDescriptor
            Dim mapsSource As New BindingSource()
            mapsSource.DataSource = mapsView
            ' Each call creates a new BindingSource that replaces the previous one. It must be
            ' stored here before the navigator and grid read it back through GetMapsSource below.
            editorForm.SetMapsSource(mapsSource)

            'imposto la datasource per il navigator
            ControlRegistry.GetMapsMain().MyNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetMapsSource()
            ' Navigator binding must come before BindArrayTypeControl, which receives this same
            ' navigator.
            ControlRegistry.GetMapsMain().MyNavigator.Refresh()
            ' Binds the editor's grid to the same source the navigator uses, so moving the
            ' navigator moves the grid.
            BindArrayTypeControl(ControlRegistry.GetMapsMain(), EditorStartup.CurrentDescriptor.GetMapsSource(), ControlRegistry.GetMapsMain().MyNavigator)

            'imposto la proprieta' enable del button per eliminare i link ad un gruppo
            ControlRegistry.GetMapsMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetMapsMain().Groups.SelectedRows.Count > 0)

            'imposto le variabili modificabili se ci sono...
            ControlRegistry.GetMapsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetMapsVar(), "Var_")
            ' Each breakpoint editor is filled from the columns of the current row that carry its
            ' prefix, alongside the Var_ columns above.
            ControlRegistry.GetMapsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetMapsBp1(), "BreakPoint1_")
            ControlRegistry.GetMapsMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetMapsBp2(), "BreakPoint2_")

            'Applico le modifiche al navigator che contiene gli ID del table
            UpdateAddressStatus(ControlRegistry.GetMapsMain().MyNavigator, ControlRegistry.GetMapsMain())
            'chiamo la funzione che carica i dati nella super grid
            UpdateArraySize(ControlRegistry.GetMapsMain().MyNavigator, "CalibrationMaps", ControlRegistry.GetMapsMain())

            ' These flags go True only after the address status and array size have been
            ' recomputed, so True always means the editor reflects the new filtered view.
            ControlRegistry.EditorFlagMapsBound = True
            ControlRegistry.GetMapsMain().Navigator_inizializzato = True
            ControlRegistry.GetMapsVar().Navigator_inizializzato = True
            ControlRegistry.GetMapsBp1().Navigator_inizializzato = True
            ControlRegistry.GetMapsBp2().Navigator_inizializzato = True

            ' This method only enables the tab page; it is disabled elsewhere, if at all.
            ControlRegistry.GetMapsMain().Visible = True
            'abilito il tab della supergrid
            EditorStartup.CurrentDescriptor.TabPageCalibrationMaps.Enabled = True

            ' Loads the current record's data last, once the editor is bound, flagged and visible.
            ControlRegistry.GetMapsMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If
    End Sub

    ''' <summary>
    ''' Same sequence as LoadMaps, here for CalibrationCurves with one breakpoint editor. The
    ''' binding source is kept through SetCurvesSource.
    ''' </summary>
    Public Sub LoadCurves()
        ' Curves have no BreakPoint2 editor, so only three Navigator_inizializzato flags are reset
        ' and later set.
        ControlRegistry.EditorFlagCurvesBound = False
        ControlRegistry.GetCurvesMain().Navigator_inizializzato = False
        ControlRegistry.GetCurvesVar().Navigator_inizializzato = False
        ControlRegistry.GetCurvesBp1().Navigator_inizializzato = False

        ControlRegistry.GetCurvesMain().Visible = False
        ' Same guard as the maps loader: with the table missing or no valid type row, the curves
        ' editor stays hidden and unflagged.
        If HasValidCurrentTypeRow() And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationCurves") Then
            SetArrayControlsEnabled(ControlRegistry.GetCurvesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)
            'imposto il rowfilter opportuno
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").DefaultView.RowFilter = "CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'"
            'imposto la binding source della dataview filtrata
            Dim curvesView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves").DefaultView
            Dim editorForm As DeviceEditorForm = EditorStartup.CurrentDescriptor
            Dim curvesSource As New BindingSource()
            curvesSource.DataSource = curvesView
            ' SetCurvesSource must run before the navigator and grid read the source back through
            ' GetCurvesSource.
            editorForm.SetCurvesSource(curvesSource)

            'imposto la datasource per il navigator
            ControlRegistry.GetCurvesMain().MyNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetCurvesSource()
            ControlRegistry.GetCurvesMain().MyNavigator.Refresh()
            BindArrayTypeControl(ControlRegistry.GetCurvesMain(), EditorStartup.CurrentDescriptor.GetCurvesSource(), ControlRegistry.GetCurvesMain().MyNavigator)

            'imposto la proprieta' enable del button per eliminare i link ad un gruppo
            ControlRegistry.GetCurvesMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetCurvesMain().Groups.SelectedRows.Count > 0)

            'imposto le variabili modificabili se ci sono...
            ControlRegistry.GetCurvesMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCurvesVar(), "Var_")
            ' Only one breakpoint prefix applies to curves.
            ControlRegistry.GetCurvesMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetCurvesBp1(), "BreakPoint1_")

            'Applico le modifiche al navigator che contiene gli ID del table
            UpdateAddressStatus(ControlRegistry.GetCurvesMain().MyNavigator, ControlRegistry.GetCurvesMain())
            'chiamo la funzione che carica i dati nella super grid
            UpdateArraySize(ControlRegistry.GetCurvesMain().MyNavigator, "CalibrationCurves", ControlRegistry.GetCurvesMain())

            ControlRegistry.EditorFlagCurvesBound = True
            ControlRegistry.GetCurvesMain().Navigator_inizializzato = True
            ControlRegistry.GetCurvesVar().Navigator_inizializzato = True
            ControlRegistry.GetCurvesBp1().Navigator_inizializzato = True

            ControlRegistry.GetCurvesMain().Visible = True
            'abilito il tab della supergrid
            EditorStartup.CurrentDescriptor.TabPageCalibrationCurves.Enabled = True

            ' As with maps, record data is loaded only after binding and flags are complete.
            ControlRegistry.GetCurvesMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If
    End Sub
    ''' <summary>
    ''' Shared-axes variant of the array loader, with one breakpoint editor and no Var editor.
    ''' </summary>
    Public Sub LoadSharedAxes()
        ControlRegistry.EditorFlagSharedAxesBound = False
        ControlRegistry.GetSharedAxesMain().Navigator_inizializzato = False
        ControlRegistry.GetSharedAxesBp1().Navigator_inizializzato = False
        ControlRegistry.GetSharedAxesMain().Visible = False
        ' Adds a third condition: shared axes load only when the device's ElfOriented flag is set;
        ' otherwise the editor stays hidden like in the other failed-guard cases.
        If HasValidCurrentTypeRow() And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") And ActiveDevice.CurrentDevice.ElfOriented Then
            SetArrayControlsEnabled(ControlRegistry.GetSharedAxesMain(), ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)
            'imposto il rowfilter opportuno

            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").DefaultView.RowFilter = "CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'"
            'imposto la binding source della dataview filtrata
            Dim axesView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes").DefaultView
            Dim editorForm As DeviceEditorForm = EditorStartup.CurrentDescriptor
            Dim axesSource As New BindingSource()
            axesSource.DataSource = axesView
            ' Shared axes use SetCalibrationBindingSource and GetCalibrationBindingSource instead
            ' of a dedicated setter and getter, so the navigator and grid below must read through
            ' GetCalibrationBindingSource.
            editorForm.SetCalibrationBindingSource(axesSource)

            'imposto la datasource per il navigator
            ControlRegistry.GetSharedAxesMain().MyNavigator.BindingSource = EditorStartup.CurrentDescriptor.GetCalibrationBindingSource()
            ControlRegistry.GetSharedAxesMain().MyNavigator.Refresh()
            ' Binds the grid to the same source just assigned to the navigator.
            BindArrayTypeControl(ControlRegistry.GetSharedAxesMain(), EditorStartup.CurrentDescriptor.GetCalibrationBindingSource(), ControlRegistry.GetSharedAxesMain().MyNavigator)

            'imposto la proprieta' enable del button per eliminare i link ad un gruppo
            ControlRegistry.GetSharedAxesMain().eliminaLinkAGruppo.Enabled = (ControlRegistry.GetSharedAxesMain().Groups.SelectedRows.Count > 0)

            'imposto le variabili modificabili se ci sono...
            ControlRegistry.GetSharedAxesMain().AggiornaVariabiliModificabiliBpArray(ControlRegistry.GetSharedAxesBp1(), "BreakPoint1_")

            'Applico le modifiche al navigator che contiene gli ID del table
            UpdateAddressStatus(ControlRegistry.GetSharedAxesMain().MyNavigator, ControlRegistry.GetSharedAxesMain())
            'chiamo la funzione che carica i dati nella super grid
            UpdateArraySize(ControlRegistry.GetSharedAxesMain().MyNavigator, "CalibrationSharedAxes", ControlRegistry.GetSharedAxesMain())

            ' Only the main and BreakPoint1 flags exist for shared axes; both go True after the
            ' size update.
            ControlRegistry.EditorFlagSharedAxesBound = True
            ControlRegistry.GetSharedAxesMain().Navigator_inizializzato = True
            ControlRegistry.GetSharedAxesBp1().Navigator_inizializzato = True

            ControlRegistry.GetSharedAxesMain().Visible = True
            'abilito il tab della supergrid
            EditorStartup.CurrentDescriptor.TabPageCalibrationSharedAxes.Enabled = True

            ' Record data is loaded once the editor is visible.
            ControlRegistry.GetSharedAxesMain().LoadDataOfCurrentCalibrationArrayRecord()
        End If
    End Sub

    ''' <summary>
    ''' With mode True and the table present, ensures a shared-axes tab page exists and hosts the
    ''' editor; in every other case removes that page if present.
    ''' </summary>
    Public Sub SetSharedAxesTab(ByVal mode As Boolean)
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationSharedAxes") And mode Then
            Dim trovato As Boolean
            trovato = False
            ' Pages are matched by Name, so the key passed to Add below must stay identical to
            ' this string.
            For Each MyTab As TabPage In EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages
                If MyTab.Name = "TabPageCalibrationSharedAxes" Then
                    trovato = True
                    Exit For
                End If
            Next
            If Not trovato Then
                ' TabPages.Add(key, text) creates a new page whose Name is the key, which makes
                ' both the keyed lookups below and the search above work. The caption comes from
                ' the localized menu lookup.
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Add("TabPageCalibrationSharedAxes", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing))
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes").BackColor = Color.Transparent
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes").UseVisualStyleBackColor = True

                'aggiungo l'objectEditor al pannello, lo dock e lo rendo visibile
                EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.Controls.Add(ControlRegistry.GetSharedAxesMain())
                ' The background panel fills the tab page and holds the editor; the panel is added
                ' to the page only after the editor is inside it.
                EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.Dock = DockStyle.Fill
                EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.Visible = True

                'aggiungo lo sfondo al tab
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationSharedAxes").Controls.Add(EditorStartup.CurrentDescriptor.SharedAxes_Sfondo)
                EditorStartup.CurrentDescriptor.SharedAxes_Sfondo.BackColor = Color.Transparent
            End If
        Else
            ' MyTab is declared outside the loop so that after Exit For it still refers to the
            ' matched page for Remove.
            Dim trovato As Boolean = False
            Dim MyTab As TabPage = Nothing
            For Each MyTab In EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages
                If MyTab.Name = "TabPageCalibrationSharedAxes" Then
                    trovato = True
                    Exit For
                End If
            Next
            ' If the loop ends without a match, trovato stays False and nothing is removed, so
            ' calling this with no tab present is harmless.
            If trovato Then
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Remove(MyTab)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same add-or-remove logic as the shared-axes tab, except that it adds the form's existing
    ''' TabPageCalibrationFormulas instance, not a new page.
    ''' </summary>
    Public Sub SetFormulasTab(ByVal mode As Boolean)
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationFormulas") And mode Then
            Dim trovato As Boolean
            trovato = False
            For Each MyTab As TabPage In EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages
                If MyTab.Name = "TabPageCalibrationFormulas" Then
                    trovato = True
                    Exit For
                End If
            Next
            If Not trovato Then
                ' The keyed lookups below find this page only if its Name equals
                ' "TabPageCalibrationFormulas".
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Add(EditorStartup.CurrentDescriptor.TabPageCalibrationFormulas)
                ' The caption is set after adding, from the localized menu lookup; an existing
                ' page is re-captioned in the Else branch.
                EditorStartup.CurrentDescriptor.TabPageCalibrationFormulas.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_FORMULAS", Nothing)
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas").BackColor = Color.Transparent
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas").UseVisualStyleBackColor = True

                'aggiungo l'objectEditor al pannello, lo dock e lo rendo visibile
                EditorStartup.CurrentDescriptor.Formulas_Sfondo.Controls.Add(ControlRegistry.GetFormulas())
                EditorStartup.CurrentDescriptor.Formulas_Sfondo.Dock = DockStyle.Fill
                EditorStartup.CurrentDescriptor.Formulas_Sfondo.Visible = True

                'aggiungo lo sfondo al tab
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas").Controls.Add(EditorStartup.CurrentDescriptor.Formulas_Sfondo)
                EditorStartup.CurrentDescriptor.Formulas_Sfondo.BackColor = Color.Transparent
            Else
                'modifico il nome della tab nel caso di un cambio di linguaggio
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages("TabPageCalibrationFormulas").Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TAB_FORMULAS", Nothing)
            End If
        Else
            ' Removal uses the same search as the shared-axes helper; with no page found, nothing
            ' happens.
            Dim trovato As Boolean = False
            Dim MyTab As TabPage = Nothing
            For Each MyTab In EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages
                If MyTab.Name = "TabPageCalibrationFormulas" Then
                    trovato = True
                    Exit For
                End If
            Next
            If trovato Then
                EditorStartup.CurrentDescriptor.TabCalibrationsObjects.TabPages.Remove(MyTab)
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Rebinds the single-value editor to the CalibrationValues rows of the current calibration
    ''' type.
    ''' </summary>
    Public Sub ShowCalibrationValues()
        ControlRegistry.EditorFlagValuesBound = False

        ' Unlike the array loaders, the tab page itself is disabled at the start, so a failed
        ' guard leaves the values tab disabled and its panel hidden.
        EditorStartup.CurrentDescriptor.TabPageCalibrationValues.Enabled = False
        EditorStartup.CurrentDescriptor.Values_Sfondo.Visible = False

        If HasValidCurrentTypeRow() And ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationValues") Then
            ' A single enable switch covers the values controls, set from whether any row matches
            ' the escaped type name.
            SetValuesControlsEnabled(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").Select("CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'").Length > 0)
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").DefaultView.RowFilter = "CalibrationTypeID='" & Replace(ActiveDevice.CurrentDevice.NomeDesAttivo, "'", "''") & "'"
            Dim valuesView As DataView = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues").DefaultView
            Dim editorForm As DeviceEditorForm = EditorStartup.CurrentDescriptor
            Dim valuesSource As New BindingSource()
            valuesSource.DataSource = valuesView
            ' Stored before the navigator and BindSuperGrid read it back through GetValuesSource.
            editorForm.SetValuesSource(valuesSource)

            'imposto il binding source per il nuovo navigator
            ControlRegistry.GetValues().Values_Navigator.BindingSource = EditorStartup.CurrentDescriptor.GetValuesSource()
            ControlRegistry.GetValues().Values_Navigator.Refresh()

            ' Unlike the array loaders, EditorFlagValuesBound goes True before BindSuperGrid and before the
            ' panel is shown, not at the very end.
            ControlRegistry.EditorFlagValuesBound = True

            'aggiorno il database wizard del column supergrid
            BindSuperGrid(ControlRegistry.GetValues().VALUES_ALL, EditorStartup.CurrentDescriptor.GetValuesSource())

            ' The panel is shown only after the grid is bound to the filtered source.
            EditorStartup.CurrentDescriptor.Values_Sfondo.Visible = True

            'RIABILITO L'ENABLE DEL TAB
            EditorStartup.CurrentDescriptor.TabPageCalibrationValues.Enabled = True
            ' Loads the current record once the tab is enabled again.
            ControlRegistry.GetValues().LoadDataOfCurrentCalibrationValueRecord()
        End If
    End Sub

End Module
End Namespace
