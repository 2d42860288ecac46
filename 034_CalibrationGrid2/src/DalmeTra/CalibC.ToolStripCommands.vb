' Runs the toolbar, menu and status-label commands of a calibration editor control. Each handler
' acts on the calibration slot given by myWindowIndex in ApplicationState.Calibrations, and some
' also act on the matching ApplicationState.CalibrationEditors entry. Renaming asks for a name,
' packs it, with date and time when they fit, into the fixed-size byte field of the type-50
' descriptor object, and writes it to calibration memory. For calibration tables while online,
' that write sits between a lock plus write-enable and a write-disable plus unlock. The other
' handlers hand off to CalibrationCommands, CalibrationGridModule, Grid_Filter and
' ComparisonModule for chart refresh, copy and paste, file loading, truncation and menu state.
Imports ECTCommunications.ECTComm
Imports ECTBaseClassLibrary.ECTBase
Imports ECTDbClassLibrary
Imports System.Text
Imports System.Drawing.Drawing2D
Imports ZalreTra
Imports LandaVik
Imports TorriRix
Imports ECTCommLibrary.CommLibrary
Imports GallaNor
Imports App.State
Imports App.Data
Imports App.Messages
Imports CalibrationGrid2
Imports Calibration.Conversion
Imports BpGridLayout
Imports CalibrationEditorCore
Imports CalibrationMessaging

