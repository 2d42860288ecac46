Imports System.IO
Imports System.Net.Mime
Imports ECTDbClassLibrary
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports GallaNor
Imports IxneLor
Imports DevComponents.DotNetBar
Imports ECTASAP2
Imports ZalreTra
Imports DeviceCalibration
Imports DeviceContext
Imports Microsoft.Win32
Imports LightningChart.WinForms.Charting
Imports System.Runtime.InteropServices

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

#Region "Proprieta' Solo Lettura"

#End Region

#Region "Gestione Interfaccia Errori"

    ''' <summary>
    ''' La routine aggiorna l'interfaccia in base al numero di errori e imposta il puntamento al primo errore
    ''' </summary>
    Public Sub ModificaInterfacciaInBaseAPresenzaErrori(ByRef PrimoErroreBase0 As Integer)

        Dim NumeroErrori As Integer = ErrorCount(PrimoErroreBase0)

        If NumeroErrori > 0 Then
            ' When the error count has shrunk, Value is clamped so it stays inside the new
            ' 1..NumeroErrori range.
            BarErrori.Minimum = 1
            BarErrori.Maximum = NumeroErrori
            If BarErrori.Value > BarErrori.Maximum Then BarErrori.Value = BarErrori.Maximum
            BarErrori.Enabled = True
            EliminaErrori.Enabled = True
        Else
            ' With no errors, the range collapses to 0..0 and navigation is disabled.
            BarErrori.Minimum = 0
            BarErrori.Maximum = 0
            BarErrori.Value = 0
            BarErrori.Enabled = False
            EliminaErrori.Enabled = False
        End If

        EliminaSelezionati.Enabled = (CurrentTableGrid.SelectedRows.Count > 0)
        ChiarisciMessaggiSuErrori()

    End Sub

#End Region

    Private Sub HandleFormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        CurrentTableGrid.Enabled = False

        ' Sono stati effettuati cambiamenti di qualsivoglia tipo ?
        Dim TableChanges As DataTable = ActiveDevice.DeviceDatabase.ELFCheck_Table.GetChanges
        ' GetChanges returns Nothing when no row was added, changed or deleted, so both checks are
        ' needed.
        If Not (TableChanges Is Nothing) Then
            If TableChanges.Rows.Count > 0 Then
                ' Accetto le modifiche sulla tabella per evitare che ad un prossimo caricamento mi ritrovi i dati
                ' sporchi rispetto alla sorgente
                ActiveDevice.DeviceDatabase.ELFCheck_Table.AcceptChanges()
                ' Imposto il flag delle Modifiche non confermate a vero
                ActiveDevice.DeviceDatabase.LogicallyDeclaredChangeFlag = True
            End If
        End If

        ' DefaultView is shared by every user of the table, so a filter left here would carry over
        ' to the next load.
        If ActiveDevice.DeviceDatabase.ELFCheck_Table.TableName = "CalibrationTypes" Then ActiveDevice.DeviceDatabase.ELFCheck_Table.DefaultView.RowFilter = ""

        MyBase.Dispose()

    End Sub

#Region "Filtraggio pannello tramite tastiera"

    ''' <summary>
    ''' In quegli eventi si permette di chiudere il Form senza dover necessariamente
    ''' premere il tasto "Annulla"
    ''' </summary>
    Private Sub ELFCheck_Form_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' KeyCode carries no modifiers, so Escape closes the form even with Shift or Control held.
        Dim ASCIICode As Short = CShort(e.KeyCode)
        ' Modifier flags sit above the low 16 bits of KeyData, so this gives 1 for Shift, 2 for
        ' Control and 4 for Alt. For example, Shift+A gives 65601 \ 65536 = 1.
        Dim ShiftKeyFlags As Short = CShort(e.KeyData \ 65536)

        Select Case ASCIICode
            Case System.Windows.Forms.Keys.Escape
                Me.Close()
            Case Else
        End Select

    End Sub

#End Region

#Region "Fase di caricamento del Programma"

	Private Sub FrmELFSymbolsCheck_Load(sender As Object, e As EventArgs) Handles MyBase.Load

		' This stays True for the whole load and is cleared only after the tabs, grid and lists
		' are rebuilt.
		_isRebuildingTabs = True
		Dim ErrorIndex As Integer
		Traduzione_Form_e_Settaggio_Properties_Generali_Form(Me, Me.Name)

		' The stored text must equal "True" exactly, and a missing setting counts as off.
		_realTimeSearchEnabled = (ApplicationLevelSettingsObj.GetGeneralSetting("RealTimeSearch", Boolean.FalseString).settingValue = Boolean.TrueString)
		' This leaves a one-element array, not an empty one.
		ReDim _errorRowIndexes(0)

		CalibrationImporter.ApplyTabOrderScheme(Me)

		Dim nomeForm As String = Me.Name

		' IsConnected depends only on whether the table has a TabAdr column.
		CalibrationImporter.IsConnected = ActiveDevice.DeviceDatabase.ELFCheck_Table.Columns.Contains("TabAdr")

		Select Case ActiveDevice.DeviceDatabase.ELFCheck_Table.TableName
			Case "CalibrationSharedAxes", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"
				_isCalibrationTable = True
			Case Else
				_isCalibrationTable = False

		End Select

		Reload_ELFCheck_Table()

		If ActiveDevice.DeviceDatabase.ELFCheck_Modifiche Then
			PanelModifiche.Visible = True
			ModificaInterfacciaInBaseAPresenzaErrori(ErrorIndex)
		Else
			PanelModifiche.Visible = False
		End If

		' Assicura che MyObjectNavigator "punti" al record in corso di modifica
		If CurrentTableGrid.Rows.Count > 0 Then
			If ActiveDevice.DeviceDatabase.ELFCheck_PointToRecord Then
				' Punta alla fine della tabella
				CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
			Else
				' ErrorIndex stays at 0 when the error check above was skipped, so the first row
				' is selected. Only a negative value leads to the last row.
				If (ErrorIndex >= 0) Then
					' Punta al primo errore presente nell'elenco
					CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(ErrorIndex).Cells(CurrentTableGrid.FirstDisplayedScrollingColumnIndex)
				Else
					' Punta alla fine della tabella
					CurrentTableGrid.CurrentCell = CurrentTableGrid.Rows(CurrentTableGrid.Rows.Count - 1).Cells(CurrentTableGrid.FirstDisplayedCell.ColumnIndex)
				End If
			End If
		End If

		For Each currentGridColumn As DataGridViewColumn In CurrentTableGrid.Columns
			' Sorting is disabled so grid row positions keep the table order that the error row
			' indexes rely on.
			currentGridColumn.SortMode = DataGridViewColumnSortMode.NotSortable
		Next

		' The page controls are detached before the pages are removed so the same two list panels
		' can be placed on the new pages. At least two pages must exist at this point.
		ListsTabControl.TabPages(0).Controls.Clear()
		ListsTabControl.TabPages(1).Controls.Clear()
		ListsTabControl.TabPages.Clear()

		AddHandler _elfVariables.ConfermaMaxresult, AddressOf ConfermaMaxresult
		AddHandler _bruteSearchPanel.ConfermaMaxresult, AddressOf ConfermaMaxresult

		If SearchModePrefix.Checked Then
			' TabPages.Add(key, text) uses the key as the page Name. UpdateDatabaseCode compares
			' SelectedTab.Name against "Strutturata", so the key must stay as it is.
			ListsTabControl.TabPages.Add("Strutturata", VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TAB0", Nothing))
			ListsTabControl.TabPages.Add("Completa", VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TAB1", Nothing))
			ListsTabControl.TabPages(0).Controls.Add(_elfVariables)
			_elfVariables.Dock = DockStyle.Fill
			ListsTabControl.TabPages(1).Controls.Add(_bruteSearchPanel)
			_bruteSearchPanel.Dock = DockStyle.Fill
			GetToolTipComponent().SetToolTip(NewName, VoceDiDatabaseMenu(SharedVars, "ToolTip", "PREFIX", Nothing))
		Else
			' Without prefix search there is only one page, so index 0 holds the full list.
			ListsTabControl.TabPages.Add("Completa", VoceDiDatabaseMenu(SharedVars, "frmELFSymbolsCheck", "TAB1", Nothing))
			ListsTabControl.TabPages(0).Controls.Add(_bruteSearchPanel)
			_bruteSearchPanel.Dock = DockStyle.Fill
			GetToolTipComponent().SetToolTip(NewName, VoceDiDatabaseMenu(SharedVars, "ToolTip", "REGULAREXPRESSION", Nothing))
		End If


		AggiornaUIDaDatabase(False)

		' Visualizza lo stato del pulsante
		RealTimeSearch.Checked = _realTimeSearchEnabled

		' Assicura coerenza fra il pulsante di SearchMode e la costruzione della relativa lista
		NameSearchGroupVisibility()

		' Abilita il rinfrescamento del strutturata
		CurrentTableGrid.Enabled = True
		_isRebuildingTabs = False
		GetMainTimer().Enabled = True

		' Al risveglio riavvio il timer di aggiornamento dell'interfaccia
		AddHandler SystemEvents.PowerModeChanged, AddressOf HandlePowerModeChanged


	End Sub

	''' <summary>
	''' Handles laptop waking from sleep, by restarting the GUI updater timer
	''' </summary>
	Private Sub HandlePowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)

		' Riavvio il timer di aggiornamento dell'interfaccia
		If e.Mode = PowerModes.Resume Then
			GetMainTimer().Stop()
			GetMainTimer().Start()
		End If

	End Sub


