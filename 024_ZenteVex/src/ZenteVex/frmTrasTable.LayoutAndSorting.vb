#Region " Option "
Option Explicit On
Option Strict On
#End Region

Imports UiHelpers
Imports MenuData
Imports AppSession

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

#Region " Variabili Controllo "
#End Region

#Region " Proprietà Controllo "

#End Region

#Region " Proprietà di transizione - DA NON USARE "
    Public Delegate Sub CloseMeEventHandler()
#End Region

#Region " Eventi Form "
    ''' <summary>
    ''' Recomputes the command row heights only when _isInitialized is True, and clears the flag
    ''' first so later paints skip the recompute until it is set again.
    ''' </summary>
    Private Sub frmTrasTable_Paint(sender As Object, e As PaintEventArgs)
        If _isInitialized = True Then
            _isInitialized = False

            UpdateButtonRowLayouts()
        End If
    End Sub

    ''' <summary>
    ''' Each button needs at least one entry in Shortcuts, since item 0 is read. Calling this twice
    ''' appends the shortcut a second time.
    ''' </summary>
    Private Sub AppendShortcutToButtonTexts()
        ' Evidenziazione della prima lettera che definisce la scorciatoria di tastiera
        ' 11/02/2011
        Me.TrasmettiFirmware.Text = String.Concat(Me.TrasmettiFirmware.Text, " (", TrasmettiFirmware.Shortcuts.Item(0).ToString, ")")
        Me.TrasmettiBinario.Text = String.Concat(Me.TrasmettiBinario.Text, " (", TrasmettiBinario.Shortcuts.Item(0).ToString, ")")
        Me.TrasmettiEntrambi.Text = String.Concat(Me.TrasmettiEntrambi.Text, " (", TrasmettiEntrambi.Shortcuts.Item(0).ToString, ")")
        Me.SendGeneralCalibration.Text = String.Concat(Me.SendGeneralCalibration.Text, " (", SendGeneralCalibration.Shortcuts.Item(0).ToString, ")")
        Me.SendSetupCalibration.Text = String.Concat(Me.SendSetupCalibration.Text, " (", SendSetupCalibration.Shortcuts.Item(0).ToString, ")")
    End Sub

    ''' <summary>
    ''' Visible command rows share 100 percent equally and hidden rows get height 0. With 3 visible
    ''' buttons each row gets CInt(100 / 3) = 33, and with 5 each gets 20. Only visible rows are
    ''' switched to Percent sizing.
    ''' </summary>
    Private Sub UpdateButtonRowLayouts()
        ' Calcolo delle altezze
        Dim NumeroComandiVisibili As Integer = 0
        Dim Percentuale As Integer

        ' -----------------------------------
        ' ------ PAGNI TRASMISSIONE BIN/TAB
        ' ----------------------------------- 

        ' Caso 00
        ' Calcola il numero dei comandi visibili
        If Me.TrasmettiFirmware.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.TrasmettiBinario.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.TrasmettiEntrambi.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.SalvaBinNk.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.SalvaSRecord_B.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        ' With no visible buttons the divisor is forced to 1, because 100 / 0 gives Infinity and
        ' CInt would throw an OverflowException.
        If NumeroComandiVisibili = 0 Then
            NumeroComandiVisibili = 1
        End If

        'Calcola la percentuale infima
        Percentuale = CInt(100 / NumeroComandiVisibili)

        If Me.TrasmettiFirmware.Visible = True Then
            Me.ComandiBINLayout.RowStyles.Item(0).SizeType = SizeType.Percent
            Me.ComandiBINLayout.RowStyles.Item(0).Height = Percentuale
        Else
            Me.ComandiBINLayout.RowStyles.Item(0).Height = 0
        End If

        ' Caso 01
        ' TrasmettiBinario 
        If Me.TrasmettiBinario.Visible = True Then
            Me.ComandiBINLayout.RowStyles.Item(1).SizeType = SizeType.Percent
            Me.ComandiBINLayout.RowStyles.Item(1).Height = Percentuale
        Else
            Me.ComandiBINLayout.RowStyles.Item(1).Height = 0
        End If

        ' Caso 02
        ' Trasmetti entrambi 
        If Me.TrasmettiEntrambi.Visible = True Then
            Me.ComandiBINLayout.RowStyles.Item(2).SizeType = SizeType.Percent
            Me.ComandiBINLayout.RowStyles.Item(2).Height = Percentuale
        Else
            Me.ComandiBINLayout.RowStyles.Item(2).Height = 0
        End If

        ' Caso 03
        ' Salva BIN su NK
        If Me.SalvaBinNk.Visible = True Then
            Me.ComandiBINLayout.RowStyles.Item(3).SizeType = SizeType.Percent
            Me.ComandiBINLayout.RowStyles.Item(3).Height = Percentuale
        Else
            Me.ComandiBINLayout.RowStyles.Item(3).Height = 0
        End If

        ' Caso 04
        ' Salva su S-RECORD
        If Me.SalvaSRecord_B.Visible = True Then
            Me.ComandiBINLayout.RowStyles.Item(4).SizeType = SizeType.Percent
            Me.ComandiBINLayout.RowStyles.Item(4).Height = Percentuale
        Else
            Me.ComandiBINLayout.RowStyles.Item(4).Height = 0
        End If

        ' -----------------------------------
        ' ------ PAGNI TABELLE
        ' ----------------------------------- 
        ' Caso 00
        ' Calcola il numero dei comandi visibili e la percentuale comune
        NumeroComandiVisibili = 0
        If Me.SendGeneralCalibration.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.SaveGeneralCalibrationNK.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.SaveGeneralCalibrationSRecord.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If NumeroComandiVisibili = 0 Then
            NumeroComandiVisibili = 1
        End If
        Percentuale = CInt(100 / NumeroComandiVisibili)

        ' Caso 01
        ' Invia Tabella paragone 
        If Me.SendGeneralCalibration.Visible = True Then
            Me.ComandiTabLayout.RowStyles.Item(0).SizeType = SizeType.Percent
            Me.ComandiTabLayout.RowStyles.Item(0).Height = Percentuale
        Else
            Me.ComandiTabLayout.RowStyles.Item(0).Height = 0
        End If

        ' Caso 02
        ' Salva Tabella su NK
        If Me.SaveGeneralCalibrationNK.Visible = True Then
            Me.ComandiTabLayout.RowStyles.Item(1).SizeType = SizeType.Percent
            Me.ComandiTabLayout.RowStyles.Item(1).Height = Percentuale
        Else
            Me.ComandiTabLayout.RowStyles.Item(1).Height = 0
        End If

        ' Caso 03
        ' Salva Tabella su S-Record
        If Me.SaveGeneralCalibrationSRecord.Visible = True Then
            Me.ComandiTabLayout.RowStyles.Item(2).SizeType = SizeType.Percent
            Me.ComandiTabLayout.RowStyles.Item(2).Height = Percentuale
        Else
            Me.ComandiTabLayout.RowStyles.Item(2).Height = 0
        End If

        ' -----------------------------------
        ' ------ PAGNI TABELLE SETUP
        ' ----------------------------------- 
        ' Caso 00
        ' Calcola il numero dei comandi visibili e la percentuale comune
        NumeroComandiVisibili = 0
        If Me.SendSetupCalibration.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.SaveSetupCalibrationNK.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If Me.SaveSetupCalibrationSRecord.Visible = True Then
            NumeroComandiVisibili += 1
        End If
        If NumeroComandiVisibili = 0 Then
            NumeroComandiVisibili = 1
        End If
        Percentuale = CInt(100 / NumeroComandiVisibili)

        ' Caso 01
        ' Invia Tabella paragone 
        If Me.SendSetupCalibration.Visible = True Then
            Me.ComandiSetupTabLayout.RowStyles.Item(0).SizeType = SizeType.Percent
            Me.ComandiSetupTabLayout.RowStyles.Item(0).Height = Percentuale
        Else
            Me.ComandiSetupTabLayout.RowStyles.Item(0).Height = 0
        End If

        ' Caso 02
        ' Salva Tabella su NK
        If Me.SaveSetupCalibrationNK.Visible = True Then
            Me.ComandiSetupTabLayout.RowStyles.Item(1).SizeType = SizeType.Percent
            Me.ComandiSetupTabLayout.RowStyles.Item(1).Height = Percentuale
        Else
            Me.ComandiSetupTabLayout.RowStyles.Item(1).Height = 0
        End If

        ' Caso 03
        ' Salva Tabella su S-Record
        If Me.SaveSetupCalibrationSRecord.Visible = True Then
            Me.ComandiSetupTabLayout.RowStyles.Item(2).SizeType = SizeType.Percent
            Me.ComandiSetupTabLayout.RowStyles.Item(2).Height = Percentuale
        Else
            Me.ComandiSetupTabLayout.RowStyles.Item(2).Height = 0
        End If


    End Sub
#End Region

#Region " Gestione Dei Treenode Nella Directory Di TreeView "
    Public Sub TreeDirectoryControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeDirectoryControl.KeyDown
        AppUtilities.OnGridKeyDown(sender, e)
    End Sub
    ''' <summary>
    ''' When the tree becomes visible again, it is moved back to the path shown in the combo so the
    ''' two stay in step.
    ''' </summary>
    Private Sub RefreshDirectoryTree(sender As Object, e As System.EventArgs) Handles TreeDirectoryControl.VisibleChanged
        If TreeDirectoryControl.Visible Then
            AppUtilities.SelectGridPath(TreeDirectoryControl, indirizzo.Text)
        End If
    End Sub
    ''' <summary>
    ''' Selections made while the combo is disabled are ignored. The combo must have a selected
    ''' item, since Items.Item is read at SelectedIndex.
    ''' </summary>
    Private Sub OnDirectoryComboSelectionChanged(sender As Object, e As System.EventArgs) Handles indirizzo.SelectedValueChanged
        If indirizzo.Enabled Then
            Dim SelectedPath As String = CType(CType(sender, ComboBox).Items.Item(CType(sender, ComboBox).SelectedIndex), String)

            If System.IO.Directory.Exists(SelectedPath) Then
                ' The tree is expanded only when the folder exists and SelectGridPath reports
                ' success.
                If AppUtilities.SelectGridPath(TreeDirectoryControl, SelectedPath) Then
                    ' Effettua la selezione del treeview solo ali raggiungimento della fine della lista
                    ' 22/05/2012
                    Call CambioDirectoryTramiteTreeDirectory(SelectedPath)
                End If
            End If

            ' Determina se il path inserito compare o meno nel registro del programma
            ' 21/11/2011
            Call Validazione_indirizzo()
        End If
    End Sub
    ''' <summary>
    ''' Returns True when str is blank as IsBlank judges it.
    ''' </summary>
    Private Function ValidateAddressText(str As String) As Boolean
        Return IsBlank(str)
    End Function
