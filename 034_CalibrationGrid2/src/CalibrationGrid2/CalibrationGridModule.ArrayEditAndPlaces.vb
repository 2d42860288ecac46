' Runs the array-edit flow for one calibration table object and provides the helpers around it:
' finding tree nodes for an object's places, clearing reference calibrations and animation
' channels, classifying object types, and copying grid cells with the local decimal separator.
' Both edit entry points follow the same sequence. TryLoadCellEditData gathers the object data,
' and ActiveCalibrationModifier.InizializzaDati loads it. The changed array is then written, or
' reverted by RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE, and RecuperaDatiModificati copies it
' back into ContentArray and Calibration_0based_Array. When a session is online,
' NotifyTableAddress then sends the changed byte range. Each entry point sets selchange_proibito
' before touching the modifier and clears it only at the end of the successful-load branch.
Imports System.Runtime.InteropServices
Imports ECTDbClassLibrary
Imports TalvaLor
Imports GallaNor
Imports DevComponents.AdvTree
Imports LandaVik
Imports DevComponents.DotNetBar.Controls
Imports App.State
Imports App.Data
Imports App.Messages
Imports BpGridLayout
Imports Calibration.Conversion
Imports CalibrationEditorCore
Imports CalibrationMessaging

Namespace CalibrationGrid2
Module CalibrationGridModule

    ''' <summary>
    ''' Passed to every InizializzaDati call in this module as the lower bound argument.
    ''' </summary>
    Public CalibrationMinValue As Integer

    ''' <summary>
    ''' Passed to every InizializzaDati call in this module as the step argument.
    ''' </summary>
    Public CalibrationStepSize As Integer


    ''' <summary>
    ''' Asks the user before writing the edited array. Choosing No restores the defaults for the
    ''' selection instead, and in both cases the modifier's data is copied back into the grid.
    ''' </summary>
    Public Sub ConfirmArrayEdit(ByVal pFrmCal As System.Windows.Forms.Form, ByVal calWizID As Integer, ByVal Iob As Integer)

        ' Object index 0 is treated as no object and ends the method before any state changes.
        If Iob = 0 Then Exit Sub

        If ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob) Is Nothing Then Exit Sub
        ' Only tipondim 1 or 2 continue; every other value leaves without saving the selection or
        ' loading anything.
        Select Case CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).tipondim

            Case 1, 2

            Case Else
                Exit Sub ' ANCHE PER STRUTTURE 
        End Select

        ' Stays Nothing until TryLoadCellEditData is called, and is then cast to
        ' OggettoDescrittoreClass for InizializzaDati.
        Dim oo As OggettoDescrittoreClassFromDatabase = Nothing

        Dim myscaleconverter As New GallaNor.ScaleConverter


        Dim bit0 As Integer
        Dim bit1 As Integer

        Dim nomeOb As String = ""
        Dim descr_Ob As String = ""
        Dim UMIsoOb As String = ""

        ' These locals are passed to TryLoadCellEditData, and this method does not read them again
        ' afterwards.
        Dim FullGridbpindexes = New List(Of GridBPsIndexes)

        Dim minvalue As Double
        Dim maxvalue As Double
        Dim minansvalue As Double
        Dim maxansvalue As Double
        Dim minUMIsostring As String = ""
        Dim maxUMIsostring As String = ""
        Dim CurAppUM As String = ""
        Dim CurAppValues() As Double = {}
        Dim NoteOb As String = ""
        Dim varValuestring As String = ""
        Dim varUMstring As String = ""
        Dim VarVal() As Double = {}


        ' Runs before the load attempt, so the grid selection is saved even when the load fails
        ' and nothing else happens.
        Call CalibrationCommands.SaveGridSelection(calWizID)

        ' The whole edit sequence depends on this returning True; on False, selchange_proibito is
        ' never touched.
        If CalibrationCommands.TryLoadCellEditData(calWizID, Iob, oo,
                                             -1,
                                             -1,
                                             bit0,
                                             bit1,
                                             myscaleconverter,
                                              minvalue,
                                              maxvalue,
                                              nomeOb,
                                              descr_Ob,
                                              UMIsoOb,
                                              FullGridbpindexes,
                                              minansvalue,
                                              maxansvalue,
                                              minUMIsostring,
                                              maxUMIsostring,
                                              CurAppUM,
                                              CurAppValues,
                                              NoteOb,
                                              varValuestring,
                                              varUMstring,
                                               VarVal
                                              ) Then

            ' Set for the whole modifier sequence and cleared after Apply_SettaggioBP.
            ApplicationState.Calibrations(calWizID).selchange_proibito = True

            ' Local copy of the table's modified flag; it goes into InizializzaDati and
            ' RecuperaDatiModificati, but is stored back only when the user answers Yes.
            Dim modificasu_grid As Boolean = ApplicationState.GetTableModified(calWizID)

            ' The reset position comes from the first visible Bp2 and Bp1 indexes, and the range
            ' from the object's Bp2Count and Bp1Count. StartCalibrationSession fills the same
            ' argument slots differently.
            StartupModule.ActiveCalibrationModifier.InizializzaDati(calWizID, _
                                                  ApplicationState.Calibrations(calWizID).BasicCalibrationInfo, _
                                                  ApplicationState.Calibrations(calWizID).StepChangedBufferInfo, _
                                                  ApplicationState.Calibrations(calWizID).ECTCommObj, _
                                                  ApplicationState.Calibrations(calWizID).CalibJalvaNoObj, _
                                                  ApplicationState.CalibrationEditors(calWizID), _
                                                  CType(oo, OggettoDescrittoreClass), _
                                                  StartupModule.SettingsDataSet, _
                                                  StartupModule.ResourceDataSet, _
                                                ApplicationState.LanguageCode, _
                                                  ApplicationState.LanguageIndex, _
                                                StartupModule.ContentArray, _
                                                  ApplicationState.Calibrations(calWizID).Calibration_0based_Array, _
                                                  modificasu_grid, _
                                                  ApplicationState.Calibrations(calWizID).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(calWizID).BasicCalibrationInfo.Devicename).LSBMSB, _
                                                  CalibrationMinValue, _
                                                  CalibrationMaxValue, _
                                                  GetFirstVisibleBp2Index(calWizID, Iob), _
                                                GetFirstVisibleBp1Index(calWizID, Iob), _
                                                  CType(oo, OggettoDescrittoreClass).Bp2Count, _
                                                  CType(oo, OggettoDescrittoreClass).Bp1Count, _
                                                  ApplicationState.Calibrations(calWizID).BPModificabileNelVettoreCorrente, _
                                                  CalibrationStepSize, ApplicationState.Calibrations(calWizID).SessionDataLocalCopy)

            ' When the modifier reports the array as unchanged, no prompt appears and
            ' Apply_SettaggioBP is skipped.
            If Not StartupModule.ActiveCalibrationModifier.Vettore_immutato Then

                Dim answer As MsgBoxResult
                Dim msgParams() As String = {}

                ' Yes/No prompt built from database message 39 with no substitution parameters.
                answer = GeneralUtilities.ShowDatabaseMessage(My.Forms.MainForm, _
                                                  StartupModule.SettingsDataSet, _
                                                  StartupModule.ResourceDataSet, _
                                                  ApplicationState.LanguageCode, _
                                                  MsgBoxStyle.YesNo, 39, msgParams)

                If answer = MsgBoxResult.Yes Then
                    WriteChangedCalibration(pFrmCal, calWizID, Iob)
                Else
                    ' Choosing No reverts the selected values inside the modifier; nothing is
                    ' written.
                    StartupModule.ActiveCalibrationModifier.RIMETTI_VALORI_DI_DEFAULT_ARRAY_IN_SELEZIONE()
                End If

                ' Runs for both answers, so the grid receives either the written values or the
                ' restored defaults.
                StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati( _
        StartupModule.ContentArray, _
        ApplicationState.Calibrations(calWizID).Calibration_0based_Array, _
        modificasu_grid, _
        ApplicationState.Calibrations(calWizID).StepChangedBufferInfo)

                If answer = MsgBoxResult.Yes Then

                    ' Only the Yes branch persists the flag, so declining leaves the table's
                    ' modified state as it was before the edit.
                    ApplicationState.SetTableModified(calWizID, modificasu_grid)

                    ' Uses And rather than AndAlso, so both conditions are evaluated. The range
                    ' sent is the table start plus the object's byte offset, with the object's
                    ' byte length. For example, a table start of 4096 and a byte_inizio of 20 send
                    ' address 4116.
                    If CalibrationSession.IsOnline And ApplicationState.Calibrations(calWizID).BasicCalibrationInfo.TabelType = 1 Then

                        NotifyTableAddress(calWizID, _
                               ApplicationState.Calibrations(calWizID).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + _
                               CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).byte_inizio.QByte, _
                               CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).lunghezza_in_bytes.QByte)

                    End If

                End If

                ' Re-applies the breakpoint settings for this object after any change, whatever
                ' the answer.
                CalibrationCommands.Apply_SettaggioBP(calWizID, Iob, True, False)

            End If

            ApplicationState.Calibrations(calWizID).selchange_proibito = False

        End If

    End Sub

    ''' <summary>
    ''' Same load, initialize and copy-back path as ConfirmArrayEdit, without a prompt and without
    ''' the early checks on Iob and tipondim. ForceView writes even when the array is unchanged.
    ''' </summary>
    Public Sub StartCalibrationSession(ByVal pFrmCal As System.Windows.Forms.Form, ByVal calWizID As Integer, ByVal Iob As Integer, Optional ByVal ForceView As Boolean = False)
        Dim oo As OggettoDescrittoreClassFromDatabase = Nothing
        Dim bit0 As Integer
        Dim bit1 As Integer
        Dim myscaleconverter As New GallaNor.ScaleConverter
        Dim minvalue As Double
        Dim maxvalue As Double
        Dim nomeOb As String = ""
        Dim descr_Ob As String = ""
        Dim UMIsoOb As String = ""
        Dim FullGridbpindexes = New List(Of GridBPsIndexes)
        Dim minansvalue As Double
        Dim maxansvalue As Double
        Dim minUMIsostring As String = ""
        Dim maxUMIsostring As String = ""
        Dim CurAppUM As String = ""
        Dim CurAppValues() As Double = {}
        Dim NoteOb As String = ""
        Dim varValuestring As String = ""
        Dim varUMstring As String = ""
        Dim VarVal() As Double = {}

        Dim start_Bpi As Integer
        Dim end_bpi As Integer

        ' Only a True result opens the session; otherwise no state is changed.
        If CalibrationCommands.TryLoadCellEditData(calWizID, Iob, oo,
                                             -1,
                                             -1,
                                             bit0,
                                             bit1,
                                             myscaleconverter,
                                              minvalue,
                                              maxvalue,
                                              nomeOb,
                                              descr_Ob,
                                              UMIsoOb,
                                              FullGridbpindexes,
                                              minansvalue,
                                              maxansvalue,
                                              minUMIsostring,
                                              maxUMIsostring,
                                              CurAppUM,
                                              CurAppValues,
                                              NoteOb,
                                              varValuestring,
                                              varUMstring,
                                               VarVal
                                              ) Then

            ApplicationState.Calibrations(calWizID).selchange_proibito = True

            ' Fills the breakpoint range for the modifier. tipondim 1 gives 1 to Bp1Count;
            ' tipondim 2 gives Bp2Count to Bp1Count, so Bp2Count 8 and Bp1Count 16 send 8 and 16.
            ' Any other tipondim leaves both at 0.
            Select Case CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).tipondim

                Case 1
                    start_Bpi = 1
                    end_bpi = CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).Bp1Count

                Case 2
                    start_Bpi = CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).Bp2Count
                    end_bpi = CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).Bp1Count

            End Select

            Dim resetmin As Integer
            Dim resetmax As Integer

            ' Only the currently selected object starts at the first visible breakpoints; any
            ' other object resets to position 1,1.
            If Iob = ApplicationState.Calibrations(calWizID).indice_oggetto Then
                resetmin = GetFirstVisibleBp2Index(calWizID, Iob)
                resetmax = GetFirstVisibleBp1Index(calWizID, Iob)
            Else
                resetmin = 1
                resetmax = 1
            End If

            Dim modificasu_grid As Boolean = ApplicationState.GetTableModified(calWizID)

            ' Unlike ConfirmArrayEdit, the reset slots receive resetmin/resetmax and the range
            ' slots receive start_Bpi/end_bpi.
            StartupModule.ActiveCalibrationModifier.InizializzaDati(calWizID, _
                                              ApplicationState.Calibrations(calWizID).BasicCalibrationInfo, _
                                              ApplicationState.Calibrations(calWizID).StepChangedBufferInfo, _
                                              ApplicationState.Calibrations(calWizID).ECTCommObj, _
                                              ApplicationState.Calibrations(calWizID).CalibJalvaNoObj, _
                                              ApplicationState.CalibrationEditors(calWizID), _
                                              CType(oo, OggettoDescrittoreClass), _
                                              StartupModule.SettingsDataSet, _
                                              StartupModule.ResourceDataSet, _
                                              ApplicationState.LanguageCode, _
                                              ApplicationState.LanguageIndex, _
                                              StartupModule.ContentArray, _
                                              ApplicationState.Calibrations(calWizID).Calibration_0based_Array, _
                                              modificasu_grid, _
                                              ApplicationState.Calibrations(calWizID).ECTCommObj.DevIDVAR(ApplicationState.Calibrations(calWizID).BasicCalibrationInfo.Devicename).LSBMSB, _
                                              CalibrationMinValue, _
                                              CalibrationMaxValue, _
                                              resetmin, _
                                              resetmax, _
                                              start_Bpi, _
                                              end_bpi, _
                                              ApplicationState.Calibrations(calWizID).BPModificabileNelVettoreCorrente, _
                                              CalibrationStepSize, ApplicationState.Calibrations(calWizID).SessionDataLocalCopy)

            ' Or lets ForceView open the writer even when the modifier reports no change.
            If Not StartupModule.ActiveCalibrationModifier.Vettore_immutato Or ForceView Then

                ' Writes straight away; there is no confirmation or revert branch here.
                WriteChangedCalibration(pFrmCal, calWizID, Iob)

                StartupModule.ActiveCalibrationModifier.RecuperaDatiModificati( _
        StartupModule.ContentArray, _
        ApplicationState.Calibrations(calWizID).Calibration_0based_Array, _
        modificasu_grid, _
        ApplicationState.Calibrations(calWizID).StepChangedBufferInfo)

                ' Always stores the flag returned by RecuperaDatiModificati, unlike
                ' ConfirmArrayEdit, which stores it only after Yes.
                ApplicationState.SetTableModified(calWizID, modificasu_grid)

                If CalibrationSession.IsOnline And ApplicationState.Calibrations(calWizID).BasicCalibrationInfo.TabelType = 1 Then

                    ' Here the sum is converted with CUInt before it is widened to the ULong
                    ' parameter, while ConfirmArrayEdit passes the sum without conversion.
                    NotifyTableAddress(calWizID, _
                           CUInt(ApplicationState.Calibrations(calWizID).BasicCalibrationInfo.IndirizzoAssolutoInizioTabSelezionata.ReadOnlyAddressValue + _
                           CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).byte_inizio.QByte), _
                           CType(ApplicationState.Calibrations(calWizID).OGGETTI_ARRAY(Iob), OggettoDescrittoreClass).lunghezza_in_bytes.QByte)

                End If

            End If

            ApplicationState.Calibrations(calWizID).selchange_proibito = False

        End If

    End Sub


    ''' <summary>
    ''' index is the calibration slot, and its current modified flag is sent along with the address
    ''' and length under code 1300.
    ''' </summary>
    Public Sub NotifyTableAddress(ByVal index As Integer, ByVal indirizzo As ULong, ByVal LunghArea As Integer)
        ' Repeats the online check, so the method does nothing while offline.
        If CalibrationSession.IsOnline Then
            Call CalibrationBridge.SendCalibrationUpdate(index, _
                                                    ApplicationState.GetTableModified(index), 1300, indirizzo, LunghArea)
        End If

    End Sub

    ''' <summary>
    ''' Negative or empty object slots are skipped. Each place with a matching group node refreshes
    ''' the comparison columns of that node's parent.
    ''' </summary>
    Public Sub ExpandPlacesTree(ByVal myindex As Integer, ByVal ob As Integer)
        If ob < 0 Then Exit Sub
        If ApplicationState.Calibrations(myindex).OGGETTI_ARRAY(ob) Is Nothing Then Exit Sub
        ' Each place string must carry the group name as its second ';'-separated field, because
        ' FindDeviceNode reads that field.
        For Each pl As String In CType(ApplicationState.Calibrations(myindex).OGGETTI_ARRAY(ob), OggettoDescrittoreClass).Places
            Dim nd As DevComponents.AdvTree.Node = FindDeviceNode(myindex, pl)
            If nd IsNot Nothing Then
                ' Refreshes the comparison columns of the parent of the matched group node, not of
                ' the group node itself.
                ComparisonModule.RefreshComparisonColumns(myindex, nd.Parent, False)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Splits s on ';' and uses field 1 as the group name, so "x;Engine" looks for "Engine". A
    ''' string with no ';' makes mys(1) throw. Only the direct children of the tree's first root
    ''' node are searched, and the first match by text is returned. An empty tree or no match
    ''' returns Nothing.
    ''' </summary>
    Public Function FindDeviceNode(ByVal myindex As Integer, ByVal s As String) As DevComponents.AdvTree.Node
        Dim mys() As String = Split(s, ";")
        Dim gruppo As String = mys(1)


        If ApplicationState.CalibrationEditors(myindex).ElencoGruppiEOggettiTreeDEV.Nodes.Count > 0 Then
            Dim nde As Node
            For Each nde In ApplicationState.CalibrationEditors(myindex).ElencoGruppiEOggettiTreeDEV.Nodes(0).Nodes
                If nde.Text = gruppo Then
                    Return nde
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears the loaded reference from every calibration slot whose form is loaded and which is
    ''' not itself a reference calibration. Other slots are left as they are.
    ''' </summary>
    Public Sub RefreshReferenceCalibrations()
        Dim ub As Integer = UBound(ApplicationState.Calibrations)
        Dim e As Integer
        For e = 0 To ub
            If ApplicationState.Calibrations(e).FormLoaded Then
                If (Not ApplicationState.Calibrations(e).ReferenceCalibrationType) Then
                    If ApplicationState.Calibrations(e).ReferenceCalibrationLoaded Then
                        Call ComparisonModule.ClearReferenceCalibration(e)
                    End If
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' m is the calibration slot and e the object index. The listed tipo codes return False and any
    ''' other code returns True. The slot must hold an object, because reading tipo through a
    ''' Nothing cast throws.
    ''' </summary>
    Public Function IsEditableObjectType(ByVal m As Integer, ByVal e As Integer) As Boolean
        Select Case CType(ApplicationState.Calibrations(m).OGGETTI_ARRAY(e), OggettoDescrittoreClass).tipo
            Case 1, _
                 6, _
                 9, _
                 12, _
                 13, _
                 14, _
                 15, _
                 16, _
                 17, _
                 18, _
                 19, _
                 20, _
                 22, _
                 23, _
                 24, _
                 25, _
                 26, _
                 27, _
                 28, _
                 29, _
                 30
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Blanks the title and factory name of channels 0, 1 and 2, so CanaliAnimazioni needs at least
    ''' three entries. The other channel fields keep their values.
    ''' </summary>
    Public Sub ClearAnimationChannels(ByVal index As Integer)

        With ApplicationState.Calibrations(index)
            ' porta a zero anche i valori dei canali sul grafico

            .CanaliAnimazioni(0).CustomTitle = ""
            .CanaliAnimazioni(0).VarAddressAndSize.VarSource.FactoryName = ""

            .CanaliAnimazioni(1).CustomTitle = ""
            .CanaliAnimazioni(1).VarAddressAndSize.VarSource.FactoryName = ""

            .CanaliAnimazioni(2).CustomTitle = ""
            .CanaliAnimazioni(2).VarAddressAndSize.VarSource.FactoryName = ""

        End With

    End Sub

    ''' <summary>
    ''' Copies the selected cells without header text and replaces every "." in the clipboard text
    ''' with SeparatoreDecimali. That includes dots in non-numeric cells.
    ''' </summary>
    Public Sub CopyGridWithDecimalSeparator(ByVal grid As DataGridViewX)

        Try

            Dim mygrid As System.Windows.Forms.DataGridView
            mygrid = CType(grid, System.Windows.Forms.DataGridView)

            mygrid.ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText

            ' With no cells selected this returns Nothing, and SetDataObject then throws; the
            ' Catch below handles that.
            Dim d As DataObject = mygrid.GetClipboardContent

            ' The content is placed on the clipboard first so it can be read back in its
            ' plain-text form.
            Clipboard.SetDataObject(d)
            Dim mys As String = Clipboard.GetText(TextDataFormat.Text)
            ' mys is written back below without reassignment, so the separator replacement has to
            ' take effect on mys itself.
            Call SostituisciStringa(mys, ".", SeparatoreDecimali)

            ' Replaces the clipboard's multi-format content with the plain text alone.
            Clipboard.SetText(mys, TextDataFormat.Text)

        Catch ex As System.Exception

            ' Any clipboard or grid failure is only printed for debugging and not raised, so the
            ' caller cannot tell whether the copy succeeded.
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

End Module
End Namespace
