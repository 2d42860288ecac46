' Part of a WinForms user control that shows and edits the scaling rows of the active device's
' CalibrationScalings table. CaricaDatiScala is the refresh path. It always adjusts the layout.
' When scalings are bound, it also fills the coefficient and limit boxes, sets the type radio
' buttons, runs VerificaLimiti and rebuilds the grid of objects linked to the current scaling. The
' refresh runs when the control becomes visible and when the ID box changes outside loading.
' Adding a scaling sends a detached row through the shared CalibrationImporter.CurrentMode to a
' modal editor, then prompts for an unused upper-case ID before adding the row to the table. The
' limit boxes write each edit back into the current row and recheck the limits.
Imports DeviceCalibration
Imports DeviceContext
Imports DeviceEditorControlRegistry
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary.CymeTix
Imports GallaNor.CommonModuleAC

Namespace IxdeLio
Partial Public Class ScalingsControl
    Inherits System.Windows.Forms.UserControl

    'Visualizza gli oggetti collegati alla scalatura del device corrente
    Public Sub AggiornaListaScalingCollegati()
        ' Shows the objects linked to the current scaling. It fills a fresh DataTable from the
        ' library list, binds it to the grid, sets localized headers and column sizes, then greys
        ' rows whose descriptor is neither empty nor the active one.
        Dim DescrizioneCanali As String
        Dim DescrizionecanaliVirtuali As String
        Dim DescrizioneValori As String
        Dim descrizioneAssi As String
        Dim descrizioneCurve As String
        Dim descrizioneMappe As String
        Dim descrizioneCubi As String
        Dim descrizioneC_var As String
        Dim descrizioneC_bp1 As String
        Dim descrizioneC_bp2 As String
        Dim descrizioneC_bp3 As String

        ' A new table is built on every call and replaces the grid's DataSource, so no row
        ' survives from the previous scaling.
        Dim TabellaMostro As DataTable
        Dim MiaRiga As DataRow
        ' Indice counts items in CollectionFat, and the second loop uses it as the grid row index,
        ' relying on the grid showing rows in the order they were added.
        Dim Indice As Integer
        Dim CollectionFat As System.Collections.Generic.List(Of ECTDbClassLibrary.ECTDevice.Fata)
        Dim NomeTabellaVirtuale As String
        Dim DescrizioneTabella As String

        ' This value is reset to 0 for each item. VirtualChannels and unmatched table names leave
        ' it at 0, so their Offset shows 0.
        Dim indicerelative As Integer
        Dim MiaDimx As Integer

        ' The grid stays hidden while it is rebuilt and is shown again after the Try block,
        ' including when an exception was caught.
        ScalingRelatedObjectsList.Visible = False
        ScalingRelatedObjectsList.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' The localized captions are read once per call instead of once per linked item.
        DescrizioneCanali = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CHANNELS", Nothing)
        DescrizionecanaliVirtuali = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_VIRTUALCHANNELS", Nothing)
        DescrizioneValori = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_VALUES", Nothing)
        descrizioneAssi = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_SHAREDAXES", Nothing)
        descrizioneCurve = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CURVES", Nothing)
        descrizioneMappe = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_MAPS", Nothing)
        descrizioneCubi = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_CUBOIDS", Nothing)
        descrizioneC_var = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_VAR", Nothing)
        descrizioneC_bp1 = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_BP1", Nothing)
        descrizioneC_bp2 = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_BP2", Nothing)
        descrizioneC_bp3 = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TAB_C_BP3", Nothing)

        ' The column order here must match the argument order of Rows.Add below, because rows are
        ' added positionally.
        TabellaMostro = New DataTable
        TabellaMostro.Columns.Add("FactoryName", Type.GetType("System.String"))
        TabellaMostro.Columns.Add("TableName", Type.GetType("System.String"))
        TabellaMostro.Columns.Add("TableTranslatedName", Type.GetType("System.String"))
        TabellaMostro.Columns.Add("DimensionIndex", Type.GetType("System.Int32"))
        TabellaMostro.Columns.Add("DimensionIndexTranslatedName", Type.GetType("System.String"))
        TabellaMostro.Columns.Add("Descriptor", Type.GetType("System.String"))
        TabellaMostro.Columns.Add("Offset", Type.GetType("System.Int32"))

        Indice = -1
        ' When scalings are not bound, nothing is rebuilt and the grid is shown again with
        ' whatever DataSource it already had.
        If ControlRegistry.EditorFlagScalingsBound Then
            Try
                If Not ScalingsNavigator.BindingSource.Current Is Nothing Then
                    MiaRiga = CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row
                    Dim IDSCALA As String
                    ' A DBNull ID makes CStr throw; the Catch below logs it and the grid keeps its
                    ' old content.
                    IDSCALA = CStr(MiaRiga.Item("ID"))
                    ' An empty ID skips both binding and styling, so the previous list remains on
                    ' screen.
                    If IDSCALA <> "" Then
                        CollectionFat = New System.Collections.Generic.List(Of ECTDbClassLibrary.ECTDevice.Fata)
                        With ActiveDevice.CurrentDevice
                            ' The library fills the list passed in rather than returning one, so
                            ' the list must be created just before this call.
                            Call ECTDbClassLibrary.ZenbeDor.ListaOggettiCollegatiAQuestaScalatura(.DeviceDataSet, IDSCALA, CollectionFat)
                        End With

                        ' When nothing is linked, the loop is skipped but the empty table is still
                        ' bound below, which clears stale rows.
                        If CollectionFat.Count > 0 Then
                            Indice = -1
                            For Each FtObject As ECTDbClassLibrary.ECTDevice.Fata In CollectionFat
                                Indice += 1
                                ' 'DESCRIZIONE TABELLA
                                DescrizioneTabella = ""
                                indicerelative = 0
                                ' Channels take their offset from ChannelIndex, while the
                                ' calibration tables take it from CalibrationOffset. Any other
                                ' table name gets an empty container caption.
                                Select Case FtObject.TableName
                                    Case "Channels"
                                        DescrizioneTabella = DescrizioneCanali
                                        indicerelative = FtObject.ChannelIndex
                                    Case "VirtualChannels"
                                        DescrizioneTabella = DescrizionecanaliVirtuali
                                    Case "CalibrationValues"
                                        DescrizioneTabella = DescrizioneValori
                                        indicerelative = FtObject.CalibrationOffset
                                    Case "CalibrationCurves"
                                        DescrizioneTabella = descrizioneCurve
                                        indicerelative = FtObject.CalibrationOffset
                                    Case "CalibrationMaps"
                                        DescrizioneTabella = descrizioneMappe
                                        indicerelative = FtObject.CalibrationOffset
                                    Case "CalibrationCuboids"
                                        DescrizioneTabella = descrizioneCubi
                                        indicerelative = FtObject.CalibrationOffset
                                    Case "CalibrationSharedAxes"
                                        DescrizioneTabella = descrizioneAssi
                                        indicerelative = FtObject.CalibrationOffset
                                    Case Else
                                End Select

                                'CALCOLO LA DIMENSIONE 
                                MiaDimx = 0
                                NomeTabellaVirtuale = ""

                                'DESCRIZIONE TABELLA
                                MiaDimx = FtObject.DimensionIndex
                                ' The dimension index picks the caption: 0 gives the C_VAR caption
                                ' and 1 to 3 give BP1 to BP3. For example, DimensionIndex 2 shows
                                ' descrizioneC_bp2. Any other value shows an empty caption, but
                                ' the raw index is still stored in the hidden DimensionIndex
                                ' column.
                                Select Case FtObject.DimensionIndex
                                    Case 0
                                        NomeTabellaVirtuale = descrizioneC_var
                                    Case 1
                                        NomeTabellaVirtuale = descrizioneC_bp1
                                    Case 2
                                        NomeTabellaVirtuale = descrizioneC_bp2
                                    Case 3
                                        NomeTabellaVirtuale = descrizioneC_bp3
                                    Case Else
                                        NomeTabellaVirtuale = ""
                                End Select

                                ' The Descriptor column receives CalibrationTypeID, which the
                                ' styling loop compares with the device's active descriptor.
                                TabellaMostro.Rows.Add(FtObject.FactoryName, FtObject.TableName, DescrizioneTabella, MiaDimx, NomeTabellaVirtuale, FtObject.CalibrationTypeID, indicerelative)

                            Next
                        End If
                        ' Binding generates the grid columns named after the table columns, and
                        ' the header and size settings below look those columns up by name.
                        ScalingRelatedObjectsList.DataSource = TabellaMostro

                        ScalingRelatedObjectsList.Columns.Item("FactoryName").HeaderText = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_C_FACTORYNAME", Nothing)
                        ScalingRelatedObjectsList.Columns.Item("TableName").Visible = False
                        ScalingRelatedObjectsList.Columns.Item("TableTranslatedName").HeaderText = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_CONTAINERNAME", Nothing)
                        ScalingRelatedObjectsList.Columns.Item("DimensionIndex").Visible = False
                        ' The dimension caption column has a deliberately blank header.
                        ScalingRelatedObjectsList.Columns.Item("DimensionIndexTranslatedName").HeaderText = ""
                        ScalingRelatedObjectsList.Columns.Item("Descriptor").HeaderText = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_DESCRIPTORNAME", Nothing)
                        ScalingRelatedObjectsList.Columns.Item("Offset").HeaderText = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LABEL_X_RELATIVEADDRESS", Nothing)

                        ScalingRelatedObjectsList.Columns.Item("FactoryName").AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                        ScalingRelatedObjectsList.Columns.Item("TableTranslatedName").Width = 70
                        ScalingRelatedObjectsList.Columns.Item("Descriptor").AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
                        ScalingRelatedObjectsList.Columns.Item("Offset").Width = 60

                        ' Row colours can only be set once binding has created the grid rows,
                        ' hence this second pass over the same list.
                        Indice = -1
                        For Each FtObject As ECTDbClassLibrary.ECTDevice.Fata In CollectionFat
                            Indice += 1
                            Dim MiaColonna As Boolean
                            ' A row keeps the default colour when its descriptor is empty or
                            ' equals NomeDesAttivo. For example, with active "A", a row with
                            ' descriptor "B" turns gray and a row with "" does not. Or evaluates
                            ' both comparisons.
                            MiaColonna = FtObject.CalibrationTypeID = ActiveDevice.CurrentDevice.NomeDesAttivo Or FtObject.CalibrationTypeID = ""
                            If MiaColonna = False Then
                                ScalingRelatedObjectsList.Rows.Item(Indice).DefaultCellStyle.BackColor = System.Drawing.Color.Gray
                            Else
                            End If
                        Next

                    End If
                End If
            Catch ex As Exception
                ' Errors are only logged; execution continues so the grid is made visible again.
                SuperDebugPrintError(ex.Message)
            End Try
        End If
        ScalingRelatedObjectsList.Visible = True
    End Sub




