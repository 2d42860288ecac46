' Recomputes the visibility, enabled state, check marks and some labels of the display window's
' context menu from the window's form state, its cached controls and the current selection.
' UpdateContextMenuState works in layers, and later assignments override earlier ones. Two scans
' of ControlCache first derive the sampling flags. General rules for editing, authorization and
' freezing follow, then a block chosen by the communication sub-mode (strip chart, display or
' calibration), and last a GetChildKind override. State is read from the DisplayState entries at
' WindowIndex, DisplayWindowManager.CurrentWindow, MdiController and helper methods of this
' partial class. Items are looked up by Name in ContextMS, whose string indexer yields Nothing for
' an unknown key, so every key used here must exist in the menu.
Imports ECTCommLibrary.CommDecl
Imports ECTBaseClassLibrary.BaseDecl
Imports VallaLin
Imports ECTDbClassLibrary.DbDecl
Imports GallaNor
Imports GallaNor.LowDecl
Imports Nevron.Chart
Imports DevComponents.Instrumentation
Imports DevComponents.DotNetBar.SuperGrid
Imports LandaVik
Imports IxneLor
Imports MelriZa.DisplayFormStateClass
Imports ECTSCLibrary.SCLibDecl
Imports TorriRix.SCLibDecl2
Imports System.Numerics
Imports System.Globalization.CultureInfo
Imports AppState
Imports DisplayControl
Imports BitSequenceConversion
Imports App.Devices
Imports ControlConfiguration
Imports hMt90rerO9e4DGddxWvK

