' Lets the user switch optional feature tables and columns on or off in the current device's
' DeviceDataSet, and shows one on/off image per feature. Load hides the unused layout rows,
' shrinks the form to fit, and then calls VerificaAttivazioneFunzioniSpeciali. That method reads
' the dataset again and sets every indicator, and each click handler calls it or sets its own
' image after changing the data. Adding a datalogger or oscilloscope table works by picking an XML
' template in a modal list, which AggiungiTabellaDaXML then loads. Changes are flagged on
' CurrentDevice. A timer polls for an outside close request, and a power-resume handler is
' attached on Load and detached on closing.
Imports System.IO
Imports System.Xml.XPath
Imports System.Xml
Imports AlreTec
Imports ECTDbClassLibrary
Imports GallaNor
Imports LandaVik
Imports IxneLor
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports IxdeLio.Generico
Imports DeviceCalibration
Imports DeviceContext.ActiveDevice

Namespace IxdeLio
''' <summary>
''' Reads and edits CurrentDevice.DeviceDataSet directly, so any change made here shows at once to
''' the rest of the program through the shared device object.
''' </summary>
Public Class FrmSpecialFunctions

    Private Sub FrmSpecialFunctions_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Key code 27 is Escape; any other key is ignored.
        Dim KeyPressed As Integer = CInt(e.KeyCode)
        Dim Modifiers As Integer = (e.KeyData \ &H10000)

        If KeyPressed = 27 Then
            ' Clears the shared dialog-active flag before closing, so the rest of the application
            ' no longer treats a dialog as open.
            CalibrationImporter.CurrentMode.extern_DialogIsActive = False
            Me.Close()
        End If
    End Sub

    Private Sub FrmSpecialFunctions_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' The form stays disabled while it is translated, its rows are hidden and its indicators
        ' are set, so no click can reach a half-initialised form.
        Me.Enabled = False

        Generico.Traduzione_Form_e_Settaggio_Properties_Generali_Form(Me, Me.Name)

        CalibrationImporter.ApplyTabOrderScheme(Me)

        VerificaAttivazioneFunzioniSpeciali()
        Me.Enabled = True

        ' The timer drives MainTimer_Tick, which closes the form when an outside close has been
        ' requested.
        MainTimer.Enabled = True
        ' The handler is attached to a static system event, so FrmSpecialFunctions_FormClosing
        ' must remove it again. Otherwise the form stays referenced and OnPowerChange keeps firing
        ' after the form is gone.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf OnPowerChange

    End Sub

    Private Sub OnPowerChange(sender As Object, e As Microsoft.Win32.PowerModeChangedEventArgs)
        ' After a resume from sleep, stopping and starting the timer again restarts its interval
        ' from zero, so polling picks up again on a fresh cycle.
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            MainTimer.Stop()
            MainTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Hides every control whose TableLayoutPanel cell is in the given row, then sets the row's
    ''' style height to 0 so the row takes no space. The form height in
    ''' VerificaAttivazioneFunzioniSpeciali depends on that 0.
    ''' </summary>
    Sub RendiInvisibiliControlliInRigaX(riga As Integer)
        For Each c As Control In Controls
            If mainLayout.GetCellPosition(c).Row = riga Then
                c.Visible = False
            End If
        Next
        mainLayout.RowStyles(riga).Height = 0
    End Sub

    Sub VerificaAttivazioneFunzioniSpeciali()
        'Nascondiol le funzioni speciali non implementate ancora o obsolete per MILDev
        RendiInvisibiliControlliInRigaX(1)
        ' Because this method also runs after every add or remove, the hiding is repeated each
        ' time. Doing it again is harmless, since the rows just stay at height 0.
        RendiInvisibiliControlliInRigaX(2)
        RendiInvisibiliControlliInRigaX(3)
        RendiInvisibiliControlliInRigaX(4)
        RendiInvisibiliControlliInRigaX(5)
        RendiInvisibiliControlliInRigaX(9)

        ' Sums the row heights and adds 70 for the form's frame and margins. For example, visible
        ' rows of 40, 40 and 40 plus six hidden rows at 0 give a height of 120 + 70 = 190.
        Dim myHeight As Integer = 0
        For i = 0 To mainLayout.RowStyles.Count - 1
            myHeight += mainLayout.RowStyles(i).Height
        Next
        Me.Height = myHeight + 70

        'Datalogger
        If CurrentDevice.DeviceDataSet.Tables.Contains("TabDatalogger") Then
            ' Most features count as active just because their table exists. The table's contents
            ' are not checked.
            DataloggerPictureBox.Image = My.Resources.qon
        Else
            DataloggerPictureBox.Image = My.Resources.qoff
        End If

        'Oscilloscope
        If CurrentDevice.DeviceDataSet.Tables.Contains("TabOscilloscope") Then
            OscilloscopePictureBox.Image = My.Resources.qon
        Else
            OscilloscopePictureBox.Image = My.Resources.qoff
        End If

        'Array Grouping
        If VerificaAttivazioneArrayGrouping() Then
            ArrayGroupPictureBox.Image = My.Resources.qon
        Else
            ArrayGroupPictureBox.Image = My.Resources.qoff
        End If

        'TabDiagOUT
        If CurrentDevice.DeviceDataSet.Tables.Contains("TabDiagOUT") Then
            DisgnosiUscitePictureBox.Image = My.Resources.qon
        Else
            DisgnosiUscitePictureBox.Image = My.Resources.qoff
        End If

        'TabEngineOnOff
        If CurrentDevice.DeviceDataSet.Tables.Contains("TabEngineOnOff") Then
            EngineOnOffPictureBox.Image = My.Resources.qon
        Else
            EngineOnOffPictureBox.Image = My.Resources.qoff
        End If

        'Reset
        If CurrentDevice.DeviceDataSet.Tables.Contains("Reset") Then
            ResetPictureBox.Image = My.Resources.qon
        Else
            ResetPictureBox.Image = My.Resources.qoff
        End If

        'Automatic Descriptor Selector
        AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qoff
        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qon
            End If
        End If


        'MultiDevice
        If CurrentDevice.DeviceDataSet.Tables.Contains("CAN_Id_List") Then
            MultiDevicePictureBox.Image = My.Resources.qon
        Else
            MultiDevicePictureBox.Image = My.Resources.qoff
        End If

    End Sub

    'Verifica se ha nelle ELFData i campi per la gestione dell'ArrayGrouping
    Function VerificaAttivazioneArrayGrouping() As Boolean
        ' Returns True only when ELFData exists, has an ArrayGroupingFlag column, has exactly one
        ' row, and that row's flag converts to True. With zero rows or two rows, the result stays
        ' False.
        VerificaAttivazioneArrayGrouping = False

        If CurrentDevice.DeviceDataSet.Tables.Contains("ELFData") Then
            If CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") Then
                If CurrentDevice.DeviceDataSet.Tables("ELFData").Rows.Count = 1 Then
                    VerificaAttivazioneArrayGrouping = CBool(CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ArrayGroupingFlag"))
                End If
            End If
        End If

    End Function

    Private Sub PictureBoxDatalogger_Click(sender As Object, e As EventArgs) Handles DataloggerPictureBox.Click
        ' Clicking works as a toggle. An existing table is removed after a Yes/No confirmation
        ' (message 68, filled with the label text). A missing table is added from a template the
        ' user chooses.
        If CurrentDevice.DeviceDataSet.Tables.Contains("TabDatalogger") Then
            Dim mymsgboxresult As MsgBoxResult

            mymsgboxresult = CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 68, {LabelDatalogger.Text})

            If mymsgboxresult = vbYes Then
                CurrentDevice.DeviceDataSet.Tables.Remove("TabDatalogger")
                ' Removal sets the change flag, marks the content as changed, and appends a line
                ' to the change log string, then rebuilds the device tree so the removed table
                ' disappears from it.
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                CurrentDevice.ModificaInizialeContenuto = True
                CurrentDevice.ModificaInizialeContenuto_string = CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "TabDatalogger was removed"
                CalibrationImporter.FrmMain_DeviceTreeView_RefreshTree()
                VerificaAttivazioneFunzioniSpeciali()
            End If

        Else
            'Scelta del Template e Aggiunta nel DeviceDataSet
            Dim CalTables As New List(Of String)

            ' Only files directly in the installation's templates folder whose names end in
            ' dataloggertemplate.XML are offered. Subfolders are not searched.
            RicercaFilesConFiltro(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\" & "templates", "*dataloggertemplate.XML", CalTables)

            Dim mylist As New FrmListaStringhePlain

            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, mylist, "frmListaStringhePlain", True)

            mylist.Text = "Template"
            mylist.My_CancelVisibility = False
            mylist.My_MultiSelectFlag = False
            mylist.My_RecordsCount = 0
            mylist.My_Record = Nothing

            mylist.My_List = New DataTable
            mylist.My_Rowfilter = ""
            mylist.My_List.Columns.Clear()
            mylist.My_List.Columns.Add(AggiungiCampo("Template", 10, Nothing))
            Dim dr As DataRow
            For i As Integer = 0 To CalTables.Count - 1
                dr = mylist.My_List.NewRow
                dr.Item("Template") = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(CalTables(i))
                mylist.My_List.Rows.Add(dr)
            Next

            mylist.My_ColumnNameToSort = "Template"
            ' Sizes the column-selection array to one row of two entries and fills only position
            ' (0, 1) with the column to show.
            ReDim mylist.My_ColumnNamesToShowInTheVariableList(0, 1)
            mylist.My_ColumnNamesToShowInTheVariableList(0, 1) = "Template"
            mylist.CaricaValori()

            ' The shared dialog flag is saved, forced on for the modal list, and put back
            ' afterwards, so whatever state the caller had is kept.
            Dim olddialogVariableStatus = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            mylist.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = olddialogVariableStatus

            If mylist.My_Record IsNot Nothing Then

                Dim template As String = LandaVik.Folders.GET_Directory_Installation_ECT("") & "\" & "templates" &
                                        "\" & mylist.My_Record(0).Item("Template") & ".XML"

                AggiungiTabellaDaXML("TabDatalogger", template)

                CalibrationImporter.FrmMain_DeviceTreeView_RefreshTree()
                VerificaAttivazioneFunzioniSpeciali()
            End If

            ' The list form is disposed whether or not a template was chosen. The chosen row has
            ' already been read by this point.
            mylist.Dispose()
        End If
    End Sub

    Private Sub LabelDatalogger_Click(sender As Object, e As EventArgs) Handles LabelDatalogger.Click

    End Sub

    ''' <summary>
    ''' Appends matches to the given list and does not clear it first, so callers pass in an empty
    ''' list.
    ''' </summary>
    Private Sub RicercaFilesConFiltro(ByVal startDir As String, ByVal tipoFileFilter As String, ByRef elencoSalvato As List(Of String))

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(startDir, FileIO.SearchOption.SearchTopLevelOnly, tipoFileFilter)
            elencoSalvato.Add(foundFile.ToString)
        Next

    End Sub

    ''' <summary>
    ''' Loads nomeXML into a temporary DataSet and adds a copy of its nometabella table to the
    ''' device dataset. If the XML lacks that table, message 69 is shown and nothing changes.
    ''' </summary>
    Public Sub AggiungiTabellaDaXML(ByVal nometabella As String, ByVal nomeXML As String)

        Try

            '*******************************
            'Add DataTable nometabella a OldDeviceDataSet se assente
            '*******************************
            'Apro xml per carica tabella mancante in  OldDeviceDataSet
            Dim oldListaDataset As New DataSet
            oldListaDataset.ReadXml(nomeXML)
            If oldListaDataset.Tables.Contains(nometabella) = False Then
                CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 69, {nometabella})
                Exit Sub
            End If
            '*******************************
            'Add Tabella nometabella
            '*******************************
            'aggiungo tabella nometabella al mio DeviceDataSet mancante in DeviceDataSet
            Dim olddatatabella As New DataTable
            ' A copy is needed because a DataTable can belong to only one DataSet, and the
            ' original is still owned by oldListaDataset.
            olddatatabella = oldListaDataset.Tables(nometabella).Copy
            ' If the device dataset already has a table with this name, Add throws. The Catch
            ' below then logs the error, and the change flags are left untouched.
            CurrentDevice.DeviceDataSet.Tables.Add(olddatatabella)
            'aggiorno valori nometabella da OldDeviceDataSet
            LandaVik.DataSetUtilitiesModule.CopyTables(oldListaDataset.Tables(nometabella), CurrentDevice.DeviceDataSet.Tables(nometabella), "")
            'Aggiornato contenuto del file
            CurrentDevice.LogicallyDeclaredChangeFlag = True
            ' These flags are set only after the table has been added, so a failed load never
            ' marks the device as changed.
            CurrentDevice.ModificaInizialeContenuto = True
            CurrentDevice.ModificaInizialeContenuto_string = CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & nometabella & " was added"

        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the ArrayGroupingFlag in the first ELFData row and creates the column first if it
    ''' does not exist. When ELFData is absent, switching on does nothing.
    ''' </summary>
    Private Sub ArrayGroupPictureBox_Click(sender As Object, e As EventArgs) Handles ArrayGroupPictureBox.Click

        '*************************************************
        'Controlli se attivazione o disattivazione Array Grouping
        '*************************************************

        If VerificaAttivazioneArrayGrouping() = False Then
            'Verifico se tabelle e campi array grouping presenti non presenti inserisco
            If CurrentDevice.DeviceDataSet.Tables.Contains("ELFData") Then
                If CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Contains("ArrayGroupingFlag") = False Then
                    CurrentDevice.DeviceDataSet.Tables("ELFData").Columns.Add(AggiungiCampo("ArrayGroupingFlag", 1, Nothing))
                End If
                CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ArrayGroupingFlag") = True
                CurrentDevice.LogicallyDeclaredChangeFlag = True
            End If
        Else
            CurrentDevice.DeviceDataSet.Tables("ELFData").Rows(0).Item("ArrayGroupingFlag") = False
            CurrentDevice.LogicallyDeclaredChangeFlag = True
        End If

        ' The image is set by checking the dataset again rather than trusting the toggle. For
        ' example, if ELFData has two rows, setting row 0 still leaves the check False, so the
        ' image stays off.
        If VerificaAttivazioneArrayGrouping() Then
            ArrayGroupPictureBox.Image = My.Resources.qon
        Else
            ArrayGroupPictureBox.Image = My.Resources.qoff
        End If

    End Sub

    Private Sub ResetPictureBox_Click(sender As Object, e As EventArgs) Handles ResetPictureBox.Click

    End Sub

    Private Sub ResetDiagnosticaPictureBox_Click(sender As Object, e As EventArgs) Handles ResetDiagnosticaPictureBox.Click

    End Sub

    Private Sub AutomaticDescriptorSelectorPictureBox_Click(sender As Object, e As EventArgs) Handles AutomaticDescriptorSelectorPictureBox.Click
        ' Toggles the three SelectorVariable columns together, using SelectorVariableOffset alone
        ' to decide. Nothing happens when CalibrationTypes is missing.
        If CurrentDevice.DeviceDataSet.Tables.Contains("CalibrationTypes") Then
            If CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Contains("SelectorVariableOffset") Then
                ' Each removal has its own Try, so one missing column (which makes Columns.Remove
                ' throw) is logged and does not stop the others from being removed.
                Try
                    CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Remove("SelectorVariableOffset")
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
                Try
                    CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Remove("SelectorVariableSize")
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
                Try
                    CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Remove("SelectorVariableValue")
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrintError(ex.Message)
                End Try
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qoff
            Else
                ' The new columns are created with the default values passed here: an empty string
                ' for the offset and 0 for the size and value.
                CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableOffset", 10, ""))
                CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableSize", 4, 0))
                CurrentDevice.DeviceDataSet.Tables("CalibrationTypes").Columns.Add(AggiungiCampo("SelectorVariableValue", 4, 0))
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                AutomaticDescriptorSelectorPictureBox.Image = My.Resources.qon
            End If
        End If
    End Sub

    Private Sub OscilloscopePictureBox_Click(sender As Object, e As EventArgs) Handles OscilloscopePictureBox.Click
        ' Follows the same remove-or-add-from-template flow as the datalogger, except that it
        ' refreshes the oscilloscope tab instead of the device tree.
        If CurrentDevice.DeviceDataSet.Tables.Contains("TabOscilloscope") Then
            Dim mymsgboxresult As MsgBoxResult

            mymsgboxresult = CymeTix.Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 68, {LabelOscilloscope.Text})

            If mymsgboxresult = vbYes Then
                CurrentDevice.DeviceDataSet.Tables.Remove("TabOscilloscope")
                CurrentDevice.LogicallyDeclaredChangeFlag = True
                CurrentDevice.ModificaInizialeContenuto = True
                CurrentDevice.ModificaInizialeContenuto_string = CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "TabOscilloscope was removed"
                CalibrationImporter.RefreshOscilloscopeTab()
                VerificaAttivazioneFunzioniSpeciali()
            End If

        Else
            'Scelta del Template e Aggiunta nel DeviceDataSet
            Dim CalTables As New List(Of String)

            RicercaFilesConFiltro(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\" & "templates", "*oscilloscopetemplate.XML", CalTables)

            Dim mylist As New FrmListaStringhePlain

            Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, mylist, "frmListaStringhePlain", True)

            mylist.Text = "Template"
            mylist.My_CancelVisibility = False
            mylist.My_MultiSelectFlag = False
            mylist.My_RecordsCount = 0
            mylist.My_Record = Nothing

            mylist.My_List = New DataTable
            mylist.My_Rowfilter = ""
            mylist.My_List.Columns.Clear()
            mylist.My_List.Columns.Add(AggiungiCampo("Template", 10, Nothing))
            Dim dr As DataRow
            For i As Integer = 0 To CalTables.Count - 1
                dr = mylist.My_List.NewRow
                dr.Item("Template") = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(CalTables(i))
                mylist.My_List.Rows.Add(dr)
            Next

            mylist.My_ColumnNameToSort = "Template"
            ReDim mylist.My_ColumnNamesToShowInTheVariableList(0, 1)
            mylist.My_ColumnNamesToShowInTheVariableList(0, 1) = "Template"
            mylist.CaricaValori()

            Dim olddialogVariableStatus = SharedVars.extern_DialogIsActive
            SharedVars.extern_DialogIsActive = True
            mylist.ShowDialog(SharedVars.CurrentForm)
            SharedVars.extern_DialogIsActive = olddialogVariableStatus

            If mylist.My_Record IsNot Nothing Then

                Dim template As String = LandaVik.Folders.GET_Directory_Installation_ECT("") & "\" & "templates" &
                                        "\" & mylist.My_Record(0).Item("Template") & ".XML"

                AggiungiTabellaDaXML("TabOscilloscope", template)

                CalibrationImporter.RefreshOscilloscopeTab()
                VerificaAttivazioneFunzioniSpeciali()
            End If

            mylist.Dispose()
        End If

        ' This runs after every click, whether a table was added, removed or the dialog was
        ' cancelled. It re-examines the structure of the Channels fields and reports whether it
        ' changed them.
        Dim mycheckversion As New ECTDbClassLibrary.ReadVersionAndCheckDevice(SharedVars, CurrentDevice)
        Dim mytblcambiata As Boolean = mycheckversion.RiesaminaStrutturaCampiChannels

        ' Only a structure change reported by RiesaminaStrutturaCampiChannels raises the change
        ' flag here and asks CalibrationImporter to update and refresh.
        If mytblcambiata Then
            CurrentDevice.LogicallyDeclaredChangeFlag = True
            CalibrationImporter.DoNothing()
            CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
    End Sub

    Private Sub MultiDevicePictureBox_Click(sender As Object, e As EventArgs) Handles MultiDevicePictureBox.Click
        ' Removes CAN_Id_List at once, with no confirmation step, unlike the datalogger and
        ' oscilloscope handlers.
        If CurrentDevice.DeviceDataSet.Tables.Contains("CAN_Id_List") Then
            CurrentDevice.DeviceDataSet.Tables.Remove("CAN_Id_List")
            CurrentDevice.LogicallyDeclaredChangeFlag = True
            CurrentDevice.ModificaInizialeContenuto = True
            CurrentDevice.ModificaInizialeContenuto_string = CurrentDevice.ModificaInizialeContenuto_string & vbCrLf & "CAN_Id_List was removed"
            MultiDevicePictureBox.Image = My.Resources.qoff
        Else
            ' Builds CAN_Id_List from the columns of the CAN_Id table. Copy brings along both
            ' columns and rows, so the rows are cleared and the two Extended flag columns are
            ' dropped to leave an empty table with the remaining columns.
            Dim can_id_listtable = CurrentDevice.DeviceDataSet.Tables("CAN_Id").Copy()
            ' The table must be renamed before it is added, because a DataSet cannot hold two
            ' tables named CAN_Id.
            can_id_listtable.TableName = "CAN_Id_List"
            If can_id_listtable.Rows.Count > 0 Then
                can_id_listtable.Rows.Clear()
            End If
            ' Each column is checked before removal because Columns.Remove throws when the name is
            ' not present.
            If can_id_listtable.Columns.Contains("App_Extended_CAN_Id_Flag") Then
                can_id_listtable.Columns.Remove("App_Extended_CAN_Id_Flag")
            End If
            If can_id_listtable.Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                can_id_listtable.Columns.Remove("Kernel_Extended_CAN_Id_Flag")
            End If
            CurrentDevice.DeviceDataSet.Tables.Add(can_id_listtable)
            CurrentDevice.LogicallyDeclaredChangeFlag = True
            MultiDevicePictureBox.Image = My.Resources.qon

        End If
    End Sub

    Private Sub MainTimer_Tick(sender As Object, e As EventArgs) Handles MainTimer.Tick
        ' Polled on each tick, so a close requested through window messaging takes effect within
        ' one timer interval.
        If WindowMessaging.WindowMessageStateModule._closeRequested Then Me.Close()
    End Sub

    Private Sub FrmSpecialFunctions_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Stops the polling timer and detaches the static power event, so no tick or resume
        ' handler runs against the closing form.
        MainTimer.Stop()
        RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf OnPowerChange
    End Sub
End Class
End Namespace
