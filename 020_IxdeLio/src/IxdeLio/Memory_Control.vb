Imports ECTDbClassLibrary.IxdeLioDataSet.IxdeLioDataSet
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule

Namespace IxdeLio
Partial Public Class Memory_Control
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' -1 means no current row.
    ''' </summary>
    Private _currentRowIndex As Integer = -1

    Public Sub New()
        MyBase.New()

        ' Aggiunta chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Nascondo l'intestazione del menu principale
        MainLayout.RowStyles.Item(2).Height = 0

        WireEventHandlers()
        ApplyLocalizedTexts()
        LoadComboBoxItems()

        ' False keeps the grid's current selection and scroll position instead of moving to the
        ' last row.
        InitializeMemoryMapControlDataAndMainGrid(False)
    End Sub

    Public Sub InitializeMemoryMapControlDataAndMainGrid(ByVal moveToTheLastRow As Boolean)

        ' Gestione del ciclo infinito 
        ' Il ciclo infinito è legato al fatto che quando si cambia un valore all'interno della griglia, 
        ' il valore cambiato viene applicato all'oggetto, che analizzando l'overlap 
        ' puo' ricambiare dei valori all'interno della griglia.
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagMemoryMapLoaded = False

        ' The manager is rebuilt from the live MemoryMap table on every call, so it matches the
        ' device data rather than the grid copy.
        _memoryAreaManager = New MemoryAreaManagerClass(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap"))

        ' Per problemi di localizzazione Inglese e di visualizzazione degli hotkey (&)
        ' è necessaria una assegnazione preventiva
        AddMemoryArea.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_ADD", Nothing)
        DeleteMemoryArea.Text = VoceDiDatabaseMenu(Generico.SharedVars, DeviceEditorHost.EditorStartup.CurrentDescriptor.Name, "BUTTON_COMMON_DELETE", Nothing)

        ' The flag is turned back on before the grid is bound, so events raised by the binding
        ' below run with it set.
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagMemoryMapLoaded = True

        BindMemoryMapGrid(moveToTheLastRow)

    End Sub

    Private Sub BindMemoryMapGrid(ByVal moveToTheLastRow As Boolean)

        ' The grid is bound to a copy of the MemoryMap table, so editing a grid cell does not
        ' write into the device table directly.
        Dim LMemoryDataView = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("MemoryMap").Copy
        AddHandler MemoryMapDataGrid.DataBindingComplete, AddressOf OnMemoryMapDataBindingComplete

        ' This must run before DataSource is replaced, because it reads the selection and scroll
        ' position of the rows that are still bound.
        SaveGridViewState(moveToTheLastRow)

        ' Binding 
        ' ---------------------------------------
        MemoryMapDataGrid.DataSource = LMemoryDataView
        ' ---------------------------------------
        ' Mono moves the grid to its list's first row after DataBindingComplete, whose handler has
        ' placed the selection: it is placed again.
        RestoreGridPosition()

        If MemoryMapDataGrid.SelectedRows.Count > 0 Then
            ' Only the first selected row is passed on, even when more than one is selected.
            Dim lIndex = MemoryMapDataGrid.SelectedRows.Item(0).Index
            MemoryMapRowIndexChanged(lIndex)
        End If

    End Sub

    ''' <summary>
    ''' With inTheEnd set, both indices become Integer.MaxValue, which is past any row, to ask for
    ''' the last row. Otherwise the current view is kept.
    ''' </summary>
    Private Sub SaveGridViewState(ByVal inTheEnd As Boolean)

        ' Cerco il puntatore della tabella con l'indice selezionato
        '-----------------------------------------------------
        If inTheEnd Then
            ' Sono nella condizione di aggiunta di una nuova modifica
            _preferredSelectionIndex = Integer.MaxValue
            _preferredScrollIndex = Integer.MaxValue
        Else
            ' Sono nella condizione di iniziale popolamento della tabella
            If MemoryMapDataGrid.SelectedRows.Count > 0 Then
                _preferredSelectionIndex = MemoryMapDataGrid.SelectedRows.Item(0).Index
            Else
                ' -1 means no row was selected.
                _preferredSelectionIndex = -1
            End If
            ' -----------------------------------------------
            If Not MemoryMapDataGrid.FirstDisplayedScrollingRowIndex < 0 Then
                _preferredScrollIndex = MemoryMapDataGrid.FirstDisplayedScrollingRowIndex
            Else
                _preferredScrollIndex = -1
            End If
        End If

        ' Nascondo il datagrid, impedendo la visualizzazione di riposisionamento delle barre
        '-----------------------------------------------------
        MemoryMapDataGrid.Visible = False
    End Sub

    ''' <summary>
    ''' Row i of the grid is taken to be memory area i; the check is only correct while both keep
    ''' the same order.
    ''' </summary>
    Private Sub UpdateValidatedColumn()

        Dim bExternalDataModified As Boolean = False

        For i As Integer = 0 To _memoryAreaManager.MemoryAreaCount - 1

            Dim ea As MemoryAreaClass = _memoryAreaManager.GetMemoryArea(i)
            Dim lValidate = ea.Validated()

            ' The grid can have fewer rows than there are areas; the areas without a row are
            ' skipped.
            If (MemoryMapDataGrid.Rows.Count > i) Then
                ' Controllo di validate
                '-------------------------------
                If MemoryMapDataGrid.Columns.Contains("Validated") Then
                    If Not CBool(MemoryMapDataGrid.Rows.Item(i).Cells("Validated").Value) = lValidate Then
                        MemoryMapDataGrid.Rows(i).Cells("Validated").Value = lValidate

                        ' Sono entrato nella condizione di modificato un flag di validate
                        '--------------------------------------------------------   
                        bExternalDataModified = True
                    End If
                End If
            Else
                ' Sono nel caso dell'aggiunta manuale di un elemento della griglia.
            End If
        Next

        ' Sono entrato nella condizione di modificato un flag di validate
        '--------------------------------------------------------  
        If bExternalDataModified Then
            ' A single refresh after the loop covers every flag that was changed, and none happens
            ' when nothing changed.
            MemoryMapDataGrid.Refresh()
        End If

    End Sub

End Class
End Namespace