#End Region

#Region " Lista degli elementi selezionati in file bin/tab da trasmettere "
    ''' <summary>
    ''' Any exception is swallowed so that a mouse move never raises an error from this handler.
    ''' </summary>
    Private Sub OnListBoxMouseMoveShowTooltip(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles GeneralTargetCalibrationList.MouseMove
        Try
            ' Visualizzazione ToolTip Comportamenti passivi
            ' When the mouse is moved over the forzante list control, set the tooltip text for the 
            ' item that is currently under the mouse cursor.
            ' 13/02/2012

            Dim ListBoxBinariDestinazione As ListBox = CType(sender, ListBox)


            Dim IndiceCorrente As Integer = -1

            ' Verifica se sono stati aggiunti elementi nell'elenco dei possibili ToolTip
            ' 29/02/2012
            If Me._calibrationDescriptions.Count >= 0 Then
                ' Verifica che lo sltro non abbia altezza zero
                ' Lo strani che ha effettivamente altezza zero,e che a volte si causa a seguito di un eccezzione  
                ' nella gestione della freccia in/outm quindi per sicurezza, l'eccezione che ne deriva la dovrebbe 
                ' tener conto anche l'intero algoritmo messo in try/catch. 
                If ListBoxBinariDestinazione.ItemHeight <> 0 Then
                    IndiceCorrente = ListBoxBinariDestinazione.IndexFromPoint(New Point(e.X, e.Y))
                End If

                If IndiceCorrente >= 0 And IndiceCorrente < Me._calibrationDescriptions.Count Then
                    ' Verifca se il puntatore di mouse è cambiato
                    ' 30/09/2014
                    If Me.GetToolTip2().GetToolTip(ListBoxBinariDestinazione) <> Me._calibrationDescriptions(IndiceCorrente) Then
                        Me.GetToolTip2().SetToolTip(ListBoxBinariDestinazione, Me._calibrationDescriptions(IndiceCorrente))
                    End If

                Else
                    Me.GetToolTip2().Hide(ListBoxBinariDestinazione)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region " Calcolo della calibrazione "
    ''' <summary>
    ''' Verifica se il file e devvice coincidono per la tipologia di dispositivo su cui la trasmissione è bloccata a 2 device e non settato alcun ID
    ''' File xxx.tabx/xxx.lrnx/xxx.ecfx e device xxx che non hanno ID [ID=0] su cui si è impostato una trasmissione non standard
    ''' 30/01/2012
    ''' </summary>
    ''' <param name="CalibrationBuffer"></param>
    ''' <param name="CalibrationFileName"></param>
    ''' <param name="DeviceFileFullPathWithMultiDeviceIDIFRequired"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function VerificaCalibrazioneXMLConDevice(ByVal CalibrationBuffer() As Byte, ByVal CalibrationFileName As String, ByVal DeviceFileFullPathWithMultiDeviceIDIFRequired As String) As Boolean
        ' Verifica che non sia un device multiplo e senza ID minimo
        If DeviceFileFullPathWithMultiDeviceIDIFRequired = "" Then
            Return True
        End If

        If CalibrationBuffer Is Nothing OrElse CalibrationBuffer.Length = 0 Then
            ' Il tabx iniziale è stato commentato sopra durante la fase di trasmissione viene effettuato nuovamente
            ' il controllo SD sul tabx generato
            Return True
        End If

        ' Lettura del device o della calibrazione
        Dim CalibrationFileExt As String
        CalibrationFileExt = System.IO.Path.GetExtension(CalibrationFileName).ToUpper

        ' Verifica che non ci siano cambiati i valori
        Select Case CalibrationFileExt
            Case ".TABX", ".LRNX", ".ECFX"
                Dim CalibrationDeviceFileName As String = ""

                Try
                    ' Effettua la lettura del file calibrazione
                    Dim MS As New System.IO.MemoryStream(CalibrationBuffer)
                    MS.Flush()
                    ' Reading starts from the first byte of the buffer.
                    MS.Position = 0

                    Dim XML As New Xml.XmlDocument
                    Try
                        XML.Load(MS)
                        MS.Close()
                    Catch ex As Exception
                        MS.Close()
                        Return False
                    End Try

                    ' Scrive dal documento XML al DataSet
                    Dim XMLData As DataSet
                    XMLData = New DataSet
                    Try
                        XMLData.ReadXml(New Xml.XmlNodeReader(XML))

                        ' Only the first CDFA row is read.
                        CalibrationDeviceFileName = CStr(XMLData.Tables.Item("CDFA").Rows(0)("DeviceName"))

                        XMLData.Dispose()
                    Catch ex As Exception
                        XMLData = Nothing
                        Return False
                    End Try
                Catch ex As Exception
                End Try

                If CalibrationDeviceFileName <> "" Then
                    ' The comparison ignores case and looks only at the file name of the device
                    ' path, so a DeviceName of "ab1" matches a device path ending in "AB1".
                    If CalibrationDeviceFileName.ToUpper <> IO.Path.GetFileName(DeviceFileFullPathWithMultiDeviceIDIFRequired).ToUpper Then
                        Dim ModuleDescriptionsArray As String() = {CalibrationDeviceFileName, IO.Path.GetFileName(DeviceFileFullPathWithMultiDeviceIDIFRequired)}
                        ' Message 250 gets the calibration's device name and the target device
                        ' file name as arguments.
                        If AppUtilities.ShowDataMessageBox(My.Forms.frmMDI, MenuItems.MainMenuData, MenuItems.ContextMenuData, DeviceSetupModule.LanguageCode, MsgBoxStyle.YesNo, 250, ModuleDescriptionsArray) = MsgBoxResult.No Then
                            Return False
                        End If
                    End If
                End If

            Case Else
                Return True
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Returns 0 whenever the list has exactly one item, whatever is checked. Otherwise it returns
    ''' the 0-based index of the checked item that is also selected, or failing that of the first
    ''' checked item, or -1 when nothing is checked. For example, with _calibrationIndexes {1,3,4}
    ''' and items 1 and 2 checked, selecting item 2 gives 4 - 1 = 3, and selecting item 0 gives 3 -
    ''' 1 = 2.
    ''' </summary>
    Public Function IndiceAssolutoInBase0InMemoryMapCalibrazioneDestinazioneDaSelezioneControllo(ByVal ListaDestinazione As CheckedListBox) As Integer
        Dim FI As Integer = -1

        If ListaDestinazione.Items.Count = 1 Then
            ' Versione mono glex338
            Return 0
        End If

        With ListaDestinazione
            For Each itemChecked As Integer In .CheckedIndices
                If FI = -1 Then
                    ' Cosica di comodo per la sua analisi del primo elemento degas
                    FI = _calibrationIndexes(itemChecked) - 1
                End If

                If itemChecked = .SelectedIndex Then
                    FI = _calibrationIndexes(itemChecked) - 1
                    Exit For
                End If
            Next
        End With

        Return FI
    End Function

