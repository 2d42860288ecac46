' Reads and updates the state of the display windows kept in DisplayState.FormStates and
' DisplayState.DisplayForms, two arrays that share the same window index. The counting helpers
' walk FormStates and look only at slots whose Loaded flag is set. UpdateCommandVisibility uses
' those counts, together with the LogManager counts, to show or hide items on the MDI command bar.
' ActivateWindow brings one window forward by searching the tab containers' document dock bars or
' the MDI child list, records it in the shared CurrentWindowIndex, and sends each other window it
' finds to HideWindow. BuildReportFileList fills the shared Arguments array with localized device
' lines and report text for the databases that feed updatable controls.
Imports VallaLin
Imports ECTCommLibrary.ECTGenericControlModule
Imports TalvaLor
Imports GallaNor
Imports LandaVik
Imports MelriZa
Imports System.Numerics
Imports System.IO
Imports Microsoft.Win32
Imports DevComponents.DotNetBar
Imports App.Devices
Imports AppState
Imports DisplayLogging
Imports CalibrationOptions
Imports StreamCopy

Namespace ControlConfiguration
    Partial Module CalibrationWindowLoader

        ''' <summary>
        ''' When DisplayState.IsTooltipShown is False, every alarm, log, page-write and pot command
        ''' is hidden whatever the log state is. When it is True, each log command follows its own
        ''' display count or active flag.
        ''' </summary>
        Public Sub UpdateCommandVisibility()

            ' The communication line is set visible before the branch, so it stays visible in both
            ' modes.
            MdiController.MdiForm.CommunicationLineVisible = True
            If Not DisplayState.IsTooltipShown Then
                MdiController.MdiForm.AlarmCommand.Visible = False
                MdiController.MdiForm.AlarmSeparator.Visible = False
                MdiController.MdiForm.LogF3CommandVisible = False
                MdiController.MdiForm.LogManMainCommandVisible = False
                MdiController.MdiForm.WriteReadablePageCommandVisible = False
                MdiController.MdiForm.WriteReadableXLSPageCommandVisible = False
                MdiController.MdiForm.PotCommandVisible = False
                MdiController.MdiForm.PotSeparator.Visible = False
                MdiController.MdiForm.LogFixedAreaCommand.Visible = False
            Else
                MdiController.MdiForm.AlarmCommand.Visible = True
                MdiController.MdiForm.AlarmSeparator.Visible = True
                MdiController.MdiForm.PotCommandVisible = True
                MdiController.MdiForm.PotSeparator.Visible = True
                ' Either condition is enough: with no GENERAL log displays open but
                ' GeneralLogActive set, the command is still shown.
                MdiController.MdiForm.LogF3CommandVisible = LogManager.CountLogDisplays(LogModeEnum.GENERAL) > 0 Or LogManager.GeneralLogActive
                ' The manual log command also needs AutoLogIconsEnabled, so an active manual log
                ' alone does not show it.
                MdiController.MdiForm.LogManMainCommandVisible = LogManager.AutoLogIconsEnabled And (LogManager.CountLogDisplays(LogModeEnum.MANUAL) > 0 Or LogManager.ManualLogActive)
                MdiController.MdiForm.WriteReadablePageCommandVisible = LogManager.CountUnmanagedLogs() > 0
                ' The XLS command needs unmanaged logs and a third part of at least 12 in the
                ' registry version, as checked by IsExcelVersionSupported.
                MdiController.MdiForm.WriteReadableXLSPageCommandVisible = LogManager.CountUnmanagedLogs() > 0 And IsExcelVersionSupported()
                MdiController.MdiForm.LogFixedAreaCommand.Visible = LogManager.CountLogDisplays(LogModeEnum.FIXEDAREA) > 0 Or LogManager.FixedAreaLogActive
            End If
            ' These updates run after the visibility flags are set, and RefreshCommandBar runs
            ' last so the bar is redrawn with every change in place.
            UpdateLearnCheckBox()
            UpdateEngineButton()
            FindDuplicateKeys()

            MdiController.RefreshCommandBar()

            Dim NumContenitori As Integer
            ' CountLoadedWindows also hides the sampling-rate label when no window is loaded, so
            ' this call has a side effect on the status bar.
            NumContenitori = CountLoadedWindows()
            MdiController.MdiForm.Immaginericerca2.Visible = (NumContenitori > 0)
            MdiController.MdiForm.Testoricerca.Visible = (NumContenitori > 0)
        End Sub


        ''' <summary>
        ''' Takes the default value of the CurVer key under HKEY_CLASSES_ROOT and splits it on dots,
        ''' then parses the third part as an integer. For example, "X.Application.16" gives three
        ''' parts and 16 is at least 12, so the result is True. A missing key or value, fewer than
        ''' three parts, or a non-numeric third part gives False.
        ''' </summary>
        Public Function IsExcelVersionSupported() As Boolean
            Dim isvalid As Boolean
            'intall Excel in our PC
            Dim masterReg As RegistryKey = Registry.ClassesRoot.OpenSubKey("Excel.Application\CurVer", False)
            If masterReg Is Nothing Then
                Return False
            End If

            Dim OutlookRegValue As String = masterReg.GetValue("")
            ' The key is closed as soon as its value is read, so the handle is not held while the
            ' string is parsed.
            masterReg.Close()
            If OutlookRegValue Is Nothing Then
                Return False
            End If

            Dim outlookVersionlables() As String = Split(OutlookRegValue.ToString(), ".")
            ' A value such as "A.B" has only two parts and is rejected before anything is indexed.
            If outlookVersionlables.Length < 3 Then
                Return False
            End If

            Dim outlookMainVersionNumber As Integer
            Try
                ' CInt throws on a non-numeric part such as "x". The exception is logged, and Exit
                ' Function returns the Boolean default of False.
                outlookMainVersionNumber = CInt(outlookVersionlables(2))

                If outlookMainVersionNumber < 12 Then
                    isvalid = False
                    Exit Function
                Else
                    isvalid = True
                End If

            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                isvalid = False
                Exit Function
            End Try


            Return isvalid
        End Function


        ''' <summary>
        ''' Treats b as a folder. The result is True when any loaded window's database path, built
        ''' as path\name plus extension, starts with b plus a backslash, ignoring case. For example,
        ''' "C:\Data" matches "C:\Data\Sub\x.mdb" but not "C:\Data2\x.mdb".
        ''' </summary>
        Public Function IsDatabaseLoaded(ByVal b As String) As Boolean
            Dim delTrovato As Boolean
            delTrovato = False
            Dim i As Short
            For i = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(i).Loaded Then
                    ' Each part is trimmed before joining, so padding in the stored fields does
                    ' not stop a match.
                    Dim DbNameCompleto As String = Trim(DisplayState.FormStates(i).Databasepath) & "\" & Trim(DisplayState.FormStates(i).DatabaseName) & Trim(DisplayState.FormStates(i).DatabaseExtension)
                    If DbNameCompleto.ToUpper.StartsWith(b.ToUpper & "\") Then
                        delTrovato = True
                        Exit For
                    End If
                End If
            Next
            Return delTrovato
        End Function
        ''' <summary>
        ''' Compares each loaded window's full database file name with b through
        ''' AreSameDatabaseFile. Both names are upper-cased first, so differences in case never
        ''' prevent a match.
        ''' </summary>
        Public Function IsDatabaseFileLoaded(ByVal b As String) As Boolean
            Dim dtbTrovato As Boolean = False
            Dim dbname = b
            Dim i As Short
            For i = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(i).Loaded Then
                    Dim DbNameCompleto As String = Trim(DisplayState.FormStates(i).Databasepath) & "\" & Trim(DisplayState.FormStates(i).DatabaseName) & Trim(DisplayState.FormStates(i).DatabaseExtension.Trim)
                    If AreSameDatabaseFile(UCase(DbNameCompleto), UCase(dbname)) = True Then
                        dtbTrovato = True
                        Exit For
                    End If
                End If
            Next
            Return dtbTrovato
        End Function

        ''' <summary>
        ''' The directory and base name must match exactly, and this comparison is case-sensitive.
        ''' IsDatabaseFileLoaded upper-cases both names before calling, so "C:\A\x.mdb" and
        ''' "C:\A\X.MDB" match only through that caller.
        ''' </summary>
        Public Function AreSameDatabaseFile(ByVal dbname As String, ByVal dbname2 As String) As Boolean
            Dim dtbTrovato As Boolean = False
            If Path.GetDirectoryName(dbname) = Path.GetDirectoryName(dbname2) And Path.GetFileNameWithoutExtension(dbname) = Path.GetFileNameWithoutExtension(dbname2) Then
                ' Only the first three characters of the extension are compared, counting the dot.
                ' ".mdb" and ".mde" both give ".md" and count as the same file. An extension
                ' shorter than three characters, including none, is compared whole.
                If Left(Path.GetExtension(dbname), 3) = Left(Path.GetExtension(dbname2), 3) Then
                    dtbTrovato = True
                End If
            End If
            Return dtbTrovato
        End Function

        ''' <summary>
        ''' Counts loaded windows whose DisplayForms Subtitle equals the active tab's name. Each
        ''' loaded index must therefore have a matching DisplayForms entry.
        ''' </summary>
        Public Function CountWindowsInActiveTab() As Integer
            Dim i As Short
            Dim Count As Integer = 0
            For i = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(i).Loaded Then
                    If DisplayState.DisplayForms(i).Subtitle = ActiveTabTracker.GetActiveTabName() Then
                        Count += 1
                    End If
                End If
            Next
            Return Count
        End Function

        ''' <summary>
        ''' Unlike the other counters, this one checks that DisplayForms exists and is long enough
        ''' before reading IsLocked, so a loaded slot without a form is simply not counted.
        ''' </summary>
        Public Function CountUnlockedWindows() As Integer
            Dim i As Short
            Dim Count As Integer = 0
            For i = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(i).Loaded Then
                    If DisplayState.DisplayForms IsNot Nothing Then
                        If DisplayState.DisplayForms.Length > i Then
                            If Not DisplayState.DisplayForms(i).IsLocked Then
                                Count += 1
                            End If
                        End If
                    End If
                End If
            Next
            Return Count
        End Function


        ''' <summary>
        ''' The count covers every index up to UBound, whatever tab the window belongs to.
        ''' </summary>
        Public Function CountLoadedWindows() As Integer
            Dim i As Short
            Dim Count As Integer = 0
            For i = 0 To UBound(DisplayState.FormStates)
                If DisplayState.FormStates(i).Loaded Then
                    Count += 1
                End If
            Next
            If Count = 0 Then
                MdiController.MdiForm.SBL_SAMPLINGRATE.Visible = False
            End If
            Return Count
        End Function

        ''' <summary>
        ''' Returns True when window b was found and shown. If no unlocked window exists, the first
        ''' search is skipped and only the active tab container is searched below.
        ''' </summary>
        Public Function ActivateWindow(ByVal b As Integer) As Boolean
            Dim trovato As Boolean = False
            'Focus di canali già visualizzati
            If CountUnlockedWindows() > 0 Then
                ' If b is already current, the function returns at once and the other windows are
                ' left as they are.
                If CurrentWindowIndex = b Then
                    Return True
                End If
                ' For a real child on the first refresh, the document bars of every tab container
                ' are searched. Each dock item's control must be a ScreenContent. Every window
                ' other than b is hidden, so at most b stays visible across all containers.
                If DisplayState.RefreshCounter = 1 And DisplayState.FormStates(b).RealChild Then
                    For Each realform As UserControlTabContainer In DisplayState.TabContainers
                        For Each BureauBar As DevComponents.DotNetBar.Bar In realform.GetBarManager().Bars
                            If BureauBar.DockSide = eDockSide.Document Then
                                For Each DC As BaseItem In BureauBar.Items
                                    Dim wi As Integer = CType(CType(DC, DockContainerItem).Control, ScreenContent).GetwindowIndex
                                    If b = wi Then
                                        CurrentWindowIndex = b
                                        DisplayState.DisplayForms(CurrentWindowIndex).ShowDisplay()
                                        ' The page tab is switched only when the window's Subtitle
                                        ' is not empty and differs from the active tab's name.
                                        If (ActiveTabTracker.GetActiveTabName() <> DisplayState.DisplayForms(CurrentWindowIndex).Subtitle) And DisplayState.DisplayForms(CurrentWindowIndex).Subtitle <> "" Then
                                            MdiController.MdiForm.PagesTabStrip.SelectedTab = MdiController.MdiForm.PagesTabStrip.GetItem(DisplayState.DisplayForms(CurrentWindowIndex).Subtitle)
                                        End If
                                        trovato = True
                                    Else
                                        HideWindow(wi)
                                    End If
                                Next
                            End If
                        Next
                    Next
                Else
                    ' The child list holds either native or metro forms, depending on
                    ' UseMetroStyle, and each entry is cast to match. Focus is given only to real
                    ' children, while Select and BringToFront always run.
                    For Each childform In MdiController.MessageArguments
                        If Not childform Is Nothing Then
                            Dim wi As Integer
                            If Not ActiveTabTracker.UseMetroStyle Then
                                wi = CType(childform, ChildForm_NATIVE).GetwindowIndex
                            Else
                                wi = CType(childform, ChildForm_METRO).GetwindowIndex
                            End If
                            If b = wi Then
                                Try
                                    If Not ActiveTabTracker.UseMetroStyle Then
                                        CType(childform, ChildForm_NATIVE).Select()
                                        If DisplayState.FormStates(b).RealChild Then CType(childform, ChildForm_NATIVE).Focus()
                                        CType(childform, ChildForm_NATIVE).BringToFront()
                                    Else
                                        CType(childform, ChildForm_METRO).Select()
                                        If DisplayState.FormStates(b).RealChild Then CType(childform, ChildForm_METRO).Focus()
                                        CType(childform, ChildForm_METRO).BringToFront()
                                    End If
                                    CurrentWindowIndex = b
                                    DisplayState.DisplayForms(CurrentWindowIndex).ShowDisplay()
                                    trovato = True
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try
                                Exit For
                            End If
                        End If
                    Next
                    ' Every child except CurrentWindowIndex is hidden. If b was not found,
                    ' CurrentWindowIndex keeps its earlier value, so the previously current window
                    ' stays visible.
                    If Not ActiveTabTracker.UseMetroStyle Then
                        For Each childform As ChildForm_NATIVE In MdiController.MessageArguments
                            If Not childform Is Nothing Then
                                Dim wi As Integer = childform.GetwindowIndex
                                If CurrentWindowIndex <> wi Then HideWindow(wi)
                            End If
                        Next
                    Else
                        For Each childform As ChildForm_METRO In MdiController.MessageArguments
                            If Not childform Is Nothing Then
                                Dim wi As Integer = childform.GetwindowIndex
                                If CurrentWindowIndex <> wi Then HideWindow(wi)
                            End If
                        Next
                    End If

                End If
            End If

            ' This search covers only DisplayState.ActiveTabContainer. When b is found, the
            ' fixed-screens splitter is expanded so the window can be seen. Other windows in the
            ' container are still hidden.
            If Not trovato Then
                For Each BureauBar As DevComponents.DotNetBar.Bar In DisplayState.ActiveTabContainer.GetBarManager().Bars
                    If BureauBar.DockSide = eDockSide.Document Then
                        For Each DC As BaseItem In BureauBar.Items
                            Dim wi As Integer = CType(CType(DC, DockContainerItem).Control, ScreenContent).GetwindowIndex
                            If b = wi Then
                                CurrentWindowIndex = b
                                DisplayState.DisplayForms(CurrentWindowIndex).ShowDisplay()
                                If Not MdiController.MdiForm.FixedScreensExpandableSplitter.Expanded Then
                                    MdiController.MdiForm.FixedScreensExpandableSplitter.Expanded = True
                                End If
                                trovato = True
                            Else
                                HideWindow(wi)
                            End If
                        Next
                    End If
                Next
            End If
            Return trovato
        End Function
        'Sipario
        Public Sub HideWindow(ByVal b As Integer)
            ' A negative index or an unloaded slot is ignored. Any other index must be within
            ' FormStates.
            If b < 0 Then Exit Sub
            If Not DisplayState.FormStates(b).Loaded Then Exit Sub
            DisplayState.DisplayForms(b).HideDisplay()
        End Sub

        ''' <summary>
        ''' Returns -1 when nothing is loaded. Otherwise a negative CurrentWindowIndex is stored
        ''' back as 0 before it is returned.
        ''' </summary>
        Public Function GetActiveWindowIndex() As Integer
            If CountLoadedWindows() > 0 Then
                If CurrentWindowIndex < 0 Then CurrentWindowIndex = 0
                Return CurrentWindowIndex
            Else
                Return -1
            End If
        End Function
        ''' <summary>
        ''' A value of -1 for b covers all windows, and any other value covers only that window's
        ''' controls. Arguments is reset to a single element at index 0, and each list line is
        ''' appended after it. ListaAlimentatiEnum makes sure each database name is handled only
        ''' once, even when several controls use it.
        ''' </summary>
        Public Sub BuildReportFileList(ByVal b As Short)
            Dim appoggioCommapp As String
            appoggioCommapp = ""
            Dim appoggioNextCommapp As String
            appoggioNextCommapp = ""
            Dim appoggio2Commapp As String
            appoggio2Commapp = ""
            ReDim Arguments(0)
            Dim ListaAlimentatiEnum As New List(Of String)
            For Each l In DisplayState.ControlCache.Values
                For Each ctrlwincollection In l.Values
                    Dim ctrlwin As CtrlWinClass = ctrlwincollection
                    If ctrlwin.windowindex = b Or b = -1 Then
                        If ctrlwin.CtrlAggiornabile Then
                            Select Case ctrlwin.tipo
                                ' Only controls of these type codes count as fed by a database,
                                ' and a control with an empty database name is skipped.
                                Case 2, 4, 5, 6, 11, 13, 103, 104, 105, 123
                                    If ListaAlimentatiEnum.Contains(ctrlwin.DbMisCompleto_get) = False And ctrlwin.DbMisCompleto_get <> "" Then
                                        ListaAlimentatiEnum.Add(ctrlwin.DbMisCompleto_get)
                                        Dim stringbefore As String
                                        stringbefore = ctrlwin.DbMisCompleto_get
                                        ' The third argument receives the part that is written
                                        ' after the DEVICENAME label.
                                        FileModule.Split_FileName_Into_Parts(stringbefore, appoggioNextCommapp, appoggioCommapp, appoggio2Commapp)
                                        ' Each ReDim Preserve grows Arguments by one element.
                                        ' After the reset UBound is 0, so the first device line
                                        ' goes to index 1.
                                        ReDim Preserve Arguments(UBound(Arguments) + 1)
                                        Arguments(UBound(Arguments)) = MdiController.GetLocalizedText("frmInfoECU", "DEVICENAME", Nothing) & " " & appoggioCommapp


                                        ' The description and report lines are added only when
                                        ' SetCurrentDtb succeeds. Otherwise this database
                                        ' contributes only its device-name line.
                                        If DisplayState.FormStates(ctrlwin.windowindex).SetCurrentDtb(MdiController.ActiveChildForm, MdiController.RemoteDeviceManager, stringbefore, MdiController.DeviceXmlStore) Then
                                            Dim commpappBase As String = ""
                                            Dim result As Boolean = False
                                            ' The call fills commpappBase, which is stored on the
                                            ' control through DbMisBasePuro_set and read back
                                            ' through DbMisBasePuro_get for FormatVariableList.
                                            DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MdiController.RemoteAgent, MdiController.DeviceXmlStore, MdiController.ServerNodes(0).ECTCommObj, AppUtilities.RecentItems, DisplayState.IsTooltipShown, result, True, True, DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset, DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.databaseIsEncrypted, ctrlwin.DbMisCompleto_get, commpappBase)
                                            ctrlwin.DbMisBasePuro_set(commpappBase)

                                            ReDim Preserve Arguments(UBound(Arguments) + 1)
                                            ' The description is read from row 0 of TabCan, so
                                            ' that table must have at least one row.
                                            Arguments(UBound(Arguments)) = MdiController.GetLocalizedText("frmInfoECU", "DESCRIPTION", Nothing) & " " & DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("TabCan").Rows(0)("Descrizione")
                                            Dim dtbcanali As DataTable = DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("Channels")
                                            ' Report text is added only when a DeviceInformation
                                            ' table exists, and it is followed by two " " spacer
                                            ' entries. A database with every step done therefore
                                            ' adds five entries: device, description, report and
                                            ' two spacers.
                                            If DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables.Contains("DeviceInformation") Then
                                                Dim dtbDeviceInfo As DataTable = DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso.Dataset.Tables("DeviceInformation")
                                                Dim ReportStructure As String = dtbDeviceInfo.Rows(0)("ReportStructure")
                                                Dim ReportTextAppoggio As String = FormatVariableList(ReportStructure, DisplayState.FormStates(ctrlwin.windowindex).Redraw_control_from_variable_DbDeviceDiverso, ctrlwin.DbMisBasePuro_get, dtbcanali)

                                                ReDim Preserve Arguments(UBound(Arguments) + 1)
                                                Arguments(UBound(Arguments)) = ReportTextAppoggio
                                                ReDim Preserve Arguments(UBound(Arguments) + 1)
                                                Arguments(UBound(Arguments)) = " "
                                                ReDim Preserve Arguments(UBound(Arguments) + 1)
                                                Arguments(UBound(Arguments)) = " "
                                            End If
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Counts the controls in window b's cache entry that are both enabled for communication
        ''' and updatable. A window with no cache entry returns 0.
        ''' </summary>
        Public Function CountEnabledUpdatableControls(ByVal b As Short) As Short
            Dim SendAdd As Short = 0
            If DisplayState.ControlCache.ContainsKey(b) Then
                For Each con In DisplayState.ControlCache(b).Values
                    If con.AbilitatoAllaComunicazione Then
                        If con.CtrlAggiornabile Then
                            SendAdd = SendAdd + 1
                        End If
                    End If
                Next
            End If
            Return SendAdd
        End Function

    End Module
End Namespace
