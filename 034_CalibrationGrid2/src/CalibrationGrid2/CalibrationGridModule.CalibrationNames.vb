' Reads calibration names from a connected device's memory map. ReadCalibrationList drives the
' flow for one calibration slot: it pulls the device macro into a DataSet, loads device settings,
' collects the editable sub-calibration rows and their localized descriptions, then asks
' ReadMemoryMapName for the name stored in device memory at the address given by the first row.
' ReadMemoryMapName and ReadSoftwareNameAt share one pattern: resolve a start address, add the
' selected descriptor's byte offset, read that many bytes as a string, and split it with
' IsolaPartiNomeTabella; when the descriptor gives no length, a number is used as the name
' instead. SplitNameFromIndex applies only that numeric fallback. Each of them reaches shared
' application state through the calibration slot number.
Namespace CalibrationGrid2
Partial Module CalibrationGridModule


    ''' <summary>
    ''' Fills o with at most one entry for slot e and returns ColumnFlags(e) as it stands at the
    ''' end; m decides whether a communication failure is shown to the user. When offline, or when
    ''' the slot's table type is 0, it returns False at once and leaves the editor untouched.
    ''' </summary>
    Public Function ReadCalibrationList(ByVal e As Integer, ByVal m As Boolean, ByRef o As List(Of TalvaLor.Calibration.CalibrationInfo)) As Boolean

        Dim s As Boolean
        Dim x As Boolean
        Dim y As String
        Dim z As DataSet
        Dim aj As Boolean
        Dim ak As Boolean
        Dim al As String
        Dim am As Boolean
        Dim an As Boolean
        Dim ao As Boolean
        Dim ap As DataTable
        Dim aq As DataRow()
        Dim ar As ECTDbClassLibrary.CalibrationTypeCount
        Dim ast As Integer
        Dim av As String
        Dim aw As String
        Dim ax As String
        Dim ay As String
        Dim az As Integer
        Dim ba As GallaNor.AddressS
        Dim be As TalvaLor.Calibration.CalibrationInfo
        Dim bh As TalvaLor.Calibration.CalibrationInfo

        s = True

        ' The list is cleared before any check, so callers see an empty list on every early exit.
        o.Clear()

        x = False

        y = ""

        If (CalibrationEditorCore.CalibrationSession.IsOnline = True) And (App.State.ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType <> 0) Then
        Else
            s = False
            Return s
        End If

        ' The slot's editor stays disabled for the whole read; every path after this point reaches
        ' EndFunct, which enables it again.
        App.State.ApplicationState.CalibrationEditors(e).Enabled = False

        z = New DataSet()
        ak = False
        al = ""
        am = False
        an = False
        ao = False
        ' Reads the device macro data into z, passing the device name with its multi-device suffix
        ' removed. A False result here, or a failed database version check, sets x, which clears
        ' ColumnFlags(e) at the end.
        If App.State.ApplicationState.Calibrations(e).CalibJalvaNoObj.MyRead_DEVICE_MACRO(App.Data.StartupModule.DeviceManagement, App.Data.StartupModule.Remotable32Agent, App.Data.StartupModule.AlterDeviceMode, z, LandaVik.ECTDeviceFunctions.CleanMultiDeviceSuffix(App.State.ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName), am, aj, ak, al, Not App.Data.StartupModule.DeviceAlterFlag, ao, an, False, True) Then
            If AppOptions.CalibrationManager.CheckDatabaseVersion(z, False) Then
                DeviceSettings.DeviceSettingsLoader.LoadDeviceSettings(e, z, ao, y, App.State.ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName)
                ' Only variable-length tables go on; any other type jumps to the end without
                ' setting x, so the result is whatever ColumnFlags(e) already held.
                If (CalibrationEditorCore.CalibrationSession.IsOnline = True) And (App.State.ApplicationState.Calibrations(e).BasicCalibrationInfo.TabelType = LandaVik.LorneNex.tipo_calibrazione.VariableLength) Then
                    ba = App.State.ApplicationState.Calibrations(e).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(CalibrationEditorCore.CalibrationSession.IsOnline, y, False, True)
                    ' Records which device the static table start search was last made for.
                    App.State.ApplicationState.Calibrations(e).device_selezionato_fullpathname_durante_ultima_ricerca_inizio_tabella_statica = App.State.ApplicationState.Calibrations(e).Device_selezionato_fullPathDeviceName
                    If ba.IsOK = False Then
                        If (m = True) Then
                            App.State.ApplicationState.Calibrations(e).ECTCommObj.MessaggioProblemaComunicazione(y, App.Data.StartupModule.ResourceDataSet, App.State.ApplicationState.LanguageIndex, "", False)
                        End If
                        GoTo EndFunct
                    End If
                Else
                    GoTo EndFunct
                End If
                ap = z.Tables("MemoryMap")
                aq = New DataRow() {}
                ar = New ECTDbClassLibrary.CalibrationTypeCount()
                ' Fills aq with MemoryMap rows of the sub-calibration category and ar with their
                ' counts; only rows whose EditableCalibration column is true are used below.
                App.State.ApplicationState.Calibrations(e).CalibJalvaNoObj.RicavaInsiemi_download_upload_editable_exportable(z.Tables("MemoryMap"), LandaVik.LorneNex.SoftwareCategory.SubCalibration, "", aq, ar)
                ' With no editable calibration nothing more is read; the returned value still
                ' comes from ColumnFlags(e) at EndFunct.
                If (ar.EditableCalibrationCount = 0) Then
                    s = True
                    GoTo EndFunct
                End If
                ast = 0
                ' ast counts only editable rows, so entry ast of the 1-based array holds the
                ' description of the ast-th editable row; skipped rows do not advance it.
                For az = 1 To aq.Length
                    If (System.Convert.ToBoolean(aq(az - 1).Item("EditableCalibration"))) = False Then
                        GoTo ContinueFor1
                    End If
                    ast = ast + 1
                    ' Grows the array when index ast would fall past its end: with Length 1 (only
                    ' index 0) and ast = 1, the ReDim sets the upper bound to 2, keeping existing
                    ' entries.
                    If (App.State.ApplicationState.Calibrations(e).CategoryAndExtCalibration1BasedArray.Length <= ast) Then
                        ReDim Preserve App.State.ApplicationState.Calibrations(e).CategoryAndExtCalibration1BasedArray(ast + 1)
                    End If
                    ' Str puts a leading space before a non-negative number, which Trim removes,
                    ' so language index 2 looks up column DescL2; without that column the
                    ' description is empty.
                    If z.Tables("MemoryMap").Columns.Contains("DescL" & Trim(Str(App.State.ApplicationState.LanguageIndex))) = True Then
                        App.State.ApplicationState.Calibrations(e).CategoryAndExtCalibration1BasedArray(ast) = CStr(aq(az - 1).Item("DescL" & Trim(Str(App.State.ApplicationState.LanguageIndex))))
                    Else
                        App.State.ApplicationState.Calibrations(e).CategoryAndExtCalibration1BasedArray(ast) = ""
                    End If
ContinueFor1:
                Next az
                av = ""
                aw = ""
                ax = ""
                ay = ""
                ' The name is read from the first row of aq only; a failed read sets x, but the
                ' parts it returned are still checked below.
                If Not ReadMemoryMapName(z, aq(0), e, y, av, ax, ay, aw) Then
                    x = True
                End If
                ' A non-empty first part sets the slot's column flag; if x is set, EndFunct turns
                ' it back to False.
                If av <> "" Then
                    ColumnFlags(e) = True
                End If
                ' One entry with memory map index 1 is added: the full string aw is preferred, and
                ' the first part av is used only when aw is empty.
                az = 1
                If Not aw = "" Then
                    be.ECURetrievedName = aw
                    be.ProgressiveMemoryMapCalibration1BasedIndex = az
                    o.Add(be)
                Else
                    If Not av = "" Then
                        bh.ECURetrievedName = av
                        bh.ProgressiveMemoryMapCalibration1BasedIndex = az
                        o.Add(bh)
                    End If
                End If
            Else
                x = True
            End If
        Else
            x = True
        End If
EndFunct:
        ' The DataSet is disposed on every path that reaches here; x then forces the flag to
        ' False, so a failed read is never returned as True.
        z.Dispose()
        If (x = True) Then
            ColumnFlags(e) = False
        End If
        s = ColumnFlags(e)
        App.State.ApplicationState.CalibrationEditors(e).Enabled = True
        Return s
    End Function
    ''' <summary>
    ''' Reads the sub-calibration name for slot o at the address stored in row m's
    ''' XA_AMMStartAddress, giving the full string in aj and its split parts in x, y and z. When the
    ''' address can't be resolved it returns False with aj empty and the parts left as passed in.
    ''' </summary>
    Public Function ReadMemoryMapName(ByRef e As DataSet, ByVal m As DataRow, ByVal o As Integer, ByVal s As String, ByRef x As String, ByRef y As String, ByRef z As String, ByRef aj As String) As Boolean
        Dim ak As Boolean
        Dim al As Integer
        Dim am As DataTable
        Dim an As GallaNor.AddressS
        Dim ap As GallaNor.OggettoDescrittoreClassFromDatabase
        Dim aq As Boolean
        Dim ar As Integer

        ak = False

        aj = ""

        am = e.Tables("MemoryMap")

        an = App.State.ApplicationState.Calibrations(o).ECTCommObj.Get_XA_AMMStartAddress(CalibrationEditorCore.CalibrationSession.IsOnline, s, m, "XA_AMMStartAddress")
        If an.IsOK = True Then
            ap = New GallaNor.OggettoDescrittoreClassFromDatabase()
            ' On a match the address moves forward by the descriptor's start byte and the string
            ' length is its byte count; with no match the length is 0, which leads to the numeric
            ' fallback below.
            If (CalibrationTreeView.CalibrationTreeBuilder.TrySelectCalibration(e, LandaVik.LorneNex.SoftwareCategory.SubCalibration, o, an, "", ap, aq) = True) Then
                an.SetAddress(an.ReadOnlyAddressValue + ap.byte_inizio.QByte)
                al = ap.lunghezza_in_bytes.QByte
            Else
                al = 0
            End If
            ' When the selection sets aq, the function returns False without reading or splitting.
            If (aq = True) Then
                ak = False
                GoTo EndFunction
            End If
            ' A positive length reads that many bytes from the device at the adjusted address; the
            ' read's result becomes the return value, and the string is split even if the read
            ' failed.
            If al > 0 Then
                ak = App.State.ApplicationState.Calibrations(o).ECTCommObj.SCO_ReadSWNAmeString(CalibrationEditorCore.CalibrationSession.IsOnline, s, an.ReadOnlyAddressValue, al, aj)
                TalvaLor.CalibrationModule.IsolaPartiNomeTabella(aj, x, y, z)
            Else
                ' With no length the name is the text "1", split the same way, and the call counts
                ' as successful.
                ak = True
                ar = 1
                aj = Trim(Str(ar))
                TalvaLor.CalibrationModule.IsolaPartiNomeTabella(aj, x, y, z)
            End If
        End If