Namespace App.Calibration
    Partial Friend Class DisplayWindow

        ''' <summary>
        ''' Each call rewrites most of the properties it touches, but any item a given branch does
        ''' not mention keeps the state an earlier call left it in. Call it again after the
        ''' selection, the edit flag, the freeze flag or the sub-mode changes.
        ''' </summary>
        Public Sub UpdateContextMenuState()
            Dim ctrl As CtrlWinClass
            ' Gates the sampling-handling entry. It is true only when at least one updatable
            ' control is selected or is a comparator or hysteresis comparator, and no such
            ' qualifying control is a device.
            Dim MostraSampling As Boolean = False
            ' Gates the sampling value-list entry. It is true when any updatable control in the
            ' cache is not a device.
            Dim MostraCampioneVariabili As Boolean = False
            'SOLO SE CI SONO COMANDANTI NON ESTEMPORANEI VISIBILI VIENE DATO IL PERMESSO DI MODIFICARE IL CAMPIONAMENTO
            For Each ctrl In DisplayState.ControlCache(WindowIndex).Values
                ' VB And does not short-circuit here, so every operand is evaluated. A qualifying
                ' device sets False and ends the loop, so order does not change the result. For
                ' example, cache [selected updatable measure, selected updatable device] gives
                ' True and then False, and a leading qualifying device gives False at once. A
                ' device that is not updatable, or not selected, is skipped.
                If ctrl.CtrlAggiornabile And ((ctrl.Selected) Or (ctrl.tipo = MelriZa.CtrlTypeEnum.CTRL_COMPARATOR) Or (ctrl.tipo = MelriZa.CtrlTypeEnum.CTRL_HISTERESIS_COMPARATOR)) Then
                    MostraSampling = True
                    If ctrl.tipo = MelriZa.CtrlTypeEnum.CTRL_DEVICE Then
                        MostraSampling = False
                        Exit For
                    End If

                End If
            Next

            'SOLO SE CI SONO CONTROLLI VISIBILI - NON ESTEMPORANEI - AGGIORNABILI VIENE DATO IL PERMESSO DI MODIFICARE IL CAMPIONAMENTO
            For Each ctrl In DisplayState.ControlCache(WindowIndex).Values
                ' Unlike the first scan, this ignores selection and never exits early. One
                ' updatable non-device control anywhere in the window is enough.
                If ctrl.CtrlAggiornabile And Not (ctrl.tipo = MelriZa.CtrlTypeEnum.CTRL_DEVICE) Then
                    MostraCampioneVariabili = True
                End If
            Next


            ' Sending to chart is enabled only while editing is off. The enable loop below can
            ' still overwrite this if the item sits before the ENABLE entry in the menu.
            If (DisplayState.FormStates(WindowIndex).Modifica_Abilitata) Then
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Enabled = False
            Else
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Enabled = True
            End If


            ' The check marks copy the form state: LOGENABLE follows LogEnable, and ENABLE follows
            ' Modifica_Abilitata. DirectCast requires both items to be ToolStripMenuItem
            ' instances.
            DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE"), ToolStripMenuItem).Checked = DisplayState.FormStates(WindowIndex).LogEnable
            DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE"), ToolStripMenuItem).Checked = DisplayState.FormStates(WindowIndex).Modifica_Abilitata

            ' Walks the menu from the top and sets Enabled to the edit flag on each item, stopping
            ' after the item whose Tag is WINEDITOR_POPUP_ENABLE. Items below that one are
            ' untouched, and if no item carries that Tag the whole menu is processed. Example with
            ' editing off and items [TEXT, LED, -, ENABLE, SAVE]: TEXT, LED and ENABLE become
            ' disabled, the separator is skipped, and SAVE keeps its state.
            For i As Integer = 0 To ContentPanel.ContextMS.Items.Count - 1
                'Non abilita se è un separatore
                If ContentPanel.ContextMS.Items(i).Text <> "-" Then
                    ' Separators are recognised only by Text equal to "-"; any other item text
                    ' gets toggled.
                    ContentPanel.ContextMS.Items(i).Enabled = DisplayState.FormStates(WindowIndex).Modifica_Abilitata
                End If

                ' The range ends on the item's Tag, while every other lookup in this method uses
                ' Name. The ENABLE item must carry the same key in both for the loop and the
                ' lookups to agree.
                If CStr(ContentPanel.ContextMS.Items(i).Tag) = "WINEDITOR_POPUP_ENABLE" Then
                    Exit For
                End If
            Next

            ' Re-enabled after the loop so that editing can be switched back on. The authorization
            ' and freeze check and the strip-chart branch may still disable it.
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Enabled = True

            ' Save and container properties are set back to enabled on every call, whatever the
            ' loop did to them. The next check narrows the save entries again.
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE").Enabled = True
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AS").Enabled = True
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AND_FREEZE").Enabled = True
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CONTAINER_PROPERTIES").Enabled = True

            ' Without the SD_ManagerLog authorization, or while the window is frozen, the edit
            ' switch, sort and all three save entries are disabled. CONTAINER_PROPERTIES stays
            ' enabled in both cases.
            If Not (hMt90rerO9e4DGddxWvK.ManageAuthorizations.SD_ManagerLog) Or (DisplayState.FormStates(WindowIndex).Frozen) Then
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AS").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AND_FREEZE").Enabled = False
            End If

            'MENU' INFO SEMPRE ABIITATO
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_INFO").Enabled = True
            ' A frozen window loses the properties and colour entries here. Mode branches below
            ' can still reassign these items, for example the display branch when a selection
            ' exists and editing is on.
            If DisplayState.FormStates(WindowIndex).Frozen Then
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                ' Restores the plain localized label, removing any incompatibility suffix appended
                ' by an earlier call.
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
            End If

            ' Only the three listed sub-modes adjust the menu further. Any other value goes
            ' straight to the GetChildKind override and keeps the general settings made above.
            Select Case DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione

                ' Strip-chart mode shows a reduced menu. Creation, alignment, editing, undo/redo,
                ' resize and selection items are hidden, and logging, sorting and the sampling
                ' entries remain.
                Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                    ' The chart check mark records the mode even though this same branch hides the
                    ' item itself further down.
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), ToolStripMenuItem).Checked = True

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_TEXT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LED").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEASURE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYADDRESS").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYDUMP").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_POT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_GAUGE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ALIGNMENT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = False

                    ' The sampling entries appear only when BitSequenceHelper.IsBusyCheckEnabled
                    ' is false and the matching scan flag is true. For example, IsBusyCheckEnabled
                    ' false, MostraSampling true and MostraCampioneVariabili false shows handling
                    ' but not the value list.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraSampling)
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraCampioneVariabili)

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_DATABASE").Visible = False

                    ' The edit switch is hidden here as well as disabled, and so are the
                    ' properties and colour entries and the resize group.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_RESIZE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ALIGNMENT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False


                    ' LOGENABLE and SORT are the items explicitly kept visible. SORT's enabled
                    ' state still comes from the authorization and freeze check above.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Visible = True

                    ' Properties and colour stay unavailable in this mode regardless of selection
                    ' or freeze state.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False


                ' Display mode is the full editor. It restores the creation, alignment, resize and
                ' selection items, then enables them from the selection, the edit flag and the
                ' geometry helpers.
                Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                    ' Clears the chart check mark that a previous strip-chart call may have set.
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), ToolStripMenuItem).Checked = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_TEXT").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LED").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEASURE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYADDRESS").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYDUMP").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_POT").Visible = True
                    ' The gauge entry follows MdiController.AutoSaveEnabled rather than being
                    ' shown like the other creation items.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_GAUGE").Visible = MdiController.AutoSaveEnabled
                    ' The calibration creation entries are shown only by the calibration branch,
                    ' for empty windows.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = True

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_RESIZE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = True
                    ' The shrink/stretch and reset-size entries need DisplayState.IsReady and a
                    ' GetChildKind() result of 0. The GetChildKind part is enforced again for
                    ' every mode at the end of the method.
                    If DisplayState.IsReady And GetChildKind() = 0 Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE").Visible = True
                    Else
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE").Visible = False
                    End If
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = True

                    ' Same sampling rule as in strip-chart mode, using the two scan flags.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraSampling)
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraCampioneVariabili)


                    ' All four selection sub-items are made visible first. The by-device and
                    ' by-factory-name entries are then narrowed by the checks below, so this order
                    ' must be kept.
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = True
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = True
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = True
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = True


                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Visible = True
                    ' The Boolean result of TryGetSelectionColor alone decides whether the colour
                    ' entry is visible and enabled. The selected-and-editing branch below repeats
                    ' the same test.
                    If TryGetSelectionColor() Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = True
                    Else
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
                    End If

                    ' The alignment and size group starts disabled and is re-enabled only for a
                    ' selection with editing on, so stale enabled states from earlier calls do not
                    ' survive. MOVE and RESET_PROPERTIES are re-enabled only in the
                    ' selected-and-editing branch further down.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = False

                    If (HasSelection() And DisplayState.FormStates(WindowIndex).Modifica_Abilitata) Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Enabled = True
                    End If

                    ' When HasLabeledControls reports true, the by-device entry is shown and its
                    ' item is passed to BuildRecentFilesMenu. Otherwise the entry is hidden.
                    If (HasLabeledControls() And Not (DisplayState.FormStates(WindowIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE)) Then
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = True
                        ' BuildRecentFilesMenu receives the SELECTBYDEVICE item itself, and it is
                        ' called on every refresh while the condition holds.
                        BuildRecentFilesMenu(CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE"))
                    Else
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = False
                    End If
                    ' Select-by-factory-name is shown only when every guard in this chain passes.
                    ' A selection must exist and DisplayWindowManager must have a current window
                    ' that is not a device and has a non-empty DbMisCompleto_get. Its base
                    ' variable on server node 0 must be ElfOriented, a reference factory name must
                    ' be found, and all selected controls must match it. Each failing guard has
                    ' its own Else that hides the entry.
                    If (HasSelection()) Then
                        If Not (DisplayWindowManager.CurrentWindow Is Nothing) Then
                            If (DisplayWindowManager.CurrentWindow.tipo <> MelriZa.CtrlTypeEnum.CTRL_DEVICE) And (DisplayWindowManager.CurrentWindow.DbMisCompleto_get <> "") Then
                                ' The variable is looked up by DbMisBasePuro_get in DevIDVAR of
                                ' the first server node only.
                                If (MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(DisplayWindowManager.CurrentWindow.DbMisBasePuro_get).ElfOriented = True) Then
                                    'Popolo inizializzando  con il fattoryname dell primra risorsa selezionata
                                    Dim DbMisCompleto As String
                                    Dim UnicoFactoryName As String
                                    ' Starts True and is cleared by the first selected control
                                    ' that breaks the match. The entry therefore stays visible
                                    ' only if no selected control disagrees.
                                    Dim FALSOALLARMEFACTORYNAME As Boolean = True
                                    ' Upper-cased once here, and each control's value is
                                    ' upper-cased at comparison, so variable names are matched
                                    ' ignoring case.
                                    DbMisCompleto = DisplayWindowManager.CurrentWindow.DbMisCompleto_get.ToUpper

                                    Select Case DisplayWindowManager.CurrentWindow.tipo

                                        ' For LED and image-mirroring controls, the reference name
                                        ' is the text extracted from the custom title's
                                        ' parentheses. If that comes back empty, the whole title
                                        ' is used when it starts with 0x. A title with neither
                                        ' gives an empty name, which hides the entry.
                                        Case MelriZa.CtrlTypeEnum.CTRL_LED, MelriZa.CtrlTypeEnum.CTRL_IMAGE_MIRRORING

                                            UnicoFactoryName = CalibrationWindowLoader.ExtractParenthesizedText(DisplayWindowManager.CurrentWindow.CustomTitle)
                                            If UnicoFactoryName = "" Then
                                                ' UCase before StartsWith("0X") accepts both the 0x
                                                ' and 0X prefixes, while the assigned title keeps
                                                ' its original case.
                                                If UCase(DisplayWindowManager.CurrentWindow.CustomTitle).StartsWith("0X") Then
                                                    UnicoFactoryName = DisplayWindowManager.CurrentWindow.CustomTitle
                                                End If
                                            End If

                                        ' Every other control type takes the factory name of its
                                        ' variable source through VarAddressAndSize.VarSource.
                                        Case Else
                                            UnicoFactoryName = DisplayWindowManager.CurrentWindow.VarAddressAndSize.VarSource.FactoryName

                                    End Select
                                    ' An empty reference name leaves nothing to match, so the
                                    ' entry is hidden without scanning the selection.
                                    If (UnicoFactoryName <> "") Then
                                        ' Reuses the ctrl variable from the scans above, and only
                                        ' selected controls are compared.
                                        For Each ctrl In DisplayState.ControlCache(WindowIndex).Values
                                            If ctrl.Selected Then
                                                'ControlloComando esterno
                                                Select Case ctrl.tipo

                                                    ' A selected device control ends the scan and hides
                                                    ' the entry, whatever the other controls match.
                                                    Case MelriZa.CtrlTypeEnum.CTRL_DEVICE
                                                        FALSOALLARMEFACTORYNAME = False
                                                        Exit For

                                                    ' LED and image-mirroring controls are compared on a
                                                    ' title-derived name, built with the same
                                                    ' parentheses-or-0x rule as the reference.
                                                    Case MelriZa.CtrlTypeEnum.CTRL_LED, MelriZa.CtrlTypeEnum.CTRL_IMAGE_MIRRORING

                                                        Dim ctrlcustomtitle As String

                                                        ctrlcustomtitle = CalibrationWindowLoader.ExtractParenthesizedText(ctrl.CustomTitle)
                                                        If ctrlcustomtitle = "" Then
                                                            If UCase(ctrl.CustomTitle).StartsWith("0X") Then
                                                                ctrlcustomtitle = ctrl.CustomTitle
                                                            End If
                                                        End If
                                                        ' A mismatch on either the upper-cased variable name
                                                        ' or the title-derived name clears the flag. The
                                                        ' name itself is compared without the ToUpper
                                                        ' applied to the variable names.
                                                        If (ctrl.DbMisCompleto_get.ToUpper <> DbMisCompleto.ToUpper) Or
                                               (ctrlcustomtitle <> UnicoFactoryName) Then
                                                            'ControlloDbmisType
                                                            'ControlloFactoryName
                                                            FALSOALLARMEFACTORYNAME = False
                                                            Exit For
                                                        End If

                                                    ' The remaining types compare the factory name of
                                                    ' their variable source directly with the reference.
                                                    Case Else

                                                        If (ctrl.DbMisCompleto_get.ToUpper <> DbMisCompleto.ToUpper) Or
                                               (ctrl.VarAddressAndSize.VarSource.FactoryName <> UnicoFactoryName) Then
                                                            'ControlloFactoryName
                                                            FALSOALLARMEFACTORYNAME = False
                                                            Exit For
                                                        End If

                                                End Select

                                            End If
                                        Next
                                        ' The accumulated result reaches the menu only here. This
                                        ' item's Enabled state is set later from the edit flag.
                                        If FALSOALLARMEFACTORYNAME Then
                                            DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = True
                                        Else
                                            DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False

                                        End If
                                    Else
                                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                                    End If
                                Else
                                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                                End If
                            Else
                                DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                            End If
                        Else
                            DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                        End If
                    Else
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                    End If

                    ' SELECT and its select-all sub-item are shown whenever HasControls reports
                    ' controls, independent of the selection.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = HasControls()

                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = HasControls()

                    ' With editing on, the selection sub-items are enabled. The stacked-objects,
                    ' external-objects and resize-window entries are enabled from the Boolean
                    ' results of SelectStackedControls and ComputeFitRatio, which therefore run on
                    ' every refresh in this state.
                    If (DisplayState.FormStates(WindowIndex).Modifica_Abilitata) Then
                        Dim newratio As Single
                        ' newratio starts at 1 and is passed to both ComputeFitRatio calls.
                        newratio = 1
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Enabled = True
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Enabled = True
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Enabled = True

                        ' The Boolean returned by SelectStackedControls(True) becomes the Enabled
                        ' state of the hidden-objects entry.
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = (SelectStackedControls(True))
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = (ComputeFitRatio(True, False, newratio))
                        ' Only the second argument, True instead of False, separates the
                        ' resize-window check from the external-objects check.
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = (ComputeFitRatio(True, True, newratio))

                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Enabled = True
                        ' Reset-to-original-size is enabled only when UguaglianzaTollerante does
                        ' not report BackGroungControls_Ratio equal to 1 within 0.00000001. A
                        ' ratio of 0.8 is 0.2 away from 1, far beyond that tolerance, so the entry
                        ' would be enabled; a ratio of exactly 1 leaves it disabled.
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE").Enabled = (DisplayState.FormStates(WindowIndex).Modifica_Abilitata) And (Not (UguaglianzaTollerante(DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1, 0.00000001)))
                    Else

                        ' With editing off, every selection and geometry action is disabled but
                        ' stays visible.
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Enabled = False
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Enabled = False
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Enabled = False

                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = False
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE").Enabled = False
                    End If

                    ' With no selection or with editing off, copy, delete and reset properties are
                    ' disabled, and TagEditorDisabilita is called. The properties entry can still
                    ' be enabled for a selection on a window that is not frozen.
                    If (HasSelection() = False Or DisplayState.FormStates(WindowIndex).Modifica_Abilitata = False) Then

                        ' gestione tag editor
                        TagEditorDisabilita()

                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = False

                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = False

                        If HasSelection() And Not (DisplayState.FormStates(WindowIndex).Frozen) Then
                            ' HasSelectedOfType is queried with 4, 5 and 1. A selection holding 1
                            ' together with 4 or 5 disables properties, and its label becomes the
                            ' base text, a space, and the incompatibility text. For example, types
                            ' 1 and 5 selected gives the disabled suffixed label, while type 4
                            ' alone gives the plain enabled label.
                            If ((HasSelectedOfType(4)) Or (HasSelectedOfType(5))) And (HasSelectedOfType(1)) Then
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing) & " " & MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES_INCOMPATIBLE_CONTROLS", Nothing)
                            Else
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = True
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                            End If
                        Else
                            ' Without a selection, or on a frozen window, the entry is disabled
                            ' and its label is reset to the plain text.
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                        End If


                    Else


                        ' Selection with editing on. This repeats the geometry and selection
                        ' enabling of the edit-on block above and also enables move, copy, delete
                        ' and reset properties.
                        Dim newratio As Single
                        newratio = 1
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Enabled = True
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = (SelectStackedControls(True))
                        DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = (ComputeFitRatio(True, False, newratio))

                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = (ComputeFitRatio(True, True, newratio))

                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESETCONTROLSORIGINALSIZE").Enabled = (DisplayState.FormStates(WindowIndex).Modifica_Abilitata) And (Not (UguaglianzaTollerante(DisplayState.FormStates(WindowIndex).BackGroungControls_Ratio, 1, 0.00000001)))

                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = True
                        ' Same incompatible-type rule as in the other branch, but here the frozen
                        ' flag is not consulted.
                        If ((HasSelectedOfType(4)) Or (HasSelectedOfType(5))) And (HasSelectedOfType(1)) Then
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing) & " " & MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES_INCOMPATIBLE_CONTROLS", Nothing)
                        Else
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = True
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                        End If

                        If TryGetSelectionColor() Then

                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = True
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = True
                        Else
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
                        End If


                        ' In display mode, both outcomes of the selection and edit test call
                        ' TagEditorDisabilita.
                        TagEditorDisabilita()
                    End If

                    ' Undo and redo are forced off when DataModified is false. When it is true,
                    ' they keep the state the enable loop or earlier calls left them in.
                    If Not DataModified Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled = False
                    End If

                ' Calibration mode hides the free-form creation and layout items. Which
                ' calibration entries appear depends on whether the window has objects and, if it
                ' has, on the type of the first matching control in the cache.
                Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), ToolStripMenuItem).Checked = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_TEXT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEASURE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LED").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_POT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_GAUGE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYADDRESS").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYDUMP").Visible = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ALIGNMENT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_DATABASE").Visible = False
                    ' Logging stays available in this mode; comparator-type windows below replace
                    ' its label.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Visible = True

                    ' Select-all follows HasControls, while the stacked and external object
                    ' actions are hidden in this mode.
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = HasControls()
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = False


                    ' An empty window (QuantitaOggettiFinestra = 0) offers the calibration
                    ' creation entries. Curve and map appear only while ActiveTabTracker.DbOpened
                    ' is true, and the single value always appears.
                    If (DisplayState.FormStates(WindowIndex).QuantitaOggettiFinestra = 0) Then
                        'visibile abilitato DB
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = (ActiveTabTracker.DbOpened)
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = (ActiveTabTracker.DbOpened)
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = True
                        ' An empty window shows no select or delete entries, and the sampling
                        ' entries are hidden regardless of the scan flags.
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False


                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False

                    Else
                        ' The first control whose type matches a case below decides the menu and
                        ' ends the loop; controls of other types are passed over. With mixed
                        ' types, the cache's enumeration order picks the winner. If no control has
                        ' a listed type, none of these settings are applied.
                        For Each ctrl In DisplayState.ControlCache(WindowIndex).Values
                            Select Case ctrl.tipo

                                ' Button windows can add a calibration value and, with editing on,
                                ' delete the selection. The value entry's enabled state follows
                                ' the edit flag.
                                Case MelriZa.CtrlTypeEnum.CTRL_CHECKBUTTON, MelriZa.CtrlTypeEnum.CTRL_PUSHBUTTON

                                    ' Shows the separator that the common calibration steps above
                                    ' had hidden.
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True 'separatore
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = True
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False

                                    ' Delete is made visible only with editing on. With editing
                                    ' off it is disabled, and its visibility is left as it was.
                                    If (DisplayState.FormStates(WindowIndex).Modifica_Abilitata) Then
                                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Enabled = True
                                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True
                                        If (HasSelection()) Then
                                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True
                                        Else
                                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = False
                                        End If
                                    Else
                                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Enabled = False
                                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = False
                                    End If

                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraSampling)
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraCampioneVariabili)

                                    Exit For
                                ' Comparator and routine-activator windows keep delete, logging
                                ' and sampling handling. The creation, selection, enable-switch
                                ' and resize entries are hidden.
                                Case MelriZa.CtrlTypeEnum.CTRL_COMPARATOR, MelriZa.CtrlTypeEnum.CTRL_ROUTINE_ACTIVATOR


                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True
                                    ' Delete is enabled here without checking the selection or the
                                    ' edit flag.
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True 'separatore
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False
                                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = False
                                    ' The logging label is replaced by the instant-log text. No
                                    ' other branch of this method sets this label, so the
                                    ' replacement persists on later refreshes unless other code
                                    ' changes it.
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_INSTANTLOGENABLE", Nothing)

                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraSampling)
                                    ' The value-list sampling entry is hidden for these types even
                                    ' when MostraCampioneVariabili is true.
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False


                                    Exit For
                                ' Hysteresis and zero comparators get exactly the same menu as the
                                ' comparator case above.
                                Case MelriZa.CtrlTypeEnum.CTRL_HISTERESIS_COMPARATOR, MelriZa.CtrlTypeEnum.CTRL_ZERO_COMPARATOR

                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True

                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True 'separatore
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False
                                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Text = MdiController.GetLocalizedText("frmWinEditor", "WINEDITOR_POPUP_INSTANTLOGENABLE", Nothing)


                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not (BitSequenceHelper.IsBusyCheckEnabled) And MostraSampling)
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False

                                    Exit For


                            End Select


                        Next


                    End If


                    ' After the per-type choice, the alignment, move, copy and reset entries are
                    ' hidden for every calibration window.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ALIGNMENT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = False


                    ' Every selection sub-item except select-all is hidden. Select-all keeps the
                    ' visibility set from HasControls, unless a type case above hid it or the
                    ' whole SELECT entry.
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = False
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
                    DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False

                    ' Chart, sort, properties and colour are unavailable in calibration mode.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Visible = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False

            End Select

            ' Applied last, so it overrides every mode branch. When GetChildKind() returns
            ' anything other than 0, the alignment, resize and stacked or external selection
            ' entries are hidden.
            If GetChildKind() <> 0 Then


                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ALIGNMENT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SHRINKANDSTRETCHCONTROLS").Visible = False

                DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
                DirectCast(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False
            End If

        End Sub


    End Class
End Namespace
