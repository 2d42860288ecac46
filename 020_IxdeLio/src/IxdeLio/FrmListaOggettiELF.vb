' Lists the device's ELF variables whose addresses lie inside the device's check range in a data
' grid, lets the user filter, search and mark them, and returns the chosen rows. The public My_
' fields configure the list, and the Set methods copy the flags into the check boxes.
' CaricaValoriElfici refills the dataset's first table, VerificaNomiUsati marks names already
' present in the device data, and Rappresentazione binds a filtered view to the grid and shapes
' its columns. Check box handlers act only once the form has become visible, since
' EventsAreAllowed gates them, and each one reloads the whole list. Closing through OK or a double
' click leaves the chosen DataRows in My_Record and their count in My_RecordsCount, while Escape
' and Cancel leave Nothing and zero.
Imports System.Windows.Forms
Imports ZalreTra
Imports System.Threading
Imports System.ComponentModel
Imports AlreTec
Imports IxdeLio.cSettings
Imports BRISATIXDbClassLibrary
Imports LandaVik
Imports GallaNor
Imports DeviceContext
Imports DeviceCalibration

Namespace IxdeLio
Public Class FrmListaOggettiELF

    ''' <summary>
    ''' Set True on Load and cleared on the first VisibleChanged, so window position, size and state
    ''' are restored only once.
    ''' </summary>
    Private Primavolta As Boolean = False
    ''' <summary>
    ''' True once the used-name column has been computed. VerificaNomiUsati exits early while it is
    ''' True, so it must be reset to False before any reload that clears the rows, as every check
    ''' box handler does.
    ''' </summary>
    Private NomiUsatiGia As Boolean = False

    ''' <summary>
    ''' Stays False until the form first becomes visible, so check boxes set through the Set methods
    ''' beforehand do not trigger reloads. Handlers also turn it off while they reload.
    ''' </summary>
    Public EventsAreAllowed As Boolean = False

    ''' <summary>
    ''' True picks the full variable list over the compact one, and hides the ContenitoreQelementi
    ''' panel.
    ''' </summary>
    Public My_CompleteArrays As Boolean

    ''' <summary>
    ''' When True, used names are looked up in seven device tables instead of ELFCheck_Table alone.
    ''' </summary>
    Public My_ShowAllExistingItems As Boolean

    ''' <summary>
    ''' When False, Rappresentazione filters out static rows and hides the Static, Module and
    ''' Function columns.
    ''' </summary>
    Public My_ShowStaticVariables As Boolean

    ''' <summary>
    ''' When False, rows whose StructuredVariables value is True are filtered out and that column is
    ''' hidden.
    ''' </summary>
    Public My_ShowStructuredVariablesAsArrays As Boolean

    Public My_MultiSelectFlag As Boolean

    ''' <summary>
    ''' Each row pairs a grid column name (index 0) with its header text (index 1). Only columns
    ''' named here become visible, apart from those Rappresentazione forces on or off.
    ''' </summary>
    Public My_ElfColumnsToShow As String(,)

    ''' <summary>
    ''' DataView sort expression. An empty value leaves the view's order unchanged.
    ''' </summary>
    Public My_ColumnNameToSort As String

    ''' <summary>
    ''' Only Tables(0) is used. It must already exist, hold the columns named in this class, and
    ''' have a column order that matches the positional Rows.Add calls.
    ''' </summary>
    Public My_Dataset As DataSet = New DataSet

    ''' <summary>
    ''' Base row filter, which Rappresentazione extends with AND clauses.
    ''' </summary>
    Public My_Rowfilter As String

    ''' <summary>
    ''' The DataRows behind the selected grid rows, or Nothing when the form was left without a
    ''' choice.
    ''' </summary>
    Public My_Record() As DataRow

    Public My_RecordsCount As Integer

    ''' <summary>
    ''' Grid column in which the Paint handler looks for My_ElementToFind. The search runs only when
    ''' both are set.
    ''' </summary>
    Public My_ElementToFindField As String

    Public My_ElementToFind As String

    ''' <summary>
    ''' Wraps the DataView shown by the grid. It is recreated by every Rappresentazione and released
    ''' before each reload.
    ''' </summary>
    Private myBindingSource As BindingSource

    ''' <summary>
    ''' Escape leaves without a selection. KeyPreview, turned on in CaricaValoriElfici, lets the
    ''' form see the key before the grid does.
    ''' </summary>
    Private Sub FrmListaOggettiELF_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                Uscita_frmListaStringhePlain()
        End Select
    End Sub

    Sub SetShowAllExistingItems()

        ' Each Set method writes a field into its check box only when the two differ, so no
        ' needless CheckedChanged is raised. Before the form is shown, EventsAreAllowed also stops
        ' the handler from reloading.
        If (ShowAllExistingItems.CheckState <> BoolToInt01(My_ShowAllExistingItems)) Then
            ShowAllExistingItems.CheckState = BoolToInt01(My_ShowAllExistingItems)
        End If

    End Sub

    Sub SetAllValues()

        If (ALLVALUES.CheckState <> BoolToInt01(My_CompleteArrays)) Then
            ALLVALUES.CheckState = BoolToInt01(My_CompleteArrays)
            ' Kept in step with All_Values_CheckStateChanged, which hides the same panel while all
            ' values are shown.
            ContenitoreQelementi.Visible = Not ALLVALUES.Checked
        End If

    End Sub

    Sub SetStaticVariables()

        If (staticVariables.CheckState <> BoolToInt01(My_ShowStaticVariables)) Then
            staticVariables.CheckState = BoolToInt01(My_ShowStaticVariables)
        End If

    End Sub

    Sub SetStructuredVariablesAsArrays()

        If (StructuredVariablesAsArrays.CheckState <> BoolToInt01(My_ShowStructuredVariablesAsArrays)) Then
            StructuredVariablesAsArrays.CheckState = BoolToInt01(My_ShowStructuredVariablesAsArrays)
        End If

    End Sub

    'Carica dati del device e propone i valori in una griglia
    Sub CaricaValoriElfici()
        ' Rebuilds table 0 from scratch from one of two variable lists, marks used names, and
        ' rebinds the grid. The form stays disabled and the grid hidden until the end.
        Dim variableindex As Integer

        Dim VariabiliELFTotali, VariabiliELFStrutturate As Integer

        Dim TimerStart As Long = My.Computer.Clock.TickCount

        Dim TimerNext As Long = TimerStart

        Dim OriginalCursor As Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        'Disabilita griglia e form per velocizzare il tutto
        Me.Enabled = False
        valori_discreti.Visible = False

        'Svuota griglia
        valori_discreti.DataSource = Nothing
        ' The grid and the old binding source are detached before the rows are cleared.
        ' Rappresentazione creates a fresh binding source afterwards.
        If Not myBindingSource Is Nothing Then
            If Not myBindingSource.DataSource Is Nothing Then
                myBindingSource.DataSource = Nothing
            End If
            myBindingSource = Nothing
        End If

        ' Every row is new after this point, so the used flags exist only if VerificaNomiUsati
        ' runs again, which requires NomiUsatiGia to be False.
        My_Dataset.Tables(0).Rows.Clear()

        If My_CompleteArrays = False Then
            'Visualizza solo gli indirizzi dei valori base

            'Visualizza solo gli indirizzi dei valori che sono nella RAM
            For variableindex = 0 To elfo.ListaVariabiliElfOriginaleCompatta.Length() - 1

                ' Only addresses inside the inclusive range from ELFCheck_indirizzoMinimo to
                ' ELFCheck_indirizzoMassimo are listed. For example, with the range 0x1000 to
                ' 0x1FFF, an entry at 0x2000 is skipped.
                If ((elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.Address >= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMinimo) And (elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.Address <= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMassimo)) Then

                    ' Values are positional, so their order must match the table's columns.
                    ' byteSize fills two positions, and the address is written as "0x" plus
                    ' FixedSizeAddressHex with 4. Compact entries read from oggettobase and always
                    ' put True in the twelfth position.
                    My_Dataset.Tables(0).Rows.Add(False, 0, "", Int01ToBool(elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.flagStatic), elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.moduleName, elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.functionName, elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.MyCleanName, "0x" & FixedSizeAddressHex(CType(elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.Address, ULong), 4), elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.byteSize, elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.byteSize, elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.flagELFVarType, True, elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.DaDll.Name, elfo.ListaVariabiliElfOriginaleCompatta(variableindex).oggettobase.StructuredVarArray)

                End If

            Next variableindex

        Else

            For variableindex = 0 To elfo.ListaVariabiliElfOriginale.Length() - 1

                If ((elfo.ListaVariabiliElfOriginale(variableindex).DaDll.Address >= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMinimo) And (elfo.ListaVariabiliElfOriginale(variableindex).DaDll.Address <= ActiveDevice.CurrentDevice.ELFCheck_indirizzoMassimo)) Then

                    ' The twelfth value comes from ListaVariabiliElfOriginaleFirstArray at the
                    ' same index. That array must therefore be at least as long as
                    ' ListaVariabiliElfOriginale.
                    My_Dataset.Tables(0).Rows.Add(False, 0, "", Int01ToBool(elfo.ListaVariabiliElfOriginale(variableindex).DaDll.flagStatic), elfo.ListaVariabiliElfOriginale(variableindex).DaDll.moduleName, elfo.ListaVariabiliElfOriginale(variableindex).DaDll.functionName, elfo.ListaVariabiliElfOriginale(variableindex).MyCleanName, "0x" & FixedSizeAddressHex(CType(elfo.ListaVariabiliElfOriginale(variableindex).DaDll.Address, ULong), 4), elfo.ListaVariabiliElfOriginale(variableindex).DaDll.byteSize, elfo.ListaVariabiliElfOriginale(variableindex).DaDll.byteSize, elfo.ListaVariabiliElfOriginale(variableindex).DaDll.flagELFVarType, elfo.ListaVariabiliElfOriginaleFirstArray(variableindex), elfo.ListaVariabiliElfOriginale(variableindex).DaDll.Name, elfo.ListaVariabiliElfOriginale(variableindex).StructuredVarArray)

                End If

            Next variableindex

        End If

        ' Runs after all rows exist and before the view is built, so the used flags are in place
        ' when the grid first shows them.
        VerificaNomiUsati()
        TimerNext = My.Computer.Clock.TickCount

        ' Both counts are list lengths, not rows added. They include variables outside the address
        ' range and rows the view filters out.
        VariabiliELFTotali = elfo.ListaVariabiliElfOriginaleCompatta.Length

        VariabiliELFStrutturate = elfo.ListaVariabiliElfOriginale.Length


        'Formatta la griglia
        Rappresentazione()
        My_Record = Nothing
        Me.KeyPreview = True

        ' Str puts a leading space before a non-negative number; for example, Str(42) gives " 42".
        MOQ.Text = Str(VariabiliELFTotali)
        AOQ.Text = Str(VariabiliELFStrutturate)
        valori_discreti.Visible = True
        ' Under Mono the bound rows keep the template's 17 pixels, too low for their text, and are drawn empty.
        valori_discreti.AutoResizeRows()
        Me.Enabled = True

        TimerNext = My.Computer.Clock.TickCount
    End Sub


    Private Sub FrmListaOggettiELF_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Keys.Escape has the value 27, the same as the Esc character code, so this Case matches
        ' the Esc key press. KeyChar is written back unchanged, and a zero code is marked as
        ' handled.
        Dim KeyAscii As Integer = ASCUnicode(CStr(eventArgs.KeyChar))
        Select Case KeyAscii
            Case System.Windows.Forms.Keys.Escape
                Uscita_frmListaStringhePlain()
        End Select
        eventArgs.KeyChar = ChrUNICODE(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    Private Sub valori_discreti_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles valori_discreti.DoubleClick

        ' The mouse position is converted to grid coordinates. The hit test gives row index -1 on
        ' the header or on empty space, so those double clicks are ignored.
        Dim clickLocation As Point = valori_discreti.PointToClient(New Point(MousePosition.X, MousePosition.Y))

        Dim rowSelected As System.Windows.Forms.DataGridView.HitTestInfo = valori_discreti.HitTest(clickLocation.X, clickLocation.Y)

        If (rowSelected.RowIndex >= 0) Then
            ' Without multiselect, exactly one selected row is required. With My_MultiSelectFlag
            ' set, whatever selection exists is returned.
            If (valori_discreti.SelectedRows.Count = 1) Or My_MultiSelectFlag Then
                GetRecord()
                Me.Close()
            End If

        End If

    End Sub


    Sub Uscita_frmListaStringhePlain()
        ' Clearing the result first makes the caller see Nothing and 0 after an Escape or Cancel.
        My_Record = Nothing
        My_RecordsCount = 0
        Me.Close()
    End Sub

    Private Sub Ok_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmd_0.Click

        ' An exception while collecting rows yields the empty result. The form closes in either
        ' case.
        Try
            GetRecord()
        Catch
            CommonModuleAC.SuperDebugPrint("catch")
            My_Record = Nothing
            My_RecordsCount = 0
        End Try
        Me.Close()
    End Sub

    Private Sub Annulla_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmd_1.Click

        Uscita_frmListaStringhePlain()

    End Sub

    Sub GetRecord()
        Dim SelRowIndex As Integer

        ' With no rows selected, this ReDim gives an empty array and the count becomes 0.
        ReDim My_Record(valori_discreti.SelectedRows.Count - 1)

        SelRowIndex = -1
        Dim datagridrow As DataGridViewRow
        Dim currentRowView As DataRowView
        For Each datagridrow In valori_discreti.SelectedRows
            ' The grid is bound through a BindingSource to a DataView, so each bound item is a
            ' DataRowView whose Row is the table row itself. Result order follows the SelectedRows
            ' collection.
            currentRowView = datagridrow.DataBoundItem
            SelRowIndex = SelRowIndex + 1
            My_Record(SelRowIndex) = currentRowView.Row
        Next

        Me.My_RecordsCount = valori_discreti.SelectedRows.Count

    End Sub

    Private Sub All_Values_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ALLVALUES.CheckedChanged

        ' Every check box handler follows the same sequence: store the flag, detach and drop the
        ' binding, reset NomiUsatiGia, and reload with the gate closed.
        If Not EventsAreAllowed Then Exit Sub
        ContenitoreQelementi.Visible = Not ALLVALUES.Checked
        ' CType on CheckState maps Unchecked to False, and Checked or Indeterminate to True.
        My_CompleteArrays = CType(ALLVALUES.CheckState, Boolean)
        valori_discreti.Visible = False
        valori_discreti.DataSource = Nothing
        valori_discreti.Rows.Clear()
        ' myBindingSource is dereferenced here, so a load must already have bound the grid before
        ' this handler can pass the gate.
        myBindingSource.DataSource = Nothing
        myBindingSource = Nothing
        NomiUsatiGia = False
        ' The gate is closed during the reload, so gated handlers such as the Sorted handler do
        ' nothing while the grid is rebound.
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        valori_discreti.Visible = True


    End Sub

    Private Sub FrmListaStringhe_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Primavolta = True

        ricercato.Tooltip = CalibrationImporter.LanguageCode

        CalibrationImporter.ApplyTabOrderScheme(Me)

        ' Without ELFCheck_Table there is no used-name information, so the dependent options are
        ' hidden. StructuredVariablesAsArrays is hidden in both branches.
        If ActiveDevice.CurrentDevice.ELFCheck_Table Is Nothing Then
            ShowAllExistingItems.Visible = False
            staticVariables.Visible = False
            StructuredVariablesAsArrays.Visible = False
        Else
            ShowAllExistingItems.Visible = True
            staticVariables.Visible = True
            StructuredVariablesAsArrays.Visible = False
        End If

        Me.MainTimer.Enabled = True
        ' SystemEvents is static and keeps a reference to this handler, so the handler is removed
        ' again in FormClosed.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged

    End Sub

    Private Sub SystemEvents_PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        ' Stopping and then starting the timer restarts its interval after the system resumes.
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            'Stops the timer 
            Me.MainTimer.Stop()

            'Restarts the timer 
            Me.MainTimer.Start()
        End If
    End Sub

    Private Sub Form_Visible(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.VisibleChanged


        If Me.Visible = True Then
            ' Position, size and window state are restored on the first show only.
            If Primavolta Then
                Primavolta = False
                ReloadFormPositionSizeState(Me)
                Me.WindowState = SharedVars.CurrentForm.WindowState

            End If
            ' Set on every show. From now on, check box changes reload the list.
            EventsAreAllowed = True
            ' the bound rows, made again once shown, sized to their text (see CaricaValoriElfici)
            valori_discreti.AutoResizeRows()
        End If

    End Sub

    Sub VerificaNomiUsati()
        ' Sets _isUsed on rows whose name appears in the device data. It runs at most once per
        ' reload, and only when the device has an ELFCheck_Table.
        Dim ListOfChannelNames As Dictionary(Of String, String)
        Dim I As Integer

        'Aggiornamento colonna "isUsed"
        If NomiUsatiGia Then Exit Sub
        'carica l'array di stringhe che contiene tutti i nomi 
        If ActiveDevice.CurrentDevice.ELFCheck_Table Is Nothing Then Exit Sub

        Dim TimerStart As Long = My.Computer.Clock.TickCount

        Dim TimerNext As Long = TimerStart

        ListOfChannelNames = New Dictionary(Of String, String)

        ' The dictionary collects names from all seven device tables, or from ELFCheck_Table alone
        ' when My_ShowAllExistingItems is False.
        If My_ShowAllExistingItems Then
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("Channels"), False)
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationLimits"), False)
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationValues"), False)

            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCurves"), False)
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationMaps"), False)
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationCuboids"), False)
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.DeviceDataSet.Tables("CalibrationSharedAxes"), False)
        Else
            CalibrationImporter.AddUniqueFactoryNames(ListOfChannelNames, ActiveDevice.CurrentDevice.ELFCheck_Table, False)
        End If

        TimerNext = My.Computer.Clock.TickCount

        'scorre tutti i record e confronta con le informazioni del device

        For I = 0 To My_Dataset.Tables(0).Rows.Count - 1
            ' Static rows match on FullName and the others on Name. A static row whose Name is
            ' known but whose FullName is not stays unmarked.
            If CBool(My_Dataset.Tables(0).Rows(I).Item("Static")) Then
                'nomi statici, bisogna considerare solo la ricerca del full name
                If ListOfChannelNames.ContainsKey(My_Dataset.Tables(0).Rows(I).Item("FullName")) Then
                    ' The flag is only ever set to True. Unmatched rows keep the value they were
                    ' given when added.
                    My_Dataset.Tables(0).Rows(I).Item("_isUsed") = True
                End If
            Else
                If ListOfChannelNames.ContainsKey(My_Dataset.Tables(0).Rows(I).Item("Name")) Then
                    My_Dataset.Tables(0).Rows(I).Item("_isUsed") = True
                End If
            End If
        Next

        TimerNext = My.Computer.Clock.TickCount


        NomiUsatiGia = True
    End Sub

    Private Sub FrmListaStringhe_Sorted(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles valori_discreti.Sorted
        If Not EventsAreAllowed Then Exit Sub


    End Sub

    Private Sub FrmListaStringhe_Paint(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim I As Integer

        ' Paint runs repeatedly, but My_ElementToFind is cleared below. The first row whose cell
        ' equals the value exactly is scrolled to and selected on the first paint after the value
        ' is set.
        If My_ElementToFind IsNot Nothing And My_ElementToFindField IsNot Nothing Then
            For I = 0 To valori_discreti.Rows.Count - 1
                Dim valoreRecord As DataGridViewRow = valori_discreti.Rows(I)
                If CStr(valoreRecord.Cells(My_ElementToFindField).Value) = My_ElementToFind Then
                    valori_discreti.FirstDisplayedScrollingRowIndex = I
                    valori_discreti.Rows(I).Selected = True
                    Exit For
                End If
            Next
        End If
        My_ElementToFind = Nothing

    End Sub

    Private Sub All_ShowAllExistingItems_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ShowAllExistingItems.CheckedChanged
        If Not EventsAreAllowed Then Exit Sub


        ' Changing this flag changes where VerificaNomiUsati looks up names, which is why
        ' NomiUsatiGia is reset before reloading.
        My_ShowAllExistingItems = CType(ShowAllExistingItems.CheckState, Boolean)
        valori_discreti.Visible = False
        valori_discreti.DataSource = Nothing
        valori_discreti.Rows.Clear()
        myBindingSource.DataSource = Nothing
        myBindingSource = Nothing
        NomiUsatiGia = False
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        valori_discreti.Visible = True

    End Sub

    Sub Rappresentazione()
        ' Builds the view from table 0 with sort and filter, binds it, then shows only listed
        ' columns with their headers and widths, and finally applies the flag-driven overrides.
        Dim dataview1 As DataView

        Dim TimerStart As Long = My.Computer.Clock.TickCount

        Dim TimerNext As Long = TimerStart

        dataview1 = My_Dataset.Tables(0).DefaultView
        If My_ColumnNameToSort <> "" Then
            dataview1.Sort = My_ColumnNameToSort
        End If
        ' Example: with My_Rowfilter "Size > 4" and both flags False, the filter becomes "Size > 4
        ' AND (Static = false) AND (StructuredVariables = false)".
        dataview1.RowFilter = My_Rowfilter
        If Not My_ShowStaticVariables Then
            If dataview1.RowFilter <> "" Then
                dataview1.RowFilter &= " AND (Static = false)"
            Else
                dataview1.RowFilter = "(Static = false)"
            End If
        End If
        If Not My_ShowStructuredVariablesAsArrays Then
            If dataview1.RowFilter <> "" Then
                dataview1.RowFilter &= " AND (StructuredVariables = false)"
            Else
                dataview1.RowFilter = "(StructuredVariables = false)"
            End If
        End If


        myBindingSource = New BindingSource
        myBindingSource.DataSource = dataview1

        ' The list gets its window before it is bound: Mono's DataGridView binds again as its handle
        ' is made, rebuilding the columns with their field names, all visible.
        Dim listHandle As IntPtr = valori_discreti.Handle
        valori_discreti.DataSource = myBindingSource

        TimerNext = My.Computer.Clock.TickCount

        'Compatta la griglia
        For I As Integer = 0 To valori_discreti.Columns.Count - 1
            ' Every column starts hidden. UBound of the two-dimensional array gives the upper
            ' bound of its first dimension, so J visits every row of My_ElfColumnsToShow.
            valori_discreti.Columns(I).Visible = False
            For J As Integer = 0 To UBound(My_ElfColumnsToShow)
                If My_ElfColumnsToShow(J, 0) = valori_discreti.Columns(I).Name Then
                    valori_discreti.Columns(I).HeaderText = My_ElfColumnsToShow(J, 1)
                    ' Livello stays hidden even when listed; only its header and width are set.
                    If valori_discreti.Columns(I).Name = "Livello" Then
                        valori_discreti.Columns(I).Visible = False
                    Else
                        valori_discreti.Columns(I).Visible = True
                    End If

                    Select Case valori_discreti.Columns(I).Name
                        Case "Livello"
                            valori_discreti.Columns(I).Width = 35
                        Case "Name"
                            valori_discreti.Columns(I).Width = 300
                        Case "Address"
                            valori_discreti.Columns(I).Width = 80
                        Case "Size"
                            valori_discreti.Columns(I).Width = 80
                        ' Static and StructuredVariables are shown here, but the lines after the
                        ' loop set their visibility again from the flags.
                        Case "Static"
                            valori_discreti.Columns(I).Visible = True
                            valori_discreti.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
                        Case "StructuredVariables"
                            valori_discreti.Columns(I).Visible = True
                            valori_discreti.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
                    End Select
                End If
            Next
        Next

        ' _isUsed does not depend on My_ElfColumnsToShow. It is shown first and read-only only
        ' when ELFCheck_Table exists.
        If ActiveDevice.CurrentDevice.ELFCheck_Table Is Nothing Then
            valori_discreti.Columns("_isUsed").Visible = False
        Else
            valori_discreti.Columns("_isUsed").DisplayIndex = 0

            valori_discreti.Columns("_isUsed").ReadOnly = True
            valori_discreti.Columns("_isUsed").AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            valori_discreti.Columns("_isUsed").Visible = True
        End If

        ' Module and Function follow the static flag as well, overriding whatever the column loop
        ' decided.
        valori_discreti.Columns("Static").Visible = My_ShowStaticVariables
        valori_discreti.Columns("Module").Visible = My_ShowStaticVariables
        valori_discreti.Columns("Function").Visible = My_ShowStaticVariables
        valori_discreti.Columns("StructuredVariables").Visible = My_ShowStructuredVariablesAsArrays

        valori_discreti.MultiSelect = My_MultiSelectFlag

        TimerNext = My.Computer.Clock.TickCount
    End Sub

    Private Sub sv_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles staticVariables.CheckedChanged
        If Not EventsAreAllowed Then Exit Sub


        My_ShowStaticVariables = CType(staticVariables.CheckState, Boolean)
        valori_discreti.Visible = False
        valori_discreti.DataSource = Nothing
        valori_discreti.Rows.Clear()
        myBindingSource.DataSource = Nothing
        myBindingSource = Nothing
        NomiUsatiGia = False
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        valori_discreti.Visible = True


    End Sub

    Private Sub ricercato_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ricercato.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000
        Select Case KeyCode
            Case Windows.Forms.Keys.Enter
                ' On Enter, the search runs from the row after the current one and wraps around to
                ' the top. It stops at the first Name cell that matches.
                Dim searchedElementIndex As Integer = -1
                Dim searchedVar As String
                Dim selectedrow As Integer
                Dim I As Integer

                If (valori_discreti.CurrentCell IsNot Nothing) Then
                    selectedrow = valori_discreti.CurrentCell.RowIndex
                Else
                    ' Without a current cell, the search starts at row 1, and the wrap pass still
                    ' covers row 0.
                    selectedrow = 0
                End If

                ' The Name cells are compared with VB's Like operator after the same upper-casing,
                ' so matching ignores letter case.
                searchedVar = CalibrationImporter.EscapeLikePattern(UCase(Trim(ricercato.Text)))


                For I = selectedrow + 1 To valori_discreti.Rows.Count - 1
                    If UCase(CStr(valori_discreti.Rows(I).Cells.Item("Name").Value)) Like searchedVar Then
                        searchedElementIndex = I
                        Exit For
                    End If
                Next
                If I >= valori_discreti.Rows.Count Then
                    For I = 0 To selectedrow
                        If valori_discreti.Rows.Count > 0 Then

                            If UCase(CStr(valori_discreti.Rows(I).Cells.Item("Name").Value)) Like searchedVar Then
                                searchedElementIndex = I
                                Exit For
                            End If

                        End If
                    Next
                End If

                If searchedElementIndex >= 0 Then
                    'ensure that selected element if visible
                    If valori_discreti.Rows.Count > 0 Then
                        ' Setting CurrentCell selects the found row and scrolls it into view.
                        valori_discreti.CurrentCell = valori_discreti.Rows(searchedElementIndex).Cells(valori_discreti.FirstDisplayedScrollingColumnIndex)

                    End If
                End If
        End Select
    End Sub

    Private Sub SSV_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles StructuredVariablesAsArrays.CheckedChanged
        If Not EventsAreAllowed Then Exit Sub


        ' Changing this flag changes both the row filter and the StructuredVariables column
        ' visibility, so the list is reloaded.
        My_ShowStructuredVariablesAsArrays = CType(StructuredVariablesAsArrays.CheckState, Boolean)
        valori_discreti.Visible = False
        valori_discreti.DataSource = Nothing
        valori_discreti.Rows.Clear()
        myBindingSource.DataSource = Nothing
        myBindingSource = Nothing
        NomiUsatiGia = False
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        valori_discreti.Visible = True

    End Sub

    Private Sub Form_Timer(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MainTimer.Tick

        ' On each tick, a shared close-request flag is checked, and the form closes once it is
        ' set.
        If WindowMessaging.WindowMessageStateModule._closeRequested Then
            Close()
        End If

    End Sub

    Private Sub Form_QueryUnload(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason


        ' Cancel is written back unchanged, so closing is never cancelled here.
        eventArgs.Cancel = Cancel

    End Sub

    Private Sub UserForm_Terminate(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.FormClosed

        ' Pairs with the AddHandler in Load. The timer is then stopped and the binding source
        ' disposed before the form itself.
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf SystemEvents_PowerModeChanged
        Me.MainTimer.Stop()
        myBindingSource.Dispose()
        MyBase.Dispose()
    End Sub


End Class
End Namespace
