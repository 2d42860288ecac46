' A WinForms user control edits the rows of the "TabDownloadAddresses" table in the active
' device's dataset, one row at a time, through MemoryDownloadNavigator.
' LeggiValoriRecordMemoryDownload copies the row at the binding position into the checkbox, combo
' and text boxes and stores that row's table index in mMemoryDownloadIndex. Each edit handler
' writes back to that same index through CalibrationImporter helpers. Text boxes are checked on
' TextChanged (a red background marks an invalid value) and committed on Enter and on losing
' focus. The add and delete buttons change the table, renumber ids, mark the device as changed,
' reread the current record and update the data group box and delete button; most handlers exit at
' once unless the device database file is open and checked.
Imports GallaNor.CommonModuleAC

Imports IxneLor.FormAndControlModule

Imports Generico.SharedVars

Imports GallaNor.MathModule

Imports LandaVik.StringModule

Imports DeviceCalibration

Imports DeviceContext

Imports DeviceEditorControlRegistry

Namespace IxdeLio
Public Class MemoryDownloadControl

    ''' <summary>
    ''' Created in the constructor and shared by the address box's hover handlers; its text for that
    ''' box is replaced each time a record is read.
    ''' </summary>
    Dim toolTip1 As ToolTip

    ''' <summary>
    ''' Set only by LeggiValoriRecordMemoryDownload to the index in TabDownloadAddresses.Rows of
    ''' the row at the binding position; rows deleted since the last save stay in Rows, so the two
    ''' indexes can differ.
    ''' </summary>
    Dim mMemoryDownloadIndex As Integer

    ''' <summary>
    ''' Returns early, with the controls untouched, when the editor is not flagged as bound or the
    ''' navigator has no BindingSource yet.
    ''' </summary>
    Public Sub LeggiValoriRecordMemoryDownload()

        'A volte leggi non trova la corrispondenza in tabella
        If Not ControlRegistry.EditorFlagMemoryDownloadBound Then Exit Sub

        If MemoryDownloadNavigator.BindingSource Is Nothing Then Exit Sub

        ' Sets the filling flag to True while the controls are loaded and keeps the value the call
        ' returned, so that it can be put back afterwards; the restore follows the Try block, so
        ' it runs even when a load error is caught.
        Dim initState As Boolean = CalibrationImporter.ExchangeFillingControlsFlag(True)

        Try

            ' Position is -1 when the bound list is empty; then no control is refilled and each
            ' keeps the previous record's values.
            mMemoryDownloadIndex = MemoryDownloadNavigator.BindingSource.Position

            If mMemoryDownloadIndex >= 0 Then

                ' The index must be set before any control is filled, because filling raises the
                ' change handlers, which read and write Rows(mMemoryDownloadIndex); for example,
                ' with table rows 0 to 3 and row 1 deleted, list position 1 maps to Rows index 2.
                mMemoryDownloadIndex = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.IndexOf(DirectCast(MemoryDownloadNavigator.BindingSource.List(mMemoryDownloadIndex), DataRowView).Row)

                With DirectCast(MemoryDownloadNavigator.BindingSource.List(MemoryDownloadNavigator.BindingSource.Position), DataRowView).Row

                    ' A DBNull in any of these columns makes its conversion throw; the Catch below
                    ' swallows it, and the controls after that column keep the old record's
                    ' values.
                    Check_Comparison.Checked = CBool(.Item("Comparison"))

                    ' Stored values 0, 1 and 2 select the same combo index and 4 selects index 3;
                    ' 3 or any other value falls back to index 0. The reverse direction in
                    ' Combo_ASCII_SelectedIndexChanged writes the selected item's own value, not
                    ' its index.
                    Select Case Convert.ToInt32(.Item("ASCII"))
                        Case 0 To 2
                            Combo_ASCII.SelectedIndex = CInt(.Item("ASCII"))
                        Case 4
                            Combo_ASCII.SelectedIndex = 3
                        Case Else
                            Combo_ASCII.SelectedIndex = 0
                    End Select

                    Value_XA_StartAddress.Text = CStr(.Item("XA_StartAddress"))
                    ' Replaces the OLNYDECIMAL tooltip set in the constructor with the ADDRESS and
                    ' XA_TOOLTIP texts, separated by a blank line.
                    toolTip1.SetToolTip(Value_XA_StartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "ADDRESS", Nothing) & vbNewLine & vbNewLine & Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "XA_TOOLTIP", Nothing))

                    Value_Description.Text = CStr(.Item("Description"))
                    Value_Type.Text = CStr(.Item("Type"))
                    Value_Size.Text = CStr(.Item("Size"))
                    Value_MaxDownloadBuffer.Text = CStr(.Item("MaxDownloadBuffer"))

                End With

            End If


        Catch ex As Exception
            ' Any failure while filling is only logged, and the method carries on to restore the
            ' flag.
            SuperDebugPrint("catch")
        End Try

        CalibrationImporter.ExchangeFillingControlsFlag(initState)

    End Sub
    ''' <summary>
    ''' Loads the language texts under the "frmDeviceEditor" key and builds the tooltip; the address
    ''' box's handlers are attached here with AddHandler, while the other controls use Handles
    ''' clauses.
    ''' </summary>
    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()


        AddHandler Value_XA_StartAddress.TextChanged, AddressOf Value_XA_StartAddress_TextChanged
        AddHandler Value_XA_StartAddress.LostFocus, AddressOf Value_XA_StartAddress_LostFocus
        AddHandler Value_XA_StartAddress.DoubleClick, AddressOf Value_XA_StartAddress_DoubleClick
        AddHandler Value_XA_StartAddress.KeyDown, AddressOf Value_XA_StartAddress_KeyDown


        ' Aggiungere il codice di inizializzazione dopo la chiamata a InitializeComponent
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)

        ' InitialDelay and ReshowDelay of 0 make the tip appear at once, and ShowAlways shows it
        ' even when the form is not active.
        toolTip1 = New ToolTip() With {
            .AutoPopDelay = (5000),
            .InitialDelay = (0),
            .ReshowDelay = (0),
            .ShowAlways = True
        }

        AddHandler Value_XA_StartAddress.MouseEnter, AddressOf AlarmAddressTextBox_MouseEnter
        AddHandler Value_XA_StartAddress.MouseLeave, AddressOf AlarmAddressTextBox_MouseLeave

        toolTip1.SetToolTip(Value_XA_StartAddress, Gestione_ToolTip(SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, "OLNYDECIMAL", Nothing))

    End Sub

    ''' <summary>
    ''' Shows whatever text the tooltip currently holds for the box, for 30000 ms instead of the
    ''' 5000 ms AutoPopDelay; MouseLeave hides it again.
    ''' </summary>
    Private Sub AlarmAddressTextBox_MouseEnter(sender As Object, e As EventArgs)
        Dim txtBox As TextBox = DirectCast(sender, TextBox)
        Dim txt As String = toolTip1.GetToolTip(txtBox)
        toolTip1.Show(txt, txtBox, 30000)
    End Sub

    Private Sub AlarmAddressTextBox_MouseLeave(sender As Object, e As EventArgs)
        Dim txtBox As TextBox = DirectCast(sender, TextBox)
        toolTip1.Hide(txtBox)
    End Sub

    Private Sub Value_XA_StartAddress_TextChanged(sender As Object, e As EventArgs)
        VerificaCorrettezzaIndirizzo(sender)

    End Sub

    ''' <summary>
    ''' Public, and takes sender as Object, but sender must be a TextBox or the cast throws. An
    ''' address rejected by IndirizzoLegale turns the box red and nothing is written; an accepted
    ''' one turns it white and is applied to row mMemoryDownloadIndex.
    ''' </summary>
    Public Sub VerificaCorrettezzaIndirizzo(sender As Object)

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        Dim indirizzo As String = DirectCast(sender, TextBox).Text

        If ActiveDevice.CurrentDevice.IndirizzoLegale(indirizzo, False, True, False, False, False, "") = False Then
            DirectCast(sender, TextBox).BackColor = Color.Red
        Else
            DirectCast(sender, TextBox).BackColor = Color.White
            CalibrationImporter.ApplyTableRowToTextBoxWithFlag(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")
        End If
    End Sub

    ''' <summary>
    ''' Passes each key event, with the same row index and table, to ApplyTableRowOnEnterKey; the
    ''' Size, MaxDownloadBuffer, Description and Type boxes use the same pattern.
    ''' </summary>
    Private Sub Value_XA_StartAddress_KeyDown(ByVal sender As Object, e As KeyEventArgs)

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowOnEnterKey(DirectCast(sender, TextBox), e, mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub

    ''' <summary>
    ''' Acts only for ElfOriented devices. The picker gets the current text, and the box is changed
    ''' only when the picker returns a different string; the assignment raises TextChanged, which
    ''' validates it and writes it back. Focus then returns to the box.
    ''' </summary>
    Private Sub Value_XA_StartAddress_DoubleClick(sender As Object, e As EventArgs)

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        If ActiveDevice.CurrentDevice.ElfOriented = True Then
            Dim ss As String = DirectCast(sender, TextBox).Text
            Dim ssold As String = ss
            ss = CalibrationImporter.SelectUsedSymbol(Me, ssold, True, True)
            If ss <> ssold Then DirectCast(sender, TextBox).Text = ss
            DirectCast(sender, TextBox).Select()
        End If

    End Sub

    ''' <summary>
    ''' Commits on focus loss through ApplyTableRowToTextBox, the variant without the flag that the
    ''' TextChanged handlers use.
    ''' </summary>
    Private Sub Value_XA_StartAddress_LostFocus(sender As Object, e As EventArgs)

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowToTextBox(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub

    ''' <summary>
    ''' The position box shows a 1-based number, so "3" moves the BindingSource to position 2. Text
    ''' that CInt cannot convert is caught and logged, and the record is still reread at the
    ''' unchanged position.
    ''' </summary>
    Private Sub MemoryDownloadNavigatorPositionItem_TextChanged(sender As Object, e As EventArgs) Handles MemoryDownloadNavigatorPositionItem.TextChanged

        If ControlRegistry.EditorFlagMemoryDownloadBound = True Then
            Try
                If MemoryDownloadNavigator.BindingSource IsNot Nothing Then MemoryDownloadNavigator.BindingSource.Position = CInt(MemoryDownloadNavigatorPositionItem.Text) - 1
            Catch ex As Exception
                SuperDebugPrint("catch")
            End Try

            LeggiValoriRecordMemoryDownload()
        End If


    End Sub

    Private Sub MemoryDownloadNavigatorPositionItem_Click(sender As Object, e As EventArgs) Handles MemoryDownloadNavigatorPositionItem.Click

    End Sub

    Private Sub ValueSizeTextBox_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles Value_Size.KeyDown

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowOnEnterKey(DirectCast(sender, TextBox), e, mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub


    Private Sub Value_Size_LostFocus(sender As Object, e As EventArgs) Handles Value_Size.LostFocus

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowToTextBox(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub

    ''' <summary>
    ''' Accepts only a value that is an integer and greater than zero after
    ''' ValTollerante_BinEsaDecSeparatori, so "0" or a negative value turns the box red and nothing
    ''' is written. Or does not short-circuit, so the text is parsed twice on every change.
    ''' </summary>
    Private Sub ValueSizeTextBox_TextChanged(sender As Object, e As EventArgs) Handles Value_Size.TextChanged
        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        If Not IsInt(CStr(ValTollerante_BinEsaDecSeparatori(Value_Size.Text, False))) Or ValTollerante_BinEsaDecSeparatori(Value_Size.Text, False) <= 0 Then
            Value_Size.BackColor = Color.Red
        Else
            Value_Size.BackColor = Color.White
            CalibrationImporter.ApplyTableRowToTextBoxWithFlag(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")
        End If

    End Sub
    Private Sub Value_MaxDownloadBuffer_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles Value_MaxDownloadBuffer.KeyDown

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowOnEnterKey(DirectCast(sender, TextBox), e, mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub


    Private Sub Value_MaxDownloadBuffer_LostFocus(sender As Object, e As EventArgs) Handles Value_MaxDownloadBuffer.LostFocus

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowToTextBox(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub

    ''' <summary>
    ''' Same rule as Value_Size: a positive integer turns the box white and is written, and anything
    ''' else turns it red.
    ''' </summary>
    Private Sub Value_MaxDownloadBuffer_TextChanged(sender As Object, e As EventArgs) Handles Value_MaxDownloadBuffer.TextChanged

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        If Not IsInt(CStr(ValTollerante_BinEsaDecSeparatori(Value_MaxDownloadBuffer.Text, False))) Or ValTollerante_BinEsaDecSeparatori(Value_MaxDownloadBuffer.Text, False) <= 0 Then
            Value_MaxDownloadBuffer.BackColor = Color.Red
        Else
            Value_MaxDownloadBuffer.BackColor = Color.White
            CalibrationImporter.ApplyTableRowToTextBoxWithFlag(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")
        End If

    End Sub


    Private Sub Value_Description_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles Value_Description.KeyDown

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowOnEnterKey(DirectCast(sender, TextBox), e, mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub


    Private Sub Value_Description_LostFocus(sender As Object, e As EventArgs) Handles Value_Description.LostFocus

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowToTextBox(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")
    End Sub


    ''' <summary>
    ''' The description has no check: any text, including an empty one, is written to the row.
    ''' </summary>
    Private Sub Value_Description_TextChanged(sender As Object, e As EventArgs) Handles Value_Description.TextChanged

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        Value_Description.BackColor = Color.White
        CalibrationImporter.ApplyTableRowToTextBoxWithFlag(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub


    Private Sub Value_Type_KeyDown(ByVal sender As Object, e As KeyEventArgs) Handles Value_Type.KeyDown

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowOnEnterKey(DirectCast(sender, TextBox), e, mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub


    Private Sub Value_Type_LostFocus(sender As Object, e As EventArgs) Handles Value_Type.LostFocus

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        CalibrationImporter.ApplyTableRowToTextBox(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")

    End Sub


    ''' <summary>
    ''' Like the description, any text is accepted and written.
    ''' </summary>
    Private Sub Value_Type_TextChanged(sender As Object, e As EventArgs) Handles Value_Type.TextChanged

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        Value_Type.BackColor = Color.White
        CalibrationImporter.ApplyTableRowToTextBoxWithFlag(DirectCast(sender, TextBox), mMemoryDownloadIndex, "TabDownloadAddresses")
    End Sub


    ''' <summary>
    ''' Math.Abs lets a stored -1 compare like 1. The row is written only when the values differ, so
    ''' setting Checked while a record is loaded leaves the row and the change flag alone.
    ''' </summary>
    Private Sub Check_Comparison_CheckedChanged(sender As Object, e As EventArgs) Handles Check_Comparison.CheckedChanged

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        If Math.Abs(CType(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(mMemoryDownloadIndex)("Comparison"), Integer)) <> BoolToInt01(Check_Comparison.Checked) Then
            ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(mMemoryDownloadIndex)("Comparison") = BoolToInt01(Check_Comparison.Checked)

            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

    ''' <summary>
    ''' SelectedIndex is -1 when nothing is selected, and that case is ignored. Otherwise the item
    ''' is read as an Int16, and the row and change flag are updated only when the stored value
    ''' differs.
    ''' </summary>
    Private Sub Combo_ASCII_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Combo_ASCII.SelectedIndexChanged

        If ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked = False Then Exit Sub

        If Combo_ASCII.SelectedIndex >= 0 Then

            Dim theAsciiNumber As Integer = CType(Combo_ASCII.Items.Item(Combo_ASCII.SelectedIndex), Int16)

            If Not CInt(ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(mMemoryDownloadIndex)("ASCII")) = theAsciiNumber Then
                ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows(mMemoryDownloadIndex)("ASCII") = theAsciiNumber

                CalibrationImporter.UpdateChangeFlagAndRefresh()

            End If


        End If


    End Sub

    ''' <summary>
    ''' The new row is appended to the table, so after renumbering, the position is moved to the
    ''' last row before the record is reread. Without this, the controls would keep showing the
    ''' previous record.
    ''' </summary>
    Private Sub ButtonAdd_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItem.Click

        Dim newRow As DataRow = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").NewRow()
        ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.Add(newRow)

        ' Numerazione automatica degli indici 
        CalibrationImporter.RenumberDownloadAddressIds()

        ' il prossimo codice evita il problema che nella tabella i nuovi record NON SONO ancora inseriti nel binding source "editabile"
        Me.MemoryDownloadNavigator.BindingSource.Position = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() - 1

        ' Marks the device as changed before UpdateChangeFlagAndRefresh runs.
        ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        CalibrationImporter.UpdateChangeFlagAndRefresh()
        LeggiValoriRecordMemoryDownload()

        ' Rows.Count also counts rows still marked Deleted, so the group box stays visible as long
        ' as the table holds any row object.
        dataGroupBox.Visible = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() > 0

        'Verifico la visibilità o no dei bottoni
        VerificaVisibilityButtonsMemoryControl()
    End Sub

    ''' <summary>
    ''' Does nothing on an empty list. Delete marks a saved row as Deleted, so it stays in Rows but
    ''' leaves the bound list, while a row added since the last save is removed outright; ids are
    ''' then renumbered and the new current record is reread.
    ''' </summary>
    Private Sub ButtonDelete_Click(sender As Object, e As EventArgs) Handles BindingNavigatorDeleteItem.Click

        If MemoryDownloadNavigator.BindingSource.List.Count > 0 Then

            Dim myRow As DataRow = CType(MemoryDownloadNavigator.BindingSource.Current, DataRowView).Row

            myRow.Delete()


            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            CalibrationImporter.UpdateChangeFlagAndRefresh()
            CalibrationImporter.RenumberDownloadAddressIds()

            ' Sets the change flag and refreshes a second time, after the renumbering.
            ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

            CalibrationImporter.UpdateChangeFlagAndRefresh()

            LeggiValoriRecordMemoryDownload()

            dataGroupBox.Visible = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() > 0

            'Verifico la visibilità o no dei bottoni
            VerificaVisibilityButtonsMemoryControl()

        End If
    End Sub

    ''' <summary>
    ''' Runs on both showing and hiding; the button check inside does nothing while the control is
    ''' hidden.
    ''' </summary>
    Private Sub MemoryDownloadControl_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        dataGroupBox.Visible = ActiveDevice.CurrentDevice.DeviceDataSet.Tables("TabDownloadAddresses").Rows.Count() > 0

        'Verifico la visibilità o no dei bottoni
        VerificaVisibilityButtonsMemoryControl()

    End Sub


    ''' <summary>
    ''' Enables Delete only when the bound list has at least one item; the Add button's state is
    ''' never changed here. Errors from the BindingSource are logged rather than raised.
    ''' </summary>
    Public Sub VerificaVisibilityButtonsMemoryControl()
        'verifico la visibilità dei bottoni di inserimento cancellazione
        If Me.Visible = True Then

            If MemoryDownloadNavigator.BindingSource IsNot Nothing Then

                Try
                    ' voglio che se i channels sono almeno 1 si può cancellare
                    BindingNavigatorDeleteItem.Enabled = MemoryDownloadNavigator.BindingSource.Count() > 0

                Catch ex As Exception
                    SuperDebugPrintError(ex.Message)
                End Try

            End If

        End If
    End Sub


End Class
End Namespace