Namespace DalmeTra
Partial Public Class CalibC
    Inherits System.Windows.Forms.UserControl



    ''' <summary>
    ''' mostro il tipo di errore relativo al label di stato della barra ECT, error code passato tramite tag
    ''' </summary>
    ''' <param name="infolo"></param>
    ''' <remarks></remarks>
    Sub ShowElfTip(ByVal infolo As ToolStripStatusLabel)


        'da ToolStripStatusLabel estraggo codice errore
        Dim nCode As String = CStr(infolo.Tag)
        ' The window index and the Tag code pick the device descriptor. When the descriptor is not
        ' ElfOriented, the method does nothing at all.
        Dim myWin As Integer = myWindowIndex
        Dim DevID As ECTDevID = ApplicationState.Calibrations(myWin).ECTCommObj.DevIDVAR(nCode)
        If Not DevID.ElfOriented Then Exit Sub
        If infolo.ToolTipText <> "" Then

            ' The scan offer is only shown for calibration tables. The label's tooltip text goes
            ' into database message 300 as its single argument.
            If ApplicationState.Calibrations(myWin).BasicCalibrationInfo.TabelType = eTabelType.CalibrationTable Then

                Dim str(0) As String
                str(0) = infolo.ToolTipText
                Dim sig As MsgBoxResult = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Question + MsgBoxStyle.YesNo, 300, str)
                If sig = vbYes Then

                    Dim archivio As String = ""
                    Dim num As Integer = 0
                    Dim result As Boolean
                    ' ScanForDevices fills archivio, num and result by reference. A False return
                    ' shows message 301. Otherwise result picks message 302 or 303, and both get
                    ' archivio as their argument.
                    If Not StartupModule.DeviceScanner.ScanForDevices(ApplicationState.Calibrations(myWin).ECTCommObj, StartupModule.DeviceXmlStore, CalibrationBridge.GetCalibrationWindowName(), StartupModule.AlterDeviceMode, nCode, archivio, num, result) Then
                        GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Exclamation, 301, Nothing)
                    Else
                        If result Then
                            GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Exclamation, 302, New String() {archivio})
                        Else
                            GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.Exclamation, 303, New String() {archivio})
                        End If

                    End If

                End If
            End If
        End If

    End Sub

    Private Sub HandleRenameTableClick(ByVal sender As Object, ByVal e As EventArgs) Handles ModificaNomeEData.Click


        Dim bbb111life As Integer = Me.myWindowIndex
        ' The calibration splitter stays disabled while the modal rename prompt is open, then it
        ' is enabled again.
        My.Forms.MainForm.CalibSplitter.Enabled = False
        RichiediNuovoNomeTabella(bbb111life, True)
        My.Forms.MainForm.CalibSplitter.Enabled = True
    End Sub
    ''' <summary>
    ''' Asks for a new table name and encodes it into the type-50 descriptor field, with date and
    ''' time if there is room. It writes the field to calibration memory and then updates the stored
    ''' name, date and time. CalibrazioneViva also refreshes the open editor's labels, tabs and
    ''' checksum.
    ''' </summary>
    Sub RichiediNuovoNomeTabella(ByVal finestra As Integer, ByVal CalibrazioneViva As Boolean)

        Dim newcampo As String = ""
        Dim newcampoCandido As String = ""
        Dim CampoDaScrivere As String

        Dim DataCaricamento As String = ""
        Dim OraCaricamento As String = ""
        Dim i As Integer
        Dim CodiceInBytes() As Byte
        Dim NomeInInput As String = ""
        Dim NomeTabellaValido As Boolean
        Dim ScritturaFallita As Boolean
        Dim OGGETTO As New OggettoDescrittoreClassFromDatabase

        'estraggo oggetto
        OGGETTO = CalibrationGridModule.FindType50Object(finestra)
        ' Without a type-50 descriptor object there is no field to write, so nothing happens.
        If OGGETTO Is Nothing Then
            'IMPOSSIBILE
            Exit Sub
        End If

        NomeInInput = ApplicationState.Calibrations(finestra).NomeInCalibrazione
        newcampoCandido = NomeInInput
        ' Lengths are counted in UTF-8 bytes, not characters. A multi-byte character therefore
        ' uses more than one unit of the limit.
        Dim logicalcampolen As Integer = System.Text.Encoding.UTF8.GetBytes(newcampoCandido).Length
        Do
            'controllo lunghezza nome
            Do While logicalcampolen > CalibrationGridModule.GetType50ObjectLength(finestra)
                newcampoCandido = newcampoCandido.Substring(0, newcampoCandido.Length - 1)
                logicalcampolen = System.Text.Encoding.UTF8.GetBytes(newcampoCandido).Length
            Loop

            Dim mySx(0) As String
            ' The prompt argument shows the allowed range as " 1->N", where N is the type-50 byte
            ' length.
            mySx(0) = " 1->" & Trim(Str(CalibrationGridModule.GetType50ObjectLength(finestra)))
            newcampoCandido = Trim(GeneralUtilities.ShowLocalizedInput(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, 4, mySx, newcampoCandido, "", NomeTabellaValido, False))

            logicalcampolen = System.Text.Encoding.UTF8.GetBytes(newcampoCandido).Length

            ' The loop ends when the trimmed input is between 1 and the limit in bytes, or when
            ' the dialog sets NomeTabellaValido. Empty or too-long input shows the prompt again,
            ' first cut to fit.
            If (logicalcampolen > 0 And logicalcampolen <= CalibrationGridModule.GetType50ObjectLength(finestra)) Or NomeTabellaValido Then

                Exit Do
            Else
                'NomeTabellaValido falso
            End If
        Loop


        ' A write only happens for non-empty text when NomeTabellaValido is False. Otherwise the
        ' sub ends without touching memory or state.
        If Trim(newcampoCandido) <> "" And Not NomeTabellaValido Then
            DataCaricamento = LandaVik.StringModule.DataMeseGiornoAnno
            OraCaricamento = Format(CDate(TimeString), "HH:mm")
            newcampo = DataCaricamento & " " & OraCaricamento



            logicalcampolen = System.Text.Encoding.UTF8.GetBytes(newcampoCandido).Length
            ' A second cut is made, this time to the descriptor's own lunghezza_in_bytes.QByte,
            ' which may be different from the type-50 length used in the prompt.
            Do While logicalcampolen > OGGETTO.lunghezza_in_bytes.QByte

                newcampoCandido = newcampoCandido.Substring(0, newcampoCandido.Length - 1)
                logicalcampolen = System.Text.Encoding.UTF8.GetBytes(newcampoCandido).Length
            Loop

            'resize della stringa per tabella singola

            If (OGGETTO.lunghezza_in_bytes.QByte - 17) >= logicalcampolen Then
                Dim daC As Byte() = System.Text.Encoding.UTF8.GetBytes(newcampoCandido)
                Dim daD As Byte() = System.Text.Encoding.UTF8.GetBytes(newcampo)
                Dim coverData(-1) As Byte

                If OGGETTO.lunghezza_in_bytes.QByte - daC.Length - daD.Length > 0 Then
                    Array.Resize(coverData, OGGETTO.lunghezza_in_bytes.QByte - daC.Length - daD.Length)
                    For d = 0 To coverData.Length - 1
                        coverData(d) = CByte(StringModule.ASCASCII(" "))
                    Next

                End If

                Dim retd As Byte() = ArrayHelper.ConcatArrayLINQ(daC, coverData, daD)

                CampoDaScrivere = System.Text.Encoding.UTF8.GetString(retd)

            Else

                ' This branch writes only the name, padded with spaces to QByte. Date and time are
                ' cleared so the stored fields and labels show none.
                Dim daC As Byte() = System.Text.Encoding.UTF8.GetBytes(newcampoCandido)
                Dim coverData(-1) As Byte

                If OGGETTO.lunghezza_in_bytes.QByte - daC.Length > 0 Then
                    Array.Resize(coverData, OGGETTO.lunghezza_in_bytes.QByte - daC.Length)
                    For d = 0 To coverData.Length - 1
                        coverData(d) = CByte(StringModule.ASCASCII(" "))
                    Next

                End If

                Dim retd As Byte() = ArrayHelper.ConcatArrayLINQ(daC, coverData)

                CampoDaScrivere = System.Text.Encoding.UTF8.GetString(retd)

                DataCaricamento = ""
                OraCaricamento = ""
                newcampo = ""

            End If

            '#############################################################################################
            If CalibrationSession.IsOnline And (ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = eTabelType.CalibrationTable) Then
                ' For an online calibration table, the client lock and write enable come before
                ' any write. They are undone in reverse order after the write block.
                ApplicationState.Calibrations(finestra).ECTCommObj.SCO_Client_LockForMe()
                ApplicationState.Calibrations(finestra).ECTCommObj.SCO_EnWren()
            End If

            Dim bOverWrite As Boolean = False
            'INIZIO SCRITTURA SU MEMORIA STATICA
            Dim iWasEnabled As Boolean = ApplicationState.GetTableModified(finestra)

            Dim bIndiceDescrittore As Integer

            ' This returns how many bytes to change and sets bIndiceDescrittore by reference. That
            ' index then gives the start byte through OGGETTI_ARRAY.
            Dim NumBytedaModificare As Integer = CalibrationGridModule.GetType50SizeAndIndex(finestra, bIndiceDescrittore)

            ReDim CodiceInBytes(NumBytedaModificare)


            ' The modified flag is saved before writing and put back afterwards for calibration
            ' tables. The rename itself therefore does not change whether the table counts as
            ' modified.
            Dim isEnabled As Boolean = ApplicationState.GetTableModified(finestra)

            CodiceInBytes = System.Text.Encoding.UTF8.GetBytes(CampoDaScrivere)

            Dim IndiceInizioNell_array As Integer = ApplicationState.Calibrations(finestra).OGGETTI_ARRAY(bIndiceDescrittore).byte_inizio.QByte


            Dim iSuccessTemp As Boolean = CalibrationGridModule.WriteCalibrationBytes(finestra, IndiceInizioNell_array, CodiceInBytes, NumBytedaModificare, bOverWrite, ApplicationState.Calibrations(finestra).BasicCalibrationInfo.DD_PageSize)

            ' If the block write fails, it is tried again one byte at a time from the same start
            ' offset. The first single-byte failure shows the error, resets the table and stops
            ' the loop.
            If Not iSuccessTemp Then

                'CARICO LADATA in singoli byte

                Dim oneByteArr(0) As Byte

                For i = 1 To NumBytedaModificare
                    oneByteArr(0) = CodiceInBytes(i - 1)

                    iSuccessTemp = CalibrationGridModule.WriteCalibrationBytes(finestra, i - 1 + ApplicationState.Calibrations(finestra).OGGETTI_ARRAY(bIndiceDescrittore).byte_inizio.QByte, oneByteArr, 1, bOverWrite, ApplicationState.Calibrations(finestra).BasicCalibrationInfo.DD_PageSize)

                    If Not iSuccessTemp Then
                        CalibrationGridModule.ShowErrorAndResetTable(finestra, ApplicationState.Calibrations(finestra).BasicCalibrationInfo.Devicename)
                        ScritturaFallita = True
                        Exit For
                    End If
                Next
            End If

            ' The stored name, date and time change only when some write succeeded.
            If Not ScritturaFallita Then
            ApplicationState.Calibrations(finestra).IllegalNameAndDateField = False

            ApplicationState.Calibrations(finestra).NomeInCalibrazione = Trim(newcampoCandido)
            ApplicationState.Calibrations(finestra).DataInCalibrazione = ApplicationState.Calibrations(finestra).FormattaData(DataCaricamento)
            ApplicationState.Calibrations(finestra).OraInCalibrazione = OraCaricamento

            If CalibrazioneViva Then

                ApplicationState.CalibrationEditors(finestra).IllegalName.Visible = False
                ApplicationState.CalibrationEditors(finestra).GetNameToolTip().SetToolTip(ApplicationState.CalibrationEditors(finestra).IllegalName, "")
                ApplicationState.CalibrationEditors(finestra).NOME_LABEL.Text = Trim(newcampoCandido)

                CalibrationGridModule.RefreshCalibrationTabs(finestra)

                ApplicationState.CalibrationEditors(finestra).DATA_LABEL.Text = ApplicationState.Calibrations(finestra).FormattaData(DataCaricamento) & " " & OraCaricamento

                Dim primocam As OggettoDescrittoreClassFromDatabase = New OggettoDescrittoreClassFromDatabase
                Dim iidx1 As Integer
                Dim iidx2 As Integer

                ' The checksum is read again and shown, because the name bytes just written are
                ' part of the calibration data.
                CalibrationGridModule.ReadChecksum(finestra, primocam, iidx1, iidx2, False)
                CalibrationGridModule.ShowChecksumLabel(finestra, primocam, iidx2)

                ' IsLoaded is True only for this block and is cleared right after it.
                CalibrationGridModule.IsLoaded = True

                If ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = eTabelType.CalibrationTable And ApplicationState.Calibrations(finestra).ProgressiveMemoryMapCalibration1BasedIndex >= 0 Then
                    Dim idIntestaz As String = ""

                    If CalibrazioneViva Then
                        idIntestaz = ApplicationState.Calibrations(finestra).descriptorName
                    End If
                End If

                CalibrationGridModule.IsLoaded = False

            End If
            End If
            '#############################################################################################

            If ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = eTabelType.CalibrationTable Then
                ApplicationState.SetTableModified(finestra, isEnabled)

            End If
            'FINE SCRITTURA SU MEMORIA STATICA
            '#############################################################################################
            If CalibrationSession.IsOnline And (ApplicationState.Calibrations(finestra).BasicCalibrationInfo.TabelType = eTabelType.CalibrationTable) Then
                ApplicationState.Calibrations(finestra).ECTCommObj.SCO_DisWren()
                ApplicationState.Calibrations(finestra).ECTCommObj.SCO_Client_UnLockForMe()
            End If

            ' The calibration menus are refreshed after every rename that got as far as writing,
            ' whether it worked or failed.
            ComparisonModule.RefreshCalibrationMenus(True)

        End If ' se nome non è vuoto


    End Sub

    Private Sub HandleWindowRefresh(ByVal sender As Object, ByVal e As EventArgs) Handles Vback.Click
        Dim finestra As Integer = Me.myWindowIndex
        ' A negative window index means no slot, so no chart refresh happens.
        If finestra >= 0 Then CalibrationCommands.RefreshChartView(finestra)
    End Sub
    Private Sub OnVectorToolStripItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStripVettore.ItemClicked
        ' The Name of the clicked item is the selection key given to ApplyButtonSelection. The
        ' online strip does the same below.
        Dim selected1basedIndex_str As String = e.ClickedItem.Name
        Call ApplyButtonSelection(selected1basedIndex_str)

    End Sub
    Private Sub OnOnlineToolStripItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStripOnLine.ItemClicked

        Dim selected1basedIndex_str As String = e.ClickedItem.Name
        Call ApplyButtonSelection(selected1basedIndex_str)
    End Sub
    Private Sub ShowOpenerDialog(ByVal sender As Object, ByVal e As EventArgs) Handles loadfromfilemenu2.Click

        Dim finestra As Integer = Me.myWindowIndex
        ' Reference calibrations are refreshed and the editor settings saved before the Opener
        ' dialog is shown modally. The dialog is disposed once it closes.
        CalibrationGridModule.RefreshReferenceCalibrations()
        CalibrationCommands.SaveEditorSettingsAndRefresh(finestra)
        Dim p As New Opener(finestra)
        p.ShowDialog(My.Forms.MainForm)
        p.Dispose()

    End Sub
    ''' <summary>
    ''' Checks whether the other editor window already holds the same calibration. If it does, shows
    ''' message 97, resets this window's view and refreshes the menus with False.
    ''' </summary>
    Public Sub ValutaCompare()
        'QUESTA SUB SOSTITUISCE VALUTACONFRONTO
        Dim finestra As Integer = Me.myWindowIndex
        Dim returnValue As Boolean = True
        Dim FinestraDaConsiderare As Integer

        ' Window 0 is compared with window 1, and every other index is compared with window 0.
        If finestra = 0 Then
            FinestraDaConsiderare = 1
        Else
            FinestraDaConsiderare = 0
        End If

        ' If the other index is past the end of the Calibrations array, there is no comparison and
        ' returnValue stays True.
        If Not FinestraDaConsiderare > UBound(ApplicationState.Calibrations) Then

            If ApplicationState.Calibrations(FinestraDaConsiderare).CalibrazioneCaricata Then
                If ApplicationState.Calibrations(FinestraDaConsiderare).BasicCalibrationInfo.TabelType = eTabelType.CalibrationTable Then
                    If ApplicationState.Calibrations(FinestraDaConsiderare).BasicCalibrationInfo.Devicename = ApplicationState.Calibrations(finestra).BasicCalibrationInfo.Devicename Then
                        If ApplicationState.Calibrations(FinestraDaConsiderare).ProgressiveMemoryMapCalibration1BasedIndex = ApplicationState.Calibrations(finestra).ProgressiveMemoryMapCalibration1BasedIndex Then
                            If ApplicationState.Calibrations(FinestraDaConsiderare).Requested_Calibration_Category = ApplicationState.Calibrations(finestra).Requested_Calibration_Category Then
                                ' Loaded state, calibration-table type, device name, memory-map
                                ' index and category must all match. For the Extension category
                                ' the custom extension must match as well. Any other category
                                ' already counts as a match.
                                Select Case ApplicationState.Calibrations(finestra).Requested_Calibration_Category
                                    Case LorneNex.SoftwareCategory.Extension
                                        If ApplicationState.Calibrations(FinestraDaConsiderare).descriptorCustomCalibrationExtensionWithStartingDot = ApplicationState.Calibrations(finestra).descriptorCustomCalibrationExtensionWithStartingDot Then
                                            returnValue = False
                                            '################################################################################
                                        End If
                                    Case Else
                                        returnValue = False
                                End Select
                            End If
                        End If
                    End If
                End If
            End If

        End If


        ' Here returnValue being False means a match was found, not that something failed.
        If returnValue = False Then
            GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, StartupModule.SettingsDataSet, StartupModule.ResourceDataSet, ApplicationState.LanguageCode, MsgBoxStyle.OkOnly, 97, Nothing)
            Call AppOptions.CalibrationManager.ResetCalibrationView(finestra)
            ComparisonModule.RefreshCalibrationMenus(False)
        End If

    End Sub
    Private Sub OnCopyCodeClicked(ByVal sender As Object, ByVal e As EventArgs) Handles copiasolovalorimenu.Click
        Grid_Filter.Grid_Copia_Codice()
    End Sub

    Private Sub OnPasteCodeClicked(ByVal sender As Object, ByVal e As EventArgs) Handles incollasolovalorimenu.Click
        ' Pasting is blocked while BPs are being edited. The grid selection is saved before the
        ' paste, and the values are clamped after it.
        If Not ApplicationState.Calibrations(Me.myWindowIndex).BPsInFaseEditazione Then
            CalibrationCommands.SaveGridSelection(myWindowIndex)
            Grid_Filter.Grid_Incolla_Codice()

            CalibrationGridModule.ClampGridValues(myWindowIndex)

            Dim indice_della_tabellacorrente As Integer = ApplicationState.Calibrations(Me.myWindowIndex).indice_oggetto
            ' BP settings are applied again only when the current table object index is above
            ' zero.
            If indice_della_tabellacorrente > 0 Then
                CalibrationCommands.Apply_SettaggioBP(myWindowIndex, indice_della_tabellacorrente, True, False)
            End If
        End If

    End Sub
    Private Sub OnCopyAllClicked(ByVal sender As Object, ByVal e As EventArgs) Handles copiatuttomenu.Click
        Grid_Filter.Copiatuttomenu()
    End Sub

    Private Sub OnShrinkTableClicked(ByVal sender As Object, ByVal e As EventArgs) Handles truncal.Click
        Dim myindice As Integer = Me.myWindowIndex
        ' Truncation runs only while the table is larger than its descriptor. For example, with
        ' 512 table bytes and 384 descriptor bytes, one object is dropped and both table sizes
        ' become 384. A second click then does nothing.
        If ApplicationState.Calibrations(myindice).BasicCalibrationInfo.num_bytes_tabella > ApplicationState.Calibrations(myindice).BasicCalibrationInfo.num_bytes_descrittore Then
            ApplicationState.Calibrations(myindice).num_oggetti -= 1
            ApplicationState.Calibrations(myindice).BasicCalibrationInfo.num_bytes_tabella = ApplicationState.Calibrations(myindice).BasicCalibrationInfo.num_bytes_descrittore
            ApplicationState.Calibrations(myindice).BasicCalibrationInfo.num_bytes_tabella_reali = ApplicationState.Calibrations(myindice).BasicCalibrationInfo.num_bytes_tabella


            ' The table is marked modified and the size labels are updated to show the new byte
            ' counts.
            ApplicationState.SetTableModified(myindice, True)
            '###############################################################################################

            AppOptions.CalibrationManager.UpdateSizeLabels(myindice)


        End If
    End Sub

End Class

End Namespace