#End Region

#Region "Gestione Nome Variabile - HEX Address"
	' In questa zona si va a gestire la ricerca e la visualizzazione delle variabili potenziali contenute all'interno del file ELF

	' Indica se il nome inserito differisce da quello del record corrente

	' Liste di nomi delle variabili caricati dai files di programma e di configurazione

	' Flag per IDENTIFICARE SE LA TABELLA CHE STO CONSIDERANDO E' UNA TABELLA DI TIPO SINOTTICO O DI TIPO PUNTUALE

	' Nomi delle colonne della lista delle variabili ELF

	Private Sub HandleNewNameKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles NewName.KeyDown

		Select Case e.KeyCode
			Case System.Windows.Forms.Keys.Enter
				' Se da attivare esegui il comando di cerca
				Dim VariableName As String = NewName.Text
				Dim NewRowhasbeenselected As Boolean
				If Me.MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
					Dim Riga As DataRow
					Riga = CType(Me.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
					' This is True when the typed name differs from the current row's FactoryName,
					' or when there is no current row.
					NewRowhasbeenselected = (NewName.Text <> Convert.ToString(Riga(Brute_Colonna_VAR_name)))
				Else
					NewRowhasbeenselected = True
				End If
				AggiornaListaVariabili(VariableName, NewRowhasbeenselected)
				CorreggiSizeArray()
		End Select

	End Sub

	Public Sub CorreggiSizeArray()

		If CalibrationImporter.IsExported Then
			If CalibrationImporter.UseSharedAxes Then
				ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
				' Str puts a leading space before non-negative numbers, and Trim removes it. For
				' example, RetryCount 4 with Maximum 8 shows "32".
				SizeLab.Text = Trim(Str(CalibrationImporter.RetryCount * ArrayPortionScrollbar.Value))
				SistemaAspettoArrayPortionScrollBarESize()

			End If
		End If

	End Sub

	Private Sub HandleNewNameTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewName.TextChanged

		If Me.NewName.Enabled = True Then
			If RealTimeSearch.Checked Then
				Dim VariableName As String = NewName.Text
				Dim NewRowhasbeenselected As Boolean
				If Me.MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
					Dim Riga As DataRow
					Riga = CType(Me.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
					NewRowhasbeenselected = (NewName.Text <> Convert.ToString(Riga(Brute_Colonna_VAR_name)))
				Else
					NewRowhasbeenselected = True
				End If
				AggiornaListaVariabili(VariableName, NewRowhasbeenselected)
				CorreggiSizeArray()
			End If
		End If

		Try
			If Me.MyObjectsNavigator.BindingSource.Current IsNot Nothing Then
				Dim Riga As DataRow
				Riga = CType(Me.MyObjectsNavigator.BindingSource.Current, DataRowView).Row
				_isBreakPointsEnabled = (NewName.Text <> Convert.ToString(Riga(Brute_Colonna_VAR_name)))
				' A trailing "]" is taken as array index syntax, so "tab[3]" sets IsExported and
				' "tab" clears it.
				Dim ArrayIndices As Boolean = NewName.Text.Trim.EndsWith("]")
				CalibrationImporter.IsExported = ArrayIndices
				VerificavisibilityUseMaxSize()

				VerificaVisibilityArrayPortionScrollBar()

				VerificaAbilitazioneArrayPortionScrollBar()
			End If
		Catch ex As Exception
		End Try

		' This runs even without a current row, so the command state always follows the text.
		VerificaAbilitazioneComandoAggiorna()

	End Sub

#End Region

#Region "Aggiornamento Database da Interfaccia"

	Private Sub HandleUpdateDatabaseRequest(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateDatabase.Click
		UpdateDatabaseCode()
	End Sub

	Public Sub UpdateDatabaseCode()
        Dim Riga As DataRow

        ' Assicuriamoci che il corrispondente valore sia presente fra quelli conosciuti e accettati
        If ListsTabControl.SelectedTab.Name = "Strutturata" Then
			' Exactly one matching variable is required. With no match or several matches, nothing
			' is written and the grid state is not pushed.
			If _elfVariables.ListaElfa.Rows.Count <> 1 Then
				Exit Sub
			End If
			CalibrationImporter.VarTypeCode = CType(_elfVariables.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_ELFVarType).Value, Byte)
			CalibrationImporter.ActiveDeviceName = CType(_elfVariables.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_address).Value, String)
		Else
			If _bruteSearchPanel.ListaElfa.Rows.Count <> 1 Then
				Exit Sub
			End If
			CalibrationImporter.VarTypeCode = CType(_bruteSearchPanel.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_ELFVarType).Value, Byte)
			CalibrationImporter.ActiveDeviceName = CType(_bruteSearchPanel.ListaElfa.Rows(0).Cells(Brute_Colonna_VAR_address).Value, String)
			CalibrationImporter.UseSharedAxes = False 'completamente in manuale o meno, essendo l'ultima selezionata addirittura con doppio click siamo sicuri che l'array indicator va scartato, altrimenti ci sarebbero problemi
			SizeLab.Text = Trim(Str(CalibrationImporter.RetryCount))
			SistemaAspettoArrayPortionScrollBarESize()
		End If

		' The grid state is pushed only after the early exits above, so every push reaches the
		' matching ApplyAndPopGridState at the end.
		CalibrationImporter.PushGridState(CurrentTableGrid)

        ' A current row is required here, and its Type is always taken from TYPES_LIST.
        Riga = CType(Me.MyObjectsNavigator.BindingSource.Current, DataRowView).Row

		' Values are written only when they differ. Assigning a DataRow field marks the row
		' Modified even if the value is the same, and the close handler's GetChanges would then
		' report untouched rows.
		If (CInt(Riga("Type")) <> CInt(TYPES_LIST.SelectedValue)) Then
			Riga("Type") = CInt(TYPES_LIST.SelectedValue)
		End If

        ' Tipi parametro strutturati
        If (Riga.Table.Columns.Contains("BreakPoint1_Count")) Then
            If (CInt(Riga("BreakPoint1_Count")) <> BreakPoint1_Count.Value) Then
                Riga("BreakPoint1_Count") = BreakPoint1_Count.Value
            End If
        End If

        If (Riga.Table.Columns.Contains("BreakPoint2_Count")) Then
            If (CInt(Riga("BreakPoint2_Count")) <> BreakPoint2_Count.Value) Then
                Riga("BreakPoint2_Count") = BreakPoint2_Count.Value
            End If
        End If

        If (Riga.Table.Columns.Contains("EquiSpaced")) Then
            If (CBool(Riga("EquiSpaced")) <> EquiSpacedCheckBox.Checked) Then
                Riga("EquiSpaced") = EquiSpacedCheckBox.Checked
            End If
        End If

        AggiornaDatabase()

		' ReDim without Preserve discards the old contents and leaves one zeroed entry per table
		' row. An empty table gives ReDim(-1), which is an empty array.
		ReDim _elfDataBuffer(ActiveDevice.DeviceDatabase.ELFCheck_Table.Rows.Count - 1)
		ReDim _appliedRowStatus(ActiveDevice.DeviceDatabase.ELFCheck_Table.Rows.Count - 1)

		AggiornaColoriRighe()

		Dim ErrorIndex As Integer
		ModificaInterfacciaInBaseAPresenzaErrori(ErrorIndex)

		CalibrationImporter.ApplyAndPopGridState(CurrentTableGrid)
	End Sub

#End Region


End Class

End Namespace
