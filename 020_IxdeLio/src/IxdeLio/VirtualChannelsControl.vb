' Hosts the editor page for a device's virtual channels: a SuperGrid (VIRTUALCHANNELS_ALL) bound
' through VirtualChannelsNavigator to the VirtualChannels table of the active device's
' DeviceDataSet, plus a property bar (VirtualChannelsBar) that edits the current row. Edits made
' in the bar come back through one event handler, which writes the row via CalibrationImporter,
' revalidates it and refreshes the bar. Grid edits, appends, deletions, inheritance, sorting and
' imports from another device file write the DataTable directly. Many write paths bracket their
' work with SaveSuperGridState and RestoreSuperGridState and end with UpdateChangeFlagAndRefresh.
' Shared flags coordinate these steps: EditorFlagFillingControls, EditorFlagUpdatingRows and
' ShowDetails, and two fields park a row position until DataBindingComplete applies it.
Option Explicit On
Option Strict On

Imports ECTDbClassLibrary
Imports LandaVik
Imports IxneLor
Imports IxneLor.CreaFinestraModule
Imports IxneLor.FormAndControlModule
Imports GallaNor
Imports ECTDbClassLibrary.IxdeLioSharedFunctionsModule
Imports ECTDbClassLibrary.CymeTix
Imports ValnoTix.Types
Imports System.IO
Imports System.Linq
Imports LandaVik.LorneNex
Imports RemoteDeviceManagementInterface
Imports DevComponents.DotNetBar.SuperGrid

