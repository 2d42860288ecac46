' Sets up the editor's memory-map tab, turns the input controls of the array, values and limits
' editors on or off while leaving their navigators usable, binds data sources to grids, and lays
' out the columns of the limits grid. ConfigureColumns relies on shared state: the ElfOriented
' flag of DeviceContext.ActiveDevice.CurrentDevice and the language settings in
' Generico.SharedVars. From these it sets each known column's header, order, visibility,
' editability and background. LoadLimitsGrid assigns the data source before it calls
' ConfigureColumns, because ConfigureColumns only acts on columns that are present when it runs.
' The Set...ControlsEnabled routines all use the same loop over the direct children of a layout
' panel, skipping the panel's navigator by name.
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports IxneLor.FormAndControlModule
Imports IxdeLio
Imports DeviceEditorControlRegistry
Namespace DeviceCalibration
    Partial Module CalibrationImporter
        ''' <summary>
        ''' Builds a new Memory_Control, registers it in ControlRegistry, and places it on the tab
        ''' page keyed "TabPageMemoryMap" of the current descriptor's main tabs. The lookup is by
        ''' key, so that tab page must already exist. Each call registers and adds a fresh control
        ''' instance.
        ''' </summary>
        Public Sub AddMemoryMapTab()


            '-----------------------------------------------
            ControlRegistry.EditorFlagMemoryMapLoaded = False
            'OBSOLETA 
            '-----------------------------------------------

            ControlRegistry.SetMemory(New Memory_Control)

            ' Adds whatever GetMemory returns, so this step depends on the registry handing back
            ' the instance set on the line above.
            DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageMemoryMap").Controls.Add(ControlRegistry.GetMemory)
            ' With Fill docking, the memory control takes up the whole tab page and resizes with
            ' it.
            ControlRegistry.GetMemory.Dock = DockStyle.Fill




        End Sub
        ''' <summary>
        ''' Enables or disables every direct child of the container's LayOut_Main_split except the
        ''' one named "MyNavigator". The user can therefore still move between array elements while
        ''' editing is locked. Controls nested deeper are not visited individually.
        ''' </summary>
        Public Sub SetArrayControlsEnabled(ByVal container As ArrayContainerControl, ByVal enabled As Boolean)
            ' The enumerator is declared outside the Try so the Finally block can reach it. If
            ' GetEnumerator throws, the variable stays Nothing, the TypeOf test is False, and
            ' nothing is disposed.
            Dim enumerator As System.Collections.IEnumerator
            Try
                enumerator = container.LayOut_Main_split.Controls.GetEnumerator()
                While enumerator.MoveNext()
                    Dim ctrl As System.Windows.Forms.Control
                    ctrl = CType(enumerator.Current, System.Windows.Forms.Control)
                    ' An exact name match on the navigator hits the empty branch, which leaves
                    ' that control's Enabled state untouched. Every other child takes the
                    ' requested value.
                    Select Case ctrl.Name
                        Case "MyNavigator"
                        Case Else
                            ctrl.Enabled = enabled
                    End Select
                End While
            Finally
                ' Disposes the enumerator only when it implements IDisposable, which is the same
                ' cleanup a For Each loop performs.
                If TypeOf enumerator Is System.IDisposable Then
                    CType(enumerator, System.IDisposable).Dispose()
                End If
            End Try
            ' These two buttons are set outside the loop, so they follow the requested state even
            ' though the navigator control itself is skipped.
            container.Array_Navigator_Elimina.Enabled = enabled
            container.Array_pulsante_eredita.Enabled = enabled
        End Sub
        ''' <summary>
        ''' Same enable or disable pass as SetArrayControlsEnabled, applied to the registry's Values
        ''' editor. It walks the children of LayOut_Main_Split and skips "Values_Navigator".
        ''' GetValues() is called again at every access instead of being held in a local.
        ''' </summary>
        Public Sub SetValuesControlsEnabled(ByVal enabled As Boolean)
            Dim enumerator As System.Collections.IEnumerator
            Try
                enumerator = ControlRegistry.GetValues().LayOut_Main_Split.Controls.GetEnumerator()
                While enumerator.MoveNext()
                    Dim ctrl As System.Windows.Forms.Control
                    ctrl = CType(enumerator.Current, System.Windows.Forms.Control)
                    Select Case ctrl.Name
                        Case "Values_Navigator"
                        Case Else
                            ctrl.Enabled = enabled
                    End Select
                End While
            Finally
                If TypeOf enumerator Is System.IDisposable Then
                    CType(enumerator, System.IDisposable).Dispose()
                End If
            End Try
            ' The delete and inherit buttons are set explicitly after the loop, so they track the
            ' requested state whatever the navigator's own state is.
            ControlRegistry.GetValues().Values_Pulsante_Elimina.Enabled = enabled
            ControlRegistry.GetValues().Values_pulsante_eredita.Enabled = enabled
        End Sub
        ''' <summary>
        ''' Same pass for the registry's Limits editor over the children of LayOut_Main, skipping
        ''' "Limits_Navigator". Unlike the array and values routines, it sets no extra buttons
        ''' afterwards.
        ''' </summary>
        Public Sub SetLimitsControlsEnabled(ByVal enabled As Boolean)
            Dim enumerator As System.Collections.IEnumerator
            Try
                enumerator = ControlRegistry.GetLimits().LayOut_Main.Controls.GetEnumerator()
                While enumerator.MoveNext()
                    Dim ctrl As System.Windows.Forms.Control
                    ctrl = CType(enumerator.Current, System.Windows.Forms.Control)
                    Select Case ctrl.Name
                        Case "Limits_Navigator"
                        Case Else
                            ctrl.Enabled = enabled
                    End Select
                End While
            Finally
                If TypeOf enumerator Is System.IDisposable Then
                    CType(enumerator, System.IDisposable).Dispose()
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Binds first and configures second. ConfigureColumns skips any column the grid does not
        ''' yet contain, so reversing the order would leave columns created by the binding
        ''' unformatted.
        ''' </summary>
        Public Sub LoadLimitsGrid(ByVal grid As System.Windows.Forms.DataGridView, ByVal source As System.Windows.Forms.BindingSource, ByVal owner As System.Windows.Forms.Control)
            grid.DataSource = source
            ConfigureColumns(grid, owner)
        End Sub
        ''' <summary>
        ''' Binds a SuperGrid and leaves ShowDetails reflecting whether the source has rows: 0 rows
        ''' gives False, 3 rows gives True. ShowDetails is set to True before the assignment and
        ''' cleared only afterwards, so it is True while DataSource is being set, even for an empty
        ''' source.
        ''' </summary>
        Public Sub BindSuperGrid(ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal source As BindingSource)
            ShowDetails = True
            grid.PrimaryGrid.DataSource = source
            If source.Count = 0 Then
                ShowDetails = False
            End If
        End Sub
        ''' <summary>
        ''' Copies header text, visibility, display position, read-only state and background color
        ''' from one DataGridView column to another. Each property is written only when it differs,
        ''' which avoids redundant setter work. Changing DisplayIndex makes the DataGridView shift
        ''' the positions of other columns.
        ''' </summary>
        Public Sub CopyColumnSettings(ByVal target As DataGridViewColumn, ByVal source As DataGridViewColumn)

            If target.HeaderText <> source.HeaderText Then target.HeaderText = source.HeaderText
            If target.Visible <> source.Visible Then target.Visible = source.Visible
            If target.DisplayIndex <> source.DisplayIndex Then target.DisplayIndex = source.DisplayIndex
            If target.ReadOnly <> source.ReadOnly Then target.ReadOnly = source.ReadOnly
            If target.DefaultCellStyle.BackColor <> source.DefaultCellStyle.BackColor Then target.DefaultCellStyle.BackColor = source.DefaultCellStyle.BackColor

        End Sub
        ''' <summary>
        ''' SuperGrid counterpart of CopyColumnSettings. The background is copied as a pair of
        ''' colors, but only when Color1 differs. A source that differs from the target only in
        ''' Color2 therefore does not change the target.
        ''' </summary>
        Public Sub CopyGridColumnSettings(ByVal target As DevComponents.DotNetBar.SuperGrid.GridColumn, ByVal source As DevComponents.DotNetBar.SuperGrid.GridColumn)

            If target.HeaderText <> source.HeaderText Then target.HeaderText = source.HeaderText
            If target.Visible <> source.Visible Then target.Visible = source.Visible
            If target.DisplayIndex <> source.DisplayIndex Then target.DisplayIndex = source.DisplayIndex
            If target.ReadOnly <> source.ReadOnly Then target.ReadOnly = source.ReadOnly
            If target.CellStyles.Default.Background.Color1 <> source.CellStyles.Default.Background.Color1 Then
                target.CellStyles.Default.Background.Color1 = source.CellStyles.Default.Background.Color1
                target.CellStyles.Default.Background.Color2 = source.CellStyles.Default.Background.Color2
            End If
        End Sub
#Region "visibility and rendering of the columns"
        ''' <summary>
        ''' Lays out the limits grid in a fixed order: ID, Formula, FactoryName, Address, NByte or
        ''' OffsetByte, then names, descriptions, the ASAP columns, the reference channels,
        ''' Exportable, Open and Oscilloscope. Every column it does not know is hidden, except those
        ''' whose names contain "VarNameL" or "DescL". Each block runs only if its column exists. A
        ''' missing column raises no error and takes no position.
        ''' </summary>
        Public Sub ConfigureColumns(ByVal grid As System.Windows.Forms.DataGridView, ByVal owner As System.Windows.Forms.Control)


            ' Running position counter. It is incremented before each assignment, so the first
            ' placed column gets DisplayIndex 0. Example on an ELF device with ID, FactoryName,
            ' Address and NByte: the indexes are 0, 1, 2 and 3. Hidden columns that still
            ' increment the counter also take a position.
            Dim idx As Integer = -1
            Dim col As System.Windows.Forms.DataGridViewColumn
            If grid.Columns.Contains("ID") Then
                col = grid.Columns("ID")
                ' Header texts come from VoceDiDatabaseMenu, looked up by the form name
                ' "frmDeviceEditor" and a label key, so they follow the program's language tables.
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ID")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = False
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
                CopyColumnSettings(grid.Columns("ID"), col)
            End If
            If grid.Columns.Contains("Formula") Then
                col = grid.Columns("Formula")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FORMULA")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = False
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
                CopyColumnSettings(grid.Columns("Formula"), col)
            End If

            If grid.Columns.Contains("FactoryName") Then
                col = grid.Columns("FactoryName")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                ' On ELF-oriented devices the factory name is locked. The gray Control background
                ' marks it as not editable, while the white Window background marks an editable
                ' cell.
                If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                    col.ReadOnly = True
                    col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                Else
                    col.ReadOnly = False
                    col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Window
                End If
                CopyColumnSettings(grid.Columns("FactoryName"), col)
            End If
            'adr offset byte
            If grid.Columns.Contains("Address") Then
                col = grid.Columns("Address")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ADDRESS")
                ' The address is shown only for ELF-oriented devices. It consumes a DisplayIndex
                ' either way, so on a non-ELF device the next shown column still starts one
                ' position later.
                col.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = True
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("Address"), col)
            End If
            ' NByte and OffsetByte are mutually exclusive: ELF devices show NByte and the others
            ' show OffsetByte. The hidden one of the pair does not advance the counter.
            If grid.Columns.Contains("NByte") Then
                col = grid.Columns("NByte")
                If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                    col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NBYTE")
                    col.Visible = True
                    idx = idx + 1
                    col.DisplayIndex = idx
                    col.ReadOnly = True
                    col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                Else
                    col.Visible = False

                End If
                CopyColumnSettings(grid.Columns("NByte"), col)
            End If
            If grid.Columns.Contains("OffsetByte") Then
                col = grid.Columns("OffsetByte")
                If Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                    col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OFFSETBYTE")
                    col.Visible = True
                    idx = idx + 1
                    col.DisplayIndex = idx
                    col.ReadOnly = True
                    col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                Else
                    col.Visible = False
                End If
                CopyColumnSettings(grid.Columns("OffsetByte"), col)
            End If
            Dim colNamePrefix As String
            Dim colText As String
            colNamePrefix = "VarNameL"
            colText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES")
            ' Per-language column names are the prefix plus the language index. Str gives
            ' non-negative numbers a leading space, which Trim removes, so language 2 becomes
            ' "VarNameL2". The selected language's column is placed first.
            If grid.Columns.Contains(colNamePrefix & Trim(Str(Generico.SharedVars.extern_Selected_Language))) Then
                col = grid.Columns(colNamePrefix & Trim(Str(Generico.SharedVars.extern_Selected_Language)))
                ' When translations are collapsed, only the selected language's column stays
                ' visible, so its header drops the language name in brackets.
                If Generico.SharedVars.extern_TraslationsAreCollapsed Then
                    col.HeaderText = colText
                Else
                    col.HeaderText = colText & " (" & Generico.SharedVars.LanguageNames(Generico.SharedVars.extern_Selected_Language) & ")"
                End If
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                CopyColumnSettings(grid.Columns(colNamePrefix & Trim(Str(Generico.SharedVars.extern_Selected_Language))), col)

            End If
            ' Places the other languages' name columns after the selected one, in index order.
            ' Example with languages 0 to 2 and language 1 selected: VarNameL1, VarNameL0,
            ' VarNameL2. Collapsed columns are hidden but still take a position.
            For w = 0 To UBound(Generico.SharedVars.LanguageNames)
                If w <> Generico.SharedVars.extern_Selected_Language Then
                    If grid.Columns.Contains(colNamePrefix & Trim(Str(w))) Then
                        col = grid.Columns(colNamePrefix & Trim(Str(w)))
                        col.HeaderText = colText & " (" & Generico.SharedVars.LanguageNames(w) & ")"
                        col.Visible = Not Generico.SharedVars.extern_TraslationsAreCollapsed
                        idx = idx + 1
                        col.DisplayIndex = idx
                        CopyColumnSettings(grid.Columns(colNamePrefix & Trim(Str(w))), col)

                    End If

                End If
            Next w

            ' Descriptions repeat the names logic with the "DescL" prefix and their own header
            ' label, so they follow all of the name columns.
            colNamePrefix = "DescL"
            colText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_DESCRIPTIONS")
            If grid.Columns.Contains(colNamePrefix & Trim(Str(Generico.SharedVars.extern_Selected_Language))) Then
                col = grid.Columns(colNamePrefix & Trim(Str(Generico.SharedVars.extern_Selected_Language)))
                If Generico.SharedVars.extern_TraslationsAreCollapsed Then
                    col.HeaderText = colText
                Else
                    col.HeaderText = colText & " (" & Generico.SharedVars.LanguageNames(Generico.SharedVars.extern_Selected_Language) & ")"
                End If
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                CopyColumnSettings(grid.Columns(colNamePrefix & Trim(Str(Generico.SharedVars.extern_Selected_Language))), col)
            End If
            For w = 0 To UBound(Generico.SharedVars.LanguageNames)
                If w <> Generico.SharedVars.extern_Selected_Language Then
                    If grid.Columns.Contains(colNamePrefix & Trim(Str(w))) Then
                        col = grid.Columns(colNamePrefix & Trim(Str(w)))
                        col.HeaderText = colText & " (" & Generico.SharedVars.LanguageNames(w) & ")"
                        col.Visible = Not Generico.SharedVars.extern_TraslationsAreCollapsed
                        idx = idx + 1
                        col.DisplayIndex = idx
                        CopyColumnSettings(grid.Columns(colNamePrefix & Trim(Str(w))), col)
                    End If
                End If
            Next w
            If grid.Columns.Contains("ASAPName") Then
                col = grid.Columns("ASAPName")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                CopyColumnSettings(grid.Columns("ASAPName"), col)
            End If
            ' Always shown and read-only when present, with the gray background that marks locked
            ' cells.
            If grid.Columns.Contains("ASAP3UsesELFAddress") Then
                col = grid.Columns("ASAP3UsesELFAddress")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3USESELFADDRESS")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = True
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("ASAP3UsesELFAddress"), col)
            End If
            ' The variable's reference channel is shown only when the grid also has a BreakPoint1
            ' channel column, so it appears only together with the breakpoint channels. Otherwise
            ' it is hidden without taking a position.
            If grid.Columns.Contains("Var_ReferenceChannel") Then
                col = grid.Columns("Var_ReferenceChannel")
                If grid.Columns.Contains("BreakPoint1_ReferenceChannel") Then
                    col.HeaderText = "Var " & VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL")
                    col.Visible = True
                    idx = idx + 1
                    col.DisplayIndex = idx
                    col.ReadOnly = True
                    col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                Else
                    col.Visible = False
                End If
                CopyColumnSettings(grid.Columns("Var_ReferenceChannel"), col)
            End If
            ' The three breakpoint channel columns share one label and are told apart by the
            ' "BP1", "BP2" and "BP3" prefixes. All of them are read-only.
            If grid.Columns.Contains("BreakPoint1_ReferenceChannel") Then
                col = grid.Columns("BreakPoint1_ReferenceChannel")
                col.HeaderText = "BP1 " & VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = True
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("BreakPoint1_ReferenceChannel"), col)
            End If
            If grid.Columns.Contains("BreakPoint2_ReferenceChannel") Then
                col = grid.Columns("BreakPoint2_ReferenceChannel")
                col.HeaderText = "BP2 " & VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = True
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("BreakPoint2_ReferenceChannel"), col)
            End If
            If grid.Columns.Contains("BreakPoint3_ReferenceChannel") Then
                col = grid.Columns("BreakPoint3_ReferenceChannel")
                col.HeaderText = "BP3 " & VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL")
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.ReadOnly = True
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("BreakPoint3_ReferenceChannel"), col)
            End If
            ' Exportable appears only for ELF-oriented devices. It is editable, with a white
            ' background, only when the owner control is named "frmASAP2". Under any other owner
            ' it is read-only and gray.
            If grid.Columns.Contains("Exportable") Then
                col = grid.Columns("Exportable")
                If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                    col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE")
                    col.Visible = True
                    idx = idx + 1
                    col.DisplayIndex = idx
                    'qui ci vuole molta consapevolezza
                    col.ReadOnly = Not (owner.Name = "frmASAP2")
                    If owner.Name <> "frmASAP2" Then
                        col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                    Else
                        col.DefaultCellStyle.BackColor = System.Drawing.Color.White
                    End If

                Else
                    col.Visible = False

                End If
                CopyColumnSettings(grid.Columns("Exportable"), col)

            End If

            ' Open and Oscilloscope are always shown read-only at the end of the ordered sequence.
            If grid.Columns.Contains("Open") Then
                col = grid.Columns("Open")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE")
                col.ReadOnly = True
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("Open"), col)
            End If

            If grid.Columns.Contains("Oscilloscope") Then
                col = grid.Columns("Oscilloscope")
                col.HeaderText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OSCILLOSCOPE")
                col.ReadOnly = True
                col.Visible = True
                idx = idx + 1
                col.DisplayIndex = idx
                col.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                CopyColumnSettings(grid.Columns("Oscilloscope"), col)
            End If
            ' Final sweep over every column. Names handled above fall into empty branches and keep
            ' the settings just applied. Everything else is hidden, except names that contain
            ' "VarNameL" or "DescL" anywhere. "Validated" lands in the Else branch and is hidden
            ' here, then shown again below only for ELF devices.
            For w = 0 To grid.Columns.Count - 1
                Dim colName As String = grid.Columns(w).Name
                Select Case colName
                    Case "ID"
                    Case "Formula"
                    Case "FactoryName"
                    Case "Address"
                    Case "NByte"
                    Case "OffsetByte"
                    Case "Exportable"
                    Case "Open"
                    Case "Oscilloscope"
                    Case "Var_ReferenceChannel", "BreakPoint1_ReferenceChannel", "BreakPoint2_ReferenceChannel", "BreakPoint3_ReferenceChannel"
                    Case "ASAPName"
                    Case "ASAP3UsesELFAddress"
                    Case Else
                        If Not (grid.Columns(w).Name.Contains("VarNameL") Or grid.Columns(w).Name.Contains("DescL")) Then
                            ' Visible is written only when the column is currently shown, so
                            ' columns that are already hidden are not set again.
                            If grid.Columns(w).Visible Then
                                grid.Columns(w).Visible = False
                            End If
                        End If

                End Select
            Next

            ' For ELF devices the Validated column becomes a narrow, fixed 20-pixel, untitled,
            ' read-only first column. Setting DisplayIndex 0 pushes the columns placed above one
            ' position to the right. On other devices it stays hidden from the sweep.
            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then

                If grid.Columns.Contains("Validated") Then
                    grid.Columns("Validated").DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control
                    grid.Columns("Validated").DisplayIndex = 0
                    grid.Columns("Validated").HeaderText = ""
                    grid.Columns("Validated").ReadOnly = True
                    grid.Columns("Validated").Width = 20
                    grid.Columns("Validated").AutoSizeMode = DataGridViewAutoSizeColumnMode.None
                    grid.Columns("Validated").Visible = True
                End If

            End If

            ' Mono does not apply the grid's AutoSizeRowsMode to the rows the binding adds: they keep the
            ' template's 17 pixels, too low for their text, and are drawn empty.
            grid.AutoResizeRows()

            ' Runs last, after the row heights have been recomputed, so it works on the grid's
            ' final row layout.
            Call CorreggiRappresentazioneVerticalScrollBarDataGridView(grid)

        End Sub

#End Region

    End Module
End Namespace
