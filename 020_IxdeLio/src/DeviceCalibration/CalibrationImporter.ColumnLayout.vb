' Arranges the columns of a SuperGrid that lists device variables: it orders them, labels them
' with localized text, shows or hides them, and marks which ones can be edited. ApplyColumnLayout
' walks a fixed sequence of known column names and uses a single running counter to give each
' column it places the next DisplayIndex. Language-specific name and description columns are
' placed after the fixed columns, with the selected language first. Unknown columns are then
' hidden, and any column still without a position is appended at the end. Visibility and
' editability depend on the active device's ElfOriented flag, the shared language settings and the
' host control's name.
Namespace DeviceCalibration
Partial Module CalibrationImporter
    ''' <summary>
    ''' The grid's columns are found by name, and each block runs only if its column exists, so a
    ''' grid that lacks some columns still gets a layout. The only thing read from m is its Name,
    ''' which controls whether the Exportable column can be edited.
    ''' </summary>
    Public Sub ApplyColumnLayout(ByVal e As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByVal m As System.Windows.Forms.Control)
        ' ShowDetails is forced on for the whole layout pass, and the previous value is put back
        ' at the end of the method.
        Dim previousShowDetails As Boolean = _showDetails
        ShowDetails = True
        ' Position counter: each placed column does x = x + 1 before DisplayIndex = x, so the
        ' first placed column gets index 0.
        Dim x As Integer = -1
        ' BEGIN WORK HERE WITH SUPER GRID MODEL

        Dim col As DevComponents.DotNetBar.SuperGrid.GridColumn

        ' The Validated column is a fixed 20-pixel, untitled, non-resizable status column. It is
        ' always given a position, but it is shown only for ElfOriented devices.
        If e.PrimaryGrid.Columns.Contains("Validated") Then
            col = e.PrimaryGrid.Columns("Validated")
            ' Columns that cannot be edited are painted with the Control system colour, and
            ' editable ones with Window, so users can see which cells they can change.
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
            x = x + 1
            col.DisplayIndex = x
            col.HeaderText = ""
            col.AllowEdit = False
            ' Width is written only when it differs from 20, which skips a needless assignment on
            ' later passes.
            If e.PrimaryGrid.Columns("Validated").Width <> 20 Then e.PrimaryGrid.Columns("Validated").Width = 20
            col.AutoSizeMode = DevComponents.DotNetBar.SuperGrid.ColumnAutoSizeMode.None
            col.ResizeMode = DevComponents.DotNetBar.SuperGrid.ColumnResizeMode.None
            col.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented
        End If

        ' Header texts come from VoceDiDatabaseMenu, looked up under the "frmDeviceEditor" section
        ' with a label key. The columns therefore follow the current UI language rather than the
        ' data field names.
        If e.PrimaryGrid.Columns.Contains("ID") Then
            col = e.PrimaryGrid.Columns("ID")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ID", Nothing)

            col.Visible = True

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = True
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Window
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Window
            ' Every configured column is passed to CopyGridColumnSettings after its own settings
            ' are applied, so that call sees the final header, position and style.
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("ID"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("TabAdr") Then
            col = e.PrimaryGrid.Columns("TabAdr")
            ' The colons are removed from the label text, because the same text is also used as a
            ' form field label.
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_INDEX", Nothing).Replace(":", "")
            ' TabAdr is the opposite of Address: it is visible only for devices that are not
            ' ElfOriented. Both columns still use up a position, so the indices of later columns
            ' stay the same whichever device is active.
            col.Visible = Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = False
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("TabAdr"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("Formula") Then
            col = e.PrimaryGrid.Columns("Formula")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FORMULA", Nothing)
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = True
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Window
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Window

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("Formula"), col)
        End If

        ' FactoryName is always shown, but it can be edited only when the device is not
        ' ElfOriented. For ElfOriented devices it becomes a grey read-only column.
        If e.PrimaryGrid.Columns.Contains("FactoryName") Then
            col = e.PrimaryGrid.Columns("FactoryName")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)

            col.Visible = True

            x = x + 1
            col.DisplayIndex = x

            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                col.AllowEdit = False
                col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
                col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
            Else
                col.AllowEdit = True
                col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Window
                col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Window
            End If

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("FactoryName"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("Address") Then
            col = e.PrimaryGrid.Columns("Address")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ADDRESS", Nothing)
            ' Example with all columns present and ElfOriented True: Validated=0, ID=1, TabAdr=2
            ' (hidden), Formula=3, FactoryName=4, Address=5, NByte=6. OffsetByte is then skipped,
            ' so the first name column gets 7.
            col.Visible = DeviceContext.ActiveDevice.CurrentDevice.ElfOriented
            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = False
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("Address"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("NByte") Then
            col = e.PrimaryGrid.Columns("NByte")
            ' Unlike TabAdr and Address, NByte uses up a position only when it is shown. When
            ' hidden, it keeps its old DisplayIndex unless that is negative, in which case the
            ' final loop appends it.
            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NBYTE", Nothing)
                col.Visible = True

                x = x + 1
                col.DisplayIndex = x
                col.AllowEdit = False
                col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
                col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Else
                col.Visible = False
            End If
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("NByte"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("OffsetByte") Then
            col = e.PrimaryGrid.Columns("OffsetByte")

            ' OffsetByte is the counterpart of NByte: it is placed and labelled only for devices
            ' that are not ElfOriented, and otherwise it is hidden without consuming a position.
            If Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OFFSETBYTE", Nothing)
                col.Visible = True

                x = x + 1
                col.DisplayIndex = x
                col.AllowEdit = False
                col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
                col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Else
                col.Visible = False
            End If

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("OffsetByte"), col)
        End If
        ' Each language has its own name and description column, named base + language index. Str
        ' adds a leading space for non-negative numbers and Trim removes it, so language 2 maps to
        ' "VarNameL2".
        Dim sBaseName As String
        Dim sDescription As String
        sBaseName = "VarNameL"
        sDescription = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NAMES", Nothing)
        ' The column for the selected language is placed first among the name columns. If that
        ' language has no column, nothing is placed here and the loop below still handles the
        ' other languages.
        If e.PrimaryGrid.Columns.Contains(sBaseName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) Then
            col = e.PrimaryGrid.Columns(sBaseName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)))
            ' When translations are collapsed, only this column is visible, so the bare label is
            ' enough. When they are expanded, the language name is added so the header can be told
            ' apart from the other language columns.
            If IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed Then
                col.HeaderText = sDescription
            Else
                col.HeaderText = sDescription & " (" & IxdeLio.Generico.SharedVars.LanguageNames(IxdeLio.Generico.SharedVars.extern_Selected_Language) & ")"
            End If
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns(sBaseName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))), col)
        End If
        ' The other languages follow in ascending index order and skip the selected one. Example:
        ' LanguageNames with indices 0..2 and selected language 1 gives the order VarNameL1,
        ' VarNameL0, VarNameL2.
        For i = 0 To UBound(IxdeLio.Generico.SharedVars.LanguageNames)
            If i <> IxdeLio.Generico.SharedVars.extern_Selected_Language Then
                If e.PrimaryGrid.Columns.Contains(sBaseName & Trim(Str(i))) Then
                    col = e.PrimaryGrid.Columns(sBaseName & Trim(Str(i)))
                    col.HeaderText = sDescription & " (" & IxdeLio.Generico.SharedVars.LanguageNames(i) & ")"
                    ' Non-selected language columns keep their positions even while they are
                    ' hidden, so expanding translations does not reorder the grid.
                    col.Visible = Not IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed
                    x = x + 1
                    col.DisplayIndex = x

                    Call CopyGridColumnSettings(e.PrimaryGrid.Columns(sBaseName & Trim(Str(i))), col)

                End If
            End If
        Next i

        ' The description columns repeat the same pattern as the name columns with base "DescL":
        ' selected language first, then the rest in index order, all placed after every name
        ' column.
        sBaseName = "DescL"
        sDescription = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_DESCRIPTIONS", Nothing)
        If e.PrimaryGrid.Columns.Contains(sBaseName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))) Then
            col = e.PrimaryGrid.Columns(sBaseName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language)))
            If IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed Then
                col.HeaderText = sDescription
            Else
                col.HeaderText = sDescription & " (" &
                    IxdeLio.Generico.SharedVars.LanguageNames(IxdeLio.Generico.SharedVars.extern_Selected_Language) & ")"
            End If
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns(sBaseName & Trim(Str(IxdeLio.Generico.SharedVars.extern_Selected_Language))), col)
        End If
        ' The loop bound comes from LanguageNames, so a DescL column whose index is beyond that
        ' array is not placed here. It is only left visible and given a position by the two final
        ' loops.
        For i = 0 To UBound(IxdeLio.Generico.SharedVars.LanguageNames)
            If i <> IxdeLio.Generico.SharedVars.extern_Selected_Language Then
                If e.PrimaryGrid.Columns.Contains(sBaseName & Trim(Str(i))) Then
                    col = e.PrimaryGrid.Columns(sBaseName & Trim(Str(i)))
                    col.HeaderText = sDescription & " (" & IxdeLio.Generico.SharedVars.LanguageNames(i) & ")"
                    col.Visible = Not IxdeLio.Generico.SharedVars.extern_TraslationsAreCollapsed
                    x = x + 1
                    col.DisplayIndex = x

                    Call CopyGridColumnSettings(e.PrimaryGrid.Columns(sBaseName & Trim(Str(i))), col)

                End If
            End If
        Next i

        ' The ASAPName header is localized but its editability and colours are not changed, so it
        ' keeps whatever settings the grid already had.
        If e.PrimaryGrid.Columns.Contains("ASAPName") Then
            col = e.PrimaryGrid.Columns("ASAPName")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3", Nothing)
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("ASAPName"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("ASAP3UsesELFAddress") Then
            col = e.PrimaryGrid.Columns("ASAP3UsesELFAddress")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_ASAP3USESELFADDRESS", Nothing)
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = False
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("ASAP3UsesELFAddress"), col)
        End If

        ' The variable reference-channel column is shown only when a BreakPoint1 reference-channel
        ' column also exists. Otherwise it is hidden and does not use a position.
        If e.PrimaryGrid.Columns.Contains("Var_ReferenceChannel") Then
            col = e.PrimaryGrid.Columns("Var_ReferenceChannel")
            If e.PrimaryGrid.Columns.Contains("BreakPoint1_ReferenceChannel") Then
                col.HeaderText = "Var " & ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL", Nothing)
                col.Visible = True

                x = x + 1
                col.DisplayIndex = x
                col.AllowEdit = False
                col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
                col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
            Else
                col.Visible = False
            End If
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("Var_ReferenceChannel"), col)
        End If

        ' The three breakpoint reference-channel columns share one localized label, and a
        ' "BP1"/"BP2"/"BP3" prefix tells them apart. All three are read-only.
        If e.PrimaryGrid.Columns.Contains("BreakPoint1_ReferenceChannel") Then
            col = e.PrimaryGrid.Columns("BreakPoint1_ReferenceChannel")
            col.HeaderText = "BP1 " & ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL", Nothing)
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = False
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("BreakPoint1_ReferenceChannel"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("BreakPoint2_ReferenceChannel") Then
            col = e.PrimaryGrid.Columns("BreakPoint2_ReferenceChannel")
            col.HeaderText = "BP2 " & ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL", Nothing)
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = False
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("BreakPoint2_ReferenceChannel"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("BreakPoint3_ReferenceChannel") Then
            col = e.PrimaryGrid.Columns("BreakPoint3_ReferenceChannel")
            col.HeaderText = "BP3 " & ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_REFERENCECHANNEL", Nothing)
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x
            col.AllowEdit = False
            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("BreakPoint3_ReferenceChannel"), col)
        End If

        ' Exportable is shown only for ElfOriented devices. Its editability uses ReadOnly rather
        ' than AllowEdit.
        If e.PrimaryGrid.Columns.Contains("Exportable") Then
            col = e.PrimaryGrid.Columns("Exportable")
            If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_EXPORTABLE", Nothing)
                col.Visible = True

                x = x + 1
                col.DisplayIndex = x
                ' Only when the host control is named "frmASAP2" can Exportable be edited, and
                ' there it gets a white background instead of the grey read-only one.
                col.ReadOnly = If(m.Name <> "frmASAP2", True, False)

                If m.Name <> "frmASAP2" Then
                    col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
                    col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control
                Else

                    col.CellStyles.Default.Background.Color1 = Color.White
                    col.CellStyles.Default.Background.Color2 = Color.White
                End If
            Else
                col.Visible = False
            End If
            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("Exportable"), col)
        End If

        ' The Open and Oscilloscope columns are always shown as read-only columns after all the
        ' data columns.
        If e.PrimaryGrid.Columns.Contains("Open") Then
            col = e.PrimaryGrid.Columns("Open")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE", Nothing)
            col.AllowEdit = False
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x

            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("Open"), col)
        End If

        If e.PrimaryGrid.Columns.Contains("Oscilloscope") Then
            col = e.PrimaryGrid.Columns("Oscilloscope")
            col.HeaderText = ECTDbClassLibrary.IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(IxdeLio.Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OSCILLOSCOPE", Nothing)
            col.AllowEdit = False
            col.Visible = True

            x = x + 1
            col.DisplayIndex = x

            col.CellStyles.Default.Background.Color1 = System.Drawing.SystemColors.Control
            col.CellStyles.Default.Background.Color2 = System.Drawing.SystemColors.Control

            Call CopyGridColumnSettings(e.PrimaryGrid.Columns("Oscilloscope"), col)
        End If

        ' Every column handled above is listed with an empty Case so it is left alone. Any other
        ' column is hidden unless its name contains VarNameL or DescL.
        For i = 0 To e.PrimaryGrid.Columns.Count - 1
            Select Case e.PrimaryGrid.Columns(i).Name
                Case "ID"
                Case "TabAdr"
                Case "Validated"
                Case "Formula"
                Case "FactoryName"
                Case "Address"
                Case "NByte"
                Case "OffsetByte"
                Case "ASAPName"
                Case "ASAP3UsesELFAddress"
                Case "Var_ReferenceChannel", "BreakPoint1_ReferenceChannel", "BreakPoint2_ReferenceChannel", "BreakPoint3_ReferenceChannel"
                Case "Exportable"
                Case "Open"
                Case "Oscilloscope"
                Case Else
                    ' The language check uses substring matching, so any column whose name
                    ' contains "VarNameL" or "DescL" keeps its current visibility, whatever comes
                    ' after it. Because And is used rather than AndAlso, both Contains calls are
                    ' evaluated.
                    If Not e.PrimaryGrid.Columns(i).Name.Contains("VarNameL") And Not e.PrimaryGrid.Columns(i).Name.Contains("DescL") Then
                        If e.PrimaryGrid.Columns(i).Visible Then e.PrimaryGrid.Columns(i).Visible = False
                    End If
            End Select
        Next i

        ' Columns that still have a negative DisplayIndex are appended after the last placed
        ' column in collection order. Example: if x ended at 20, the first such column gets 21.
        For i = 0 To e.PrimaryGrid.Columns.Count - 1
            If e.PrimaryGrid.Columns(i).DisplayIndex < 0 Then
                x = x + 1
                e.PrimaryGrid.Columns(i).DisplayIndex = x
            End If
        Next

        ' The saved value is written straight to _showDetails rather than through the ShowDetails
        ' property used at the start.
        _showDetails = previousShowDetails
    End Sub

End Module
End Namespace
