' Shared helpers for the client UI. They fill a progress label from the menu message tables, pick
' the active user profile folder and save it to the registry, and switch the communication link
' with the first server node on and off. They also compare three-part versions, force focus onto
' list and grid controls, and keep a most-recent path history. The public fields are module-wide
' state that other code reads and writes. ParsePathHistory and BuildPathHistoryString are a
' matched pair: the string one writes is the string the other reads back, and FillAddressCombo
' shows the resulting list.
Imports AdvancedDataGridView
Imports GallaNor
Imports LandaVik

Namespace EctClientSupport
Module ClientHelpers

    Public ScaleFactor As Double

    ''' <summary>
    ''' Set by EnableCommunication to its Tipocom argument just before the server is launched.
    ''' </summary>
    Public ServerAddress As String

#Region "Varie Funzioni di utility"

    ''' <summary>
    ''' The message key is "MSG" followed by msgGroup and msgNumber, each formatted with "#0",
    ''' looked up for the current language code. The ByRef arguments are only read, never changed.
    ''' </summary>
    Public Sub SetProgressLabel(ByRef lblProgress As System.Windows.Forms.Label,
                                ByRef mode As String,
                                ByRef msgGroup As Short,
                                ByRef msgNumber As Short,
                                ByRef extraText As String)
        Dim outText As String = ""
        Dim msgText As String

        msgText = GallaNor.EvneZa.GetMenuItem(MenuData.MenuItems.MainMenuData, "frmProgress", AppSession.DeviceSetupModule.LanguageCode, "MSG" & VB6_Formatxx(msgGroup, "#0") & VB6_Formatxx(msgNumber, "#0"), "", Nothing, False)
        If msgText <> "" Then
            ' A mode other than SINGLE or APPEND leaves outText empty, so the label is cleared
            ' except for any extra text.
            Select Case mode
                Case "SINGLE"
                    outText = msgText
                Case "APPEND"
                    outText = lblProgress.Text & Environment.NewLine & msgText
            End Select
        Else
            ' A missing message shows the literal "Empty" instead of keeping the old label text.
            outText = "Empty"
        End If
        If extraText <> "" Then
            ' Appended with no separator, after either the message or "Empty".
            outText &= extraText
        End If
        lblProgress.Text = outText
    End Sub

    ''' <summary>
    ''' Restituisce il valore tra parentesi della variabile selezionata nella combo
    ''' NODE COMBO LINE (nn)
    ''' </summary>
    ''' <param name="textVar">testo selezionato nella combo</param>
    Public Function ParseParenthesizedNumber(ByVal textVar As String) As Integer
        ' Takes the text inside the first "(" and ")" and drops its first character before Val.
        ' For example "LINE (V12)" gives "V12", then "12", then 12. Without "(" the whole text is
        ' used the same way. Non-numeric text yields 0. A "(" with no ")" gives Mid a negative
        ' length, which raises an exception.
        Dim i As Integer
        Dim outStr As String = ""

        outStr = textVar
        Dim firstBracket, secondBracket As Short
        firstBracket = InStr(outStr, "(")
        secondBracket = InStr(outStr, ")")
        If firstBracket > 0 Then
            outStr = Mid(outStr, firstBracket + 1, secondBracket - firstBracket - 1)
        End If
        i = Val(Mid(outStr, 2))

        Return i
    End Function

#End Region

