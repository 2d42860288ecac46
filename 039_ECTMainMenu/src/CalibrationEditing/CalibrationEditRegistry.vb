Option Compare Text

Imports CalibrationMessaging
Imports EcuMainMenuApp
Imports TelvaVik
Imports Authorization
Imports MenuStartup
Imports ToolWindowManagement
Imports GallaNor
Imports GallaNor.EvneZa
Imports TalvaLor
Imports VallaLin
Imports ECTDbClassLibrary

Namespace CalibrationEditing
Partial Module CalibrationEditRegistry

    ''' <summary>
    ''' Read only by BuildSaveFilePath: when True, the save-dialog filter for categories 1, 2 and 3
    ''' also offers the XML variant (TABX, LRNX, ECFX). The custom category 4 filter is the same
    ''' either way.
    ''' </summary>
    Public XmlFormatsEnabled As Boolean = True
    Public ChangeBatches As New List(Of ByteChangeBatch)
    ''' <summary>
    ''' One CalibrationEntry per calibration currently being edited. Entries are added only by
    ''' RegisterEdit and leave when their reference count reaches zero or through ClearAllEntries.
    ''' Every removal inside a For Each over this list is followed at once by Exit For, because
    ''' continuing to enumerate a List after Remove throws.
    ''' </summary>
    Public Entries As New List(Of CalibrationEntry) 'tutte le calibrazioni globali

    ''' <summary>
    ''' Returns the smallest value from 1 to 1000 that no entry's CalibrationData.Index uses, found
    ''' by testing each candidate against the whole list. For example, with indexes 1, 2 and 4 in
    ''' use the result is 3. If all 1000 values are taken, the loop ends without a hit and the
    ''' initial value 1 is returned.
    ''' </summary>
    Public Function GetFreeIndex() As Integer

        Dim VInd As Integer = 1
        Dim VFound As Boolean
        For VCandidate As Integer = 1 To 1000
            VFound = False
            'uno alla volta li provo fino a quando ne trovo uno libero
            For Each OD As CalibrationEntry In Entries
                If OD.CalibrationData.Index = VCandidate Then
                    VFound = True
                    Exit For
                End If
            Next OD
            If Not VFound Then
                VInd = VCandidate
                Exit For
            End If
        Next VCandidate
        Return VInd

    End Function

    ''' <summary>
    ''' Called when a client window starts or continues editing a calibration. It either adds the
    ''' client object's GUID to the matching entry, or creates a new entry whose CalibrationData is
    ''' the incoming data. In both cases it sends the entry's data to the windows and rebuilds the
    ''' drop-down.
    ''' </summary>
    Public Sub RegisterEdit(ByVal editData As PassaggioDatiEditazioneCalibrazione)

        ' Notifications stamped with the MainMenu client ID are ignored, as ApplyUndoRedo stamps
        ' its own writes. This keeps the registry from counting itself as an editor.
        If editData.ECTModifierClientID = ECTModifierClientIDEnum.MainMenu Then Return

        ' A blank device name or a calibration index of 0 (the index is 1-based) means there is no
        ' calibration to track, so nothing is registered.
        If New String(editData.FullDeviceNameWithMultiIDAndElf).Trim = "" Or editData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = 0 Then
            Return
        End If

        Dim VFound As Boolean = False

        'provo a trovare la calibrazione globale
        Dim VEntry As CalibrationEntry = Nothing
        ' VEntry is assigned before the test, so when the loop leaves through Exit For it holds
        ' the matching entry that the Else branch below uses. When nothing matches, VFound stays
        ' False and VEntry is not used.
        For Each OD As CalibrationEntry In Entries
            VEntry = OD
            If UguaglianzaDatiEditazioneCalibrazione(OD.CalibrationData, editData) Then
                'Ho trovato la calibrazione da aggiornare quindi aggiungo la riga di aggiornamento
                If Not OD.ClientReferences(editData.ECTModifierClientID).Contains(New String(editData.ECTObjectGUID)) Then
                    OD.ClientReferences(editData.ECTModifierClientID).Add(New String(editData.ECTObjectGUID))
                End If
                ' The stored entry is sent, not editData, so its Index and StartTick from the
                ' first registration go out unchanged.
                CalibrationDataSender.SendCalibrationDataToWindows(OD)
                VFound = True
                Exit For
            End If
        Next OD

        If Not VFound Then
            ' creo la calibrazione globale e si inizia il tracking
            Dim ODNew As New CalibrationEntry
            ' The new entry takes the incoming data as its CalibrationData. StartTick and Index
            ' are then set on that stored data; RecordEdit later copies fields one by one and
            ' leaves these two untouched.
            ODNew.CalibrationData = editData
            ODNew.CalibrationData.StartTick = My.Computer.Clock.TickCount
            ' GetFreeIndex runs before Entries.Add, so the scan covers only the existing entries
            ' and the new index differs from all of them, within 1 to 1000.
            ODNew.CalibrationData.Index = GetFreeIndex()
            ODNew.ClientReferences(editData.ECTModifierClientID).Add(New String(editData.ECTObjectGUID))

            Entries.Add(ODNew)
            CalibrationDataSender.SendCalibrationDataToWindows(ODNew)
            ' The MSG100 text is built from the same five fields as every entry message (see
            ' FormatEntryMessage) before being handed to ShowEntryMessage.
            ShowEntryMessage(FormatEntryMessage(ODNew, "MSG100"))

        Else
            'se esisteva nelle edittazioni in corso allora verifico che il mio oggetto sia gia presente nella lista, se non presente lo inserisco.
            If Not VEntry.ClientReferences(editData.ECTModifierClientID).Contains(New String(editData.ECTObjectGUID)) Then
                VEntry.ClientReferences(editData.ECTModifierClientID).Add(New String(editData.ECTObjectGUID))
            End If

        End If

        ' Runs after both branches, so the drop-down reflects Entries after every registration,
        ' including the one just added.
        RefreshEditMenu()

    End Sub

    ''' <summary>
    ''' Builds the parameter array for a localized MsgBox text: trimmed device name, category name,
    ''' trimmed descriptor, trimmed extension, and the 1-based memory-map index.
    ''' MainMenuStartup.GetMenuText then fills in the text stored under messageKey.
    ''' </summary>
    Public Function FormatEntryMessage(ByVal entry As CalibrationEntry, ByVal messageKey As String) As String
        Dim Vparam() As String = {New String(entry.CalibrationData.FullDeviceNameWithMultiIDAndElf).Trim, _
                                  GallaNor.ECTCalibrationMethods.CalibrationCategoryName(entry.CalibrationData.CalibrationCategory), _
                                  New String(entry.CalibrationData.CalibrationDescriptor).Trim, _
                                  New String(entry.CalibrationData.CalibrationExtensionWithoutStartingDot).Trim, _
                                  CStr(entry.CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex).Trim}

        Return MainMenuStartup.GetMenuText("MsgBox", messageKey, Vparam)

    End Function

    Private Sub ShowEntryMessage(ByVal message As String)

    End Sub

    ''' <summary>
    ''' Makes the drop-down follow Entries: it hides and clears the menu when there are no entries,
    ''' otherwise shows it, drops an item whose Tag no longer matches any entry key, and appends an
    ''' item for each entry that has none. Called after every change to Entries.
    ''' </summary>
    Public Sub RefreshEditMenu()

        If Entries.Count = 0 Then
            ' MainMenuStartup.IsShutdownRequested is used here as a record of whether the menu is
            ' currently shown. It is flipped only on the transition between empty and non-empty,
            ' so Visible is toggled and the form refreshed only when the state changes.
            If MainMenuStartup.IsShutdownRequested Then
                MainMenuStartup.IsShutdownRequested = False
                My.Forms.MainMenuForm.CalibrationsBeingEdited.Visible = False
                My.Forms.MainMenuForm.Refresh()
            End If
            ' Clearing runs on every empty call, whether or not the flag changed, so no item for a
            ' removed entry can survive.
            My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Clear()
        Else
            ' Mirror of the empty case: the first time entries appear, the flag is set and the
            ' menu is made visible.
            If Not MainMenuStartup.IsShutdownRequested Then
                MainMenuStartup.IsShutdownRequested = True
                My.Forms.MainMenuForm.CalibrationsBeingEdited.Visible = True
                My.Forms.MainMenuForm.Refresh()
            End If

            ' Aggiorno i vecchi oggetti, verificando che ci siano ancora, altrimenti li cancello
            For VItemIndex As Integer = 0 To My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Count - 1
                ' First pass: each existing item's Tag holds the key it was created with and is
                ' compared with the current keys of all entries. Every item in
                ' CalibrationsBeingEdited is cast to ToolStripMenuItem, so only such items may be
                ' placed in this drop-down.
                Dim VItemTagObject As Object = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VItemIndex), ToolStripMenuItem).Tag
                Dim VItemTag As String = CStr(VItemTagObject)
                Dim VFound As Boolean = False
                For Each OD As CalibrationEntry In Entries
                    Dim VKey As String = OD.BuildEntryKey()
                    If VKey = VItemTag Then
                        VFound = True
                        Exit For
                    End If
                Next OD
                If Not VFound Then
                    ' The Exit For after RemoveAt keeps the index loop from reading past the
                    ' shortened collection. As a result, a single call removes at most one item
                    ' that has no matching entry.
                    My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.RemoveAt(VItemIndex)
                    Exit For
                End If
            Next VItemIndex

            ' Second pass: for each entry with no item carrying its key, an item is appended, so
            ' items keep the order in which their entries first appeared.
            For Each OD As CalibrationEntry In Entries
                Dim VKey As String = OD.BuildEntryKey()
                Dim VFound As Boolean = False
                For VItemIndex As Integer = 0 To My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Count - 1
                    Dim VItemTagObject As Object = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VItemIndex), ToolStripMenuItem).Tag
                    Dim VItemTag As String = CStr(VItemTagObject)

                    If VItemTag = VKey Then
                        VFound = True
                        Exit For
                    End If
                Next VItemIndex
                If Not VFound Then
                    ' The item shows the key followed by the entry's reference count in brackets,
                    ' for example "<key>[2]". The count is taken only when the item is created;
                    ' items that already exist keep their text.
                    Dim VNewItem As New ToolStripMenuItem With {.Text = VKey & "[" & CStr(OD.GetReferenceCount()).Trim & "]", .Tag = VKey}
                    With VNewItem
                        .ToolTipText = CStr(.Tag)
                        .Visible = True
                        .BackColor = Color.Gold
                        My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Add(VNewItem)
                    End With
                    ' Builds the new item's Save/Undo/Redo sub-menu. This must come after
                    ' DropDownItems.Add, because UpdateUndoMenuItems looks the item up by its Tag
                    ' and returns when it is absent.
                    UpdateUndoMenuItems(OD)
                End If
            Next OD
        End If

        ' Runs on both the empty and non-empty paths, after the drop-down has its final content.
        MainMenuStartup.SyncOverflowMenu()

    End Sub

    ''' <summary>
    ''' Called when a client object stops editing. It logs the event, removes the object's GUID from
    ''' the matching entry, and drops the entry once no references remain. When stillEditing is True
    ''' the leave is reported as silent and the device cleanup is skipped.
    ''' </summary>
    Public Sub UnregisterEdit(ByVal editData As PassaggioDatiEditazioneCalibrazione, ByVal stillEditing As Boolean)

        If editData.ECTModifierClientID = ECTModifierClientIDEnum.MainMenu Then Return

        Dim VMsgType As String
        If Not stillEditing Then
            ' The log message starts with the normal or silent leaving-notification base, followed
            ' by "; "-separated GUID, device name and descriptor.
            VMsgType = CStr(LandaVik.LorneNex.ECT_CALIBRATION_NORMAL_LEAVING_NOTIFICATION_BASE)
        Else
            VMsgType = CStr(LandaVik.LorneNex.ECT_CALIBRATION_SILENT_LEAVING_NOTIFICATION_BASE)
        End If
        VMsgType &= "; "
        VMsgType &= New String(editData.ECTObjectGUID).Trim
        VMsgType &= "; "
        VMsgType &= New String(editData.FullDeviceNameWithMultiIDAndElf).Trim
        VMsgType &= "; "
        VMsgType &= New String(editData.CalibrationDescriptor).Trim

        ' The debug message is sent before the validity check below, so even notifications with a
        ' blank device or index 0 are logged.
        GallaNor.MessageModule.SendDebugMessage(1, VMsgType)

        ' Same validity rule as RegisterEdit: a blank device name or index 0 names no tracked
        ' calibration.
        If New String(editData.FullDeviceNameWithMultiIDAndElf).Trim = "" Or editData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = 0 Then
            Return
        End If

        ' provo a vedere se e uguale a quella globale
        For Each OD As CalibrationEntry In Entries
            If UguaglianzaDatiEditazioneCalibrazione(OD.CalibrationData, editData) Then

                ' Only this client ID's list is touched; references held by the same calibration
                ' under other client IDs stay.
                If OD.ClientReferences(editData.ECTModifierClientID).Contains(New String(editData.ECTObjectGUID)) Then
                    OD.ClientReferences(editData.ECTModifierClientID).Remove(New String(editData.ECTObjectGUID))
                End If

                If Not stillEditing Then
                    ' ClearUnreferencedDevice does nothing while references remain, so it acts
                    ' only when this was the last one. Skipped for a silent leave.
                    OD.ClearUnreferencedDevice()
                End If

                ' With no references left the entry is dropped. Its menu item then disappears at
                ' the RefreshEditMenu below, because its key no longer matches any entry.
                If OD.GetReferenceCount() = 0 Then
                    ShowEntryMessage(FormatEntryMessage(OD, "MSG101"))
                    Entries.Remove(OD)
                End If
                ' Leaving right after a possible Entries.Remove keeps the For Each from advancing
                ' over the changed list. It also means only the first matching entry is handled.
                Exit For
            End If
        Next OD

        RefreshEditMenu()

    End Sub

    ''' <summary>
    ''' Removes every reference a client ID holds on any entry and drops entries left with no
    ''' references. The clientId must be within 0 to 30, the bounds of ClientReferences.
    ''' </summary>
    Public Sub ClearClientEdits(ByVal clientId As Integer)

        Dim VRestart As Boolean
        ' Each removal invalidates the enumerator, so the scan restarts from the start after every
        ' removal. It ends when a full pass removes nothing; each restart removes one entry, so
        ' the loop always finishes.
        Do
            VRestart = False
            For Each ODL As CalibrationEntry In Entries
                ' elimino eventuali note del client
                If ODL.ClientReferences(clientId).Count > 0 Then
                    ODL.ClientReferences(clientId).Clear()
                    ' After the clear, ClearUnreferencedDevice acts only if the other counted
                    ' slots are empty too. An entry still referenced elsewhere stays and causes no
                    ' restart.
                    ODL.ClearUnreferencedDevice()
                    If ODL.GetReferenceCount() = 0 Then
                        ShowEntryMessage(FormatEntryMessage(ODL, "MSG101"))
                        Entries.Remove(ODL)
                        ' The menu is rebuilt after each removal, not once at the end.
                        RefreshEditMenu()
                        VRestart = True
                        Exit For
                    End If
                End If
            Next ODL
        Loop Until VRestart = False

    End Sub

    ''' <summary>
    ''' Forgets the undo history of the matching calibration and treats it as unmodified, then
    ''' updates its sub-menu so the Undo and Redo items are removed. Unlike the register and
    ''' unregister paths there is no Exit For, so every matching entry is reset.
    ''' </summary>
    Public Sub ResetUndoHistory(ByVal editData As PassaggioDatiEditazioneCalibrazione)

        If New String(editData.FullDeviceNameWithMultiIDAndElf).Trim = "" Or editData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = 0 Then
            Return
        End If
        For Each OD As CalibrationEntry In Entries
            'ho trovato la calibrazione
            If UguaglianzaDatiEditazioneCalibrazione(OD.CalibrationData, editData) Then
                If OD.IsModified Then
                    OD.IsModified = False
                End If
                ' With UndoBatches empty, UpdateUndoMenuItems removes the Separator, Undo and Redo
                ' sub-items.
                OD.UndoBatches.Clear()
                OD.UndoPosition = 0
                UpdateUndoMenuItems(OD)
            End If
        Next OD

    End Sub

    ''' <summary>
    ''' Click handler for the Undo sub-items. Their Tag is copied from the parent item, so it equals
    ''' the entry key, and the first entry with that key undoes one step.
    ''' </summary>
    Public Sub UndoMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim VTagFromControl As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag)
        For VEntryIndex As Integer = 0 To Entries.Count - 1
            Dim OD As CalibrationEntry = Entries(VEntryIndex)
            Dim VKey As String = OD.BuildEntryKey()
            If VKey = VTagFromControl Then
                OD.ApplyUndoRedo(True)
                Exit For
            End If
        Next VEntryIndex
    End Sub

    ''' <summary>
    ''' Click handler for the Save sub-item, whose Tag is set to the entry key when it is created.
    ''' If no entry matches, for example because it was removed meanwhile, nothing happens.
    ''' </summary>
    Public Sub SaveMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim VTagFromControl As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag)

        Dim ODtrovato As CalibrationEntry = Nothing
        For VEntryIndex As Integer = 0 To Entries.Count - 1
            Dim OD As CalibrationEntry = Entries(VEntryIndex)
            Dim VKey As String = OD.BuildEntryKey()
            If VKey = VTagFromControl Then
                ODtrovato = OD
                Exit For
            End If
        Next VEntryIndex
        If ODtrovato Is Nothing Then
            Exit Sub
        End If
        ' MenuHelper.DeviceStore is passed as the owner Form used by SaveCalibration.
        ODtrovato.SaveCalibration(MenuHelper.DeviceStore)
    End Sub

    ''' <summary>
    ''' Reads size bytes starting at address into a 0-based buffer (indexes 0 to size-1) by calling
    ''' ReadMemoryRange, which fills a 1-based buffer, and shifting the result down by one. A size
    ''' of 0 reports success without touching the buffer.
    ''' </summary>
    Public Function ReadMemoryBlock(ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer, ByRef buffer() As Byte) As Boolean

        If size = 0 Then Return True

        Dim VMbBu1(size) As Byte
        ' ReadMemoryRange receives VMbBu1 ByRef and ReDims it to hold VBytesRead bytes from index
        ' 1, so its declared length does not matter.
        Dim VBufferRiletto As Boolean = ReadMemoryRange(deviceKey, address, size, True, VMbBu1)

        'resize del buffer efficace (dal byte 0 in poi)
        ReDim buffer(size - 1)

        ' Copies elements 1 to size of the 1-based buffer into 0 to size-1. For size 10, elements
        ' 1 to 10 become 0 to 9.
        Array.ConstrainedCopy(VMbBu1, 1, buffer, 0, size)

        ' The result is ReadMemoryRange's status; the copy above runs before it is checked.
        Return VBufferRiletto

    End Function

    ''' <summary>
    ''' Click handler for the Redo sub-items; it finds the entry the same way as UndoMenuClick and
    ''' applies one step forward.
    ''' </summary>
    Public Sub RedoMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim VTagFromControl As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag)
        For VEntryIndex As Integer = 0 To Entries.Count - 1
            Dim OD As CalibrationEntry = Entries(VEntryIndex)
            Dim VKey As String = OD.BuildEntryKey()
            If VKey = VTagFromControl Then
                OD.ApplyUndoRedo(False)
                Exit For
            End If
        Next VEntryIndex
    End Sub

    ''' <summary>
    ''' Creates or updates one entry's sub-menu in the fixed layout Save, Separator, Undo, Redo
    ''' (indexes 0 to 3), using the entry's undo state and the FeatureFiveEnabled authorization.
    ''' Returns quietly if the entry has no item yet.
    ''' </summary>
    Public Sub UpdateUndoMenuItems(ByVal entry As CalibrationEntry)

        ' Opening communication is needed to reload authorizations. When it fails,
        ' FeatureFiveEnabled is forced False, which hides the Save item and the separator below.
        Dim VValidEditFile As Boolean = MainMenuStartup.InitializeCommunication()

        If VValidEditFile Then
            AuthorizationFlags.LoadAuthorizations(True)
            MainMenuStartup.CloseCommunication(VValidEditFile)
        Else
            AuthorizationFlags.FeatureFiveEnabled = False
        End If

        Dim VIndex As Integer
        Dim VFound As Boolean = False
        ' The parent item is found by comparing each item's Tag with the entry key, the same rule
        ' RefreshEditMenu uses.
        For VItemIndex As Integer = 0 To My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Count - 1
            Dim VItemTagObject As Object = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VItemIndex), ToolStripMenuItem).Tag
            Dim VItemTag As String = CStr(VItemTagObject)
            Dim VKey As String = entry.BuildEntryKey()
            If VKey = VItemTag Then
                VFound = True
                VIndex = VItemIndex
                Exit For
            End If
        Next VItemIndex

        If Not VFound Then Return

        ' These positions assume the sub-items are only ever added in the order below and removed
        ' from the end, so each one keeps its index.
        Const VIndexSaveDevice As Integer = 0
        Const VIndexSeparator As Integer = 1
        Const VIndexUndo As Integer = 2
        Const VIndexRedo As Integer = 3

        ' An empty sub-menu means the item is new: the Save item is created once, tagged with the
        ' entry key for SaveMenuClick, and gets its Click handler. Adding the handler only here
        ' keeps repeated calls from wiring it twice.
        If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Count = 0 Then

            ' Qui creiamo la voce di menu (sotto-menu) per salvare la calibrazione
            DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Add(MenuItemHelper.GetMenuItemWithArgs("MainMenuForm", "BARMENU_SAVECALIBRATION", Nothing))
            DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexSaveDevice).Tag = entry.BuildEntryKey()
            DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexSaveDevice).Visible = AuthorizationFlags.FeatureFiveEnabled
            AddHandler DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexSaveDevice).Click, AddressOf SaveMenuClick

        Else

            ' Aggiorna stato mostra/nascondi voci di menu (sotto-menu)
            DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexSaveDevice).Visible = AuthorizationFlags.FeatureFiveEnabled

        End If

        ' With no recorded changes there is nothing to undo or redo: the position is reset to 0
        ' and the three change-related sub-items are removed.
        If entry.UndoBatches.Count = 0 Then
            ' Assicura che l'indicatore sia all'inizio
            entry.UndoPosition = 0
            ' Assicura che non visualizzi le voci di menu (sotto-menu) relative alle modifiche effettuate sulle calibrazioni
            Try
                ' Removal goes from the highest index down (Redo, Undo, Separator), so each
                ' RemoveAt targets an index that is still valid. Each Count test skips items that
                ' were never added.
                If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Count > VIndexRedo Then
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.RemoveAt(VIndexRedo)
                End If
                If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Count > VIndexUndo Then
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.RemoveAt(VIndexUndo)
                End If
                If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Count > VIndexSeparator Then
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.RemoveAt(VIndexSeparator)
                End If
            Catch ex As Exception
            End Try
        Else
            ' Mostra se necessario voci di menu (sotto-menu) relative alle modifiche effettuate sulle calibrazioni
            If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Count = 1 Then
                ' Only the Save item exists, so the other three are added in layout order. Each
                ' gets the parent's Tag, which is the entry key that UndoMenuClick and
                ' RedoMenuClick search for.
                Dim VSeparator As New ToolStripSeparator
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Add(VSeparator)
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexSeparator).Visible = AuthorizationFlags.FeatureFiveEnabled
                ' The Undo label shows UndoPosition, the number of batches that can be undone.
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Add(String.Format("undo: {0}", CStr(entry.UndoPosition)))
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).Tag = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).Tag
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).ToolTipText = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).Tag)
                AddHandler DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).Click, AddressOf UndoMenuClick
                ' The Redo label shows the batches past the position. For example, 5 batches at
                ' position 3 read "undo: 3" and "redo: 2".
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Add(String.Format("redo: {0}", CStr(entry.UndoBatches.Count - entry.UndoPosition)))
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).Tag = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).Tag
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).ToolTipText = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).Tag)
                AddHandler DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).Click, AddressOf RedoMenuClick
            Else
                ' Aggiorna stato mostra/nascondi voci di menu (sotto-menu) e imposta il nuovo testo dei comandi undo/redo
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexSeparator).Visible = AuthorizationFlags.FeatureFiveEnabled
                ' On later calls the existing items keep their handlers, and only their texts and
                ' the separator's visibility change.
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).Text = String.Format("undo: {0}", CStr(entry.UndoPosition))
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).Text = String.Format("redo: {0}", CStr(entry.UndoBatches.Count - entry.UndoPosition))
            End If
            ' Undo is disabled at position 0, and Redo when the position equals the batch count,
            ' so neither handler is offered at an end of the history.
            If entry.UndoPosition = 0 Then
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).Enabled = False
            Else
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexUndo).Enabled = True
            End If
            If entry.UndoBatches.Count - entry.UndoPosition = 0 Then
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).Enabled = False
            Else
                DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(VIndex), ToolStripMenuItem).DropDownItems.Item(VIndexRedo).Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a notification that a client changed a tracked calibration. It marks the entry
    ''' modified, records the changed bytes as a new undo step when provided, copies the incoming
    ''' descriptive fields into the stored data, and forwards it with
    ''' SendCalibrationDataExceptClient.
    ''' </summary>
    Public Sub RecordEdit(ByVal editData As PassaggioDatiEditazioneCalibrazione, ByVal changes() As ModifiedByteInfo)

        ' se sono io a causa della modifica salto la gestione della lista
        If editData.ECTModifierClientID = ECTModifierClientIDEnum.MainMenu Then Return

        ' Same validity rule as RegisterEdit. Changes for a calibration that is not in Entries are
        ' ignored, since only matching entries are updated.
        If New String(editData.FullDeviceNameWithMultiIDAndElf).Trim = "" Or editData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = 0 Then
            Return
        End If

        For Each OD As CalibrationEntry In Entries
            'ho trovato la calibrazione
            If UguaglianzaDatiEditazioneCalibrazione(OD.CalibrationData, editData) Then
                'setta che e' stato modificato
                OD.IsModified = True

                ' A client that records an edit without having registered is still added as a
                ' reference.
                If Not OD.ClientReferences(editData.ECTModifierClientID).Contains(New String(editData.ECTObjectGUID)) Then
                    OD.ClientReferences(editData.ECTModifierClientID).Add(New String(editData.ECTObjectGUID))
                End If

                'se il messaggio contiene le modifiche aggiorno la lista undo
                If changes IsNot Nothing Then
                    ' A new step discards every step past the current position. At position 0
                    ' everything is redo history, so the list is cleared. Otherwise the tail is
                    ' cut: with 5 batches at position 3, indexes 3 and 4 go, the new batch becomes
                    ' the fourth, and the position becomes 4.
                    If OD.UndoPosition = 0 Then
                        OD.UndoBatches.Clear()
                    Else
                        If OD.UndoBatches.Count > OD.UndoPosition Then
                            OD.UndoBatches.RemoveRange(OD.UndoPosition, OD.UndoBatches.Count - OD.UndoPosition)
                        End If
                    End If
                    ' The snapshot keeps the changes array it is given, with each byte's offset,
                    ' valueBefore and valueAfter that ApplyUndoRedo later writes back.
                    Dim VSnapshot As New ByteChangeSnapshot(changes)
                    OD.UndoBatches.Add(VSnapshot)
                    ' The position always ends at the last batch after recording, so Redo is
                    ' disabled until an undo.
                    OD.UndoPosition = OD.UndoBatches.Count
                    UpdateUndoMenuItems(OD)
                End If

                ' Fields are copied one by one instead of replacing CalibrationData, so the Index
                ' and StartTick set by RegisterEdit are kept.
                OD.CalibrationData.ECTObjectGUID = editData.ECTObjectGUID
                OD.CalibrationData.ChangedMemoryAreaStartAddress = editData.ChangedMemoryAreaStartAddress
                OD.CalibrationData.ChangedMemoryAreaSize = editData.ChangedMemoryAreaSize
                OD.CalibrationData.FullDeviceNameWithMultiIDAndElf = editData.FullDeviceNameWithMultiIDAndElf
                OD.CalibrationData.CalibrationCategory = editData.CalibrationCategory
                OD.CalibrationData.CalibrationDescriptor = editData.CalibrationDescriptor
                OD.CalibrationData.CalibrationExtensionWithoutStartingDot = editData.CalibrationExtensionWithoutStartingDot
                OD.CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex = editData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex
                OD.CalibrationData.CalibrationStartAddress = editData.CalibrationStartAddress
                OD.CalibrationData.CalibrationSize = editData.CalibrationSize
                OD.CalibrationData.DD_ByteUpdateDelay = editData.DD_ByteUpdateDelay
                OD.CalibrationData.DD_PageSize = editData.DD_PageSize
                OD.CalibrationData.ECTModifierClientID = editData.ECTModifierClientID
                ' Unlike RegisterEdit, this forwards with SendCalibrationDataExceptClient, after
                ' ECTModifierClientID has been set to the reporting client.
                CalibrationDataSender.SendCalibrationDataExceptClient(OD)
                Exit For
            End If
        Next OD

    End Sub

    ''' <summary>
    ''' Empties Entries. Before each entry goes, its references in slots 2, 3 and 9, the only slots
    ''' GetReferenceCount counts, are cleared so ClearUnreferencedDevice runs its cleanup. The
    ''' drop-down is not rebuilt here.
    ''' </summary>
    Public Sub ClearAllEntries()

        Dim VRestart As Boolean

        Do

            VRestart = False
            For Each ODL As CalibrationEntry In Entries

                ' elimino eventuali note dei client
                ODL.ClientReferences(2).Clear()
                ODL.ClientReferences(3).Clear()
                ODL.ClientReferences(9).Clear()

                ' With those three slots empty, the reference count is zero, so
                ' ClearUnreferencedDevice always proceeds here: it offers a reload for a modified
                ' entry and resets the common password.
                ODL.ClearUnreferencedDevice()

                ' Removing invalidates the enumerator, so the scan restarts; each pass removes the
                ' first remaining entry until the list is empty.
                Entries.Remove(ODL)

                VRestart = True
                Exit For

            Next ODL

        Loop Until VRestart = False

    End Sub

    ''' <summary>
    ''' Reads size bytes from address into a 1-based buffer, in pages. It returns False as soon as a
    ''' page read fails or returns a different byte count, in which case the ByRef buffer is left as
    ''' it was.
    ''' </summary>
    Public Function ReadMemoryRange(ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer, ByVal highPriority As Boolean, ByRef buffer() As Byte) As Boolean

        'MEMORY BUFFER 1 based
        Dim VBytesRead As Integer
        Dim VBufferRiletto As Boolean
        Dim VPageSize As Integer
        ' Sizes up to 4096 bytes are read in 128-byte pages; anything larger is read as a single
        ' page of the full size.
        If size > 4096 Then
            VPageSize = size
        Else
            VPageSize = 128
        End If

        Dim VReceived, VPageLimit, VRemainder, VPage, VPageCount As Integer
        Dim VMbBuf1Based() As Byte
        Dim VBytesRequested As Integer
        Dim VPageBuffer() As Byte = {}

        If VPageSize = 0 Then Return False
        If address < 0 Or size <= 0 Then Return False

        ' Page count and remainder. For example, size 300 gives 2 full pages of 128 (256 bytes)
        ' and a 44-byte remainder, while size 5000 gives one page of 5000 and no remainder.
        VPageLimit = VPageSize
        VPageCount = CInt(Int(size / VPageLimit))
        VRemainder = size - VPageLimit * VPageCount
        ' VMbBuf1Based has indexes 0 to size, and bytes go in at 1 to size.
        ReDim VMbBuf1Based(size)

        ' Lettura pagine intere
        For VPage = 1 To VPageCount
            ' The download call signals success with a return value of 1 and fills VPageBuffer
            ' from index 1.
            VBufferRiletto = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(highPriority, deviceKey, address, VPageLimit, VPageBuffer) = 1
            If Not VBufferRiletto Then Return VBufferRiletto
            ' With a 1-based buffer, UBound equals the number of bytes received, so any mismatch
            ' with the requested page length aborts the read.
            VReceived = UBound(VPageBuffer)
            If VReceived <> VPageLimit Then
                Return False
            End If

            ' Each page lands right after the bytes already read: the first 128-byte page goes to
            ' 1 to 128, the second to 129 to 256.
            Array.ConstrainedCopy(VPageBuffer, 1, VMbBuf1Based, VBytesRead + 1, VReceived)
            VBytesRead += VReceived
            ' The device address advances by one page for the next read.
            address = CULng(address + VPageLimit)
            VBytesRequested = VPage * VPageLimit
        Next VPage

        ' Lettura pagina residua
        If VRemainder > 0 Then
            ' The last, shorter read uses the address left after the full pages, for example
            ' base+256 for the 44-byte tail of a 300-byte read.
            VBufferRiletto = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(highPriority, deviceKey, address, VRemainder, VPageBuffer) = 1
            If Not VBufferRiletto Then Return VBufferRiletto
            VReceived = UBound(VPageBuffer)
            If VReceived <> VRemainder Then
                Return False
            End If

            Array.ConstrainedCopy(VPageBuffer, 1, VMbBuf1Based, VBytesRead + 1, VReceived)
            VBytesRead += VReceived
        End If

        ' Taglio il buffer al numero di byte letti
        ReDim buffer(VBytesRead)

        ' The result keeps the 1-based layout: buffer(1) to buffer(VBytesRead) hold the data and
        ' buffer(0) is unused.
        Array.ConstrainedCopy(VMbBuf1Based, 1, buffer, 1, VBytesRead)

        Return VBufferRiletto

    End Function

    ''' <summary>
    ''' Decides whether a calibration may be written. Devices whose map-switch field is empty are
    ''' always allowed. Otherwise it derives the calibration's data-begin address from the map and
    ''' AMM start addresses, then defers to CheckPasswordAndOpenMap without forcing a prompt.
    ''' </summary>
    Public Function ValidateCalibrationAccess(ByVal deviceData As DataSet, _
                                              ByVal deviceKey As String, _
                                              ByVal address As ULong, _
                                              ByVal calibrationIndex As Integer, _
                                              ByVal category As LandaVik.LorneNex.SoftwareCategory, _
                                              ByVal extension As String) As Boolean

        Dim VMapSwitchContent As String = MainMenuStartup.ServerNodes(0).ECTCommObj.GetMapSwitchFieldContent(deviceData)
        Dim VMapDcpContent As String = MainMenuStartup.ServerNodes(0).ECTCommObj.ContenutoCampoMapDcpFromOpenedDatabase(deviceData)
        Dim VWrongModificationSignal As Integer

        ' An empty map-switch field means there is no map to open, so access is granted right
        ' away.
        If VMapSwitchContent <> "" Then

            Dim VMapEndAddress As AddressS

            ' The map end address is resolved from the map DCP content, or from
            ' GetMapDcpOrLegacyDefault's default. If it cannot be resolved, message 32 is shown
            ' and access is refused.
            VMapEndAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, deviceKey, "", "", GetMapDcpOrLegacyDefault(VMapDcpContent), VWrongModificationSignal)
            If Not VMapEndAddress.IsOK Then
                Dim VParameters(-1) As String
                MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 32, VParameters)
                Return False
            End If

            'Leggiamo la tabella MemoryMap andando a individuare le informazioni del XA_AMMStartAddress
            Dim Vdrr() As DataRow = New DataRow() {}
            Dim VTypeCount As CalibrationTypeCount = Nothing
            ' Only the first MemoryMap row for this category and extension supplies
            ' XA_AMMStartAddress. With no rows, the AddressS created just below is used as it
            ' stands.
            MainMenuStartup.DevicesXmlStore.RicavaInsiemi_download_upload_editable_exportable(deviceData.Tables("MemoryMap"), category, extension, Vdrr, VTypeCount)
            Dim VAddS_Calibration_AMM_Start_Address As New AddressS
            If Vdrr.Length > 0 Then
                VAddS_Calibration_AMM_Start_Address = MainMenuStartup.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(True, deviceKey, Vdrr(0), "XA_AMMStartAddress")
            End If

            ' The data length is the gap between AMM start and map end. For example, AMM start
            ' &H8000 and map end &H7F00 give &H100, and a calibration address of &H9000 then
            ' yields a data-begin address of &H8F00.
            Dim M_dataLength As Int64 = CLng(VAddS_Calibration_AMM_Start_Address.ReadOnlyAddressValue) - CLng(VMapEndAddress.ReadOnlyAddressValue)
            Dim M_dataBeginAbsoluteAddress As New AddressS

            ' An address below that length would go negative as an unsigned value, so the
            ' data-begin address is initialized instead.
            If address >= M_dataLength Then
                M_dataBeginAbsoluteAddress.SetAddress(CULng(address - M_dataLength))
            Else
                M_dataBeginAbsoluteAddress.Initialize()
            End If
            Dim VModifiedLimitIsReached As Boolean = False
            ' The limit-reached flag is collected but not passed back, so callers only see the
            ' Boolean result.
            Return CheckPasswordAndOpenMap(deviceKey, category, calibrationIndex, VMapSwitchContent, M_dataBeginAbsoluteAddress, False, VModifiedLimitIsReached)
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Checks the table password for one calibration and, if it passes, opens its map with
    ''' ApriMappa. An empty device key or map content counts as success. limitReached is filled by
    ''' the password check and returned ByRef.
    ''' </summary>
    Public Function CheckPasswordAndOpenMap(ByVal deviceKey As String, _
                                            ByVal category As LandaVik.LorneNex.SoftwareCategory, _
                                            ByVal calibrationIndex As Integer, _
                                            ByVal mapContent As String, _
                                            ByVal address As AddressS, _
                                            ByVal forcePrompt As Boolean, _
                                            ByRef limitReached As Boolean) As Boolean

        Dim VResult As Boolean = True
        If deviceKey = "" Then Return VResult

        'se la tabella password è vuota esco
        If mapContent = "" Then Return VResult

        ' An index of 0 is treated as the first calibration, since indexes here are 1-based.
        If calibrationIndex = 0 Then calibrationIndex = 1

        Dim VPasswordAsked As Boolean = False
        Dim VPasswordChanged As Boolean = False

        ' The password check takes the form's title, the communication object, the data-begin
        ' address and the index converted to Short. It reports through ByRef flags whether a
        ' password was asked for or changed, and whether a limit was reached.
        If Not MainMenuStartup.CalibrationTool.Check_Parola_Tabelle(CType(My.Forms.MainMenuForm, Form).Text, _
                                                                    True, _
                                                                    MainMenuStartup.ServerNodes(0).ECTCommObj, _
                                                                    deviceKey, _
                                                                    address.ReadOnlyAddressValue, _
                                                                    CShort(calibrationIndex), _
                                                                    MenuItemHelper.FallbackMenuData, _
                                                                    MainMenuStartup.LanguageCode, _
                                                                    forcePrompt, _
                                                                    VPasswordAsked, _
                                                                    VPasswordChanged, _
                                                                    limitReached) Then
            VResult = False
        Else
            ' The map is opened only after the password check passes, and its result becomes the
            ' return value.
            VResult = MainMenuStartup.ServerNodes(0).ECTCommObj.ApriMappa(deviceKey, _
                                                                          mapContent, _
                                                                          calibrationIndex, _
                                                                          True)

            ' A changed password is announced with the category, index and main-menu window name,
            ' after the map has been opened.
            If VPasswordChanged Then LandaVik.ProcessAndWindowModule.CalibrationPasswordHasChanged(category, _
                                                                                                        calibrationIndex, _
                                                                                                        ToolWindowController.GetMainMenuWindowName())

        End If

        Return VResult

    End Function

    'proc per riportare l'avvio della ECU alla procedura di verifica firmware / firmware update
    Public Sub ProcessResetAddress(ByVal owner As Form, ByVal deviceData As System.Data.DataSet, ByVal deviceKey As String)

        ' Handles the reset address of the setup calibration. After the user confirms, it writes
        ' command &H10 there, reads the location back to see whether the command was confirmed,
        ' reports the outcome, and always writes 0 to the address at the end.
        Dim Vdt_MM As DataTable
        Vdt_MM = deviceData.Tables("MemoryMap")

        Dim VNomeCampoXA_ResetECUAddress As String = "XA_ResetECUAddress"
        ' Devices whose MemoryMap has no XA_ResetECUAddress column have no reset address, so there
        ' is nothing to do.
        If Not Vdt_MM.Columns.Contains(VNomeCampoXA_ResetECUAddress) Then
            Exit Sub
        End If

        Dim Vdrr() As DataRow = New DataRow() {}
        Dim VTypeCount As CalibrationTypeCount = Nothing
        ' The rows are selected for the SetupCalibration category with an empty extension, and
        ' only the first row's reset-address field is used.
        MainMenuStartup.DevicesXmlStore.RicavaInsiemi_download_upload_editable_exportable(deviceData.Tables("MemoryMap"), LandaVik.LorneNex.SoftwareCategory.SetupCalibration, "", Vdrr, VTypeCount)

        If CStr(Vdrr(0)(VNomeCampoXA_ResetECUAddress)) = "" Then
            Exit Sub
        End If

        Dim VParameters(-1) As String
        Dim VAnswer As Integer
        ' The user is asked with message 78; any answer other than Yes stops here, before anything
        ' is written.
        VAnswer = MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, _
                                                          MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo, _
                                                          78, VParameters)

        If VAnswer <> MsgBoxResult.Yes Then Exit Sub

        Dim VAddressSize As Integer
        Dim VControl As New CtrlWinClass()
        ' The address text is resolved to an absolute address, and its size in bytes comes back
        ' through VAddressSize.
        Dim VResetAddress As AddressS = MainMenuStartup.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, _
                                                                                                                                                  deviceKey, "", "", _
                                                                                                                                                  CStr(Vdrr(0)(VNomeCampoXA_ResetECUAddress)), VAddressSize)
        VControl.VarAddressAndSize.VarSource.FullAddressProperty(True).SetAddress(VResetAddress.ReadOnlyAddressValue)
        VControl.VarAddressAndSize.VarSource.FullAddressProperty(True).SetOK(VResetAddress.IsOK)

        ' The resolved address and its OK flag are stored on the CtrlWinClass first, and that copy
        ' is what is tested and used. An unresolved address shows a communication-problem message
        ' instead of writing.
        If Not VControl.VarAddressAndSize.VarSource.FullAddressProperty(True).IsOK Then
            MainMenuStartup.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceKey, _
                                                                                     MenuItemHelper.FallbackMenuData, _
                                                                                     MainMenuStartup.HelpLanguageIndex, _
                                                                                     VoceDiDatabaseMenu(MenuItemHelper.FallbackMenuData, _
                                                                                                        "CommunicationErrorMessages", _
                                                                                                        "DETAILED_ERROR_Reset_Address", _
                                                                                                        MainMenuStartup.LanguageCode, Nothing), _
                                                                                     False)
            Exit Sub
        End If

        ' The write and the read-back both use the resolved size.
        VControl.VarAddressAndSize.VarSource.VariableDesignedSize(True) = VAddressSize
        VControl.DbMisBasePuro_set(deviceKey)
        ' The command value is written as a number of VariableDesignedSize bytes, in the device
        ' byte order given by LSBMSB.
        Dim VCommand As UInt32 = &H10

        MainMenuStartup.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, VControl.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, VCommand, VControl.VarAddressAndSize.VarSource.VariableDesignedSize(True), MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)

        ' A pause via msPause(100) separates the write from the read-back.
        GallaNor.TimeModule.msPause(100)

        Dim VReadValue As ULong
        Dim VReadBytes() As Byte = {}
        Dim VBufferRiletto As Boolean
        Dim VNotUsedCurrentValidBitRequestwRead As Integer

        VBufferRiletto = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(True, deviceKey, VControl.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, VControl.VarAddressAndSize.VarSource.VariableDesignedSize(True), VNotUsedCurrentValidBitRequestwRead, VReadValue, VReadBytes)

        ' Confirmation means the read-back has at least 3 bytes and element 2 equals the command
        ' plus 128, which is &H90 for &H10. Message 76 reports success and 77 failure.
        If VReadBytes IsNot Nothing AndAlso VReadBytes.Length > 2 AndAlso CLng(VReadBytes(2)) = CLng(VCommand) + 128 Then
            ' Comando confermato dal BootLoader
            Dim VConfirmParameters(-1) As String
            MainMenuStartup.ShowMessageBoxWithTitle(owner, MenuItemHelper.FallbackMenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 76, VConfirmParameters)
        Else
            ' Comando non confermato dal BootLoader
            Dim VErrorParameters(-1) As String
            MainMenuStartup.ShowMessageBoxWithTitle(owner, MenuItemHelper.FallbackMenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 77, VErrorParameters)
        End If
        VCommand = &H0
        ' Writing 0 to the same address runs whatever the outcome, so the command does not stay in
        ' place after the check.
        MainMenuStartup.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, VControl.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, VCommand, VControl.VarAddressAndSize.VarSource.VariableDesignedSize(True), MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)

    End Sub

    ''' <summary>
    ''' Reads size bytes at address and decodes them as UTF-8. The read buffer is 1-based, so
    ''' decoding starts at index 1. Any read that does not return exactly size bytes yields an empty
    ''' string.
    ''' </summary>
    Public Function ReadVersionString(ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer) As String

        ReadVersionString = ""

        Dim VDaTrovare() As Byte = {}
        Dim VDaTrov As Boolean

        If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(True, deviceKey, address, size, VDaTrovare, VDaTrov) = size Then
            ReadVersionString = System.Text.Encoding.UTF8.GetString(VDaTrovare, 1, size)
        End If

    End Function

    ''' <summary>
    ''' Writes count bytes from the 0-based data array to address in blocks of blockSize (capped at
    ''' 8), pausing after each write. It then reads the range back and compares it with data,
    ''' retrying the read for about 500 ticks. Returns True only if a read-back matched.
    ''' </summary>
    Public Function WriteAndVerifyBytes(ByVal deviceKey As String, _
                                        ByVal address As UInt64, _
                                        ByVal data() As Byte, _
                                        ByVal count As Integer, _
                                        ByVal blockSize As Integer, _
                                        ByVal byteDelay As Integer) As Boolean

        ' Blocks larger than 8 bytes are not used; any larger value is treated as 8.
        If blockSize > 8 Then blockSize = 8
        Dim VStartAddress As UInt64 = address
        Dim VIndex, VCheckIndex As Integer
        Dim VVerified As Boolean
        Dim VBuffer() As Byte
        Dim VTickCount As Double
        Dim VAttemptIndex As Integer

        ' A write that fits in one block goes out in a single call. The 1-based buffer holds
        ' data(0) at index 1, and the pause scales with the byte count.
        If count <= blockSize Then
            ReDim VBuffer(count)
            For VIndex = 1 To count
                VBuffer(VIndex) = data(VIndex - 1)
            Next VIndex
            MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(deviceKey, VStartAddress, VBuffer, 1, count)
            GallaNor.TimeModule.msPause(CShort(byteDelay) * count)
        Else
            ' Block sizes 2, 4 and 8 write in chunks; every other value, including 1, 3, 5, 6 and
            ' 7, falls through to the byte-by-byte branch below.
            Select Case blockSize
                Case 2, 4, 8
                    Dim VOffset As Integer = 0
                    Dim VChunk As Integer
                    VIndex = 0
                    While VIndex < count

                        ReDim VBuffer(blockSize)

                        VChunk = blockSize
                        ' The last chunk is shortened to what remains. For example, count 10 with
                        ' blockSize 4 writes 4, 4 and 2 bytes at offsets 0, 4 and 8.
                        If VIndex + VChunk > count Then
                            VChunk = count - VIndex
                        End If

                        For VPos As Integer = 1 To VChunk
                            VIndex += 1
                            VBuffer(VPos) = data(VIndex - 1)
                        Next VPos

                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(deviceKey, CULng(VStartAddress + VOffset), VBuffer, 1, VChunk)
                        VOffset += VChunk

                        ' The pause is byteDelay times the full blockSize even for a shortened
                        ' last chunk.
                        GallaNor.TimeModule.msPause(CShort(byteDelay) * blockSize)

                    End While

                ' One write per byte, each at its own address (start + VIndex-1), with a pause of
                ' byteDelay after each.
                Case Else '8bit
                    ReDim VBuffer(1)

                    For VIndex = 1 To count

                        VBuffer(1) = data(VIndex - 1)

                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(deviceKey, CULng(VStartAddress + (VIndex - 1)), VBuffer, 1, 1)

                        GallaNor.TimeModule.msPause(CShort(byteDelay))
                    Next VIndex

            End Select
        End If

        ' One extra pause before reading back, so the last write has time to settle.
        GallaNor.TimeModule.msPause(CShort(byteDelay))

        VTickCount = My.Computer.Clock.TickCount
        VAttemptIndex = 0
        Dim VReadBack() As Byte
        Dim VSign As Boolean
        ' At least one read-back is always made. Retries continue only while fewer than 500 ticks
        ' have passed since the first attempt, counting from My.Computer.Clock.TickCount.
        Do
            VAttemptIndex += 1
            'imposto che i byte coincidono, al primo che trovo diverso forzo a false l'uscita
            VVerified = True
            VReadBack = New Byte() {}
            ' The read-back is 1-based while data is 0-based, hence the comparison of VReadBack(i)
            ' with data(i-1). A short read counts as a mismatch.
            If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(True, deviceKey, address, count, VReadBack, VSign) = count Then
                For VCheckIndex = 1 To count
                    If VReadBack(VCheckIndex) <> data(VCheckIndex - 1) Then
                        VVerified = False
                        Exit For
                    End If
                Next VCheckIndex
            Else
                VVerified = False
            End If
            If VVerified Then Exit Do
        Loop While My.Computer.Clock.TickCount - VTickCount < 500

        Return VVerified

    End Function

    ''' <summary>
    ''' Asks the user for a name, seeded from noteText, that must be a valid Windows file name of 1
    ''' to size UTF-8 bytes. It then writes that name, space-padded to exactly size bytes and
    ''' followed by the current date and time when there is room, to the note area, retrying byte by
    ''' byte if the block write cannot be verified.
    ''' </summary>
    Public Sub WriteDeviceNote(ByVal deviceKey As String, _
                               ByVal noteText As String, _
                               ByVal address As ULong, _
                               ByVal size As Integer, _
                               ByVal byteDelay As Integer)

        'Questo blocco scrive nella zona relativa a date and version

        Dim VOutput As String
        Dim VCancelled As Boolean = False
        Dim VDateAndTimeString As String = ""
        Dim VTitle As String = ""
        Dim VIndex As Integer
        Dim VWriteBuffer() As Byte

        Dim VOriginalText As String = ""
        VOriginalText = noteText
        VTitle = VOriginalText
        Dim VTitleLength As Integer = System.Text.Encoding.UTF8.GetBytes(VTitle).Length

        Do
            ' tolgo i caratteri che eccedono la lunghezza consentita
            Do While VTitleLength > size
                ' Characters are removed from the end until the UTF-8 length fits. Trimming whole
                ' characters keeps multi-byte characters intact, so a title can end up shorter
                ' than size bytes.
                VTitle = VTitle.Substring(0, VTitle.Length - 1)
                VTitleLength = System.Text.Encoding.UTF8.GetBytes(VTitle).Length
            Loop

            Dim VParameters(0) As String
            ' The input prompt receives the allowed range as a parameter, for example " 1->32"
            ' when size is 32.
            VParameters(0) = " 1->" & Trim(Str(size))
            VTitle = Trim(MainMenuStartup.ShowInputBox(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, _
                                                       MainMenuStartup.LanguageCode, 4, _
                                                       VParameters, VTitle, "", VCancelled, False))
            VTitleLength = System.Text.Encoding.UTF8.GetBytes(VTitle).Length

            ' The prompt repeats until the name is a valid Windows file name with 1 to size bytes,
            ' or the user cancels.
            If (LandaVik.FileModule.FilenameIsAValidWindowsFileName(VTitle) And VTitleLength > 0 And VTitleLength <= size) Or VCancelled Then
                Exit Do
            End If
        Loop

        ' A cancelled or blank entry writes nothing, and write access is never enabled in that
        ' case.
        If Trim(VTitle) <> "" And Not VCancelled Then

            ' Salvataggio calibrazione - Data
            Dim VData As String = LandaVik.StringModule.DataMeseGiornoAnno()

            ' Salvataggio calibrazione - Ora
            Dim VTime1 As String = Format(CDate(TimeString), "HH:mm")

            ' The stamp is the date from DataMeseGiornoAnno, a space, and the time as HH:mm.
            VDateAndTimeString = VData & " " & VTime1

            Dim VLength As Integer = System.Text.Encoding.UTF8.GetBytes(VTitle).Length

            ' A second trim applies the same byte-length rule to the confirmed title.
            While VLength > size
                VTitle = VTitle.Substring(0, VTitle.Length - 1)
                VLength = System.Text.Encoding.UTF8.GetBytes(VTitle).Length
            End While

            Dim VBytes() As Byte
            Dim bTitle() As Byte
            Dim bDate() As Byte

            ' When size leaves at least 17 bytes beyond the title, the layout is title, padding
            ' spaces, then the date-time stamp at the end. For example, size 32 with an 8-byte
            ' title and a 16-byte stamp gets 8 spaces.
            If (size - 17) >= VLength Then
                bTitle = System.Text.Encoding.UTF8.GetBytes(VTitle)
                bDate = System.Text.Encoding.UTF8.GetBytes(VDateAndTimeString)

                Dim bSpaces() As Byte = {}
                ' If the stamp does not fit beside the title, no spaces are added. The
                ' concatenation is then longer than size, and the Array.Resize below cuts it back.
                If (size - bTitle.Length - bDate.Length) > 0 Then
                    ' ho spazio per degli spazi!
                    Array.Resize(bSpaces, size - bTitle.Length - bDate.Length)

                    For iSpace As Integer = 0 To bSpaces.Length - 1
                        bSpaces(iSpace) = CByte(LandaVik.StringModule.ASCASCII(" "))
                    Next iSpace

                End If

                Dim bTitleOutput() As Byte = TorriRix.ArrayHelper.ConcatArrayLINQ({bTitle, bSpaces, bDate})

                VOutput = System.Text.Encoding.UTF8.GetString(bTitleOutput)

            Else
                ' Not enough room for the stamp: the title is padded with spaces to size, and the
                ' date and time values are blanked.
                bTitle = System.Text.Encoding.UTF8.GetBytes(VTitle)

                Dim bSpaces() As Byte = {}
                If (size - bTitle.Length) > 0 Then
                    ' ho spazio per degli spazi!
                    Array.Resize(bSpaces, size - bTitle.Length)

                    For iSpace As Integer = 0 To bSpaces.Length - 1
                        bSpaces(iSpace) = CByte(LandaVik.StringModule.ASCASCII(" "))
                    Next iSpace

                End If

                Dim bTitleOutput() As Byte = TorriRix.ArrayHelper.ConcatArrayLINQ({bTitle, bSpaces})

                VOutput = System.Text.Encoding.UTF8.GetString(bTitleOutput)

                VDateAndTimeString = ""
                VTime1 = ""
                VData = ""

            End If

            'Abilitazione della scrittura dell'ECU
            MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_EnWren()
            ' The bytes are re-encoded from the assembled string and resized to exactly size, so
            ' the written block is always size bytes: longer output is cut and shorter output is
            ' padded with zeros.
            VBytes = System.Text.Encoding.UTF8.GetBytes(VOutput)
            ' The 0-based copy below is the layout WriteAndVerifyBytes expects for its data
            ' argument.
            Array.Resize(VBytes, size)

            ReDim VWriteBuffer(size)

            For VIndex = 0 To size - 1
                VWriteBuffer(VIndex) = VBytes(VIndex)
            Next VIndex

            ' The first attempt writes the whole note in 4-byte blocks and verifies it.
            If Not WriteAndVerifyBytes(deviceKey, address, VWriteBuffer, size, 4, byteDelay) Then

                'prova a scrivere ciascun byte separatamente
                For VIndex = 1 To size

                    VWriteBuffer(0) = VBytes(VIndex - 1)
                    ' The fallback writes and verifies one byte at a time at address+i, using
                    ' element 0 of the buffer as the single data byte. The first byte that fails
                    ' shows the write error and stops the loop.
                    If Not WriteAndVerifyBytes(deviceKey, CULng((VIndex - 1) + address), VWriteBuffer, 1, 1, byteDelay) Then
                        ShowWriteError(deviceKey)
                        Exit For
                    End If
                Next VIndex

            End If

            'blocco nuovamente la scrittura dopo le modifiche effettuate
            MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_DisWren()
        End If
    End Sub

    ''' <summary>
    ''' Shows message 33 with the device key as its only parameter.
    ''' </summary>
    Public Sub ShowWriteError(ByVal deviceKey As String)

        Dim VParameters(0) As String
        VParameters(0) = deviceKey
        MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 33, VParameters)

    End Sub

    ''' <summary>
    ''' Holds one batch of byte changes with its edit data and packet kind. The changes array is set
    ''' and read only through SetModifiedBytes and GetModifiedBytes, and starts empty.
    ''' </summary>
    Public Class ByteChangeBatch

        Public EditData As PassaggioDatiEditazioneCalibrazione
        Private ModifiedBytes() As ModifiedByteInfo = {}
        Public Kind As PacketKind

        Public Sub SetModifiedBytes(ByVal changes() As ModifiedByteInfo)
            ModifiedBytes = changes
        End Sub

        Public Function GetModifiedBytes() As ModifiedByteInfo()
            Return ModifiedBytes
        End Function

    End Class

    ''' <summary>
    ''' One undo step: the array of ModifiedByteInfo given to the constructor, which ApplyUndoRedo
    ''' reads for valueBefore on undo and valueAfter on redo. The field is ReadOnly, so the
    ''' reference cannot be replaced after construction.
    ''' </summary>
    Public Class ByteChangeSnapshot
        Private ReadOnly ModifiedBytes() As ModifiedByteInfo
        Public Sub New(ByVal changes() As ModifiedByteInfo)
            ModifiedBytes = changes
        End Sub
        Public Function GetModifiedBytes() As ModifiedByteInfo()
            Return ModifiedBytes
        End Function
    End Class

    ' Classe che contiene tutti i parametri di una calibrazione in editazione ed eventuali operazioni di undo
    Public Class CalibrationEntry

        ''' <summary>
        ''' Indexed by client ID from 0 to 30, each list holding the GUID strings of that client's
        ''' objects that hold this calibration. The constructor creates all 31 lists, so none is
        ''' Nothing.
        ''' </summary>
        Friend ClientReferences(30) As List(Of String)
        Friend CalibrationData As PassaggioDatiEditazioneCalibrazione
        Friend IsModified As Boolean
        Friend LastSavedNotes As String
        ''' <summary>
        ''' UndoBatches with UndoPosition form a linear history: batches before the position are
        ''' applied and can be undone, and batches from the position on can be redone. The position
        ''' runs from 0 to UndoBatches.Count.
        ''' </summary>
        Friend UndoBatches As List(Of ByteChangeSnapshot)
        Friend UndoPosition As Integer

        ''' <summary>
        ''' Only client slots 2, 3 and 9 are counted; GUIDs stored under any other client ID never
        ''' keep an entry alive.
        ''' </summary>
        Public Function GetReferenceCount() As Integer

            Return ClientReferences(2).Count + ClientReferences(3).Count + ClientReferences(9).Count

        End Function

        ''' <summary>
        ''' Runs only when no counted references remain. A modified calibration first goes through
        ''' LoadCalibrationFromDevice. The device library and its main properties are then loaded,
        ''' and the common password of this calibration index is reset to an empty string.
        ''' </summary>
        Public Sub ClearUnreferencedDevice()

            If GetReferenceCount() <> 0 Then Exit Sub

            If IsModified Then
                ' The reload offers to rewrite the note and, for category 3, the reset command,
                ' using the main form as owner.
                LoadCalibrationFromDevice(My.Forms.MainMenuForm)
            End If
            Dim VshortDevice As String
            Dim VDeviceIndex As Integer
            Dim VDevicePath_withoutEID As String
            ' The device is looked up by its trimmed name plus ".XML". The full path is
            ' uppercased, and the multi-device ID taken from the short name is put back into it.
            ' The same resolution appears in every method that loads the device library.
            VshortDevice = New String(CalibrationData.FullDeviceNameWithMultiIDAndElf) : VshortDevice = String.Format("{0}.XML", VshortDevice.Trim)
            VDeviceIndex = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(VshortDevice)
            Dim VMultiDevice As String
            VMultiDevice = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(VshortDevice)

            VDevicePath_withoutEID = MainMenuStartup.DevicesXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(VDeviceIndex).ToUpper

            VDevicePath_withoutEID = MainMenuStartup.DevicesXmlStore.InsertMultiDeviceId(VDevicePath_withoutEID, MainMenuStartup.DevicesXmlStore.ExtractMultiDeviceID(VshortDevice))

            If VDevicePath_withoutEID.Trim <> "" Then
                Dim VDeviceData As New DataSet
                Dim VBlockLibraryFileHasBeenCorrectlyRead As Boolean = False
                Dim VUpdateLibraryAvailable As Boolean = False
                Dim VErrorDescriptionIfAny As String = ""

                Dim VLibraryIsReadOnly As Boolean = False
                Dim VUpdateLibraryPresent As Boolean = False

                Dim VBlockFilePathWhereLibraryLoadedFrom As Boolean
                ' If the library cannot be read the method stops here, and the password reset
                ' below does not run.
                If Not MainMenuStartup.DevicesXmlStore.MyRead_DEVICE_MACRO(MainMenuStartup.DeviceManagementService, _
                                                                           MainMenuStartup.Agent32Service, _
                                                                           MainMenuStartup.AlterDeviceMode, _
                                                                           VDeviceData, _
                                                                           LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(VDevicePath_withoutEID), _
                                                                           VBlockFilePathWhereLibraryLoadedFrom, _
                                                                           VBlockLibraryFileHasBeenCorrectlyRead, _
                                                                           VUpdateLibraryAvailable, _
                                                                           VErrorDescriptionIfAny, _
                                                                           False, _
                                                                           VLibraryIsReadOnly, _
                                                                           VUpdateLibraryPresent, _
                                                                           False, _
                                                                           True) Then Exit Sub

                Dim VFileSharingRestriction2 As Boolean = False
                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.Agent32Service, _
                                                                                           MainMenuStartup.DevicesXmlStore, _
                                                                                           MainMenuStartup.ServerNodes(0).ECTCommObj, _
                                                                                           MainMenuStartup.RecentFiles, False, _
                                                                                           VFileSharingRestriction2, _
                                                                                           False, False, VDeviceData, VLibraryIsReadOnly, VshortDevice, VMultiDevice)

            End If

            ' The password reset uses the multi-ID device key and runs even when the resolved path
            ' was blank.
            MainMenuStartup.CalibrationTool.SetCommonPassword(VMultiDevice, CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex, "")

        End Sub

        'Ripristina la calibrazione modificata riportandola allo status originale
        Public Sub LoadCalibrationFromDevice(ByVal owner As Form)

            ' Handles a calibration whose last reference is gone. With communication open and the
            ' client locked, and after an access check for category 1, it offers to rewrite the
            ' note area from the table part of the note on the device, and for category 3 runs the
            ' reset-address procedure. The library dataset is disposed at the end.
            Dim VDevice As String
            Dim VDevicePath_withoutEID As String
            VDevice = New String(CalibrationData.FullDeviceNameWithMultiIDAndElf) : VDevice = String.Format("{0}.XML", VDevice.Trim)
            Dim VDeviceIndex As Integer = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(VDevice)
            Dim VMultiDevice As String
            VMultiDevice = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(VDevice)
            VDevicePath_withoutEID = MainMenuStartup.DevicesXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(VDeviceIndex).ToUpper
            VDevicePath_withoutEID = MainMenuStartup.DevicesXmlStore.InsertMultiDeviceId(VDevicePath_withoutEID, MainMenuStartup.DevicesXmlStore.ExtractMultiDeviceID(VDevice))

            Dim VDeviceData As New DataSet

            Dim VBlockLibraryFileHasBeenCorrectlyRead As Boolean = False
            Dim VUpdateLibraryAvailable As Boolean = False
            Dim VErrorDescriptionIfAny As String = ""

            Dim VLibraryIsReadOnly As Boolean = False
            Dim VUpdateLibraryPresent As Boolean = False

            Dim VBlockFilePathWhereLibraryLoadedFrom As Boolean
            If Not MainMenuStartup.DevicesXmlStore.MyRead_DEVICE_MACRO(MainMenuStartup.DeviceManagementService, _
                                                                       MainMenuStartup.Agent32Service, _
                                                                       MainMenuStartup.AlterDeviceMode, _
                                                                       VDeviceData, _
                                                                       LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(VDevicePath_withoutEID), _
                                                                       VBlockFilePathWhereLibraryLoadedFrom, _
                                                                       VBlockLibraryFileHasBeenCorrectlyRead, _
                                                                       VUpdateLibraryAvailable, _
                                                                       VErrorDescriptionIfAny, _
                                                                       False, _
                                                                       VLibraryIsReadOnly, _
                                                                       VUpdateLibraryPresent, _
                                                                       False, _
                                                                       True) Then Exit Sub

            Dim VFileSharingRestriction As Boolean = False
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.Agent32Service, _
                                                                                       MainMenuStartup.DevicesXmlStore, _
                                                                                       MainMenuStartup.ServerNodes(0).ECTCommObj, _
                                                                                       MainMenuStartup.RecentFiles, _
                                                                                       False, _
                                                                                       VFileSharingRestriction, _
                                                                                       False, False, VDeviceData, VLibraryIsReadOnly, VDevice, VMultiDevice)

            ' When communication cannot be opened, nothing more is done and there is nothing to
            ' unlock or close.
            If MainMenuStartup.InitializeCommunication() Then

                'Controllo che il database non sia lock
                If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_LockForMe() = 1 Then

                    ' A start address that is not OK means the ECU connection is not usable, so
                    ' nothing is read or written. The unlock below still runs.
                    Dim VAddSsTo_First_Calibration_StartAddress As AddressS
                    VAddSsTo_First_Calibration_StartAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, VMultiDevice, True, True)

                    'controllo che la connessione alla ECU sia valida prima di intraprendere qualsiasi azione
                    If VAddSsTo_First_Calibration_StartAddress.IsOK Then

                        Dim M_NoteAddress As ULong
                        Dim M_NoteSize As Integer

                        ' The note area's address and size come from the CalibrationValues row of
                        ' Type=50 for this descriptor. A size of 0 means the calibration has no
                        ' note area.
                        GetCalibrationAddress(VDeviceData, VMultiDevice, M_NoteAddress, M_NoteSize)

                        Dim VDisinizializzaModifiche As Boolean
                        ' Only category 1 needs the password and map check; other categories go
                        ' ahead without it.
                        Select Case CalibrationData.CalibrationCategory
                            Case 1
                                VDisinizializzaModifiche = ValidateCalibrationAccess(VDeviceData, _
                                                                                     VMultiDevice, _
                                                                                     CalibrationData.CalibrationStartAddress, _
                                                                                     CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex, _
                                                                                     CType(CalibrationData.CalibrationCategory, LandaVik.LorneNex.SoftwareCategory), _
                                                                                     New String(CalibrationData.CalibrationExtensionWithoutStartingDot))

                            Case Else
                                VDisinizializzaModifiche = True

                        End Select

                        If VDisinizializzaModifiche Then

                            If M_NoteSize > 0 Then
                                Dim VCalibrationPart As String = ReadVersionString(VMultiDevice, M_NoteAddress, M_NoteSize)

                                Dim VTABLEPart As String = "", VRecord As String = "", VDesignation As String = ""
                                ' The note text read from the device is split into table, record
                                ' and designation parts, and only the table part is offered for
                                ' rewriting.
                                TalvaLor.CalibrationModule.IsolaPartiNomeTabella(VCalibrationPart, VTABLEPart, VRecord, VDesignation)

                                Dim VParameters() As String = {String.Format(" ({0})", VTABLEPart)}
                                Dim VAnswer As MsgBoxResult
                                VAnswer = MainMenuStartup.ShowMessageBoxWithTitle(owner, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo, 41, VParameters)
                                If VAnswer = MsgBoxResult.Yes Then
                                    ' A Yes answer to message 41 writes the table part back
                                    ' through WriteDeviceNote, which prompts for the final name.
                                    WriteDeviceNote(VMultiDevice, VTABLEPart, M_NoteAddress, M_NoteSize, CalibrationData.DD_ByteUpdateDelay)
                                End If

                            End If

                            ' Category 3 also runs the reset-address procedure on the same owner
                            ' form.
                            If CalibrationData.CalibrationCategory = 3 Then
                                ProcessResetAddress(owner, VDeviceData, VMultiDevice)
                            End If

                        End If

                    End If

                    ' The lock is released on every path after it was granted.
                    MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_UnLockForMe()

                Else
                    Dim VParameters(-1) As String
                    MainMenuStartup.ShowMessageBoxWithTitle(owner, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 79, VParameters)

                End If

                MainMenuStartup.CloseCommunication(True)
            End If

            VDeviceData.Dispose()
        End Sub

        ''' <summary>
        ''' Looks up this calibration's checksum row (Type=10) in CalibrationValues and, when
        ''' exactly one row matches, copies its start byte, length and sub-type into descriptor and
        ''' returns True. With zero or several rows, descriptor is set to Nothing and False is
        ''' returned; SaveCalibration tests for Nothing.
        ''' </summary>
        Public Function GetChecksumDescriptor(ByVal deviceData As DataSet, ByVal deviceKey As String, ByRef descriptor As OggettoDescrittoreClass) As Boolean

            Dim VDescriptor As String
            VDescriptor = New String(CalibrationData.CalibrationDescriptor) : VDescriptor = VDescriptor.Trim

            GetChecksumDescriptor = False

            Dim VViewCalibrationTypesEditableFilter As Boolean = False
            ' The Validated=true filter is added only for ELF-oriented devices whose
            ' CalibrationTypes table has a Validated column.
            If MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).ElfOriented Then
                If deviceData.Tables.Contains("CalibrationTypes") Then
                    If deviceData.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                        VViewCalibrationTypesEditableFilter = True
                    End If
                End If
            End If

            'mi seleziono il codice segnalatore di CheckSum
            Dim VFiltroDati As String
            ' Single quotes in the descriptor are doubled so that DataTable.Select reads them as
            ' part of the string literal.
            VFiltroDati = String.Format("Type=10 AND CalibrationTypeID='{0}'", VDescriptor.Replace("'", "''"))

            If VViewCalibrationTypesEditableFilter Then VFiltroDati = String.Format("{0} And (Validated=true)", VFiltroDati)
            Dim Vdrr2() As DataRow = deviceData.Tables("CalibrationValues").Select(VFiltroDati)

            If Vdrr2.Length = 1 Then

                descriptor.byte_inizio.QByte = CInt(Vdrr2(0)("OffsetByte"))
                descriptor.lunghezza_in_bytes.QByte = CInt(Vdrr2(0)("NByte"))
                descriptor.SubType = CUShort(Vdrr2(0)("SubType"))

                GetChecksumDescriptor = True
            Else
                descriptor = Nothing
            End If

        End Function

        ''' <summary>
        ''' Returns through ByRef parameters the absolute address and size of the calibration's note
        ''' area, taken from the single CalibrationValues row of Type=50 for its descriptor. Both
        ''' stay 0 when there are no matching rows or several.
        ''' </summary>
        Public Sub GetCalibrationAddress(ByVal deviceData As DataSet, ByVal deviceKey As String, ByRef address As ULong, ByRef size As Integer)

            ' Questa operazione ricava l'indirizzo assoluto tabella note

            address = 0
            size = 0

            Dim Vdrr() As DataRow
            Dim VViewCalibrationTypesEditableFilter As Boolean = False
            If MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).ElfOriented Then
                If deviceData.Tables.Contains("CalibrationTypes") Then
                    If deviceData.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                        VViewCalibrationTypesEditableFilter = True
                    End If
                End If
            End If
            Dim VDescriptor As String = New String(CalibrationData.CalibrationDescriptor)
            VDescriptor = VDescriptor.Trim
            ' The filter follows the same rules as GetChecksumDescriptor: escaped quotes, plus
            ' Validated=true on ELF-oriented devices that have that column.
            Dim OdFlt As String = "(CalibrationTypeID='" & VDescriptor.Replace("'", "''") & "') And (Type=" & CStr(50) & ")"
            If VViewCalibrationTypesEditableFilter Then OdFlt &= " And (Validated=true)"
            Vdrr = deviceData.Tables("CalibrationValues").Select(OdFlt)
            If Vdrr.Length = 1 Then
                ' The row's OffsetByte is relative to the calibration start. For example, a start
                ' of &H4000 and an offset of &H20 give &H4020.
                address = CalibrationData.CalibrationStartAddress + CULng(Vdrr(0)("OffsetByte"))
                size = CInt(Vdrr(0)("NByte"))
            End If

        End Sub

        ''' <summary>
        ''' Builds the key used as menu text and Tag, with the form "DEVICE,category
        ''' name,extension,index". The device part is trimmed and uppercased; the extension is only
        ''' trimmed. Keys are compared under Option Compare Text, so case differences in the
        ''' extension do not matter.
        ''' </summary>
        Public Function BuildEntryKey() As String

            Dim VDevice As String = New String(CalibrationData.FullDeviceNameWithMultiIDAndElf)
            VDevice = VDevice.Trim.ToUpper

            Dim VCatName As String = GallaNor.ECTCalibrationMethods.CalibrationCategoryName(CalibrationData.CalibrationCategory)

            Dim VExtensionToCheck As String = New String(CalibrationData.CalibrationExtensionWithoutStartingDot).Trim
            Dim VIndex As String = CStr(CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex)

            Return VDevice & "," & VCatName & "," & VExtensionToCheck & "," & VIndex

        End Function

        ''' <summary>
        ''' Undoes (undo=True) or redoes one recorded step on the device. It reads the smallest
        ''' address range covering the step's bytes, patches in valueBefore or valueAfter, and
        ''' writes the differing bytes through CalibrationTool. It then moves UndoPosition, updates
        ''' the sub-menu, and broadcasts the changed area stamped as a MainMenu change with a new
        ''' GUID.
        ''' </summary>
        Public Sub ApplyUndoRedo(ByVal undo As Boolean)

            Dim VDevice As String = New String(CalibrationData.FullDeviceNameWithMultiIDAndElf)
            VDevice = VDevice.Trim & ".XML"

            Dim VDeviceIndex As Integer = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(VDevice)
            Dim VMultiDevice As String = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(VDevice)

            Dim VDevicePath_withoutEID As String = MainMenuStartup.DevicesXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(VDeviceIndex).ToUpper
            VDevicePath_withoutEID = MainMenuStartup.DevicesXmlStore.InsertMultiDeviceId(VDevicePath_withoutEID, MainMenuStartup.DevicesXmlStore.ExtractMultiDeviceID(VDevice))

            Dim VDeviceData As New DataSet
            Dim VBlockLibraryFileHasBeenCorrectlyRead As Boolean = False
            Dim VUpdateLibraryAvailable As Boolean = False
            Dim VErrorDescriptionIfAny As String = ""

            Dim VLibraryIsReadOnly As Boolean = False
            Dim VUpdateLibraryPresent As Boolean = False

            Dim VBlockFilePathWhereLibraryLoadedFrom As Boolean
            If Not MainMenuStartup.DevicesXmlStore.MyRead_DEVICE_MACRO(MainMenuStartup.DeviceManagementService, _
                                                                       MainMenuStartup.Agent32Service, _
                                                                       MainMenuStartup.AlterDeviceMode, _
                                                                       VDeviceData, _
                                                                       LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(VDevicePath_withoutEID), _
                                                                       VBlockFilePathWhereLibraryLoadedFrom, _
                                                                       VBlockLibraryFileHasBeenCorrectlyRead, _
                                                                       VUpdateLibraryAvailable, _
                                                                       VErrorDescriptionIfAny, _
                                                                       False, _
                                                                       VLibraryIsReadOnly, _
                                                                       VUpdateLibraryPresent, _
                                                                       False, _
                                                                       True) Then Exit Sub

            Dim VFileSharingRestriction2 As Boolean = False
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.Agent32Service, _
                                                                                       MainMenuStartup.DevicesXmlStore, _
                                                                                       MainMenuStartup.ServerNodes(0).ECTCommObj, _
                                                                                       MainMenuStartup.RecentFiles, False, _
                                                                                       VFileSharingRestriction2, _
                                                                                       False, False, VDeviceData, VLibraryIsReadOnly, VDevice, VMultiDevice)

            Dim VUndoFlag As Boolean
            Dim VRedoFlag As Boolean

            If MainMenuStartup.InitializeCommunication() Then

                'Controllo che il database non sia lock
                If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_LockForMe() = 1 Then

                    Dim VAddSsTo_First_Calibration_StartAddress As AddressS
                    VAddSsTo_First_Calibration_StartAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, VMultiDevice, True, True)

                    'controllo che la connessione alla ECU sia valida prima di intraprendere qualsiasi azione
                    If VAddSsTo_First_Calibration_StartAddress.IsOK Then

                        ' The access check (password and map) must pass before any memory is read
                        ' or written; otherwise only a debug line is printed.
                        If ValidateCalibrationAccess(VDeviceData, VMultiDevice, CalibrationData.CalibrationStartAddress, CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex, CType(CalibrationData.CalibrationCategory, LandaVik.LorneNex.SoftwareCategory), New String(CalibrationData.CalibrationExtensionWithoutStartingDot)) Then

                            ' The start is seeded with the largest value and the end with 0, so
                            ' the first changed byte sets both; the loop then widens the range.
                            Dim M_MemoryBufferStart As UInteger = UInteger.MaxValue
                            Dim M_MemoryBufferEnd As UInteger = 0

                            If undo Then

                                'UNDO
                                If UndoPosition > 0 Then
                                    MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_EnWren()

                                    ' Undo applies the batch just before the position, so position
                                    ' 3 undoes index 2. Redo below applies the batch at the
                                    ' position.
                                    Dim VChanges() As ModifiedByteInfo = UndoBatches(UndoPosition - 1).GetModifiedBytes()

                                    ' calcolo indirizzo iniziale e finale del buffer di memoria
                                    Dim VForceAmmUp As Boolean = False
                                    ' Absolute addresses are the calibration start plus each
                                    ' offset, converted to UInteger. For example, offsets 5, 9 and
                                    ' 7 on a start of &H1000 give a range of &H1005 to &H1009.
                                    For Each VModFor As ModifiedByteInfo In VChanges
                                        If M_MemoryBufferStart > CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset) Then
                                            M_MemoryBufferStart = CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset)
                                        End If
                                        If M_MemoryBufferEnd < CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset) Then
                                            M_MemoryBufferEnd = CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset)
                                        End If
                                    Next VModFor
                                    ' In that example the range holds 5 bytes. VReadBuffer is
                                    ' declared large enough, and ReadMemoryRange re-dimensions it
                                    ' anyway.
                                    Dim M_MemoryBufferSize As Integer = CInt(M_MemoryBufferEnd - M_MemoryBufferStart + 1)
                                    Dim VReadBuffer(M_MemoryBufferSize) As Byte
                                    If ReadMemoryRange(VMultiDevice, M_MemoryBufferStart, M_MemoryBufferSize, True, VReadBuffer) Then
                                        Dim VNewBuffer(M_MemoryBufferSize) As Byte
                                        ' Both buffers are 1-based: element 1 holds the byte at
                                        ' M_MemoryBufferStart. The read copy stays as the "before"
                                        ' image for the comparison write.
                                        Array.Copy(VReadBuffer, 1, VNewBuffer, 1, M_MemoryBufferSize)

                                        ' eseguo la modifica manualmente, ripristinando i valori precedenti
                                        Dim VAbsolute As Integer
                                        Dim VRelative As Integer
                                        For VChangeIndex As Integer = 0 To VChanges.Length - 1
                                            ' Each change maps to 1 plus its distance from the
                                            ' range start, so in the example offset 9 lands at
                                            ' VNewBuffer(5). The bounds test skips any byte that
                                            ' would fall outside the buffer.
                                            VAbsolute = CInt(CalibrationData.CalibrationStartAddress + VChanges(VChangeIndex).offset)
                                            VRelative = CInt(VAbsolute - M_MemoryBufferStart)
                                            If VRelative >= 0 And VRelative < VNewBuffer.Length Then
                                                VNewBuffer(1 + VRelative) = VChanges(VChangeIndex).valueBefore
                                            End If
                                        Next VChangeIndex

                                        'Preparo i dati per la modifica comune della ram della calibrazione
                                        Dim VPp As New CalibrationInfoType With {.Devicename = VMultiDevice}
                                        ' The calibration tool is set up with the device,
                                        ' calibration start, byte delay and page size, and with no
                                        ' pending edits, so the write below only carries the
                                        ' differences between the two buffers.
                                        VPp.IndirizzoAssolutoInizioTabSelezionata.SetAddress(CalibrationData.CalibrationStartAddress)
                                        VPp.DD_ByteUpdateDelay = CalibrationData.DD_ByteUpdateDelay
                                        VPp.DD_PageSize = CalibrationData.DD_PageSize
                                        Dim VDataEditato() As ModifiedByteInfo = {}
                                        Array.Resize(VDataEditato, 0) ' cosi non inserisco modifiche
                                        Dim VDatiModificati As New ContenutoArray(0)
                                        Dim VExistingData() As Byte = {0}
                                        MainMenuStartup.CalibrationTool.InizializzaDati(0, VPp, VDataEditato, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.DevicesXmlStore, Nothing, Nothing, _
                                                                                        MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MainMenuStartup.HelpLanguageIndex, _
                                                                                        VDatiModificati, VExistingData, VUndoFlag, _
                                                                                        MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(VMultiDevice).LSBMSB, _
                                                                                        0, 0, 0, 0, 0, 0, False, 0, Nothing)
                                        ' The write starts at the range's offset inside the
                                        ' calibration, which is &H5 in the example, and covers the
                                        ' range's bytes; VNewBuffer is passed as the new image and
                                        ' VReadBuffer as the old.
                                        MainMenuStartup.CalibrationTool.ScritturaDellePartiDiverse(CLng(M_MemoryBufferStart - CalibrationData.CalibrationStartAddress), M_MemoryBufferSize, VNewBuffer, VReadBuffer, 1)
                                        MainMenuStartup.CalibrationTool.RecuperaDatiModificati(VDatiModificati, VExistingData, VUndoFlag, VDataEditato)

                                        If VForceAmmUp = False Then
                                            ' The position moves only after a successful read and
                                            ' write call. Stamping the data as MainMenu with a new
                                            ' GUID makes RegisterEdit and RecordEdit ignore the
                                            ' data if it comes back to this module.
                                            UndoPosition -= 1
                                            UpdateUndoMenuItems(Me)

                                            CalibrationData.ChangedMemoryAreaStartAddress = M_MemoryBufferStart
                                            CalibrationData.ChangedMemoryAreaSize = CInt(M_MemoryBufferEnd - M_MemoryBufferStart + 1)
                                            CalibrationData.ECTModifierClientID = ECTModifierClientIDEnum.MainMenu
                                            CalibrationData.ECTObjectGUID = CType(Guid.NewGuid.ToString, Char())
                                            CalibrationDataSender.SendCalibrationDataExceptClient(Me)
                                        End If

                                    End If

                                    ' Write access is disabled again whether or not the range
                                    ' could be read.
                                    MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_DisWren()

                                End If
                            Else
                                'REDO
                                If UndoPosition < UndoBatches.Count Then
                                    MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_EnWren()

                                    ' Redo takes the batch at the current position, the first one
                                    ' past the applied steps, and writes its valueAfter bytes.
                                    Dim VChanges() As ModifiedByteInfo = UndoBatches(UndoPosition).GetModifiedBytes()

                                    ' calcolo indirizzo iniziale e finale del buffer di memoria
                                    Dim VForceAmmUp As Boolean = False
                                    For Each VModFor As ModifiedByteInfo In VChanges
                                        If M_MemoryBufferStart > CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset) Then
                                            M_MemoryBufferStart = CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset)
                                        End If
                                        If M_MemoryBufferEnd < CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset) Then
                                            M_MemoryBufferEnd = CUInt(CalibrationData.CalibrationStartAddress + VModFor.offset)
                                        End If
                                    Next VModFor

                                    Dim M_MemoryBufferSize As Integer = CInt(M_MemoryBufferEnd - M_MemoryBufferStart + 1)
                                    Dim VReadBuffer(M_MemoryBufferSize) As Byte
                                    If ReadMemoryRange(VMultiDevice, M_MemoryBufferStart, M_MemoryBufferSize, True, VReadBuffer) Then
                                        ' This buffer has the same length as the undo branch's:
                                        ' end-start+1 bytes plus the unused element 0.
                                        Dim VNewBuffer(CInt(M_MemoryBufferEnd - M_MemoryBufferStart) + 1) As Byte
                                        Array.Copy(VReadBuffer, 1, VNewBuffer, 1, M_MemoryBufferSize)

                                        ' eseguo la modifica manualmente, riapplicando i valori successivi
                                        For VChangeIndex As Integer = 0 To VChanges.Length - 1
                                            Dim VAbsolute As Integer = CInt(CalibrationData.CalibrationStartAddress + VChanges(VChangeIndex).offset)
                                            Dim VRelative As Integer = CInt(VAbsolute - M_MemoryBufferStart)
                                            If VRelative >= 0 And VRelative < VNewBuffer.Length Then
                                                VNewBuffer(1 + VRelative) = VChanges(VChangeIndex).valueAfter
                                            End If
                                        Next VChangeIndex

                                        'Preparo i dati per la modifica comune della ram della calibrazione
                                        Dim VPp As New CalibrationInfoType With {.Devicename = VMultiDevice}
                                        VPp.IndirizzoAssolutoInizioTabSelezionata.SetAddress(CalibrationData.CalibrationStartAddress)
                                        VPp.DD_ByteUpdateDelay = CalibrationData.DD_ByteUpdateDelay
                                        VPp.DD_PageSize = CalibrationData.DD_PageSize
                                        Dim VDataEditato() As ModifiedByteInfo = {}
                                        Array.Resize(VDataEditato, 0) ' cosi non inserisco modifiche
                                        Dim VDatiModificati As New ContenutoArray(0)
                                        Dim VExistingData() As Byte = {0}

                                        MainMenuStartup.CalibrationTool.InizializzaDati(0, VPp, VDataEditato, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.DevicesXmlStore, Nothing, Nothing, _
                                                                                        MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MainMenuStartup.HelpLanguageIndex, _
                                                                                        VDatiModificati, VExistingData, VRedoFlag, _
                                                                                        MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(VMultiDevice).LSBMSB, _
                                                                                        0, 0, 0, 0, 0, 0, False, 0, Nothing)

                                        MainMenuStartup.CalibrationTool.ScritturaDellePartiDiverse(CLng(M_MemoryBufferStart - CalibrationData.CalibrationStartAddress), M_MemoryBufferSize, _
                                                                                                   VNewBuffer, _
                                                                                                   VReadBuffer, 1)
                                        MainMenuStartup.CalibrationTool.RecuperaDatiModificati(VDatiModificati, VExistingData, VRedoFlag, VDataEditato)

                                        If VForceAmmUp = False Then
                                            UndoPosition += 1
                                            UpdateUndoMenuItems(Me)
                                            CalibrationData.ChangedMemoryAreaStartAddress = M_MemoryBufferStart
                                            CalibrationData.ChangedMemoryAreaSize = CInt(M_MemoryBufferEnd - M_MemoryBufferStart + 1)
                                            CalibrationData.ECTModifierClientID = ECTModifierClientIDEnum.MainMenu
                                            CalibrationData.ECTObjectGUID = CType(Guid.NewGuid.ToString, Char())
                                            CalibrationDataSender.SendCalibrationDataExceptClient(Me)
                                        End If

                                    End If

                                    MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_DisWren()

                                End If
                            End If

                        Else

                            ' Access refused: nothing is written and the undo position stays where
                            ' it was.
                            GallaNor.CommonModuleAC.SuperDebugPrint("non sbloccata")

                        End If

                    End If

                    ' The unlock runs after every path that obtained the lock; when the lock is
                    ' refused, message 79 is shown instead.
                    MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_UnLockForMe()

                Else
                    Dim VParameters(-1) As String
                    MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 79, VParameters)

                End If

                MainMenuStartup.CloseCommunication(True)

            End If

            VDeviceData.Dispose()

        End Sub

        ''' <summary>
        ''' Saves the calibration's current device memory to a file the user picks. When the
        ''' settings call for it, the file name is written into the buffer's header first. If the
        ''' stored checksum differs from the calculated one and the user agrees, the checksum is
        ''' corrected and the file written again. Suitable files are then offered to the RTF notes
        ''' editor.
        ''' </summary>
        Public Sub SaveCalibration(ByVal owner As Form)

            Dim VDevice As String = New String(CalibrationData.FullDeviceNameWithMultiIDAndElf)
            Dim VClean_DeviceID_without_EID As String = VDevice.Trim & ".XML"

            Dim VDeviceIndex As Integer = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceIndex_FromDeviceIDInAnyForm(VClean_DeviceID_without_EID)

            Dim VMultiDevice As String = MainMenuStartup.DevicesXmlStore.GetDevice_DeviceKeyWITHMultipleID_FromDeviceIDInAnyForm(VClean_DeviceID_without_EID)
            Dim VDevicePath As String = MainMenuStartup.DevicesXmlStore.GetDevice_FullPath_InFullForm_WihELF_FromDeviceIndex(VDeviceIndex).ToUpper
            VDevicePath = MainMenuStartup.DevicesXmlStore.InsertMultiDeviceId(VDevicePath, MainMenuStartup.DevicesXmlStore.ExtractMultiDeviceID(VClean_DeviceID_without_EID))

            Dim VDeviceData As New DataSet

            Dim VBlockLibraryFileHasBeenCorrectlyRead As Boolean = False
            Dim VUpdateLibraryAvailable As Boolean = False
            Dim VErrorDescriptionIfAny As String = ""

            Dim VLibraryIsReadOnly As Boolean = False
            Dim VUpdateLibraryPresent As Boolean = False

            Dim VBlockFilePathWhereLibraryLoadedFrom As Boolean
            If Not MainMenuStartup.DevicesXmlStore.MyRead_DEVICE_MACRO(MainMenuStartup.DeviceManagementService, _
                                                                       MainMenuStartup.Agent32Service, _
                                                                       MainMenuStartup.AlterDeviceMode, _
                                                                       VDeviceData, _
                                                                       LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(VDevicePath), _
                                                                       VBlockFilePathWhereLibraryLoadedFrom, _
                                                                       VBlockLibraryFileHasBeenCorrectlyRead, _
                                                                       VUpdateLibraryAvailable, _
                                                                       VErrorDescriptionIfAny, _
                                                                       False, _
                                                                       VLibraryIsReadOnly, _
                                                                       VUpdateLibraryPresent, _
                                                                       False, _
                                                                       True) Then Exit Sub

            Dim VFileSharingRestriction2 As Boolean = False
            TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.Agent32Service, _
                                                                                       MainMenuStartup.DevicesXmlStore, _
                                                                                       MainMenuStartup.ServerNodes(0).ECTCommObj, _
                                                                                       MainMenuStartup.RecentFiles, False, _
                                                                                       VFileSharingRestriction2, _
                                                                                       False, False, VDeviceData, VLibraryIsReadOnly, VClean_DeviceID_without_EID, VMultiDevice)

            Dim M_NoteAddress As ULong
            Dim M_NoteSize As Integer
            Dim VChecksumError As Integer

            If MainMenuStartup.InitializeCommunication() Then

                'Recupero l'indirizzo di avvio della calibrazione
                Dim VAddSsTo_First_Calibration_StartAddress As New AddressS
                ' As in the other device paths, a start address that is not OK means no usable
                ' connection, and nothing is read.
                VAddSsTo_First_Calibration_StartAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, _
                                                                                                                                         VMultiDevice, _
                                                                                                                                         True, True)

                'controllo che la connessione alla ECU sia valida prima di intraprendere qualsiasi azione
                If VAddSsTo_First_Calibration_StartAddress.IsOK Then

                    GetCalibrationAddress(VDeviceData, VMultiDevice, M_NoteAddress, M_NoteSize)

                    'Verifico che la calibrazione sia accessibile altrimenti esco immediatamente
                    If ValidateCalibrationAccess(VDeviceData, _
                                                 VMultiDevice, _
                                                 CalibrationData.CalibrationStartAddress, _
                                                 CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex, _
                                                 CType(CalibrationData.CalibrationCategory, LandaVik.LorneNex.SoftwareCategory), _
                                                 New String(CalibrationData.CalibrationExtensionWithoutStartingDot)) Then

                        Dim VCalibrationBuffer() As Byte = {}
                        ' The whole calibration is read into a 0-based buffer of CalibrationSize
                        ' bytes; a failed read ends the save.
                        If ReadMemoryBlock(VMultiDevice, _
                                           CalibrationData.CalibrationStartAddress, _
                                           CalibrationData.CalibrationSize, _
                                           VCalibrationBuffer) Then

                            'Ricavo il nome dell'eventuale file
                            Dim VCalibrationPart As String = ReadVersionString(VMultiDevice, M_NoteAddress, M_NoteSize)
                            Dim VTABLEPart As String = "", VRecord As String = "", VDesignation As String = ""
                            ' The table part of the note on the device becomes the file name
                            ' proposed in the save dialog.
                            TalvaLor.CalibrationModule.IsolaPartiNomeTabella(VCalibrationPart, VTABLEPart, VRecord, VDesignation)

                            Dim VSettingFound As Boolean = False
                            Dim VDefaultExtension As String
                            ' The default extension comes from the Editor setting "DefaultSaveEXT"
                            ' followed by the category number, for example "DefaultSaveEXT1".
                            VDefaultExtension = MainMenuStartup.DevicesXmlStore.Carica_SingoloSettaggio(MainMenuStartup.DeviceManagementService, _
                                                                                                       MainMenuStartup.AlterDeviceMode, _
                                                                                                       MainMenuStartup.ActiveProfileName, _
                                                                                                       "Editor", _
                                                                                                       "DefaultSaveEXT" & CStr(CalibrationData.CalibrationCategory).Trim, _
                                                                                                       VSettingFound)

                            Dim VErrore As String = ""
                            Dim VCustomAddressSpace As Integer = 0
                            ' An empty path means the user cancelled, or declined an overwrite, in
                            ' BuildSaveFilePath.
                            Dim VFileName As String = BuildSaveFilePath(VTABLEPart, CalibrationData.CalibrationCategory, VDefaultExtension, M_NoteSize)
                            If VFileName <> "" Then

                                ' evito stuck della form
                                System.Windows.Forms.Application.DoEvents()

                                Dim VObjectSpace As Integer = 0
                                Dim VCustomCalibrationAddressable As Boolean = False
                                Dim VOutput_Calculated_custom_memory_space As Integer = -1
                                'calcolo dello address space del file
                                Dim VExtension As String = UCase("." & LandaVik.FileModule.GetExtension(VFileName))

                                ' S-record extensions carry an address-space level: .S19 is 0,
                                ' .S28 is 1, .S37 is 2. Any other extension keeps -1 and skips the
                                ' address-space step.
                                Dim VIsSRecord As Boolean = (VExtension = ".S19")
                                If VIsSRecord Then
                                    VOutput_Calculated_custom_memory_space = 0
                                Else
                                    VIsSRecord = (VExtension = ".S28")
                                    If VIsSRecord Then
                                        VOutput_Calculated_custom_memory_space = 1
                                    Else
                                        VIsSRecord = (VExtension = ".S37")
                                        If VIsSRecord Then VOutput_Calculated_custom_memory_space = 2
                                    End If
                                End If

                                If VOutput_Calculated_custom_memory_space >= 0 Then

                                    ' The level the calibration's start address needs: above 2^16
                                    ' (65536) needs 1, above 2^24 needs 2. The file's level is
                                    ' raised to it when lower, so a .S19 save of a calibration at
                                    ' &H20000 is treated as level 1.
                                    If CalibrationData.CalibrationStartAddress > 2 ^ 16 Then VObjectSpace = 1
                                    If CalibrationData.CalibrationStartAddress > 2 ^ 24 Then VObjectSpace = 2

                                    If VOutput_Calculated_custom_memory_space < VObjectSpace Then VOutput_Calculated_custom_memory_space = VObjectSpace

                                    'Calcolo dell'address space custom da utilizzare per questa calibrazione
                                    VCustomAddressSpace = TalvaLor.CalibrationModule.CustomAddressSpace(MenuItemHelper.MenuData, MainMenuStartup.LanguageCode, _
                                                                                                                   VOutput_Calculated_custom_memory_space, VObjectSpace, _
                                                                                                                   VCustomCalibrationAddressable)
                                    System.Windows.Forms.Application.DoEvents()

                                End If

                                ' When CustomAddressSpace sets this flag the file name is cleared
                                ' and nothing is saved.
                                If VCustomCalibrationAddressable Then
                                    VFileName = ""
                                Else

                                    ' The header gets the file name only when HeaderUpdateMode is
                                    ' 1, the category is not 2 and a note area exists. At
                                    ' StartupStep 1 the user confirms with message 91, whose
                                    ' default button is No.
                                    Dim VUpdateHeader As Boolean

                                    'Aggiornamento della intestazione per indicare che è stato modificato
                                    If MainMenuStartup.HeaderUpdateMode = 1 And Not (CalibrationData.CalibrationCategory = 2) And M_NoteSize > 0 Then
                                        VUpdateHeader = True
                                        If MainMenuStartup.StartupStep = 1 Then
                                            Dim VParameters() As String = {vbCrLf & LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(VFileName)}
                                            Dim VAnswer As MsgBoxResult = MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, _
                                                                                                                 MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 91, VParameters)
                                            VUpdateHeader = (VAnswer = MsgBoxResult.Yes)
                                        End If

                                        If VUpdateHeader Then
                                            Dim VHeaderTable As String = "", VHeaderRecord As String = "", VHeaderDesignation As String = ""
                                            ' The header is written into the buffer at the note
                                            ' area's offset from the calibration start, and is
                                            ' limited to the note size.
                                            GallaNor.ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(VFileName), _
                                                                                                                         M_NoteSize, CInt(M_NoteAddress - CalibrationData.CalibrationStartAddress), VCalibrationBuffer, VHeaderTable, VHeaderRecord, VHeaderDesignation)
                                        End If
                                    Else
                                        VUpdateHeader = False
                                    End If

                                    Dim VBinary_Formatted_bool As Boolean = False
                                    Dim VCalibrationTypesCalibrationID As String = ""
                                    Dim VRows() As DataRow = New DataRow() {}
                                    Dim VTypeCount As CalibrationTypeCount = Nothing
                                    ' The binary-format flag and the calibration type ID come from
                                    ' the MemoryMap row at the 1-based index; with too few rows
                                    ' the defaults False and "" are kept.
                                    MainMenuStartup.DevicesXmlStore.RicavaInsiemi_download_upload_editable_exportable(VDeviceData.Tables("MemoryMap"), _
                                                                                                                     CType(CalibrationData.CalibrationCategory, LandaVik.LorneNex.SoftwareCategory), _
                                                                                                                     New String(CalibrationData.CalibrationExtensionWithoutStartingDot), _
                                                                                                                     VRows, VTypeCount)

                                    If VRows.Length >= CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex Then
                                        VBinary_Formatted_bool = CBool(VRows(CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex - 1)("Binary_Format"))
                                        VCalibrationTypesCalibrationID = LandaVik.FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(CStr(VRows(CalibrationData.AbsoluteNotFilteredMemoryMapCalibration1BasedIndex - 1)("ID")))
                                    End If

                                    'Tutto ok, devo salvare il file codificato..
                                    VErrore = ""
                                    ' The first save runs before the checksum check, so a file
                                    ' exists even if the user later declines the correction. The
                                    ' address space is passed as VCustomAddressSpace + 2.
                                    If Not TalvaLor.CalibrationModule.SalvaBuffer(CalibrationData.CalibrationStartAddress, _
                                                                                             VFileName, _
                                                                                             VCalibrationBuffer, _
                                                                                             VCustomAddressSpace + 2, _
                                                                                             VBinary_Formatted_bool, _
                                                                                             VClean_DeviceID_without_EID, _
                                                                                             New String(CalibrationData.CalibrationDescriptor).Trim, _
                                                                                             VCalibrationTypesCalibrationID, _
                                                                                             VErrore) Then
                                        Dim VParameters() As String = {VErrore}
                                        MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 225, VParameters)
                                        VFileName = ""
                                    Else
                                        MenuHelper.ShowToast(MenuHelper.DeviceStore, VoceDiDatabaseMenu(MenuItemHelper.MenuData, "MsgBox", "MSG95", MainMenuStartup.LanguageCode, Nothing), VFileName)
                                    End If

                                    ' GetChecksumDescriptor sets the descriptor to Nothing when
                                    ' there is no single checksum row, which skips the whole
                                    ' checksum step.
                                    Dim VChecksumDescriptor As New OggettoDescrittoreClass
                                    GetChecksumDescriptor(VDeviceData, VMultiDevice, VChecksumDescriptor)

                                    Dim VCalculatedChecksum() As Byte = {}
                                    If VChecksumDescriptor IsNot Nothing Then
                                        Dim ObMath As New ZalreTra.CheckSum
                                        If ObMath.CalculateCheckSum(CType(VChecksumDescriptor.SubType, ZalreTra.CheckSum.SolteViaSumTypeId), VCalibrationBuffer, VChecksumDescriptor.byte_inizio.QByte, VCalculatedChecksum, VChecksumError) Then

                                            Dim VCheckSumValueLD As Integer = 0
                                            ' A 2-byte result is combined low byte first: {&H34,
                                            ' &H12} gives &H1234. Any other length leaves the
                                            ' value at 0.
                                            If VCalculatedChecksum.Length = 2 Then
                                                VCheckSumValueLD = VCalculatedChecksum(0) + VCalculatedChecksum(1) * 256
                                            End If

                                            ' The calculated value is combined before this
                                            ' reversal. The reversed bytes are in the device's
                                            ' byte order and are what
                                            ' AggiornaCheckSumBufferTabella later writes into the
                                            ' buffer.
                                            If Not MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(VMultiDevice).LSBMSB Then
                                                Array.Reverse(VCalculatedChecksum)
                                            End If

                                            Dim VCheckSumValueArray(UBound(VCalculatedChecksum, 1)) As Byte

                                            'decodifichiamo il CheckSum dal Buffer
                                            GallaNor.ECTCalibrationMethods.LeggiCheckSumBufferTabella(VCalibrationBuffer, VCheckSumValueArray, VChecksumDescriptor.lunghezza_in_bytes.QByte, VChecksumDescriptor.byte_inizio.QByte)
                                            ' The stored bytes are reversed the same way, so they
                                            ' are compared in the same byte order as the
                                            ' calculated value. A length other than 2 leaves both
                                            ' values at 0, and no mismatch is reported.
                                            If Not MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(VMultiDevice).LSBMSB Then
                                                Array.Reverse(VCheckSumValueArray)
                                            End If

                                            Dim VCheckSum_inTable As Integer = 0
                                            If VCheckSumValueArray.Length = 2 Then
                                                VCheckSum_inTable = VCheckSumValueArray(0) + VCheckSumValueArray(1) * 256
                                            End If

                                            'Controllo la differenza tra i due checksum
                                            Dim VCheck As Boolean = VCheckSumValueLD <> VCheckSum_inTable
                                            ' On a mismatch, message 92 asks whether to correct
                                            ' the checksum, with No as the default; only Yes keeps
                                            ' VCheck True.
                                            If VCheck Then
                                                Dim VParameters() As String = {vbCrLf & LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(VFileName)}
                                                Dim VAnswerFromUSr As MsgBoxResult = MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 92, VParameters)
                                                VCheck = (VAnswerFromUSr = MsgBoxResult.Yes)
                                            End If

                                            If VCheck Then

                                                ' The corrected checksum is written into the buffer,
                                                ' and the whole file is saved again under the same
                                                ' name and settings.
                                                GallaNor.ECTCalibrationMethods.AggiornaCheckSumBufferTabella(VCalibrationBuffer, VCalculatedChecksum, VChecksumDescriptor.lunghezza_in_bytes.QByte, VChecksumDescriptor.byte_inizio.QByte)

                                                'Tutto ok, devo salvare il file codificato..
                                                VErrore = ""
                                                If Not TalvaLor.CalibrationModule.SalvaBuffer(CalibrationData.CalibrationStartAddress, _
                                                                                                         VFileName, _
                                                                                                         VCalibrationBuffer, _
                                                                                                         VCustomAddressSpace + 2, _
                                                                                                         VBinary_Formatted_bool, _
                                                                                                         VClean_DeviceID_without_EID, _
                                                                                                         New String(CalibrationData.CalibrationDescriptor).Trim, _
                                                                                                         VCalibrationTypesCalibrationID, _
                                                                                                         VErrore) Then

                                                    Dim VParameters() As String = {VErrore}
                                                    MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 225, VParameters)
                                                    VFileName = ""
                                                Else
                                                    MenuHelper.ShowToast(MenuHelper.DeviceStore, VoceDiDatabaseMenu(MenuItemHelper.MenuData, "MsgBox", "MSG95", MainMenuStartup.LanguageCode, Nothing), VFileName)
                                                End If

                                            End If
                                        Else
                                            Dim VParameters() As String = {CStr(VChecksumError)}
                                            MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.Critical, 95, VParameters)
                                        End If
                                    End If

                                    ' Called whether or not the checksum step ran; OpenInRtfEditor
                                    ' acts only for the XML extensions it accepts.
                                    OpenInRtfEditor(VFileName)

                                End If

                            Else
                                System.Windows.Forms.Application.DoEvents()
                            End If

                        End If

                    End If

                End If

                MainMenuStartup.CloseCommunication(True)

            End If

            VDeviceData.Dispose()

        End Sub

        ''' <summary>
        ''' For a saved TABX, ECFX or LRNX file, and when ECTRTFEditor.exe is installed and the user
        ''' agrees, the method edits the notes in that editor. It writes LastSavedNotes to a
        ''' temporary .RTF file, runs the editor, reads the file back, and on any change stores it
        ''' Base64-encoded in the Notes column of the file's CDFA table, rewriting the XML.
        ''' </summary>
        Public Sub OpenInRtfEditor(ByVal filePath As String)
            'Ricavo l'estensione del file tramite il path...
            Dim VExtension As String = System.IO.Path.GetExtension(filePath)

            ' The condition is True exactly for the extensions .TABX, .ECFX and .LRNX.
            ' Path.GetExtension includes the dot, and Option Compare Text makes the comparisons
            ' ignore case.
            If Not (VExtension <> ".TABX" AndAlso VExtension <> ".ECFX") OrElse VExtension = ".LRNX" Then

                If System.IO.File.Exists(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\Bin\ECTRTFEditor.exe") Then

                    If MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 230, Nothing) = MsgBoxResult.Yes Then

                        Dim DStempRTFset As New DataSet
                        ' The saved file is read back as a DataSet, and its CDFA table's first row
                        ' is the one updated below.
                        DStempRTFset.ReadXml(filePath)

                        Dim TempRTFTable As DataTable = DStempRTFset.Tables("CDFA")
                        Dim NewCreatedTempFileName As String = ""
                        Try
                            'creo il nome del file temporaneo
                            NewCreatedTempFileName = System.IO.Path.GetTempFileName
                            ' GetTempFileName creates an empty file, which is then renamed to the
                            ' same name with an .RTF extension. The next line rebuilds that new
                            ' path, because Move does not return it.
                            System.IO.File.Move(NewCreatedTempFileName, System.IO.Path.GetDirectoryName(NewCreatedTempFileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(NewCreatedTempFileName) & ".RTF")
                            NewCreatedTempFileName = System.IO.Path.GetDirectoryName(NewCreatedTempFileName) & "\" & System.IO.Path.GetFileNameWithoutExtension(NewCreatedTempFileName) & ".RTF"
                        Catch ex As Exception
                        End Try
                        ' The editor runs only when a temporary name was produced.
                        If NewCreatedTempFileName <> "" Then
                            Try
                                'scrivo la stringa nel file temporaneo
                                System.IO.File.WriteAllText(NewCreatedTempFileName, LastSavedNotes)
                                'lancio il tool
                                GallaNor.ProcessAndWindowModule.ExecProcess(LandaVik.Folders.GET_Directory_Installation_ECT("") & "\Bin\ECTRTFEditor.exe", " /SLAVEMODE /HIDDENNAME " & LandaVik.StringModule.Virgolette() & NewCreatedTempFileName & LandaVik.StringModule.Virgolette(), True)
                                'Apro il file modificato
                                Dim VRTFcontent As String = System.IO.File.ReadAllText(NewCreatedTempFileName)
                                'e lo cancello
                                System.IO.File.Delete(NewCreatedTempFileName)
                                'controllo se sono stati fatti cambiamenti
                                If VRTFcontent <> LastSavedNotes Then
                                    'ricostruisco il documento e lo salvo
                                    Dim DRW As DataRow = TempRTFTable.Rows(0)
                                    ' Only a changed text is stored, as Base64 of its UTF-8 bytes;
                                    ' the file is rewritten with its schema. LastSavedNotes then
                                    ' holds the new text for the next comparison.
                                    DRW("Notes") = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(VRTFcontent))
                                    Dim VMyXMLWriter2 As New System.Xml.XmlTextWriter(filePath, System.Text.Encoding.UTF8) With {.Formatting = System.Xml.Formatting.Indented}
                                    VMyXMLWriter2.WriteStartDocument(True)
                                    DStempRTFset.WriteXml(VMyXMLWriter2, XmlWriteMode.WriteSchema)
                                    VMyXMLWriter2.Flush()
                                    VMyXMLWriter2.Close()
                                    LastSavedNotes = VRTFcontent
                                End If

                            Catch ex As Exception
                                Try
                                    If System.IO.File.Exists(NewCreatedTempFileName) Then System.IO.File.Delete(NewCreatedTempFileName)
                                Catch exDelete As Exception
                                End Try
                                ' On any failure the temporary file is removed if present, and
                                ' message 225 shows the exception text.
                                Dim VParameters() As String = {ex.Message}
                                MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.OkOnly, 225, VParameters)
                            End Try

                        End If

                        DStempRTFset.Dispose()

                    End If

                End If

            End If

        End Sub

        'Nel caso di calibrazione standard il nome proposto e vuoto
        Public Function BuildSaveFilePath(ByVal tableName As String, _
                                          ByVal category As Integer, _
                                          ByVal extension As String, _
                                          ByVal maxLength As Integer _
                                          ) As String

            ' Shows the save dialog until the user picks an acceptable name or cancels, and stores
            ' the chosen folder in the Editor "Path" setting. Category 2, or a maxLength of 0,
            ' proposes no name and does not limit its length. Returns "" on cancel or a declined
            ' overwrite.
            Dim VFilePath As String = ""
            Dim VMaxLength As Integer = maxLength
            If CalibrationData.CalibrationCategory = 2 Or maxLength = 0 Then
                tableName = ""
            Else
                ' The proposed name is padded with spaces and cut to maxLength, then trimmed. For
                ' example, "ABCDEFGHIJ" with maxLength 8 becomes "ABCDEFGH".
                tableName = Trim(LandaVik.StringModule.LeftSafe(tableName & Space(VMaxLength), VMaxLength))
            End If

            Dim VSettingFound As Boolean = False
            Dim VPath_w As String
            Dim Vp_FileName As String

            ' The last folder used comes from the Editor "Path" setting and is where the dialog
            ' opens.
            VPath_w = MainMenuStartup.DevicesXmlStore.Carica_SingoloSettaggio(MainMenuStartup.DeviceManagementService, _
                                                                              MainMenuStartup.AlterDeviceMode, _
                                                                              MainMenuStartup.ActiveProfileName, _
                                                                              "Editor", _
                                                                              "Path", _
                                                                              VSettingFound)

            VFilePath = tableName

            Dim Vp_Filter As String = ""
            ' The filter offers the category's native format and, when XmlFormatsEnabled is True,
            ' its XML variant. Category 4 offers the calibration's own extension. Binary and
            ' S-record filters are always appended.
            Select Case CalibrationData.CalibrationCategory
                Case 1
                    Vp_Filter = "Main calibration file (*.TAB)|*.TAB"
                    If XmlFormatsEnabled Then
                        Vp_Filter &= "|XML Main calibration file (*.TABX)|*.TABX"
                    End If
                Case 2
                    Vp_Filter = "Learn calibration file (*.LRN)|*.LRN"
                    If XmlFormatsEnabled Then
                        Vp_Filter &= "|XML Learn calibration file (*.LRNX)|*.LRNX"
                    End If
                Case 3
                    Vp_Filter = "Setup calibration file (*.ECF)|*.ECF"
                    If XmlFormatsEnabled Then
                        Vp_Filter &= "|XML Setup calibration file (*.ECFX)|*.ECFX"
                    End If
                Case 4
                    Vp_Filter = "Custom calibration file (*" & New String(CalibrationData.CalibrationExtensionWithoutStartingDot).Trim & ")|*" & New String(CalibrationData.CalibrationExtensionWithoutStartingDot).Trim
            End Select
            Vp_Filter &= LandaVik.LorneNex.filtroAltreCalibrazioniBin
            Vp_Filter &= LandaVik.LorneNex.filtroAltreCalibrazioniSxx_Save1

            ' String.Contains compares ordinally and case-sensitively, since Option Compare Text
            ' does not apply to it. An extension missing from the filter is replaced by the
            ' category's default: TABX, LRNX, ECFX, or the custom extension; other categories get
            ' .TAB. An empty extension counts as contained.
            If Not Vp_Filter.Contains(extension) Then
                'l'estensione che richiedeva non era valida..
                extension = ".TAB"
                Select Case CalibrationData.CalibrationCategory
                    Case 1
                        extension = ".TABX"
                    Case 3
                        extension = ".ECFX"
                    Case 2
                        extension = ".LRNX"
                    Case 4
                        extension = LandaVik.FileModule.AddStartingDotToExtensionIfMissingAndConvertToUpperCase(New String(CalibrationData.CalibrationExtensionWithoutStartingDot).Trim)
                End Select
            End If

            Dim VDialogTitle As String = ""
            ' When the name length is limited, the title shows the allowed range, for example "
            ' (1->8)".
            If CalibrationData.CalibrationCategory = 2 Or maxLength = 0 Then
                VDialogTitle = MenuItemHelper.GetOpenFileMenuItem("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE")
            Else
                VDialogTitle = MenuItemHelper.GetOpenFileMenuItem("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE") & " (1->" & Trim(Str(VMaxLength)) & ")"
            End If

            Do
                ' The dialog gets the extension without dots and returns the chosen path in
                ' VFilePath; a False result (cancel) returns "" at once.
                If Not GallaNor.DialogModule.SalvaFile(My.Forms.MainMenuForm, VFilePath, VDialogTitle, tableName, _
                                                                   Replace(extension, ".", ""), Vp_Filter, _
                                                                   VPath_w, False) Then Return ""

                'la directory puo essere differente da quella proposta, quindi la recupero e la reinserisco nelle preferenze utente
                Vp_FileName = LandaVik.FileModule.GetFileNameWithoutExtension_WithEmptyStringCheck(VFilePath)
                ' The folder the user actually chose replaces the remembered one, and is what gets
                ' saved in the settings below.
                VPath_w = System.IO.Path.GetDirectoryName(VFilePath)

                Dim VNameLengthOk As Boolean
                If CalibrationData.CalibrationCategory = 2 Or maxLength = 0 Then
                    ' The name without extension must not be empty and, when limited, may have at
                    ' most VMaxLength characters; otherwise the dialog opens again.
                    VNameLengthOk = Len(Vp_FileName) > 0
                Else
                    VNameLengthOk = Len(Vp_FileName) > 0 And Len(Vp_FileName) <= VMaxLength
                End If
                If VNameLengthOk Then
                    ' The name must be a valid Windows file name and must pass Caratteri_proibiti
                    ' with only letters, digits, space, "-" and "_" allowed. A failing name
                    ' reopens the dialog.
                    If LandaVik.FileModule.FilenameIsAValidWindowsFileName(Vp_FileName) And Not LandaVik.StringModule.Caratteri_proibiti(Vp_FileName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then
                        If System.IO.File.Exists(VFilePath) Then
                            Dim VParameters() As String = {VFilePath}
                            ' An existing file is overwritten only after a Yes to message 25; any
                            ' other answer returns "" and no setting is saved.
                            If Not (MainMenuStartup.ShowMessageBoxWithTitle(My.Forms.MainMenuForm, MenuItemHelper.MenuData, MenuItemHelper.FallbackMenuData, MainMenuStartup.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, VParameters) = MsgBoxResult.Yes) Then Return ""
                            Exit Do
                        End If
                        Exit Do
                    End If
                End If
            Loop

            'salvo la directory nelle preferenze
            VSettingFound = False
            MainMenuStartup.DevicesXmlStore.Salva_Settaggi(MainMenuStartup.DeviceManagementService, _
                                                           MainMenuStartup.AlterDeviceMode, _
                                                           MainMenuStartup.ActiveProfileName, _
                                                           "Editor", _
                                                           "Path", _
                                                           VPath_w, VSettingFound, False)
            Return VFilePath

        End Function

        ''' <summary>
        ''' Creates all 31 reference lists and an empty undo history at position 0, so code can
        ''' index any client slot and add batches without null checks.
        ''' </summary>
        Public Sub New()
            For i As Integer = 0 To ClientReferences.Length - 1
                ClientReferences(i) = New List(Of String)
            Next i
            UndoBatches = New List(Of ByteChangeSnapshot)
            UndoPosition = 0
            IsModified = False
            LastSavedNotes = ""
        End Sub
    End Class
End Module
End Namespace
