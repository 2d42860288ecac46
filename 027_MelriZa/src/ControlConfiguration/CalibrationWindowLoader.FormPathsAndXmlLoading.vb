' Reads calibration form and device configuration from two kinds of storage: XML files, optionally
' encrypted, that are loaded into a DataSet, and EFITBaseNET record databases. Two collectors scan
' the rows of a dataset or the records of a database, resolve each referenced device to a base
' form path through MdiController.DeviceXmlStore, and append each new path once to a shared
' ProgramInfo list. LoadDisplayStateFromXml and OpenDeviceDatabase start with a False result. On
' each failure path they handle, they mark the DisplayState.FormStates entry at the given index as
' not loaded and unmodified. On success they return window geometry, zoom ratio and strip-chart
' settings through ByRef parameters. The remaining routines add missing fields to an opened
' database and change older field types in place.
Imports System.IO
Imports System.Xml
Imports LorneDor
Imports GallaNor
Imports LandaVik
Imports AppState
Imports App.Devices

Namespace ControlConfiguration
Partial Module CalibrationWindowLoader
#Region "Read ALL INIFILE Mem requests from XML"
    ''' <summary>
    ''' Gathers device names from the Value, MemoryView, Led, Slider and Gauge tables, in that
    ''' order. It then adds one ProgramInfo per distinct resolved form path to p_ListOfDevice, which
    ''' is extended in place and keeps its existing entries. All five tables must exist, because
    ''' Tables(name) gives Nothing for a missing table and the loop over its Rows would then throw.
    ''' </summary>
    Private Sub CollectDeviceFormPaths(ByVal [myBase] As DataSet, ByRef p_ListOfDevice As List(Of DisplayState.ProgramInfo))
        ' List.Contains compares case-sensitively, so "Pump" and "PUMP" are both kept and both
        ' looked up. Their paths still collapse into one entry at the path comparison below.
        Dim myCompleteDevList As New List(Of String)
        For Each dRow As DataRow In [myBase].Tables("Value").Rows
            If (Not myCompleteDevList.Contains(CStr(dRow("DeviceName")))) Then
                myCompleteDevList.Add(CStr(dRow("DeviceName")))
            End If
        Next
        For Each dRow As DataRow In [myBase].Tables("MemoryView").Rows
            If (Not myCompleteDevList.Contains(CStr(dRow("DeviceName")))) Then
                myCompleteDevList.Add(CStr(dRow("DeviceName")))
            End If
        Next

        For Each dRow As DataRow In [myBase].Tables("Led").Rows
            If (Not myCompleteDevList.Contains(CStr(dRow("DeviceName")))) Then
                myCompleteDevList.Add(CStr(dRow("DeviceName")))
            End If
        Next

        For Each dRow As DataRow In [myBase].Tables("Slider").Rows
            If (Not myCompleteDevList.Contains(CStr(dRow("DeviceName")))) Then
                myCompleteDevList.Add(CStr(dRow("DeviceName")))
            End If
        Next

        For Each dRow As DataRow In [myBase].Tables("Gauge").Rows
            If (Not myCompleteDevList.Contains(CStr(dRow("DeviceName")))) Then
                myCompleteDevList.Add(CStr(dRow("DeviceName")))
            End If
        Next

        For Each sDevice As String In myCompleteDevList
            Dim rootname As String = ""
            Dim descriptionName As String = ""
            Dim NameofTheForm As String = ""
            ' The lookup fills rootname, descriptionName and NameofTheForm by reference. Only
            ' rootname is used here, as the path that identifies the device's form.
            MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(sDevice, rootname, descriptionName, NameofTheForm)

            Dim myDevName = Path.GetFileNameWithoutExtension(rootname)
            Dim yesfound = False
            For Each [single] As DisplayState.ProgramInfo In p_ListOfDevice
                ' Compares upper-cased and trimmed on both sides, so a path already in the list
                ' under different casing or surrounding spaces counts as found. Any number of
                ' device names that resolve to one path therefore produce a single entry.
                If (Trim(UCase([single].FilePath)) = Trim(rootname.ToUpper())) Then
                    yesfound = True
                    Exit For
                End If
            Next

            ' New entries store the upper-cased path and the bare file name. For example, rootname
            ' "C:\Forms\Pump.xml" gives FilePath "C:\FORMS\PUMP.XML" and Version "Pump". An empty
            ' rootname yields one entry with both fields empty.
            If (Not yesfound) Then
                Dim appoDev As DisplayState.ProgramInfo
                appoDev.FilePath = rootname.ToUpper()
                appoDev.Version = myDevName
                appoDev.Title = ""
                p_ListOfDevice.Add(appoDev)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Does the same collection as CollectDeviceFormPaths, but over the records of an already
    ''' opened EFITBaseNET table. The device name is taken from each record's DBName instead of a
    ''' DeviceName column.
    ''' </summary>
    Private Sub CollectTextDbFormPaths(ByVal signalsTable As EFITBaseNET, ByRef p_ListOfDevice As List(Of DisplayState.ProgramInfo))
        ' The count check keeps MoveFirst from running on an empty table. With no records, the
        ' list is left unchanged.
        If (signalsTable.ELVENODtbTableRecordsCount > 0) Then
            signalsTable.ELVENODtbTableRecordsMoveFirst()
            Do While (Not signalsTable.ELVENODtbTableRecordsEof)

                Dim ContTYpe = CShort(signalsTable.ELVENODtbTableRecordSet("ControlType"))

                ' Records whose ControlType is 1 contribute no path. A ControlType that CShort
                ' cannot convert throws out of the loop.
                If ContTYpe <> 1 Then
                    Dim xDBName As String = signalsTable.ELVENODtbTableRecordSet("DBName")

                    ' DBName is resolved with ResolveDevicePath, upper-cased and passed through
                    ' Xmlforce. The result then serves as the device name for the same lookup used
                    ' above.
                    Dim FullDevNameEXT = MdiController.DeviceXmlStore.Xmlforce(UCase(ResolveDevicePath(xDBName)))


                    Dim rootname As String = ""
                    Dim descriptionName As String = ""
                    Dim NameofTheForm As String = ""
                    MdiController.DeviceXmlStore.Get_From_AnyFormDeviceName_the_BaseForm_WithoutELF_FullPath_AND_FullForm_WithELF_FullPath_AND_Description_OF_MAINDEVICEONLY_OR_DEFAULTFORM(FullDevNameEXT, rootname, descriptionName, NameofTheForm)

                    Dim myDevName = Path.GetFileNameWithoutExtension(rootname)
                    Dim yesfound = False
                    For Each [single] As DisplayState.ProgramInfo In p_ListOfDevice
                        If (Trim(UCase([single].FilePath)) = Trim(rootname.ToUpper())) Then
                            yesfound = True
                            Exit For
                        End If
                    Next

                    If (Not yesfound) Then
                        Dim appoDev As DisplayState.ProgramInfo
                        appoDev.FilePath = rootname.ToUpper()
                        appoDev.Version = myDevName
                        appoDev.Title = ""
                        p_ListOfDevice.Add(appoDev)
                    End If
                End If
                ' The cursor advances outside the ControlType test, so skipped records still move
                ' the loop toward Eof; inside the test, a ControlType 1 record would repeat
                ' forever.
                signalsTable.ELVENODtbTableRecordsMoveNext()
            Loop
        End If

    End Sub
#End Region

#Region " INIFILE ALLOCATOR OPENER READER FUNCTION "
    ' This function opens the specified XML file,
    ' decrypts it when needed and reads it into the dataset
    Private Function LoadDisplayStateFromXml(ByVal DisplayFormIniSectionIndex As Short,
                                 ByRef DisplTop As Integer, ByRef DisplayForm_Left As Integer,
                                 ByRef DisplayForm_Height As Integer, ByRef DisplayForm_Width As Integer,
                                 ByRef MousePointType As Short,
                                 ByRef RelToForm As Boolean,
                                 ByRef GetItemsYOffset As Integer,
                                 ByRef GetItemsXDistance As Integer, ByRef GetItemsYDistance As Integer,
                                 ByRef getCrypted As Boolean, ByRef BaseDataSet As DataSet, ByRef LastWriteTime As Long, reading_string As String) As Boolean


        'lettura stream da file locale
        Dim myKey As Boolean
        ' The function result is set to False here. Every Exit Function below therefore reports
        ' failure, and only the final assignment reports success.
        Dim readErrOk As Boolean = False

        LoadDisplayStateFromXml = readErrOk

        ' Reads the file's summary information first. The returned encryption flag decides how the
        ' text is decoded below and is also stored as Frozen; the second flag is stored as
        ' LogEnable.
        If GetConfigSummaryInfoFromFile02(reading_string, getCrypted, myKey) = True Then
            DisplayState.FormStates(DisplayFormIniSectionIndex).Frozen = getCrypted
            DisplayState.FormStates(DisplayFormIniSectionIndex).LogEnable = myKey
        Else
            DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
            DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
            Exit Function
        End If

        Dim fsh As FileStream = Nothing
        Try
            BaseDataSet = New DataSet
            Dim noStreamLock As Boolean = False
            ' LastWriteTime is used as the start tick of the open-retry wait, and the caller
            ' receives that tick through the ByRef parameter.
            LastWriteTime = My.Computer.Clock.TickCount

            ' Calls TryOpenFileStream repeatedly while it returns True. Once more than 5000 ms
            ' have passed since the start tick, it logs the file as locked and fails.
            While (TryOpenFileStream(reading_string, fsh, FileMode.Open, FileAccess.Read))
                If (My.Computer.Clock.TickCount - LastWriteTime > 5000) Then
                    InstantErrorLog("Device XML read - Can't open stream - file is locked:" + reading_string, True)
                    noStreamLock = True
                    DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
                    DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
                    Exit Function
                End If
            End While

            ' A stream that cannot be repositioned is closed and treated as a failed load.
            Try
                'Seek to the beginning of the stream.
                fsh.Position = 0

            Catch ex As Exception
                Try
                    fsh.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " + ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" + reading_string, True)
                End Try
                DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
                DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
                Exit Function
            End Try

            Dim doc As String = ""
            ' Encrypted branch. The key text is the first 100 bytes of Cooler() read as ASCII and
            ' passed through PULISCI_STRINGA. A shorter array makes GetString throw, and the outer
            ' handler catches it. The text is read by path, not through fsh.
            If getCrypted Then
                Dim myKeyCript() As Byte = Cooler()
                doc = File.ReadAllText(reading_string)

                doc = ECTSCLibrary.StringCipher.DecryptUTF8(doc, PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(myKeyCript, 0, 100), False, False))

            Else
                ' Unencrypted files are read as UTF-8 text.
                doc = File.ReadAllText(reading_string, System.Text.Encoding.UTF8)

            End If

            ' Parsing into an XmlDocument first means malformed text fails here with its own log
            ' message, separately from the DataSet load below.
            Dim xmlDoc As XmlDocument = New XmlDocument
            Try
                xmlDoc.LoadXml(doc)
            Catch ex As Exception
                SuperDebugPrint("catch: " + ex.Message)
                InstantErrorLog("Device XML read - LoadXml - Can't read db:" + reading_string, True)
                Try
                    fsh.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " + ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" + reading_string, True)
                End Try
                DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
                DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
                Exit Function
            End Try

            Try

                ' ReadXml builds the tables from the parsed document. The stream is closed once
                ' the dataset is filled, and a failure to close is only logged.
                BaseDataSet.ReadXml(New XmlNodeReader(xmlDoc))

                Try
                    fsh.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " + ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" + reading_string, True)
                End Try


            Catch ex As Exception
                ' Clears the dataset so that the caller never receives a partly filled one after a
                ' failed read.
                BaseDataSet = Nothing
                SuperDebugPrint("catch: " + ex.Message)
                InstantErrorLog("Device XML read - Can't read device db - cripto - serflag=false  (funzione readXML):" + reading_string, True)
                Try
                    fsh.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " + ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" + reading_string, True)
                End Try

                DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
                DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
                Exit Function
            End Try
        Catch ex As Exception
            ' Catches anything not handled above, such as decryption or file-read errors. fsh may
            ' still be Nothing at this point, so it is closed only if it was opened.
            If fsh IsNot Nothing Then
                Try
                    fsh.Close()
                Catch ex1 As Exception
                    SuperDebugPrint("catch: " + ex1.Message)
                    InstantErrorLog("Device XML read - can't close stream:" + reading_string, True)
                End Try
            End If
            DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
            DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
            Exit Function

        End Try

        ' This section is outside the Try, so a missing Main table, first row or column propagates
        ' an exception to the caller. Top and Height scale by DefaultColumnCount, and Left and
        ' Width by DefaultPageRows. For example, Top 10 with DefaultColumnCount 15 gives DisplTop
        ' 150.
        DisplTop = CInt(BaseDataSet.Tables("Main").Rows(0)("Top")) * MdiController.DefaultColumnCount
        DisplayForm_Left = CInt(BaseDataSet.Tables("Main").Rows(0)("Left")) * MdiController.DefaultPageRows
        DisplayForm_Width = CInt(BaseDataSet.Tables("Main").Rows(0)("Width")) * MdiController.DefaultPageRows
        DisplayForm_Height = CInt(BaseDataSet.Tables("Main").Rows(0)("Height")) * MdiController.DefaultColumnCount

        ' The zoom ratio defaults to 1 when the file has no ZoomRatio column. ValVirgoleDouble
        ' parses the stored value, which is then narrowed to Single.
        DisplayState.FormStates(DisplayFormIniSectionIndex).BackGroungControls_Ratio = 1
        If BaseDataSet.Tables("Main").Columns.Contains("ZoomRatio") Then
            DisplayState.FormStates(DisplayFormIniSectionIndex).BackGroungControls_Ratio = CSng(ValVirgoleDouble(BaseDataSet.Tables("Main").Rows(0)("ZoomRatio"), False))
        End If

        ' ReadStripChartSettings fills MousePointType, RelToForm, GetItemsYOffset and
        ' GetItemsXDistance from the same dataset.
        ReadStripChartSettings(BaseDataSet, MousePointType, RelToForm, GetItemsYOffset, GetItemsXDistance)

        GetItemsYDistance = CInt(BaseDataSet.Tables("Main").Rows(0)("SmoothingLevel"))

        ' Success leaves the Loaded flag untouched; only the failure paths write it.
        LoadDisplayStateFromXml = True
    End Function
#End Region

#Region "DATABAE STANDARD OPENER FUNCTIOJN READ SOME DATA FROM PARTICULAR TABLE WINCFGINFO"
    'function to open database. at the same time it read some data from particular table WinCfginfo
    Private Function OpenDeviceDatabase(ByRef db As EFITBaseNET, ByVal DisplayFormIniSectionIndex As Short, ByRef DisplayForm_Top As Integer, ByRef DisplayForm_Left As Integer, ByRef DisplayForm_Height As Integer, ByRef DisplayForm_Width As Integer, ByRef FormActivateMustBeInibited As Integer, ByRef TypeofDeviceOnLocalPC As Short, ByRef DeviceStatusOnLocalPC As Short, ByRef displayFramefrozen As Boolean, ByRef ChartStripRefreshTime As Integer, ByRef MaxNumberOfRecord As Integer, ByRef StripChartSmoothingLevel As Integer, ByRef IsSuperVisor As Boolean, ByRef MakeTextUnreadable As Boolean, reading_string As String) As Boolean


        Dim MansoryKey As String
        Dim readErrOk As Boolean = False

        ' The result starts as False. Only the final assignment, after the WinCfgInfo fields are
        ' read, reports success.
        OpenDeviceDatabase = readErrOk

        db = New EFITBaseNET
        MansoryKey = ""
        ' ELVENODbOpen can also fill MansoryKey and IsSuperVisor by reference. If the open fails,
        ' the form state is marked not loaded and the function returns False.
        If (Not ELVENODbOpen(db, reading_string, IsSuperVisor, MansoryKey, False, False)) Then
            DisplayState.FormStates(DisplayFormIniSectionIndex).StatoDatiModificati = False
            DisplayState.FormStates(DisplayFormIniSectionIndex).Loaded = False
            Exit Function
        End If

        Dim myKey() As Byte = Cooler()
        ' When the key returned by the open equals the cleaned 100-byte key from Cooler(), the
        ' text is marked unreadable and the form is frozen. Otherwise MakeTextUnreadable and
        ' Frozen keep whatever values they had.
        If (MansoryKey = PULISCI_STRINGA(System.Text.Encoding.ASCII.GetString(myKey, 0, 100), False, False)) Then
            MakeTextUnreadable = True
            DisplayState.FormStates(DisplayFormIniSectionIndex).Frozen = MakeTextUnreadable
        End If

        With db
            .ELVENODtbSetActiveTable("WinCfgInfo", 0, False)
            ' An empty WinCfgInfo table receives one record with Top 0, Left 0, Width 1000 and
            ' Height 1000, so the reads below always have a first record.
            If db.ELVENODtbTableRecordsCount = 0 Then
                db.ELVENODtbTableAddRecord(0)
                db.ELVENODtbTableRecordSet("Top") = "0"
                db.ELVENODtbTableRecordSet("Left") = "0"
                db.ELVENODtbTableRecordSet("Width") = "1000"
                db.ELVENODtbTableRecordSet("Height") = "1000"
            End If

            db.ELVENODtbTableRecordsMoveFirst()
            ' Val takes the leading numeric part of the text, so a non-numeric value becomes 0
            ' instead of raising an error.
            DisplayForm_Top = CInt(Val(db.ELVENODtbTableRecordSet("Top")))
            DisplayForm_Left = CInt(Val(db.ELVENODtbTableRecordSet("Left")))
            DisplayForm_Width = CInt(Val(db.ELVENODtbTableRecordSet("Width")))
            DisplayForm_Height = CInt(Val(db.ELVENODtbTableRecordSet("Height")))
            DisplayState.FormStates(DisplayFormIniSectionIndex).LogEnable = False
            ' A missing Loggable field is created and seeded from LogEnable, which was just set to
            ' False. Str(CInt(False)) gives " 0", and Trim makes it "0".
            If db.ELVENODtbTableFieldExists("Loggable", 0) Then
                DisplayState.FormStates(DisplayFormIniSectionIndex).LogEnable = CBool(db.ELVENODtbTableRecordSet("Loggable"))
            Else
                db.ELVENODtbTableAddField("Loggable", 1, 0)
                db.ELVENODtbTableRecordSet("Loggable") = Trim(Str(CInt(DisplayState.FormStates(DisplayFormIniSectionIndex).LogEnable)))
            End If

            ' The zoom ratio defaults to 1. If ZoomRatio is missing, the field is added with type
            ' code 7 and written as "1", so the next open reads it back.
            DisplayState.FormStates(DisplayFormIniSectionIndex).BackGroungControls_Ratio = 1
            If db.ELVENODtbTableFieldExists("ZoomRatio", 0) Then
                DisplayState.FormStates(DisplayFormIniSectionIndex).BackGroungControls_Ratio = CSng(ValVirgoleDouble(db.ELVENODtbTableRecordSet("ZoomRatio"), False))
            Else
                db.ELVENODtbTableAddField("ZoomRatio", 7, 0)
                db.ELVENODtbTableRecordSet("ZoomRatio") = CStr(DisplayState.FormStates(DisplayFormIniSectionIndex).BackGroungControls_Ratio)
            End If


            FormActivateMustBeInibited = 0

            ' These starting values go into EnsureStripChartSettings, which receives them along
            ' with the device type, device status and frozen flag.
            ChartStripRefreshTime = 8
            MaxNumberOfRecord = 5
            EnsureStripChartSettings(db, DisplayFormIniSectionIndex, TypeofDeviceOnLocalPC, DeviceStatusOnLocalPC, displayFramefrozen, ChartStripRefreshTime, MaxNumberOfRecord)

            ' This value uses CInt directly instead of Val, so a non-numeric stored value throws
            ' here. A missing field is created and written as "0".
            If db.ELVENODtbTableFieldExists("StripChartSmoothingLevel", 0) Then
                StripChartSmoothingLevel = CInt(db.ELVENODtbTableRecordSet("StripChartSmoothingLevel"))
            Else
                StripChartSmoothingLevel = 0
                db.ELVENODtbTableAddField("StripChartSmoothingLevel", 3, 0)
                db.ELVENODtbTableRecordSet("StripChartSmoothingLevel") = CStr(StripChartSmoothingLevel)
            End If


        End With

        OpenDeviceDatabase = True
    End Function

    ''' <summary>
    ''' Adds any missing sampling, LED, command and alignment fields, and resets the matching ByRef
    ''' flag to False when a field is missing. Fields that are already present never change a flag.
    ''' The method does not read field values, so callers keep whatever they passed in.
    ''' </summary>
    Private Sub EnsureSamplingFields(ByVal db As EFITBaseNET, ByRef preLog As Boolean, ByRef AllContinuousSampling As Boolean, ByRef AlarmMustBeActive As Boolean, ByRef EnableKeyerBeep As Boolean, ByRef UseSQLServerType As Boolean, ByRef AllowAuditTrail As Boolean, ByRef RedimAlla As Boolean, ByRef AudiblekeyTips As Boolean, ByRef HideDisabledButtons As Boolean, ByRef AlignToDB As Boolean)

        ' special feature:
        With db
            If Not .ELVENODtbTableFieldExists("MinimumSamplingInterval", 0) Then
                db.ELVENODtbTableAddField("MinimumSamplingInterval", 7, 0)
                preLog = False
            End If

            If Not .ELVENODtbTableFieldExists("SamplingType", 0) Then
                db.ELVENODtbTableAddField("SamplingType", 4, 0)
                AllContinuousSampling = False
            End If


            If Not .ELVENODtbTableFieldExists("LedSize", 0) Then
                db.ELVENODtbTableAddField("LedSize", 4, 0)
                AlarmMustBeActive = False
            End If

            If Not .ELVENODtbTableFieldExists("CommandSize", 0) Then
                db.ELVENODtbTableAddField("CommandSize", 4, 0)
                AudiblekeyTips = False
            End If

            If Not .ELVENODtbTableFieldExists("CommandHue", 0) Then
                db.ELVENODtbTableAddField("CommandHue", 4, 0)
                HideDisabledButtons = False
            End If


            If Not .ELVENODtbTableFieldExists("AlignToDB", 0) Then
                db.ELVENODtbTableAddField("AlignToDB", 1, 0)
                AlignToDB = False
            End If

            ' The four Gauge checks only reset their flags. Unlike the fields above, a missing
            ' Gauge field is not added here.
            If Not .ELVENODtbTableFieldExists("GaugeDivider", 0) Then
                EnableKeyerBeep = False
            End If
            If Not .ELVENODtbTableFieldExists("GaugeDelay", 0) Then
                UseSQLServerType = False
            End If
            If Not .ELVENODtbTableFieldExists("GaugeMajor", 0) Then
                AllowAuditTrail = False
            End If
            If Not .ELVENODtbTableFieldExists("Gauge", 0) Then
                RedimAlla = False
            End If
        End With

    End Sub