#Region "Sistema la directory DEVICE"
    ''' <summary>
    ''' Creates the DEVICE folder under the data directory if it does not exist; a failure is only
    ''' logged and not raised.
    ''' </summary>
    Public Sub EnsureDeviceDirectory()

        If Not (System.IO.Directory.Exists(Folders.GET_Directory_Data_ECT("") & "\DEVICE\")) Then
            Try
                System.IO.Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") & "\DEVICE\")
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

#End Region

#Region "Sistema la directory USER"
    ''' <summary>
    ''' Chooses the settings section by fallback, in this order: the stored name if its
    ''' "&lt;name&gt;.USR" folder exists; otherwise "DEFAULT" when the USER folder itself was
    ''' missing and had to be created; otherwise "DEFAULT.USR" when no *.USR folder exists;
    ''' otherwise the first *.USR entry found. Every branch passes the result through
    ''' CorreggiUserName and writes it back to the registry.
    ''' </summary>
    Public Sub ResolveUserProfile()
        Dim curUserName As String = ""

        Try
            curUserName = CType(GetECTClientSettingRegistryValue(False, "UserName", "DEFAULT"), String)
        Catch
            curUserName = "DEFAULT"
            SetECTClientSettingRegistryValue("UserName", curUserName)
        End Try
        Dim userDir As String = Folders.GET_Directory_Data_ECT("") + "\USER\" + curUserName + ".USR"
        If curUserName <> "" And System.IO.Directory.Exists(userDir) Then
            Constants.DeviceHelpers.SettingsSection = curUserName
            CorreggiUserName(Constants.DeviceHelpers.SettingsSection)
            SetECTClientSettingRegistryValue("UserName", Constants.DeviceHelpers.SettingsSection)
            Exit Sub
        End If

        If Not (System.IO.Directory.Exists(Folders.GET_Directory_Data_ECT("") + "\USER\")) Then
            System.IO.Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") + "\USER\")
            System.IO.Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") + "\USER\DEFAULT.USR")
            Constants.DeviceHelpers.SettingsSection = "DEFAULT"
            CorreggiUserName(Constants.DeviceHelpers.SettingsSection)
            SetECTClientSettingRegistryValue("UserName", Constants.DeviceHelpers.SettingsSection)
            Exit Sub
        End If

        If System.IO.Directory.GetDirectories(Folders.GET_Directory_Data_ECT("") + "\USER\", "*.USR").Length = 0 Then
            If Not (System.IO.Directory.Exists(Folders.GET_Directory_Data_ECT("") + "\USER\DEFAULT.USR")) Then System.IO.Directory.CreateDirectory(Folders.GET_Directory_Data_ECT("") + "\USER\DEFAULT.USR")
            ' Unlike the earlier branches, the section here keeps the ".USR" suffix.
            Constants.DeviceHelpers.SettingsSection = "DEFAULT.USR"
            CorreggiUserName(Constants.DeviceHelpers.SettingsSection)
            SetECTClientSettingRegistryValue("UserName", Constants.DeviceHelpers.SettingsSection)
            Exit Sub
        End If
        ' Dir returns the first entry matching the pattern, upper-cased, including its ".USR"
        ' suffix.
        curUserName = UCase(Dir(Folders.GET_Directory_Data_ECT("") + "\USER\\*.USR", FileAttribute.Directory))
        Constants.DeviceHelpers.SettingsSection = curUserName
        CorreggiUserName(Constants.DeviceHelpers.SettingsSection)
        SetECTClientSettingRegistryValue("UserName", Constants.DeviceHelpers.SettingsSection)
    End Sub

#End Region

#Region "Gestione connessione ECT - abilitazione disabilitazione"
    ''' <summary>
    ''' Acts only while offline. It returns Ok when the link comes up and No when it fails. If
    ''' already online it does nothing and returns the enum's default zero value.
    ''' </summary>
    Public Function EnableCommunication(Optional ByVal Tipocom As String = "", Optional ByVal SenzaOk As Boolean = False) As MsgBoxResult
        If Not (EcuInterfaceControl.MainFormHelper.IsOnlineMode) Then
            GallaNor.MessageModule.SendDebugMessage(6, "Enabling communication ...")
            Cursor.Current = Cursors.WaitCursor
            ServerAddress = Tipocom
            ' The server is launched before SCO_InitComunicazione, and the online flag is taken
            ' straight from that call's result.
            AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.LanciaServer()
            EcuInterfaceControl.MainFormHelper.IsOnlineMode = AppSession.DeviceSetupModule.ServerNodes(0).ECTCommObj.SCO_InitComunicazione("")
            Cursor.Current = Cursors.Default
            ' The main timer interval is changed only when the session is not in offline mode.
            If (AppSession.DeviceSetupModule.IsOfflineMode <> True) Then
                My.Forms.frmMDI.MainTime.Interval = 350
            End If
            If (EcuInterfaceControl.MainFormHelper.IsOnlineMode = True) Then
                GallaNor.MessageModule.SendDebugMessage(6, "Communication successfully enabled")
                EnableCommunication = MsgBoxResult.Ok
            Else
                GallaNor.MessageModule.SendDebugMessage(6, "Unable to enable communication")
                EnableCommunication = MsgBoxResult.No
            End If
        End If
    End Function

    ''' <summary>
    ''' Acts only while online. The flag is cleared before UpdateStatusBar so the status bar shows
    ''' the offline state.
    ''' </summary>
    Public Sub DisableCommunication()

        If EcuInterfaceControl.MainFormHelper.IsOnlineMode = True Then

            GallaNor.MessageModule.SendDebugMessage(6, "Disabling communication ...")
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            AppSession.DeviceSetupModule.ServerNodes(0).CloseCommunicationWithTheNode()
            EcuInterfaceControl.MainFormHelper.IsOnlineMode = False
            DeviceSession.StatusBarUpdater.UpdateStatusBar()
            System.Windows.Forms.Cursor.Current = Cursors.Default
            My.Forms.frmMDI.MainTime.Interval = 350

        End If
    End Sub
#End Region

#Region "Funzioni generiche avanzate"
    Public IsBusy As Boolean
    Public ReportsEnabled As Boolean

    ''' <summary>
    ''' Compares A against B field by field, most significant first, and returns True only when A is
    ''' strictly lower. For example (1,2,9) against (1,3,0) is True, and equal versions are False.
    ''' </summary>
    Public Function IsVersionLower(ByVal varA1 As Byte, ByVal varA2 As Byte, ByVal varA3 As Byte, ByVal varB1 As Byte, ByVal varB2 As Byte, ByVal varB3 As Byte) As Boolean
        Dim ritorno As Boolean = False

        If varA1 < varB1 Then
            ritorno = True
        ElseIf varA1 = varB1 Then
            If varA2 < varB2 Then
                ritorno = True
            ElseIf varA2 = varB2 Then
                If varA3 < varB3 Then
                    ritorno = True
                End If
            Else
            End If
        End If
        IsVersionLower = ritorno
    End Function

    ''' <summary>
    ''' Calls Focus repeatedly until the control reports focus or one second passes. The loop holds
    ''' the calling thread for up to that second.
    ''' </summary>
    Public Sub ForceFocusDataGridView(ByVal OgCx As DataGridView)
        Dim SW As New Stopwatch
        SW.Start()
        Do
            OgCx.Focus()
        Loop Until OgCx.Focused OrElse SW.ElapsedMilliseconds >= 1000
    End Sub

    ''' <summary>
    ''' Same bounded one-second focus loop as ForceFocusDataGridView, for a CheckedListBox.
    ''' </summary>
    Public Sub ForceFocusCheckedListBox(ByVal OgCx As CheckedListBox)
        Dim SW As New Stopwatch
        SW.Start()
        Do
            OgCx.Focus()
        Loop Until OgCx.Focused OrElse SW.ElapsedMilliseconds >= 1000

    End Sub

#End Region

#Region "Funzioni generiche ABZTreeGrid"

    ''' <summary>
    ''' Same bounded one-second focus loop, for a TreeGridView.
    ''' </summary>
    Public Sub ForceFocusTreeGridView(ByVal OgCx As TreeGridView)
        Dim SW As New Stopwatch
        SW.Start()
        Do
            OgCx.Focus()
        Loop Until OgCx.Focused OrElse SW.ElapsedMilliseconds >= 1000
    End Sub

#End Region

#Region "Funzioni generiche WindowUserSettings"
    Public Structure ControlLayout
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
        Dim Depth As Short
        Dim Caption As String
        Dim IsVisible As Boolean
        Dim MinimumSize As Size
    End Structure

    ''' <summary>
    ''' A single module-wide instance shared by every caller.
    ''' </summary>
    Public Layout As ControlLayout

#End Region

#Region "Funzioni generiche storia percorsi selezionati"

    ''' <summary>
    ''' Rebuilds the history with newPath moved to the front. Case-insensitive duplicates and empty
    ''' entries are dropped, and at most 10 entries are kept. For example, 12 stored paths plus a
    ''' new one come back as the new path followed by the 9 oldest-ranked survivors.
    ''' </summary>
    Public Function ParsePathHistory(ByVal historyText As String, Optional ByVal newPath As String = "") As List(Of String)

        Dim outList As New List(Of String)
        Dim recordFound As Boolean

        ' Runs outside the Try, so a Nothing newPath raises to the caller.
        newPath = newPath.Trim()
        Try

            Dim tmParray() As String = {}
            ' Only text that starts with the Virgolette() delimiter is split on commas. Any other
            ' text is kept as one entry, and a path that contains a comma is split into pieces.
            If historyText.StartsWith(Virgolette()) Then
                tmParray = Strings.Split(historyText, ",")
                'toglie le virgolette alle stringhe
                For index = 0 To tmParray.Length - 1
                    tmParray(index) = Replace(tmParray(index), Virgolette(), "")
                    tmParray(index) = tmParray(index).Trim()
                Next
            Else
                ReDim tmParray(0)
                tmParray(0) = historyText
            End If
            outList.AddRange(tmParray)

            'elimina la stinga di input se era gia' nella lista
            recordFound = False
            ' Each pass removes one case-insensitive match and rescans, until none is left. An
            ' empty newPath also removes empty entries here.
            Do
                recordFound = False
                For index = 0 To outList.Count - 1
                    If StrComp(outList(index).ToUpper, newPath.ToUpper) = 0 Then
                        outList.RemoveAt(index)
                        recordFound = True
                        Exit For
                    End If
                Next
            Loop Until recordFound = False

            'elimina eventuali elementi vuoti ""
            recordFound = False
            Do
                recordFound = False
                For index = 0 To outList.Count - 1
                    If StrComp(outList(index), "") = 0 Then
                        outList.RemoveAt(index)
                        recordFound = True
                        Exit For
                    End If
                Next
            Loop Until recordFound = False

            '...e lo reinserisce come primo elemento
            If newPath <> "" Then
                outList.Insert(0, newPath)
            End If

            'elimina le stinghe dallo stesso percorso che si ripetono
            Do
                recordFound = False
                For index1 = 0 To outList.Count - 1
                    For index2 = index1 + 1 To outList.Count - 1
                        If StrComp(outList(index1).ToUpper, outList(index2).ToUpper) = 0 Then
                            outList.RemoveAt(index2)
                            recordFound = True
                            Exit For
                        End If
                    Next
                    If recordFound = True Then Exit For
                Next
            Loop Until recordFound = False

            recordFound = False
            Do
                recordFound = False
                ' The loop body runs only while Count exceeds 10, removing the last entry on each
                ' pass.
                For index = outList.Count - 1 To 10 Step -1
                    outList.RemoveAt(index)
                    recordFound = True
                    Exit For
                Next
            Loop Until recordFound = False

        Catch ex As Exception
            ' On any error the partial list is returned with newPath added at its end rather than
            ' its front.
            SuperDebugPrint("errore nella lettura e modifica della storia dei percorsi")
            If newPath <> "" Then outList.Add(newPath)
        End Try

        Return outList
    End Function

    ''' <summary>
    ''' ritorna una stringa del tipo "percorso1", "percorso2", "percroso3", ....
    ''' </summary>
    ''' <param name="pathList">lista dei percorsi</param>
    Public Function BuildPathHistoryString(ByVal pathList As List(Of String)) As String

        Dim stringList As String = ""

        'costruisce la lista dei percorsi
        Try
            For Each path In pathList
                If stringList <> "" Then
                    stringList &= ", "
                End If
                stringList &= Virgolette() & path.Trim() & Virgolette()
            Next
        Catch ex As Exception
            SuperDebugPrint("errore nella ricostruzione della storia dei percorsi")
        End Try

        Return stringList
    End Function

    Sub FillAddressCombo(ByVal cbo As ComboBox, ByVal items As List(Of String))
        cbo.Enabled = False
        ' The typed text is saved because clearing the items can change it, and it is restored at
        ' the end.
        Dim curText As String = cbo.Text
        cbo.Items.Clear()
        Try
            If items.Count > 0 Then cbo.Items.AddRange(items.ToArray)

        Catch ex As Exception
            ' If adding the items fails, the saved text becomes the only item, provided it was not
            ' empty.
            If curText <> "" Then
                SuperDebugPrint("errore nell'assegnazione degli elementi della lista storica degli indirizzi (combo items)")
                cbo.Items.Add(curText)
            End If
        End Try

        cbo.Text = curText
        cbo.Enabled = True
    End Sub

#End Region

End Module

End Namespace
