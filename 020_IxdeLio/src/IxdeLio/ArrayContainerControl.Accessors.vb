' Forwards the grid's one-shot flags (row reselect, bottom scroll, cuboid reload), column-width
' storage, shared-axis reload and text-cursor placement to the
' DeviceCalibration.CalibrationImporter module. That state lives in the module, so every instance
' of this control reads and writes the same values. The file also blanks a row's axis scaling and
' formula fields, and gives setters for the tooltip, image list and tab scheme providers.
Namespace IxdeLio
Partial Class ArrayContainerControl

    ' The one-shot requests the grid's binding-complete handler takes from the module: the row to
    ' reselect, the scroll to the last row and the cuboid reload.
    Private Property repositionRowincell As Integer
        Get
            Return DeviceCalibration.CalibrationImporter.NavigatorPositionToSelectAfter
        End Get
        Set(value As Integer)
            DeviceCalibration.CalibrationImporter.NavigatorPositionToSelectAfter = value
        End Set
    End Property

    Private Property ReqBottomScroll As Boolean
        Get
            Return DeviceCalibration.CalibrationImporter.ScrollToBottomPending
        End Get
        Set(value As Boolean)
            DeviceCalibration.CalibrationImporter.ScrollToBottomPending = value
        End Set
    End Property

    Private Property refreshCuboids As Boolean
        Get
            Return DeviceCalibration.CalibrationImporter.CuboidsDataToLoad
        End Get
        Set(value As Boolean)
            DeviceCalibration.CalibrationImporter.CuboidsDataToLoad = value
        End Set
    End Property

    Private Sub Cuspidi_ChangeSuperGridFilterColumnsWidth(ByVal name As String, ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl)
        DeviceCalibration.CalibrationImporter.StoreColumnWidths(name, grid)
    End Sub

    Private Sub ReImpostaFiltroAttivitaSuTuttiAssi()
        DeviceCalibration.CalibrationImporter.LoadSharedAxes()
    End Sub

    ''' <summary>
    ''' No key is checked here; the call only hands the box to the module's cursor placement.
    ''' </summary>
    Private Sub CheckDecimalDotKeyPressedInGenericTextBox(ByVal box As ToolStripTextBox)
        DeviceCalibration.CalibrationImporter.SetTextCursorPosition(box)
    End Sub

    ''' <summary>
    ''' An axis taken from a shared axis has no scaling or formula of its own.
    ''' </summary>
    Private Sub AzzeraParametriBpseSharedAxis(ByVal riga As DataRow, ByVal prefisso As String)
        ' For prefix "BreakPoint1_", this checks BreakPoint1_ScalingID and BreakPoint1_FormulaID.
        ' A missing column is skipped, and only non-empty values are overwritten. A DBNull value
        ' makes CStr throw.
        For Each field As String In New String() {"ScalingID", "FormulaID"}
            If riga.Table.Columns.Contains(prefisso & field) AndAlso CStr(riga(prefisso & field)) <> "" Then riga(prefisso & field) = ""
        Next
    End Sub

    Friend Sub SetToolTip(value As ToolTip)
        toolTip = value
    End Sub

    Friend Function GetImageList() As ImageList
        Return _arrayImages
    End Function

    Friend Sub SetImageList(value As ImageList)
        _arrayImages = value
    End Sub

    Friend Sub SetTabSchemeProvider(value As SMcMaster.TabSchemeProvider)
        tabSchemeProvider = value
    End Sub

    ''' <summary>
    ''' Unlike SetTabSchemeProvider, this fills the secondary provider field.
    ''' </summary>
    Friend Sub SetSchemeProvider(value As SMcMaster.TabSchemeProvider)
        tabSchemeProviderSecondary = value
    End Sub
End Class
End Namespace