#Region " CARICAMENTO DATI NEL PANNELLO DI EDITING SCALA"
    ''' <summary>
    ''' Layout is adjusted even when unbound. The order that follows fills the texts first, then the
    ''' type, then the limit check, and rebuilds the linked-object grid last.
    ''' </summary>
    Public Sub CaricaDatiScala()
        Call RegolaLayoutScalature()
        If ControlRegistry.EditorFlagScalingsBound = True Then
            Call AssegnaTestiScaling()
            Call AssegnaTipoScalatura()
            Call VerificaLimiti()
            Call Me.AggiornaListaScalingCollegati()
        End If
    End Sub
    ''' <summary>
    ''' This method reads the row at Position from the editor form's navigator, while the other
    ''' methods here use this control's ScalingsNavigator.Current.
    ''' </summary>
    Public Sub AssegnaTipoScalatura()
        If ControlRegistry.EditorFlagScalingsBound = True Then
            If ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.List.Count > 0 Then
                Dim MiaRiga As DataRow
                MiaRiga = CType(ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.List(ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Position), DataRowView).Row
                ' Type 2 selects the second option. Type 1 and any other value select the first
                ' option, so exactly one radio button ends up checked.
                Select Case CInt(MiaRiga.Item("Type"))
                    Case 1
                        SCALINGTYPE_1.Checked = True
                        SCALINGTYPE_2.Checked = False
                    Case 2
                        SCALINGTYPE_1.Checked = False
                        SCALINGTYPE_2.Checked = True
                    Case Else
                        SCALINGTYPE_1.Checked = True
                        SCALINGTYPE_2.Checked = False
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the current row's coefficients and equi-spaced breakpoint settings into the text
    ''' boxes, then passes the four coefficient boxes and the row's Type to MarkInvalidLabelPairs.
    ''' </summary>
    Public Sub AssegnaTestiScaling()
        If ControlRegistry.EditorFlagScalingsBound = True Then
            If Not ScalingsNavigator.BindingSource.Current Is Nothing Then
                Dim Bloccato As Boolean
                ' ExchangeFillingControlsFlag returns the previous flag. It is stored here and put
                ' back at the end, so an outer caller's flag value is kept.
                Bloccato = CalibrationImporter.ExchangeFillingControlsFlag(True)
                ' The coefficients are converted to Double and formatted with the arguments 10 and
                ' "."; a DBNull value would make the conversion throw.
                SCALING_G1.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(CType(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("G1"), Double), 10, ".")
                SCALING_O1.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(CType(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("O1"), Double), 10, ".")
                SCALING_G2.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(CType(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("G2"), Double), 10, ".")
                SCALING_O2.Text = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(CType(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("O2"), Double), 10, ".")
                SCALING_LIMIT_BPCOUNT.Text = CStr(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("EquiSpacedBPCount"))
                SCALING_LIMIT_BPRANGE.Text = CStr(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("RangeCorrectionModeForEquiSpacedBP"))
                Call CalibrationImporter.MarkInvalidLabelPairs(SCALING_G1, SCALING_O1, SCALING_G2, SCALING_O2, CInt(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row.Item("Type")))
                Bloccato = CalibrationImporter.ExchangeFillingControlsFlag(Bloccato)
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds a new scaling row with default values, lets the user edit it in FrmScalingEdit, then
    ''' asks for an ID. The row is added only when the edit is confirmed and the ID is non-empty and
    ''' not already used.
    ''' </summary>
    Private Sub OnAddScalingClick(sender As Object, e As EventArgs) Handles Scalings_Navigator_Aggiungi.Click
        Dim TableName As String
        TableName = "CalibrationScalings"
        ' Nothing happens if the device dataset has no CalibrationScalings table.
        If ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Contains(TableName) Then
            Dim G1 As Double
            Dim O1 As Double
            Dim G2 As Double
            Dim O2 As Double
            Dim idscala As String
            G1 = 0
            O1 = 0
            G2 = 0
            O2 = 0
            ' A provisional ID is proposed from type 1 and zero coefficients. It is recomputed
            ' after editing, so the suggested name reflects the final values.
            idscala = ECTDbClassLibrary.ZenbeDor.GetNewScalingsID(ActiveDevice.CurrentDevice, 1, G1, O1, G2, O2, "", 0, 0, 0)
            Dim Mynewrow As DataRow

            ' NewRow creates a detached row. Until Rows.Add below it is not part of the table, so
            ' cancelling leaves the table unchanged.
            Mynewrow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item(TableName).NewRow
            Mynewrow.Item("ID") = idscala
            Mynewrow.Item("Type") = 1
            Mynewrow.Item("LimitType") = "0"
            Mynewrow.Item("LimitMode") = 0
            Mynewrow.Item("RangeCorrectionModeForEquiSpacedBP") = 0
            Mynewrow.Item("EquiSpacedBPCount") = 0
            Mynewrow.Item("G1") = G1
            Mynewrow.Item("O1") = O1
            Mynewrow.Item("G2") = G2
            Mynewrow.Item("O2") = O2

            Dim Miopannello As FrmScalingEdit
            Miopannello = New FrmScalingEdit

            ' The edit form receives the row through the shared CalibrationImporter.CurrentMode,
            ' so Row and Flags must be set before Inizializza is called.
            CalibrationImporter.CurrentMode.Row = Mynewrow
            CalibrationImporter.CurrentMode.Flags = 1
            Call Miopannello.Inizializza()

            Dim Bloccato As Boolean
            ' The dialog-active flag is saved, raised for the duration of the modal dialog and
            ' then restored, so an enclosing dialog's state is preserved.
            Bloccato = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            Miopannello.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = Bloccato
            Miopannello.Dispose()

            ' Confirmation is read from CurrentMode rather than from the disposed form.
            If CalibrationImporter.CurrentMode.Confirmed = True Then
                idscala = ECTDbClassLibrary.ZenbeDor.GetNewScalingsID(ActiveDevice.CurrentDevice, 1, CDbl(CalibrationImporter.CurrentMode.Row.Item("G1")), CDbl(CalibrationImporter.CurrentMode.Row.Item("O1")), CDbl(CalibrationImporter.CurrentMode.Row.Item("G2")), CDbl(CalibrationImporter.CurrentMode.Row.Item("O2")), "", 0, 0, 0)
                Dim Outstring As String
                Outstring = idscala
                Dim testodelfiltered() As String
                Dim Cancelled As Boolean
' Target of the GoTo below: the prompt repeats until the user cancels, enters nothing, or gives an
' ID that is not already in use.
l1:
                ' The filtered-text array is reset to empty before every prompt.
                ReDim testodelfiltered(-1)
                ' The answer is upper-cased, so entering "abc" yields the ID "ABC".
                Outstring = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 12, testodelfiltered, idscala, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", Cancelled, False).ToUpper
                If Cancelled = True Then
                    Exit Sub
                End If
                If Outstring = "" Then
                    Exit Sub
                End If
                Dim interrogazione As String
                interrogazione = "ID='" & Outstring & "'"
                ' A True result is treated as a clash: message 11 is shown and the prompt is
                ' repeated.
                If CalibrationImporter.IsValueAvailable("CalibrationScalings", interrogazione, Outstring, "") Then
                    Dim msgtext() As String = {""}
                    Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 11, msgtext)
                    GoTo l1
                Else
                    ' The ID is written to the row before Rows.Add, so the row enters the table
                    ' with its final key.
                    CalibrationImporter.CurrentMode.Row.Item("ID") = Outstring
                    ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item(TableName).Rows.Add(CalibrationImporter.CurrentMode.Row)
                    ' Moves the navigator to the last index, relying on the new row also being
                    ' last in the binding list.
                    ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Position = ActiveDevice.CurrentDevice.DeviceDataSet.Tables.Item(TableName).Rows.Count - 1
                    Call CalibrationImporter.SyncNavigatorItemsWithPrefixes()

                    ' After the change is marked and the view refreshed, the button states are
                    ' recomputed because the scaling count has grown.
                    ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                    Call CalibrationImporter.UpdateChangeFlagAndRefresh()
                    Call gui_BLOCCO_NEW_EDIT()
                End If
            Else
                ' When the edit is not confirmed, the detached row is simply dropped.
                Exit Sub
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each limit box writes its text back into the current row and then reruns VerificaLimiti, so
    ''' the limit check always sees the stored value.
    ''' </summary>
    Private Sub OnLimitCodeChanged(sender As Object, e As EventArgs) Handles SCALING_LIMIT_CODE.TextChanged
        Call CalibrationImporter.BindTextBoxValue(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row, SCALING_LIMIT_CODE, False, "", False, False)
        Call VerificaLimiti()
    End Sub
    Private Sub OnLimitModeChanged(sender As Object, e As EventArgs) Handles SCALING_LIMIT_MODE.TextChanged
        Call CalibrationImporter.BindTextBoxValue(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row, SCALING_LIMIT_MODE, False, "", False, False)
        Call VerificaLimiti()
    End Sub
    Private Sub OnLimitBpCountChanged(sender As Object, e As EventArgs) Handles SCALING_LIMIT_BPCOUNT.TextChanged
        Call CalibrationImporter.BindTextBoxValue(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row, SCALING_LIMIT_BPCOUNT, False, "", False, False)
        Call VerificaLimiti()
    End Sub
    Private Sub OnLimitBpRangeChanged(sender As Object, e As EventArgs) Handles SCALING_LIMIT_BPRANGE.TextChanged
        Call CalibrationImporter.BindTextBoxValue(CType(ScalingsNavigator.BindingSource.Current, DataRowView).Row, SCALING_LIMIT_BPRANGE, False, "", False, False)
        Call VerificaLimiti()
    End Sub

    'Per evitare di entrare nel filtraggio devo bloccare la velocità di caricamento e distanziare il cambio TAB dal selezionatore della 
    Private Sub SCALING_ID_TextChanged(sender As Object, e As EventArgs) Handles SCALING_ID.TextChanged
        If Me._isLoading = True Then
            Exit Sub
        End If


        Call CaricaDatiScala()
    End Sub

    ''' <summary>
    ''' The tooltip text is looked up again each time the popup opens.
    ''' </summary>
    Private Sub OnSearchToolTipPopup(sender As Object, e As EventArgs)
        cerca.ToolTipText = VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "TXT35", Nothing)
    End Sub


    ''' <summary>
    ''' Only Enter starts the search, which CalibrationImporter performs on ScalingsNavigator with
    ''' the typed text.
    ''' </summary>
    Private Sub OnSearchKeyDown(sender As Object, e As KeyEventArgs) Handles RICERCATO_Scaling.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            Call CalibrationImporter.NavigateToMatchingRow(RICERCATO_Scaling.Text, ScalingsNavigator)
        End If
    End Sub


    ''' <summary>
    ''' On becoming visible, the button states are set before the data is loaded.
    ''' </summary>
    Private Sub OnControlVisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = True Then
            Call gui_BLOCCO_NEW_EDIT()
            Call CaricaDatiScala()
        End If
    End Sub

    ''' <summary>
    ''' Delete, delete-unused, edit and rename are enabled only when the editor form's navigator
    ''' holds at least one scaling. With zero scalings, the four coefficient boxes are also cleared.
    ''' The nested checks skip everything when the form, navigator or binding source is missing.
    ''' </summary>
    Private Sub gui_BLOCCO_NEW_EDIT()
        If Not ControlRegistry.GetEditorForm() Is Nothing Then
            If Not ControlRegistry.GetEditorForm().ScalingsNavigator Is Nothing Then
                If Not ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource Is Nothing Then
                    Scalings_Navigator_Elimina.Enabled = ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Count > 0
                    Scalings_Navigator_EliminaInutilizzati.Enabled = ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Count > 0
                    Button_Edit_Scaling.Enabled = ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Count > 0
                    BUTTON_CHANGESCALINGNAME.Enabled = ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Count > 0
                    If ControlRegistry.GetEditorForm().ScalingsNavigator.BindingSource.Count = 0 Then
                        SCALING_G1.Text = ""
                        SCALING_G2.Text = ""
                        SCALING_O1.Text = ""
                        SCALING_O2.Text = ""
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Prompts for a new name, prefilled with the current ID and upper-cased. Cancelling or an
    ''' empty answer changes nothing; any other answer goes to Validanuovonomescaling.
    ''' </summary>
    Private Sub OnRenameScalingClick(sender As Object, e As EventArgs) Handles BUTTON_CHANGESCALINGNAME.Click
        Dim NomeSa As String
        Dim testodelfiltered() As String
        Dim Cancelled As Boolean
        ReDim testodelfiltered(-1)
        NomeSa = Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 22, testodelfiltered, SCALING_ID.Text, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890_-", Cancelled, False).ToUpper
        If Cancelled = True Then
            Exit Sub
        End If
        If NomeSa = "" Then
            Exit Sub
        Else

            Call Validanuovonomescaling(NomeSa)
        End If
    End Sub

    Private Sub Scalings_Navigator_text_TextChanged(sender As Object, e As EventArgs) Handles Scalings_Navigator_text.TextChanged
        If ScalingsNavigator.BindingSource Is Nothing Then
        Else
        End If
    End Sub

    ''' <summary>
    ''' Double-clicking the linked-object grid calls AttivaOggetto.
    ''' </summary>
    Private Sub SCALATURE_APRI_FRM_COPIATURA_SCALATURA(sender As Object, e As EventArgs) Handles ScalingRelatedObjectsList.DoubleClick
        AttivaOggetto()
    End Sub
End Class
End Namespace