#End Region

#Region " Calcolo della dimensione dello split container "
    Private Sub HandleNoOpEvent(sender As Object, e As EventArgs)

    End Sub
    ''' <summary>
    ''' Each step has its own Try, so a SplitterDistance that breaks a min-size limit, which throws
    ''' InvalidOperationException, does not stop the other splitters from being set.
    ''' </summary>
    Private Sub OnResizeSplitters(sender As Object, e As EventArgs)

        ' Calcolo dello split orizzontale tra la voce effettivamente analizzata
        ' 16/02/2013
        Dim ScreenResulution As Screen = Screen.FromControl(Me)

        Try
            ' Seleziona la prima parte dello splitContain del menù
            ' 22/02/2013
            BinariETabelleSplitContainer.Panel1MinSize = (80 * ScreenResulution.Bounds.Height) \ 1080
            BinariETabelleSplitContainer.Refresh()
        Catch ex As Exception
        End Try

        Try
            ' Set SplitterDistance to 33% of the container height.
            BinariETabelleSplitContainer.SplitterDistance = CInt(BinariETabelleSplitContainer.Height * 0.33)
        Catch ex As Exception
        End Try

        Try
            ' The minimum size is set before SplitterDistance, so the distance below is checked
            ' against it.
            TabelleEDestinazioni.Panel1MinSize = 75

            ' Determina il numero di elemnti da destinazione
            ' Porta bin [+2] RS232 [+1] USB [+1] IP [+1] NET [+1] CAN [+1] LIN
            Dim BinListNumber As Integer = 50 + GeneralTargetCalibrationList.Items.Count * 25

            If BinListNumber > CInt(TabelleEDestinazioni.Height / 2) Then
                BinListNumber = CInt(TabelleEDestinazioni.Height / 2)
            End If

            TabelleEDestinazioni.SplitterDistance = BinListNumber
        Catch ex As Exception
        End Try

        Try
            ' Set SplitterDistance to 60% of the container height.
            CalibrationSplitContainer.SplitterDistance = CInt(CalibrationSplitContainer.Height * 0.6)
        Catch ex As Exception
        End Try

    End Sub