EndFunction:
        Return ak
    End Function
    ''' <summary>
    ''' Turns index e into text, e.g. 3 becomes "3" once Trim drops the leading space Str adds,
    ''' returns it in x and its split parts in m, o and s; the result is always True.
    ''' </summary>
    Public Function SplitNameFromIndex(ByVal e As Integer, ByRef m As String, ByRef o As String, ByRef s As String, ByRef x As String) As Boolean
        Dim y As Integer

        y = e
        x = Trim(Str(y))
        TalvaLor.CalibrationModule.IsolaPartiNomeTabella(x, m, o, s)
        Return True
    End Function

    ''' <summary>
    ''' Same read as ReadMemoryMapName, but for the parameter category filtered by y, with x as the
    ''' numeric fallback name and am returning the flag from the selection. An address failure
    ''' returns False before al is cleared.
    ''' </summary>
    Public Function ReadSoftwareNameAt(ByRef e As DataSet, ByVal m As Integer, ByVal o As DataRow, ByVal s As String, ByVal x As Integer, ByVal y As String, ByRef z As String, ByRef aj As String, ByRef ak As String, ByRef al As String, ByRef am As Boolean) As Boolean
        Dim an As Boolean
        Dim ao As Integer
        Dim ap As GallaNor.AddressS
        Dim ar As GallaNor.OggettoDescrittoreClassFromDatabase
        Dim at As ULong
        Dim au As Integer

        am = False

        an = True

        ap = App.State.ApplicationState.Calibrations(m).ECTCommObj.Get_XA_AMMStartAddress(CalibrationEditorCore.CalibrationSession.IsOnline, s, o, "XA_AMMStartAddress")
        If ap.IsOK = False Then
            an = False
            GoTo EndFunc
        End If

        al = ""

        ar = New GallaNor.OggettoDescrittoreClassFromDatabase()
        If (CalibrationTreeView.CalibrationTreeBuilder.TrySelectCalibration(e, LandaVik.LorneNex.SoftwareCategory.ParameterCalibration, m, ap, y, ar, am) = True) Then
            ' If the ULong sum throws, for example by exceeding the ULong range, the message is
            ' printed and False is returned.
            Try
                at = ap.ReadOnlyAddressValue + ar.byte_inizio.QByte
            Catch ex As Exception
                GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                an = False
                GoTo EndFunc
            End Try
            ao = ar.lunghezza_in_bytes.QByte
        Else
            ao = 0
        End If

        If (am = True) Then
            an = False
            GoTo EndFunc
        End If

        If ao > 0 Then
            an = App.State.ApplicationState.Calibrations(m).ECTCommObj.SCO_ReadSWNAmeString(CalibrationEditorCore.CalibrationSession.IsOnline, s, at, ao, al)
            TalvaLor.CalibrationModule.IsolaPartiNomeTabella(al, z, aj, ak)
        Else
            an = True
            ' A fallback index of 0 becomes 1, so the name is never "0"; x = 5 gives "5".
            au = x
            If au = 0 Then
                au = 1
            End If
            al = Trim(Str(au))
            TalvaLor.CalibrationModule.IsolaPartiNomeTabella(al, z, aj, ak)
        End If

EndFunc:
        Return an
    End Function

End Module
End Namespace
