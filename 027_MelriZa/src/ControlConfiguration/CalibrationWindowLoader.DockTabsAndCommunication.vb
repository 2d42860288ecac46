' Keeps the per-window calibration controls and the window hosts in step, with every piece of
' shared state indexed by display index: DisplayState.FormStates, ControlCache, DisplayForms,
' ScreenContents and MdiController.MessageArguments. It regroups a window's cached controls by
' description, then builds the window either as its own form or as a tab docked in a DotNetBar
' bar. It routes dock-tab change and close events back to the owning DisplayWindow. It flags which
' controls communicate, gives them status-bar slots and addresses, and finds a device database
' that supports engine on/off. RefreshCommunicationSlots and DetectEngineDatabase only consider
' controls whose AbilitatoAllaComunicazione flag is set, so EnableControlsCommunication decides
' what they see.
Imports AppState
Imports App.Devices
Imports App.Calibration

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader


    ''' <summary>
    ''' Builds a new dictionary, keyed by control ID, in which controls with the same trimmed,
    ''' upper-cased DbMisCompleto are added next to each other. Each pass takes the first unsorted
    ''' control's description and collects every unsorted control that matches it. For example,
    ''' descriptions A, B, A are added as A, A, B. The new dictionary then replaces the window's
    ''' cache entry.
    ''' </summary>
    Private Sub SortControlsByDescription(ByVal indexDisp As Short)

        Dim oCtrl As VallaLin.CtrlWinClass
        Dim oCtrlGroup As VallaLin.CtrlWinClass
        Dim visibleCnt As Integer

        ' Two cached controls with the same ID make Add throw an ArgumentException, because the
        ' new dictionary is keyed by ID.
        Dim sortedCollection As New Dictionary(Of Integer, VallaLin.CtrlWinClass)
        sortedCollection.Clear()

        ' A window with no objects, or with no entry in the cache, keeps its cache unchanged.
        If DisplayState.FormStates(indexDisp).QuantitaOggettiFinestra = 0 OrElse Not DisplayState.ControlCache.ContainsKey(indexDisp) Then Exit Sub
        ' Counts the controls moved so far; the loop stops once it reaches the window's declared
        ' object count.
        visibleCnt = 0

        If DisplayState.ControlCache.ContainsKey(indexDisp) Then
            ' Clears the sorted flags left by any earlier run, so that every control is considered
            ' again.
            For Each oCtrl In DisplayState.ControlCache(indexDisp).Values
                oCtrl.sorted = False
            Next
        End If

        Dim groupComplete As Boolean

        Dim desc As String

        Do
            groupComplete = False
            'Trova la prima descrizione non processata
            desc = ""
            ' The first unsorted control in enumeration order chooses the description for this
            ' pass.
            If DisplayState.ControlCache.ContainsKey(indexDisp) Then
                For Each oCtrlGroup In DisplayState.ControlCache(indexDisp).Values
                    If oCtrlGroup.sorted = False Then
                        desc = Trim(UCase(oCtrlGroup.DbMisCompleto_get()))
                        groupComplete = True
                        Exit For
                    End If
                Next
            End If

            ' Leaves the loop when no unsorted control remains, even if fewer controls were cached
            ' than QuantitaOggettiFinestra declares; without this the Do loop would never end.
            If groupComplete = False Then
                'Tutte le descrizioni sono state sorted 
                Exit Do
            End If
            'Trovata la prima descrizione da processare
            'Scorre nuovamente per trovare tutti gli oggetti con quella descrizione 
            If DisplayState.ControlCache.ContainsKey(indexDisp) Then
                For Each oCtrl In DisplayState.ControlCache(indexDisp).Values
                    If oCtrl.sorted = False Then
                        ' The comparison ignores case and surrounding blanks, so "abc " and "ABC"
                        ' fall into the same group.
                        If desc = Trim(UCase(oCtrl.DbMisCompleto_get())) Then
                            'Trovato un elemento  da cui cercare tutti gli oggetti con stessa descrizione e 
                            'porre sorted = true
                            visibleCnt += 1
                            oCtrlGroup = New VallaLin.CtrlWinClass
                            ' The clone, not the cached instance, goes into the new dictionary;
                            ' the object created on the line above is replaced at once.
                            oCtrlGroup = oCtrl.Clone

                            'cerca la chiave da associare 
                            Dim dictionaryKey As String = BuildTimestampedId(indexDisp, oCtrlGroup.ID)
                            ' The clone records a key built from the display index and its ID.
                            oCtrlGroup.MyKeyInCollection = dictionaryKey
                            'sovrascrive nel dictionay
                            Call sortedCollection.Add(oCtrlGroup.ID, oCtrlGroup)
                            oCtrlGroup.Dispose()
                            ' Marks the cached original as handled so that later passes skip it.
                            oCtrl.sorted = True
                        End If
                    End If
                Next
            End If

        Loop While visibleCnt < DisplayState.FormStates(indexDisp).QuantitaOggettiFinestra

        ' The old dictionary is emptied and its entry is replaced, so from here on ControlCache
        ' holds only the clones.
        DisplayState.ControlCache(indexDisp).Clear()

        DisplayState.ControlCache.Remove(indexDisp)
        DisplayState.ControlCache.Add(indexDisp, sortedCollection)

        Exit Sub
    End Sub


    ''' <summary>
    ''' Sends the control's CalibrazionePassaggio with code 1100 and no extra data, and only when
    ''' its ECTObjectGUID characters are not blank after trimming.
    ''' </summary>
    Public Sub AzzeraPresetCalibrazione(ByVal ctrl As VallaLin.CtrlWinClass)


        If (New String(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim <> "") Then
            Call CalibrationNotifications.WindowMessageNotifier.SendCopyDataPayload(ctrl.CalibrazionePassaggio, 1100, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' Returns False only for a negative index; otherwise it creates the window and returns True. A
    ''' standalone form is built when RefreshCounter is 0 and contbar is set, or when the window is
    ''' not appended to the MDI form. In every other case a hidden ScreenContent is added as a new
    ''' tab in a dock bar.
    ''' </summary>
    Private Function CrNewForm(ByVal indexDisp As Short, ByVal xpos As Integer, ByVal ypos As Integer, ByVal wid As Integer, ByVal high As Integer, ByVal ico As Icon, ByVal contbar As String, ByVal NmForm As String, textcontbar As String, ByVal AllowMaxmize As Boolean, ByVal AppendToMdiForm As Boolean) As Boolean

        'Function to create a child window
        'Changed function return value. Was an integer, now boolean.

        If indexDisp < 0 Then Return False

        'coordinate della maschera
        MdiController.MdiForm.Refresh()
        'serve a creare una form in più 
        If MdiController.MessageArguments Is Nothing Then
            ' With no arrays yet, all three are sized to upper bound indexDisp; for example,
            ' indexDisp 3 gives 4 slots.
            ReDim Preserve DisplayState.ScreenContents(indexDisp)
            ReDim Preserve MdiController.MessageArguments(indexDisp)
            ReDim Preserve DisplayState.DisplayForms(indexDisp)
        Else
            ' Only MessageArguments' length is checked, and the arrays only ever grow, so the
            ' three arrays are expected to stay the same length.
            If indexDisp >= MdiController.MessageArguments.Length Then
                ReDim Preserve DisplayState.ScreenContents(indexDisp)
                ReDim Preserve MdiController.MessageArguments(indexDisp)
                ReDim Preserve DisplayState.DisplayForms(indexDisp)
            End If
        End If

        ' Decides between a real form and a docked tab: every non-MDI window gets a form, and so
        ' does an MDI window with a subtitle while RefreshCounter is 0.
        If (DisplayState.RefreshCounter = 0 And contbar <> "") Or AppendToMdiForm = False Then


            ' ShowMetroWindows picks ChildForm_METRO over ChildForm_NATIVE; both branches then
            ' apply the same settings.
            If Not (CalibrationOptions.ActiveTabTracker.ShowMetroWindows) Then

                MdiController.MessageArguments(indexDisp) = New MelriZa.ChildForm_NATIVE(indexDisp)

                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).MaximizeBox = AllowMaxmize
                ' The form stays hidden while its position and DisplayWindow are being set up.
                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).Visible = False

                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).Text = NormalizeDevicePath(textcontbar)


                If AppendToMdiForm = True Then
                    CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).MdiParent = My.Forms.frmMDI
                Else
                    ' A top-level form gets a taskbar entry and always a maximize box, whatever
                    ' AllowMaxmize says.
                    CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).ShowInTaskbar = True
                    CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).MinimizeBox = False
                    CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).MaximizeBox = True
                End If

                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).Left = xpos
                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).Top = ypos
                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).Width = wid
                CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).Height = high


                ' The DisplayWindow wraps the form and its MainContainer and starts out inactive.
                DisplayState.DisplayForms(indexDisp) = New DisplayWindow(CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE), CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_NATIVE).MainContainer, indexDisp) With {.IsActive = False}


            Else
                MdiController.MessageArguments(indexDisp) = New MelriZa.ChildForm_METRO(indexDisp)

                CType(MdiController.MessageArguments(indexDisp), Form).MaximizeBox = AllowMaxmize
                CType(MdiController.MessageArguments(indexDisp), Control).Visible = False

                CType(MdiController.MessageArguments(indexDisp), Form).Text = NormalizeDevicePath(textcontbar)


                If AppendToMdiForm = True Then
                    CType(MdiController.MessageArguments(indexDisp), Form).MdiParent = My.Forms.frmMDI
                Else
                    CType(MdiController.MessageArguments(indexDisp), Form).ShowInTaskbar = True
                    CType(MdiController.MessageArguments(indexDisp), Form).MinimizeBox = False
                    CType(MdiController.MessageArguments(indexDisp), Form).MaximizeBox = True
                End If

                CType(MdiController.MessageArguments(indexDisp), Control).Left = xpos
                CType(MdiController.MessageArguments(indexDisp), Control).Top = ypos
                CType(MdiController.MessageArguments(indexDisp), Control).Width = wid
                CType(MdiController.MessageArguments(indexDisp), Control).Height = high

                DisplayState.DisplayForms(indexDisp) = New DisplayWindow(CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_METRO), CType(MdiController.MessageArguments(indexDisp), MelriZa.ChildForm_METRO).MainContainer, indexDisp) With {.IsActive = False}


            End If


            DisplayState.DisplayForms(indexDisp).WindowIcon = ico

            ' For a form outside the MDI, the subtitle becomes the value returned by
            ' EnsureHiddenTab, in place of the passed contbar.
            If AppendToMdiForm = False Then contbar = ZenmeRix.MainModule.EnsureHiddenTab()
            DisplayState.DisplayForms(indexDisp).Subtitle = contbar
        Else

            ' In the docked case the ScreenContent plays both the window and its content
            ' container.
            DisplayState.ScreenContents(indexDisp) = New MelriZa.ScreenContent(indexDisp) With {.Visible = False, .Text = NormalizeDevicePath(textcontbar)}

            DisplayState.DisplayForms(indexDisp) = New DisplayWindow(DisplayState.ScreenContents(indexDisp), DisplayState.ScreenContents(indexDisp), indexDisp)


            ' The geometry is stored on the DisplayWindow, because there is no form here to move.
            DisplayState.DisplayForms(indexDisp).ChildLeft = xpos
            DisplayState.DisplayForms(indexDisp).ChildTop = ypos
            DisplayState.DisplayForms(indexDisp).ChildWidth = wid
            DisplayState.DisplayForms(indexDisp).ChildHeight = high

            DisplayState.DisplayForms(indexDisp).WindowIcon = ico
            DisplayState.DisplayForms(indexDisp).Subtitle = contbar


            ' A fresh GUID string makes each docked window's Title unique.
            DisplayState.DisplayForms(indexDisp).Title = New String(System.Guid.NewGuid().ToString())

            Dim guiManager As MelriZa.UserControlTabContainer
            ' With a subtitle, the tab goes into the container found by that page key and the
            ' window starts inactive; without one, it goes into the active container and becomes
            ' the active window.
            If contbar <> "" Then
                'Code in case the page is a MDI Container
                guiManager = FindTabByPageKey(contbar)
                DisplayState.DisplayForms(indexDisp).IsActive = False
            Else
                'Classic page , added directly to the main page container
                guiManager = DisplayState.ActiveTabContainer
                DisplayState.DisplayForms(indexDisp).IsActive = True
            End If

            Dim newBar As DevComponents.DotNetBar.Bar = Nothing

            ' The bar named NmForm is preferred; the first document bar is the fallback.
            If NmForm <> "" Then
                newBar = guiManager.GetBarByName(NmForm)
            End If

            If IsNothing(newBar) Then
                'Automatically gives the first Dock Giocument, if not assigned
                newBar = guiManager.GetFirstDocumentBar()
            End If


            Dim newDockContainer As DevComponents.DotNetBar.DockContainerItem
            Dim tabIndex As Integer

            newDockContainer = New DevComponents.DotNetBar.DockContainerItem()
            newDockContainer.Text = NormalizeDevicePath(textcontbar)
            newDockContainer.Control = DisplayState.ScreenContents(indexDisp)
            tabIndex = newBar.Items.Add(newDockContainer)

            ' A hidden bar is shown and laid out again so that the new tab appears.
            If Not newBar.Visible Then
                newBar.Visible = True
                newBar.RecalcLayout()
                newBar.Refresh()
            End If

            ' The bar font size follows the display scale factor.
            newBar.Font = New Font(newBar.Font.FontFamily, GallaNor.FontModule.GetCustomFontSize(DisplayState.ScaleFactor))

            ' Selecting a tab in this bar refreshes the window that owns it, and a state change of
            ' the window closes the first tab of the bar it reports.
            AddHandler newBar.DockTabChange, AddressOf CalibrationWindowLoader.OnDockTabChange

            AddHandler DisplayState.DisplayForms(indexDisp).StateChanged, AddressOf CalibrationWindowLoader.CloseFirstDockTab
        End If
        ' The new window builds its helpers and the controls already in ControlCache.
        DisplayState.DisplayForms(indexDisp).InitializeWindow()
        Return True

    End Function

    ''' <summary>
    ''' Maps the newly selected tab back to its window through ScreenContent.GetwindowIndex and
    ''' redraws that window. Any exception, such as a tab whose control is not a ScreenContent, is
    ''' only logged.
    ''' </summary>
    Private Sub OnDockTabChange(ByVal sender As Object, ByVal args As DevComponents.DotNetBar.DockTabChangeEventArgs)
        'Draw the new value
        Try
            Dim dockContainer As DevComponents.DotNetBar.DockContainerItem = CType(args.NewTab, DevComponents.DotNetBar.DockContainerItem)
            If Not dockContainer.Control Is Nothing Then
                If dockContainer.Visible Then
                    Dim screenCtrl As MelriZa.ScreenContent = CType(dockContainer.Control, MelriZa.ScreenContent)
                    Dim windowIndex As Integer = screenCtrl.GetwindowIndex()
                    DisplayState.DisplayForms(windowIndex).RefreshVisibleContent(True)
                End If
            End If
        Catch ex As Exception
            GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes whatever item sits at position 0 of the bar.
    ''' </summary>
    Private Sub CloseFirstDockTab(ByVal ctrlDotNetBar As DevComponents.DotNetBar.Bar)
        ctrlDotNetBar.CloseDockTab(CType(ctrlDotNetBar.Items(0), DevComponents.DotNetBar.DockContainerItem))
    End Sub


    ''' <summary>
    ''' Turns a dock-tab close into the owning window's form-closing logic with reason UserClosing;
    ''' if the window sets Cancel, the tab stays open.
    ''' </summary>
    Public Sub OnDockTabClosing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.DockTabClosingEventArgs)
        Dim windowIndex As Integer = CType(e.DockContainerItem.Control, MelriZa.ScreenContent).GetwindowIndex()
        Dim eClose As New System.Windows.Forms.FormClosingEventArgs(Windows.Forms.CloseReason.UserClosing, False)

        Call DisplayState.DisplayForms(windowIndex).OnFormClosing(sender, eClose)

        e.Cancel = eClose.Cancel
    End Sub


    ''' <summary>
    ''' Rebuilds the window's status bar, then links each communicating, updatable control to a
    ''' communication slot and recalculates its variable address.
    ''' </summary>
    Public Sub RefreshCommunicationSlots(ByVal indexDisp As Integer)
        '2014-10-02 Sub aggiunta nella ristrutturazione della gestione Oggetti Calibrabili


        Call DisplayState.DisplayForms(indexDisp).BuildStatusBar()

        If DisplayState.ControlCache.ContainsKey(indexDisp) Then

            For Each oCtrl As VallaLin.CtrlWinClass In DisplayState.ControlCache(indexDisp).Values

                If oCtrl.AbilitatoAllaComunicazione Then

                    If oCtrl.CtrlAggiornabile Then
                        'posizione del dispositivo collegato nella struttura
                        Dim instIndex As Integer = DisplayState.DisplayForms(indexDisp).FindSlotIndex(oCtrl)

                        ' When the control has no slot yet, a new slot is created with the CAN ID
                        ' from the first server node. A "-" status item is added for it and named
                        ' after the slot number.
                        If instIndex = -1 Then
                            'Call gestione errore non dovrebbe accadere in quanto l'abilitazione comunicazione dovrebbe essere stata fatto in precedenza 
                            instIndex = DisplayState.DisplayForms(indexDisp).AddSlot(oCtrl.DbMisBasePuro_get(), MdiController.ServerNodes(0).ECTCommObj.DevIDVAR(oCtrl.DbMisBasePuro_get).AnswerBaseCANId_Application)
                            CType(DisplayState.DisplayForms(indexDisp).ContentPanel.Controls("info"), StatusStrip).Items.Add("-")
                            Dim index As Integer = CType(DisplayState.DisplayForms(indexDisp).ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
                            ' Str gives a leading blank for non-negative numbers, which Trim$
                            ' removes; for example, slot 5 gives " 5", then "5".
                            CType(DisplayState.DisplayForms(indexDisp).ContentPanel.Controls("info"), StatusStrip).Items(index).Name = Trim$(Str(instIndex))
                            CType(DisplayState.DisplayForms(indexDisp).ContentPanel.Controls("info"), StatusStrip).Items(index).Tag = oCtrl.DbMisBasePuro_get()
                            DisplayState.DisplayForms(indexDisp).SetSlotText(instIndex, Trim$(Str(instIndex)))
                            AddHandler CType(DisplayState.DisplayForms(indexDisp).ContentPanel.Controls("info"), StatusStrip).Items(index).Click, AddressOf DisplayState.DisplayForms(indexDisp).HandleStatusLabelClick
                        End If
                        ' The control keeps its slot index so that later communication can find
                        ' its slot.
                        oCtrl.CommIdListIndex = instIndex

                        'legge l'indirizzo per il dispositivo 
                        oCtrl.VarAddressAndSize.RicalcolaIndirizzoASize(MdiController.ServerNodes(0).ECTCommObj, oCtrl.DbMisBasePuro_get, DisplayState.IsTooltipShown)
                    End If
                End If
            Next
        End If


    End Sub


    ''' <summary>
    ''' Operating labels and controls with ID 0 are barred from communication; every other cached
    ''' control is allowed.
    ''' </summary>
    Public Sub EnableControlsCommunication(ByVal indexDisp As Integer)


        If DisplayState.ControlCache.ContainsKey(indexDisp) Then

            For Each oCtrl As VallaLin.CtrlWinClass In DisplayState.ControlCache(indexDisp).Values

                If oCtrl.tipo = CtrlTypeEnum.OPERATING_LABEL Or oCtrl.ID = 0 Then
                    oCtrl.AbilitatoAllaComunicazione = False
                Else
                    oCtrl.AbilitatoAllaComunicazione = True

                End If

            Next
        End If

    End Sub


    ''' <summary>
    ''' Returns the first cached control whose ID equals CodCanale. On a miss it returns a new empty
    ''' CtrlWinClass rather than Nothing, so callers must rely on trovato to tell the two cases
    ''' apart.
    ''' </summary>
    Public Function FindControlByChannel(ByVal indexDisp As Integer, ByVal CodCanale As Integer, ByRef trovato As Boolean) As VallaLin.CtrlWinClass

        trovato = False

        If DisplayState.ControlCache.ContainsKey(indexDisp) Then
            For Each oCtrl As VallaLin.CtrlWinClass In DisplayState.ControlCache(indexDisp).Values

                If oCtrl.ID = CodCanale Then
                    trovato = True
                    Return oCtrl
                End If

            Next
        End If

        Return New VallaLin.CtrlWinClass

    End Function

    ''' <summary>
    ''' Scans the loaded windows in index order and stores in EngineDbPath the first description
    ''' whose file exists and that DeviceXmlStore reports as having engine on/off. Once a path is
    ''' found, the EngineDbPath guard skips every later window.
    ''' </summary>
    Public Sub DetectEngineDatabase()

        Dim oldGabbsApplication As String
        Dim oldDescrNormalizzata As String

        oldGabbsApplication = EngineDbPath

        EngineDbPath = ""
        ' UBound gives the highest index, so the loop covers every form state.
        Dim nds As Short = CShort(UBound(DisplayState.FormStates))
        Dim index As Integer
        Dim app As VallaLin.CtrlWinClass

        For index = 0 To nds

            If DisplayState.FormStates(index).Loaded Then
                ' Reset for each window, so only back-to-back repeats are skipped; for example, A,
                ' A, B checks A once, but A, B, A checks A twice.
                oldDescrNormalizzata = ""
                'cerco un oggetto con descrizione diversa già verificato 
                If EngineDbPath = "" Then
                    If DisplayState.FormStates(index).Loaded = True Then
                        If DisplayState.ControlCache.ContainsKey(index) Then
                            For Each app In DisplayState.ControlCache(index).Values
                                If app.AbilitatoAllaComunicazione = True Then
                                    If app.CtrlAggiornabile = True Then
                                        If app.DbMisCompleto_get <> "" Then
                                            If Trim(UCase(app.DbMisCompleto_get)) <> oldDescrNormalizzata Then
                                                ' The file check uses the description with its
                                                ' multi-device suffix removed, while the engine
                                                ' check and the stored path use it unchanged.
                                                If System.IO.File.Exists(LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(app.DbMisCompleto_get)) Then
                                                    If (MdiController.DeviceXmlStore.DtbHaEngineOnOff(app.DbMisCompleto_get)) Then
                                                        EngineDbPath = app.DbMisCompleto_get
                                                        ' Leaves only the inner loop; the outer loop keeps
                                                        ' running, but the EngineDbPath guard skips the
                                                        ' remaining windows.
                                                        Exit For
                                                    End If
                                                End If
                                                oldDescrNormalizzata = Trim(UCase(app.DbMisCompleto_get))
                                            End If
                                        End If
                                    End If

                                End If

                            Next
                        End If


                    End If
                End If


            End If
        Next

        ' Key is cleared only when the path changed to a non-blank value; if no database was
        ' found, Key keeps its value.
        If EngineDbPath <> oldGabbsApplication Then
            If Trim(EngineDbPath) <> "" Then
                Key = ""
            End If
        End If
    End Sub

End Module
End Namespace