#End Region

#Region " Tiene conto della colonna usata per la prioritizzazione "
    ''' <summary>
    ''' Column 3 is compared as Int32 so that "10" sorts after "9", while other columns keep the
    ''' default comparison. Its cells must hold integer text, or Int32.Parse throws.
    ''' </summary>
    Private Sub SortColumnThreeAsInts(sender As Object, e As DataGridViewSortCompareEventArgs) Handles ListaBin.SortCompare
        If (e.Column.Index = 3) Then
            e.SortResult = System.Int32.Parse(e.CellValue1.ToString()).CompareTo(
                 System.Int32.Parse(e.CellValue2.ToString()))
            ' Without Handled the grid would ignore SortResult and sort column 3 as text.
            e.Handled = True
        End If
    End Sub
    Private Sub SortColumnThreeByValue(sender As Object, e As DataGridViewSortCompareEventArgs) Handles GeneralCalibrationList.SortCompare
        If (e.Column.Index = 3) Then
            e.SortResult = System.Int32.Parse(e.CellValue1.ToString()).CompareTo(
                 System.Int32.Parse(e.CellValue2.ToString()))
            e.Handled = True
        End If
    End Sub
    Private Sub SortSetupColumnThreeAsInts(sender As Object, e As DataGridViewSortCompareEventArgs) Handles SetupCalibrationList.SortCompare
        If (e.Column.Index = 3) Then
            e.SortResult = System.Int32.Parse(e.CellValue1.ToString()).CompareTo(
                 System.Int32.Parse(e.CellValue2.ToString()))
            e.Handled = True
        End If
    End Sub
#End Region

End Class
End Namespace