#End Region

#Region "SETUP DATABASE TABLE STRUCTURE"
    ''' <summary>
    ''' Changes four control-width and font-size fields stored with type code 4 to type code 7 with
    ''' size 8. Fields that are absent or already converted are left alone, so running it again
    ''' changes nothing. Each field is handled independently.
    ''' </summary>
    Public Function UpgradeControlWidthFields(ByRef db As EFITBaseNET) As Boolean
        ' patch
        ' special feature to be fixed on exixting database
        If db.ELVENODtbTableFieldExists("ControlWidthTxt1", 0) Then
            Dim thisIndex As Integer = db.ELVENODtbTableFieldIndexByName("ControlWidthTxt1", 0)
            If db.ELVENODtbTableFieldType(thisIndex) = 4 Then
                db.ELVENODtbTableFieldType(thisIndex) = 7
                db.ELVENODtbTableFieldSize(thisIndex) = 8
            End If
        End If
        If db.ELVENODtbTableFieldExists("ControlWidthTxt2", 0) Then
            Dim thisIndex As Integer = db.ELVENODtbTableFieldIndexByName("ControlWidthTxt2", 0)
            If db.ELVENODtbTableFieldType(thisIndex) = 4 Then
                db.ELVENODtbTableFieldType(thisIndex) = 7
                db.ELVENODtbTableFieldSize(thisIndex) = 8
            End If
        End If

        If db.ELVENODtbTableFieldExists("ControlWidthTxtV", 0) Then
            Dim thisIndex As Integer = db.ELVENODtbTableFieldIndexByName("ControlWidthTxtV", 0)
            If db.ELVENODtbTableFieldType(thisIndex) = 4 Then
                db.ELVENODtbTableFieldType(thisIndex) = 7
                db.ELVENODtbTableFieldSize(thisIndex) = 8
            End If
        End If

        If db.ELVENODtbTableFieldExists("ControlFontSize", 0) Then
            Dim thisIndex As Integer = db.ELVENODtbTableFieldIndexByName("ControlFontSize", 0)
            If db.ELVENODtbTableFieldType(thisIndex) = 4 Then
                db.ELVENODtbTableFieldType(thisIndex) = 7
                db.ELVENODtbTableFieldSize(thisIndex) = 8
            End If
        End If

    End Function
#End Region

End Module
End Namespace