Namespace IxdeLio
Partial Public Class VirtualChannelsControl
    ''' <summary>
    ''' Set by AppendVirtualChannels and consumed once by the next DataBindingComplete, which
    ''' scrolls the grid to the end and makes the last row current. It is reset there before
    ''' scrolling, so a later rebind does not repeat the jump.
    ''' </summary>
    Private scrollToBottomPending As Boolean = False
    ''' <summary>
    ''' Row index to restore after a deletion, or -1 for none. DeleteVirtualChannels sets it before
    ''' removing rows and resets it to -1 if nothing was removed. DataBindingComplete reads it once,
    ''' clamps it to the shortened list and clears it.
    ''' </summary>
    Private pendingPosition As Integer = -1
    ''' <summary>
    ''' Builds the property bar once: localized tool tips, the group table and the embedded scaling
    ''' selector, then subscribes to the bar's event last, so no edit can arrive before every group
    ''' is in place. The integer key given to each propertyItem is the item index that the event
    ''' handler and the ChangeItem calls use later (20, 22, 25, 33, 53 and so on), so renumbering an
    ''' item here means renumbering those uses too.
    ''' </summary>
    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' The search box's PreviewKeyDown goes through CalibrationImporter.AllowInputKeyOnPreview
        ' before the KeyDown handler below, which starts a search on Enter.
        AddHandler RICERCATO_VirtualChannel.Control.PreviewKeyDown, AddressOf DeviceCalibration.CalibrationImporter.AllowInputKeyOnPreview
        RICERCATO_VirtualChannel.ToolTipText = DeviceCalibration.CalibrationImporter.LanguageCode
        DeviceCalibration.CalibrationImporter.ApplyTabOrderScheme(Me)
        ' Loads the localized captions for this control from the frmDeviceEditor section; every
        ' VoceDiDatabaseMenu lookup below reads labels from the same section by key.
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, Me, "frmDeviceEditor", True)


        Me.VirtualChannelsNavigator_DeleteItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_DELETE")
        Me.VirtualChannelsNavigator_AddNewItem.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_CHANNEL_APPEND")
        Me.VirtualChannelsNavigator_CompleteWithDevice.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_ADD_FROM_ANOTHER_DEVICE")
        Me.cerca.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT35")
        Me.Filterlabel.ToolTipText = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "FILTER")

        ' PROPERTY
        VirtualChannelsBar.Init(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_PROPERTYMAINBAND"), 1, Generico.contextMenuTableAsDictionary)

        ' Group keys 0, 1, 2, 3, 5, 6 and 7 are used, and key 4 is not added. Each group wraps a
        ' Dictionary of propertyItem keyed by item index.
        Dim propertyGroupsTable_VirtualChannels As New Dictionary(Of Integer, propertyGroup)
        Dim lgrp As Dictionary(Of Integer, ValnoTix.Types.propertyItem)
        'Gruppo Main
        Dim lItems As New Dictionary(Of Integer, propertyItem)
        ' Items 80 and 81 show the ID and Formula columns. The first propertyItem argument is the
        ' DataRow column name that the event handler later passes to SaveTextValue.
        lItems.Add(80, New propertyItem("ID", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ID"), PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN))
        lItems.Add(81, New propertyItem("Formula", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_FORMULA"), PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL, Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN))
        lgrp = lItems
        propertyGroupsTable_VirtualChannels.Add(0, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAINPROPERTYGROUP"), lgrp, True, True))
        'Gruppo Names
        lItems = New Dictionary(Of Integer, propertyItem)
        ' Column names in this group carry the selected language number. With
        ' extern_Selected_Language = 2, Str(2) yields " 2", Trim removes the leading blank, and
        ' the items use VarNameL2 and DescL2. The language is read only when the control is
        ' constructed.
        lItems.Add(15, New propertyItem("VarNameL" & Trim(Str(Generico.SharedVars.extern_Selected_Language)), VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DISPLAYID"), (PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL), Nothing, "", Nothing, True, True))
        lItems.Add(16, New propertyItem("DescL" & Trim(Str(Generico.SharedVars.extern_Selected_Language)), VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_DESCRIPTION"), (PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL), Nothing, "", Nothing, True, True))
        ' The last argument of the ASAPName item comes from Device_da_editare_compatibile_ASAP_3
        ' of the device that is active at construction; it is evaluated once, here.
        lItems.Add(17, New propertyItem("ASAPName", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ASAP3"), (PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL), Nothing, "", Nothing, True, DeviceContext.ActiveDevice.CurrentDevice.Device_da_editare_compatibile_ASAP_3))
        lgrp = lItems
        propertyGroupsTable_VirtualChannels.Add(1, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NAMESPROPERTYGROUP"), lgrp, True, True))

        'Gruppo Eng
        lItems = New Dictionary(Of Integer, propertyItem)
        Dim sovingLimitName As String = ""
        ' The scaling item is a DYNAMIC item that hosts an EditSelectScalingAndFormulaRowControl.
        ' Only its SelectScaling and EditScalingOrFormula buttons stay visible, and those child
        ' names are the currentItem values the event handler tests under VirtualChannel_ScalingID.
        Dim sovingLimitNameEditForml As ValnoTix.EditSelectScalingAndFormulaRowControl
        sovingLimitNameEditForml = New ValnoTix.EditSelectScalingAndFormulaRowControl
        sovingLimitNameEditForml.Name = "VirtualChannel_ScalingID"
        ' Scales the name box font by the bar's FontScale so the embedded control matches the
        ' bar's text size. For example, a 9-point font with FontScale 1.5 becomes 13.5 points.
        sovingLimitNameEditForml.ScalingFormula_Name.Font = New Font(sovingLimitNameEditForml.ScalingFormula_Name.Font.FontFamily, sovingLimitNameEditForml.ScalingFormula_Name.Font.Size * VirtualChannelsBar.FontScale)
        sovingLimitNameEditForml.ScalingFormula_Name.Text = sovingLimitName
        sovingLimitNameEditForml.SelectFormula.Visible = False
        sovingLimitNameEditForml.SelectScaling.Visible = True
        sovingLimitNameEditForml.EditScalingOrFormula.Visible = True
        Me.ToolTip1.SetToolTip(sovingLimitNameEditForml.EditScalingOrFormula, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_GO_TO_SCALING_FORMULA"))
        Me.ToolTip1.SetToolTip(sovingLimitNameEditForml.SelectScaling, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "BUTTON_COMMON_SCALING_LIST"))
        ' Item 20 is the index that Search_Scaling_Code passes to ChangeItem after a scaling is
        ' chosen.
        lItems.Add(20, New propertyItem("VirtualChannel_ScalingID", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_SCALINGID"), (PROPERTYCONTROL_ITEMTYPE.DYNAMIC), sovingLimitNameEditForml, Nothing, Nothing, True, True))
        ' Items 22 (MinGraph) and 25 (MaxGraph) get scale conversion in the event handler and are
        ' rewritten by RefreshMinMaxItems.
        lItems.Add(22, New propertyItem("MinGraph", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MINCUST"), PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL, Nothing, "", Nothing, True, True))
        lItems.Add(25, New propertyItem("MaxGraph", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_MAXCUST"), PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL, Nothing, "", Nothing, True, True))
        propertyGroupsTable_VirtualChannels.Add(2, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ENGPROPERTYGROUP"), lItems, True, True))

        'Gruppo Ui
        lItems = New Dictionary(Of Integer, propertyItem)
        ' Item 33 is refreshed by RefreshFormatItem when revalidation reports a change.
        lItems.Add(33, New propertyItem("Format", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT24"), (PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL), Nothing, "", Nothing, True, True))
        lItems.Add(34, New propertyItem("Unit", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT25"), (PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL), Nothing, "", Nothing, True, True))
        lgrp = lItems
        propertyGroupsTable_VirtualChannels.Add(3, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_UIPROPERTYGROUP"), lgrp, True, True))

        'Gruppo Online
        lItems = New Dictionary(Of Integer, propertyItem)
        ' Item 52 is a section title with an empty column name. The event handler ignores items
        ' whose Name is empty, so this item never writes to the row.
        lItems.Add(52, New propertyItem("", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "TXT18"), (PROPERTYCONTROL_ITEMTYPE.SECTION_TITLE), Nothing, "", Nothing, False, True, Color.White, Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))))
        ' Item 53 is a button with an empty column name. The event handler intercepts index 53
        ' before the Name check and runs RefreshChannelBar on Click.
        lItems.Add(53, New propertyItem("", "", (PROPERTYCONTROL_ITEMTYPE.SetButton), Nothing, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "CMD15"), Nothing, True, True))
        lgrp = lItems
        propertyGroupsTable_VirtualChannels.Add(5, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_ONLINEPROPERTYGROUP"), lgrp, True, True))

        'Gruppo Ev
        lItems = New Dictionary(Of Integer, propertyItem)
        ' Open is a CHECKBOX item. Its value arrives as an Object, which the handler converts with
        ' CBool and writes only when it differs from the stored Boolean.
        lItems.Add(61, New propertyItem("Open", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_OPENVARIABLE"), (PROPERTYCONTROL_ITEMTYPE.CHECKBOX), Nothing, False, Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, VoceDiDatabaseMenu(Generico.SharedVars, "ToolTip", "OPENVARIABLE")))

        lgrp = lItems
        propertyGroupsTable_VirtualChannels.Add(6, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_EVPROPERTYGROUP"), lgrp, True, True))
        'Gruppo note
        lItems = New Dictionary(Of Integer, propertyItem)
        ' Notes is a TEXT_LARGE item and goes through the same text-saving path as the label
        ' items.
        lItems.Add(70, New propertyItem("Notes", VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_C_NOTES"), (PROPERTYCONTROL_ITEMTYPE.TEXT_LARGE), Nothing, "", Nothing, True, True, Color.Empty, Color.Empty, -1, Double.NaN, Double.NaN, VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "DOUBLE_CLICK_TO_EDIT")))
        lgrp = lItems
        propertyGroupsTable_VirtualChannels.Add(7, New propertyGroup(VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LABEL_CH_NOTESGROUP"), lgrp, True, True))

        ' Items and groups are registered in a single call after all dictionaries are complete.
        ' The event subscription on the next line depends on this order.
        VirtualChannelsBar.AddGroups(propertyGroupsTable_VirtualChannels)
        AddHandler VirtualChannelsBar.SomethingHasHappened, AddressOf VirtualChannelsBar_SomethingHasHappened
    End Sub
    ''' <summary>
    ''' Single entry point for every property-bar edit. GetLatestEventAttributes fills in which
    ''' group, item, child control and event fired, plus the new value. The handler then dispatches
    ''' on these: item 53 refreshes the channel bar, and any other item with a non-empty Name that
    ''' is Enabled is written to the current virtual-channel row according to its PropertyItemType.
    ''' After a write the row may be revalidated, and finally the detail panel is redrawn. If there
    ''' is no current row, the handler does nothing at all.
    ''' </summary>
    Private Sub VirtualChannelsBar_SomethingHasHappened(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim PropertiesControl As ValnoTix.PropertyControl
        PropertiesControl = CType(sender, ValnoTix.PropertyControl)
        Dim currIG As Integer = 0, currIP As Integer = 0, currentItem As String = "", currentButton As String = ""
        Dim currentValue As Object = Nothing, currentCI As propertyGroup = Nothing, currentItemModel As propertyItem = Nothing
        Dim row As DataRow, ch_recommanded As Boolean
        ' The row is fetched before the event attributes are read. Without a current row the event
        ' is dropped, so no edit in the bar can create a row.
        row = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
        If row Is Nothing Then Exit Sub
        PropertiesControl.GetLatestEventAttributes(currIG, currentCI, currIP, currentItemModel, currentItem, currentButton, currentValue)
        Dim tmpc As Color = SystemColors.WindowText
        Dim tmpControlHasErrror As Boolean = False
        ' Captured before any write is made; the revalidation further down runs only when this
        ' value is above -1.
        Dim pointdigit As Integer = DeviceCalibration.CalibrationImporter.GetCurrentPosition()
        Select Case currIP
            Case 53
                Select Case currentItem
                    Case "Button"
                        Select Case currentButton
                            Case "Click"
                                EcuDeviceSync.DeviceChannelSync.RefreshChannelBar()
                        End Select
                End Select
            Case Else
                ' Uses And rather than AndAlso, so Enabled is read even when Name is empty, and
                ' both conditions must hold. Items 52 and 53 have empty names and never reach the
                ' writes below.
                If currentItemModel.Name <> "" And currentItemModel.Enabled Then
                    Select Case currentItemModel.PropertyItemType
                        Case PROPERTYCONTROL_ITEMTYPE.SHOW_LABEL, PROPERTYCONTROL_ITEMTYPE.TEXT_LARGE
                            Dim currentText As String = CStr(currentValue)
                            Select Case currentItemModel.Name
                                Case "Notes"
                                    DeviceCalibration.CalibrationImporter.SaveTextValue(row, currentItemModel.Name, currentText, True, tmpc, tmpControlHasErrror, False, False)
                                Case "MinGraph", "MaxGraph"
                                    ' MinGraph and MaxGraph go through a round trip in a
                                    ' ScaleConverter built from the values in the CanDatiG1,
                                    ' CanDatiO1, CanDatiG2 and CanDatiO2 boxes (Val gives 0 for
                                    ' non-numeric text). The typed text is parsed with
                                    ' ValVirgoleDouble and converted back to its original-domain
                                    ' value, then scaled forward again. Replace turns a comma
                                    ' produced by ToString into a point before the text is stored.
                                    Dim sc As New GallaNor.ScaleConverter(Val(Me.CanDatiG1.Text), Val(Me.CanDatiO1.Text), Val(Me.CanDatiG2.Text), Val(Me.CanDatiO2.Text), 1.0, 0.0, 1, 0, 0, 0, 0)
                                    Dim origValue As Double = sc.IngToIng_Scaled_to_Orig_X_Double(LandaVik.StringModule.ValVirgoleDouble(currentText, False), False)
                                    currentText = sc.IngOrigToScaledIng_X_Double(origValue).ToString.Replace(",", ".")
                            End Select
                            ' SaveTextValue returns True on a successful write, and the bar item
                            ' is updated only in that case.
                            If DeviceCalibration.CalibrationImporter.SaveTextValue(row, currentItemModel.Name, currentText, True, tmpc, tmpControlHasErrror, False, False) Then
                                Select Case currentItemModel.Name
                                    Case "MinGraph", "MaxGraph"
                                        ' For MinGraph and MaxGraph the bar shows the saved value
                                        ' reformatted by NUM_to_STRINGA_decimali_significativi
                                        ' (argument 10, point separator), not the raw scaled text
                                        ' that was stored.
                                        currentText = LandaVik.StringModule.NUM_to_STRINGA_decimali_significativi(Val(currentText), 10, ".")
                                End Select
                                VirtualChannelsBar.ChangeItem(itemEnumIndex:=currIP, value:=currentText)
                            End If

                        Case PROPERTYCONTROL_ITEMTYPE.CHECKBOX
                            Dim lval As Boolean = CBool(currentValue)
                            ' Checkbox edits are dropped unless the device database file is open
                            ' and checked. This Exit Sub also skips the revalidation and the
                            ' detail redraw below.
                            If Not DeviceContext.ActiveDevice.CurrentDevice.TheDeviceDatabaseFileIsOpenAndChecked Then Exit Sub
                            Dim valore As DataRow = row
                            ' Writes only on a real change, so toggling the box back to its stored
                            ' value does not set LogicallyDeclaredChangeFlag. The grid state is
                            ' saved before the DataRow write and restored after the refresh that
                            ' the write triggers.
                            If Convert.ToBoolean(valore(currentItemModel.Name)) <> lval Then
                                DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
                                valore(currentItemModel.Name) = lval
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                                DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
                            End If

                        Case PROPERTYCONTROL_ITEMTYPE.DYNAMIC
                            Select Case currentItemModel.Name
                                Case "VirtualChannel_ScalingID"
                                    Select Case currentItem
                                        Case "EditScalingOrFormula"
                                            Select Case currentButton
                                                Case "Click"
                                                    ' Switches to the Scalings tab and selects the
                                                    ' scaling used by the current row.
                                                    Edit_Scaling_Code()
                                            End Select
                                        Case "SelectScaling"
                                            Select Case currentButton
                                                Case "Click"
                                                    ' The current ID is read with StringaNonNull and
                                                    ' passed ByRef to Search_Scaling_Code, which may
                                                    ' replace it through SelectCalibrationScaling.
                                                    ' Whatever scalingId holds after that call is saved
                                                    ' to the row.
                                                    Dim scalingId As String = LandaVik.StringModule.StringaNonNull(row, "VirtualChannel_ScalingID")
                                                    Search_Scaling_Code(scalingId)
                                                    DeviceCalibration.CalibrationImporter.SaveTextValue(row, currentItemModel.Name, scalingId, True, tmpc, tmpControlHasErrror, False, False)
                                            End Select
                                    End Select
                            End Select
                    End Select
                    ' Revalidation runs only while EditorFlagFillingControls is False and a current position
                    ' exists. Grid and property refreshes follow only if the revalidation reports
                    ' a change.
                    If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
                        If pointdigit > -1 Then
                            ' Both calls receive ElfOriented and the row.
                            ' RicalcolaMinEMaxInRigaCanaleVirtuale also receives the whole
                            ' DeviceDataSet, and the ch_recommanded variable shared by the two
                            ' calls decides whether the refresh block below runs.
                            DeviceContext.ActiveDevice.CurrentDevice.RiesaminaContenutoCampiVirtualChannelsPerUnaRiga(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, row, ch_recommanded)
                            DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanaleVirtuale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, row, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, ch_recommanded)
                            If ch_recommanded Then
                                DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
                                DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
                                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                                DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
                                ' These two refreshes run after the grid state is restored, so the
                                ' bar shows the values that revalidation wrote into the row.
                                RefreshMinMaxItems()
                                RefreshFormatItem()
                            End If
                        End If
                    End If
                    ' Redraws the detail panel after every handled edit of a named, enabled item,
                    ' whether or not SaveTextValue succeeded.
                    DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Does nothing unless the virtual-channel grid is bound. When SelectCalibrationScaling returns
    ''' True, bar item 20 is updated with value, which that call receives ByRef. A False return
    ''' leaves the bar unchanged. tmpP passes Nothing as the control argument of ChangeItem.
    ''' </summary>
    Public Sub Search_Scaling_Code(ByRef value As String)
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
            If DeviceCalibration.CalibrationImporter.SelectCalibrationScaling(value) Then
                Dim tmpP As ValnoTix.EditSelectRowControl = Nothing
                Me.VirtualChannelsBar.ChangeItem(20, tmpP, value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Switches the editor's main tab to TabPageScalings and moves the Scalings navigator to the
    ''' scaling used by the current row. The ID comes from GetScalingId with the VirtualChannel_
    ''' prefix and is compared exactly with each row's ID in binding-source order; the first match
    ''' wins. If no row matches, the tab still changes and the scalings position stays where it was.
    ''' With no current row, or with the grid unbound, the tab does not change.
    ''' </summary>
    Public Sub Edit_Scaling_Code()
        Dim row As DataRow, i As Integer
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
            row = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
            If row Is Nothing Then Exit Sub
            DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.SelectedTab = DeviceEditorHost.EditorStartup.CurrentDescriptor.MainTabs.TabPages("TabPageScalings")
            For i = 0 To DeviceEditorControlRegistry.ControlRegistry.DevCompilerForm.ScalingsNavigator.BindingSource.Count - 1
                ' Rows are read through the BindingSource list, so the index i is a position in
                ' the navigator's current view order, which is what Position expects.
                Dim rowS As DataRow = CType(DeviceEditorControlRegistry.ControlRegistry.DevCompilerForm.ScalingsNavigator.BindingSource.List(i), DataRowView).Row
                If CStr(rowS("ID")) = DeviceCalibration.CalibrationImporter.GetScalingId(row, "VirtualChannel_") Then
                    DeviceEditorControlRegistry.ControlRegistry.DevCompilerForm.ScalingsNavigator.BindingSource.Position = i
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs ELF symbol validation for the VirtualChannels table. The session-wide
    ''' automatic-validation flag is switched on if it was off and mirrored into the descriptor's
    ''' check box; this method never switches it off. The control stays hidden from before the
    ''' validation run until the grid state is restored.
    ''' </summary>
    Private Sub VirtualChannelsEnableValidation_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag Then
            Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag = True
            DeviceEditorHost.EditorStartup.CurrentDescriptor.AutomaticValidationIsEnabledDuringCurrentSession.Checked = Generico.SharedVars.AutomaticValidationIsEnabledDuringCurrentSessionFlag
        End If
        Dim Position As Integer
        Position = DeviceCalibration.CalibrationImporter.GetCurrentPosition()
        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
        Me.Visible = False
        Dim dtcreation As Date
        Dim fullelfesname As String
        ' The returned full name is passed to the validation run, and dtcreation is filled in by
        ' the same call.
        fullelfesname = DeviceContext.ActiveDevice.CurrentDevice.GetCompletoELFESTNameAndData(dtcreation)
        Dim albo As Boolean = False
        ElfSymbolValidation.ElfValidationWorkflow.RunWithControlsDisabled(fullelfesname, False, "VirtualChannels", albo)
        DeviceCalibration.CalibrationImporter.RefreshChannelsGroups()
        ' After validation the last row becomes current, not the position read earlier. An empty
        ' list leaves the position unchanged.
        If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
            VirtualChannelsNavigator.BindingSource.Position = VirtualChannelsNavigator.BindingSource.List.Count - 1
        End If
        DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
        Me.Visible = True
    End Sub

    Private Sub VirtualChannelsNavigator_AddNewItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VirtualChannelsNavigator_AddNewItem.Click
        AppendVirtualChannels()
    End Sub

    Private Sub VirtualChannelsNavigator_DeleteItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VirtualChannelsNavigator_DeleteItem.Click
        DeleteVirtualChannels()
    End Sub

    Private Sub InheritFromChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        InheritFromChannel()
    End Sub

    Private Sub VirtualChannelsNavigator_CompleteWithDevice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VirtualChannelsNavigator_CompleteWithDevice.Click
        ImportVirtualChannelsFromDevice()
    End Sub

    ''' <summary>
    ''' On Enter, searches forward from the row after the current one for the first row in which any
    ''' VarNameL*, DescL*, FactoryName or ID value, upper-cased, matches the escaped search text
    ''' with Like. The search wraps to the start once it reaches the end. With 10 rows and current
    ''' position 7, rows 8 and 9 are tried, then rows 0 through 7. If nothing matches, Position is
    ''' set back to its own value. All other keys are ignored.
    ''' </summary>
    Private Sub RICERCATO_VirtualChannel_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RICERCATO_VirtualChannel.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                Dim cerca As String
                Dim Lista_F_D_Variabile() As String
                cerca = RICERCATO_VirtualChannel.Text
                ReDim Lista_F_D_Variabile(-1)
                Dim append_position As Integer
                append_position = VirtualChannelsNavigator.BindingSource.Position
                Dim currentRowIfo As Integer
                currentRowIfo = append_position
                Dim dtab_order_institutions As DataTable
                ' Works on a ToTable copy of the navigator's DataView, so row indexes follow the
                ' view's current order and can be used directly as BindingSource positions.
                dtab_order_institutions = CType(VirtualChannelsNavigator.BindingSource.DataSource, DataView).ToTable
                Dim dc As DataColumn
                ' Collects the searchable column names once. ReDim(-1) above gave an empty array
                ' with UBound -1, and each name found grows it by one with ReDim Preserve.
                For Each dc In dtab_order_institutions.Columns
                    If dc.ColumnName.StartsWith("VarNameL") _
                    Or dc.ColumnName.StartsWith("DescL") _
                    Or dc.ColumnName = "FactoryName" _
                    Or dc.ColumnName = "ID" _
                    Then
                        ReDim Preserve Lista_F_D_Variabile(UBound(Lista_F_D_Variabile) + 1)
                        Lista_F_D_Variabile(UBound(Lista_F_D_Variabile)) = dc.ColumnName
                    End If
                Next
                ' The search text is trimmed, upper-cased and passed through EscapeLikePattern
                ' before the Like comparison. Each cell value is upper-cased as well, so letter
                ' case does not affect the match.
                cerca = DeviceCalibration.CalibrationImporter.EscapeLikePattern(UCase(Trim(cerca)))
                ' First pass: from the row after the current one to the last row. GoTo ViSposti
                ' leaves both nested loops at the first hit.
                For currentRowIfo = append_position + 1 To dtab_order_institutions.Rows.Count - 1
                    For ns As Integer = 0 To UBound(Lista_F_D_Variabile)
                        Dim confr As String
                        confr = UCase(CStr(dtab_order_institutions.Rows(currentRowIfo)(Lista_F_D_Variabile(ns))))
                        If confr Like cerca Then
                            append_position = currentRowIfo
                            GoTo ViSposti
                        End If
                    Next
                Next
                ' Second pass: wraps from row 0 up to and including the starting row. The upper
                ' bound is evaluated once, before the loop begins, so it is the original position.
                For currentRowIfo = 0 To append_position
                    For ns As Integer = 0 To UBound(Lista_F_D_Variabile)
                        Dim confr As String
                        confr = UCase(CStr(dtab_order_institutions.Rows(currentRowIfo)(Lista_F_D_Variabile(ns))))
                        If confr Like cerca Then
                            append_position = currentRowIfo
                            GoTo ViSposti
                        End If
                    Next
                Next
ViSposti:
                VirtualChannelsNavigator.BindingSource.Position = append_position
        End Select

    End Sub

    ''' <summary>
    ''' These three handlers cast sender to TextBox, so they must be attached only to TextBox
    ''' controls.
    ''' </summary>
    Private Sub ScalingTextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PersoScala(CType(sender, TextBox))
    End Sub
    Private Sub ScalingTextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        TastoScala(CType(sender, TextBox), e)
    End Sub
    Private Sub FlagTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBoxWithFlag(CType(sender, TextBox), DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow())
    End Sub
    ''' <summary>
    ''' On focus loss, passes the text box and the current virtual-channel row to
    ''' ApplyDataRowToTextBox, then recomputes min and max for that row with
    ''' RicalcolaMinEMaxInRigaCanale. The details are redrawn only when that call reports affected.
    ''' Nothing runs while EditorFlagFillingControls is set or when there is no current row.
    ''' </summary>
    Public Sub PersoScala(ByVal ctrl As TextBox)
        Dim row As DataRow, affected As Boolean
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            row = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
            If row Is Nothing Then Exit Sub
            DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBox(ctrl, row)
            If row IsNot Nothing Then
                DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, row, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, affected)
                If affected Then
                    DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Key-driven counterpart of PersoScala: ApplyTextBoxKeyToDataRow also receives the key event,
    ''' and the same min/max recomputation follows.
    ''' </summary>
    Public Sub TastoScala(ByVal ctrl As TextBox, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim row As DataRow, affected As Boolean
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            ' The commit and recomputation happen only on Enter, and only while EditorFlagFillingControls is
            ' False.
            If e.KeyCode = Keys.Enter Then
                row = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
                If row Is Nothing Then Exit Sub
                DeviceCalibration.CalibrationImporter.ApplyTextBoxKeyToDataRow(ctrl, e, row)
                If row IsNot Nothing Then
                    DeviceContext.ActiveDevice.CurrentDevice.RicalcolaMinEMaxInRigaCanale(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, row, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet, affected)
                    If affected Then
                        DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unlike the scaling handlers, these forward every key press and focus loss without a
    ''' current-row check, so CalibrationImporter receives Nothing when no row is current.
    ''' </summary>
    Private Sub TextBox_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            DeviceCalibration.CalibrationImporter.ApplyTextBoxKeyToDataRow(CType(sender, TextBox), e, DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow())
        End If
    End Sub
    Private Sub TextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBox(CType(sender, TextBox), DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow())
        End If
    End Sub
    Private Sub FlagTextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then
            DeviceCalibration.CalibrationImporter.ApplyDataRowToTextBoxWithFlag(CType(sender, TextBox), DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow())
        End If
    End Sub

    Private Sub RefreshChannelBar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        EcuDeviceSync.DeviceChannelSync.RefreshChannelBar()
    End Sub

    ''' <summary>
    ''' Imports virtual channels from another device file. The file dialog repeats until the user
    ''' cancels or picks a readable file that is not the active device's own file and whose
    ''' VirtualChannels table has both ID and Formula columns; any rejected choice reopens the
    ''' dialog. The folder of the accepted file is stored in the LoadExtraVariablesDevice/Directory
    ''' setting and used as the starting folder next time. The descriptor form is disabled while
    ''' ImportFromDataSet copies rows.
    ''' </summary>
    Private Sub ImportVirtualChannelsFromDevice()
        Dim log As New List(Of String)
        Dim tabella_target As String = "VirtualChannels"
        'CARICAMENTO DEL DEVICE DI DESTINAZIONE
        Dim stop_str(0) As String
        Dim DirectoryDatabase As String
        Dim settingFlag As Boolean = False

        DirectoryDatabase = Generico.SharedVars.JalvaNoObj.Carica_SingoloSettaggio(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Generico.SharedVars.MyAlterParameter, Generico.SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", settingFlag)

        ' An empty setting falls back to the ECT data folder with DEVICE appended.
        If DirectoryDatabase = "" Then
            DirectoryDatabase = LandaVik.Folders.GET_Directory_Data_ECT("") & "\DEVICE\"
        End If
        Dim fileSelected As Boolean
        Dim dialogresY As Boolean
        Dim myset As DataSet
        Do
            ' Replace(".XML", ".", "") yields "XML", the extension filter passed to ApriFile. The
            ' chosen path comes back in stop_str(0).
            fileSelected = GallaNor.DialogModule.ApriFile(Generico.SharedVars.CurrentForm, stop_str, Determina_titolo_filedialog(Generico.SharedVars, "OPEN_DEV_TITLE", "STANDARD_OPEN"), "", Replace(".XML", ".", ""), DirectoryDatabase, "", False)
            If Not fileSelected Then Exit Sub
            If UCase(stop_str(0)) <> "" Then
                ' The chosen path and the active device's full path are compared upper-cased, so a
                ' device cannot be imported into itself regardless of letter case; in that case
                ' the loop reopens the dialog.
                If UCase(stop_str(0)) <> UCase(Generico.SharedVars.JalvaNoObj.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(DeviceContext.ActiveDevice.CurrentDevice.IndiceDevice)) Then
                    myset = New DataSet
                    Dim stopataY As Boolean = False
                    Dim readFlag As Boolean = False
                    If Generico.SharedVars.JalvaNoObj.MyRead_GENERAL_MACRO(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, CInt(Generico.SharedVars.MyAlterParameter), myset, stop_str(0), dialogresY, stopataY, readFlag) Then
                        ' When the read sets stopataY, the whole import ends, not just this
                        ' attempt.
                        If stopataY Then myset.Dispose() : Exit Sub
                        If myset.Tables.Contains(tabella_target) Then
                            If myset.Tables(tabella_target).Columns.Contains("ID") _
                                And myset.Tables(tabella_target).Columns.Contains("Formula") Then
                                Dim nabbb As Boolean = False
                                Generico.SharedVars.JalvaNoObj.Salva_Settaggi(Generico.SharedVars.MyRemotableDatabaseManagementInterfaceObj, Generico.SharedVars.MyAlterParameter, Generico.SharedVars.extern_UserName, "LoadExtraVariablesDevice", "Directory", LandaVik.FileModule.GetPath(stop_str(0)), nabbb, False)
                                ' Exit Do is the only way out of the loop other than Exit Sub, so
                                ' myset after the loop always holds an accepted file with ID and
                                ' Formula columns.
                                Exit Do
                            End If
                        End If
                    End If
                    ' A dataset that failed the read or the table and column checks is disposed
                    ' before the dialog opens again.
                    myset.Dispose()
                End If
            End If
        Loop
        log.Add("Start of virtual channel import job: " & Date.Now.ToString)
        log.Add("")
        log.Add("All virtual channels will be imported")
        Dim imported_count As Integer = 0
        Dim imported_IDs As New List(Of String)
        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
        ' Starts at the index of the last existing row, or -1 for an empty table;
        ' ImportFromDataSet adds one for each row it appends.
        Dim backupposition_import As Integer = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables(tabella_target).Rows.Count - 1
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False
        ImportFromDataSet(log, tabella_target, myset, imported_count, imported_IDs, backupposition_import)
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True
    End Sub
    ''' <summary>
    ''' Copies every source VirtualChannels row whose ID is not yet present in the active device,
    ''' builds the import log, then refreshes the editor and reports the count. Each new row starts
    ''' from the target's column defaults and then takes every source column that the target also
    ''' has. Scaling IDs and group IDs get extra handling so the CalibrationScalings and Groups rows
    ''' they refer to exist in the target. Existing IDs are skipped without a log line.
    ''' </summary>
    Private Sub ImportFromDataSet(ByVal log As List(Of String), ByVal tabella_target As String, ByVal myset As DataSet, ByRef imported_count As Integer, ByVal imported_IDs As List(Of String), ByRef backupposition_import As Integer)
        Dim righe_source() As DataRow
        Dim rowN As DataRow
        Dim deviceData As DataSet = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet
        For Each rowR As DataRow In myset.Tables(tabella_target).Rows
            ' The ID is placed inside a quoted Select filter, and RiduciRigheInBaseACase2 then
            ' narrows the matches according to ElfOriented. Only an empty result counts as a new
            ' channel.
            righe_source = deviceData.Tables(tabella_target).Select("(ID = '" & CStr(rowR("ID")) & "')")
            GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(righe_source, "ID", CStr(rowR("ID")), False, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
            If righe_source.Length = 0 Then
                log.Add("")
                log.Add("Adding virtual channel " & CStr(rowR("ID")) & "...")
                rowN = deviceData.Tables(tabella_target).NewRow
                Dim column As DataColumn
                ' Defaults by column type: String takes its DefaultValue or "", Boolean takes its
                ' DefaultValue or False, and any other type takes its DefaultValue or 0. Every
                ' branch assigns a value, so no column stays DBNull before the source values
                ' overwrite the shared ones.
                For Each column In deviceData.Tables(tabella_target).Columns
                    If column.DataType.Name.Equals("String") Then
                        If Not IsDBNull(column.DefaultValue) Then
                            rowN(column.ColumnName) = column.DefaultValue
                        Else
                            rowN(column.ColumnName) = ""
                        End If
                    ElseIf column.DataType.Name.Equals("Boolean") Then
                        If Not IsDBNull(column.DefaultValue) Then
                            rowN(column.ColumnName) = column.DefaultValue
                        Else
                            rowN(column.ColumnName) = False
                        End If
                    Else
                        If Not IsDBNull(column.DefaultValue) Then
                            rowN(column.ColumnName) = column.DefaultValue
                        Else
                            rowN(column.ColumnName) = 0
                        End If

                    End If
                Next
                For Each column In myset.Tables(tabella_target).Columns
                    ' Source columns that the target lacks are ignored. The plain copy happens
                    ' first and is then overwritten below for scaling and group columns.
                    If deviceData.Tables(tabella_target).Columns.Contains(column.ColumnName) Then
                        rowN(column.ColumnName) = rowR(column.ColumnName)
                        ' Any column whose name contains _ScalingID is remapped. The source ID is
                        ' upper-cased and its G1, O1, G2 and O2 are read from the source
                        ' CalibrationScalings table. When the source has no such scaling, the
                        ' values 1, 0, 0 and 1 are used instead.
                        If column.ColumnName.Contains("_ScalingID") Then
                            Dim st As String = CStr(rowR(column.ColumnName)).ToUpper
                            Dim x As DataRow() = myset.Tables("CalibrationScalings").Select("ID='" & st & "'")

                            Dim GScaling1 As Double, OScaling1 As Double, GScaling2 As Double, OScaling2 As Double
                            If x.Length > 0 Then
                                GScaling1 = CDbl(x(0)("G1"))
                                OScaling1 = CDbl(x(0)("O1"))
                                GScaling2 = CDbl(x(0)("G2"))
                                OScaling2 = CDbl(x(0)("O2"))
                            Else
                                GScaling1 = 1
                                OScaling1 = 0
                                GScaling2 = 0
                                OScaling2 = 1
                            End If
                            Dim scaling_setted As String = Nothing
                            Dim scaling_completely_setted As Boolean = False
                            For Each rowS As DataRow In deviceData.Tables("CalibrationScalings").Rows
                                ' The target scan compares IDs with =, against the upper-cased
                                ' form. The first matching ID stops the scan and records whether
                                ' all four parameters are equal.
                                If CStr(rowS("ID")) = st Then
                                    scaling_setted = CStr(rowS("ID"))
                                    If CDbl(rowS("G1")) = GScaling1 And CDbl(rowS("O1")) = OScaling1 And CDbl(rowS("G2")) = GScaling2 And CDbl(rowS("O2")) = OScaling2 Then scaling_completely_setted = True
                                    Exit For
                                End If
                            Next
                            ' When the ID already exists in the target, the target's scaling is
                            ' kept even if its parameters differ, and the log says so. Example:
                            ' source ABC with G1 = 2 against target ABC with G1 = 1 logs the
                            ' difference, and the channel keeps pointing to ABC with G1 = 1.
                            If scaling_setted IsNot Nothing Then
                                log.Add(" Scaling " & st & " exists in the current device")
                                If scaling_completely_setted Then
                                    log.Add("  and the Scalings of the 2 devices have the same parameters")
                                Else
                                    log.Add("  but the Scaling of the imported device has different parameters.")
                                    log.Add("  The parameters of the Scaling of the current device will be used instead.")
                                End If
                                rowN(column.ColumnName) = scaling_setted
                            Else
                                log.Add(" Scaling " & st & " do NOT exist in the current device and will be added to the Scaling list.")
                                ' For a scaling ID new to the target, the target is scanned for a
                                ' scaling with identical parameters only to log a warning. The new
                                ' scaling is added under the source ID either way.
                                For Each rowS As DataRow In deviceData.Tables("CalibrationScalings").Rows
                                    If CDbl(rowS("G1")) = GScaling1 And CDbl(rowS("O1")) = OScaling1 And CDbl(rowS("G2")) = GScaling2 And CDbl(rowS("O2")) = OScaling2 Then
                                        log.Add("  warning error. The Scaling " & CStr(rowS("ID")) & " of the current device has the same parameters as Scaling " & st & " of the imported device")
                                        Exit For
                                    End If
                                Next
                                Dim inserted_scaling As String = st
                                ' The added scaling row gets Type "1" (Trim(Str(1))), an empty
                                ' LimitType, zeros for LimitMode,
                                ' RangeCorrectionModeForEquiSpacedBP and EquiSpacedBPCount, and
                                ' the four parameters. Its other columns keep the table defaults.
                                Dim nrows As DataRow = deviceData.Tables("CalibrationScalings").NewRow()
                                nrows("ID") = inserted_scaling
                                nrows("Type") = Trim(Str(1))
                                nrows("LimitType") = ""
                                nrows("LimitMode") = 0
                                nrows("RangeCorrectionModeForEquiSpacedBP") = 0
                                nrows("EquiSpacedBPCount") = 0
                                nrows("G1") = GScaling1
                                nrows("O1") = OScaling1
                                nrows("G2") = GScaling2
                                nrows("O2") = OScaling2
                                deviceData.Tables("CalibrationScalings").Rows.Add(nrows)
                                rowN(column.ColumnName) = inserted_scaling
                            End If
                        ElseIf column.ColumnName.Contains("GroupID") Then
                            Dim st As String = CStr(rowR(column.ColumnName))
                            Dim gs_xs() As String
                            gs_xs = Split(st, ";")
                            For nokk As Integer = 0 To UBound(gs_xs)
                                If deviceData.Tables("Groups").Select("ID='" & gs_xs(nokk) & "'").Length = 0 Then
                                    Dim ric_gruppoG() As DataRow
                                    Dim rigacounter3 As Integer = 0
                                    ric_gruppoG = New DataRow(0) {}
                                    If myset.Tables.Contains("Groups") Then
                                        ric_gruppoG = myset.Tables("Groups").Select("ID='" & gs_xs(nokk) & "'")
                                        rigacounter3 = ric_gruppoG.Length
                                    ElseIf myset.Tables.Contains("CalibrationGroups") Then
                                        ric_gruppoG = myset.Tables("CalibrationGroups").Select("ID='" & gs_xs(nokk) & "'")
                                        rigacounter3 = ric_gruppoG.Length
                                    End If
                                    If rigacounter3 > 0 Then
                                        Dim nrowG As DataRow = deviceData.Tables("Groups").NewRow()
                                        For Each column2 As DataColumn In deviceData.Tables("Groups").Columns
                                            If ric_gruppoG(0).Table.Columns.Contains(column2.ColumnName) Then nrowG(column2.ColumnName) = ric_gruppoG(0)(column2.ColumnName)
                                        Next
                                        deviceData.Tables("Groups").Rows.Add(nrowG)
                                    End If
                                End If
                            Next
                            rowN(column.ColumnName) = st
                        End If
                    End If
                Next
                ' The new row is added only after every column has been set, and each added ID is
                ' recorded for the caller.
                backupposition_import += 1
                deviceData.Tables(tabella_target).Rows.Add(rowN)
                imported_count += 1
                imported_IDs.Add(CStr(rowR("ID")))
            End If
        Next rowR


        log.Add("")
        log.Add("End of virtual channel import job: " & Date.Now.ToString)
        ' The log is shown every time, including when no channel was added.
        DeviceCalibration.CalibrationImporter.ShowTextFileWithUiLocked(Join(log.ToArray, vbCrLf))


        ' Everything in this block runs only when at least one row was added. All virtual channels
        ' are revalidated, scalings are rebound because new CalibrationScalings rows may exist,
        ' the change flag is set, and the grid moves to the last row.
        If imported_count > 0 Then
            DeviceContext.ActiveDevice.CurrentDevice.RiesaminaContenutoCampiVirtualChannels(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
            DeviceCalibration.CalibrationImporter.BindScalings()
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            ' ExchangeFillingControlsFlag(True) returns the previous flag, which is passed back
            ' after DoNothing, so the flag ends in the state it started in.
            Dim nks As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)
            DeviceCalibration.CalibrationImporter.DoNothing()
            DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(nks)
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            If deviceData.Tables(tabella_target).Rows.Count > 0 Then
                VirtualChannelsNavigator.BindingSource.Position = VirtualChannelsNavigator.BindingSource.List.Count - 1
                DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
            End If

            DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
            DeviceCalibration.CalibrationImporter.RefreshChannelsGroups()
        End If
        Dim pc(1) As String
        pc(0) = Trim(Str(imported_count))
        pc(1) = ""
        ' Message 59 receives the count in pc(0) and is shown even when the count is 0.
        Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, CType(59, Short), pc)
    End Sub


    ''' <summary>
    ''' Wraps InheritFieldsFromChannel in grid state save and restore, plus a detail redraw and a
    ''' refresh.
    ''' </summary>
    Private Sub InheritFromChannel()
        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
        InheritFieldsFromChannel()
        DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
    End Sub

    Private Sub VirtualChannelsControl_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Acts only while the virtual-channel grid is bound and the control is becoming visible;
        ' hiding it does nothing.
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
            If CType(sender, VirtualChannelsControl).Visible Then
                ' When the control becomes visible, the flag is forced to False before the details
                ' are redrawn, if EditorFlagFillingControls is set.
                If DeviceEditorControlRegistry.ControlRegistry.EditorFlagFillingControls Then DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(False)
                DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
            End If
        End If
    End Sub

    Private Sub RICERCATO_VirtualChannel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RICERCATO_VirtualChannel.Click
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
        End If
    End Sub

    ''' <summary>
    ''' Runs UpdateLoggerChannelSizes with the control hidden, then restores the earlier position if
    ''' it is still inside the list, and otherwise moves to the last row. With Position 12 and 10
    ''' rows left, row 9 becomes current. An empty list leaves the position unset and skips the
    ''' detail redraw.
    ''' </summary>
    Private Sub UpdateLoggerSizes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Position As Integer
        Position = DeviceCalibration.CalibrationImporter.GetCurrentPosition()
        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
        Me.Visible = False
        EcuDeviceSync.DeviceChannelSync.UpdateLoggerChannelSizes()
        If Position < VirtualChannelsNavigator.BindingSource.List.Count Then
            VirtualChannelsNavigator.BindingSource.Position = Position
            DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
        Else
            If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
                VirtualChannelsNavigator.BindingSource.Position = VirtualChannelsNavigator.BindingSource.List.Count - 1
                DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
            End If
        End If
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
        Me.Visible = True
    End Sub

    ''' <summary>
    ''' Links the current channel to the single group selected in VIRTUALCHANNELS_AvailableGroups.
    ''' Nothing happens when there are no channels, no available groups, a selection count other
    ''' than one, or when VIRTUALCHANNELS_Groups already lists that ID. UpdateGroupIdFromGrid
    ''' receives the ID to add and an empty ID to remove. Afterwards the remove button is enabled
    ''' only if VIRTUALCHANNELS_Groups has a selected row.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_AggiungiLinkAGruppo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VIRTUALCHANNELS_AggiungiLinkAGruppo.Click
        If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
            If VIRTUALCHANNELS_AvailableGroups.Rows.Count > 0 Then
                If VIRTUALCHANNELS_AvailableGroups.SelectedRows.Count = 1 Then
                    Dim Idgruppo As String
                    Dim GiàLinkatoAlGruppo As Boolean
                    GiàLinkatoAlGruppo = False
                    Idgruppo = CStr(VIRTUALCHANNELS_AvailableGroups.SelectedRows(0).Cells("ID").Value)
                    For i As Integer = 0 To VIRTUALCHANNELS_Groups.Rows.Count - 1
                        If CStr(VIRTUALCHANNELS_Groups.Rows(i).Cells("ID").Value) = Idgruppo Then
                            GiàLinkatoAlGruppo = True
                            Exit For
                        End If
                    Next
                    If GiàLinkatoAlGruppo = False Then
                        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
                        DeviceCalibration.CalibrationImporter.UpdateGroupIdFromGrid(Me.VirtualChannelsNavigator, Me.VIRTUALCHANNELS_Groups, Idgruppo, "")
                        Me.VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = (Me.VIRTUALCHANNELS_Groups.SelectedRows.Count > 0)
                        DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the link handler: the group to unlink is taken from the row of the first selected
    ''' cell in VIRTUALCHANNELS_Groups. It is passed as the ID to remove, with an empty ID to add.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_eliminaLinkAGruppo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VIRTUALCHANNELS_eliminaLinkAGruppo.Click
        If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
            If VIRTUALCHANNELS_Groups.Rows.Count > 0 Then
                If VIRTUALCHANNELS_Groups.SelectedCells.Count > 0 Then
                    DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
                    DeviceCalibration.CalibrationImporter.UpdateGroupIdFromGrid(Me.VirtualChannelsNavigator, Me.VIRTUALCHANNELS_Groups, "", CStr(VIRTUALCHANNELS_Groups.Rows(VIRTUALCHANNELS_Groups.SelectedCells(0).RowIndex).Cells("ID").Value))
                    Me.VIRTUALCHANNELS_eliminaLinkAGruppo.Enabled = (Me.VIRTUALCHANNELS_Groups.SelectedRows.Count > 0)
                    DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for a count, appends that many rows to VirtualChannels through AddChannelRow, selects
    ''' the new rows and lets the user inherit fields into them from an existing channel. The input
    ''' box repeats until the value is between 1 and 100, and cancelling leaves the table untouched.
    ''' The control is hidden while rows are added, and scrollToBottomPending makes the next
    ''' DataBindingComplete move to the last row.
    ''' </summary>
    Private Sub AppendVirtualChannels()
        ' EditorFlagUpdatingRows is held True for the whole append and is cleared on both the cancel path
        ' and the normal path.
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = True
        DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
        Dim buffer As String
        Dim annTy As Boolean
        Dim ds_xx() As String
        Do
            ReDim ds_xx(-1)
            ' The input box is given the characters 0123456789 and the default "1". Val turns
            ' empty text into 0, which the loop condition rejects.
            buffer = Filtered_Gestione_InputBox(Generico.SharedVars, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, 1, ds_xx, "1", "0123456789", annTy, False)
            ' If the user cancels, EditorFlagUpdatingRows is cleared here, because the normal reset at the
            ' end of the method is skipped.
            If annTy Then DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False : Exit Sub
        Loop While Val(buffer) = 0 Or Val(buffer) > 100
        Me.Visible = False
        Dim previousruleCountata As Integer
        Dim previousRuleCount As Integer
        previousruleCountata = VirtualChannelsNavigator.BindingSource.List.Count
        ' Example: 10 rows and an input of 3 give previousruleCountata 10 and previousRuleCount
        ' 12, the grid indexes of the three new rows.
        previousRuleCount = VirtualChannelsNavigator.BindingSource.List.Count + CInt(Val(buffer)) - 1
        For opdp As Integer = 1 To CInt(Val(buffer))
            ' Each appended row is built from the same fixed argument list.
            Dim RowIndex As Integer = CalibrationData.CalibrationRowHelper.AddChannelRow(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels"), "", "", "", "", "", 1, 1, "", "", 0, 0.0, "", 0, 1, False, 0, True, "", False, False, False, False)
        Next
        ' True only when the list holds more rows than were just added, that is, when an earlier
        ' channel exists to inherit from. The first visible column's cell of each new row is
        ' selected, because InheritFieldsFromChannel works from PrimaryGrid.SelectedCells.
        If VirtualChannelsNavigator.BindingSource.List.Count - Val(buffer) > 0 Then
            VIRTUALCHANNELS_ALL.PrimaryGrid.ClearSelectedCells()
            VIRTUALCHANNELS_ALL.PrimaryGrid.ClearSelectedRows()
            For i As Integer = previousruleCountata To previousRuleCount
                CType(VIRTUALCHANNELS_ALL.PrimaryGrid.Rows(i), GridRow).Cells(VIRTUALCHANNELS_ALL.PrimaryGrid.FirstVisibleColumn.ColumnIndex).IsSelected = True
            Next
            InheritFieldsFromChannel()
        End If
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        DeviceCalibration.CalibrationImporter.RefreshChannelsGroups()
        ' In ELF-oriented mode the refresh runs a second time.
        If DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        End If
        scrollToBottomPending = True
        Me.Visible = True
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False
    End Sub
    ''' <summary>
    ''' Deletes channels in one of two modes. Without ElfOriented only the last row may be deleted:
    ''' any other current row produces message 29 and nothing changes, and
    ''' DeleteCurrentVirtualChannel asks for confirmation. With ElfOriented, every row touched by a
    ''' selected cell or selected row is collected once and deleted after a single Yes/No
    ''' confirmation that shows the count. Comparing the table's row count before and after detects
    ''' a refused confirmation; in that case the grid state is restored and nothing is refreshed.
    ''' </summary>
    Private Sub DeleteVirtualChannels()
        Dim Position As Integer
        If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
            Position = DeviceCalibration.CalibrationImporter.GetCurrentPosition()
            If Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                If Position <> VirtualChannelsNavigator.BindingSource.List.Count - 1 Then
                    Dim ts() As String = {""}
                    Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 29, ts)
                    Exit Sub
                End If
            End If
            DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = True
            DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
            Dim newPosition As Integer
            newPosition = Position
            Dim rowsBefore As Integer = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows.Count
            If Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                ' pendingPosition is set before the removal so DataBindingComplete can pick it up
                ' afterwards.
                Me.pendingPosition = newPosition
                DeleteCurrentVirtualChannel()
            Else
                Dim selectedid As String = ""
                Dim selectedrows As New List(Of DataRow)
                ' A row can be reached through several selected cells and also through
                ' SelectedRows. The List check keeps each DataRow once, so the count in the
                ' message is the number of distinct rows.
                For Each selectedcell As GridCell In VIRTUALCHANNELS_ALL.PrimaryGrid.SelectedCells
                    Dim row As DataRow = CType(selectedcell.GridRow.DataItem, DataRowView).Row
                    If Not selectedrows.Contains(row) Then
                        selectedrows.Add(row)
                        selectedid &= CStr(row("ID"))
                    End If
                Next
                For Each selectedcell As GridRow In VIRTUALCHANNELS_ALL.PrimaryGrid.SelectedRows
                    Dim row As DataRow = CType(selectedcell.DataItem, DataRowView).Row
                    If Not selectedrows.Contains(row) Then
                        selectedrows.Add(row)
                        selectedid &= CStr(row("ID"))
                    End If
                Next
                selectedid &= vbCrLf
                Dim deleterulecaption(-1) As String
                ReDim Preserve deleterulecaption(0)
                deleterulecaption(0) = CStr(selectedrows.Count)

                If Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, deleterulecaption) = MsgBoxResult.Yes Then
                    Me.pendingPosition = newPosition
                    For Each selectrow As DataRow In selectedrows
                        ' Rows already marked Deleted are skipped, because calling Delete on a
                        ' deleted DataRow throws.
                        If selectrow.RowState <> DataRowState.Deleted Then
                            selectrow.Delete()
                        End If
                    Next
                    ' AcceptChanges removes the rows marked Deleted from the table, so the
                    ' row-count check below sees the drop.
                    DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").AcceptChanges()
                End If
            End If
            ' An unchanged row count means the user answered No. The parked position is cleared so
            ' DataBindingComplete does not move the grid.
            If DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows.Count = rowsBefore Then
                Me.pendingPosition = -1
                DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
                DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False
                Exit Sub
            End If
            Me.Visible = False
            ' The second AcceptChanges runs with EditorFlagFillingControls forced on, and the
            ' previous value is restored afterwards.
            Dim nkso As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True)
            DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").AcceptChanges()
            DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(nkso)
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            ' CreaMappaITS, RefreshChannelsGroups and RiesaminaContenutoCampiChannels run after
            ' every successful deletion while the control is hidden. The change flag and the
            ' refresh are applied on both sides of them.
            DeviceContext.ActiveDevice.CurrentDevice.CreaMappaITS()
            DeviceCalibration.CalibrationImporter.RefreshChannelsGroups()
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            DeviceContext.ActiveDevice.CurrentDevice.RiesaminaContenutoCampiChannels(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, True)
            Me.Visible = True
            DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
        End If
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False
    End Sub
    ''' <summary>
    ''' Follows the same rule as DeleteVirtualChannels: in ElfOriented mode the button is enabled
    ''' for any row, and otherwise only when currentposition is the last index. With 5 rows,
    ''' position 4 enables it and position 2 disables it. An empty list always disables it.
    ''' </summary>
    Private Sub UpdateDeleteButtonState(ByVal currentposition As Integer)
        If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
            If Not DeviceContext.ActiveDevice.CurrentDevice.ElfOriented Then
                If currentposition <> VirtualChannelsNavigator.BindingSource.List.Count - 1 Then
                    Me.VirtualChannelsNavigator_DeleteItem.Enabled = False
                Else
                    Me.VirtualChannelsNavigator_DeleteItem.Enabled = True
                End If
            Else
                Me.VirtualChannelsNavigator_DeleteItem.Enabled = True
            End If
        Else
            Me.VirtualChannelsNavigator_DeleteItem.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Copies the inheritable fields of one chosen virtual channel into every row that has a
    ''' selected grid cell. The dialog's field list is a copy of VirtualChannels_FieldSettings
    ''' without Min and Max, with an added localized name column. Its source list is a copy of
    ''' VirtualChannels limited to rows with a non-empty ID. A field is copied only if it is in that
    ''' list and GetFieldInheritable allows it, and each target row is revalidated afterwards.
    ''' Cancelling, or a chosen ID that does not resolve to exactly one row, copies nothing.
    ''' </summary>
    Private Sub InheritFieldsFromChannel()
        Dim minislutbind() As DataRow = New DataRow() {}
        Dim scelta As Boolean = False
        ' These early exits happen before EditorFlagUpdatingRows is set, so they need not clear
        ' it. The later exit on an empty source list does clear it.
        If VirtualChannelsNavigator.BindingSource.List.Count = 0 Then Exit Sub
        If VIRTUALCHANNELS_ALL.PrimaryGrid.SelectedCellCount = 0 Then Exit Sub
        Dim selectedrows As New List(Of Integer)
        For Each selectedcell As GridCell In VIRTUALCHANNELS_ALL.PrimaryGrid.SelectedCells
            ' Selected cells give grid row indexes, and several cells on one row count once. These
            ' indexes are later used directly as indexes into the VirtualChannels DataTable, so
            ' they rely on the grid showing rows in table order.
            If Not selectedrows.Contains(selectedcell.RowIndex) Then
                Dim riga As Integer
                riga = selectedcell.RowIndex
                selectedrows.Add(riga)
            End If
        Next
        If selectedrows.Count = 0 Then Exit Sub
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = True
        Dim frmH4 As New FrmListaOggettiDaEreditare
        Carico_lingua_form(Generico.SharedVars.ApplicationMenu, Generico.SharedVars.Extern_LinguaSel, frmH4, "frmListaStringhePlain", True)
        frmH4.Text = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LISTTITLE_SOURCE")
        frmH4.My_FieldList = New DataTable
        frmH4.My_FieldList = DeviceEditorControlRegistry.ControlRegistry.LiveDeviceDataSet.Tables("VirtualChannels_FieldSettings").Copy()
        frmH4.My_FieldList.Columns.Add("TranslatedName", System.Type.GetType("System.String"))
        For Each rowp As DataRow In frmH4.My_FieldList.Rows
            rowp("TranslatedName") = DeviceCalibration.CalibrationImporter.LocalizeFieldLabel("VirtualChannels", CStr(rowp("Name")))
        Next
        Dim rowdeleted As Boolean
        ' Deleting a row inside For Each would break the enumeration, so each pass deletes at most
        ' one Min or Max row, accepts the change and starts over. The loop ends when a pass
        ' deletes nothing.
        Do
            rowdeleted = False
            For Each rowp As DataRow In frmH4.My_FieldList.Rows
                Select Case CStr(rowp("Name"))
                    Case "Min", "Max" 'campi che non voglio in lista
                        rowp.Delete()
                        rowdeleted = True
                        Exit For
                End Select
            Next
            frmH4.My_FieldList.AcceptChanges()
        Loop While rowdeleted
        ' Three display columns (indices 0 to 2), each a pair of data column name and localized
        ' header.
        frmH4.My_FieldColumnNamesToShow = New String(2, 1) {}
        frmH4.My_FieldColumnNamesToShow(0, 0) = "Inheritable"
        frmH4.My_FieldColumnNamesToShow(0, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_INHERITABLE")
        frmH4.My_FieldColumnNamesToShow(1, 0) = "TranslatedName"
        frmH4.My_FieldColumnNamesToShow(1, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_FIELDNAME")
        frmH4.My_FieldColumnNamesToShow(2, 0) = "Content"
        frmH4.My_FieldColumnNamesToShow(2, 1) = VoceDiDatabaseMenu(Generico.SharedVars, "frmDeviceEditor", "LIST_FIELDLIST_CONTENT")

        frmH4.CaricaCampi()
        frmH4.My_RecordsCount = 0 'nessun record scelto
        frmH4.My_Record = Nothing
        frmH4.My_List = New DataTable
        Dim listfilter As String = "(ID <> '')"
        frmH4.My_VariableListRowfilter = ""
        frmH4.My_List = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Copy()
        DataSetUtilitiesModule.DataTableSelect(frmH4.My_List, listfilter)
        frmH4.My_List.AcceptChanges()
        ' With no source channel available, the form is disposed, the updating flag is cleared,
        ' and nothing else runs.
        If frmH4.My_List.Rows.Count = 0 Then frmH4.Dispose() : DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False : Exit Sub
        frmH4.My_ColumnNameToSort = "ID"
        frmH4.My_ColumnNamesToShowInTheVariableList = New String(0, 1) {}
        frmH4.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
        frmH4.My_ColumnNamesToShowInTheVariableList(0, 1) = DeviceCalibration.CalibrationImporter.LocalizeFieldLabel("VirtualChannels", "ID")

        ' VariableSourceList(0) is handed to the form and written back afterwards when the form
        ' returns a non-empty source name, so the last choice carries over to the next call.
        frmH4.My_SourceName = DeviceEditorControlRegistry.ControlRegistry.VariableSourceList(0)
        frmH4.CaricaValoriEreditari()
        ' extern_DialogIsActive is saved, forced True for the modal dialog, and then restored to
        ' its earlier value rather than to False.
        Dim oldval As Boolean = Generico.SharedVars.extern_DialogIsActive
        Generico.SharedVars.extern_DialogIsActive = True
        frmH4.ShowDialog(Generico.SharedVars.CurrentForm)
        Generico.SharedVars.extern_DialogIsActive = oldval
        If frmH4.My_SourceName <> "" Then DeviceEditorControlRegistry.ControlRegistry.VariableSourceList(0) = frmH4.My_SourceName
        If frmH4.My_Record IsNot Nothing Then
            ' Field inheritability settings edited in the dialog are saved only when a record was
            ' chosen.
            DeviceCalibration.CalibrationImporter.SaveInheritableFieldSettings(frmH4.My_FieldList, "VirtualChannels")
            Dim parametro As String

            parametro = "(ID = '" & CStr(frmH4.My_Record(0)("ID")) & "')"


            minislutbind = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Select(parametro)
            GallaNor.CommonModuleAC.RiduciRigheInBaseACase2(minislutbind, "ID", CStr(frmH4.My_Record(0)("ID")), True, DeviceContext.ActiveDevice.CurrentDevice.ElfOriented)
            ' scelta True means nothing is copied. It is set on cancel, or when the chosen ID
            ' matches zero or several rows after RiduciRigheInBaseACase2.
            If minislutbind.Length <> 1 Then scelta = True
        Else
            scelta = True
        End If
        Dim ch_recommanded As Boolean
        If Not scelta Then
            For scn As Integer = 0 To selectedrows.Count - 1
                Dim riga As Integer
                riga = selectedrows.Item(scn)
                For Each column1 As DataColumn In DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Columns
                    Dim esiste_in_lista As Boolean = False
                    For Each rowp0 As DataRow In frmH4.My_FieldList.Rows
                        If CStr(rowp0("Name")) = column1.ColumnName Then
                            esiste_in_lista = True
                            Exit For
                        End If
                    Next
                    ' Example: with Unit and Format listed and inheritable, and Notes listed but
                    ' not inheritable, each target row takes Unit and Format from the source row
                    ' and keeps its own Notes.
                    If esiste_in_lista = True And DeviceCalibration.CalibrationImporter.GetFieldInheritable("VirtualChannels", column1.ColumnName) Then DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows(riga)(column1) = minislutbind(0)(column1)
                Next
                Dim rowToCheck As DataRow = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows(riga)
                DeviceContext.ActiveDevice.CurrentDevice.RiesaminaContenutoCampiVirtualChannelsPerUnaRiga(DeviceContext.ActiveDevice.CurrentDevice.ElfOriented, rowToCheck, ch_recommanded)
            Next
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            Dim nkso As Boolean = DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(True) : DeviceCalibration.CalibrationImporter.DoNothing() : DeviceCalibration.CalibrationImporter.ExchangeFillingControlsFlag(nkso)
        End If
        frmH4.Dispose()

        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
        DeviceEditorControlRegistry.ControlRegistry.EditorFlagUpdatingRows = False
    End Sub
    ''' <summary>
    ''' Pushes the row's Format into item 33 and enables that item. A DBNull Format leaves the item
    ''' as it was.
    ''' </summary>
    Private Sub RefreshFormatItem()
        Dim row As DataRow
        row = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
        If row Is Nothing Then Exit Sub
        If Not IsDBNull(row("Format")) Then
            VirtualChannelsBar.ChangeItem(itemEnumIndex:=33, value:=CStr(row("Format")), enabled:=True)
        End If
    End Sub
    ''' <summary>
    ''' Pushes MinGraph, MaxGraph, Min and Max into bar items 22, 25, 21 and 26. A DBNull in any of
    ''' these columns is first replaced by 0 in the DataRow itself, so calling this method can write
    ''' to the row.
    ''' </summary>
    Private Sub RefreshMinMaxItems()
        Dim row As DataRow = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
        If row Is Nothing Then Exit Sub
        If IsDBNull(row("MinGraph")) Then
            row("MinGraph") = 0
        End If
        VirtualChannelsBar.ChangeItem(itemEnumIndex:=22, value:=CStr(row("MinGraph")))
        If IsDBNull(row("MaxGraph")) Then
            row("MaxGraph") = 0
        End If
        VirtualChannelsBar.ChangeItem(itemEnumIndex:=25, value:=CStr(row("MaxGraph")))

        If IsDBNull(row("Min")) Then
            row("Min") = 0
        End If
        VirtualChannelsBar.ChangeItem(itemEnumIndex:=21, value:=CStr(row("Min")))
        If IsDBNull(row("Max")) Then
            row("Max") = 0
        End If
        VirtualChannelsBar.ChangeItem(itemEnumIndex:=26, value:=CStr(row("Max")))
    End Sub
    ''' <summary>
    ''' Removes the current row after a Yes/No confirmation (message 3 with count "1", default
    ''' button No). Rows.Remove takes the row out of the table at once, so the caller's row-count
    ''' comparison sees the change.
    ''' </summary>
    Private Sub DeleteCurrentVirtualChannel()
        Dim row As DataRow = DeviceCalibration.CalibrationImporter.GetCurrentVirtualChannelRow()
        If row Is Nothing Then Exit Sub
        If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
            Dim textostring As String = ""
            With row
                If .Table.Columns.Contains("Tabadr") Then textostring &= vbCrLf & "[" & CStr(.Item("TabAdr")) & "] "
                textostring &= CStr(.Item("FactoryName"))
            End With
            textostring &= vbCrLf

            Dim ts(-1) As String
            ReDim Preserve ts(0)
            ts(0) = "1"
            If Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 3, ts) = MsgBoxResult.Yes Then
                DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Rows.Remove(row)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starting a cell edit clears the grid's selection through ClearSuperGridSelection.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_BeginEdit(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridEditEventArgs) Handles VIRTUALCHANNELS_ALL.BeginEdit
        DeviceCalibration.CalibrationImporter.ClearSuperGridSelection(VIRTUALCHANNELS_ALL)
    End Sub
    ''' <summary>
    ''' While the grid is bound, a finished cell edit always sets the change flag. A cell whose type
    ''' name is DataGridViewCheckBoxCell only updates the save controls and the ASAP2 menu. Any
    ''' other cell, or one without an editor type, triggers the full UpdateChangeFlagAndRefresh. The
    ''' grid state is saved before and restored after either path.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_EndEdit(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridEditEventArgs) Handles VIRTUALCHANNELS_ALL.EndEdit
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
            DeviceCalibration.CalibrationImporter.SaveSuperGridState(VIRTUALCHANNELS_ALL)
            DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True
            Dim superGridControl1 As DevComponents.DotNetBar.SuperGrid.SuperGridControl = CType(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl)
            Dim superGridRow1 As DevComponents.DotNetBar.SuperGrid.GridRow = DirectCast(superGridControl1.PrimaryGrid.Rows(e.GridCell.RowIndex), DevComponents.DotNetBar.SuperGrid.GridRow)
            If superGridRow1.Cells(e.GridCell.ColumnIndex).EditorType IsNot Nothing Then
                If superGridRow1.Cells(e.GridCell.ColumnIndex).GetType().Name = "DataGridViewCheckBoxCell" Then
                    DeviceCalibration.CalibrationImporter.SetSaveControlsEnabled(DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag)
                    DeviceCalibration.CalibrationImporter.UpdateAsap2MenuEnabled()
                Else
                    DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
                End If
            Else
                DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
            End If
            DeviceCalibration.CalibrationImporter.RestoreSuperGridState(VIRTUALCHANNELS_ALL)
        End If
    End Sub
    ''' <summary>
    ''' Clipboard keys are handled only while the virtual-channel grid is bound.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles VIRTUALCHANNELS_ALL.KeyDown
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
            DeviceCalibration.CalibrationImporter.HandleSuperGridClipboardKey(VIRTUALCHANNELS_ALL, e)
        End If
    End Sub
    ''' <summary>
    ''' Skipped while ShowDetails is True, which the sort, filter and position handlers set around
    ''' their work. Otherwise the delete button follows the newly active row.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_CellActivated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles VIRTUALCHANNELS_ALL.CellActivated
        If DeviceCalibration.CalibrationImporter.ShowDetails Then Exit Sub
        If (VIRTUALCHANNELS_ALL.Visible) Then
            If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
                UpdateDeleteButtonState(e.NewActiveCell.RowIndex)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reapplies the delete-button rule when the grid's visibility changes while the control is
    ''' visible and a cell is active.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VIRTUALCHANNELS_ALL.VisibleChanged
        If DeviceEditorControlRegistry.ControlRegistry.EditorFlagVirtualChannelsBound Then
            If Me.Visible Then
                If VIRTUALCHANNELS_ALL.PrimaryGrid.ActiveCell IsNot Nothing Then
                    UpdateDeleteButtonState(VIRTUALCHANNELS_ALL.PrimaryGrid.ActiveCell.RowIndex)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sorting by a clicked column is confirmed first (message 5 with the header text). On Yes the
    ''' descriptor is disabled and ShowDetails is set, so the render, activation and resize handlers
    ''' skip work while the table is rebuilt. The sort uses the column's DataPropertyName, not its
    ''' header text.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_ColumnHeaderClick(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridColumnHeaderClickEventArgs) Handles VIRTUALCHANNELS_ALL.ColumnHeaderClick
        If VIRTUALCHANNELS_ALL.PrimaryGrid.Rows.Count = 0 Then Exit Sub
        Dim indexX As Integer
        indexX = e.GridColumn.ColumnIndex
        Dim nomeColonna As String
        nomeColonna = VIRTUALCHANNELS_ALL.PrimaryGrid.Columns(indexX).DataPropertyName
        Dim ts() As String = {VIRTUALCHANNELS_ALL.PrimaryGrid.Columns(indexX).HeaderText}
        Dim gss As Microsoft.VisualBasic.MsgBoxResult
        gss = Filtered_Gestione_MsgBox(Generico.SharedVars.CurrentForm, Generico.SharedVars.extern_DialogIsActive, Generico.SharedVars.ApplicationMenu, Generico.SharedVars.CommonMenu, Generico.SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo, 5, ts)
        If gss = MsgBoxResult.No Then
            Exit Sub
        End If
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = False
        DeviceCalibration.CalibrationImporter.ShowDetails = True
        SortVirtualChannelsByColumn(nomeColonna)
        DeviceCalibration.CalibrationImporter.ShowDetails = False
        DeviceEditorHost.EditorStartup.CurrentDescriptor.Enabled = True
    End Sub

    ''' <summary>
    ''' Sorts by rewriting the table: a copy is sorted ascending on the column, then the original
    ''' table is cleared and refilled from the copy. The row order of the DataTable itself therefore
    ''' changes, and the change is flagged as a device change. Because the rows are reinserted, any
    ''' virtual channel's table index may differ afterwards.
    ''' </summary>
    Private Shared Sub SortVirtualChannelsByColumn(ByVal _nomecolonna As String)
        Dim table As DataTable
        table = DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Copy()
        DataSetUtilitiesModule.CopyTables(DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels"), table, "")
        DataSetUtilitiesModule.SortDataTable(table, _nomecolonna, " ASC")
        DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels").Clear()
        DataSetUtilitiesModule.CopyTables(table, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels"), "")
        DeviceContext.ActiveDevice.CurrentDevice.LogicallyDeclaredChangeFlag = True

        DeviceCalibration.CalibrationImporter.DoNothing()
        DeviceCalibration.CalibrationImporter.UpdateChangeFlagAndRefresh()
    End Sub
    ''' <summary>
    ''' Cell highlighting is skipped while ShowDetails is set.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_PostRenderCell(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridPostRenderCellEventArgs) Handles VIRTUALCHANNELS_ALL.PostRenderCell
        If DeviceCalibration.CalibrationImporter.ShowDetails Then Exit Sub
        DeviceCalibration.CalibrationImporter.HighlightGridCell(CType(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl), e.GridCell, "")
    End Sub
    Private Sub VIRTUALCHANNELS_ALL_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles VIRTUALCHANNELS_ALL.MouseClick
    End Sub
    Private Sub VIRTUALCHANNELS_ALL_CellMouseDown(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellMouseEventArgs) Handles VIRTUALCHANNELS_ALL.CellMouseDown
    End Sub

    ''' <summary>
    ''' Mouse-up events on the grid are forwarded to CalibrationImporter.OnCellMouseDown.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_CellMouseUp(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellMouseEventArgs) Handles VIRTUALCHANNELS_ALL.CellMouseUp
        DeviceCalibration.CalibrationImporter.OnCellMouseDown(CType(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl), e)
    End Sub

    ''' <summary>
    ''' Runs after each rebind. It reapplies the column layout and saved widths and activates a
    ''' first-column cell, then consumes the pending values. scrollToBottomPending scrolls down and
    ''' makes the last row current, and pendingPosition is clamped to the new list length. Example:
    ''' deleting row 9 of 10 parks 9; the list now has 9 rows, so row 8 becomes current. The delete
    ''' button is updated for the final position, and ShowDetails is cleared last.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_DataBindingComplete(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridDataBindingCompleteEventArgs) Handles VIRTUALCHANNELS_ALL.DataBindingComplete
        DeviceCalibration.CalibrationImporter.ApplyColumnLayout(CType(sender, DevComponents.DotNetBar.SuperGrid.SuperGridControl), Me)
        DeviceCalibration.CalibrationImporter.ApplySuperGridColumnWidths("VirtualChannels", VIRTUALCHANNELS_ALL)
        DeviceCalibration.CalibrationImporter.ActivateFirstColumnCell(VIRTUALCHANNELS_ALL)
        If scrollToBottomPending Then
            scrollToBottomPending = False
            VIRTUALCHANNELS_ALL.PrimaryGrid.ScrollToBottom()
            If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
                VirtualChannelsNavigator.BindingSource.Position = VirtualChannelsNavigator.BindingSource.List.Count - 1
                DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
            End If
        End If
        If pendingPosition > -1 Then
            Dim vggi As Integer = pendingPosition
            ' The field is cleared before its value is used, so later rebinds run without the
            ' parked position.
            pendingPosition = -1
            ' When the parked index is still inside the list, only the details are redrawn; this
            ' branch does not set the BindingSource position.
            If vggi < VirtualChannelsNavigator.BindingSource.List.Count Then
                DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
            Else
                If VirtualChannelsNavigator.BindingSource.List.Count > 0 Then
                    vggi = VirtualChannelsNavigator.BindingSource.List.Count - 1
                    VirtualChannelsNavigator.BindingSource.Position = vggi
                    DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
                End If
            End If
        End If
        UpdateDeleteButtonState(VirtualChannelsNavigator.BindingSource.Position)
        DeviceCalibration.CalibrationImporter.ShowDetails = False
    End Sub

    ''' <summary>
    ''' Every key release reapplies the text filter to VirtualChannels through FilterTableByText,
    ''' with ShowDetails held True so the grid handlers skip work during filtering, and then redraws
    ''' the details.
    ''' </summary>
    Private Sub Filtrato_KeyUp(sender As Object, e As KeyEventArgs) Handles Filtrato.KeyUp
        Dim oldpar As String
        oldpar = Filtrato.Text
        DeviceCalibration.CalibrationImporter.ShowDetails = True
        Dim Position2 As Integer
        Position2 = DeviceCalibration.CalibrationImporter.FilterTableByText(Me.Filtrato, DeviceContext.ActiveDevice.CurrentDevice.DeviceDataSet.Tables("VirtualChannels"), "", Me.VIRTUALCHANNELS_ALL, VirtualChannelsMainSplitContainer)
        DeviceCalibration.CalibrationImporter.ShowVirtualChannelDetails()
        DeviceCalibration.CalibrationImporter.ShowDetails = False
    End Sub

    ''' <summary>
    ''' Typing in the navigator's position box clears the filter text, with ShowDetails set while
    ''' the text changes.
    ''' </summary>
    Private Sub BindingNavigatorPositionItem_KeyPress(sender As Object, e As KeyPressEventArgs) Handles BindingNavigatorPositionItem.KeyPress
        DeviceCalibration.CalibrationImporter.ShowDetails = True
        Me.Filtrato.Text = ""
        DeviceCalibration.CalibrationImporter.ShowDetails = False
    End Sub

    Private Sub NavigatorMove_Click(sender As Object, e As EventArgs) Handles BindingNavigatorMoveFirstItem.Click, BindingNavigatorMovePreviousItem.Click, BindingNavigatorMoveNextItem.Click, BindingNavigatorMoveLastItem.Click
    End Sub

    Private Sub Filtrato_Click(sender As Object, e As EventArgs) Handles Filtrato.Click
    End Sub

    ''' <summary>
    ''' Column widths are saved under the VirtualChannels key after a resize, except while
    ''' ShowDetails is set, so widths that change during a sort or filter are not stored.
    ''' </summary>
    Private Sub VIRTUALCHANNELS_ALL_ColumnResized(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridColumnEventArgs) Handles VIRTUALCHANNELS_ALL.ColumnResized
        If DeviceCalibration.CalibrationImporter.ShowDetails Then Exit Sub
        DeviceCalibration.CalibrationImporter.SaveSuperGridColumnWidths("VirtualChannels", VIRTUALCHANNELS_ALL)
    End Sub
End Class
End Namespace
